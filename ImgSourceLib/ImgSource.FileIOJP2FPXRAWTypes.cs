/*
 * Wraps a native imaging library for .NET images: one-bit shears, stream managers, a general
 * reader, and JPEG 2000, FlashPix and camera RAW read/write, plus the handle and data types these
 * use. Every file operation follows one path: open an ObjManager on a file, handle or memory, pass
 * it to a native call, then close it. Reads get a native pixel buffer back, wrap it in a GDI+
 * Bitmap at a 4-byte-padded stride, and swap the red and blue channels. Writes swap the channels
 * on a copy, lock its bits and pass Scan0. The JP2, FPX and RAW paths return null, false or an
 * empty dimension struct while their plugin flag is unset.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Runtime.InteropServices;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;

namespace ImgSourceLib
{
    public partial class ImgSource
    {
        #region ShearOneBit

        /// <summary>
        /// Widens the image by |xOffset| and keeps its height, so a 100x50 source with xOffset -8
        /// gives a 108x50 destination in the same pixel format. The source must be a Bitmap or the
        /// cast throws. Both bitmaps are unlocked before the result is checked, so a failed native
        /// shear still leaves the source unlocked. A failure returns null instead of the new
        /// bitmap.
        /// </summary>
        public Image ShearOneBitX(Image srcImg, int xOffset, uint flags)
        {
            int dstWidth = srcImg.Width + Math.Abs(xOffset);
            int dstHeight = srcImg.Height;
            Bitmap dstBMP = new Bitmap(dstWidth, dstHeight, srcImg.PixelFormat);


            // LockBits both images
            BitmapData srcData = ((Bitmap)srcImg).LockBits(
                new Rectangle(0, 0, srcImg.Width, srcImg.Height), ImageLockMode.ReadWrite, srcImg.PixelFormat);
            // The destination is locked with the source's pixel format, so the native call sees
            // identical bit layouts on both sides.
            BitmapData dstData = dstBMP.LockBits(
                new Rectangle(0, 0, dstWidth, dstHeight), ImageLockMode.ReadWrite, srcImg.PixelFormat);
            IntPtr hSrc = srcData.Scan0;
            IntPtr hDst = dstData.Scan0;

            // Strides can differ because the destination is wider, so the native call gets each
            // one separately.
            uint inStride = (uint)srcData.Stride;
            uint outStride = (uint)dstData.Stride;

            bool ret = IS40_ShearOneBitX(hSrc, (uint)srcImg.Width, (uint)srcImg.Height, inStride,
                                        hDst, xOffset, outStride, flags);

            dstBMP.UnlockBits(dstData);
            ((Bitmap)srcImg).UnlockBits(srcData);


            if (!ret)
            {
                return null;
            }

            return dstBMP;
        }

        /// <summary>
        /// The names are swapped, but the bitmap is built as (dstHeight, dstWidth). Its width
        /// therefore stays srcImg.Width and its height grows by |yOffset|: a 100x50 source with
        /// yOffset 8 gives 100x58. Unlocking and the null-on-failure result work as in
        /// ShearOneBitX.
        /// </summary>
        public Image ShearOneBitY(Image srcImg, int yOffset, uint flags)
        {
            int dstWidth = srcImg.Height + Math.Abs(yOffset);
            int dstHeight = srcImg.Width;
            // Width comes first in this constructor, so passing dstHeight (the source width) here
            // keeps the column count and lets only the rows grow.
            Bitmap dstBMP = new Bitmap(dstHeight, dstWidth, srcImg.PixelFormat);

            // LockBits both images
            BitmapData srcData = ((Bitmap)srcImg).LockBits(
                new Rectangle(0, 0, srcImg.Width, srcImg.Height), ImageLockMode.ReadWrite, srcImg.PixelFormat);
            BitmapData dstData = dstBMP.LockBits(
                new Rectangle(0, 0, dstHeight, dstWidth), ImageLockMode.ReadWrite, srcImg.PixelFormat);
            IntPtr hSrc = srcData.Scan0;
            IntPtr hDst = dstData.Scan0;

            uint inStride = (uint)srcData.Stride;
            uint outStride = (uint)dstData.Stride;

            bool ret = IS40_ShearOneBitY(hSrc, (uint)srcImg.Width, (uint)srcImg.Height, inStride,
                                        hDst, yOffset, outStride, flags);

            dstBMP.UnlockBits(dstData);
            ((Bitmap)srcImg).UnlockBits(srcData);

            if (!ret)
            {
                return null;
            }

            return dstBMP;
        }

        #endregion ShearOneBit

        #region Custom Functions

        #region File I/O

        /// <summary>
        /// A value type, so every copy shares the same native pointer and the same pinned-buffer
        /// handle. Closing any copy therefore releases what the others refer to.
        /// </summary>
        public struct ObjManager
        {
            public IntPtr objManager;
            // A memory destination's buffer, pinned until CloseDest.
            internal GCHandle outBuf;

            /// <summary>
            /// The outBuf handle starts unallocated. Only OpenMemoryDest sets it, and CloseDest
            /// frees it only when it is allocated.
            /// </summary>
            public ObjManager(IntPtr _objManager)
            {
                this.objManager = _objManager;
                this.outBuf = new GCHandle();
            }
        }

        /// <summary>
        /// Sequential layout keeps the two doubles and the unit field in declaration order, which
        /// is the order they are marshalled to native calls that fill or read them.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class IS4DPIStruct
        {
            public double DPIX = 0.0;
            public double DPIY = 0.0;
            public uint DPIUnits = 0;
        }

        /// <summary>
        /// Holds a pointer to ICC profile bytes and their length. In ReadImage the pointer is the
        /// address of a pinned managed array, valid only while that pin is held.
        /// </summary>
        public class ICCProfile
        {
            public IntPtr handle = IntPtr.Zero;
            public UInt32 ICCLenght = 0;
        }

        // GIF Management Structures
        public class HDMGIF
        {
            /// <summary>
            /// Each of these handle classes holds a native handle that is IntPtr.Zero until set.
            /// The ones with a Mgr field also carry the ObjManager value they store.
            /// </summary>
            public IntPtr hdn = IntPtr.Zero;
            internal ObjManager Mgr;
            public GIFDIM gifDim;
        };

        public class HDAnimGIF
        {
            public IntPtr hdn = IntPtr.Zero;
            internal ObjManager Mgr;
            public GIFDIM gifDim;
        };

        public class HDPSD
        {
            public IntPtr hnd = IntPtr.Zero;
        };

        public class HDTIFF
        {
            public IntPtr hnd = IntPtr.Zero;
            internal ObjManager Mgr;
            public TIFFDIM tiffDim;
        };

        public class HDTIFFTR
        {
            public IntPtr hnd = IntPtr.Zero;
            internal ObjManager Mgr;
        };

        public class HDTIFFTW
        {
            public IntPtr hnd = IntPtr.Zero;
            internal ObjManager Mgr;
        };

        public class HDTIFFGEO
        {
            public IntPtr hnd = IntPtr.Zero;
        };

        /// <summary>
        /// The explicit values are what get exchanged with native code as plain integers, so
        /// renumbering them changes what native calls receive.
        /// </summary>
        public enum ColorSpaceType
        {
            unknown = 0,
            monochrome = 1,
            RGB = 2,
            YUV = 3,
            CMYK = 4,
            YCbCrK = 5,
        };

        public enum DCTType
        {
            Default = 0,
            JDCT_ISLOW = 1,
            JDCT_IFAST = 2,
            JDCT_FLOAT = 3
        };

        public class ExifReader
        {
            internal ObjManager Mgr;
            public IntPtr objReader = IntPtr.Zero;
        }

        public class ExifWriter
        {
            public IntPtr objWriter = IntPtr.Zero;
        }

        public class IPTCReader
        {
            public IntPtr objReader = IntPtr.Zero;
        }
        public class IPTCWriter
        {
            public IntPtr objWriter = IntPtr.Zero;
        }

        public class ColorMatcher
        {
            public IntPtr hnd = IntPtr.Zero;
        }

        public class HISEXTHK
        {
            public IntPtr hnd = IntPtr.Zero;
        }

        /// <summary>
        /// Asks the native library for its extension hook, passing 0. The plugin setup methods hand
        /// this handle to each plugin.
        /// </summary>
        private HISEXTHK GetExtHook()
        {
            HISEXTHK hk = new HISEXTHK();
            hk.hnd = IS40_GetExtHook(0);
            return hk;
        }
        
        /// <summary>
        /// The native manager is closed first and the pinned output buffer is released after.
        /// Unpinning earlier would let the GC move the array while the manager could still write to
        /// it.
        /// </summary>
        private uint CloseDest(ObjManager DestMgr)
        {
            uint ret = IS40_CloseDest(DestMgr.objManager);
            if (DestMgr.outBuf.IsAllocated)
                DestMgr.outBuf.Free();
            return ret;
        }

        private uint CloseSource(ObjManager SrcMgr)
        {
            return IS40_CloseSource(SrcMgr.objManager);
        }

        private bool EOF(ObjManager Mgr)
        {
            return IS40_EOF(Mgr.objManager);
        }

        private bool GetPos(ObjManager Mgr, ref UInt32 pos)
        {
            return IS40_GetPos(Mgr.objManager, ref pos);
        }

        /// <summary>
        /// Opens the file only to query its size and closes it again. The result stays 0 unless the
        /// native size call writes into it, since that call's return value is ignored.
        /// </summary>
        public uint GetFileSize(String fileName)
        {
            ObjManager Mgr = OpenFileSource(fileName);
            uint nRetSize = 0;
            IS40_GetSize(Mgr.objManager, ref nRetSize);
            CloseSource(Mgr);
            return nRetSize;
        }

        private bool IsValidManager(ObjManager Mgr)
        {
            return IS40_IsValidManager(Mgr.objManager);
        }

        private bool IsValidManagerNoErr(ObjManager Mgr)
        {
            return IS40_IsValidManagerNoErr(Mgr.objManager);
        }

        private ObjManager OpenFileDest(String fileName, bool append)
        {
            return new ObjManager(IS40_OpenFileDest(fileName, append));
        }

        private ObjManager OpenFileSource(String fileName)
        {
            return new ObjManager(IS40_OpenFileSource(fileName));
        }

        private ObjManager OpenHandleDest(IntPtr handle, bool append)
        {
            return new ObjManager(IS40_OpenHandleDest(handle, append));
        }

        private ObjManager OpenHandleSource(IntPtr handle)
        {
            return new ObjManager(IS40_OpenHandleSource(handle));
        }

        /// <summary>
        /// The whole array is handed over with its full length as the source size, so the manager
        /// reads from byte 0 to the end of the array.
        /// </summary>
        private ObjManager OpenMemorySource(byte[] InBuf)
        {
            return new ObjManager(IS40_OpenMemorySource(InBuf, (uint)InBuf.GetLength(0)));
        }

        private ObjManager OpenMemoryDest(uint bufLen, bool append)
        {
            // The native manager writes into this buffer until it is closed, so the buffer stays
            // pinned in the manager (outBuf.Target) until CloseDest.
            byte[] OutBuf = new byte[bufLen];
            // Pinning keeps the array at one address, so the pointer given to the native manager
            // stays valid until CloseDest frees the handle.
            GCHandle h = GCHandle.Alloc(OutBuf, GCHandleType.Pinned);
            ObjManager mgr = new ObjManager(IS40_OpenMemoryDest(h.AddrOfPinnedObject(), bufLen, append));
            mgr.outBuf = h;
            return mgr;
        }

        private ObjManager OpenNullDest(uint flags)
        {
            return new ObjManager(IS40_OpenNullDest(flags));
        }

        /// <summary>
        /// Returns only the bytes actually read. Asking for 100 when 60 are left gives a 60-byte
        /// array, and a read at the end gives an empty one.
        /// </summary>
        private byte[] Read(ObjManager SrcMgr, uint dataLen)
        {
            byte[] origBytes;
            origBytes = new byte[dataLen];
            uint bytesRead = 0;
            bytesRead = IS40_Read(SrcMgr.objManager, origBytes, dataLen);
            if (bytesRead == dataLen)
            {
                return origBytes;
            }
            else
            {
                byte[] bytes = new byte[bytesRead];
                Array.Copy(origBytes, bytes, bytesRead);
                return bytes;
            }
        }

        /// <summary>
        /// The origin enum is passed as its integer value, so its members must match the native
        /// origin codes.
        /// </summary>
        private bool Seek(ObjManager Mgr, int offset, OriginType origin)
        {
            return IS40_Seek(Mgr.objManager, offset, (uint)origin);
        }

        /// <summary>
        /// Writes the whole array, its length taken from the first dimension.
        /// </summary>
        private bool Write(ObjManager DestMgr, byte[] data)
        {
            return IS40_Write(DestMgr.objManager, data, (uint)data.GetLength(0));
        }

        #endregion

        #region Miscellaneous

        /// <summary>
        /// Reads any file whose type the library recognises as a 24-bit image, or returns null.
        /// While DefaultProfile names a readable ICC file it is the output profile, to which an
        /// image carrying its own profile is converted.
        /// </summary>
        public Image ReadImage(string fileName)
        {
            Bitmap image = null;
            byte[] profile = null;
            try
            {
                // Any failure to read the profile file, including an unset path, is swallowed and
                // leaves no output profile in effect for this read.
                profile = File.ReadAllBytes(defaultProfile);
            }
            catch
            {
                profile = null;
            }
            ICCProfile iccProfile = null;
            GCHandle h = new GCHandle();
            if (profile != null)
            {
                // The profile bytes stay pinned until after the native read, because the library
                // holds only their address through SetOutputICCProfile.
                h = GCHandle.Alloc(profile, GCHandleType.Pinned);
                iccProfile = new ICCProfile();
                iccProfile.handle = h.AddrOfPinnedObject();
                iccProfile.ICCLenght = (uint)profile.Length;
                SetOutputICCProfile(ref iccProfile);
            }

            ObjManager srcMgr = OpenFileSource(fileName);
            // The guess reads from the manager, so the stream is rewound to 0 before the real read
            // and the reader starts at the first byte whatever position the guess left.
            FileType type = (FileType)IS40_GuessFileType(srcMgr.objManager);
            Seek(srcMgr, 0, OriginType.AbsolutePosition);
            uint width = 0, height = 0;
            IntPtr buffer = IntPtr.Zero;
            // An Error guess skips the read, leaving buffer at zero so the method returns null.
            // The source is closed either way.
            if (type != FileType.Error)
                buffer = IS40_ReadImage(srcMgr.objManager, ref width, ref height, 24, 0);
            CloseSource(srcMgr);

            // The output profile is reset to none before unpinning, so the library never keeps a
            // pointer to bytes the GC may move. This also keeps later reads from inheriting this
            // profile.
            if (profile != null)
            {
                iccProfile = null;
                SetOutputICCProfile(ref iccProfile);
                h.Free();
            }

            if (buffer != IntPtr.Zero)
            {
                // The rows are padded to 4 bytes; each is copied into a bitmap GDI+ owns, at its
                // stride, and the native buffer is freed.
                image = CopyToBitmap(buffer, width, height, Utils.GetStride(width * 3), PixelFormat.Format24bppRgb);
                // The native buffer stores R,G,B while GDI+ keeps B,G,R.
                ReorderChannels(image, new byte[] { 2, 1, 0 });
            }
            return image;
        }

        /// <summary>
        /// A null image is a no-op, and any exception from Dispose is swallowed.
        /// </summary>
        public void DeleteImage(System.Drawing.Image img)
        {
            if (img == null)
            {
                return;
            }

            try
            {
                // The image owns its pixels (ReadImage copies the native buffer and frees it), so
                // disposing it releases everything.
                img.Dispose();
            }
            catch
            {
                // Ignore
            }
        }

        #endregion

        #region JP2K

        /// <summary>
        /// Hands the main library's extension hook to the JPEG 2000 plugin so the plugin can work
        /// through the same managers.
        /// </summary>
        private bool J2K_SetImgSourceHook()
        {
            ImgSource.HISEXTHK hk = GetExtHook();
			bool ret = SAJ2K_SetImgSourceHooks(hk.hnd);
			return ret;
		}

		public string GetJP2LibVersion()
		{
            // The capacity of 40 is the buffer the native call writes the version text into.
            StringBuilder sb = new StringBuilder(40);
            J2K_GetLibVersion(sb);
            return sb.ToString();
		}

        /// <summary>
        /// Returns null when the JPEG 2000 plugin is absent, the native read fails, or building the
        /// Bitmap throws. The source is closed before the buffer is wrapped, since the buffer
        /// belongs to the native reader and not to the manager.
        /// </summary>
        public Image ReadJP2(string fileName, uint bitsPerPixel, double scale)
        {
            if (!PluginJ2KAdded)
            {
                return null;
            }
            uint H = 0, W = 0;
            uint flags = 64;
            IntPtr hDst = IntPtr.Zero;
            Image tempImg = null;

            ObjManager srcMgr = OpenFileSource(fileName);
            hDst = J2K_ReadJ2K(srcMgr.objManager, ref W, ref H, bitsPerPixel, scale, flags);
            CloseSource(srcMgr);

            if (hDst != IntPtr.Zero)
            {
                PixelFormat format;
                uint stride;

                // Row size in bytes padded up to a multiple of 4. A 101-pixel row at 24 bits is
                // 303 bytes, and 303 % 4 = 3, so 1 is added for a stride of 304.
                stride = W * bitsPerPixel / 8;
                // Padding
                if (stride % 4 != 0)
                {
                    stride += (4 - stride % 4);
                }

                // Any depth without its own case falls back to 24-bit RGB. The stride above still
                // uses the requested depth.
                switch (bitsPerPixel)
                {
                    case 8:
                        format = PixelFormat.Format8bppIndexed;
                        break;
                    case 16:
                        format = PixelFormat.Format16bppGrayScale;
                        break;
                    case 24:
                        format = PixelFormat.Format24bppRgb;
                        break;
                    case 32:
                        format = PixelFormat.Format32bppArgb;
                        break;
                    case 48:
                        format = PixelFormat.Format48bppRgb;
                        break;
                    case 64:
                        format = PixelFormat.Format64bppArgb;
                        break;
                    default:
                        format = PixelFormat.Format24bppRgb;    // Default Format
                        break;

                }

                try
                {
                    // This Bitmap constructor wraps the native buffer in place instead of copying
                    // it, so the channel swap below edits that buffer directly.
                    Bitmap tempBmp = new Bitmap((int)W, (int)H, (int)stride, format, hDst);
                    // An 8-bit read is grayscale, so it gets a gray palette in place of the default.
                    if (format == PixelFormat.Format8bppIndexed) Utils.SetGrayPalette(tempBmp);
                    // Three-channel formats swap their first and third channels. Four-channel
                    // formats do the same and keep the fourth channel (alpha) at index 3.
                    byte[] RGBASwapMatrix = null;
                    if (format == PixelFormat.Format24bppRgb ||
                        format == PixelFormat.Format48bppRgb)
                    {
                        RGBASwapMatrix = new byte[3];
                        RGBASwapMatrix[0] = 2;
                        RGBASwapMatrix[1] = 1;
                        RGBASwapMatrix[2] = 0;
                        ReorderChannels(tempBmp, RGBASwapMatrix);
                    }
                    else if (format == PixelFormat.Format32bppArgb ||
                        format == PixelFormat.Format64bppArgb)
                    {
                        RGBASwapMatrix = new byte[4];
                        RGBASwapMatrix[0] = 2;
                        RGBASwapMatrix[1] = 1;
                        RGBASwapMatrix[2] = 0;
                        RGBASwapMatrix[3] = 3;
                        ReorderChannels(tempBmp, RGBASwapMatrix);
                    }
                    Limit16BpcData(tempBmp);
                    tempImg = tempBmp;
                }
                catch
                {
                    tempImg = null;
                }
            }
            else
            {
                tempImg = null;
            }

            return tempImg;
        }

        /// <summary>
        /// Clones the caller's image so the channel swap does not change it, then passes a further
        /// Bitmap copy's Scan0 to the native writer. Bits per pixel is sent here in bytes (BPP),
        /// whereas the double-quality writer sends BPP * 8. DPI is passed as null.
        /// </summary>
        private bool WriteJP2(String fileName, Image srcImg, uint quality, uint numLevels, uint flags)
        {
            if (!PluginJ2KAdded)
            {
                return false;
            }
            bool append = false;
            bool ret = false;
            Image tempImg = null;

            // Make a copy-clone of the image
            srcImg = (Image)srcImg.Clone();

            ObjManager destMgr = OpenFileDest(fileName, append);

            ImgSource.IS4DPIStruct DPI = null;
            uint BPP = (uint)Utils.GetImageBytesPP(srcImg);
            byte[] RGBASwapMatrix = null;
            // GetImageBytesPP returns bytes per pixel, so 3 and 6 are the 8- and
            // 16-bit-per-channel RGB cases and 4 and 8 are their alpha versions.
            if (BPP == 3 || BPP == 6)
            {
                RGBASwapMatrix = new byte[3];
                RGBASwapMatrix[0] = 2;
                RGBASwapMatrix[1] = 1;
                RGBASwapMatrix[2] = 0;
                ReorderChannels(srcImg, RGBASwapMatrix);
            }
            else if (BPP == 4 || BPP == 8)
            {
                RGBASwapMatrix = new byte[4];
                RGBASwapMatrix[0] = 2;
                RGBASwapMatrix[1] = 1;
                RGBASwapMatrix[2] = 0;
                RGBASwapMatrix[3] = 3;
                ReorderChannels(srcImg, RGBASwapMatrix);
            }

            tempImg = new Bitmap(srcImg);
            BitmapData tempBits = ((Bitmap)tempImg).LockBits(new Rectangle(0, 0, tempImg.Width, tempImg.Height),
                                                               ImageLockMode.ReadWrite, tempImg.PixelFormat);
            IntPtr hSrc = tempBits.Scan0;

            ret = J2K_WriteJ2K(destMgr.objManager, hSrc, (uint)srcImg.Width, (uint)srcImg.Height, BPP, quality,
                    numLevels, DPI, flags);

            // The native write has finished before the destination closes, and the bits are
            // unlocked only after both.
            CloseDest(destMgr);

            ((Bitmap)tempImg).UnlockBits(tempBits);
            tempImg.Dispose();

            return ret;
        }

        /// <summary>
        /// An int quality converts implicitly to double but not to uint, so this call binds to the
        /// double-quality private overload with no flags.
        /// </summary>
        public bool WriteJP2(String fileName, Image srcImg, int quality, uint numLevels)
        {
            return WriteJP2(fileName, srcImg, quality, numLevels, 0);
        }

        public bool WriteJP2(String fileName, Image srcImg, int quality, uint numLevels,
                            JPEG2000SaveOptions options, ProgressiveEncodingType progressiveType)
        {
            // The options and the progressive type are ORed into one flag word. The int quality
            // again binds to the double-quality overload.
            return WriteJP2(fileName, srcImg, quality, numLevels, (uint)options | (uint)progressiveType);
        }

        public bool WriteJP2(String fileName, Image srcImg, double quality, uint numLevels, 
                            JPEG2000SaveOptions options, ProgressiveEncodingType progressiveType)
        {
            return WriteJP2(fileName, srcImg, quality, numLevels, (uint)options | (uint)progressiveType);
        }

        /// <summary>
        /// Converts the source to 24 bits before anything else, so every writer call here works on
        /// that converted image. The converted image is the one locked and, at the end, disposed.
        /// Bits per pixel reaches the native writer as BPP * 8.
        /// </summary>
        private bool WriteJP2(String fileName, Image srcImg, double quality, uint numLevels, uint flags)
        {
            if (!PluginJ2KAdded)
            {
                return false;
            }

            srcImg = Utils.ConvertTo24Bits(srcImg); 

            bool append = false;
            bool ret = false;
            Image tempImg;

            ObjManager destMgr = OpenFileDest(fileName, append);

            ImgSource.IS4DPIStruct DPI = null;
            uint BPP = (uint)Utils.GetImageBytesPP(srcImg);
            byte[] RGBASwapMatrix = null;
            if (BPP == 3 || BPP == 6)
            {
                RGBASwapMatrix = new byte[3];
                RGBASwapMatrix[0] = 2;
                RGBASwapMatrix[1] = 1;
                RGBASwapMatrix[2] = 0;
                ReorderChannels(srcImg, RGBASwapMatrix);
            }
            else if (BPP == 4 || BPP == 8)
            {
                RGBASwapMatrix = new byte[4];
                RGBASwapMatrix[0] = 2;
                RGBASwapMatrix[1] = 1;
                RGBASwapMatrix[2] = 0;
                RGBASwapMatrix[3] = 3;
                ReorderChannels(srcImg, RGBASwapMatrix);
            }

            tempImg = srcImg;
            BitmapData tempBits = ((Bitmap)tempImg).LockBits(new Rectangle(0, 0, tempImg.Width, tempImg.Height),
                                                               ImageLockMode.ReadWrite, tempImg.PixelFormat);
            IntPtr hSrc = tempBits.Scan0;

            ret = J2K_WriteJ2KEx(destMgr.objManager, hSrc, (uint)tempImg.Width, (uint)tempImg.Height, BPP * 8, quality,
                    numLevels, DPI, flags);

            CloseDest(destMgr);

            ((Bitmap)tempImg).UnlockBits(tempBits);
            tempImg.Dispose();

            return ret;
        }

        /// <summary>
        /// Returns a zeroed JP2DIM when the plugin is absent. Otherwise the native call fills
        /// width, height and both bit depths in the struct. The DPI it reads goes into a local that
        /// is not returned.
        /// </summary>
        public JP2DIM GetJP2Dims(String fileName, uint flags)
        {
            JP2DIM ret = new JP2DIM();

            if (!PluginJ2KAdded)
            {
                return ret;
            }

            ObjManager srcMgr;
            IS4DPIStruct DPI = new IS4DPIStruct();

            srcMgr = OpenFileSource(fileName);
            J2K_GetJ2KDims(srcMgr.objManager, ref ret.width, ref ret.height, ref ret.pixelBitDepth, 
                            ref ret.compBitDepth, DPI, flags);

            CloseSource(srcMgr);

            return ret;
        }

        #endregion JP2K

        #region FPX

        /// <summary>
        /// Hands the extension hook to the FlashPix plugin, as J2K_SetImgSourceHook does for JPEG
        /// 2000.
        /// </summary>
        private bool FPX_SetImgSourceHook()
        {
            ImgSource.HISEXTHK hk = GetExtHook();
			bool ret = SAFPX_SetImgSourceHooks(hk.hnd);
			return ret;
		}

		public string GetFPXLibVersion()
		{
            StringBuilder sb = new StringBuilder(40);
            FPX_GetLibVersion(sb);
            return sb.ToString();
		}

        /// <summary>
        /// Returns a zeroed FPXDIM without opening the file when the plugin is absent. Otherwise it
        /// fills width, height and tile size.
        /// </summary>
        public FPXDIM GetFPXDims(String fileName)
        {
            FPXDIM ret = new FPXDIM();
            if (!PluginFPXAdded)
            {
                return ret;
            }
            
            ObjManager srcMgr = OpenFileSource(fileName);
            FPX_GetFPXDims(srcMgr.objManager, ref ret.width, ref ret.height, ref ret.tileWidth, ref ret.tileHeight);
            CloseSource(srcMgr);

            return ret;
        }

        /// <summary>
        /// Reads one sub-frame of a FlashPix file at the given depth, with flags fixed at 0. It
        /// returns null when the plugin is absent, the read fails, or building the Bitmap throws.
        /// </summary>
        public Image ReadFPX(String fileName, uint bitsPerPixel, uint subFrameIndex)
        {
            if (!PluginFPXAdded)
            {
                return null;
            }
            uint flags = 0;
            IntPtr hDst = IntPtr.Zero;
            uint Width = 0, Height = 0;
            Image tempImg = null;

            ObjManager srcMgr = OpenFileSource(fileName);
            hDst = FPX_ReadFPX(srcMgr.objManager, ref Width, ref Height, bitsPerPixel, subFrameIndex, flags);
            CloseSource(srcMgr);

            if (hDst != IntPtr.Zero)
            {
                // The same 4-byte row padding as ReadJP2. A 10-pixel row at 8 bits is 10 bytes,
                // padded to 12.
                uint stride = Width * bitsPerPixel / 8;
                // Padding
                if (stride % 4 != 0)
                {
                    stride += (4 - stride % 4);
                }

                PixelFormat format;
                // Only 8, 24 and 32 bits get their own formats here, so the 48/64-bit branches
                // below are reached only through those formats, not by bitsPerPixel.
                switch (bitsPerPixel)
                {
                    case 8:
                        format = PixelFormat.Format8bppIndexed;
                        break;
                    case 24:
                        format = PixelFormat.Format24bppRgb;
                        break;
                    case 32:
                        format = PixelFormat.Format32bppArgb;
                        break;
                    default:
                        format = PixelFormat.Format24bppRgb;    // Default Format
                        break;

                }

                try
                {
                    Bitmap tempBmp = new Bitmap((int)Width, (int)Height, (int)stride, format, hDst);
                    // An 8-bit read is grayscale, so it gets a gray palette in place of the default.
                    if (format == PixelFormat.Format8bppIndexed) Utils.SetGrayPalette(tempBmp);
                    tempImg = new Bitmap(tempBmp);
                    byte[] RGBASwapMatrix = null;
                    if (format == PixelFormat.Format24bppRgb   ||
                        format == PixelFormat.Format48bppRgb)
                    {
                        RGBASwapMatrix = new byte[3];
                        RGBASwapMatrix[0] = 2;
                        RGBASwapMatrix[1] = 1;
                        RGBASwapMatrix[2] = 0;
                        ReorderChannels(tempBmp, RGBASwapMatrix);
                    }
                    else if (format == PixelFormat.Format32bppArgb ||
                        format == PixelFormat.Format64bppArgb)
                    {
                        RGBASwapMatrix = new byte[4];
                        RGBASwapMatrix[0] = 2;
                        RGBASwapMatrix[1] = 1;
                        RGBASwapMatrix[2] = 0;
                        RGBASwapMatrix[3] = 3;
                        ReorderChannels(tempBmp, RGBASwapMatrix);
                    }
                    // The result is the Bitmap wrapping the native buffer, after its channels are
                    // swapped in place.
                    tempImg = tempBmp;
                }
                catch
                {
                    tempImg = null;
                }


                return tempImg;
            }
            else
            {
                return null;
            }

        }

        /// <summary>
        /// Reads sub-frame 0 as 24-bit RGB.
        /// </summary>
        public Image ReadFPX(String fileName)
        {
            return ReadFPX(fileName, 24, 0);
        }

        /// <summary>
        /// Clones the caller's image so the channel swap stays private, locks the clone, and passes
        /// its bits with bits per pixel as BPP * 8. It returns false without touching the file when
        /// the plugin is absent.
        /// </summary>
        public bool WriteFPX(String fileName, Image srcImg, FPXCompression compression, uint quality)
        {
            if (!PluginFPXAdded)
            {
                return false;
            }
            uint flags = 0;
            bool append = false;
            bool ret = false;
            Image tempImg = null;
            // Make a copy-clone of the image
            srcImg = (Image)srcImg.Clone();
            ObjManager destMgr = OpenFileDest(fileName, append);

            uint BPP = (uint)Utils.GetImageBytesPP(srcImg);
            byte[] RGBASwapMatrix = null;
            if (BPP == 3 || BPP == 6)
            {
                RGBASwapMatrix = new byte[3];
                RGBASwapMatrix[0] = 2;
                RGBASwapMatrix[1] = 1;
                RGBASwapMatrix[2] = 0;
                ReorderChannels(srcImg, RGBASwapMatrix);
            }
            else if (BPP == 4 || BPP == 8)
            {
                RGBASwapMatrix = new byte[4];
                RGBASwapMatrix[0] = 2;
                RGBASwapMatrix[1] = 1;
                RGBASwapMatrix[2] = 0;
                RGBASwapMatrix[3] = 3;
                ReorderChannels(srcImg, RGBASwapMatrix);
            }

            tempImg = srcImg;
            BitmapData tempBits = ((Bitmap)tempImg).LockBits(new Rectangle(0, 0, tempImg.Width, tempImg.Height),
                                                                ImageLockMode.ReadWrite, tempImg.PixelFormat);
            IntPtr hSrc = tempBits.Scan0;

            ret = FPX_WriteFPX(destMgr.objManager, hSrc, (uint)tempImg.Width,
                                (uint)tempImg.Height, BPP * 8, (uint)compression, quality,
                                flags);

            CloseDest(destMgr);
            ((Bitmap)tempImg).UnlockBits(tempBits);
            tempImg.Dispose();

            return ret;
        }

        #endregion FPX

        #region Raw

        /// <summary>
        /// Hands the extension hook to the RAW plugin.
        /// </summary>
        private bool RAW_SetImgSourceHooks()
        {
            ImgSource.HISEXTHK hk = GetExtHook();
			bool ret = SARAW_SetImgSourceHooks(hk.hnd);
			return ret;
		}

		public string GetRAWLibVersion()
		{
            StringBuilder sb = new StringBuilder(40);
            RAW_GetLibVersion(sb);

            return sb.ToString();
		}

        /// <summary>
        /// Fills width, height, exposure values, and the camera make and model. The make and model
        /// come from native writes into 80-character buffers, turned into strings afterwards.
        /// </summary>
        public RAWDIM GetRAWDims(String fileName, uint flags)
        {
            ObjManager srcMgr = OpenFileSource(fileName);
            RAWDIM ret = new RAWDIM();
            if (!PluginRAWAdded)
            {
                return ret;
            }
            StringBuilder lpRAWInfoMake = new StringBuilder(80);
            StringBuilder lpRAWInfoModel = new StringBuilder(80);

            RAW_GetRAWDims(srcMgr.objManager, ref ret.width, ref ret.height,
                                lpRAWInfoMake, lpRAWInfoModel, ref ret.isoSpeed, ref ret.shutter,
                                ref ret.aperture, ref ret.focalLens,
                                flags);
            ret.make = lpRAWInfoMake.ToString();
            ret.model = lpRAWInfoModel.ToString();

            CloseSource(srcMgr);

            return ret;

        }

        /// <summary>
        /// The flags handed to the native reader are set here from the bit depth: 240, with 2 ORed
        /// in for RAW24 and 4608 otherwise. Output is 48-bit RGB for RAW48 and 24-bit RGB for any
        /// other depth. It returns null when the plugin is absent, the read fails, or building the
        /// Bitmap throws.
        /// </summary>
        public Image ReadRAW(String fileName, RAWBitDepth rawBitDepth, double brightness, RAWQaulity quality,
                        int black, String cameraProfile, String outputProfile, uint uShotSelect, uint uHightlightMode, 
                    uint flags)
        {
            SARAW_SetOutputNoProfileColorSpace(1);
            if (!PluginRAWAdded)
            {
                return null;
            }
            flags = 240;
            if (rawBitDepth == RAWBitDepth.RAW24)
            {
                flags |= 2;            	
            }
            else
            {
            	flags |= 4608;
            }
                
            ObjManager srcMgr = OpenFileSource(fileName);
            IntPtr hDst = IntPtr.Zero;
            uint H = 0, W = 0;
            Image tempImg=null;

            PixelFormat format = (rawBitDepth == RAWBitDepth.RAW48) ?
                                    PixelFormat.Format48bppRgb : PixelFormat.Format24bppRgb;

            // The native reader receives the enum's integer value as the bit depth. The stride
            // below uses the same number, so RAW48 gives 6 bytes per pixel.
            hDst = RAW_ReadRAW(srcMgr.objManager, ref W, ref H, (uint)rawBitDepth,
                                brightness, (int)quality, black, cameraProfile, outputProfile,
                                uShotSelect, uHightlightMode, flags);

            CloseSource(srcMgr);

            if (hDst != IntPtr.Zero)
            {
                // A 1001-pixel row at 24 bits is 3003 bytes, padded by 1 to 3004.
                uint stride = W * (uint)rawBitDepth / 8;

                // Padding
                if (stride % 4 != 0)
                {
                    stride += (4 - stride % 4);
                }


                Bitmap tempBMP = null;
                try
                {
                	// LibRAW24 RGB24 Bitmap flipping
	                if (format == PixelFormat.Format24bppRgb)
	                {
					    // The 24-bit result is wrapped starting 40 bytes into the native buffer,
					    // not at its start.
					    IntPtr hRAWret = (IntPtr)(hDst.ToInt32()+40);
		                tempBMP = new Bitmap((int)W, (int)H, (int)stride, format, hRAWret);
					    tempImg = tempBMP;
		                if (tempBMP != tempImg)
		                {
		                    tempBMP.Dispose();
		                }
					    // Rotate180FlipX is the same as a vertical flip, so row order is reversed
					    // top to bottom and columns are left in place.
					    tempImg.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipX);
	                }
	                // LibRAW48 RGB48 Bitmap byte swapping
	                else if (format == PixelFormat.Format48bppRgb)
	                {
		                // The 48-bit path wraps the buffer from its start, swaps the first and
		                // third channels, then passes the Bitmap to Limit16BpcData.
		                tempBMP = new Bitmap((int)W, (int)H, (int)stride, format, hDst);
		
		                byte[] RGBASwapMatrix = null;
		                RGBASwapMatrix = new byte[3];
	                    RGBASwapMatrix[0] = 2;
	                    RGBASwapMatrix[1] = 1;
	                    RGBASwapMatrix[2] = 0;
	                    ReorderChannels(tempBMP, RGBASwapMatrix);
		
		                Limit16BpcData(tempBMP);
		
		                tempImg = tempBMP;
		                if (tempBMP != tempImg)
		                {
		                    tempBMP.Dispose();
		                }
	                }
                }
                catch (System.Exception)
                {
                    tempImg = null;
                }
            }
            else
            {
                tempImg = null;
            }

            return tempImg;
        }

        /// <summary>
        /// Calls the full reader with RAW48, brightness 1, RAWQaulity.Best, black -1, no profiles,
        /// and shot, highlight mode and flags all 0.
        /// </summary>
        public Image ReadRAW(String fileName, RAWBitDepth rawBitDepth, RAWQaulity quality)
        {
            return ReadRAW(fileName, RAWBitDepth.RAW48, 1, RAWQaulity.Best, -1, null, null, 0, 0, 0);
        }

        /// <summary>
        /// Calls the full reader like the short overload, but with cameraProfile given as both the
        /// camera and the output profile.
        /// </summary>
        public Image ReadRAW(String fileName, RAWBitDepth rawBitDepth, RAWQaulity quality, String cameraProfile)
        {
            return ReadRAW(fileName, RAWBitDepth.RAW48, 1, RAWQaulity.Best, -1, cameraProfile, cameraProfile, 0, 0, 0);
        }

        #endregion Raw

        #region Types

        public enum EXIFFTag
        {
            BYTE        = 0,
            ASCII       = 1,
            SHORT       = 2,
            LONG        = 3,
            SBYTE       = 4,
            UNDEFINED   = 5,
            SSHORT      = 6,
            SLONG       = 7,
            FLOAT       = 8,
            DOUBLE      = 9,
            RATIONAL    = 10,
            SRATIONAL   = 11
        };

        /// <summary>
        /// The values are single bits, so several groups can be ORed into one mask.
        /// </summary>
        public enum EXIFTagGroupsEnum
        {
            MainIFD = 0x0001,
            ExifIFD = 0x0002,
            InteropIFD = 0x0004,
            ThumbnailIFD = 0x0008,
            GpsIFD = 0x0010,
            MakeNote = 0x0020,
            BriefOutputStyle = 0x0040
        };

        public struct ExifTag
        {
            /// <summary>
            /// Orders tags by ascending ID. Equal IDs compare as greater, so Compare never returns
            /// 0 and two tags with the same ID are never treated as equal by a sort or sorted
            /// collection.
            /// </summary>
            public class Comparer : IComparer<ExifTag>
            {
                public int Compare(ExifTag a, ExifTag b)
                {
                    if (a.ID < b.ID)
                    {
                        return -1;
                    }
                    else if (a.ID > b.ID)
                    {
                        return 1;
                    }
                    else
                    {
                        return 1;    //dup
                    }
                }
            }

            private int m_id;
            private string m_hex_id;
            private string m_count;
            private string m_label;
            private string m_value;

            public int ID {
                get
                {
                    return m_id;
                }
            }
            public string HexID {
                get
                {
                    return m_hex_id;
                }
            }
            public string Count {
                get
                {
                    return m_count;
                }
            }
            public string Label {
                get
                {
                    return m_label;
                }
            }
            public string Value {
                get
                {
                    return m_value;
                }
            }

            /// <summary>
            /// The ID is parsed from the hex text, so "010F" becomes 271. Text that fails to parse
            /// gives -1, which sorts before every valid ID. The original hex text is kept as given.
            /// </summary>
            public ExifTag(string _hex_id, String _count, String _label, String _value)
            {
                try
                {
                    m_id = Convert.ToInt32(_hex_id, 16);
                }
                catch
                {
                    m_id = -1;
                }
                m_hex_id = _hex_id;
                m_count = _count;
                m_label = _label;
                m_value = _value;
            }
        };

        public struct BMPDIM
        {
            public uint width;
            public uint height;
            public RGBQuad[] pal;
            public uint bitsPerPix;
            public ImgSource.IS4DPIStruct DPIStruct;
        };

        public enum ColorType
        {
            gray = 0,
            RGB = 2,
            colormapped = 3,
            grayAlpha = 4,
            RGBA = 6
        };

        /// <summary>
        /// Bundles an image, its locked BitmapData, source and destination pointers, strides, bytes
        /// per pixel, and a GCHandle.
        /// </summary>
        private class ProcessData
        {
            public Image img;
            public BitmapData bData;
            public IntPtr hSrc;
            public IntPtr hDst;
            public uint inStride;
            public uint outStride;
            public GCHandle gcHandle;
            public uint BPP;


            public ProcessData(Image _img, BitmapData _bData, IntPtr _hSrc, IntPtr _hDst,
                                            uint _BPP, uint _inStride, uint _outStride, GCHandle _gcHandle)
            {
                img = _img;
                bData = _bData;
                hSrc = _hSrc;
                hDst = _hDst;
                BPP = _BPP;
                inStride = _inStride;
                outStride = _outStride;
                gcHandle = _gcHandle;
            }
        };

        /// <summary>
        /// Holds the same fields as ProcessData except the GCHandle.
        /// </summary>
        private class InplaceProcessData
        {
            public Image img;
            public BitmapData bData;
            public IntPtr hSrc;
            public IntPtr hDst;
            public uint inStride;
            public uint outStride;
            public uint BPP;

            public InplaceProcessData(Image _img, BitmapData _bData, IntPtr _hSrc, IntPtr _hDst,
                                            uint _BPP, uint _inStride, uint _outStride)
            {
                img = _img;
                bData = _bData;
                hSrc = _hSrc;
                hDst = _hDst;
                BPP = _BPP;
                inStride = _inStride;
                outStride = _outStride;
            }
        }

        #endregion Types

        #endregion
    };
};
