using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace ImgSourceLib
{
    /// <summary>
    /// Helpers that convert between System.Drawing pixel formats and palettes and the RGBQuad
    /// layout passed to the native library.
    /// </summary>
    class Utils
    {
        #region SDK internal use utilities
        /// <summary>
        /// Maps a pixel format to its bits per pixel; any format not listed, including 16bpp
        /// grayscale and 16bpp ARGB1555, yields 0.
        /// </summary>
        public static Int32 GetImageBitsPP(Image img)
        {
            Int32 bitsPerPixel = 0;
            switch (img.PixelFormat)
            {
                case PixelFormat.Format1bppIndexed:
                    bitsPerPixel = 1;
                    break;
                case PixelFormat.Format8bppIndexed:
                    bitsPerPixel = 8;
                    break;
                case PixelFormat.Format4bppIndexed:
                    bitsPerPixel = 4;
                    break;
                case PixelFormat.Format16bppRgb565:
                case PixelFormat.Format16bppRgb555:
                    bitsPerPixel = 16;
                    break;
                case PixelFormat.Format24bppRgb:
                    bitsPerPixel = 24;
                    break;
                case PixelFormat.Format32bppRgb:
                case PixelFormat.Format32bppArgb:
                    bitsPerPixel = 32;
                    break;
                case PixelFormat.Format48bppRgb:
                    bitsPerPixel = 48;
                    break;
                case PixelFormat.Format64bppArgb:
                    bitsPerPixel = 64;
                    break;
            }
            return bitsPerPixel;
        }

        /// <summary>
        /// Builds a 256-entry ColorPalette from an RGBQuad array; the array must hold at least 256
        /// entries or indexing throws.
        /// </summary>
        public static ColorPalette RGBQuadToPalette(RGBQuad[] palette)
        {
            // A throwaway 8bpp indexed bitmap is the only way to obtain a ColorPalette instance,
            // since that class has no public constructor.
            Bitmap bmp = new Bitmap(1, 1, PixelFormat.Format8bppIndexed);
            ColorPalette colorPalette = bmp.Palette;
            if(colorPalette == null)
            {
                bmp.Dispose();
                return null;
            }
            for (int i = 0; i < 256; i++)
            {
                // The reserved byte is used as alpha, so a palette whose reserved bytes are all
                // zero produces fully transparent colors.
                colorPalette.Entries[i] = Color.FromArgb(palette[i].rgbRes, palette[i].rgbRed, palette[i].rgbGreen, palette[i].rgbBlue);
            }
            bmp.Dispose();
            return colorPalette;
        }

        /// <summary>
        /// Always returns 256 entries; entries beyond the source palette stay zeroed, and the
        /// reserved byte is never set.
        /// </summary>
        public static RGBQuad[] PaletteToRGBQuad(ColorPalette palette)
        {
            RGBQuad[] bmpPalette = new RGBQuad[256];
            Int32 entries = palette.Entries.GetLength(0);
            // Stops at 256 so a larger palette cannot overrun the fixed-size array.
            for (Int32 i = 0; i < entries && i < 256; i++)
            {
                bmpPalette[i].rgbRed = palette.Entries[i].R;
                bmpPalette[i].rgbGreen = palette.Entries[i].G;
                bmpPalette[i].rgbBlue = palette.Entries[i].B;
            }
            return bmpPalette;
        }
        #endregion
    }
}
