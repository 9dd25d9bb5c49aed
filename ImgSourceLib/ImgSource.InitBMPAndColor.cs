using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace ImgSourceLib
{
    public partial class ImgSource
    {
        /// <summary>
        /// Extensions handled by the RAW plugin; kept as lowercase names without the dot.
        /// </summary>
        private string[] SupportedRAWFormats = { "nef", "raf", "orf", "crw" };

        public string DefaultProfile
        {
            get { return defaultProfile; }
            set { this.defaultProfile = value; }
        }

        /// <summary>
        /// The core library is initialized before any plugin hook is installed; the plugins attach
        /// to it.
        /// </summary>
        public ImgSource()
        {
            RegisterISourceDLL();
            InitalizePlugins();
        }

        private void RegisterISourceDLL()
        {
            IS40_Initialize("<IMGSOURCE_UNLOCK_KEY>");
        }

        /// <summary>
        /// Initializes all three plugins even when one fails, because &amp;= does not
        /// short-circuit; the result is true only if every plugin attached.
        /// </summary>
        private bool InitalizePlugins()
        {
            bool res = true;

            res &= InitializePluginJ2K(); // j2k
            res &= InitializePluginFPX(); // fpx
            res &= InitializePluginRAW(); // raw
            
            return res;
        }

        /// <summary>
        /// A missing or failing plugin is recorded as not added instead of stopping construction;
        /// the catch also covers a native library that cannot be loaded.
        /// </summary>
        private bool InitializePluginJ2K()
        {
            try
            {
                SAJ2K_Initialize("<SAJ2K_UNLOCK_KEY>");
                PluginJ2KAdded = J2K_SetImgSourceHook();
            }
            catch
            {
                PluginJ2KAdded = false;
            }

            return PluginJ2KAdded;
        }

        private bool InitializePluginFPX()
        {
            try
            {
                PluginFPXAdded = FPX_SetImgSourceHook();
            }
            catch
            {
                PluginFPXAdded = false;
            }

            return PluginFPXAdded;
        }

        private bool InitializePluginRAW()
        {
            try
            {
                SARAW_Initialize("<SARAW_UNLOCK_KEY>");
                PluginRAWAdded = RAW_SetImgSourceHooks();
            }
            catch
            {
                PluginRAWAdded = false;
            }

            return PluginRAWAdded;
        }

        /// <summary>
        /// Shuts the native library down when this object is finalized, so native calls must not be
        /// made through other instances after that.
        /// </summary>
        ~ImgSource()
        {
            IS40_Exit();
        }

        /// <summary>
        /// Locks the source bits and allocates a separate pinned output buffer. Every call must be
        /// paired with PostprocessImage, which frees the pin and unlocks the bits.
        /// </summary>
        private void PreprocessImage(Image img, out ProcessData processData)
        {
            /* Read images dataa */
            BitmapData bData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height), ImageLockMode.ReadWrite, img.PixelFormat);
            uint inStride = (uint)bData.Stride;
            // Packed row size rounded up to a multiple of 4, the GDI+ stride rule. Example: width
            // 5 at 3 bytes per pixel is 15 bytes, padded to 16.
            uint outStride = (uint)(img.Width * Utils.GetImageBytesPP(img));
            if (outStride % 4 != 0)
                outStride = outStride + (4 - outStride % 4);
            uint outDataSize = outStride * (uint)img.Height;
            
            IntPtr hSrc = bData.Scan0;
            byte[] dstData = new byte[outDataSize];
            // The output buffer is pinned so the native call can write to it through hDst; the
            // handle is freed in PostprocessImage.
            GCHandle gcHandle = GCHandle.Alloc(dstData, GCHandleType.Pinned);
            IntPtr hDst = gcHandle.AddrOfPinnedObject();

            processData = new ProcessData(img, bData, hSrc, hDst, (uint)Utils.GetImageBytesPP(img), inStride, outStride, gcHandle);
        }

        /// <summary>
        /// Frees the pin and unlocks the source before checking the result, so cleanup happens on
        /// both success and failure. The returned Bitmap is a new one that GDI+ owns, with the
        /// output buffer copied into it.
        /// </summary>
        private Image PostprocessImage(bool res, ProcessData processData)
        {
            byte[] dstData = (byte[])processData.gcHandle.Target;
            processData.gcHandle.Free();
            ((Bitmap)processData.img).UnlockBits(processData.bData);
            if (!res)
                return null;

            /* Create Image from Output Buffer */
            Bitmap dstImg = null;
            try
            {
                // The buffer's rows are outStride apart, the padded packed width; each is copied to
                // the new bitmap's own stride. Indexed images keep the source's palette.
                dstImg = new Bitmap(processData.img.Width, processData.img.Height, processData.img.PixelFormat);
                if ((dstImg.PixelFormat & PixelFormat.Indexed) != 0)
                    dstImg.Palette = processData.img.Palette;
                BitmapData dData = dstImg.LockBits(new Rectangle(0, 0, dstImg.Width, dstImg.Height), ImageLockMode.WriteOnly, dstImg.PixelFormat);
                for (int y = 0; y < dstImg.Height; y++)
                    Marshal.Copy(dstData, y * (int)processData.outStride, new IntPtr(dData.Scan0.ToInt64() + (long)y * dData.Stride), (int)processData.outStride);
                dstImg.UnlockBits(dData);
            }
            catch
            {
                dstImg = null;
            }

            if (dstImg == null)
                return null;

            return dstImg;
        }
        
        /// <summary>
        /// Same stride arithmetic as PreprocessImage, but source and destination are the image's
        /// own Scan0, so native calls write straight into srcImg. The bits stay locked until
        /// InplacePostprocessImage, since the locked Scan0 is valid only until then.
        /// </summary>
        private void InplacePreprocessImage(Image img, out InplaceProcessData inplaceProcessData)
        {
            /* Read images dataa */
            BitmapData bData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height), ImageLockMode.ReadWrite, img.PixelFormat);
            uint inStride = (uint)bData.Stride;
            uint outStride = (uint)(img.Width * Utils.GetImageBytesPP(img));
            if (outStride % 4 != 0)
                outStride = outStride + (4 - outStride % 4);

            IntPtr hSrc = bData.Scan0;
            IntPtr hDst = bData.Scan0;

            inplaceProcessData = new InplaceProcessData(img, bData, hSrc, hDst, (uint)Utils.GetImageBytesPP(img), inStride, outStride);
        }

        /// <summary>
        /// Unlocks the bits, which writes the native result into the image, and returns that image;
        /// on failure the result is null. Callers that only need the in-place effect ignore the
        /// return value.
        /// </summary>
        private Image InplacePostprocessImage(bool res, InplaceProcessData inplaceProcessData)
        {
            ((Bitmap)inplaceProcessData.img).UnlockBits(inplaceProcessData.bData);
            if (!res)
                return null;

            /* The image now holds the output */
            Bitmap dstImg = null;
            try
            {
                dstImg = (Bitmap)inplaceProcessData.img;
            }
            catch
            {
                dstImg = null;
            }
            
            if (dstImg == null)
                return null;
            
            return dstImg;
        }

        /// <summary>
        /// Copies a native pixel buffer, its rows stride bytes apart, into a new Bitmap that GDI+
        /// owns, at that bitmap's own stride, and frees the buffer.
        /// </summary>
        private static Bitmap CopyToBitmap(IntPtr buffer, uint width, uint height, uint stride, PixelFormat format)
        {
            Bitmap bmp = new Bitmap((int)width, (int)height, format);
            BitmapData bData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.WriteOnly, format);
            byte[] row = new byte[stride];
            for (int y = 0; y < height; y++)
            {
                Marshal.Copy(new IntPtr(buffer.ToInt64() + (long)y * stride), row, 0, (int)stride);
                Marshal.Copy(row, 0, new IntPtr(bData.Scan0.ToInt64() + (long)y * bData.Stride), (int)stride);
            }
            bmp.UnlockBits(bData);
            Marshal.FreeHGlobal(buffer);
            return bmp;
        }

        /// <summary>
        /// Gets bitmap header information from a BMP file.
        /// </summary>
        /// <param name="fileName">BMP header will be read from this file.</param>
        /// <returns>BMPDIM struct containing width, height, bitsperpixel and the palette.</returns>
        public BMPDIM GetBMPDims(String fileName)
        {
            // The file is opened as a library source and the same source is read twice, so it is
            // rewound before the palette read.
            ObjManager source = OpenFileSource(fileName);
            uint uFlags = 0;

            BMPDIM res = new BMPDIM();
            res.DPIStruct = new IS4DPIStruct();
            uint palNrOfColors = 0;
            IS40_GetBMPDims(source.objManager, ref res.width, ref res.height, ref res.bitsPerPix, res.DPIStruct, uFlags);

            // Room for 256 entries, the largest palette a BMP of up to 8 bits per pixel can carry;
            // pal stays null when the file has no palette.
            RGBQuad[] pal = new RGBQuad[256];
            GCHandle gcHandle = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr hProc = gcHandle.AddrOfPinnedObject();
            // The dimension read moved the source position; the palette reader needs to start from
            // the file header.
            Seek(source, 0, OriginType.AbsolutePosition);
            bool palRes = IS40_GetBMPPalette(source.objManager, ref palNrOfColors, hProc, uFlags);
            gcHandle.Free();
            if (palRes)
                res.pal = pal;

            CloseSource(source);
            return res;
        }

        /// <summary>
        /// Gets the bitmap palette from a BMP file
        /// </summary>
        /// <param name="fileName">BMP palette will be read from this file.</param>
        /// <returns>Palette of type ColorPalette.</returns>
        public ColorPalette GetBMPPalette(String fileName)
        {
            uint uFlags = 0;
            uint palNrOfColors = 0;
            ObjManager source = OpenFileSource(fileName);
            // Fixed at 256 entries; the count the native call reports in palNrOfColors is not used
            // to trim the palette.
            RGBQuad[] pal = new RGBQuad[256];
            GCHandle gcHandle = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr hDest = gcHandle.AddrOfPinnedObject();
            bool res = IS40_GetBMPPalette(source.objManager, ref palNrOfColors, hDest, uFlags); // Retrive 256 color palette entries
            gcHandle.Free();
            CloseSource(source);
            if (res)
                return Utils.RGBQuadToPalette(pal);
            else
                return null;
        }

        /// <summary>
        /// Reads the BMP file.
        /// </summary>
        /// <param name="fileName">File name.</param>
        /// <param name="bitsPerPixel">If this field is non-zero, use supplied value. If zero, use the value coded in the file.</param>
        /// <param name="flags">Currently not in use. Supply zero.</param>
        /// <returns>Bitmap with raw data from the file.</returns>
        public System.Drawing.Image ReadBMP(String fileName, uint bitsPerPixel, uint flags)
        {
            System.Drawing.Image res = null;
            System.Drawing.Bitmap bmp2 = null; ;
            // Zero reads the file's own depth, which the format below has to know.
            if (bitsPerPixel == 0)
                bitsPerPixel = GetBMPDims(fileName).bitsPerPix;
            ObjManager source = OpenFileSource(fileName);
            Seek(source, 0, OriginType.AbsolutePosition);

            uint width = 0, height = 0;
            int nrOfColors = 256;
            RGBQuad[] pal = new RGBQuad[nrOfColors];
            GCHandle gcHandle = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr hProc = gcHandle.AddrOfPinnedObject();
            IntPtr dataPointer = IS40_ReadBMP(source.objManager, ref width, ref height, bitsPerPixel, hProc, flags);
            // Bytes per row: the packed row of the bit depth, padded to a multiple of 4.
            uint rowWidth = Utils.GetStride((bitsPerPixel * width + 7) / 8);
            PixelFormat pf;
            // Bit depths other than 1, 8, 24 and 32 fall back to 24-bit RGB.
            switch (bitsPerPixel)
            {
                case 1:
                    pf = PixelFormat.Format1bppIndexed;
                    break;
                case 8:
                    pf = PixelFormat.Format8bppIndexed;
                    break;
                case 24:
                    pf = PixelFormat.Format24bppRgb;
                    break;
                case 32:
                    pf = PixelFormat.Format32bppRgb;
                    break;
                default:
                    pf = PixelFormat.Format24bppRgb;
                    break;
            }

            try
            {
                // The native pixel buffer is copied into a bitmap that GDI+ owns, and freed.
                bmp2 = CopyToBitmap(dataPointer, width, height, rowWidth, pf);

                // Indexed images get the palette read from the file; colour images instead have
                // their channels swapped in place.
                if (bitsPerPixel <= 8)
                {
                    ColorPalette cp = Utils.RGBQuadToPalette(pal);
                    bmp2.Palette = cp;
                    res = bmp2;
                }

                else if (bitsPerPixel == 24) /* RGB Image, reorder RGB2BGR */
                {
                    // The native reader returns pixels in RGB order, while GDI+ 24-bit data is BGR
                    // in memory.
                    byte[] orderArray = { 2, 1, 0}; /* RGB to BGR */
                    ReorderChannels(bmp2, orderArray);
                }

                else if (bitsPerPixel == 32) /* RGBA Image, reorder RGBA2BGRA */
                {
                    byte[] orderArray = { 2, 1, 0, 3 }; /* RGBA to BGRA */
                    ReorderChannels(bmp2, orderArray);
                }

                res = bmp2;
            }
            catch
            {
                res = null;
            }

            // The palette pin is held until after the palette has been copied into bmp2.
            gcHandle.Free();
            CloseSource(source);
            return res;
        }

        /// <summary>
        /// Writes the given image to a BMP file.
        /// </summary>
        /// <param name="fileName">Target file name.</param>
        /// <param name="img">Image to write.</param>
        /// <param name="DPIStruct">DPI information that will be placed in the file.</param>
        /// <param name="append">TRUE to append to an existing file, FALSE otherwise.</param>
        /// <param name="flags">
        /// Bits: 0 - must be zero; 1-2 - BMP format (0 - BMPv3, 1 - BMPv4, 2 - BMPv5); Other bits - must be zero.
        /// </param>
        /// <returns>The number of bytes written.</returns>
        public uint WriteBMP(String fileName, Image img, IS4DPIStruct DPIStruct, bool append, uint flags)
        {
            // Works on a clone, because the channel reordering below is done in place and would
            // otherwise change the caller's image.
            img = (Image)img.Clone();
            byte[] orderArray = null;
            Image orgImg = null;
            // GDI+ stores BGR(A) but the native writer expects RGB(A), the reverse of the swap in
            // ReadBMP. Only Format32bppArgb is swapped here; other 32-bit formats are written as
            // they are.
            if (img.PixelFormat == PixelFormat.Format24bppRgb)
            { /* RGB Image, reorder RGB2BGR */
                orderArray = new byte[3];
                orderArray[0] = 2; orderArray[1] = 1; orderArray[2] = 0;
                ReorderChannels(img, orderArray);
            }
            else if (img.PixelFormat == PixelFormat.Format32bppArgb) 
            { /* RGBA Image, reorder RGBA2BGRA */
                orderArray = new byte[4];
                orderArray[0] = 2; orderArray[1] = 1; orderArray[2] = 0; orderArray[3] = 3;
                ReorderChannels(img, orderArray);
            }

            orgImg = img;
            
            BitmapData bData = ((Bitmap)orgImg).LockBits(new Rectangle(0, 0, orgImg.Width, orgImg.Height), ImageLockMode.ReadOnly, orgImg.PixelFormat);
            IntPtr hSrc = bData.Scan0;
            ObjManager dest = OpenFileDest(fileName, append);
            Seek(dest, 0, OriginType.AbsolutePosition);
            // Non-indexed images have an empty palette, so the entry count passed below is then
            // zero.
            RGBQuad[] quad = Utils.PaletteToRGBQuad(img.Palette);
            GCHandle gcHandle = GCHandle.Alloc(quad, GCHandleType.Pinned);
            IntPtr hDest = gcHandle.AddrOfPinnedObject();
            uint nrOfBytesWritten = IS40_WriteBMP(dest.objManager, hSrc, (uint)orgImg.Width, orgImg.Height, (uint)Utils.GetImageBitsPP(orgImg), (uint)bData.Stride, (uint)img.Palette.Entries.GetLength(0), hDest, DPIStruct, flags);
            
            // The destination is closed while the bits are still locked and the palette still
            // pinned, so both stay valid for the whole native write.
            CloseDest(dest);
            ((Bitmap)orgImg).UnlockBits(bData);
            gcHandle.Free();

            return nrOfBytesWritten;
        }

        /// <summary>
        /// Alpha-blends the source image with a solid color.
        /// </summary>
        /// <param name="srcImg">Source image containing alpha channel.</param>
        /// <param name="clrBlend">Color that will be alpha-blended with the image.</param>
        /// <param name="flags">Specifies behaviour for the function.</param>
        /// <returns>Returns the blended image, or null on failure.</returns>
        public System.Drawing.Image AlphaBlendSolidColor(System.Drawing.Image srcImg, System.Drawing.Color clrBlend, uint flags)
        {
            // Copies the source so the blend never changes the caller's image; the bits are
            // processed in whatever pixel format the copy has.
            System.Drawing.Bitmap dstImg = new System.Drawing.Bitmap(srcImg);
            System.Drawing.Imaging.BitmapData bData = dstImg.LockBits(new Rectangle(0,0,dstImg.Width,dstImg.Height), ImageLockMode.ReadWrite, dstImg.PixelFormat);
            // Color.ToArgb packs alpha in the top byte: opaque red is 0xFFFF0000.
            bool res = IS40_AlphaBlendSolidColor(bData.Scan0, (uint)dstImg.Width, (uint)dstImg.Height, (uint)bData.Stride, (uint)clrBlend.ToArgb(), flags);
            dstImg.UnlockBits(bData);
            if (res)
                return dstImg;
            else
                return null;
        }

        /// <summary>
        /// Draws the source onto a new bitmap with the same pixel format and blends it in place,
        /// leaving srcImg unchanged.
        /// </summary>
        public System.Drawing.Image BlendSolidColor(System.Drawing.Image srcImg, System.Drawing.Color clrBlend, double amount, uint flags)
        {
            Bitmap dstImg = new Bitmap(srcImg.Width, srcImg.Height, srcImg.PixelFormat);
            Graphics g = Graphics.FromImage(dstImg);
            g.DrawImage(srcImg, 0, 0);

            // Bit value 2 marks 32-bit pixel data for the native blend. It is set for 4 bytes per
            // pixel and cleared for 3, so a caller's flag cannot disagree with the real format.
            if (Utils.GetImageBytesPP(srcImg) == 4) /* image is 32 bpp argb, set BLENDIMG_32BITIMAGE bit */
                flags |= 2;
            if ( (Utils.GetImageBytesPP(srcImg) == 3) && ((flags & 2) == 2)) /* image is 24 bpp, so BLENDIMG_32BITIMAGE bit must be cleared since we are not using 32 bit images*/
                flags ^= 2;
            BitmapData bData = dstImg.LockBits(new Rectangle(0, 0, dstImg.Width, dstImg.Height), ImageLockMode.ReadWrite, dstImg.PixelFormat);
            bool res = IS40_BlendSolidColor(bData.Scan0, (uint)dstImg.Width, (uint)dstImg.Height, (uint)bData.Stride, (uint)clrBlend.ToArgb(), (double)amount, flags);
            dstImg.UnlockBits(bData);
            if (res)
                return dstImg;
            else
                return null;
        }

        /// <summary>
        /// Native combine needs 24-bit RGB input, so other formats are converted first; the
        /// converted copy is disposed at the end.
        /// </summary>
        public System.Drawing.Image CombineRGBAndAToRGBA(System.Drawing.Image srcImg, byte[] alpha, uint fillAlpha, uint flags) 
        {
            System.Drawing.Image image = null;
            bool disposeImage = false;
            if (srcImg.PixelFormat != PixelFormat.Format24bppRgb)
            {
                image = Utils.ConvertTo24Bits(srcImg);
                disposeImage = true;
            }
            else
            {
                disposeImage = false;
                image = srcImg;
            }
            
            /* Create 32 bit dst image */
            Bitmap dstImg = new Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb);
            BitmapData bDataDst = dstImg.LockBits(new Rectangle(0, 0, image.Width, image.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);

            /* Call inplace */
            InplaceProcessData inplaceProcessData;
            // Packed 32-bit rows need no padding: 4 bytes per pixel is always a multiple of 4.
            uint dstStride = (uint)(4 * image.Width);
            InplacePreprocessImage(image, out inplaceProcessData);
            bool res = IS40_CombineRGBAndAToRGBA(inplaceProcessData.hSrc, (uint)image.Width, (uint)image.Height, inplaceProcessData.inStride,
                                                  alpha, (uint)image.Width, bDataDst.Scan0, dstStride,
                                                  fillAlpha, flags);
            dstImg.UnlockBits(bDataDst);
            /* InplacePostprocessImage( .. ) unlocks the image, so it must not be disposed before! */
            InplacePostprocessImage(res, inplaceProcessData);

            if (disposeImage)
                image.Dispose();

            if (!res)
                return null;
            else
                return dstImg;
        }

        /// <summary>
        /// Only 16-bit-per-channel images (48 or 64 bpp) are changed. The table maps each value v
        /// to v &gt;&gt; 3, so 65535 becomes 8191, inside 13 bits.
        /// </summary>
        public void Limit16BpcData(System.Drawing.Image srcImg)
        {
            if ((Utils.GetImageBitsPP(srcImg) == 48) || (Utils.GetImageBitsPP(srcImg) == 64))
            {
                /* Create LUT to convert 16bit data which only uses 13bits */
                ushort[] LUT = new ushort[65536];
                for (int i = 0; i < 65536; i++)
                {
                    LUT[i] = (ushort)(i >> 3);
                }

                // Assigning to the parameter does not reach the caller; any effect is only what
                // ApplyLUTToImage16 does to the image passed in.
                srcImg = ApplyLUTToImage16(srcImg, LUT, Utils.GetImageBytesPP(srcImg));
            }
        }

        /// <summary>
        /// Reverse of Limit16BpcData: v &lt;&lt; 3 for v below 16384 (8191 becomes 65528), and 8192
        /// for larger inputs, which are not valid 13-bit data.
        /// </summary>
        public void Expand13BpcData(System.Drawing.Image srcImg)
        {
            if ((Utils.GetImageBitsPP(srcImg) == 48) || (Utils.GetImageBitsPP(srcImg) == 64))
            {
                /* Create LUT to convert 13bit data to 16bit */
                ushort[] LUT = new ushort[65536];
                for (int i = 0; i < 65536; i++)
                {
                    if (i >= 16384)
                        LUT[i] = 8192;
                    else
                        LUT[i] = (ushort)(i << 3);
                }

                srcImg = ApplyLUTToImage16(srcImg, LUT, Utils.GetImageBytesPP(srcImg));
            }
        }

        /// <summary>
        /// Permutes channels in place. The order array length must equal the channel count: bytes
        /// per pixel for 8-bit channels, half of that for 16-bit channels. When the length differs,
        /// the method returns with the image unchanged.
        /// </summary>
        public void ReorderChannels(System.Drawing.Image srcImg, byte[] orderArray)
        {
            if ((Utils.GetImageBitsPP(srcImg) == 48) || (Utils.GetImageBitsPP(srcImg) == 64))
            {
                if (Utils.GetImageBytesPP(srcImg) / 2 != orderArray.GetLength(0))
                    return;
                System.Drawing.Image image = srcImg;
                InplaceProcessData inplaceProcessData;
                InplacePreprocessImage(image, out inplaceProcessData);
                // IntPtr.Zero as the destination lets the native routine work in the source
                // buffer.
                bool res = IS40_ReorderChannels(inplaceProcessData.hSrc, (uint)image.Width, (uint)image.Height,
                                                inplaceProcessData.BPP, inplaceProcessData.inStride, IntPtr.Zero, inplaceProcessData.outStride,
                                                orderArray, (uint)orderArray.GetLength(0));
                InplacePostprocessImage(res, inplaceProcessData);
                return;
            }
            if (Utils.GetImageBytesPP(srcImg) != orderArray.GetLength(0))
                return;
            System.Drawing.Image img = srcImg;
            InplaceProcessData inplaceProcessData2;
            InplacePreprocessImage(img, out inplaceProcessData2);
            bool res2 = IS40_ReorderChannels(inplaceProcessData2.hSrc, (uint)img.Width, (uint)img.Height,
                                            inplaceProcessData2.BPP, inplaceProcessData2.inStride, IntPtr.Zero, inplaceProcessData2.outStride,
                                            orderArray, (uint)orderArray.GetLength(0));
            InplacePostprocessImage(res2, inplaceProcessData2);
            return;
        }

        /// <summary>
        /// Clones first, so the swap runs on the copy and the input is left untouched.
        /// </summary>
        public System.Drawing.Image RGBAToBGRA(System.Drawing.Image srcImg, uint flags)
        {
            Image newImg = (Image)srcImg.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(newImg, out inplaceProcessData);
            bool res = IS40_RGBAToBGRA(inplaceProcessData.hSrc, (uint)newImg.Width, (uint)newImg.Height, inplaceProcessData.inStride, flags);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public System.Drawing.Image RGBToBGR(System.Drawing.Image srcImg, uint flags)
        {
            Image newImg = (Image)srcImg.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(newImg, out inplaceProcessData);
            bool res = IS40_RGBToBGR(inplaceProcessData.hSrc, (uint)newImg.Width, (uint)newImg.Height, inplaceProcessData.inStride, flags);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        /// <summary>
        /// The destination is locked in its own Format32bppArgb, so the alpha written is kept. Rows
        /// of 4 bytes per pixel need no padding, so dstStride is packed width times 4.
        /// </summary>
        public System.Drawing.Image RGBToRGBA(System.Drawing.Image srcImg, uint fillAlpha)
        {
            Bitmap dstImg = new Bitmap(srcImg.Width, srcImg.Height, PixelFormat.Format32bppArgb);
            BitmapData bData = dstImg.LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);

            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(srcImg, out inplaceProcessData);
            uint dstStride = (uint)(srcImg.Width * 4);
            bool res = IS40_RGBToRGBA(inplaceProcessData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height, inplaceProcessData.inStride, bData.Scan0, dstStride, fillAlpha);
            InplacePostprocessImage(res, inplaceProcessData);
            dstImg.UnlockBits(bData);
            if (!res)
                return null;
            else
                return dstImg;
        }

        /// <summary>
        /// Each channel becomes one row of the result array, Height rows of dstStride bytes each.
        /// dstStride is the width rounded up to 4, so for widths not divisible by 4 each plane row
        /// ends in padding.
        /// </summary>
        private byte[,] SplitImage(System.Drawing.Image srcImg, uint flags)
        {
            uint nrOfChannels = (uint)Utils.GetImageBytesPP(srcImg);
            byte[,] dstImg = new byte[nrOfChannels, srcImg.Height * Utils.GetStride((uint)srcImg.Width)];
            uint dstStride = (uint)srcImg.Width;
            if (dstStride % 4 != 0)
                dstStride = dstStride + (4 - dstStride % 4);

            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(srcImg, out inplaceProcessData);
            bool res = IS40_SplitImage(inplaceProcessData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height, nrOfChannels, inplaceProcessData.inStride, dstImg, dstStride, flags);
            InplacePostprocessImage(res, inplaceProcessData);
            if (!res)
                return null;
            else
                return dstImg;
        }
        
        /// <summary>
        /// One of the few operations that writes into a separate buffer (PreprocessImage) instead
        /// of in place, since shifted channels would otherwise overwrite source pixels not yet
        /// read.
        /// </summary>
        public System.Drawing.Image ShiftImageChannels(System.Drawing.Image srcImg, int xOffset, int yOffset, System.Drawing.Color backGround, ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(srcImg, out processData);
            bool res = IS40_ShiftImageChannels(processData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height, processData.BPP, processData.inStride, processData.hDst, processData.outStride, xOffset, yOffset, (uint)backGround.ToArgb(), (uint)flags);
            return PostprocessImage(res, processData);
        }

        /// <summary>
        /// Always returns null.
        /// </summary>
        private System.Drawing.Image SplitRGBAToRGBPlusA(System.Drawing.Image srcImg, uint uFlags)
        {
            return null;
        }

        /// <summary>
        /// Converts Indexed 8-Bit to 24-Bit.
        /// </summary>
        /// <param name="src8BitImg">Source image of indexed 8-Bit format.</param>
        /// <param name="flags">Currently not in use. Supply zero.</param>
        /// <returns>Image of 24-Bit format.</returns>
        public System.Drawing.Image Img8BitToImg24Bit(System.Drawing.Image src8BitImg, uint flags)
        {
            BitmapData srcBData = ((Bitmap)src8BitImg).LockBits(new Rectangle(0, 0, src8BitImg.Width, src8BitImg.Height), ImageLockMode.ReadWrite, src8BitImg.PixelFormat);
            Bitmap dstImg = new Bitmap(src8BitImg.Width, src8BitImg.Height, PixelFormat.Format24bppRgb);
            BitmapData dstBData = dstImg.LockBits(new Rectangle(0, 0, dstImg.Width, dstImg.Height), ImageLockMode.ReadWrite, dstImg.PixelFormat);
            IntPtr inData = srcBData.Scan0;
            IntPtr outData = dstBData.Scan0;
            uint uInStride = (uint)srcBData.Stride;
            uint uOutStride = (uint)dstBData.Stride;
            // The palette is handed over with its real entry count, so images with fewer than 256
            // colours pass a shorter table.
            RGBQuad[] pal = Utils.PaletteToRGBQuad(src8BitImg.Palette);
            uint uPalNrOfColors = (uint)pal.GetLength(0);
            GCHandle gcHandle = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr hpal = gcHandle.AddrOfPinnedObject();
            // Height is also taken from the source, so both images must have the same size, which
            // the constructor above guarantees.
            bool res = IS40_8BitToRGB(inData, (uint)src8BitImg.Width, (uint)src8BitImg.Height,
                                      uInStride, outData, uOutStride,
                                      uPalNrOfColors, hpal, flags);
            gcHandle.Free();
            dstImg.UnlockBits(dstBData);
            ((Bitmap)src8BitImg).UnlockBits(srcBData);
            if (res)
                return dstImg;
            else
                return null;
        }

        /// <summary>
        /// Converts Indexed 8-Bit to 32-Bit.
        /// </summary>
        /// <param name="src8BitImg">Source image of indexed 8-Bit format.</param>
        /// <param name="flags">Currently not in use. Supply zero.</param>
        /// <returns>Image of 32-Bit format.</returns>
        public System.Drawing.Image Img8BitToImg32Bit(System.Drawing.Image src8BitImg, uint flags)
        {
            BitmapData srcBData = ((Bitmap)src8BitImg).LockBits(new Rectangle(0, 0, src8BitImg.Width, src8BitImg.Height), ImageLockMode.ReadWrite, src8BitImg.PixelFormat);
            Bitmap dstImg = new Bitmap(src8BitImg.Width, src8BitImg.Height, PixelFormat.Format32bppArgb);
            BitmapData dstBData = dstImg.LockBits(new Rectangle(0, 0, dstImg.Width, dstImg.Height), ImageLockMode.ReadWrite, dstImg.PixelFormat);
            IntPtr inData = srcBData.Scan0;
            IntPtr outData = dstBData.Scan0;
            uint uInStride = (uint)srcBData.Stride;
            uint uOutStride = (uint)dstBData.Stride;
            RGBQuad[] pal = Utils.PaletteToRGBQuad(src8BitImg.Palette);
            uint uPalNrOfColors = (uint)pal.GetLength(0);
            GCHandle gcHandle = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr hpal = gcHandle.AddrOfPinnedObject();
            bool res = IS40_8BitToRGBA(inData, (uint)src8BitImg.Width, (uint)src8BitImg.Height,
                                      uInStride, outData, uOutStride,
                                      uPalNrOfColors, hpal, flags);
            gcHandle.Free();
            dstImg.UnlockBits(dstBData);
            ((Bitmap)src8BitImg).UnlockBits(srcBData);
            if (res)
                return dstImg;
            else
                return null;
        }

        public bool ColorCompare(System.Drawing.Color x, System.Drawing.Color y, uint tolerance)
        {
            return IS40_ColorCompare((uint)x.ToArgb(), (uint)y.ToArgb(), tolerance);
        }

        public System.Drawing.Image ColorReplaceImage(System.Drawing.Image src, uint clrOld, uint clrNew, uint tolerance, uint flags)
        {
            // Works on a copy; on failure the copy is disposed and null is returned, so the caller
            // never receives a partly changed image.
            Bitmap dstImg = new Bitmap(src);
            BitmapData bData = dstImg.LockBits(new Rectangle(0, 0, dstImg.Width, dstImg.Height), ImageLockMode.ReadWrite, dstImg.PixelFormat);
            IntPtr hProc = bData.Scan0;
            uint uInStride = (uint)bData.Stride;
            bool res = IS40_ColorReplaceImage(hProc, (uint)dstImg.Width, (uint)dstImg.Height, (uint)Utils.GetImageBytesPP(dstImg), uInStride, clrOld, clrNew, tolerance, flags);
            dstImg.UnlockBits(bData);
            if (res)
                return dstImg;
            dstImg.Dispose();
            return null;
        }

        public uint CountImageColors(System.Drawing.Image srcImg, uint flags)
        {
            BitmapData bData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height), ImageLockMode.ReadWrite, srcImg.PixelFormat);
            uint uInStride = (uint)bData.Stride;
            IntPtr hDataIn = bData.Scan0;
            uint res = IS40_CountImageColors(hDataIn, (uint)srcImg.Width, (uint)srcImg.Height, (uint)Utils.GetImageBytesPP(srcImg), uInStride, flags);
            ((Bitmap)srcImg).UnlockBits(bData);
            return res;
        }

        /// <summary>
        /// The matcher owns a native handle that has to be released through DestroyColorMatcher;
        /// null means the native create failed. The palette pin is only needed during creation.
        /// </summary>
        public ColorMatcher CreateColorMatcher(ColorPalette pal)
        {
            RGBQuad[] rgbPalette = Utils.PaletteToRGBQuad(pal);
            uint palNrOfColors = (uint)rgbPalette.GetLength(0);
            ColorMatcher colorMatcher = new ColorMatcher();
            GCHandle gcHandle = GCHandle.Alloc(rgbPalette, GCHandleType.Pinned);
            IntPtr pPal = gcHandle.AddrOfPinnedObject();
            colorMatcher.hnd = IS40_CreateColorMatcher(pPal, palNrOfColors);
            gcHandle.Free();
            if (colorMatcher.hnd != IntPtr.Zero)
                return colorMatcher;
            else
                return null;
        }

        public ColorMatcher CreateColorMatcher(RGBQuad[] pal)
        {
            uint palNrOfColors = (uint)pal.GetLength(0);
            GCHandle gcHandle = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr pPal = gcHandle.AddrOfPinnedObject();
            ColorMatcher colorMatcher = new ColorMatcher();
            colorMatcher.hnd = IS40_CreateColorMatcher(pPal, palNrOfColors);
            gcHandle.Free();
            if (colorMatcher.hnd != IntPtr.Zero)
                return colorMatcher;
            else
                return null;
        }

        public bool DestroyColorMatcher(ColorMatcher clrMatcher)
        {
            return IS40_DestroyColorMatcher(clrMatcher.hnd);
        }

        public Color FindClosestColor(ColorMatcher clrMatcher, Color clrToMatch)
        {
            int match_clr = IS40_FindClosestColor(clrMatcher.hnd, clrToMatch.R, clrToMatch.G, clrToMatch.B);
            // The native result is read as a packed ARGB int, the same layout as Color.ToArgb.
            Color match = Color.FromArgb(match_clr);
            return match;
        }

        public int[] FindColorsUsedIn8BitImage(System.Drawing.Image src8BitImg)
        {
            BitmapData srcBData = ((Bitmap)src8BitImg).LockBits(new Rectangle(0, 0, src8BitImg.Width, src8BitImg.Height), ImageLockMode.ReadWrite, src8BitImg.PixelFormat);
            // One slot for each possible 8-bit index, filled by the native call.
            int[] pal = new int[256];
            bool res = IS40_FindColorsUsedIn8BitImage(srcBData.Scan0, (uint)src8BitImg.Width, (uint)src8BitImg.Height, (uint)srcBData.Stride, pal);
            ((Bitmap)src8BitImg).UnlockBits(srcBData);
            if (res)
                return pal;
            else
                return null;
        }

        /// <summary>
        /// Creates an 8-Bit palette from the image, that can be reused for all images with similar colors later.
        /// </summary>
        /// <param name="srcImg">Image used to fill the palette with good/bad fitting colors.</param>
        /// <param name="nrColor">Number of colors in the palette(e.g. 256 if an 8-Bit palette is wanted).</param>
        /// <param name="flags">
        /// <br>Bits: </br>
        /// <br>0-1 : color reduce accuracy(0 bad, 1 medium, 2 high).</br>
        /// <br>2-31 : Reserved, must be zero.</br>
        /// </param>
        /// <returns>8-Bit palette. Set it with yourImage.Palette=resPalette . Use this for all your images.</returns>
        public ColorPalette Get8BitPaletteFromImage(System.Drawing.Image srcImg, uint nrColor, uint flags)
        {
            BitmapData bData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height), ImageLockMode.ReadWrite, srcImg.PixelFormat);
            IntPtr hData = bData.Scan0;
            uint uStride = (uint)bData.Stride;
            uint paletteNrOfColors = 0;
            // Sized to the requested count; only the paletteNrOfColors entries that the native
            // call reports are kept.
            RGBQuad[] quadPalette = new RGBQuad[nrColor];
            GCHandle gcHandle = GCHandle.Alloc(quadPalette, GCHandleType.Pinned);
            IntPtr hPal = gcHandle.AddrOfPinnedObject();
            IS40_Get8BitPaletteFromRGB(hData, (uint)srcImg.Width, (uint)srcImg.Height, uStride, nrColor, hPal, ref paletteNrOfColors, flags);
            gcHandle.Free();
            ((Bitmap)srcImg).UnlockBits(bData);
            // If the reported count were larger than nrColor, Array.Copy would throw and the
            // method would return null.
            RGBQuad[] returnPalette = new RGBQuad[paletteNrOfColors];
            try
            {
                Array.Copy(quadPalette, returnPalette, paletteNrOfColors);
                ColorPalette res = Utils.RGBQuadToPalette(returnPalette);
                return res;
            }
            catch
            {
                return null;
            }
        }
        
        public ColorPalette GetFirstNColorsInImage(System.Drawing.Image srcImg, uint nrClrs, uint flags)
        {
            BitmapData bData = ((Bitmap)srcImg).LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height), ImageLockMode.ReadWrite, srcImg.PixelFormat);
            IntPtr hData = bData.Scan0;
            RGBQuad[] quadPalette = new RGBQuad[nrClrs];
            GCHandle gcHandle = GCHandle.Alloc(quadPalette, GCHandleType.Pinned);
            IntPtr hPal = gcHandle.AddrOfPinnedObject();
            uint uStride = (uint)bData.Stride;
            // The native call may find fewer than nrClrs colours; the result is trimmed to the
            // number it returns.
            uint numberOfRetrieved = IS40_GetFirstNColorsInRGB(hData, (uint)srcImg.Width, (uint)srcImg.Height, uStride, nrClrs, hPal, flags);
            gcHandle.Free();
            ((Bitmap)srcImg).UnlockBits(bData);
            RGBQuad[] returnPalette = new RGBQuad[numberOfRetrieved];
            try
            {
                Array.Copy(quadPalette, returnPalette, numberOfRetrieved);
                ColorPalette res = Utils.RGBQuadToPalette(returnPalette);
                return res;
            }
            catch
            {
                return null;
            }
        }

        public System.Drawing.Image GrayscaleTo1Bit(System.Drawing.Image src8BitImg, uint mode, uint param, uint flags)
        {
            // The 1-bit target takes the source size, so width and height passed below hold for
            // both images; each is read with its own stride.
            Bitmap targetImg = new System.Drawing.Bitmap(src8BitImg.Width, src8BitImg.Height, PixelFormat.Format1bppIndexed);
            BitmapData targetBData = targetImg.LockBits(new Rectangle(0, 0, targetImg.Width, targetImg.Height), ImageLockMode.ReadWrite, targetImg.PixelFormat);
            BitmapData sourceBData = ((Bitmap)src8BitImg).LockBits(new Rectangle(0, 0, src8BitImg.Width, src8BitImg.Height), ImageLockMode.ReadWrite, src8BitImg.PixelFormat);
            IntPtr hDataIn = sourceBData.Scan0;
            IntPtr hDataOut = targetBData.Scan0;
            bool res = IS40_GrayscaleTo1Bit(hDataIn, (uint)targetImg.Width, (uint)targetImg.Height, (uint)sourceBData.Stride, hDataOut, (uint)targetBData.Stride, mode, param, flags);
            ((Bitmap)src8BitImg).UnlockBits(sourceBData);
            targetImg.UnlockBits(targetBData);
            if (res)
                return targetImg;
            else
                return null;
        }
    }
}
