/*
 * Wraps the IS40_ engine routines for overlaying one image onto another, reading and writing PAX,
 * PCD and PCX files, handling PAX tags and PNG text, and managing PSD resource blocks. Each
 * overlay locks the pixel memory of its bitmaps with LockBits and passes Scan0, size and stride to
 * the engine. The engine then changes the bottom image in place, and the bits are unlocked
 * afterwards. Each reader opens a file source, seeks to offset 0 and receives a pixel buffer from
 * the engine, which it wraps in a Bitmap with rows padded to 4 bytes. It copies that Bitmap, frees
 * the buffer with Marshal.FreeHGlobal and closes the source. PSD functions act on an HDPSD handle
 * from InitializePSDResourceManager that must later be passed to DestroyPSDResourceManager. PAX
 * tags and PNG text live in lists kept by the engine between calls.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using ImgSourceLib;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ImgSourceLib
{
public partial class ImgSource
{
        /// <summary>
        /// Hands both locked pixel buffers, with their widths, heights and strides, to the engine,
        /// which draws the top image with its top-left corner at (xPos, yPos) in the bottom image.
        /// mode and flags pass through unchanged and the engine's result is returned. Both images
        /// must really be Bitmaps, or the casts throw, and the bits stay locked until the engine
        /// call returns.
        /// </summary>
        public bool Overlay1Bit( Image bottomImg, Image topImg, int xPos, int yPos, UInt32 mode, UInt32 flags )
        {
			BitmapData bottomBmpData = ((Bitmap)bottomImg).LockBits( new Rectangle(0, 0, bottomImg.Width, bottomImg.Height ), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
			BitmapData topBmpData = ((Bitmap)topImg).LockBits( new Rectangle(0, 0, topImg.Width, topImg.Height ), ImageLockMode.ReadWrite, topImg.PixelFormat);
			IntPtr  bottomPtr = bottomBmpData.Scan0;
			IntPtr  topPtr = topBmpData.Scan0;
            UInt32  top_stride = (UInt32)topBmpData.Stride;
            UInt32  bottom_stride = (UInt32)bottomBmpData.Stride;

			bool b1;
			// The engine writes into the bottom image's locked memory, so the overlay is visible
			// in bottomImg once UnlockBits has run.
			b1 = IS40_Overlay1Bit(bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, bottom_stride, topPtr, (uint)topImg.Width, (uint)topImg.Height, top_stride, xPos, yPos, mode, flags);

			((Bitmap)bottomImg).UnlockBits(bottomBmpData);
			((Bitmap)topImg).UnlockBits(topBmpData);

			return b1;
        }
        /// <summary>
        /// Same flow as Overlay1Bit, with a third locked bitmap used as a mask. For the mask only
        /// Scan0 and stride reach the engine, so it is read using the bottom and top sizes and xPos
        /// and yPos.
        /// </summary>
        public bool Overlay1BitMasked(Image bottomImg, Image topImg, Image mask, int xPos, int yPos, UInt32 flags)
        {
			BitmapData bottomBmpData = ((Bitmap)bottomImg).LockBits( new Rectangle(0, 0, bottomImg.Width, bottomImg.Height ), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
			BitmapData topBmpData = ((Bitmap)topImg).LockBits( new Rectangle(0, 0, topImg.Width, topImg.Height ), ImageLockMode.ReadWrite, topImg.PixelFormat);
			BitmapData maskBmpData = ((Bitmap)mask).LockBits( new Rectangle(0, 0, mask.Width, mask.Height ), ImageLockMode.ReadWrite, mask.PixelFormat);
			IntPtr  bottomPtr = bottomBmpData.Scan0;
			IntPtr  topPtr = topBmpData.Scan0;
			IntPtr  maskPtr = maskBmpData.Scan0;
            UInt32  top_stride = (UInt32)topBmpData.Stride;
            UInt32  bottom_stride = (UInt32)bottomBmpData.Stride;
            UInt32  mask_stride = (UInt32)maskBmpData.Stride;

			bool b1;
			// maskBmpData.Stride is passed here; it holds the same value as mask_stride.
			b1 = IS40_Overlay1BitMasked(bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, bottom_stride, topPtr, (uint)topImg.Width, (uint)topImg.Height,  top_stride, maskPtr, (uint)maskBmpData.Stride,xPos, yPos, flags);

			((Bitmap)bottomImg).UnlockBits(bottomBmpData);
			((Bitmap)topImg).UnlockBits(topBmpData);
			((Bitmap)mask).UnlockBits(maskBmpData);

			return b1;
        }

        
        /// <summary>
        /// Overlays an 8-bit indexed top image onto an 8-bit indexed bottom image. Both palettes
        /// are converted to RGBQuad arrays for the engine, and only the bottom palette's entry
        /// count is passed, from Palette.Entries. opacity and transColorIdx pass through unchanged.
        /// </summary>
        private bool Overlay8Bit( Image bottomImg, Image topImg, int xPos, int yPos, double opacity, UInt32 transColorIdx, UInt32 flags)
        {
            BitmapData bottomBmpData = ((Bitmap)bottomImg).LockBits( new Rectangle(0, 0, bottomImg.Width, bottomImg.Height ), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
			BitmapData topBmpData = ((Bitmap)topImg).LockBits( new Rectangle(0, 0, topImg.Width, topImg.Height ), ImageLockMode.ReadWrite, topImg.PixelFormat);
			IntPtr  bottomPtr = bottomBmpData.Scan0;
			IntPtr  topPtr = topBmpData.Scan0;
            UInt32  top_stride = (UInt32)topBmpData.Stride;
            UInt32  bottom_stride = (UInt32)bottomBmpData.Stride;

			bool b1;
			// The palettes are rebuilt from Image.Palette at call time, so they match the colours
			// the images hold when the overlay runs.
			b1 = IS40_Overlay8Bit(bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, bottom_stride, (uint)bottomImg.Palette.Entries.GetLength(0), Utils.PaletteToRGBQuad(bottomImg.Palette), topPtr, (uint)topImg.Width, (uint)topImg.Height, top_stride, Utils.PaletteToRGBQuad(topImg.Palette), xPos, yPos, opacity, transColorIdx, flags);

			((Bitmap)bottomImg).UnlockBits(bottomBmpData);
			((Bitmap)topImg).UnlockBits(topBmpData);

			return b1;
        }   
    
              
        /// <summary>
        /// Picks an engine routine from the bottom image's pixel format and uses the top image's
        /// palette to give colours to its indices. An 8bpp indexed bottom uses the
        /// palette-to-palette overlay, 24bpp RGB uses the RGB routine and 32bpp ARGB uses the RGBA
        /// routine. Any other format, such as 32bpp RGB or 16bpp, returns false without calling the
        /// engine.
        /// </summary>
        public bool Overlay8BitToImage(Image bottomImg, Image topImg, int xPos, int yPos, double opacity, UInt32 transColorIdx, UInt32 flags)
        {
            BitmapData bottomBmpData = ((Bitmap)bottomImg).LockBits( new Rectangle(0, 0, bottomImg.Width, bottomImg.Height ), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
	        BitmapData topBmpData = ((Bitmap)topImg).LockBits( new Rectangle(0, 0, topImg.Width, topImg.Height ), ImageLockMode.ReadWrite, topImg.PixelFormat);
            IntPtr  bottomPtr = bottomBmpData.Scan0;
            IntPtr  topPtr = topBmpData.Scan0;
            UInt32  top_stride = (UInt32)topBmpData.Stride;
            UInt32  bottom_stride = (UInt32)bottomBmpData.Stride;

            bool b1;
            if (bottomImg.PixelFormat == PixelFormat.Format8bppIndexed)
            {
                b1 = IS40_Overlay8Bit(bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, bottom_stride, (uint)bottomImg.Palette.Entries.GetLength(0), Utils.PaletteToRGBQuad(bottomImg.Palette), topPtr, (uint)topImg.Width, (uint)topImg.Height, top_stride, Utils.PaletteToRGBQuad(topImg.Palette), xPos, yPos, opacity, transColorIdx, flags);
            }
            else if (bottomImg.PixelFormat == PixelFormat.Format24bppRgb)
            {
                b1 = IS40_Overlay8BitToRGB(bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, bottom_stride, topPtr, (uint)topImg.Width, (uint)topImg.Height, top_stride, Utils.PaletteToRGBQuad(topImg.Palette), xPos, yPos, opacity, transColorIdx, flags);
            }
            else if (bottomImg.PixelFormat == PixelFormat.Format32bppArgb)
            {
                // opacity is not passed on the 32-bit ARGB branch; this routine gets only
                // transColorIdx and flags besides the buffers.
                b1 = IS40_Overlay8BitTransIdxOnRGBA(bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, bottom_stride, topPtr, (uint)topImg.Width, (uint)topImg.Height, top_stride, Utils.PaletteToRGBQuad(topImg.Palette), xPos, yPos, transColorIdx, flags);
            }
            else
            {
                // The bits locked above are still unlocked below on this path, so returning false
                // leaves both images usable.
                b1 = false;
            }

            ((Bitmap)bottomImg).UnlockBits(bottomBmpData);
            ((Bitmap)topImg).UnlockBits(topBmpData);

            return b1;
        }
        
		/// <summary>
		/// General overlay in which the bottom image's channel count, taken from
		/// Utils.GetImageChannelsNr, tells the engine how to step through its pixels. No channel
		/// count is passed for the top image. opacity, k, mode and flags go to the engine
		/// unchanged.
		/// </summary>
		public bool OverlayImage( Image bottomImg, Image topImg, int xPos, int yPos, double opacity, double k, UInt32 mode, UInt32 flags)
		{
			bool b;
			BitmapData  bottomBmpData;
			BitmapData  topBmpData ;
			IntPtr  bottomPtr;
			IntPtr  topPtr ;

			bottomBmpData = ((Bitmap)bottomImg).LockBits(new Rectangle(0, 0, bottomImg.Width, bottomImg.Height), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
			topBmpData = ((Bitmap)topImg).LockBits(new Rectangle(0, 0, topImg.Width, topImg.Height), ImageLockMode.ReadWrite, topImg.PixelFormat);
			bottomPtr = bottomBmpData.Scan0;
			topPtr = topBmpData.Scan0;
            UInt32  top_stride = (UInt32)topBmpData.Stride;
            UInt32  bottom_stride = (UInt32)bottomBmpData.Stride;
            
            b = IS40_OverlayImage(bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, (uint)Utils.GetImageChannelsNr(bottomImg), bottom_stride, topPtr, (uint)topImg.Width, (uint)topImg.Height, top_stride, xPos, yPos, opacity, k, mode, flags);

			((Bitmap)bottomImg).UnlockBits(bottomBmpData);
			((Bitmap)topImg).UnlockBits(topBmpData);

			return b;
		}

		/// <summary>
		/// Overlays an 8-bit top image whose indices act as alpha. flags is always 0. An 8bpp
		/// indexed bottom needs a palette equal to the top's; any other bottom format goes to the
		/// RGB routine.
		/// </summary>
		public bool OverlayImage8BitAlpha(Image bottomImg, Image topImg, int xPos, int yPos)
		{
			bool b;
            UInt32 flags = 0;

            BitmapData  bottomBmpData;
            BitmapData  topBmpData ;
            IntPtr  bottomPtr;
            IntPtr  topPtr ;

            bottomBmpData = ((Bitmap)bottomImg).LockBits(new Rectangle(0, 0, bottomImg.Width, bottomImg.Height), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
			topBmpData = ((Bitmap)topImg).LockBits(new Rectangle(0, 0, topImg.Width, topImg.Height), ImageLockMode.ReadWrite, topImg.PixelFormat);
			bottomPtr = bottomBmpData.Scan0;
			topPtr = topBmpData.Scan0;
            UInt32  top_stride = (UInt32)topBmpData.Stride;
            UInt32  bottom_stride = (UInt32)bottomBmpData.Stride;

            if (bottomImg.PixelFormat == PixelFormat.Format8bppIndexed)
            {
                // With an 8-bit bottom image the blend only runs when the two palettes hold the
                // same colours; otherwise the result is false and nothing is drawn.
                if (System.Linq.Enumerable.SequenceEqual(bottomImg.Palette.Entries, topImg.Palette.Entries))
                {
                    // Only the top palette is sent, which works because the check above has proven
                    // it equal to the bottom palette.
                    b = IS40_OverlayImage8BitAlpha( bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, bottom_stride, topPtr, (uint)topImg.Width, (uint)topImg.Height, top_stride, xPos, yPos, (uint)topImg.Palette.Entries.GetLength(0),Utils.PaletteToRGBQuad(topImg.Palette), flags);
                }
                else
                {
                    b = false;
                }
            }
            else
            {
                // This branch handles every bottom format other than 8bpp indexed, so 24-bit and
                // 32-bit bottoms both arrive here.
                b = IS40_OverlayImage8BitAlphaOnRGB( bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, bottom_stride, topPtr, (uint)topImg.Width, (uint)topImg.Height, top_stride, Utils.PaletteToRGBQuad(topImg.Palette), xPos, yPos, flags);
            }

			((Bitmap)bottomImg).UnlockBits(bottomBmpData);
			((Bitmap)topImg).UnlockBits(topBmpData);

			return b;
		}

        /// <summary>
        /// Passes both buffers plus the bottom image's channel count to the engine with flags fixed
        /// at 0; no opacity or mode is taken.
        /// </summary>
        public bool OverlayImageDouble(Image bottomImg, Image topImg, int xPos, int yPos)
		{
			bool b;
            UInt32 flags = 0;

            BitmapData  bottomBmpData;
            BitmapData  topBmpData ;
            IntPtr  bottomPtr;
            IntPtr  topPtr ;

            bottomBmpData = ((Bitmap)bottomImg).LockBits(new Rectangle(0, 0, bottomImg.Width, bottomImg.Height), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
			topBmpData = ((Bitmap)topImg).LockBits(new Rectangle(0, 0, topImg.Width, topImg.Height), ImageLockMode.ReadWrite, topImg.PixelFormat);
			bottomPtr = bottomBmpData.Scan0;
			topPtr = topBmpData.Scan0;
            UInt32  top_stride = (UInt32)topBmpData.Stride;
            UInt32  bottom_stride = (UInt32)bottomBmpData.Stride;

            b = IS40_OverlayImageDouble( bottomPtr, (uint)bottomImg.Width, (uint)bottomImg.Height, bottom_stride, topPtr, (uint)topImg.Width, (uint)topImg.Height, top_stride, xPos, yPos, (uint)Utils.GetImageChannelsNr(bottomImg),flags);

			((Bitmap)bottomImg).UnlockBits(bottomBmpData);
			((Bitmap)topImg).UnlockBits(topBmpData);

			return b;
		}

        // Overlay an image ( RGB or 8bit )  onto a 32bit bottom image with the specified opacity
        public bool OverlayImage(Image bottomImg, Image topImg, int xPos, int yPos, double opacity)
        {   bool b;
            // flags is fixed at 0 for this overload, so callers cannot pass engine options through
            // it.
            UInt32 flags = 0;

            // Both converted images are disposed at the end, so these calls are expected to return
            // new images rather than the inputs themselves. The engine always sees a 24-bit top
            // image and a 32-bit bottom image, whatever formats the caller passed.
            Image topImg_24 = Utils.ConvertTo24Bits(topImg);
            Image bottomImg_32 = Utils.ConvertTo32Bits(bottomImg);

			BitmapData bottomBmpData = ((Bitmap)bottomImg_32).LockBits(new Rectangle(0, 0, bottomImg_32.Width, bottomImg_32.Height), ImageLockMode.ReadWrite, bottomImg_32.PixelFormat);
			BitmapData topBmpData = ((Bitmap)topImg_24).LockBits(new Rectangle(0, 0, topImg_24.Width, topImg_24.Height), ImageLockMode.ReadWrite, topImg_24.PixelFormat);
			IntPtr bottomPtr = bottomBmpData.Scan0;
			IntPtr topPtr = topBmpData.Scan0;
            UInt32 top_stride = (uint)topBmpData.Stride;
            UInt32 bottom_stride = (uint)bottomBmpData.Stride; 

			b = IS40_OverlayRGBOnRGBA( bottomPtr, (uint)bottomImg_32.Width, (uint)bottomImg_32.Height, bottom_stride, topPtr, (uint)topImg_24.Width, (uint)topImg_24.Height, top_stride, xPos, yPos, opacity, flags);

			((Bitmap)bottomImg_32).UnlockBits(bottomBmpData);
			((Bitmap)topImg_24).UnlockBits(topBmpData);

            // The blend was made in the converted copy, so it is copied back into the caller's
            // bottom image before the converted images are disposed.
            if (b)
            {
                // Graphics.FromImage throws for an indexed pixel format, so the copy-back needs a
                // non-indexed bottomImg.
                Graphics g = Graphics.FromImage(bottomImg);
                // SourceCopy makes the 32-bit result, alpha included, replace the bottom pixels;
                // the default SourceOver would blend it over the old pixels a second time.
                g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy;
                g.DrawImage(bottomImg_32, new Rectangle(0, 0, bottomImg.Width, bottomImg.Height));
                g.Dispose();
            }
            topImg_24.Dispose();
            bottomImg_32.Dispose();

			return b;
        }
        // Overlay with transparency, treating all pixels that match the transparent color within the tolerance as transparent
        public bool OverlayTransparent(Image bottomImg, Image topImg, int xPos, int yPos, double opacity, System.Drawing.Color clrTrans, UInt32 tolerance, UInt32 flags)
        {
            bool b;
            // Both images are moved to 24 bpp so the engine can compare the top pixels against one
            // RGB transparent colour. The converted images are disposed before returning.
            Image topImg_24 = Utils.ConvertTo24Bits(topImg);
            Image bottomImg_24 = Utils.ConvertTo24Bits(bottomImg);

			BitmapData bottomBmpData = ((Bitmap)bottomImg_24).LockBits(new Rectangle(0, 0, bottomImg_24.Width, bottomImg_24.Height), ImageLockMode.ReadWrite, bottomImg_24.PixelFormat);
			BitmapData topBmpData = ((Bitmap)topImg_24).LockBits(new Rectangle(0, 0, topImg_24.Width, topImg_24.Height), ImageLockMode.ReadWrite, topImg_24.PixelFormat);
			IntPtr bottomPtr = bottomBmpData.Scan0;
			IntPtr topPtr = topBmpData.Scan0;
            UInt32  top_stride = (UInt32)topBmpData.Stride;
            UInt32  bottom_stride = (UInt32)bottomBmpData.Stride; 

			// Color.ToArgb packs the colour as 0xAARRGGBB, so opaque red arrives as 0xFFFF0000.
			// tolerance is passed as given, and its scale is for the engine to decide.
			b = IS40_OverlayRGBTrans(bottomPtr, (uint)bottomImg_24.Width, (uint)bottomImg_24.Height, bottom_stride, topPtr, (uint)topImg_24.Width, (uint)topImg_24.Height, top_stride, xPos, yPos, opacity, (UInt32)clrTrans.ToArgb(), tolerance, flags);

			((Bitmap)bottomImg_24).UnlockBits(bottomBmpData);
			((Bitmap)topImg_24).UnlockBits(topBmpData);

            // The overlay was made in the 24 bpp copy, so it is copied back into the caller's
            // bottom image; the 24 bpp images created above are disposed before returning.
            if (b)
            {
                // No CompositingMode is set here, so the default SourceOver is used. The 24-bit
                // copy has no alpha, so every pixel is drawn fully over the bottom image.
                Graphics g = Graphics.FromImage(bottomImg);
                g.DrawImage(bottomImg_24, new Rectangle(0, 0, bottomImg.Width, bottomImg.Height));
                g.Dispose();
            }
            topImg_24.Dispose();
            bottomImg_24.Dispose();

            return b;
        }

        // Add a new embedded tag to a PAX output file(s)
        public bool AddPAXOutputTag(string name, byte[] data)
        {
		    // The tag length is taken from the array, so data must not be null; GetLength would
		    // throw before the engine is called.
		    return IS40_AddPAXOutputTag(name, data, (uint)data.GetLength(0));
        }
        
		// Clear all embedded PAX tags from the internal list
        public void ClearPAXOutputTags()
        {
			// Empties the engine's list of tags added through AddPAXOutputTag.
			IS40_ClearPAXOutputTags();
        }        
		// Get returned dim info from a PAX file
        public PAXDIM GetPAXDims(string fileName, string password, UInt32 flags)
        {
            // The width, height and bitDepth fields are filled in by the engine through ref
            // arguments. password and flags pass straight through.
            PAXDIM dims = new PAXDIM();

			// The source is opened, read and closed within this call, so no file stays open
			// afterwards.
			ObjManager om = OpenFileSource( fileName );

			IS40_GetPAXDims(om.objManager, ref dims.width, ref dims.height, ref dims.bitDepth, password, flags);

            CloseSource(om);

            return dims;
        }

        // Gets the PAX Id tag from an input image to better allow user's to code for non standard PAX files.
        public byte[] GetPAXID( string fileName )
        {
            ObjManager om = OpenFileSource( fileName );

            // The engine writes the ID into this caller-owned 128-byte buffer, the same size
            // MakePAXID uses.
            byte[] ID = new byte[128];
			IS40_GetPAXID( om.objManager, ID);

            CloseSource(om);

            return ID;
        }

		// Get the embedded input info
        public bool GetPAXInputInfo(System.Text.StringBuilder appName, System.Text.StringBuilder author, byte[] ID)
        {
		    // appName and author receive strings from the engine, and ID is handed over as given;
		    // the values come from the PAX image most recently read.
		    return IS40_GetPAXInputInfo(appName, author, ID);
        }

		// Get an embedded input tag
        // returns true if data were copied okay, false if no tag exists
        // Warning! name is only valid after the call but prior to any other IS40_* call
        public bool GetPAXInputTag(UInt32 index, ref byte[] name, ref byte[] data)
        {
            // The engine reports where the tag's name and data sit and how many data bytes there
            // are. The bytes are copied into managed arrays at once, before any other IS40_ call
            // can make the pointers invalid.
            UInt32 dataSize = 0;

		    IntPtr dataPtr = new IntPtr();
		    IntPtr namePtr = new IntPtr();

            bool b = IS40_GetPAXInputTag(index, ref namePtr, ref dataPtr, ref dataSize);

            // On failure, such as an index past the last tag, name and data are left as the caller
            // passed them.
            if (b == false)
            {
                return b;
            }

            // dataSize sets the array length exactly, so a tag of 0 bytes yields an empty array
            // rather than null. The engine's memory is not freed here.
            byte[] _data = new byte[dataSize];
            Marshal.Copy(dataPtr, _data, 0, (int)dataSize);
            data = _data;

            byte[] _name = new byte[5];
            Marshal.Copy(namePtr, _name, 0, 5); // always the size of a FourByte struct (5)
            name = _name;

            return b;
        }

		// Get the number of embedded tags from an input PAX image
        public UInt32 GetPAXInputTagCount()
        {
            // Counts the tags of the PAX image most recently read; valid indices for
            // GetPAXInputTag run from 0 to this count minus 1.
            return IS40_GetPAXInputTagCount();
        }
        
		// Get the palette of the specified PAX file
        public ColorPalette GetPAXPalette(string fileName, string password)
        {
            UInt32 flags = 0;
            UInt32 numEntries = 0;
            // The engine writes up to 256 entries into this pinned array.
            RGBQuad[] pal = new RGBQuad[256];
            // Pinning keeps the garbage collector from moving the array while the engine writes
            // through its raw address. The pin is released once the call returns.
            GCHandle pinnedPalette = GCHandle.Alloc(pal, GCHandleType.Pinned);
            IntPtr data = pinnedPalette.AddrOfPinnedObject();
            
            ObjManager om = OpenFileSource( fileName );

            // numEntries comes back as the number of palette entries actually filled in.
            bool b = IS40_GetPAXPalette(om.objManager, password, ref numEntries, data, flags);

            CloseSource(om);
            pinnedPalette.Free();

            if (b)
            {
                // Only the first numEntries entries are kept, so a 16-colour palette gives a
                // 16-entry ColorPalette and not 256.
                RGBQuad[] clr = new RGBQuad[numEntries];
                try
                {
                    Array.Copy(pal, clr, numEntries);
                    ColorPalette palette = Utils.RGBQuadToPalette(clr);

                    return palette;
                }
                catch ( Exception ex)
                {
                    // A count beyond the 256 entries yields null, the same as a failed engine call.
                    return null;
                }
            }
            else
                return null;
        }

		// Generate a fresh PAX ID tag
        public bool MakePAXID(string seedString1, string seedString2, out byte[] outID)
        {
            // The engine writes the generated ID, always 128 bytes, into memory allocated here,
            // which is copied out and freed.
            IntPtr outIDPtr = Marshal.AllocHGlobal(128);

            byte[] outIDArray = new byte[128];

            // The buffer is copied into outID and freed on every path, so outID is always set and
            // the unmanaged memory is always released.
            bool b = IS40_MakePAXID(seedString1, seedString2, outIDPtr);

            System.Runtime.InteropServices.Marshal.Copy(outIDPtr, outIDArray, 0, 128);
            Marshal.FreeHGlobal(outIDPtr);
            outID = outIDArray;
            return b;
        }

		// Read a PAX file into an image
        public Image ReadPAX(string fileName, UInt32 bitsDepth, string password, UInt32 flags)
        {
            Bitmap img, bmp2;
            
            ObjManager om = OpenFileSource( fileName );
            // The read starts from offset 0 of the source.
            Seek( om, 0, OriginType.AbsolutePosition); 

            UInt32 width = 0;
            UInt32 height = 0;
            UInt32 dib_stride;

            System.Drawing.Imaging.PixelFormat _pixFormat;
            // The array is pinned for the whole engine read, because the engine writes the palette
            // through the address taken below.
            RGBQuad[] _palette = new RGBQuad[256];
            GCHandle pinnedPalette = GCHandle.Alloc(_palette, GCHandleType.Pinned);
            IntPtr palette = pinnedPalette.AddrOfPinnedObject();

            IntPtr data = new IntPtr();
            // A zero pointer means the read failed. Otherwise the buffer belongs to this method,
            // width and height are filled in and the buffer is released with Marshal.FreeHGlobal
            // below.
            data = IS40_ReadPAX( om.objManager, ref width, ref height, bitsDepth, palette, password, flags);

            if (data != System.IntPtr.Zero)
            {
                // Each row is padded up to a multiple of 4 bytes. At 24 bpp, width 101 gives 303
                // bytes, padded by 1 to 304. At 8 bpp, width 10 gives 10 bytes, padded to 12.
                dib_stride = ((bitsDepth * width) / 8);
                if ((dib_stride % 4) != 0 )     
                {
                    dib_stride += (4 - (dib_stride % 4));
                }

                // Only 8 bpp gives an indexed bitmap; any other bitsDepth is wrapped as 24bpp RGB,
                // and the stride above is still computed from the requested bitsDepth.
                switch(bitsDepth)
                {
                    case 8:
			                _pixFormat = System.Drawing.Imaging.PixelFormat.Format8bppIndexed;
                            break;
                    case 24:
			                _pixFormat = System.Drawing.Imaging.PixelFormat.Format24bppRgb;
                            break;
                    default:
			                _pixFormat = System.Drawing.Imaging.PixelFormat.Format24bppRgb;
                            break;
                }

			    try
			    {
			        // This Bitmap only wraps the engine's buffer; the copy made from it owns its own
			        // pixels, so the wrapper can be disposed and the buffer freed straight away.
			        img = new Bitmap( (int)width, (int)height, (int)dib_stride, _pixFormat, data);
                    // The palette the engine wrote into the pinned array during the read is set on
                    // the wrapper, so that the copy takes its colours from it.
                    img.Palette = Utils.RGBQuadToPalette(_palette);
                    bmp2 = new Bitmap(img);
                    img.Dispose();
			    }
			    catch
			    {
			        bmp2 = null;
			    }
			    // The engine buffer is freed whether or not the Bitmap calls above succeeded,
			    // because bmp2 no longer refers to it.
			    Marshal.FreeHGlobal(data);
            }
            else
            {
                bmp2 = null;
            }
			
            // The pin is released only after the palette has been read into the bitmap; the array
            // must stay pinned for the whole native read.
            pinnedPalette.Free();
            CloseSource(om);

		    // null means the engine read failed or the bitmap could not be built from its buffer.
		    return bmp2;
        }

		// Set the output tags
        public bool SetPAXOutputInfo(string appName, string author, byte[] ID)
        {
            return IS40_SetPAXOutputInfo(appName, author, ID);
        }        
		// Write an image out as a PAX file
        public UInt32 WritePAX(string fileName, Image img, string password, uint encType, bool append, uint flags)
        {
	
			// A ReadOnly lock is enough because the writer only reads pixels. The stride and bits
			// per pixel are taken from the locked data and the image so that the engine reads the
			// rows correctly.
			BitmapData bmpData = ((Bitmap) img).LockBits(new Rectangle(0, 0, img.Width, img.Height ), ImageLockMode.ReadOnly, img.PixelFormat);
			IntPtr dataPtr = bmpData.Scan0;

            // append is passed to OpenFileDest, and the write then starts at offset 0 of the
            // destination.
            ObjManager om = OpenFileDest( fileName, append );
            Seek( om, 0, OriginType.AbsolutePosition); 

            RGBQuad[] palette = Utils.PaletteToRGBQuad( img.Palette);

            // The engine's result is returned unchanged as a number rather than mapped to a bool.
            UInt32 i = IS40_WritePAX( om.objManager, dataPtr, (uint)img.Width, (uint)img.Height, (uint)bmpData.Stride, password, encType, (uint)Utils.GetImageBitsPP( img ), palette, flags);

            // The destination is closed before the pixel memory is unlocked, so the engine is
            // finished with dataPtr by then.
            CloseDest( om );

			((Bitmap)img).UnlockBits(bmpData);

            return i;
        }
        
        // Get number of index images
        public uint GetPCDIndexImageCount(string fileName)
        {
            ObjManager om = OpenFileSource(fileName);

            UInt32 dirIndex = 0; ;
            // Directory index 0 is always used, so only the first index directory of the file is
            // counted.
            UInt32 i = IS40_GetPCDIndexImageCount(om.objManager, dirIndex); 

            CloseSource(om);
            return i;
        }
        // Reads a PCD file into an image
        public Image ReadPCD(string fileName, PCDDim pcdDim, UInt32 flags)
        {
            Bitmap img = null; 
            Bitmap bmp2 = null;

            ObjManager om = OpenFileSource(fileName);
            Seek(om, 0, OriginType.AbsolutePosition);

            UInt32 width = 0; 
            UInt32 height = 0;
            UInt32 dib_stride;

            System.Drawing.Imaging.PixelFormat _pixFormat;
 
            // pcdDim picks which of the stored resolutions to read, and width and height come back
            // for that size.
            IntPtr data = IS40_ReadPCD(om.objManager, ref width, ref height, (uint)pcdDim, flags);

            // PCD output is always 24bpp RGB, so each row is 3 bytes per pixel padded to a
            // multiple of 4. Width 5 gives 15 bytes, padded to 16.
            dib_stride = 3 * width;
            if (( dib_stride %4) != 0 ) { dib_stride = dib_stride + (4 - (dib_stride % 4)); }

            _pixFormat = System.Drawing.Imaging.PixelFormat.Format24bppRgb;
            try
            {
                img = new Bitmap((int)width, (int)height, (int)dib_stride, _pixFormat, data);
                // The copy owns its pixels, so the wrapper can be disposed and the engine buffer
                // freed straight after.
                bmp2 = new Bitmap(img); 

                img.Dispose();
            }
            catch (Exception ex)
            {
                bmp2 = null;
            }
            Marshal.FreeHGlobal(data);

            CloseSource(om);

            return bmp2;
        }

        // Reads an indexed scene from a PCD file into an image
        private Image ReadPCDIndex(string fileName, UInt32 index, UInt32 flags)
        {
            Bitmap img = null;
            Bitmap bmp2 = null;

            ObjManager om = OpenFileSource(fileName);
            Seek(om, 0, OriginType.AbsolutePosition);

            UInt32 width = 0;
            UInt32 height = 0;
            UInt32 dib_stride;

            System.Drawing.Imaging.PixelFormat _pixFormat;

            // The result is wrapped as 24bpp RGB with the same 4-byte row padding as ReadPCD.
            IntPtr data = IS40_ReadPCDIndex(om.objManager, ref width, ref height, index, flags);

            dib_stride = 3 * width;
            if ((dib_stride % 4) != 0) { dib_stride = dib_stride + (4 - (dib_stride % 4)); }

            _pixFormat = System.Drawing.Imaging.PixelFormat.Format24bppRgb;
            try
            {
                img = new Bitmap((int)width, (int)height, (int)dib_stride, _pixFormat, data);
                bmp2 = new Bitmap(img); 

                img.Dispose();
            }
            catch (Exception ex)
            {
                bmp2 = null;
            }
            // Freed after the copy has been made or has failed, so the engine buffer is released
            // on both paths.
            Marshal.FreeHGlobal(data);

            CloseSource(om);

            return bmp2;
        }

        // Get returned dim info from a file
        public PCXDIM GetPCXDims(string fileName)
        {
            UInt32 flags = 0;

            ObjManager om = OpenFileSource(fileName);

            PCXDIM info = new PCXDIM();
            // A fresh IS4DPIStruct is set first so the engine receives an object to fill rather
            // than null.
            info.DPIStruct = new IS4DPIStruct();
            IS40_GetPCXDims(om.objManager, ref info.width, ref info.height, ref info.bitDepth, info.DPIStruct, flags);
            
            CloseSource(om);
            
            return info;

        }

        // Get PCX Palette
        public RGBQuad[] GetPCXPalette(string fileName)
        {
            UInt32 flags = 0;
            // pxAsp receives a value from the engine that is not returned to the caller.
            UInt32 pxAsp = 0;

            ObjManager om = OpenFileSource(fileName);
	
            // The array is always 256 long. A palette with fewer colours still returns 256
            // entries, and the entries the engine does not fill stay zero.
            RGBQuad[] ret = new RGBQuad[256];
            GCHandle pinned_array = GCHandle.Alloc(ret, GCHandleType.Pinned);
            IntPtr ret_ptr= pinned_array.AddrOfPinnedObject();

            bool b = IS40_GetPCXPalette(om.objManager, ref pxAsp, ret_ptr, flags);

            CloseSource(om);

            pinned_array.Free();

            if (b)
                return ret;
            else
                return null;
        }

        // Read PCX
        public Image ReadPCX(string fileName, UInt32 bitsDepth, UInt32 flags)
        {
            Bitmap img, bmp2;
            UInt32 width = 0;
            UInt32 height = 0;
            UInt32 dib_stride;

            ObjManager om = OpenFileSource(fileName);
            Seek(om, 0, OriginType.AbsolutePosition);

            System.Drawing.Imaging.PixelFormat _pixFormat;
            RGBQuad[] _palette = new RGBQuad[256];
            GCHandle pinnedPalette = GCHandle.Alloc(_palette, GCHandleType.Pinned);
            IntPtr palette = pinnedPalette.AddrOfPinnedObject();

            IntPtr data = IS40_ReadPCX(om.objManager, ref width, ref height, bitsDepth, palette, flags );

            // The pin can be released here because the engine's writes to the palette are done;
            // the array is read later only from managed code.
            pinnedPalette.Free();

            if (data != System.IntPtr.Zero)
            {
                // Same 4-byte row padding as the other readers; at 1 bpp, width 20 gives
                // (20 + 7) / 8 = 3 bytes, padded to 4.
                dib_stride = ((bitsDepth * width + 7) / 8);
                if ((dib_stride % 4) != 0)
                {
                     dib_stride += (4 - (dib_stride % 4)); 
                }

                // 1, 8 and 24 bpp map to matching formats; any other depth is wrapped as 24bpp
                // RGB.
                switch(bitsDepth)
                {
                    case 1:
			                _pixFormat = System.Drawing.Imaging.PixelFormat.Format1bppIndexed;
                            break;
                    case 8:
			                _pixFormat = System.Drawing.Imaging.PixelFormat.Format8bppIndexed;
                            break;
                    case 24:
			                _pixFormat = System.Drawing.Imaging.PixelFormat.Format24bppRgb;
                            break;
                    default:
			                _pixFormat = System.Drawing.Imaging.PixelFormat.Format24bppRgb;
                            break;
                }

                try 
                {
                    img = new Bitmap((int)width, (int)height, (int)dib_stride, _pixFormat, data);
                    // The palette read from the file is set on the wrapper so the copy keeps the
                    // file's colours for the indexed formats.
                    img.Palette = Utils.RGBQuadToPalette(_palette);
                    bmp2 = new Bitmap(img);
                    img.Dispose();

                }
                catch (Exception ex)
                {
                    bmp2 = null;
                }
                // The engine buffer is freed after the copy, on both success and failure.
                Marshal.FreeHGlobal(data);

            }
            else
            {
                bmp2 = null;
            }

            CloseSource(om);

            return bmp2;
        }

        // Write PCX
        public UInt32 WritePCX(string fileName, Image img, ref IS4DPIStruct DPIStruct, bool append, uint flags)
        {
            // The pixel memory stays locked until after the destination is closed, because the
            // engine reads rows from dataPtr during the write.
            BitmapData bmpData = ((Bitmap)img).LockBits(new Rectangle(0, 0, img.Width, img.Height), ImageLockMode.ReadOnly, img.PixelFormat);
            IntPtr dataPtr = bmpData.Scan0;

            ObjManager om = OpenFileDest(fileName, append);
            Seek(om, 0, OriginType.AbsolutePosition);
                
            // The palette is converted and pinned so the engine can read it through a raw address
            // for the length of the write.
            RGBQuad[] _palette = Utils.PaletteToRGBQuad( img.Palette );

            GCHandle pinnedPalette = GCHandle.Alloc(_palette, GCHandleType.Pinned);
            IntPtr palette = pinnedPalette.AddrOfPinnedObject();

            // Bits per pixel come from the image, and the stride comes from the lock, so padded
            // rows are read correctly.
            UInt32 b = IS40_WritePCX(om.objManager, dataPtr, (uint)img.Width, (uint)img.Height, (uint)Utils.GetImageBitsPP(img), (uint)bmpData.Stride, palette, DPIStruct, flags);

            CloseDest(om);
            // The pin is released only after the destination is closed, once the engine can no
            // longer touch the palette.
            pinnedPalette.Free();

			((Bitmap)img).UnlockBits(bmpData);

            return b;
        }
        
        // Most of these functions take a PSD mgr as the first parameter, which must be discarded with DestroyPSDResourceManager when done in order to free up memory
        // Add a new resource entry to the PSD
        public bool AddPSDResource(HDPSD psdDst, byte[] resID, byte[] data, string description)
        {
            UInt32 flags = 0;
            // The data length comes from the array, and flags is always 0. resID is passed as raw
            // bytes.
            return IS40_AddPSDResource( psdDst.hnd, resID, data, (uint)data.GetLength(0), description, flags);
        }        
        // Move all resources in manager over to another one
        public bool CopyPSDResourceManager(HDPSD psdSrc, HDPSD psdDst)
        {
	        UInt32 flags = 0;
	        // Both handles must be live managers from InitializePSDResourceManager; flags is
	        // always 0.
	        return IS40_CopyPSDResourceManager(psdSrc.hnd, psdDst.hnd, flags);
        }        
        // Quick PSD resource copy
        public bool CopyPSDWithNewResources(string srcFileName, string dstFileName)
        {
            // The destination is opened with append false. The engine copies from one open file to
            // the other, then the destination is closed before the source.
            ObjManager om_src = OpenFileSource(srcFileName);
            ObjManager om_dest = OpenFileDest(dstFileName, false);

            UInt32 flags = 0;
            bool b = IS40_CopyPSDWithNewResources(om_src.objManager, om_dest.objManager, flags);

            CloseDest(om_dest);
            CloseSource(om_src);
            
            return b;
        }
        // Completely frees up the resources used by a PSD manager
        public bool DestroyPSDResourceManager(HDPSD psdMgr)
        {
	        // After this the handle must not be passed to any other PSD call.
	        return IS40_DestroyPSDResourceManager(psdMgr.hnd);
        }        
        public bool ExaminePhotoshopResources(byte[] psdData, uint flags)
        {
	        // The whole byte array is passed with its length; no manager handle is involved.
	        return IS40_ExaminePhotoshopResources(psdData, (uint)psdData.GetLength(0), flags);
        }        
        // Returns a PSD format's image resource block from a PSD manager
        public byte[] ExportPSDResourceBlock(HDPSD psdDst, UInt32 flags)
        {
            IntPtr data = IntPtr.Zero;
	        UInt32 dataSize = 0;

            // On success the engine reports a pointer to the block and its size. The bytes are
            // copied into a managed array, and the result can go to SetPSDOutputResourceBlock.
            bool b = IS40_ExportPSDResourceBlock( psdDst.hnd, ref data, ref dataSize, flags);
            if (b)
            {   
                byte[] data1 = new byte[dataSize];
                Marshal.Copy( data, data1, 0, (int)dataSize);

                return data1;
            }
            else
            {
                // null means the engine call failed, so callers must check before using the
                // result.
                return null;
            }
        }

        // Another way to fill a manager
        public bool FillPSDResourceManagerFromByteArray(HDPSD psdDst, byte[] data)
        {
            UInt32 flags = 0;
            // The length comes from the array, so a null data throws before the engine call.
            return IS40_FillPSDResourceManagerFromByteArray( psdDst.hnd, data, (uint)data.GetLength(0), flags);
        }        
        // Fills the manager with resources from a source file
        public bool FillPSDResourceManagerFromSource(HDPSD psdMgr, string fileName, UInt32 tiffFrameIdx)
        {
            UInt32 flags = 0;

            ObjManager om = OpenFileSource(fileName);
            
            // tiffFrameIdx chooses which TIFF frame's resources are read. The source is closed as
            // soon as the engine returns.
            bool b = IS40_FillPSDResourceManagerFromSource( psdMgr.hnd, om.objManager, tiffFrameIdx, flags);

            CloseSource(om);
            return b;
        }        
        // Get a resource and its description
        private bool GetPSDResource(HDPSD psdMgr, IntPtr resID, byte[] data, byte[] descr)
        {
	        UInt32 flags = 0;
	        UInt32 dataSize = 0;
	        UInt32 descrSize = 0;
	        IntPtr dataPtr = IntPtr.Zero;
	        IntPtr descrPtr = IntPtr.Zero;

	        // The engine reports pointers to the resource data and its description, with their
	        // sizes. These are copied into the arrays the caller passed in.
	        bool b = IS40_GetPSDResource(psdMgr.hnd, resID, ref dataPtr, ref dataSize, ref descrPtr, ref descrSize, flags);
	        if (!b)
	        {
		        return false;
	        }

	        // data and descr must be at least dataSize and descrSize long, or Marshal.Copy throws.
	        Marshal.Copy(dataPtr, data, 0, (int)dataSize);
	        Marshal.Copy(descrPtr, descr, 0, (int)descrSize);
	        return true;
        }
    
        // Gets a list of all IDs of resources in the manager
        public Int16[] GetPSDResourceList(HDPSD psdMgr)
        {
            UInt32 flags = 0;
            UInt32 resCount = 0;

            IntPtr resIDs = IntPtr.Zero;
            // The engine reports an array of resCount 16-bit IDs, which is copied into a managed
            // Int16 array. A count of 0 gives an empty array.
            bool b = IS40_GetPSDResourceList(psdMgr.hnd, ref resIDs, ref resCount, flags);
            if (!b)
            {
                return null;
            }

            Int16[] aTemp;
            aTemp = new Int16 [resCount];

            Marshal.Copy( resIDs, aTemp, 0, (int)resCount);
            
            return aTemp;
        } 

        // Begin using PSD resource management
        public HDPSD InitializePSDResourceManager()
        {
	        UInt32 flags = 0;

            HDPSD hPSD = new HDPSD();
            
            // A zero handle means the manager could not be created, and null is returned instead
            // of an HDPSD with an empty handle.
            hPSD.hnd = IS40_InitializePSDResourceManager(flags);
            if (hPSD.hnd != System.IntPtr.Zero)
            {
                return hPSD;
            }
            else
            {
                return null;
            }

        }
               
        // Removes a single resource
        private bool RemovePSDResource(HDPSD psd, byte[] resID)
        {
            UInt32 flags = 0;
	        // resID is passed as raw bytes, and flags is always 0.
	        return IS40_RemovePSDResource( psd.hnd, resID, flags);
        }        
        // Inserts a block of PSD image resources built by the likes of ExportPSDResourceBlock which should be called prior to any Write calls
        public void SetPSDOutputResourceBlock(byte[] data)
        {
            // The block is passed with its length from the array; the engine keeps it for the
            // writes that follow.
            IS40_SetPSDOutputResourceBlock(data, (uint)data.GetLength(0));
        }

        // Add a new (key, string) entry to the output
        public bool AddPNGOutputText(string text, string key, uint compress)
        {
            // The arguments go to the engine unchanged and are added to its list of PNG output
            // text, which ClearPNGOutputText empties.
            return IS40_AddPNGOutputText(text, key, compress);
        }        
        public bool ClearPNGInputText()
        {
            // Empties the engine's list of key/text pairs captured from PNG input.
            return IS40_ClearPNGInputText();
        }        
        // Clear all resources created by AddPNGOutputText()
        public bool ClearPNGOutputText()
        {
            return IS40_ClearPNGOutputText();
        }        
        // Copies all metadata captured when loading image to output metadata, which allows it to be written back
        public void CopyPNGInputMetadataToOutputMetadata()
        {
            IS40_CopyPNGInputMetadataToOutputMetadata();   
        }        
        // Get returned dim info from a PNG file
        public PNGDIM GetPNGDims(string fileName)
        {
	        UInt32 flags = 0;

            ObjManager om = OpenFileSource(fileName);

            PNGDIM info = new PNGDIM();

            info.DPIStruct = new IS4DPIStruct();
            // Every PNGDIM field is filled by the engine through ref, and the fresh DPIStruct set
            // above receives the resolution.
            IS40_GetPNGDims( om.objManager, ref info.width, ref info.height, ref info.bitDepth, ref info.colorType, ref info.interlaceType, ref info.transIndex, ref info.transRed, ref info.transGreen, ref info.transBlue, ref info.transGray, info.DPIStruct, flags);

            CloseSource(om);

            return info;

        }
        // Retrieve a key/string pair from the input
        // returned compression flag will be 0 for uncompressed, otherwise the return will contain the compression value that is used to hold both strings
        // key and text receive the strings, up to the capacity the caller gives them
        public bool GetPNGInputText(UInt32 index, System.Text.StringBuilder key, System.Text.StringBuilder text, ref UInt32 compression)
        {
            // index runs from 0 to GetPNGInputTextCount minus 1. compression is written through
            // ref.
            return IS40_GetPNGInputText( index, key, text, ref compression);
        }        
        // Get the total number of TextData Inputs
        public UInt32 GetPNGInputTextCount()
        {
            // Counts the key/text pairs held from PNG input, so it sets the range of index for
            // GetPNGInputText.
            return IS40_GetPNGInputTextCount(); 
        }
}
}
