/*
 * Checks Utils stride padding and the bits, bytes and channels derived from pixel formats.
 */
using System.Drawing;
using System.Drawing.Imaging;
using ImgSourceLib;
using Xunit;

public class UtilsTests
{
    [Fact]
    public void StrideIsPaddedToFourBytes()
    {
        // 10 gains (4 - 10 % 4) % 4 = 2 to reach 12; a multiple of 4, or 0, gains nothing.
        Assert.Equal(12u, Utils.GetStride(10));
        Assert.Equal(12u, Utils.GetStride(12));
        Assert.Equal(0u, Utils.GetStride(0));
    }

    [Fact]
    public void BitsBytesAndChannelsFollowThePixelFormat()
    {
        using (Bitmap argb = new Bitmap(2, 2, PixelFormat.Format32bppArgb))
        using (Bitmap indexed = new Bitmap(2, 2, PixelFormat.Format8bppIndexed))
        using (Bitmap rgb = new Bitmap(2, 2, PixelFormat.Format24bppRgb))
        {
            Assert.Equal(32, Utils.GetImageBitsPP(argb));
            // 32 bits give 4 bytes, not above 4, so 4 channels stay unhalved.
            Assert.Equal(4, Utils.GetImageChannelsNr(argb));
            Assert.Equal(8, Utils.GetImageBitsPP(indexed));
            Assert.Equal(1, Utils.GetImageBytesPP(indexed));
            Assert.Equal(3, Utils.GetImageChannelsNr(rgb));
        }
    }
}
