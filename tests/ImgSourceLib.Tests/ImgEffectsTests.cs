/*
 * Runs ImgEffects filters on small bitmaps built with ImgSourceTests.Fill and checks chosen pixels
 * against values worked out by hand; xUnit creates a fresh fx for every test.
 */
using System.Drawing;
using ImgSourceLib;
using Xunit;

public class ImgEffectsTests
{
    readonly ImgEffects fx = new ImgEffects();

    [Fact]
    public void InvertImage_InvertsEveryChannel()
    {
        Bitmap img = ImgSourceTests.Fill(5, 3, (x, y) => Color.FromArgb(30, 20, 10));
        // Inversion gives 255 minus each channel: 30, 20, 10 becomes 225, 235, 245.
        Assert.Equal(Color.FromArgb(225, 235, 245), ((Bitmap)fx.InvertImage(img)).GetPixel(4, 2));
    }

    [Fact]
    public void MaximumFilter_SpreadsBrightPixel()
    {
        Bitmap img = ImgSourceTests.Fill(5, 5, (x, y) => x == 2 && y == 2 ? Color.White : Color.Black);
        // A window of 3 spreads the white pixel at (2, 2) over x and y 1 to 3; ToArgb is compared
        // because a named Color does not equal an unnamed one with the same value.
        Bitmap res = (Bitmap)fx.MaximumFilter(img, 3, ChannelsEnum.All);
        for (int y = 0; y < 5; y++)
            for (int x = 0; x < 5; x++)
                Assert.Equal(x > 0 && x < 4 && y > 0 && y < 4 ? Color.White.ToArgb() : Color.Black.ToArgb(), res.GetPixel(x, y).ToArgb());
    }

    [Fact]
    public void AutoLevels_StretchesToFullRange()
    {
        Bitmap img = ImgSourceTests.Fill(5, 3, (x, y) => x < 2 ? Color.FromArgb(50, 60, 70) : Color.FromArgb(150, 160, 170));
        // Each channel must be stretched on its own: with one shared range of 50 to 170, green 60
        // would land above 0.
        Bitmap res = fx.AutoLevels(img);
        Assert.Equal(Color.FromArgb(0, 0, 0), res.GetPixel(0, 2));
        Assert.Equal(Color.FromArgb(255, 255, 255), res.GetPixel(4, 0));
    }

    /// <summary>
    /// NoInlining keeps the ImgEffects local here, so nothing refers to it once this returns.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    static Bitmap AutoLevelsOfDroppedEffects(Bitmap img) { return new ImgEffects().AutoLevels(img); }

    [Fact]
    public void AutoLevels_ResultOutlivesTheEffects()
    {
        Bitmap res = null;
        Bitmap img = ImgSourceTests.Fill(5, 3, (x, y) => x < 2 ? Color.FromArgb(50, 60, 70) : Color.FromArgb(150, 160, 170));
        System.Threading.Thread t = new System.Threading.Thread(() => res = AutoLevelsOfDroppedEffects(img));
        t.Start();
        t.Join();
        // The dropped ImgEffects can be finalized before the pixel below is read.
        System.GC.Collect();
        System.GC.WaitForPendingFinalizers();
        Assert.Equal(Color.FromArgb(255, 255, 255), res.GetPixel(4, 0));
    }

    [Fact]
    public void AutoWhiteBalance_KeepsAGreyRamp()
    {
        // A grey ramp is already neutral, so green may move by one level at most.
        Bitmap res = fx.AutoWhiteBalance(ImgSourceTests.Fill(256, 2, (x, y) => Color.FromArgb(x, x, x)));
        for (int x = 0; x < 256; x++)
            Assert.InRange(res.GetPixel(x, 1).G, x - 1, x + 1);
    }

    [Fact]
    public void SoftFocus_BlursBlueLikeRed()
    {
        // Magenta has equal red and blue, so treating both channels alike keeps them equal in
        // every pixel.
        Bitmap res = fx.SoftFocus(ImgSourceTests.Fill(8, 3, (x, y) => x % 2 == 0 ? Color.Black : Color.Magenta), 1, 100, 0);
        for (int x = 0; x < 8; x++)
            Assert.Equal(res.GetPixel(x, 1).R, res.GetPixel(x, 1).B);
    }

    [Fact]
    public void ImageDenoising_KeepsAFramedDiscSymmetric()
    {
        // A disc in a frame one pixel wide
        Bitmap res = (Bitmap)fx.ImageDenoising(ImgSourceTests.Fill(21, 21, (x, y) => (x - 10) * (x - 10) + (y - 10) * (y - 10) <= 25
            || x % 20 == 0 || y % 20 == 0 ? Color.FromArgb(200, 100, 50) : Color.FromArgb(20, 40, 60)), 20, 0.2f, 0.9f, 0.1f, 1.5f, 0.8f, 30, 2, false);
        for (int y = 0; y < 21; y++)
            for (int x = 0; x < 21; x++)
            {
                // Disc and frame mirror about both centre lines, so any asymmetry in the output
                // comes from a direction-dependent step.
                Assert.Equal(res.GetPixel(x, y), res.GetPixel(20 - x, y));
                Assert.Equal(res.GetPixel(x, y), res.GetPixel(x, 20 - y));
            }
    }

    [Fact]
    public void ImageDenoising_KeepsUniformColourAndFlatAreasBesideAHardEdge()
    {
        Bitmap img = ImgSourceTests.Fill(5, 3, (x, y) => Color.FromArgb(30, 120, 200));
        Bitmap res = (Bitmap)fx.ImageDenoising(img, 20, 0.2f, 0.9f, 0.1f, 1.5f, 0.8f, 30, 2, true);
        // The last argument true must leave a uniform image exactly unchanged.
        Assert.Equal(Color.FromArgb(30, 120, 200), res.GetPixel(4, 2));
        // A dark square on a light ground: no streak may run out of or across its edges, so
        // everything 6 pixels or more from an edge keeps its colour.
        Color ground = Color.FromArgb(200, 180, 160), square = Color.FromArgb(30, 30, 40);
        // Positive inside the square from 50 to 120 across and 40 to 110 down, negative outside;
        // (60, 45) gives min(10, 60, 5, 65) = 5.
        System.Func<int, int, int> inside = (x, y) => System.Math.Min(System.Math.Min(x - 50, 120 - x), System.Math.Min(y - 40, 110 - y));
        img = ImgSourceTests.Fill(200, 150, (x, y) => inside(x, y) >= 0 ? square : ground);
        res = (Bitmap)fx.ImageDenoising(img, 20, 0.2f, 0.9f, 0.1f, 1.5f, 0.8f, 30, 2, false);
        for (int y = 0; y < 150; y++)
            for (int x = 0; x < 200; x++)
                if (System.Math.Abs(inside(x, y)) >= 6)
                    Assert.Equal((inside(x, y) > 0 ? square : ground).ToArgb(), res.GetPixel(x, y).ToArgb());
    }
}
