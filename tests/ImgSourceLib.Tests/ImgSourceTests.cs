/*
 * Tests ImgSource reading JPEG and TGA, rejecting bad files, writing JPEG with a resolution, ICC
 * conversion on read, and tone adjustments. Each instance gets its own temporary folder, deleted
 * with its files in Dispose.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using ImgSourceLib;
using Xunit;

public class ImgSourceTests : IDisposable
{
    readonly ImgSource src = new ImgSource();
    readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;

    public void Dispose() { Directory.Delete(dir, true); }

    /// <summary>
    /// Builds a 24-bit bitmap pixel by pixel from a colour function; internal so the ImgEffects
    /// tests share it.
    /// </summary>
    internal static Bitmap Fill(int w, int h, Func<int, int, Color> color)
    {
        Bitmap bmp = new Bitmap(w, h, PixelFormat.Format24bppRgb);
        for (int y = 0; y < h; y++)
            for (int x = 0; x < w; x++)
                bmp.SetPixel(x, y, color(x, y));
        return bmp;
    }

    /// <summary>
    /// Compares red, green and blue within a tolerance and ignores alpha, for lossy JPEG and
    /// rounding.
    /// </summary>
    static void Near(Color want, Color got, int tolerance)
    {
        Assert.True(Math.Abs(want.R - got.R) <= tolerance && Math.Abs(want.G - got.G) <= tolerance
            && Math.Abs(want.B - got.B) <= tolerance, "want " + want + ", got " + got);
    }

    /// <summary>
    /// Red columns 0 to 6 and blue 7 to 12; samples at x 1 and 12 stay clear of the seam where JPEG
    /// blurs.
    /// </summary>
    static Bitmap Halves() { return Fill(13, 8, (x, y) => x < 7 ? Color.Red : Color.Blue); }

    [Fact]
    public void ReadImage_ReadsJpeg()
    {
        string path = Path.Combine(dir, "a.jpg");
        Halves().Save(path, ImageFormat.Jpeg);
        Bitmap img = (Bitmap)src.ReadImage(path);
        Assert.Equal(new Size(13, 8), img.Size);
        Near(Color.Red, img.GetPixel(1, 4), 40);
        Near(Color.Blue, img.GetPixel(12, 4), 40);
        src.DeleteImage(img);
    }

    [Fact]
    public void ReadImage_ReadsTgaOnlyTheLibraryReads()
    {
        // 5 x 2, 24 bits, uncompressed, rows stored bottom-up as B,G,R
        byte[] tga = new byte[18 + 5 * 2 * 3];
        tga[2] = 2; tga[12] = 5; tga[14] = 2; tga[16] = 24;
        // Pixel bytes wrap modulo 256 when cast, giving varied values so a swapped channel or row
        // shows.
        for (int i = 18; i < tga.Length; i++) tga[i] = (byte)(i * 7);
        string path = Path.Combine(dir, "a.tga");
        File.WriteAllBytes(path, tga);
        Bitmap img = (Bitmap)src.ReadImage(path);
        for (int y = 0; y < 2; y++)
            for (int x = 0; x < 5; x++)
            {
                // Rows are bottom-up, so row y is file row 1 - y: (0, 0) gives i = 33, holding
                // blue, green, red at 33 to 35.
                int i = 18 + ((1 - y) * 5 + x) * 3;
                Assert.Equal(Color.FromArgb(tga[i + 2], tga[i + 1], tga[i]), img.GetPixel(x, y));
            }
    }

    [Fact]
    public void ReadImage_MissingOrUnsupportedFile_Null()
    {
        string path = Path.Combine(dir, "a.pax");
        File.WriteAllText(path, "not a picture");
        // An unknown extension and a missing file both give null, not an exception.
        Assert.Null(src.ReadImage(path));
        Assert.Null(src.ReadImage(Path.Combine(dir, "missing.png")));
    }

    [Fact]
    public void WriteJPG_ReadsBack()
    {
        string path = Path.Combine(dir, "b.jpg");
        ImgSource.IS4DPIStruct dpi = new ImgSource.IS4DPIStruct();
        dpi.DPIX = dpi.DPIY = 300; dpi.DPIUnits = 1;
        // A positive return means success; the DPI written must read back through GDI+ as 300.
        Assert.True(src.WriteJPG(path, Halves(), 90, dpi, false, 0) > 0);
        using (Bitmap img = new Bitmap(path))
        {
            Near(Color.Red, img.GetPixel(1, 4), 40);
            Near(Color.Blue, img.GetPixel(12, 4), 40);
            Assert.Equal(300, img.HorizontalResolution);
        }
    }

    [Fact]
    public void ReadImage_ConvertsEmbeddedProfileToDefaultProfile()
    {
        // sRGB embedded on writing; the profiles come with Debian's colord-data
        string icc = "/usr/share/color/icc/colord/", path = Path.Combine(dir, "c.jpg");
        byte[] srgb = File.ReadAllBytes(icc + "sRGB.icc");
        ImgSource.ICCProfile profile = new ImgSource.ICCProfile();
        profile.handle = System.Runtime.InteropServices.Marshal.AllocHGlobal(srgb.Length);
        System.Runtime.InteropServices.Marshal.Copy(srgb, 0, profile.handle, srgb.Length);
        profile.ICCLenght = (uint)srgb.Length;
        src.SetOutputICCProfile(ref profile);
        src.WriteJPG(path, Halves(), 90, null, false, 0);
        profile = null;
        src.SetOutputICCProfile(ref profile);

        Near(Color.Red, ((Bitmap)src.ReadImage(path)).GetPixel(1, 4), 40);
        src.DefaultProfile = icc + "SwappedRedAndGreen.icc";
        // With SwappedRedAndGreen as the default profile the read turns red into lime, so the
        // default profile drives conversion of the embedded sRGB.
        Near(Color.Lime, ((Bitmap)src.ReadImage(path)).GetPixel(1, 4), 40);
    }

    [Fact]
    public void Levels_MapsRangeAndCurve()
    {
        Bitmap gray = Fill(5, 3, (x, y) => x < 2 ? Color.FromArgb(110, 110, 110) : Color.FromArgb(64, 64, 64));
        // Input 50 to 200 maps to 0 to 255: (110 - 50) / 150 * 255 = 102.
        Assert.Equal(Color.FromArgb(102, 102, 102), ((Bitmap)src.Levels(gray, 50, 200, 0, 255, 1)).GetPixel(0, 1));
        // Gamma 2 brightens: 255 * (64 / 255)^(1/2) is about 127.7, which rounds to 128.
        Assert.Equal(Color.FromArgb(128, 128, 128), ((Bitmap)src.Levels(gray, 0, 255, 0, 255, 2)).GetPixel(4, 2));
    }

    [Fact]
    public void AutoBrightness_BringsMeanBetweenThresholds()
    {
        Bitmap dark = Fill(5, 3, (x, y) => Color.FromArgb(40, 40, 40));
        // The expected 115 is the midpoint of the thresholds, (30 + 200) / 2.
        Near(Color.FromArgb(115, 115, 115), ((Bitmap)src.AutoBrightness(dark, 30, 200, 0)).GetPixel(4, 2), 1);
    }

    [Fact]
    public void AdjustGamma_RaisesMidtones()
    {
        Bitmap gray = Fill(5, 3, (x, y) => Color.FromArgb(64, 64, 64));
        Near(Color.FromArgb(128, 128, 128), ((Bitmap)src.AdjustGamma(gray, 2, 0)).GetPixel(4, 2), 1);
        // The source keeps its value, so AdjustGamma works on a copy.
        Assert.Equal(Color.FromArgb(64, 64, 64), gray.GetPixel(4, 2));
    }
}
