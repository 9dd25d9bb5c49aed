/*
 * Wraps the native library's PNG, PNM, PSD, TGA and TIFF calls as methods on the partial ImgSource
 * class. Most methods open a file with OpenFileSource or OpenFileDest, pass its objManager to one
 * IS40_ function, and close it before returning. Palettes travel through a pinned RGBQuad array
 * that Utils converts to and from ColorPalette. Readers wrap the returned native pixel buffer in a
 * temporary Bitmap over a 4-byte-aligned stride, copy it into a managed Bitmap, and free the
 * buffer with Marshal.FreeHGlobal. Writers lock the image's bits read-only and pass Scan0 and the
 * stride; the _TR and _TW handles keep their file open until the matching Destroy call.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Imaging;

namespace ImgSourceLib
{
    #region Common Declarations
    //////////////////////////////////////////////////////////////////////////////
    // ImgSource DLL functions
    //////////////////////////////////////////////////////////////////////////////
    public partial class ImgSource
    {
        #region ImgSource DLL functions (Based on ImgSource version 4.2)
        //////////////////////////////////////////////////////////////////////////////
        #region Variable Declarations

        #endregion

        public ColorPalette GetPNGPalette(String fileName)
        {
            UInt32 flags;
            UInt32 palEntriesNumber;
            ObjManager srcMgr;

            flags = 0;
            palEntriesNumber = 0;

            srcMgr = OpenFileSource(fileName);

            // The native call writes palette entries through a raw pointer, so the array is pinned
            // to keep the garbage collector from moving it during the call.
            RGBQuad[] palette = new RGBQuad[256];
            GCHandle h = GCHandle.Alloc(palette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();

            // palEntriesNumber receives a count but is not used: all 256 entries are converted, so
            // entries the call did not fill come out black with alpha 255.
            bool getStatus = IS40_GetPNGPalette(srcMgr.objManager, ref palEntriesNumber, palPtr, flags);

            // The pin is released before conversion because RGBQuadToPalette reads only the
            // managed array.
            CloseSource(srcMgr);
            h.Free();

            // A failed read gives null rather than an all-black palette.
            if (getStatus)
            {
                return Utils.RGBQuadToPalette(palette);
            }
            else
                return null;
        }

        public Color PNGGetLastBackground(out UInt32 index)
        {
            UInt32 r = 0;
            UInt32 g = 0;
            UInt32 b = 0;
            UInt32 a = 0;
            
            UInt32 i = 0;

            // The channels come back as UInt32 and are cast to Int32, and Color.FromArgb throws
            // ArgumentException for any value above 255; when a is zero, the three-argument
            // FromArgb makes the colour fully opaque.
            IS40_PNGGetLastBackground(ref i,ref r,ref g,ref b,ref a);

            Color clr= new Color();
            // A nonzero gray value comes back in the alpha byte, the byte PNGSetDefBackground
            // passes as gray, along with the red, green and blue values.
            if (a != 0)
                clr = Color.FromArgb((Int32)a, (Int32)r, (Int32)g, (Int32)b);
            else
                clr = Color.FromArgb((Int32)r, (Int32)g, (Int32)b);

            // The index is handed back separately from the colour.
            index = i;

            return clr;
        }

        public Boolean PNGReadPNGText(String fileName)
        {
            UInt32 flags;
            flags = 0;

            // Only the success flag comes back; the source is closed whatever the result.
            ObjManager srcMgr = OpenFileSource(fileName);
            Boolean status = IS40_PNGReadPNGText(srcMgr.objManager, flags);
            CloseSource(srcMgr);

            return status;
        }

        public void PNGSetDefBackground(UInt32 index, Color clr)
        {
            // Color.A fills the last slot, so Color.Red sends 255, 0, 0, 255, while a default
            // Color sends all zeros.
            IS40_PNGSetDefBackground(index, clr.R, clr.G, clr.B, clr.A);
        }

        public void PNGSetScreenGamma(double screenGamma)
        {
            IS40_PNGSetScreenGamma(screenGamma);
        }

        public void PNGSetTransparencyIndex(Boolean set, Color clr)
        {
            // The index passed is always 0, so only set and the colour channels change between
            // calls.
            UInt32 index = 0;
            IS40_PNGSetTransparencyIndex(set, index, clr.R, clr.G, clr.B, clr.A);
        }

        public Image ReadPNG(String fileName, UInt32 bitsPerPixel, UInt32 flags)
        {
            UInt32 width = 0, height = 0;
            IntPtr buffer = IntPtr.Zero;
            Bitmap image = null;

            // The source stays open until the image is built and is closed on both the success and
            // failure paths.
            ObjManager srcMgr = OpenFileSource(fileName);

            RGBQuad[] palette = new RGBQuad[256];
            GCHandle h = GCHandle.Alloc(palette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();

            // The call fills width and height, converts to the requested bitsPerPixel, and returns
            // IntPtr.Zero on failure.
            buffer = IS40_ReadPNG(srcMgr.objManager, ref width, ref height, bitsPerPixel, palPtr, flags);

            // After the call the palette is only read from managed code, so the pin can go.
            h.Free();

            if (buffer != IntPtr.Zero)
            {
                UInt32 bytesWidth = 0;
                // Rows are padded to a 4-byte stride; for example 10 pixels at 24bpp give 30
                // bytes, padded to 32, and 10 pixels at 1bpp give 2 bytes, padded to 4.
                bytesWidth = (width * bitsPerPixel + 7) / 8;
                if (((bytesWidth) % 4) != 0)
                {
                    bytesWidth = bytesWidth + (4 - ((bytesWidth) % 4));
                }
                PixelFormat pixelformat;

                // Depths without a case fall back to a 24bpp RGB layout; 16 maps to GDI+ grayscale
                // and 64 to ARGB.
                switch (bitsPerPixel)
                {
                    case 1:
                        pixelformat = PixelFormat.Format1bppIndexed;
                        break;
                    case 8:
                        pixelformat = PixelFormat.Format8bppIndexed;
                        break;
                    case 16:
                        pixelformat = PixelFormat.Format16bppGrayScale;
                        break;
                    case 24:
                        pixelformat = PixelFormat.Format24bppRgb;
                        break;
                    case 32:
                        pixelformat = PixelFormat.Format32bppArgb;
                        break;
                    case 48:
                        pixelformat = PixelFormat.Format48bppRgb;
                        break;
                    case 64:
                        pixelformat = PixelFormat.Format64bppArgb;
                        break;
                    default:
                        pixelformat = PixelFormat.Format24bppRgb;
                        break;
                }
                
                //------------------------------------------
                // Create the Image object.
                //------------------------------------------
                try
                {
                    // This Bitmap does not own buffer: it reads pixels straight from the native
                    // memory, so it must be disposed before that memory is freed.
                    Bitmap imageTemp = new Bitmap((Int32)width, (Int32)height, (Int32)bytesWidth, pixelformat, buffer);
                    // The file's palette is set before the copy, so that the copy takes an
                    // indexed image's colours from it.
                    imageTemp.Palette = Utils.RGBQuadToPalette(palette);

                    // Create a new bitmap and its graphics to be returned to the user 
                    // so that the buffer can be released
                    image = new Bitmap(imageTemp);

                    // Dispose runs before FreeHGlobal below, so the temporary Bitmap never
                    // outlives the memory it reads from.
                    imageTemp.Dispose();
                }
                catch
                {
                    // Any failure from GDI+, such as a zero width or a format it rejects, gives
                    // null, and the buffer is still freed below.
                    image = null;
                }
                // This is reached on both the success and the catch path, so the buffer is freed
                // once either way.
                Marshal.FreeHGlobal(buffer);

                CloseSource(srcMgr);
                return image;
            }

            // IntPtr.Zero from the reader means nothing was allocated, so only the source is
            // closed.
            image = null;

            CloseSource(srcMgr);
            return image;
        }
        
        public UInt32 WritePNG(String fileName, Image img, ColorType colorType, Double gammaVal, ref IS4DPIStruct DPIStruct, Boolean append, UInt32 flags)
        {
            BitmapData bmData;
            IntPtr bmPixels;
            // The bits are locked in the image's own format, so the native call sees the pixels as
            // stored; the cast throws InvalidCastException when img is not a Bitmap.
            bmData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height),
                ImageLockMode.ReadOnly, img.PixelFormat);
            bmPixels = bmData.Scan0;
            // The palette size is taken before conversion and sent as the colour count next to the
            // pinned array.
            UInt32 numColors = (UInt32)img.Palette.Entries.GetLength(0);
            RGBQuad[] bmpPalette = Utils.PaletteToRGBQuad(img.Palette);
            
            //------------------------------------------
            // Not valid color count is considered as no palette
            //------------------------------------------
            if (numColors > 256)
                numColors = 0;

            //------------------------------------------
            // Get palette pointer
            //------------------------------------------
            GCHandle h = GCHandle.Alloc(bmpPalette, GCHandleType.Pinned);
            // The array stays pinned until after the native write returns.
            IntPtr palPtr = h.AddrOfPinnedObject();

            ObjManager destMgr = OpenFileDest(fileName, append);
            // The position is set to 0 even when append is true.
            Seek(destMgr, 0, OriginType.AbsolutePosition);
            
            // The bit depth comes from GetImageBitsPP, which reports 24 for formats it does not
            // list; colorType goes as its numeric value.
            UInt32 status = IS40_WritePNG(destMgr.objManager, bmPixels, (UInt32)img.Width, (UInt32)img.Height, (UInt32)bmData.Stride,
                                          (UInt32)Utils.GetImageBitsPP(img), numColors, palPtr, (UInt32)colorType, gammaVal, DPIStruct, flags);
           
            // The destination is closed before UnlockBits, so the pixel memory stays locked for
            // the whole native write.
            CloseDest(destMgr);

            h.Free();

            ((Bitmap)img).UnlockBits(bmData);
            
            // The native status comes back unchanged for the caller to interpret.
            return status;
        }

        public PNMDIM GetPNMDims(String fileName)
        {
            PNMDIM pnmDim = new PNMDIM();

            UInt32 pnmValue = 0;
            UInt32 flags = 0;

            ObjManager srcMgr = OpenFileSource(fileName);
            // The native status is ignored; if the call fails, the fields keep whatever the call
            // left, starting from their defaults.
            IS40_GetPNMDims(srcMgr.objManager, ref pnmDim.width, ref pnmDim.height, ref pnmDim.maxVal, ref pnmValue, flags);

            CloseSource(srcMgr);

            // The raw number is cast to PNMFileType, and values with no named member pass through
            // unchanged.
            pnmDim.format = (PNMFileType)pnmValue;

            return pnmDim;
        }

        public Image ReadPNM(String fileName, UInt32 bitsPerPixel, UInt32 flags)
        {
            UInt32 width = 0, height = 0;
            IntPtr buffer = IntPtr.Zero;
            Bitmap image = null;

            ObjManager srcMgr = OpenFileSource(fileName);

            // No palette pointer is passed here, unlike the PNG, PSD, TGA and TIFF readers.
            buffer = IS40_ReadPNM(srcMgr.objManager, ref width, ref height, bitsPerPixel, flags);

            if (buffer != IntPtr.Zero)
            {
                UInt32 bytesWidth = 0;
                // The +7 rounds partial bytes up: 10 pixels at 1bpp gives 17 / 8 = 2 bytes, padded
                // to 4.
                bytesWidth = (width * bitsPerPixel + 7) / 8;
                if (((bytesWidth) % 4) != 0)
                {
                    bytesWidth = bytesWidth + (4 - ((bytesWidth) % 4));
                }

                PixelFormat pixelformat;
                
                // Unlike ReadPNG there is no 64 case, so 64 falls to the 24bpp default.
                switch (bitsPerPixel)
                {
                    case 1:
                        pixelformat = PixelFormat.Format1bppIndexed;
                        break;
                    case 8:
                        pixelformat = PixelFormat.Format8bppIndexed;
                        break;
                    case 16:
                        pixelformat = PixelFormat.Format16bppGrayScale;
                        break;
                    case 24:
                        pixelformat = PixelFormat.Format24bppRgb;
                        break;
                    case 32:
                        pixelformat = PixelFormat.Format32bppArgb;
                        break;
                    case 48:
                        pixelformat = PixelFormat.Format48bppRgb;
                        break;
                    default:
                        pixelformat = PixelFormat.Format24bppRgb;
                        break;
                }
                
                try
                {
                    // No palette is applied, so 1bpp and 8bpp results keep the GDI+ default
                    // palette.
                    Bitmap imageTemp = new Bitmap((Int32)width, (Int32)height, (Int32)bytesWidth, pixelformat, buffer);

                    // Create a new bitmap and its graphics to be returned to the user 
                    // so that the buffer can be released
                    image = new Bitmap(imageTemp);
                    
                    imageTemp.Dispose();
                }
                catch
                {
                    image = null;
                }
                // Freed after the copy on both the success and the catch path.
                Marshal.FreeHGlobal(buffer);
            }
            else
                image = null;

            CloseSource(srcMgr);
            return image;
        }

        public UInt32 WritePNM(String fileName, Image img, UInt32 maxVal, Boolean append, UInt32 flags)
        {
            BitmapData bmData;
            IntPtr bmpPixels;

            bmData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height),
                ImageLockMode.ReadOnly, img.PixelFormat);

            bmpPixels = bmData.Scan0;
            
            ObjManager destMgr = OpenFileDest(fileName, append);
            Seek(destMgr, 0, OriginType.AbsolutePosition);

            // Here the bit depth comes before the stride, the reverse of WritePNG's order, and
            // maxVal passes through unchanged; no palette is sent.
            UInt32 status = IS40_WritePNM(destMgr.objManager, bmpPixels, (UInt32)img.Width, (UInt32)img.Height,
                                          (UInt32)Utils.GetImageBitsPP(img), (UInt32)bmData.Stride, maxVal, flags);
            
            // Closed before UnlockBits, so the pixels stay locked for the whole write.
            CloseDest(destMgr);

            ((Bitmap)img).UnlockBits(bmData);
            
            return status;
        }

        public PSDDIM GetPSDDims(String fileName)
        {
            PSDDIM dims = new PSDDIM();
            UInt32 flags = 0;
            ObjManager srcMgr = OpenFileSource(fileName);

            // A new IS4DPIStruct is assigned before the call, so dims.DPIStruct is never null on
            // return.
            dims.DPIStruct = new IS4DPIStruct();
            // The native status is ignored; width, height and mode keep their defaults if the call
            // does not set them.
            IS40_GetPSDDims(srcMgr.objManager, ref dims.width, ref dims.height, ref dims.mode, dims.DPIStruct, flags);

            CloseSource(srcMgr);

            return dims;
        }

        public PSDDIM GetPSDDimsEx(String fileName, UInt32 flags)
        {
            PSDDIM dims = new PSDDIM();
            ObjManager srcMgr = OpenFileSource(fileName);

            dims.DPIStruct = new IS4DPIStruct();
            // Same as GetPSDDims, but the bit depth is also read and the caller's flags are passed
            // instead of 0.
            IS40_GetPSDDimsEx(srcMgr.objManager, ref dims.width, ref dims.height, ref dims.bitsPerPixel, ref  dims.mode, dims.DPIStruct, flags);

            CloseSource(srcMgr);

            return dims;
        }

        public ColorPalette GetPSDPalette(String fileName)
        {
            UInt32 palEntriesNumber = 0;
            UInt32 flags = 0;

            ObjManager srcMgr = OpenFileSource(fileName);

            RGBQuad[] bmPalette = new RGBQuad[256];
            GCHandle h = GCHandle.Alloc(bmPalette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();

            // The status is ignored, unlike GetPNGPalette and GetTGAPalette, so a failed read
            // still returns 256 black entries with alpha 255.
            IS40_GetPSDPalette(srcMgr.objManager, ref palEntriesNumber, palPtr, flags);

            CloseSource(srcMgr);
            h.Free();

            ColorPalette colorPal = Utils.RGBQuadToPalette(bmPalette);

            return colorPal;
        }

        public Image GetPSDThumbnail(String fileName, ref ISPSDThumbnailInfo thumbnailInfo)
        {
            UInt32 flags = 0;

            IntPtr buffer = IntPtr.Zero;

            ObjManager srcMgr = OpenFileSource(fileName);
            // The source is closed as soon as the call returns; thumbnailInfo receives the width,
            // height and byte width used below.
            buffer = IS40_GetPSDThumbnail(srcMgr.objManager, ref thumbnailInfo, flags);
            CloseSource(srcMgr);

            if (buffer != IntPtr.Zero)
            {
                Bitmap imageTemp;

                PixelFormat pixelformat = PixelFormat.Format24bppRgb;

                try
                {
                    // No copy is made and the buffer is not freed here, so the returned Bitmap
                    // reads straight from the native memory at a fixed 24bpp layout and the stride
                    // that thumbnailInfo reports.
                    imageTemp = new Bitmap(thumbnailInfo.width, thumbnailInfo.height, thumbnailInfo.widthbytes, pixelformat, buffer);
                }
                catch
                {
                    imageTemp = null;
                }

                return imageTemp;
            }
            else
                return null;
        }

        public Image ReadPSD(String fileName, UInt32 bitsPerPixel, UInt32 flags)
        {
            Bitmap imageTemp = null;
            Bitmap image = null;

            UInt32 bytesWidth;

            ObjManager srcMgr = OpenFileSource(fileName);
            // The source is moved back to offset 0 before the read.
            Seek(srcMgr, 0, OriginType.AbsolutePosition);

            UInt32 width = 0, height = 0;

            RGBQuad[] palette = new RGBQuad[256];
            GCHandle h = GCHandle.Alloc(palette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();

            // The buffer is not checked for IntPtr.Zero; a failure surfaces through the Bitmap
            // constructor below, which the catch turns into null.
            IntPtr buffer = IS40_ReadPSD(srcMgr.objManager, ref width, ref height, bitsPerPixel, palPtr, flags);
            h.Free();

            //------------------------------------------
            // Calculate the width in bytes
            //------------------------------------------
            bytesWidth = bitsPerPixel * width / 8;
            // For 10 pixels at 24bpp, 240 / 8 = 30 bytes, padded to 32; the division truncates,
            // which is exact for the 8, 24 and 32bpp formats mapped below.
            if ((bytesWidth % 4) != 0)
                bytesWidth = bytesWidth + (4 - (bytesWidth % 4));

            PixelFormat pixelformat;
            
            // 32 maps to Format32bppRgb, so GDI+ ignores the fourth byte rather than reading it as
            // alpha.
            switch (bitsPerPixel)
            {
                case 8:
                    pixelformat = PixelFormat.Format8bppIndexed;
                    break;
                case 24:
                    pixelformat = PixelFormat.Format24bppRgb;
                    break;
                case 32:
                    pixelformat = PixelFormat.Format32bppRgb;
                    break;
                default:
                    pixelformat = PixelFormat.Format24bppRgb;
                    break;
            }
            
            //------------------------------------------
            // Create the Image object.
            //------------------------------------------
            try
            {
                imageTemp = new Bitmap((Int32)width, (Int32)height, (Int32)bytesWidth, pixelformat, buffer);
                ColorPalette colorPal = Utils.RGBQuadToPalette(palette);
                // RGBQuadToPalette returns null only when the helper bitmap exposes no palette, in
                // which case the image keeps its default palette. It is set before the copy, so
                // that the copy takes an indexed image's colours from it.
                if (colorPal != null)
                {
                    imageTemp.Palette = colorPal;
                }

                // Create a new bitmap and its graphics to be returned to the user 
                // so that the buffer can be released
                image = new Bitmap(imageTemp);

                imageTemp.Dispose();
            }
            catch
            {
                image = null;
            }
            // Freed after the copy on both paths, before the source is closed.
            Marshal.FreeHGlobal(buffer);

            CloseSource(srcMgr);

            return image;
        }
        
        public UInt32 WritePSD(String fileName, Image img, Boolean append, UInt32 flags)
        {
            BitmapData bmData;
            IntPtr bmPixels;

            bmData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height),
                ImageLockMode.ReadOnly, img.PixelFormat);

            bmPixels = bmData.Scan0;

            ObjManager destMgr = OpenFileDest(fileName, append);
            Seek(destMgr, 0, OriginType.AbsolutePosition);
            // No colour count is passed, unlike WritePNG; the native side gets only the pointer to
            // the converted palette.
            RGBQuad[] bmpPalette = Utils.PaletteToRGBQuad(img.Palette);
            GCHandle h = GCHandle.Alloc(bmpPalette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();

            // The bit depth comes from GetImageBitsPP, then the stride from the locked data.
            UInt32 status = IS40_WritePSD(destMgr.objManager, bmPixels, (UInt32)img.Width, (UInt32)img.Height, (UInt32)Utils.GetImageBitsPP(img),
                                          (UInt32)bmData.Stride, palPtr, flags);

            // The pin and the lock are both held until the native write has returned.
            CloseDest(destMgr);

            h.Free();

            ((Bitmap)img).UnlockBits(bmData);

            return status;
        }

        public TGADIM GetTGADims(String fileName)
        {
            UInt32 flags = 0;
            ObjManager srcMgr = OpenFileSource(fileName);
            TGADIM dims = new TGADIM();

            // bitDepth is the file's stored depth, which a caller can pass to ReadTGA as
            // bitsPerPixel.
            IS40_GetTGADims(srcMgr.objManager, ref dims.width, ref dims.height, ref dims.bitDepth, flags);

            CloseSource(srcMgr);

            return dims;
        }

        public ColorPalette GetTGAPalette(String fileName)
        {
            UInt32 palEntriesNumber = 0;
            UInt32 flags = 0;

            ObjManager srcMgr = OpenFileSource(fileName);

            RGBQuad[] palette = new RGBQuad[256];
            GCHandle h = GCHandle.Alloc(palette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();

            // As in GetPNGPalette, the count is not used and a failure gives null.
            Boolean getStatus = IS40_GetTGAPalette(srcMgr.objManager, ref palEntriesNumber, palPtr, flags);

            CloseSource(srcMgr);
            h.Free();

            ColorPalette colorPal = null;
            if (getStatus)
            {
                colorPal = Utils.RGBQuadToPalette(palette);
            }
            return colorPal;
        }

        public Image ReadTGA(String fileName, UInt32 bitsPerPixel, UInt32 flags)
        {
            Bitmap imageTemp = null;
            Bitmap image = null;

            UInt32 bytesWidth;

            //------------------------------------------
            // Open the file
            //------------------------------------------
            ObjManager srcMgr = OpenFileSource(fileName);
            // The source is moved back to offset 0 before the read.
            Seek(srcMgr, 0, OriginType.AbsolutePosition);

            UInt32 width = 0, height = 0;

            RGBQuad[] palette = new RGBQuad[256];
            GCHandle h = GCHandle.Alloc(palette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();

            IntPtr buffer = IS40_ReadTGA(srcMgr.objManager, ref width, ref height, bitsPerPixel, palPtr, flags);
            h.Free();

            ColorPalette colorPal;
            // The palette is converted before the stride and format are worked out, so it is ready
            // when the temporary Bitmap is built.
            colorPal = Utils.RGBQuadToPalette(palette); //could be null

            //------------------------------------------
            // Calculate the width in bytes
            //------------------------------------------
            bytesWidth = (bitsPerPixel * width / 8);
            // Same truncating byte width as ReadPSD: 10 pixels at 8bpp gives 10 bytes, padded to
            // 12.
            if ((bytesWidth % 4) != 0)
                bytesWidth = bytesWidth + (4 - (bytesWidth % 4));

            PixelFormat pixelformat;

            // Only 8, 24 and 32 have cases; 32 maps to Format32bppRgb, so no alpha is shown.
            switch (bitsPerPixel)
            {
                case 8:
                    pixelformat = PixelFormat.Format8bppIndexed;
                    break;
                case 24:
                    pixelformat = PixelFormat.Format24bppRgb;
                    break;
                case 32:
                    pixelformat = PixelFormat.Format32bppRgb;
                    break;
                default:
                    pixelformat = PixelFormat.Format24bppRgb;
                    break;
            }
            
            try
            {
                imageTemp = new Bitmap((Int32)width, (Int32)height, (Int32)bytesWidth, pixelformat, buffer);

                // The palette is set before the copy, so that the copy takes an indexed image's
                // colours from it.
                if (colorPal != null)
                {
                    imageTemp.Palette = colorPal;
                }

                // Create a new bitmap and its graphics to be returned to the user 
                // so that the buffer can be released
                image = new Bitmap(imageTemp);

                imageTemp.Dispose();
            }
            catch
            {
                image = null;
            }
            // Freed after the copy on both the success and the catch path.
            Marshal.FreeHGlobal(buffer);

            CloseSource(srcMgr);
            return image;

        }
        
        public UInt32 WriteTGA(String fileName, Image img, Boolean append, UInt32 flags)
        {
            // No DPI data is sent for TGA: the native call always receives null here.
            IS4DPIStruct pDPIStruct = null;

            BitmapData bmData;
            IntPtr bmPixels;
            bmData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height),
                ImageLockMode.ReadOnly, img.PixelFormat);

            bmPixels = bmData.Scan0;

            ObjManager destMgr = OpenFileDest(fileName, append);
            Seek(destMgr, 0, OriginType.AbsolutePosition);
            RGBQuad[] bmpPalette = Utils.PaletteToRGBQuad(img.Palette);
            GCHandle h = GCHandle.Alloc(bmpPalette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();
            
            UInt32 status = IS40_WriteTGA(destMgr.objManager, bmPixels, (UInt32)img.Width, (UInt32)img.Height,
                                          (UInt32)Utils.GetImageBitsPP(img), (UInt32)bmData.Stride, palPtr, pDPIStruct, flags);

            // The destination is closed before UnlockBits and before the pin is released.
            CloseDest(destMgr);

            ((Bitmap)img).UnlockBits(bmData);

            h.Free();

            return status;
        }

        public byte[] GetTIFFBinaryTag(String fileName, UInt32 frameIdx, TIFFTag tiffTagID)
        {
            UInt32 flags = 0;

            ObjManager srcMgr = OpenFileSource(fileName);
            byte[] varData;

            IntPtr TIFFTagPtr = IntPtr.Zero;
            UInt32 dataByteCount = 0;

            // The call sets the pointer and byte count of the tag data for the given frame; the
            // source is closed before that data is copied.
            Boolean getStatus = IS40_GetTIFFBinaryTag(srcMgr.objManager, frameIdx, (UInt32)tiffTagID, ref TIFFTagPtr, ref dataByteCount, flags);

            CloseSource(srcMgr);

            if (getStatus)
            {
                // A zero count gives an empty array, while null means the call failed.
                varData = new byte[dataByteCount];
                // The native call set the pointer to the tag's bytes.
                Marshal.Copy(TIFFTagPtr, varData, 0, (Int32)dataByteCount);
                return varData;
            }
            return null;
        }

        public TIFFDIM GetTIFFDims(String fileName, UInt32 pageIndex)
        {
            UInt32 flags = 0;

            ObjManager srcMgr = OpenFileSource(fileName);
            TIFFDIM dims = new TIFFDIM();

            dims.DPIStruct = new IS4DPIStruct();
            // pageIndex picks the page; the native status is ignored and DPIStruct is always a new
            // object.
            IS40_GetTIFFDims(srcMgr.objManager, pageIndex, ref dims.width, ref dims.height, ref dims.bitDepth, dims.DPIStruct, flags);

            CloseSource(srcMgr);

            return dims;
        }

        public UInt32 GetTIFFPageCount(String fileName)
        {
            ObjManager srcMgr = OpenFileSource(fileName);
            // The file is opened just for the count and closed again; an open TIFF reader can use
            // GetTIFFPageCount_TR instead.
            UInt32 pageCount = IS40_GetTIFFPageCount(srcMgr.objManager);

            CloseSource(srcMgr);
            return pageCount;
        }
        
        public Boolean GetTIFFTag(String fileName, UInt32 frameIdx, TIFFTag tiffTagID, byte[]  varData)
        {
            ObjManager srcMgr = OpenFileSource(fileName);
            Seek(srcMgr, 0, OriginType.AbsolutePosition);

            // The caller's array is passed to the native call as it is, and nothing is allocated
            // here.
            Boolean getStatus = IS40_GetTIFFTag(srcMgr.objManager, frameIdx, (UInt32)tiffTagID, varData);

            CloseSource(srcMgr);
            return getStatus;
        }

        public Image ReadTIFF(String fileName, UInt32 bitsPerPixel, UInt32 frameIndex, UInt32 flags)
        {
            Bitmap imageTemp = null;
            Bitmap image = null;

            UInt32 bytesWidth;

            ObjManager srcMgr = OpenFileSource(fileName);
            Seek(srcMgr, 0, OriginType.AbsolutePosition);

            UInt32 width = 0, height = 0;

            RGBQuad[] palette = new RGBQuad[256];
            GCHandle h = GCHandle.Alloc(palette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();

            // frameIndex picks the page; the palette is written through the pinned pointer.
            IntPtr buffer = IS40_ReadTIFF(srcMgr.objManager, ref width, ref height, bitsPerPixel, palPtr, frameIndex, flags);
            h.Free();

            //------------------------------------------
            // Convert palette
            //------------------------------------------
            ColorPalette colorPal;
            // The palette is converted right after the pin is released, before any use of the
            // pixels.
            colorPal = Utils.RGBQuadToPalette(palette); //could be null

            //------------------------------------------
            // Calculate the width in bytes
            //------------------------------------------
            bytesWidth = (bitsPerPixel * width + 7) / 8;
            // With the +7, 100 pixels at 1bpp gives 107 / 8 = 13 bytes, padded to 16; 1bpp rows
            // need this rounding.
            if ((bytesWidth % 4) != 0)
                bytesWidth = bytesWidth + (4 - (bytesWidth % 4));

            PixelFormat pixelformat;
            
            // 32 maps to Format32bppRgb here, unlike ReadPNG's Format32bppArgb, so a fourth
            // channel is not shown as alpha.
            switch (bitsPerPixel)
            {
                case 1:
                    pixelformat = PixelFormat.Format1bppIndexed;
                    break;
                case 8:
                    pixelformat = PixelFormat.Format8bppIndexed;
                    break;
                case 16:
                    pixelformat = PixelFormat.Format16bppGrayScale;
                    break;
                case 24:
                    pixelformat = PixelFormat.Format24bppRgb;
                    break;
                case 32:
                    pixelformat = PixelFormat.Format32bppRgb;
                    break;
                default:
                    pixelformat = PixelFormat.Format24bppRgb;
                    break;
            }
            
            //------------------------------------------
            // Create the Image object.
            //------------------------------------------
            try
            {
                imageTemp = new Bitmap((Int32)width, (Int32)height, (Int32)bytesWidth, pixelformat, buffer);

                // The palette is set before the copy, so that the copy takes an indexed image's
                // colours from it.
                if (colorPal != null)
                {
                    imageTemp.Palette = colorPal;
                }

                // Create a new bitmap and its graphics to be returned to the user 
                // so that the buffer can be released
                image = new Bitmap(imageTemp);

                imageTemp.Dispose();
            }
            catch
            {
                image = null;
            }
            // Freed after the copy on both paths; the source is closed afterwards.
            Marshal.FreeHGlobal(buffer);

            CloseSource(srcMgr);

            return image;
        }

        public void SetTIFF4thChannelAlphaHandlingMode(Int32 alphaHandlingMode)
        {
            // Changes a native setting only; no file is opened.
            IS40_SetTIFF4thChannelAlphaHandlingMode(alphaHandlingMode);
        }

        public void SetTIFFBinaryTag(TIFFTag tagID, byte[] data)
        {
            UInt32 flags = 0;
            // The byte count is the array length; a null data array throws NullReferenceException
            // before the native call.
            IS40_SetTIFFBinaryTag((UInt32)tagID, data, (UInt32)data.GetLength(0), flags);
        }

        public void SetTIFFJPGQuality(Int32 quality)
        {
            IS40_SetTIFFJPGQuality(quality);
        }

        public void SetTIFFOrientation(TIFFOrientation orientation)
        {
            // The enum goes as its Int32 value.
            IS40_SetTIFFOrientation((Int32)orientation);
        }

        public void SetTIFFOutputStripSize(Int32 size)
        {
            IS40_SetTIFFOutputStripSize(size);
        }

        public void SetTIFFOutputTileSize(UInt32 tileX, UInt32 tileY)
        {
            // Both tile dimensions are forwarded unchanged.
            IS40_SetTIFFOutputTileSize(tileX, tileY);
        }

        public UInt32 WriteTIFF(String fileName, Image img, TIFFCompresion mode, ref IS4DPIStruct DPIStruct, Boolean append, UInt32 flags)
        {
            BitmapData bmData;
            IntPtr bmPixels;
            bmData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height),
                ImageLockMode.ReadOnly, img.PixelFormat);
            bmPixels = bmData.Scan0;

            // The palette is converted even for non-indexed images and sent with no colour count.
            RGBQuad[] palette = Utils.PaletteToRGBQuad(img.Palette);
            
            //--------------------------------------------------
            // Get the palette pointer
            //--------------------------------------------------
            IntPtr palPtr = IntPtr.Zero;
            GCHandle h = GCHandle.Alloc(palette, GCHandleType.Pinned);
            palPtr = h.AddrOfPinnedObject();
            ObjManager destMgr = OpenFileDest(fileName, append);
            Seek(destMgr, 0, OriginType.AbsolutePosition);
            // The compression mode goes as its numeric value, with DPIStruct taken from the
            // caller.
            UInt32 status = IS40_WriteTIFF(destMgr.objManager, bmPixels, (UInt32)img.Width, (UInt32)img.Height, (UInt32)Utils.GetImageBitsPP(img),
                                           (UInt32)bmData.Stride, palPtr, (UInt32)mode, DPIStruct, flags);
            
            // The destination is closed, then the pin freed, then the bits unlocked, all after the
            // write returns.
            CloseDest(destMgr);
        
            h.Free();

            ((Bitmap)img).UnlockBits(bmData);

            return status;
        }

        #region Advanced TIFF functions (Based on ImgSource version 4.2)
        //////////////////////////////////////////////////////////////////////////////

        public HDTIFFTR CreateTIFFReader_TR(String fileName, UInt32 frameIdx)
        {
            UInt32 flags;
            flags = 0;
            // The reader handle and its source are stored together, so DestroyTIFFReader_TR can
            // close both.
            HDTIFFTR tiffTr = new HDTIFFTR();
            
            ObjManager srcMgr = OpenFileSource(fileName);
            // The source stays open while the returned reader is alive and is closed by
            // DestroyTIFFReader_TR.
            tiffTr.hnd = IS40_CreateTIFFReader_TR(srcMgr.objManager, frameIdx, flags);
            tiffTr.Mgr = srcMgr;
            if (tiffTr.hnd != IntPtr.Zero)
            {
                return tiffTr;
            }

            // On failure the source is closed here and null comes back, so the caller has nothing
            // to destroy.
            CloseSource(srcMgr);
            return null;
        }

        public HDTIFFTW CreateTIFFWriter_TW(String fileName, UInt32 flags)
        {
            HDTIFFTW tiffTw = new HDTIFFTW();

            // append is always false, and the destination stays open inside the returned handle
            // until DestroyTIFFWriter_TW.
            ObjManager destMgr = OpenFileDest(fileName, false);
            tiffTw.hnd = IS40_CreateTIFFWriter_TW(destMgr.objManager, flags);
            tiffTw.Mgr = destMgr;

            if (tiffTw.hnd != IntPtr.Zero)
            {
                return tiffTw;
            }
            // A zero handle closes the destination at once and gives null.
            CloseDest(destMgr);

            return null;
        }

        public Boolean DestroyGEOTIFFReader(HDTIFFGEO tiffGEO, UInt32 flags)
        {
            // Only the native reader is destroyed; GeoTIFFCreateReader opens no managed source, so
            // there is nothing to close.
            return IS40_DestroyGEOTIFFReader(tiffGEO.hnd, flags);
        }

        public Boolean DestroyTIFFReader_TR(HDTIFFTR tiffTR)
        {
            UInt32 flags;
            flags = 0;

            if (tiffTR != null)
            {
                // The source is closed before the native reader is destroyed, the reverse of the
                // writer's order.
                CloseSource(tiffTR.Mgr);
                return IS40_DestroyTIFFReader_TR(tiffTR.hnd, flags);
            }
            // A null handle gives false and touches nothing.
            return false;
        }

        public Boolean DestroyTIFFWriter_TW(HDTIFFTW tiffTW)
        {
            UInt32 flags;
            flags = 0;
            if (tiffTW != null)
            {
                // The writer may still write to the destination while it is destroyed, so the
                // destination is closed after it.
                Boolean status = IS40_DestroyTIFFWriter_TW(tiffTW.hnd, flags);
                CloseDest(tiffTW.Mgr);
                return status;
            }
            // A null handle gives false and touches nothing.
            return false;
        }

        public HDTIFFGEO GeoTIFFCreateReader(HDTIFF tiff)
        {
            UInt32 flags;
            flags = 0;
            HDTIFFGEO tiffGeo = new HDTIFFGEO();
            // The GeoTIFF reader is built on an existing TIFF handle and opens no file itself.
            tiffGeo.hnd = IS40_GeoTIFFCreateReader(tiff.hnd, flags);
            if (tiffGeo.hnd != IntPtr.Zero)
                return tiffGeo;
            // A zero native handle becomes null rather than an empty wrapper.
            return null;
        }

        public Boolean GeoTIFFTranslateCoordinates(HDTIFFGEO tiffGeo, ref Double x, ref Double y, UInt32 flags)
        {
            // x and y are passed by reference, so the call can replace them with the translated
            // values.
            return IS40_GeoTIFFTranslateCoordinates(tiffGeo.hnd, ref x, ref y, flags);
        }

        public UInt32 GetTIFFPageCount_TR(HDTIFFTR tiffTR)
        {
            // The count comes from the open reader, so the file is not opened again.
            return IS40_GetTIFFPageCount_TR(tiffTR.hnd);
        }

        public Boolean InitializeTIFFWriter_TW(HDTIFFTW tiffTW, TIFFDIM tiffDim, TIFFCompresion mode, UInt32 flags)
        {
            // The palette comes from tiffDim.pal and is pinned only for the call.
            RGBQuad[] palette = tiffDim.pal;
            
            //--------------------------------------------------
            // Get palette pointer
            //--------------------------------------------------
            IntPtr palPtr = IntPtr.Zero;
            GCHandle h = GCHandle.Alloc(palette, GCHandleType.Pinned);
            palPtr = h.AddrOfPinnedObject();
            // Width, height, bit depth and DPI come from tiffDim; the mode goes as its numeric
            // value.
            Boolean status = IS40_InitializeTIFFWriter_TW(tiffTW.hnd, tiffDim.width, tiffDim.height, 
                                           tiffDim.bitDepth, palPtr, (UInt32)mode, tiffDim.DPIStruct, flags);

            h.Free();
            return status;
        }
        
        public Image ReadTIFF_TR(String fileName, UInt32 bitsPerPixel, UInt32 frameIdx, UInt32 flags)
        {
            Bitmap imageTemp = null;
            Bitmap image = null;

            UInt32 bytesWidth;

            ObjManager srcMgr = OpenFileSource(fileName);
            Seek(srcMgr, 0, OriginType.AbsolutePosition);

            UInt32 width = 0, height = 0;
            RGBQuad[] palette = new RGBQuad[256];
            GCHandle h = GCHandle.Alloc(palette, GCHandleType.Pinned);
            IntPtr palPtr = h.AddrOfPinnedObject();

            // Reads through the _TR native entry point but opens its own source instead of using
            // an HDTIFFTR; frameIdx comes before palPtr here, unlike IS40_ReadTIFF.
            IntPtr buffer = IS40_ReadTIFF_TR(srcMgr.objManager, ref width, ref height, bitsPerPixel, frameIdx, palPtr, flags);
            h.Free();

            //------------------------------------------
            // Convert palette
            //------------------------------------------
            ColorPalette colorPal;
            // The palette is converted right after the pin is released.
            colorPal = Utils.RGBQuadToPalette(palette); //could be null

            //------------------------------------------
            // Calculate the width in bytes
            //------------------------------------------
            bytesWidth = (bitsPerPixel * width + 7) / 8;
            // Rounded up the same way as ReadTIFF, so 1bpp rows are sized correctly.
            if ((bytesWidth % 4) != 0)
                bytesWidth = bytesWidth + (4 - (bytesWidth % 4));

            PixelFormat pixelformat;

            switch (bitsPerPixel)
            {
                case 1:
                    pixelformat = PixelFormat.Format1bppIndexed;
                    break;
                case 8:
                    pixelformat = PixelFormat.Format8bppIndexed;
                    break;
                case 16:
                    pixelformat = PixelFormat.Format16bppGrayScale;
                    break;
                case 24:
                    pixelformat = PixelFormat.Format24bppRgb;
                    break;
                case 32:
                    pixelformat = PixelFormat.Format32bppRgb;
                    break;
                default:
                    pixelformat = PixelFormat.Format24bppRgb;
                    break;
            }


            //------------------------------------------
            // Create the Image object.
            //------------------------------------------
            try
            {
                imageTemp = new Bitmap((Int32)width, (Int32)height, (Int32)bytesWidth, pixelformat, buffer);

                // The palette is set before the copy, so that the copy takes an indexed image's
                // colours from it.
                if (colorPal != null)
                {
                    imageTemp.Palette = colorPal;
                }

                // Create a new bitmap and its graphics to be returned to the user 
                // so that the buffer can be released
                image = new Bitmap(imageTemp);

                imageTemp.Dispose();
            }
            catch
            {
                image = null;
            }
            // Freed after the copy on both paths.
            Marshal.FreeHGlobal(buffer);

            CloseSource(srcMgr);

            return image;
        }
        #endregion
        #endregion
    }

    #endregion
}
