/*
 * Converts images to grayscale, 16 bit RGB, 1 bit and 8 bit indexed forms by handing locked pixel
 * buffers to native IS40_ routines. The two in-place grayscale methods copy the source with new
 * Bitmap(src) and convert the copy's pixels. The rest lock the source and a new bitmap of the
 * target format, pass both pointers and strides, and unlock both before returning. The quantizing
 * methods pin an RGBQuad array for the native code to fill and then turn it into the result's
 * palette. Each method returns null when the native routine reports failure, and the
 * palette-building methods also return null if building or setting the palette throws.
 */
using System;

using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace ImgSourceLib
{
    public partial class ImgSource
    {
        // Converts a copy of the supplied image to grayscale.
        public Image ImageToGrayScale(Image src, uint flags)
        {
            // The conversion runs in place on this separate copy, so src keeps its pixels.
            Bitmap dst = new Bitmap(src);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);

            IntPtr hDst = dstData.Scan0;
            uint outStride = (uint)dstData.Stride;

            // The copy's channel count from Utils.GetImageChannelsNr and its own stride describe
            // the buffer to the native routine.
            bool ret = IS40_ImageToGrayScale(hDst, (uint)dst.Width, (uint)dst.Height,
                                             (uint)Utils.GetImageChannelsNr(dst), outStride,
                                             flags);

            dst.UnlockBits(dstData);

            if (ret) return dst;
            else return null;
        }

        // Converts an image to grayscale. The return image is of format 8bppIndexed,
        // or 16bppGrayScale when the source has more than 4 bytes per pixel.
        public Image ImageToGrayScale8Bit(Image src, uint flags)
        {
            // A 24 or 32 bit source, 3 or 4 bytes a pixel, gives 8bppIndexed; a 48 or 64 bit
            // source, 6 or 8 bytes, gives 16bppGrayScale.
            PixelFormat PF = PixelFormat.Format8bppIndexed;
            if (Utils.GetImageBytesPP(src) > 4)
            {
                PF = PixelFormat.Format16bppGrayScale;
            }
            // The source is locked in its own format; its bytes per pixel and stride tell the
            // native routine its layout.
            BitmapData srcData = ((Bitmap)src).LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                                        ImageLockMode.ReadWrite, src.PixelFormat);
            IntPtr hSrc = srcData.Scan0;

            // The destination's stride can differ from the source's: 10 pixels wide gives 12 at 8
            // bits a pixel but 32 at 24 bits.
            Bitmap dst = new Bitmap(src.Width, src.Height, PF);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);

            IntPtr hDst = dstData.Scan0;
            uint outStride = (uint)dstData.Stride;

            bool ret = IS40_ImageToGrayScale8Bit(hSrc, (uint)dst.Width, (uint)dst.Height,
                                                 (uint)Utils.GetImageBytesPP(src), (uint)srcData.Stride,
                                                 hDst, outStride,
                                                 flags);

            // Both bitmaps are unlocked before the palette is set.
            dst.UnlockBits(dstData);
            ((Bitmap)src).UnlockBits(srcData);
            // The 8bpp result gets a gray palette, so each index shows as its own gray level.
            if (PF == PixelFormat.Format8bppIndexed) Utils.SetGrayPalette(dst);

            if (ret) return dst;
            else return null;
        }

        // Converts an image to grayscale using user-supplied component weights.
        // The return image is of format 8bppIndexed, or 16bppGrayScale when the
        // source has more than 4 bytes per pixel.
        public Image ImageToGrayScale8BitWeighted(Image src, double rw, double gw, double bw, uint flags)
        {
            // The result format is chosen as in ImageToGrayScale8Bit.
            PixelFormat PF = PixelFormat.Format8bppIndexed;
            if (Utils.GetImageBytesPP(src) > 4)
            {
                PF = PixelFormat.Format16bppGrayScale;
            }
            BitmapData srcData = ((Bitmap)src).LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                                        ImageLockMode.ReadWrite, src.PixelFormat);
            IntPtr hSrc = srcData.Scan0;

            Bitmap dst = new Bitmap(src.Width, src.Height, PF);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);

            IntPtr hDst = dstData.Scan0;
            uint outStride = (uint)dstData.Stride;

            // The weights go to the native routine unchanged, for example 0.299, 0.587 and 0.114
            // for red, green and blue.
            bool ret = IS40_ImageToGrayScale8BitWeighted(hSrc, (uint)dst.Width, (uint)dst.Height,
                                                         (uint)Utils.GetImageBytesPP(src), (uint)srcData.Stride,
                                                         hDst, outStride,
                                                         rw, gw, bw,
                                                         flags);

            dst.UnlockBits(dstData);
            ((Bitmap)src).UnlockBits(srcData);
            // Only the 8 bit result gets a palette; the 16 bit grayscale format has none.
            if (PF == PixelFormat.Format8bppIndexed) Utils.SetGrayPalette(dst);

            if (ret) return dst;
            else return null;
        }

        // Converts a copy of the supplied image to grayscale with user defined weights.
        public Image ImageToGrayScaleWeighted(Image src, double rw, double gw, double bw, uint flags)
        {
            // As in ImageToGrayScale, the conversion runs in place on a copy, here with the given
            // weights.
            Bitmap dst = new Bitmap(src);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);

            IntPtr hDst = dstData.Scan0;
            uint outStride = (uint)dstData.Stride;

            bool ret = IS40_ImageToGrayScaleWeighted(hDst, (uint)dst.Width, (uint)dst.Height,
                                                     (uint)Utils.GetImageChannelsNr(dst), outStride,
                                                     rw, gw, bw,
                                                     flags);

            dst.UnlockBits(dstData);

            if (ret) return dst;
            else return null;
        }

        // Quantizes from 24 or 32 bit RGB to an 8 bit indexed image.
        public Image QuantizeImgTo8BitImg(Image src, uint nrColors, bool FSDither, uint DitherErrorMax, uint flags)
        {
            // The result is 8 bit indexed whatever the source depth.
            PixelFormat PF = PixelFormat.Format8bppIndexed;

            BitmapData srcData = ((Bitmap)src).LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                                        ImageLockMode.ReadWrite, src.PixelFormat);
            IntPtr hSrc = srcData.Scan0;

            Bitmap dst = new Bitmap(src.Width, src.Height, PF);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);
            IntPtr hDst = dstData.Scan0;

            // The native code fills this 256-entry array; it is pinned so its address stays valid
            // during the call.
            RGBQuad[] rgbPalette = new RGBQuad[256];
            GCHandle palHandle = GCHandle.Alloc(rgbPalette, GCHandleType.Pinned);
            IntPtr hrgbPalette = palHandle.AddrOfPinnedObject();

            uint actualNrColors = 0; 

            bool bRet;
            
            // Sources with 4 or 8 bytes a pixel go to the RGBA routine, which reports through
            // actualNrColors how many colors it used.
            if (Utils.GetImageBytesPP(src) == 4 || Utils.GetImageBytesPP(src) == 8)
            {
                bRet = IS40_QuantizeRGBATo8Bit(hSrc, (uint)dst.Width, (uint)dst.Height,
                                               (uint)srcData.Stride, hDst, (uint)dstData.Stride, nrColors,
                                               hrgbPalette, FSDither, 
                                               ref actualNrColors, flags);
            }
            else
            {
                // The RGB routine takes dithering as a number, 1 for true and 0 for false;
                // DitherErrorMax is passed only on this path.
                uint ditherFlag = 0;
                if (FSDither) ditherFlag = 1;
                bRet = IS40_QuantizeRGBTo8Bit(hSrc, (uint)dst.Width, (uint)dst.Height,
                                              (uint)srcData.Stride, hDst, (uint)dstData.Stride, nrColors,
                                              hrgbPalette, ditherFlag, DitherErrorMax, flags);
                // The RGB routine reports no count, so nrColors is taken as the number of palette
                // entries.
                actualNrColors = nrColors;
            }

            // Once the call returns the array no longer has to stay in place; its filled entries
            // are still read as a managed array below.
            palHandle.Free();

            dst.UnlockBits(dstData);
            ((Bitmap)src).UnlockBits(srcData);

            // The palette is sized to the colors used; with 16 colors the first 16 entries are
            // copied.
            RGBQuad[] rgbRequestedPalette = new RGBQuad[actualNrColors];

            // On failure null is returned before any palette work.
            if (bRet == false) return null;
            // If actualNrColors is above 256, Array.Copy throws and the catch returns null.
            try
            {
                Array.Copy(rgbPalette, rgbRequestedPalette, actualNrColors);
                ColorPalette PAL = Utils.RGBQuadToPalette(rgbRequestedPalette);
                dst.Palette = PAL;
                return dst;
            }
            catch
            {
                return null;
            }
        }

        // Converts RGB24 image to RGB16 (565) or XRGB1555
        public Image RGB24ToRGB16(Image src, bool X555, bool SetHighBitIn555)
        {
            // The result is 565 unless X555 asks for 555; SetHighBitIn555 is passed on to the
            // native routine.
            PixelFormat PF = PixelFormat.Format16bppRgb565;
            if (X555) PF = PixelFormat.Format16bppRgb555;

            BitmapData srcData = ((Bitmap)src).LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                                        ImageLockMode.ReadWrite, src.PixelFormat);
            IntPtr hSrc = srcData.Scan0;

            Bitmap dst = new Bitmap(src.Width, src.Height, PF);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);
            IntPtr hDst = dstData.Scan0;

            // Only width and height describe the buffers; no stride is passed for either bitmap.
            bool bRet = IS40_RGB24ToRGB16(hSrc, (uint)dst.Width, (uint)dst.Height, hDst, X555, SetHighBitIn555);

            dst.UnlockBits(dstData);
            ((Bitmap)src).UnlockBits(srcData);

            if (bRet) return dst;
            else return null;
        }

        // Converts an RGB image to a 1 bit image, using the conversion mode k.
        public Image RGBTo1Bit(Image src, uint k, uint flags)
        {
            // Converts to a 1 bit indexed image, with k and flags passed to the native routine
            // unchanged.
            PixelFormat PF = PixelFormat.Format1bppIndexed;

            BitmapData srcData = ((Bitmap)src).LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                                        ImageLockMode.ReadWrite, src.PixelFormat);
            IntPtr hSrc = srcData.Scan0;

            Bitmap dst = new Bitmap(src.Width, src.Height, PF);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);
            IntPtr hDst = dstData.Scan0;

            // Each stride is passed; a 1 bit row 10 pixels wide needs 2 bytes, padded to a stride
            // of 4.
            bool bRet = IS40_RGBTo1Bit(hSrc, (uint)dst.Width, (uint)dst.Height,
                                       (uint)srcData.Stride, hDst, (uint)dstData.Stride, k, flags);

            dst.UnlockBits(dstData);
            ((Bitmap)src).UnlockBits(srcData);

            if (bRet) return dst;
            else return null; 
        }

        // Quantizes an RGB image to an 8 bit indexed image with nrColors colors, without dithering.
        public Image RGBTo8BitBestFit(Image src, uint nrColors, uint flags)
        {
            // Quantizes to nrColors colors in an 8 bit indexed image through one native call, with
            // no dithering argument.
            PixelFormat PF = PixelFormat.Format8bppIndexed;

            BitmapData srcData = ((Bitmap)src).LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                                        ImageLockMode.ReadWrite, src.PixelFormat);
            IntPtr hSrc = srcData.Scan0;

            Bitmap dst = new Bitmap(src.Width, src.Height, PF);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);
            IntPtr hDst = dstData.Scan0;

            // All 256 entries become the result's palette, whatever nrColors is.
            RGBQuad[] rgbPalette = new RGBQuad[256];
            GCHandle palHandle = GCHandle.Alloc(rgbPalette, GCHandleType.Pinned);
            IntPtr hrgbPalette = palHandle.AddrOfPinnedObject();

            bool bRet = IS40_RGBTo8BitBestFit(hSrc, (uint)dst.Width, (uint)dst.Height,
                                       (uint)srcData.Stride, hDst, (uint)dstData.Stride,
                                              nrColors, hrgbPalette, flags);

            palHandle.Free();

            dst.UnlockBits(dstData);
            ((Bitmap)src).UnlockBits(srcData);

            if (bRet == false) return null;
            try
            {
                // If building or setting the palette throws, null is returned instead.
                ColorPalette PAL = Utils.RGBQuadToPalette(rgbPalette);
                dst.Palette = PAL;
                return dst;
            }
            catch
            {
                return null;
            }
        }

        // Quantizes an RGB image to an 8 bit indexed image with dithering.
        public Image RGBTo8BitDithered(Image src, uint nrColors, uint ditherStyle, uint ditherErrorMax, uint flags)
        {
            // Works as RGBTo8BitBestFit does, but also passes ditherStyle and ditherErrorMax to
            // the native routine.
            PixelFormat PF = PixelFormat.Format8bppIndexed;

            BitmapData srcData = ((Bitmap)src).LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                                        ImageLockMode.ReadWrite, src.PixelFormat);
            IntPtr hSrc = srcData.Scan0;

            Bitmap dst = new Bitmap(src.Width, src.Height, PF);
            BitmapData dstData = dst.LockBits(new Rectangle(0, 0, src.Width, src.Height),
                                              ImageLockMode.ReadWrite, dst.PixelFormat);
            IntPtr hDst = dstData.Scan0;

            RGBQuad[] rgbPalette = new RGBQuad[256];
            GCHandle palHandle = GCHandle.Alloc(rgbPalette, GCHandleType.Pinned);
            IntPtr hrgbPalette = palHandle.AddrOfPinnedObject();

            bool bRet = IS40_RGBTo8BitDithered(hSrc, (uint)dst.Width, (uint)dst.Height,
                                       (uint)srcData.Stride, hDst, (uint)dstData.Stride,
                                              nrColors, hrgbPalette, ditherStyle, 
                                              ditherErrorMax, flags);

            palHandle.Free();

            dst.UnlockBits(dstData);
            ((Bitmap)src).UnlockBits(srcData);

            if (bRet == false) return null;
            try
            {
                // As in RGBTo8BitBestFit, all 256 entries of the filled array become the palette.
                ColorPalette PAL = Utils.RGBQuadToPalette(rgbPalette);
                dst.Palette = PAL;
                return dst;
            }
            catch
            {
                return null;
            }
        }

    }
}
