Public Class PaletteImageTests

    <Fact>
    Public Sub AddImageTakesAPaletteImage()
        ' The small one is kept as it is; the one over 256 pixels is scaled down first.
        Using panel As New ctrlThumbs.ThumbPanel(), img As New Bitmap(40, 30, Imaging.PixelFormat.Format8bppIndexed), big As New Bitmap(300, 200, Imaging.PixelFormat.Format8bppIndexed)
            panel.AddImage(img, "pic", "tag")
            panel.AddImage(big, "big", "tag")
            Assert.Equal(2, panel.ThumbsNr)
        End Using
    End Sub

End Class
