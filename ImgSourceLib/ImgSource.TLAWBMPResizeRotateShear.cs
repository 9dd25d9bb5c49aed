/*
 * Wraps native IS40_ image routines for a partial ImgSource class: reading TIFF tiles or strips,
 * TLA and WBMP files, writing TIFF and WBMP, and resizing, rotating and shearing GDI+ bitmaps. The
 * read methods open a source object with OpenFileSource, let the native side allocate a pixel
 * buffer and fill a pinned 256-entry palette, wrap that buffer in a temporary Bitmap, copy it into
 * a Bitmap that owns its own pixels, then free the buffer and close the source. The transform
 * methods usually allocate the destination Bitmap in managed code first, lock both source and
 * destination with LockBits, pass each Scan0 and stride to the native routine, and unlock both
 * before checking the native result. Any palette is converted to an RGBQuad array with
 * Utils.PaletteToRGBQuad and passed alongside its entry count. Most methods report a native
 * failure by returning null rather than by throwing.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace ImgSourceLib
{
    #region ImgSource Class
    public partial class ImgSource
    {
        /// <summary>
        /// Reads one tile or strip from an open TIFF handle into a new Bitmap. The native call
        /// reports the width and height, fills the pinned palette and returns an unmanaged pixel
        /// buffer, which this method frees with Marshal.FreeHGlobal whether the copy succeeds or
        /// not. The bit depth comes from tiff.tiffDim and selects the GDI+ format: 1, 8, 16, 24 and
        /// 32 bits map to their matching formats, and any other depth is treated as 24-bit RGB. If
        /// building the bitmap throws, null is returned.
        /// </summary>
        public Image ReadTIFFTileOrStrip_TR(HDTIFF tiff, UInt32 xposOrStripIndex, UInt32 ypos, UInt32 flags)
        {
            Bitmap bmp = null;
            Bitmap cloneBmp = null;
            UInt32 width = 0, height = 0;
            UInt32 byteWidth;
            PixelFormat format;
            RGBQuad[] pal = new RGBQuad[256];

            // The palette array is pinned only for the duration of the native call, so the native
            // side can write up to 256 RGBQUAD entries straight into it. It is unpinned right
            // after the call, before the managed code reads it.
            GCHandle palHandle = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr pPal = palHandle.AddrOfPinnedObject();
            IntPtr hModBuf = IS40_ReadTIFFTileOrStrip_TR(tiff.hnd, ref width, ref height, tiff.tiffDim.bitDepth, pPal, xposOrStripIndex,
                                                         ypos, flags);
            palHandle.Free();

            // RGBQuadToPalette may return null. That is why the palette is applied only when it is
            // non-null.
            ColorPalette bmpPal = Utils.RGBQuadToPalette(pal);
            // GDI+ needs a row stride that is a multiple of 4 bytes, so the packed row length is
            // rounded up. For example, 10 pixels at 24 bits is 30 bytes, which becomes 32, and 10
            // pixels at 1 bit is 2 bytes, which becomes 4.
            byteWidth = (tiff.tiffDim.bitDepth * width + 7) / 8;
            if ((byteWidth % 4) != 0)
                byteWidth = byteWidth + (4 - (byteWidth % 4));

            // 16-bit data is mapped to Format16bppGrayScale. 32-bit data is mapped to
            // Format32bppRgb, so any fourth byte is not treated as alpha.
            switch (tiff.tiffDim.bitDepth)
            {
                case 1: format = PixelFormat.Format1bppIndexed; break;
                case 8: format = PixelFormat.Format8bppIndexed; break;
                case 16: format = PixelFormat.Format16bppGrayScale; break;
                case 24: format = PixelFormat.Format24bppRgb; break;
                case 32: format = PixelFormat.Format32bppRgb; break;
                default: format = PixelFormat.Format24bppRgb; break;
            }

            try
            {
                bmp = new Bitmap((int)width, (int)height, (int)byteWidth, format, hModBuf);
                // apply the palette, if any, before the copy takes an indexed image's colours
                if (bmpPal != null)
                    bmp.Palette = bmpPal;
                // The first bitmap only wraps the native buffer and does not own it. Copying it
                // into a new Bitmap gives the caller pixels that no longer depend on hModBuf, so
                // the wrapper can be disposed and the buffer freed straight away.
                cloneBmp = new Bitmap(bmp);
                bmp.Dispose();
                Marshal.FreeHGlobal(hModBuf);
            }
            catch
            {
                // On any failure the native buffer is still released before null is returned, so
                // it is never left allocated.
                cloneBmp = null;
                Marshal.FreeHGlobal(hModBuf);
                return null;
            }
            return cloneBmp;
        }

        /// <summary>
        /// Selects the page, by index, that later reads through the tiffTR handle will use. Returns
        /// the native success flag unchanged.
        /// </summary>
        public bool SetTIFFPage_TR(HDTIFFTR tiffTR, UInt32 frameIdx)
        {
            return IS40_SetTIFFPage_TR(tiffTR.hnd, frameIdx);
        }

        /// <summary>
        /// Finishes the current TIFF directory on the writer handle. The flags are always 0 here,
        /// so the caller cannot pass options.
        /// </summary>
        public bool WriteDirectory_TW(HDTIFFTW tiffTW)
        {
            UInt32 flags = 0;
            return IS40_WriteDirectory_TW(tiffTW.hnd, flags);
        }

        /// <summary>
        /// Appends an image to the TIFF writer. Only the locked pixel pointer and its stride are
        /// passed, not a width, height or format. The image must really be a Bitmap, or the cast
        /// throws InvalidCastException. The pixels are locked read-only in the image's own format
        /// and unlocked straight after the call. The native return value is passed back unchanged.
        /// </summary>
        public UInt32 WriteTIFF_TW(HDTIFFTW tiffTW, Image img, UInt32 flags)
        {
            BitmapData data = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height),
                                    ImageLockMode.ReadOnly, img.PixelFormat);

            IntPtr srcBuf = data.Scan0;

            UInt32 nrFrames = IS40_WriteTIFF_TW(tiffTW.hnd, srcBuf, (UInt32)data.Stride, flags);

            ((Bitmap)img).UnlockBits(data);

            return nrFrames;

        }

        // TLA Functions ------------------------------------------------------------------
        public TLADIM GetTLADims(String fileName, String password)
        {
            // Returns the width, height and bit depth of a TLA file, which may be password
            // protected. The file source is opened and closed within the call. The boolean result
            // of the native call is not checked, so after a failure the fields keep whatever
            // values the new TLADIM held.
            UInt32 flags = 0;
            TLADIM tlaDim = new TLADIM();
            ObjManager objMng = OpenFileSource(fileName);

            IS40_GetTLADims(objMng.objManager, ref tlaDim.width, ref tlaDim.height, ref tlaDim.bitDepth, password, flags);

            CloseSource(objMng);

            return tlaDim;
        }

        /// <summary>
        /// Copies the input tag at the given index out of native memory into a new managed array.
        /// Returns null if the native lookup fails. A reported size of 0 gives an empty array. The
        /// native pointer is only read here and is not freed.
        /// </summary>
        public byte[] GetTLAInputTag(UInt32 index)
        {
            UInt32 tagSize = 0;
            Byte[] tagBuf;

            IntPtr tag = IntPtr.Zero;
            bool bResult = IS40_GetTLAInputTag(index, ref tag, ref tagSize);
            if (!bResult)
                return null;

            tagBuf = new Byte[tagSize];
            Marshal.Copy(tag, tagBuf, 0, (int)tagSize);

            return tagBuf;
        }

        /// <summary>
        /// Returns the native count of input tags. Together with GetTLAInputTag, this lets a caller
        /// enumerate the indices from 0 up to the count.
        /// </summary>
        public UInt32 GetTLAInputTagCount()
        {
            return IS40_GetTLAInputTagCount();
        }

        /// <summary>
        /// Reads only the palette of a TLA file. The native side fills up to 256 entries of the
        /// pinned array and reports the actual count in palSize. Only that many entries are copied;
        /// for example, a palSize of 16 gives a 16-entry array. The result is converted to a
        /// ColorPalette only when the native call succeeds, and null is returned otherwise.
        /// </summary>
        public ColorPalette GetTLAPalette(String fileName, String key)
        {
            UInt32 palSize = 0;
            UInt32 flags = 0;
            ObjManager objMng = OpenFileSource(fileName);
            RGBQuad[] pal = new RGBQuad[256];
            RGBQuad[] actualPal;
            GCHandle palHandle = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr pPal = palHandle.AddrOfPinnedObject();
            ColorPalette bmpPal = null;
            bool bResult = IS40_GetTLAPalette(objMng.objManager, key, ref palSize, pPal, flags);
            // The source can be closed before the palette is copied, because the native side has
            // already written the entries into the pinned managed array.
            CloseSource(objMng);
            actualPal = new RGBQuad[palSize];
            Array.Copy(pal, actualPal, palSize);
            palHandle.Free();
            if (bResult)
            {
                bmpPal = Utils.RGBQuadToPalette(actualPal);
            }
            return bmpPal;
        }

        /// <summary>
        /// Decodes a whole TLA file at the requested bits per pixel into a Bitmap that owns its
        /// pixels. A null native buffer gives null, and the source is closed on every path. The
        /// stride here is width times bits per pixel divided by 8, then padded to 4 bytes; for
        /// example, 10 pixels at 24 bits is 30 bytes, which becomes 32.
        /// </summary>
        public Image ReadTLA(String fileName, String password, UInt32 bitsPerPixel,
                             UInt32 flags)
        {
            UInt32 width = 0, height = 0;
            UInt32 byteWidth;
            IntPtr hModBuf = IntPtr.Zero;
            Bitmap bmp = null;
            ObjManager objMng = OpenFileSource(fileName);
            RGBQuad[] pal = new RGBQuad[256];

            GCHandle palHandle = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr pPal = palHandle.AddrOfPinnedObject();
            hModBuf = IS40_ReadTLA(objMng.objManager, ref width, ref height, password, bitsPerPixel,
                                   pPal, flags);
            palHandle.Free();
            PixelFormat format;
            ColorPalette bmpPal = Utils.RGBQuadToPalette(pal);
            if (hModBuf != IntPtr.Zero)
            {

                byteWidth = (width * bitsPerPixel) / 8;
                if ((byteWidth % 4) != 0)
                    byteWidth = byteWidth + (4 - (byteWidth % 4));
                UInt32 bpp = bitsPerPixel;
                // In this mapping 16 bits is Format16bppArgb1555 and 32 bits is Format32bppArgb,
                // so the top bits are read as alpha. Unlisted depths fall back to 24-bit RGB.
                switch (bpp)
                {
                    case 8: format = PixelFormat.Format8bppIndexed; break;
                    case 16: format = PixelFormat.Format16bppArgb1555; break;
                    case 24: format = PixelFormat.Format24bppRgb; break;
                    case 32: format = PixelFormat.Format32bppArgb; break;
                    default: format = PixelFormat.Format24bppRgb; break;
                }

                try
                {
                    Bitmap button = new Bitmap((int)width, (int)height, (int)byteWidth, format, hModBuf);
                    // apply the palette, if any, before the copy takes an indexed image's colours
                    if (bmpPal != null)
                        button.Palette = bmpPal;
                    // The copy takes the pixels out of the native buffer, so the wrapper can be
                    // disposed and the buffer freed on the next lines.
                    bmp = new Bitmap(button);
                    button.Dispose();
                }
                catch
                {
                    bmp = null;
                }
                // Reached after both success and a caught failure, so the native buffer is
                // released in either case.
                Marshal.FreeHGlobal(hModBuf);
                CloseSource(objMng);
                return bmp;
            }
            bmp = null;

            CloseSource(objMng);

            return bmp;
        }

        // WBMP Functions -----------------------------------------------------------------
        public bool GetWBMPDims(String fileName)
        {
            // Reports whether the native routine could read WBMP dimensions from the file. The
            // width and height it fills in are held in a local and are not returned.
            UInt32 flags = 0;
            WBMPDim wbmpDim = new WBMPDim();
            ObjManager objMng = OpenFileSource(fileName);
            bool ret = IS40_GetWBMPDims(objMng.objManager, ref wbmpDim.width, ref wbmpDim.height, flags);
            CloseSource(objMng);
            return ret;
        }

        /// <summary>
        /// Decodes a WBMP file into a 1-bit or 8-bit indexed Bitmap. The caller's pal array is
        /// handed to the native call directly, together with the requested depth. Any depth other
        /// than 1 is wrapped as Format8bppIndexed. The native buffer is freed and the source closed
        /// whether or not the bitmap copy succeeds.
        /// </summary>
        public Image ReadWBMP(String fileName, UInt32 bitsPerPixel,
                             RGBQuad[] pal, UInt32 flags)
        {
            Bitmap bmpTmp = null, bmp = null;
            ObjManager objMng = OpenFileSource(fileName);

            // The read is positioned at the start of the source before decoding.
            Seek(objMng, 0, OriginType.AbsolutePosition);

            UInt32 width = 0, height = 0;
            UInt32 byteWidth;
            PixelFormat format;
            IntPtr hModBuf = IS40_ReadWBMP(objMng.objManager, ref width, ref height, pal, bitsPerPixel,
                                   flags);

            // The stride is padded to a 4-byte boundary for GDI+. For example, 20 pixels at 8 bits
            // is 20 bytes and stays 20, while 21 pixels becomes 24, and 33 pixels at 1 bit is 5
            // bytes, which becomes 8.
            byteWidth = (bitsPerPixel * width + 7) / 8;
            if ((byteWidth % 4) != 0)
                byteWidth = byteWidth + (4 - (byteWidth % 4));
            UInt32 bpp = bitsPerPixel;
            switch (bpp)
            {
                case 1: format = PixelFormat.Format1bppIndexed; break;
                case 8: format = PixelFormat.Format8bppIndexed; break;
                default: format = PixelFormat.Format8bppIndexed; break;
            }

            try
            {
                // This wraps the native buffer without copying it. The bitmap built from it on the
                // next line holds its own pixels, which is why bmpTmp can be disposed and the
                // buffer freed.
                bmpTmp = new Bitmap((int)width, (int)height, (int)byteWidth, format, hModBuf);
                bmp = new Bitmap(bmpTmp);
                bmpTmp.Dispose();
            }
            catch
            {
                bmp = null;
            }
            Marshal.FreeHGlobal(hModBuf);
            CloseSource(objMng);

            return bmp;
        }

        /// <summary>
        /// Writes an image as WBMP to a file that is opened for output, appending when append is
        /// true, and positioned at offset 0 before writing. The width, height and locked stride are
        /// passed with the pixel pointer. The destination is closed before the pixels are unlocked,
        /// and the native write count is returned.
        /// </summary>
        public UInt32
        WriteWBMP(String fileName, Image img, bool append,
                  UInt32 flags)
        {
            BitmapData bmpData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height),
                                    ImageLockMode.ReadOnly, img.PixelFormat);

            IntPtr srcBuf = bmpData.Scan0;

            ObjManager objMng = OpenFileDest(fileName, append);
            Seek(objMng, 0, OriginType.AbsolutePosition);

            UInt32 cntWritten = IS40_WriteWBMP(objMng.objManager, srcBuf, (UInt32)img.Width,
                        (UInt32)img.Height, (UInt32)bmpData.Stride, flags);
            CloseDest(objMng);

            ((Bitmap)img).UnlockBits(bmpData);

            return cntWritten;
        }

        // Resize -------------------------------------------------------------------------
        public Image Resize8Masked(Image srcImg, UInt32 destWidth, UInt32 destHeight, Byte maskIdx)
        {
            // Resizes an 8-bit indexed image while honouring maskIdx, a palette index passed to
            // the native routine. Both bitmaps are locked read-write, and the source palette and
            // its entry count go with the pixels. Returns null on native failure.
            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                            ImageLockMode.ReadWrite, srcImg.PixelFormat);

            Bitmap destImg = new Bitmap((int)destWidth, (int)destHeight, srcImg.PixelFormat);
            // The resized indices refer to the source palette, not to a new bitmap's default one.
            destImg.Palette = srcImg.Palette;

            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)destWidth, (int)destHeight),
                                             ImageLockMode.ReadWrite, destImg.PixelFormat);

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            UInt32 srcStride = (UInt32)srcData.Stride;
            // The destination stride is computed rather than read from destData.Stride. Width
            // times bytes per pixel is padded to 4; for example, 10 pixels at 1 byte per pixel is
            // 10 bytes, which becomes 12.
            UInt32 destStride = (UInt32)(destWidth * Utils.GetImageBytesPP(srcImg));
            if ((destStride % 4) != 0)
                destStride = destStride + (4 - (destStride % 4));

            // The array pinned here is an RGBQUAD copy of the bitmap's palette. Changes the library
            // makes to it do not reach srcImg.
            GCHandle palHandle = GCHandle.Alloc(Utils.PaletteToRGBQuad(srcImg.Palette), GCHandleType.Pinned);
            IntPtr pPal = palHandle.AddrOfPinnedObject();

            bool bResult = IS40_Resize8Masked(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height, srcStride,
                                  dest, destWidth, destHeight, destStride,
                                  pPal, (UInt32)srcImg.Palette.Entries.GetLength(0), maskIdx);
            // The palette only needs to stay pinned while the native call runs, so it is released
            // before the bitmaps are unlocked.
            palHandle.Free();

            ((Bitmap)srcImg).UnlockBits(srcData);
            destImg.UnlockBits(destData);

            if (!bResult)
                return null;

            return destImg;
        }

        /// <summary>
        /// Resizes any image by first converting it to 24-bit, then letting the native routine
        /// write into a pinned managed byte buffer. The result is built from that buffer. Returns
        /// null if the native call or the bitmap construction fails.
        /// </summary>
        public Image ResizeImage(Image srcImg, int newWidth, int newHeight,
                                      ResizeMode mode)
        {
            // BitmapTo24Bits may hand back the same instance. That is why only a different,
            // converted image is disposed further down, and the caller's image is left alone.
            Image img24 = Utils.BitmapTo24Bits(srcImg);

            BitmapData bmpData = ((Bitmap)img24).LockBits(new Rectangle(0, 0, img24.Width, img24.Height),
                                                          ImageLockMode.ReadWrite, img24.PixelFormat);
            int src_stride = bmpData.Stride;
            // Each output row holds 3 bytes per pixel, padded to 4. For example, a new width of 5
            // gives 15 bytes, which becomes 16, and the buffer then holds 16 times newHeight
            // bytes.
            int dest_stride = (newWidth * 3);

            if ((dest_stride % 4) != 0)
                dest_stride = dest_stride + (4 - (dest_stride % 4));

            int dest_size = dest_stride * newHeight;

            IntPtr src = bmpData.Scan0;
            Byte[] buf = new Byte[dest_size];
            GCHandle newDataHandle = GCHandle.Alloc(buf, GCHandleType.Pinned);
            IntPtr dest = newDataHandle.AddrOfPinnedObject();
            UInt32 flags = 0;

            bool bResult = IS40_ResizeImage(src, (UInt32)img24.Width, (UInt32)img24.Height, (UInt32)src_stride,
                            dest, (UInt32)newWidth, (UInt32)newHeight, (UInt32)dest_stride,
                            3, (UInt32)mode, flags);

            ((Bitmap)img24).UnlockBits(bmpData);

            if (img24 != srcImg)
                Utils.DisposeImage(img24);

            if (!bResult)
            {
                // The buffer must be unpinned on this early return as well, or it would stay
                // pinned.
                newDataHandle.Free();
                return null;
            }

            Bitmap ret_img = null;
            try
            {
                // The temporary bitmap only points at the pinned buffer. The clone is taken while
                // the buffer is still pinned, and the temporary is disposed by the using block
                // before the handle is freed.
                using (Bitmap tmpImg = new Bitmap(newWidth, newHeight, dest_stride, PixelFormat.Format24bppRgb, dest))
                    ret_img = tmpImg.Clone(new Rectangle(0, 0, newWidth, newHeight), PixelFormat.Format24bppRgb);
            }
            catch
            {
                ret_img = null;
            }

            newDataHandle.Free();

            if (ret_img == null)
                return null;

            return ret_img;
        }

        /// <summary>
        /// Resizes an image into a new 1-bit bitmap of the requested size. The cutOff value and the
        /// mode are passed through to the native routine, and the source is locked in whatever
        /// format it has. Both strides come from GDI+'s own locks. Returns null when the native
        /// call fails.
        /// </summary>
        public Image ResizeImage1(Image srcImg, UInt32 newWidth, UInt32 newHeight, UInt32 cutOff,
                                       ResizeMode mode)
        {
            UInt32 flags = 0;

            Bitmap destImg = new Bitmap((int)newWidth, (int)newHeight, PixelFormat.Format1bppIndexed);

            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)newWidth, (int)newHeight),
                                                          ImageLockMode.ReadWrite, destImg.PixelFormat);

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);
            int src_stride = srcData.Stride;
            UInt32 dest_stride = (UInt32)destData.Stride;

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            bool bResult = IS40_ResizeImage1(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height, (UInt32)src_stride,
                            dest, newWidth, newHeight, dest_stride,
                            cutOff, (UInt32)mode, flags);

            ((Bitmap)srcImg).UnlockBits(srcData);
            destImg.UnlockBits(destData);

            if (!bResult)
                return null;

            return destImg;
        }

        /// <summary>
        /// Resizes an image into a new 8-bit indexed bitmap of the requested size, using the
        /// caller's mode and flags. No palette is assigned here, so the destination keeps the one a
        /// new 8bpp Bitmap gets. Returns null on native failure.
        /// </summary>
        public Image ResizeImage1To8Gray(Image srcImg, UInt32 newWidth, UInt32 newHeight,
                                              ResizeMode mode, UInt32 flags)
        {

            Bitmap destImg = new Bitmap((int)newWidth, (int)newHeight, PixelFormat.Format8bppIndexed);

            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)newWidth, (int)newHeight),
                                                          ImageLockMode.ReadWrite, PixelFormat.Format8bppIndexed);

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);
            int src_stride = srcData.Stride;
            UInt32 dest_stride = (UInt32)destData.Stride;

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            bool bResult = IS40_ResizeImage1To8Gray(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height, (UInt32)src_stride,
                            dest, newWidth, newHeight, dest_stride, (UInt32)mode, flags);

            ((Bitmap)srcImg).UnlockBits(srcData);
            destImg.UnlockBits(destData);

            if (!bResult)
                return null;

            return destImg;
        }

        /// <summary>
        /// Resizes an indexed image to a new bitmap of the same pixel format, with the source
        /// palette copied onto it. The native routine receives the palette and its entry count
        /// together with both locked buffers. Returns null on native failure.
        /// </summary>
        public Image ResizeImage8(Image srcImg, UInt32 newWidth, UInt32 newHeight,
                                                     ResizeMode mode)
        {
            UInt32 flags = 0;
            Bitmap destImg = new Bitmap((int)newWidth, (int)newHeight, srcImg.PixelFormat);
            // The resized indices refer to the source palette, not to a new bitmap's default one.
            destImg.Palette = srcImg.Palette;

            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)newWidth, (int)newHeight),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                           ImageLockMode.ReadWrite, srcImg.PixelFormat);
            int src_stride = srcData.Stride;
            UInt32 dest_stride = (UInt32)destData.Stride;

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            // A pinned RGBQUAD copy of the source palette and its entry count are passed together.
            // A non-indexed image supplies an empty array and a count of 0.
            GCHandle palHandle = GCHandle.Alloc(Utils.PaletteToRGBQuad(srcImg.Palette), GCHandleType.Pinned);
            IntPtr pPal = palHandle.AddrOfPinnedObject();
            // The palette must stay pinned until this call returns, because the native routine
            // reads it through pPal.
            bool bResult = IS40_ResizeImage8(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height, (UInt32)src_stride,
                            dest, newWidth, newHeight, dest_stride,
                            pPal, (UInt32)srcImg.Palette.Entries.GetLength(0), (UInt32)mode, flags);
            palHandle.Free();

            ((Bitmap)srcImg).UnlockBits(srcData);
            destImg.UnlockBits(destData);

            if (!bResult)
                return null;

            return destImg;
        }

        /// <summary>
        /// Resizes an indexed image into a new 24-bit RGB bitmap. The pinned source palette is
        /// passed so that indices can be expanded to colours, but unlike the other palette calls no
        /// entry count is passed. Returns null on native failure.
        /// </summary>
        public Image ResizeImage8To24(Image srcImg, UInt32 newWidth, UInt32 newHeight,
                                           ResizeMode mode, UInt32 flags)
        {
            Bitmap destImg = new Bitmap((int)newWidth, (int)newHeight, PixelFormat.Format24bppRgb);

            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)newWidth, (int)newHeight),
                                                          ImageLockMode.ReadWrite, destImg.PixelFormat);

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);

            int src_stride = srcData.Stride;
            int dest_stride = destData.Stride;

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            GCHandle palHandle = GCHandle.Alloc(Utils.PaletteToRGBQuad(srcImg.Palette), GCHandleType.Pinned);
            IntPtr pPal = palHandle.AddrOfPinnedObject();

            bool bResult = IS40_ResizeImage8To24(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height, (UInt32)src_stride,
                            dest, newWidth, newHeight, (UInt32)dest_stride, pPal, (UInt32)mode, flags);

            palHandle.Free();

            ((Bitmap)srcImg).UnlockBits(srcData);
            destImg.UnlockBits(destData);

            if (!bResult)
                return null;

            return destImg;
        }

        /// <summary>
        /// Resizes an image to a same-format bitmap, with clrMask passed as its ARGB value cast to
        /// UInt32. For example, opaque red is 0xFFFF0000.
        /// </summary>
        public Image ResizeImageMasked(Image srcImg, UInt32 newWidth, UInt32 newHeight,
                                       Color clrMask, UInt32 flags)
        {
            Bitmap destImg = new Bitmap((int)newWidth, (int)newHeight, srcImg.PixelFormat);

            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)newWidth, (int)newHeight),
                                                          ImageLockMode.ReadWrite, destImg.PixelFormat);

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);

            UInt32 src_stride = (UInt32)srcData.Stride;
            UInt32 dest_stride = (UInt32)destData.Stride;

            // The value passed as the channel count is the number of bytes per pixel, so a 24-bit
            // image passes 3.
            UInt32 chnNr = (UInt32)Utils.GetImageBytesPP(srcImg);

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            bool bResult = IS40_ResizeImageMasked(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height, src_stride,
                            dest, newWidth, newHeight, dest_stride, (UInt32)clrMask.ToArgb(), chnNr, flags);

            ((Bitmap)srcImg).UnlockBits(srcData);
            destImg.UnlockBits(destData);

            if (!bResult)
                return null;

            return destImg;

        }
        // rotate -------------------------------------------------------------------------
        public UInt32 GetRotatedBufSize(Image srcImg, double radians)
        {
            // Returns the native size, in bytes, of a buffer for the image rotated by the given
            // angle. It is computed from the source width, height and bytes per pixel.
            return IS40_GetRotatedBufSize(radians, (UInt32)srcImg.Width, (UInt32)srcImg.Height, (UInt32)Utils.GetImageBytesPP(srcImg));
        }

        /// <summary>
        /// Writes the width and height that the image will have after rotation by radians into the
        /// ref parameters. If the native call fails, both are set to 0, so callers can detect a
        /// failure by the zero size.
        /// </summary>
        public void GetRotatedPixelSize(Image srcImg, double radians, ref UInt32 width, ref UInt32 height)
        {
            bool bResult = IS40_GetRotatedPixelSize(radians, (UInt32)srcImg.Width, (UInt32)srcImg.Height, ref width, ref height);
            if (!bResult)
            {
                width = 0; height = 0;
            }
        }
        /// <summary>
        /// Rotates a 1-bit image into a new 1-bit bitmap. The rotate code is passed through
        /// unchanged. Even codes swap width and height; for example, a 100x40 image with code 0
        /// gives a 40x100 bitmap. Odd codes keep the size. Returns null on native failure.
        /// </summary>
        public Image QuickRotate1Bit(Image srcImg, UInt32 rotate)
        {
            UInt32 destWidth, destHeight;
            if (rotate % 2 == 0)
            {
                destWidth = (UInt32)srcImg.Height;
                destHeight = (UInt32)srcImg.Width;
            }
            else
            {
                destWidth = (UInt32)srcImg.Width;
                destHeight = (UInt32)srcImg.Height;
            }

            Bitmap destImg = new Bitmap((int)destWidth, (int)destHeight, PixelFormat.Format1bppIndexed);

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);
            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)destWidth, (int)destHeight),
                                                     ImageLockMode.ReadWrite, destImg.PixelFormat);

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            UInt32 srcStride = (UInt32)srcData.Stride;
            UInt32 destStride = (UInt32)destData.Stride;

            bool bResult = IS40_QuickRotate1Bit(src, (UInt32)srcImg.Width,
                                                (UInt32)srcImg.Height,
                                                srcStride, dest, destStride, rotate);

            ((Bitmap)srcImg).UnlockBits(srcData);
            destImg.UnlockBits(destData);

            if (!bResult)
                return null;
            return destImg;
        }

        /// <summary>
        /// Rotates by a rotate code into a new bitmap of the source format. It uses the same
        /// even/odd rule for swapping the dimensions, and passes the channel count together with a
        /// flag chosen from the bytes per pixel.
        /// </summary>
        public Image QuickRotateImage(Image srcImg, UInt32 rotate)
        {
            UInt32 destWidth, destHeight;
            UInt32 flags;
            if (rotate % 2 == 0)
            {
                destWidth = (UInt32)srcImg.Height;
                destHeight = (UInt32)srcImg.Width;
            }
            else
            {
                destWidth = (UInt32)srcImg.Width;
                destHeight = (UInt32)srcImg.Height;
            }

            Bitmap destImg = new Bitmap((int)destWidth, (int)destHeight, srcImg.PixelFormat);
            // An indexed result keeps the source palette, which its indices refer to.
            if ((destImg.PixelFormat & PixelFormat.Indexed) != 0)
                destImg.Palette = srcImg.Palette;

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);

            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)destWidth, (int)destHeight),
                                                     ImageLockMode.ReadWrite, destImg.PixelFormat);

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            UInt32 srcStride = (UInt32)srcData.Stride;
            UInt32 destStride = (UInt32)destData.Stride;

            UInt32 chnNr = (UInt32)Utils.GetImageChannelsNr(srcImg);
            UInt32 bytesPP = (UInt32)Utils.GetImageBytesPP(srcImg);

            // Images with more than 4 bytes per pixel get the BitPerPixelIs16 flag, and all others
            // get 0.
            if (bytesPP > 4)
                flags = (UInt32)ChannelsEnum.BitPerPixelIs16;
            else
                flags = 0;


            bool bResult = IS40_QuickRotateImage(src, (UInt32)srcImg.Width,
                                                (UInt32)srcImg.Height,
                                                srcStride, dest, destStride, rotate,
                                                chnNr, flags);

            ((Bitmap)srcImg).UnlockBits(srcData);
            destImg.UnlockBits(destData);

            if (!bResult)
                return null;
            return destImg;

        }

        /// <summary>
        /// Rotates inside the source's own locked buffer, then copies the result into a new bitmap.
        /// Because the lock is read-write, the source bitmap's pixels are also rewritten when it is
        /// unlocked. The even/odd rule for swapping the dimensions matches QuickRotateImage.
        /// </summary>
        public Image QuickRotateImageInPlace(Image srcImg, UInt32 rotate)
        {
            UInt32 chnNr = (UInt32)Utils.GetImageChannelsNr(srcImg);
            UInt32 width, height, stride;
            UInt32 flags;
            if (rotate % 2 == 0)
            {
                width = (UInt32)srcImg.Height;
                height = (UInt32)srcImg.Width;
            }
            else
            {
                width = (UInt32)srcImg.Width;
                height = (UInt32)srcImg.Height;
            }

            // The stride is computed for the rotated width, because the rotated rows lie that far
            // apart in the buffer. For example, a width of 3 at 3 bytes per pixel is 9 bytes,
            // padded to 12.
            stride = (UInt32)(width * Utils.GetImageBytesPP(srcImg));

            if ((stride % 4) != 0)
                stride = stride + (4 - (stride % 4));

            UInt32 bytesPP = (UInt32)Utils.GetImageBytesPP(srcImg);

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);
            IntPtr src = srcData.Scan0;
            if (bytesPP > 4)
                flags = (UInt32)ChannelsEnum.BitPerPixelIs16;
            else
                flags = 0;

            bool bResult = IS40_QuickRotateImageInPlace(src, (UInt32)srcImg.Width,
                                                        (UInt32)srcImg.Height,
                                                        rotate, chnNr, flags);

            // The rotated rows are copied out of the locked buffer into a bitmap GDI+ owns, before
            // the source is unlocked.
            Bitmap destImg = new Bitmap((int)width, (int)height, srcImg.PixelFormat);
            // An indexed result keeps the source palette, which its indices refer to.
            if ((destImg.PixelFormat & PixelFormat.Indexed) != 0)
                destImg.Palette = srcImg.Palette;
            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)width, (int)height),
                                                     ImageLockMode.WriteOnly, destImg.PixelFormat);
            // Each copy moves only the rotated width times bytes per pixel, leaving out row
            // padding. For example, a 3x5 source at 3 bytes per pixel with an even code gives
            // 5-pixel rows of 15 bytes, read every 16 bytes, 3 times.
            byte[] row = new byte[width * bytesPP];
            for (int y = 0; y < height; y++)
            {
                // The addresses are worked out in 64-bit arithmetic, so the offset of a far row
                // cannot overflow an int.
                Marshal.Copy(new IntPtr(src.ToInt64() + (long)y * stride), row, 0, row.Length);
                Marshal.Copy(row, 0, new IntPtr(destData.Scan0.ToInt64() + (long)y * destData.Stride), row.Length);
            }
            destImg.UnlockBits(destData);
            ((Bitmap)srcImg).UnlockBits(srcData);

            if (!bResult)
                return null;

            return destImg;
        }

        /// <summary>
        /// Rotates by an arbitrary angle into a bitmap sized by GetRotatedPixelSize. If that sizing
        /// fails it reports 0x0, and the Bitmap constructor then throws an ArgumentException
        /// instead of returning null. The palette array is passed to the native call without
        /// explicit pinning.
        /// </summary>
        public Image RotateImage(Image srcImg, double radians, UInt32 flags)
        {
            UInt32 destWidth = 1, destHeight = 1;

            GetRotatedPixelSize(srcImg, radians, ref destWidth, ref destHeight);

            Bitmap destImg = new Bitmap((int)destWidth, (int)destHeight, srcImg.PixelFormat);
            // An indexed result keeps the source palette, which its indices refer to.
            if ((destImg.PixelFormat & PixelFormat.Indexed) != 0)
                destImg.Palette = srcImg.Palette;

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);

            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)destWidth, (int)destHeight),
                                                     ImageLockMode.ReadWrite, destImg.PixelFormat);

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            UInt32 srcStride = (UInt32)srcData.Stride;
            UInt32 destStride = (UInt32)destData.Stride;
            RGBQuad[] pPal = Utils.PaletteToRGBQuad(srcImg.Palette);
            UInt32 nColors = (UInt32)srcImg.Palette.Entries.GetLength(0);
            bool bResult = IS40_RotateImage(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height,
                                        (UInt32)Utils.GetImageBytesPP(srcImg),
                                        srcStride, dest, destStride, pPal, nColors, radians, flags);

            // The destination is unlocked before the source here, the reverse of the order in the
            // resize methods. Each lock is independent, so the order does not matter.
            destImg.UnlockBits(destData);
            ((Bitmap)srcImg).UnlockBits(srcData);

            if (!bResult)
                return null;

            return destImg;
        }

        /// <summary>
        /// Rotates a 1-bit image by an arbitrary angle into a new 1-bit bitmap sized by
        /// GetRotatedPixelSize. Size failure and native failure behave as in RotateImage.
        /// </summary>
        public Image RotateOneBitImage(Image srcImg, double radians, UInt32 flags)
        {
            UInt32 destWidth = 1, destHeight = 1;

            GetRotatedPixelSize(srcImg, radians, ref destWidth, ref destHeight);

            Bitmap destImg = new Bitmap((int)destWidth, (int)destHeight, PixelFormat.Format1bppIndexed);

            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                          ImageLockMode.ReadWrite, srcImg.PixelFormat);

            BitmapData destData = destImg.LockBits(new Rectangle(0, 0, (int)destWidth, (int)destHeight),
                                                     ImageLockMode.ReadWrite, destImg.PixelFormat);

            IntPtr src = srcData.Scan0;
            IntPtr dest = destData.Scan0;

            UInt32 srcStride = (UInt32)srcData.Stride;
            UInt32 destStride = (UInt32)destData.Stride;

            bool bResult = IS40_RotateOneBitImage(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height,
                                        srcStride, dest, destStride, radians, flags);

            destImg.UnlockBits(destData);
            ((Bitmap)srcImg).UnlockBits(srcData);

            if (!bResult)
                return null;

            return destImg;
        }

        // shear --------------------------------------------------------------------------

        public Image ShearImageX(Image srcImg, int xOffset, Color clrBack, bool bFast)
        {
            // The destination grows by the absolute offset, so a 100-pixel-wide image with an
            // xOffset of -20 becomes 120 wide. The sign of the offset is passed on to the native
            // routine.
            int destWidth = srcImg.Width + Math.Abs(xOffset);
            int destHeight = srcImg.Height;
            Bitmap dest = new Bitmap(destWidth, destHeight, srcImg.PixelFormat);
            // An indexed result keeps the source palette, which its indices refer to.
            if ((dest.PixelFormat & PixelFormat.Indexed) != 0)
                dest.Palette = srcImg.Palette;
            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                         ImageLockMode.ReadWrite, srcImg.PixelFormat);
            BitmapData destData = dest.LockBits(new Rectangle(0, 0, destWidth, destHeight),
                                                         ImageLockMode.ReadWrite, srcImg.PixelFormat);
            IntPtr src = srcData.Scan0;
            IntPtr dst = destData.Scan0;
            UInt32 srcStride = (UInt32)srcData.Stride;
            UInt32 destStride = (UInt32)destData.Stride;
            RGBQuad[] pPal = Utils.PaletteToRGBQuad(srcImg.Palette);
            UInt32 nColors = (UInt32)srcImg.Palette.Entries.GetLength(0);
            UInt32 bytesPerPixel = (UInt32)Utils.GetImageBytesPP(srcImg);
            // clrBack is passed as its ARGB value. The bFast flag and the palette with its count
            // also go to the native routine.
            bool bResult = IS40_ShearImageX(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height,
                                            bytesPerPixel, srcStride,
                                            dst, xOffset, destStride, (UInt32)clrBack.ToArgb(),
                                            bFast, pPal, nColors);
            dest.UnlockBits(destData);
            ((Bitmap)srcImg).UnlockBits(srcData);

            if (!bResult)
                return null;
            return dest;
        }

        /// <summary>
        /// The vertical counterpart of ShearImageX: the height grows by the absolute yOffset, so a
        /// height of 50 with an offset of 7 becomes 57, while the width stays the same. The
        /// background colour, the bFast flag and the palette are passed the same way as for the
        /// horizontal shear. Returns null on native failure.
        /// </summary>
        public Image ShearImageY(Image srcImg, int yOffset, Color clrBack, bool bFast)
        {
            int destHeight = srcImg.Height + Math.Abs(yOffset);
            int destWidth = srcImg.Width;
            Bitmap dest = new Bitmap(destWidth, destHeight, srcImg.PixelFormat);
            // An indexed result keeps the source palette, which its indices refer to.
            if ((dest.PixelFormat & PixelFormat.Indexed) != 0)
                dest.Palette = srcImg.Palette;
            BitmapData srcData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                                         ImageLockMode.ReadWrite, srcImg.PixelFormat);
            BitmapData destData = dest.LockBits(new Rectangle(0, 0, destWidth, destHeight),
                                                         ImageLockMode.ReadWrite, srcImg.PixelFormat);
            IntPtr src = srcData.Scan0;
            IntPtr dst = destData.Scan0;
            UInt32 srcStride = (UInt32)srcData.Stride;
            UInt32 destStride = (UInt32)destData.Stride;
            RGBQuad[] pPal = Utils.PaletteToRGBQuad(srcImg.Palette);
            UInt32 nColors = (UInt32)srcImg.Palette.Entries.GetLength(0);

            UInt32 bytesPerPixel = (UInt32)Utils.GetImageBytesPP(srcImg);
            bool bResult = IS40_ShearImageY(src, (UInt32)srcImg.Width, (UInt32)srcImg.Height,
                                bytesPerPixel, srcStride,
                                dst, yOffset, destStride, (UInt32)clrBack.ToArgb(),
                                bFast, pPal, nColors);

            dest.UnlockBits(destData);
            ((Bitmap)srcImg).UnlockBits(srcData);

            if (!bResult)
                return null;
            return dest;
        }
    }
    #endregion
}
