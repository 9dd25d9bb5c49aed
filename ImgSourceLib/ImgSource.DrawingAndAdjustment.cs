/*
 * Draws images onto a Graphics surface, and draws on, adjusts and filters images, by handing
 * locked pixel buffers to native IS40_ routines. Each method locks a bitmap's bits and passes
 * Scan0, width, height and stride, plus bytes per pixel where the routine takes it, then unlocks.
 * The screen-drawing methods bracket the native call with GetHdc and ReleaseHdc. The adjustment
 * methods either work on an image through the InplacePreprocessImage and InplacePostprocessImage
 * pair, or through PreprocessImage and PostprocessImage, whose data carries separate source and
 * destination pointers and strides. In both pairs the native result goes to the post step.
 */
using System;

using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace ImgSourceLib
{
    public partial class ImgSource
    {
        // -------------------------------
        // Image Conversion and Transformation
        // -------------------------------

        public bool DrawImage(Graphics gr, Image srcImg, int xPos, int yPos, IntPtr pal)
        {
            // Only the width, height and palette of this clone are read. The pixels are read from
            // srcData. It is made before the source is locked, since a locked bitmap can't be cloned.
            Image tmp = (Image)srcImg.Clone();

            // The source is locked in its own pixel format, so the buffer layout matches the bit
            // depth that picks the routine below.
            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                           ImageLockMode.ReadWrite, srcImg.PixelFormat);
            // The bit depth picks the native routine: 1 and 8 bit images are indexed and also take
            // a palette, 24 bit goes to the RGB routine, and 32 bit or any other depth goes to the
            // RGBA routine.
            uint bitsPP = (uint)Utils.GetImageBitsPP(srcImg);
            bool bRet;

            switch (bitsPP)
            {
                case 1:
                    // For indexed images the image's own palette, as RGBQUADs, and the caller's
                    // palette handle pal are both passed.
                    bRet = IS40_Draw1Bit(gr.GetHdc(), srcData.Scan0,
                                         (uint)tmp.Width, (uint)tmp.Height, (uint)srcData.Stride,
                                         Utils.PaletteToRGBQuad(tmp.Palette), xPos, yPos, pal);
                    break;
                // As in the 1 bit case, the clone's palette is converted to RGBQUADs and passed
                // along with pal.
                case 8:
                    bRet = IS40_Draw8Bit(gr.GetHdc(), srcData.Scan0,
                                         (uint)tmp.Width, (uint)tmp.Height, (uint)srcData.Stride,
                                         Utils.PaletteToRGBQuad(tmp.Palette), xPos, yPos, pal);
                    break;
                case 24:
                    bRet = IS40_DrawRGB(gr.GetHdc(), srcData.Scan0,
                                        (uint)tmp.Width, (uint)tmp.Height, (uint)srcData.Stride,
                                        xPos, yPos, pal);
                    break;
                case 32:
                    bRet = IS40_DrawRGBA(gr.GetHdc(), srcData.Scan0,
                                         (uint)tmp.Width, (uint)tmp.Height, (uint)srcData.Stride,
                                         xPos, yPos, pal);
                    break;
                // Depths other than 1, 8 and 24, such as 16 or 48, reach the RGBA routine with
                // their own stride from the lock.
                default:
                    bRet = IS40_DrawRGBA(gr.GetHdc(), srcData.Scan0,
                                         (uint)tmp.Width, (uint)tmp.Height, (uint)srcData.Stride,
                                         xPos, yPos, pal);
                    break;
            }
            ((Bitmap)srcImg).UnlockBits(srcData);
            // The clone was needed only for its size and palette, so it is disposed once the draw
            // is done.
            tmp.Dispose();

            // Each case called GetHdc once; this releases that device context. While it is held,
            // GDI+ drawing calls on gr can't be made.
            gr.ReleaseHdc();
            return bRet;
        }

        /// <summary>
        /// Draws an ellipse on a copy of the image, around center with the two radii, filled or
        /// not. colorSpec goes over as its 32 bit Color.ToArgb value; for example, opaque red
        /// becomes 0xFFFF0000.
        /// </summary>
        public Image DrawEllipse(Image srcImg, Color colorSpec, Point center, uint horizRadius, uint vertRadius, bool fill,
                          double opacity, RGBQuad[] pal, uint flags)
        {
            // The clone is what gets locked, drawn on and returned, so srcImg keeps its pixels.
            Image img = (Image)srcImg.Clone();
            uint bitsPP = (uint)Utils.GetImageBitsPP(srcImg);
            BitmapData bmpData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height),
                                                        ImageLockMode.ReadWrite, img.PixelFormat);
            bool ret;
            
            // A null pal is passed with a size of 0; otherwise the size is its number of entries.
            uint palSize = 0;
            if (pal == null)
                palSize = 0;
            else palSize = (uint)pal.GetLength(0);

            switch (bitsPP)
            {
                // 1 bit images use their own routine, which takes no bytes per pixel, opacity or
                // palette.
                case 1:
                    ret = IS40_DrawEllipseOn1Bit(bmpData.Scan0, (uint)img.Width, (uint)img.Height, (uint)bmpData.Stride, (uint)colorSpec.ToArgb(), 
                                                 ref center, horizRadius, vertRadius, 
                                                 fill, flags);
                    break;
                // Bytes per pixel are bitsPP / 8 in integer division: 24 bit gives 3, 32 bit gives
                // 4 and 8 bit gives 1.
                default:
                    ret = IS40_DrawEllipseOnImage(bmpData.Scan0, (uint)img.Width, (uint)img.Height, bitsPP / 8, (uint)bmpData.Stride, (uint)colorSpec.ToArgb(), 
                                                 ref center, horizRadius, vertRadius,
                                                 fill, opacity, pal, palSize, flags);
                    break;
            }
            
            ((Bitmap)img).UnlockBits(bmpData);

            // The drawn clone is returned only when the native routine reports success; otherwise
            // the result is null.
            if (ret) return img;
            else return null;
        }

        /// <summary>
        /// Draws Bmp at xPos, yPos with the output size outWidth by outHeight, through a GDI bitmap
        /// handle.
        /// </summary>
        public bool DrawBitmap(Graphics gr, Bitmap Bmp, int xPos, int yPos, uint outWidth, uint outHeight, IntPtr pal)
        {
            // The native draw takes a GDI bitmap handle; one is made from Bmp and deleted after
            // the draw.
            IntPtr hBmp = Bmp.GetHbitmap();

            bool ret = IS40_DrawHBITMAP(gr.GetHdc(), hBmp, xPos, yPos, outWidth, outHeight, pal);
            gr.ReleaseHdc();

            // GetHbitmap creates a GDI object that the garbage collector does not free, so
            // DeleteObject must run after each draw.
            DeleteObject(hBmp);

            return ret;
        }

        /// <summary>
        /// Works as DrawBitmap does, but also passes the start point srcXStart, srcYStart in Bmp.
        /// </summary>
        public bool DrawBitmapCropped(Graphics gr, Bitmap Bmp, int xPos, int yPos, uint srcXStart, uint srcYStart, uint outWidth, uint outHeight, IntPtr pal)
        {
            IntPtr hBmp = Bmp.GetHbitmap();

            bool ret = IS40_DrawHBITMAPCropped(gr.GetHdc(), hBmp, xPos, yPos, 
                                               srcXStart, srcYStart, outWidth, outHeight, 
                                               pal);
            gr.ReleaseHdc();

            DeleteObject(hBmp);

            return ret;
        }

        /// <summary>
        /// Draws a line from start to end on a copy of the image; as in DrawEllipse, 1 bit images
        /// use a routine without bytes per pixel.
        /// </summary>
        public Image DrawLine(Image srcImg, Color colorSpec, Point start, Point end, uint flags)
        {
            Image img = (Image)srcImg.Clone();
            uint bitsPP = (uint)Utils.GetImageBitsPP(srcImg);
            BitmapData bmpData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height),
                                                        ImageLockMode.ReadWrite, img.PixelFormat);
            bool ret;

            switch (bitsPP)
            {
                case 1:
                    ret = IS40_DrawLineOn1Bit(bmpData.Scan0, (uint)img.Width, (uint)img.Height,
                                              (uint)bmpData.Stride, (uint)colorSpec.ToArgb(),
                                              ref start, ref end, flags);
                    break;
                // For other depths bytes per pixel are bitsPP / 8, for example 3 for a 24 bit
                // image.
                default:
                    ret = IS40_DrawLineOnImage(bmpData.Scan0, (uint)img.Width, (uint)img.Height,
                                               bitsPP / 8, (uint)bmpData.Stride, (uint)colorSpec.ToArgb(),
                                               ref start, ref end, flags);
                    break;
            }

            ((Bitmap)img).UnlockBits(bmpData);

            if (ret) return img;
            else return null;
        }

        /// <summary>
        /// Draws Bmp through a GDI handle, passing clrTransparent as its Color.ToArgb value; the
        /// handle is deleted after the draw.
        /// </summary>
        public bool DrawTransparentBitmap(Graphics gr, Bitmap Bmp, int xPos, int yPos, Color clrTransparent)
        {
            IntPtr hBmp = Bmp.GetHbitmap();
            bool ret = IS40_DrawTransparentBitmap(gr.GetHdc(), hBmp, xPos, yPos, (uint)clrTransparent.ToArgb());
            gr.ReleaseHdc();
            DeleteObject(hBmp);
            return ret;
        }

        public bool DrawTransparentImage(Graphics gr, Image srcImg, int xPos, int yPos, Color clrTransparent)
        {
            // The RGB routine reads 3 bytes a pixel, so other formats are drawn from a 24 bit copy.
            Bitmap rgbImg = (Bitmap)Utils.BitmapTo24Bits(srcImg);
            BitmapData srcData = rgbImg.LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                           ImageLockMode.ReadWrite, rgbImg.PixelFormat);
            bool ret = IS40_DrawTransparentRGB(gr.GetHdc(), srcData.Scan0, (uint)srcImg.Width, (uint)srcImg.Height, (uint)srcData.Stride, xPos, yPos, (uint)clrTransparent.ToArgb());
            gr.ReleaseHdc();
            rgbImg.UnlockBits(srcData);
            // The check allows for BitmapTo24Bits handing back srcImg itself; only a separate copy
            // is disposed, so the caller's image stays usable.
            if (rgbImg != srcImg)
                rgbImg.Dispose();
            return ret;
        }

        /// <summary>
        /// Draws srcImg at xPos, yPos stretched to outWidth by outHeight. The routine is chosen by
        /// bit depth as in DrawImage, except that depths other than 1, 8 and 24 are drawn from a 24
        /// bit copy.
        /// </summary>
        public bool StretchDraw(Graphics gr, Image srcImg, int xPos, int yPos, uint outWidth, uint outHeight)
        {
            // Cloned before the source is locked, since a locked bitmap can't be cloned.
            Image tmp = (Image)srcImg.Clone();

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                           ImageLockMode.ReadWrite, srcImg.PixelFormat);
            uint bitsPP = (uint)Utils.GetImageBitsPP(srcImg);
            bool bRet;

            switch (bitsPP)
            {
                case 1:
                    bRet = IS40_StretchDraw1Bit(gr.GetHdc(), srcData.Scan0,
                                             (uint)tmp.Width, (uint)tmp.Height, (uint)srcData.Stride,
                                             Utils.PaletteToRGBQuad(tmp.Palette), xPos, yPos, outWidth, outHeight);
                    break;
                case 8:
                    bRet = IS40_StretchDraw8Bit(gr.GetHdc(), srcData.Scan0,
                                             (uint)tmp.Width, (uint)tmp.Height, (uint)srcData.Stride,
                                             Utils.PaletteToRGBQuad(tmp.Palette), xPos, yPos, outWidth, outHeight);
                    break;
                case 24:
                    bRet = IS40_StretchDrawRGB(gr.GetHdc(), srcData.Scan0,
                                            (uint)tmp.Width, (uint)tmp.Height, (uint)srcData.Stride,
                                            xPos, yPos, outWidth, outHeight);
                    break;
                default:
                    // The RGB routine reads 3 bytes a pixel, so other depths are drawn from a 24 bit
                    // copy of the clone.
                    Bitmap rgbImg = (Bitmap)Utils.ConvertTo24Bits(tmp);
                    // The copy has its own stride, so rgbData.Stride is passed rather than
                    // srcData.Stride; a 10 pixel wide 24 bit copy has a stride of 32.
                    BitmapData rgbData = rgbImg.LockBits(new Rectangle(0, 0, rgbImg.Width, rgbImg.Height),
                                                         ImageLockMode.ReadOnly, rgbImg.PixelFormat);
                    bRet = IS40_StretchDrawRGB(gr.GetHdc(), rgbData.Scan0,
                                            (uint)tmp.Width, (uint)tmp.Height, (uint)rgbData.Stride,
                                             xPos, yPos, outWidth, outHeight);
                    // The copy is unlocked and disposed inside this case, since nothing else
                    // refers to it.
                    rgbImg.UnlockBits(rgbData);
                    rgbImg.Dispose();
                    break;
            }
            ((Bitmap)srcImg).UnlockBits(srcData);
            tmp.Dispose();

            // Releases the device context taken in whichever case ran.
            gr.ReleaseHdc();

            return bRet;
        }

        // Applies a gamma correction to a copy of the image.
        public Image AdjustGamma(Image srcImg, double gamma, uint flags)
        {
            // The clone is processed in place: InplacePreprocessImage fills procData with the
            // pixel pointer, bytes per pixel and stride used by the native call.
            Image img = (Image)srcImg.Clone();
            InplaceProcessData procData;
            InplacePreprocessImage(img, out procData);

            bool ret = IS40_AdjustGamma(procData.hSrc, (uint)img.Width, (uint)img.Height,
                                        procData.BPP, procData.inStride, gamma, flags);

            return InplacePostprocessImage(ret, procData);
        }

        // Adjusts brightness and contrast of a copy of the image. Both values are given in percent.
        public Image AdjustBrightnessContrast(Image srcImg, int brightness, int contrast, uint flags)
        {
            // Percent becomes a fraction: brightness 25 gives 0.25 and contrast -50 gives -0.5.
            double dContrast = contrast / 100d;
            double dBrightness = brightness / 100d;

            Image img = (Image)srcImg.Clone();
            InplaceProcessData procData;
            InplacePreprocessImage(img, out procData);

            bool ret = IS40_AdjustBrightnessContrast(procData.hSrc, (uint)img.Width, (uint)img.Height,
                                                     procData.BPP, procData.inStride,
                                                     dBrightness, dContrast, flags);

            return InplacePostprocessImage(ret, procData);
        }

        // Maps inMin..inMax to outMin..outMax (0 to 255) on a copy of the image, through the
        // gamma curve adjust (1 is linear, above 1 brightens the midtones).
        public Image Levels(Image srcImg, int inMin, int inMax, int outMin, int outMax, double adjust)
        {
            // One 256-entry table maps each 8 bit input value to its output value.
            byte[] lut = new byte[256];
            for (int i = 0; i < 256; i++)
            {
                // v is where i lies between inMin and inMax, clamped to 0..1; the divisor is kept
                // at least 1, so inMax equal to inMin can't divide by zero. For inMin 50, inMax
                // 200 and i 125, v is 75 / 150 = 0.5.
                double v = Math.Min(Math.Max((i - inMin) / (double)Math.Max(inMax - inMin, 1), 0), 1);
                // v is raised to 1 / adjust and scaled into outMin..outMax. With adjust 2, 0.5
                // becomes about 0.707, and with outMin 0 and outMax 255 the entry is Round(180.3)
                // = 180.
                lut[i] = (byte)Math.Round(outMin + (outMax - outMin) * Math.Pow(v, 1 / adjust));
            }

            // The same table goes to all three channels; ApplyLUTsToImage applies it to a clone.
            return ApplyLUTsToImage(srcImg, new byte[][] { lut, lut, lut });
        }

        // Brings the mean brightness of a 24 bit copy of the image to the middle of the two
        // thresholds (0 to 255).
        public Image AutoBrightness(Image srcImg, uint lowThreshold, uint highThreshold, uint mode)
        {
            // The RGB routine takes no bytes per pixel, so the image is brought to 24 bits first;
            // that result, not srcImg as passed, is what gets processed.
            Image img = Utils.ConvertTo24Bits(srcImg);
            InplaceProcessData procData;
            InplacePreprocessImage(img, out procData);

            bool ret = IS40_AutoBrightnessRGB(procData.hSrc, (uint)img.Width, (uint)img.Height,
                                              procData.inStride, lowThreshold, highThreshold, mode);

            return InplacePostprocessImage(ret, procData);
        }

        /// <summary>
        /// Convolves the image with filter and k, writing to a separate destination through the
        /// PreprocessImage pair; flags goes over as its uint value.
        /// </summary>
        public Image ApplyConvolutionFilterToImage(Image srcImg, double[,] filter, double k, ChannelsEnum flags)
        {
            ProcessData procData;
            PreprocessImage(srcImg, out procData);

            // GetLength(0) counts rows, so filter is indexed [y, x]; a 3 by 5 array is 3 high and
            // 5 wide.
            int filterHeight = filter.GetLength(0);
            int filterWidth = filter.GetLength(1);

            bool ret = IS40_ApplyConvolutionFilterToImage(procData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height,
                                                          procData.BPP, procData.inStride,
                                                          procData.hDst, procData.outStride,
                                                          (uint)filterWidth, (uint)filterHeight,
                                                          filter, k, (uint)flags);

            return PostprocessImage(ret, procData);
        }

        private Image ApplyLUTAndCrossoverMatrixToRGB(Image srcImg, byte[] LUT, double[,] matrix)
        {
            ProcessData procData;
            PreprocessImage(srcImg, out procData);

            // Only the source pointer and stride reach the native routine; procData still goes to
            // PostprocessImage along with the result.
            bool ret = IS40_ApplyLUTAndCrossoverMatrixToRGB(procData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height,
                                                            procData.inStride, LUT, matrix);

            return PostprocessImage(ret, procData);
        }

        // Applies one 8 bit lookup table per channel to a copy of the image.
        public Image ApplyLUTsToImage(Image srcImg, byte[][] LUT)
        {
            // The tables are applied to this clone, so srcImg keeps its pixels.
            Image img = (Image)srcImg.Clone();
            InplaceProcessData procData;
            InplacePreprocessImage(img, out procData);

            // Each table is pinned so the garbage collector can't move it while the native code
            // reads it through a raw pointer. LUT needs at least three entries, or the indexing
            // throws.
            GCHandle hLut0 = GCHandle.Alloc(LUT[0], GCHandleType.Pinned);
            GCHandle hLut1 = GCHandle.Alloc(LUT[1], GCHandleType.Pinned);
            GCHandle hLut2 = GCHandle.Alloc(LUT[2], GCHandleType.Pinned);

            IntPtr[] lutPtrs = new IntPtr[3];
            lutPtrs[0] = hLut0.AddrOfPinnedObject();
            lutPtrs[1] = hLut1.AddrOfPinnedObject();
            lutPtrs[2] = hLut2.AddrOfPinnedObject();
            // The pointer array is pinned too, and its address is passed, so the native code
            // receives a pointer to three table pointers.
            GCHandle hLutPtrs = GCHandle.Alloc(lutPtrs, GCHandleType.Pinned);

            // The last argument is 0 for these 8 bit tables; the 16 bit methods pass 512.
            bool ret = IS40_ApplyLUTsToImage(procData.hSrc, (uint)img.Width, (uint)img.Height,
                                             procData.BPP, procData.inStride,
                                             hLutPtrs.AddrOfPinnedObject(), 0);

            // Every handle is freed after the call; a pinned handle left allocated keeps its array
            // from moving or being collected.
            hLutPtrs.Free();
            hLut2.Free();
            hLut1.Free();
            hLut0.Free();

            return InplacePostprocessImage(ret, procData);
        }

        // Applies one 16 bit lookup table per channel to the image.
        public Image ApplyLUTsToImage16(Image srcImg, ushort[][] LUT)
        {
            // No clone is made here, so the native call writes into srcImg's own pixels.
            Image img = srcImg;
            InplaceProcessData procData;
            InplacePreprocessImage(img, out procData);

            GCHandle hLut0 = GCHandle.Alloc(LUT[0], GCHandleType.Pinned);
            GCHandle hLut1 = GCHandle.Alloc(LUT[1], GCHandleType.Pinned);
            GCHandle hLut2 = GCHandle.Alloc(LUT[2], GCHandleType.Pinned);

            IntPtr[] lutPtrs = new IntPtr[3];
            lutPtrs[0] = hLut0.AddrOfPinnedObject();
            lutPtrs[1] = hLut1.AddrOfPinnedObject();
            lutPtrs[2] = hLut2.AddrOfPinnedObject();
            GCHandle hLutPtrs = GCHandle.Alloc(lutPtrs, GCHandleType.Pinned);

            // BPP and inStride are halved so they count 16 bit samples rather than bytes; a BPP of
            // 6 gives 3, and a 60 byte stride gives 30.
            bool ret = IS40_ApplyLUTsToImage(procData.hSrc, (uint)img.Width, (uint)img.Height,
                                             procData.BPP / 2, procData.inStride / 2,
                                             hLutPtrs.AddrOfPinnedObject(), 512);

            hLutPtrs.Free();
            hLut2.Free();
            hLut1.Free();
            hLut0.Free();

            return InplacePostprocessImage(ret, procData);
        }

        // Applies the same 16 bit lookup table to the given number of channels of the image.
        public Image ApplyLUTToImage16(Image srcImg, ushort[] LUT, int channels)
        {
            // As in ApplyLUTsToImage16, srcImg itself is processed, not a copy.
            Image img = srcImg;
            InplaceProcessData procData;
            InplacePreprocessImage(img, out procData);

            // The one table is pinned once for each channel with its own handle, so with channels
            // 3, lutPtrs holds three equal addresses; pinning one array more than once is allowed.
            IntPtr[] lutPtrs = new IntPtr[channels];
            GCHandle[] hLuts = new GCHandle[channels];
            for (int i = 0; i < channels; i++)
            {
                hLuts[i] = GCHandle.Alloc(LUT, GCHandleType.Pinned);
                lutPtrs[i] = hLuts[i].AddrOfPinnedObject();
            }
            GCHandle hLutPtrs = GCHandle.Alloc(lutPtrs, GCHandleType.Pinned);

            bool ret = IS40_ApplyLUTsToImage(procData.hSrc, (uint)img.Width, (uint)img.Height,
                                             procData.BPP / 2, procData.inStride / 2,
                                             hLutPtrs.AddrOfPinnedObject(), 512);

            // Each handle from the loop is freed, then the handle of the pointer array.
            for (int i = 0; i < channels; i++)
            {
                hLuts[i].Free();
            }
            hLutPtrs.Free();

            return InplacePostprocessImage(ret, procData);
        }

        /// <summary>
        /// Applies matrix with doFeedback and feedback, writing to a separate destination through
        /// the PreprocessImage pair; flags goes over as its uint value.
        /// </summary>
        public Image ApplyMatrixToImage(Image srcImg, uint doFeedback, double feedback, double[] matrix, ChannelsEnum flags)
        {
            ProcessData procData;
            PreprocessImage(srcImg, out procData);

            bool ret = IS40_ApplyMatrixToImage(procData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height,
                                               procData.BPP, procData.inStride,
                                               procData.hDst, procData.outStride,
                                               doFeedback, feedback, matrix, (uint)flags);

            return PostprocessImage(ret, procData);
        }
    }
}
