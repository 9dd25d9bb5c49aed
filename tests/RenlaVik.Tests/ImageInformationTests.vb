Imports System.Drawing.Imaging
Imports RenlaVik

Public Class ImageInformationTests

    Private Shared Function Facts(p As String) As Dictionary(Of String, String)
        ' Maps each row's first column to its second. The form is built only to fill lvInfo and is
        ' never shown. A label that appears twice keeps its last value.
        Dim d As New Dictionary(Of String, String)
        Using f As New frmImageInformation(New ImgSourceLib.ImgSource(), p, Nothing)
            For Each it As ListViewItem In f.lvInfo.Items
                d(it.Text) = it.SubItems(1).Text
            Next
        End Using
        Return d
    End Function

    <Fact>
    Public Sub ShowsTheFactsOfAJpegAndOfATga()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ii" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim jpg As String = Path.Combine(dir, "p.jpg")
            Using b As New Bitmap(40, 30, PixelFormat.Format24bppRgb)
                b.Save(jpg, ImageFormat.Jpeg)
            End Using
            ' The JFIF header's density: 150 dots per inch.
            Dim data As Byte() = File.ReadAllBytes(jpg)
            ' With the JFIF APP0 segment right after the start marker, offset 13 is the units byte
            ' (1 means dots per inch). Offsets 14 to 17 hold the X and Y densities as big-endian
            ' 16-bit numbers, here 150 each.
            Array.Copy(New Byte() {1, 0, 150, 0, 150}, 0, data, 13, 5)
            File.WriteAllBytes(jpg, data)
            Dim d As Dictionary(Of String, String) = Facts(jpg)
            Assert.Equal("p.jpg", d("Name"))
            Assert.Equal(dir, d("Folder"))
            ' N0 groups the length's digits by the current culture, giving for example 1,234
            ' bytes.
            Assert.Equal(data.Length.ToString("N0") & " bytes", d("Size"))
            Assert.Equal("40 pixels", d("Width"))
            Assert.Equal("24 bits per pixel", d("Bit depth"))
            Assert.Equal("150 x 150 dpi", d("Resolution"))
            ' An uncompressed 24-bit TGA, 7 x 5, that only ImgSource reads.
            Dim tga As String = Path.Combine(dir, "t.tga")
            Dim t(18 + 7 * 5 * 3 - 1) As Byte
            ' The TGA header fields set image type 2 (uncompressed true colour), the low bytes of
            ' the width and height, and 24 bits per pixel. 18 header bytes plus 7 x 5 x 3 = 105
            ' zero pixel bytes make 123 bytes.
            t(2) = 2 : t(12) = 7 : t(14) = 5 : t(16) = 24
            File.WriteAllBytes(tga, t)
            d = Facts(tga)
            Assert.Equal("7 pixels", d("Width"))
            Assert.Equal("5 pixels", d("Height"))
            ' The bitmap ReadImage decodes into holds no bit depth or resolution of the file.
            Assert.False(d.ContainsKey("Bit depth"))
            Assert.False(d.ContainsKey("Resolution"))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class
