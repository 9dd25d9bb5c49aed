using System;

using System.Drawing;
using System.Drawing.Imaging;

namespace ImgSourceLib
{
    public partial class ImgSource
    {
        // -------------------------------
        // Conversions between color spaces (other than RGB24)
        // -------------------------------

        // Convert an image in HSL space to RGB space
        public Image HSLToRGB(Image src)
        {
            // The output is always 24bpp RGB, whatever the source format. Both bitmaps stay locked
            // until the native call returns, because it writes through the raw Scan0 pointers.
            Bitmap dst = new Bitmap(src.Width, src.Height, PixelFormat.Format24bppRgb);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);
            IntPtr hDst = dstData.Scan0;

            // The source must be a Bitmap, or the cast throws. It is locked read-only as 24bpp,
            // whatever its own format, so its rows have the layout and stride of the destination's.
            BitmapData srcData = ((Bitmap)src).LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                                        ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
            IntPtr hSrc = srcData.Scan0;

            // Only the destination stride is passed, so the native routine reads the source rows
            // with it too. GDI+ pads each row to a multiple of 4 bytes; for example, a 24bpp image
            // 10 pixels wide has a stride of 32, not 30.
            bool ret = IS40_HSLToRGB(hSrc, (uint)src.Width, (uint)src.Height, (uint)dstData.Stride, hDst);

            // Both locks are released before the result is checked, so a failed conversion still
            // leaves the source unlocked.
            dst.UnlockBits(dstData);
            ((Bitmap)src).UnlockBits(srcData);

            if (ret) return dst;
            else return null;
        }

        // Convert single HSL color to RGB space
        public Color HSLToRGBColor(double h, double s, double l)
        {
            byte R = 0;
            byte G = 0;
            byte B = 0;
            // B and G are swapped both here and in FromArgb, which cancels out. The native fourth
            // output becomes red, the fifth green and the sixth blue.
            IS40_HSLToRGBSingle(h, s, l, ref R, ref B, ref G);
            Color retColor = System.Drawing.Color.FromArgb(R, B, G);
            return retColor;
        }

        // Convert an image in HSV space to RGB space
        public Image HSVToRGB(Image src)
        {
            // Same layout as HSLToRGB: a 24bpp output, and both buffers stay locked across the
            // native call.
            Bitmap dst = new Bitmap(src.Width, src.Height, PixelFormat.Format24bppRgb);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);
            IntPtr hDst = dstData.Scan0;

            BitmapData srcData = ((Bitmap)src).LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                                        ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
            IntPtr hSrc = srcData.Scan0;

            // Only the destination stride is passed here, as in HSLToRGB.
            bool ret = IS40_HSVToRGB(hSrc, (uint)src.Width, (uint)src.Height, (uint)dstData.Stride, hDst);

            dst.UnlockBits(dstData);
            ((Bitmap)src).UnlockBits(srcData);

            if (ret) return dst;
            else return null;
        }

        // Convert single HSV color to RGB space 
        public Color HSVToRGBColor(double h, double s, double v)
        {
            byte R = 0;
            byte G = 0;
            byte B = 0;
            // As in HSLToRGBColor, the swapped B and G order cancels against FromArgb, so the
            // outputs map positionally to R, G and B.
            IS40_HSVToRGBSingle(h, s, v, ref R, ref B, ref G);
            Color retColor = System.Drawing.Color.FromArgb(R, B, G);
            return retColor;
        }
    }
}
