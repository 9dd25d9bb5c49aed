Public Class PaletteImageTests

    <Fact>
    Public Sub AddImageTakesAPaletteImage()
        Using panel As New ctrlThumbs.ThumbPanel(), img As New Bitmap(40, 30, Imaging.PixelFormat.Format8bppIndexed)
            panel.AddImage(img, "pic", "tag")
            Assert.Equal(1, panel.ThumbsNr)
        End Using
    End Sub

End Class
