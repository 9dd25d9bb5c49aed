/*
 * Wraps a native imaging library, whose calls all start with IS40_, to read and write GIF, JPEG
 * and metafile images, build and stretch histograms, handle ICC profiles, icons and IPTC metadata,
 * and alpha-blend bitmaps. File work follows one pattern: open an ObjManager with OpenFileSource
 * or OpenFileDest, seek to offset 0 where needed, make the native call, then close the manager.
 * Pixel data goes to native code by locking a Bitmap's bits and passing Scan0 with a stride.
 * Palettes are pinned with a GCHandle and freed afterwards. The marker, text and icon-frame
 * getters take only an index, so they work on lists kept by the native library between calls. Most
 * methods report failure as null, false or 0.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Xml.Schema;
using System.Runtime.InteropServices;

namespace ImgSourceLib
{
public partial class ImgSource
	{
		

		// GIF Methods
		public Image ReadGIF(string fileName, uint flags)
		{
			// pImg wraps the native pixel buffer; pImgOut is the bitmap handed back, and it stays
			// null if building it throws.
			Bitmap   pImg = null, pImgOut = null;
			uint	 width = 0, height = 0;
			uint	 stride;
			PixelFormat pFormat;
			ObjManager objMan;
			IntPtr pBuff;
			// One RGBQuad for each of the 256 indexes an 8-bit palette can hold; the native reader
			// fills it through the pinned address below.
			RGBQuad[] colorCube = new RGBQuad[256];
			int transIdx = -1;
			// Pinning keeps the array at a fixed address while native code writes the palette into
			// it; the handle is freed after the try block, on both the success and the failure
			// path.
			GCHandle handle = GCHandle.Alloc(colorCube, GCHandleType.Pinned);
			IntPtr colorPointer = handle.AddrOfPinnedObject();

			objMan = OpenFileSource (fileName);
			// Rewinds the source so the GIF decoder starts at the first byte of the file.
			Seek( objMan, 0, OriginType.AbsolutePosition);
		
			// Read gif
			pBuff = IS40_ReadGIF(objMan.objManager, ref width, ref height, ref transIdx, colorPointer, flags);
			
			// Row length in bytes for the 8-bit indexed rows, as computed by Utils.GetStride from
			// the width alone.
			stride = Utils.GetStride(width);
			pFormat = PixelFormat.Format8bppIndexed;

			ColorPalette colorPalette = Utils.RGBQuadToPalette(colorCube);
			// Only the transparent entry's alpha is set to 0 and its RGB is kept, so index 5
			// holding (255, 0, 0) becomes ARGB (0, 255, 0, 0).
			if (transIdx != -1)
			{
				colorPalette.Entries[transIdx] = Color.FromArgb(0, colorPalette.Entries[transIdx].R, colorPalette.Entries[transIdx].G, colorPalette.Entries[transIdx].B);
			}


			try
			{
				// This Bitmap constructor uses the memory at pBuff directly rather than copying
				// it, so the native buffer must stay valid for as long as the bitmap reads it.
				pImg = new Bitmap((int)width, (int)height, (int)stride, pFormat, pBuff);
				BitmapData bmpData = pImg.LockBits(new Rectangle(0, 0, pImg.Width, pImg.Height), System.Drawing.Imaging.ImageLockMode.ReadWrite, pImg.PixelFormat);  
				// The returned bitmap is built over the locked bits' Scan0 and Stride, with the
				// same size and indexed format.
				pImgOut = new Bitmap(pImg.Width, pImg.Height, bmpData.Stride, pImg.PixelFormat, bmpData.Scan0); 
				pImg.UnlockBits(bmpData);
				// GDI+ hands out a copy of the palette, so the edited palette only takes effect
				// once it is assigned back as a whole.
				pImgOut.Palette = colorPalette;
				pImg.Dispose();
			}
			catch
			{
				// Any exception while building or locking the bitmap turns the result into null,
				// with no error passed on.
				pImgOut = null;
			}

			// The palette array stays pinned until both bitmaps have been built, and is released
			// here on every path.
			handle.Free();
			
			CloseSource( objMan );

			return pImgOut;
		}

		private Image ReadMultiFrameGIF(string fileName)
		{
			return null;
		}

		public uint WriteGIF(string fileName, Image img, uint bitsPP, uint background, int transparentIdx, bool append, uint flags)
		{
			// Holds the native writer's return value, which is passed back to the caller
			// unchanged.
			uint ret;
			// Lock the bitmap's bits.  
			BitmapData imgData = ((Bitmap)img).LockBits(new Rectangle(0, 0, 
											img.Width, img.Height), 
										 ImageLockMode.ReadOnly, 
										 img.PixelFormat); 
			// The locked pixels are read in place by the native writer; they stay locked until the
			// write has finished.
			IntPtr imgPointer = imgData.Scan0;
			// When append is true the destination is opened in append mode; the seek to 0 then
			// positions the writer in that stream.
			ObjManager Dest = OpenFileDest(fileName, append);
			Seek( Dest, 0, OriginType.AbsolutePosition);

			uint stride = Utils.GetStride((uint)img.Width); 
		
			// The image's palette is converted to RGBQuads and pinned so that native code can read
			// it at a fixed address.
			RGBQuad[]  rgbPalette = Utils.PaletteToRGBQuad(img.Palette);
			GCHandle handle = GCHandle.Alloc(rgbPalette, GCHandleType.Pinned);
			IntPtr rgbPointer = handle.AddrOfPinnedObject();
			
			// The stride given to native code comes from Utils.GetStride of the width, not from
			// imgData.Stride; transparentIdx and background are passed through untouched.
			ret = IS40_WriteGIF( Dest.objManager, imgPointer, (uint)img.Width, (uint)img.Height, Utils.GetStride( (uint)img.Width ), background, transparentIdx, bitsPP, rgbPointer, flags);

			// The destination is closed before the bits are unlocked and the palette unpinned,
			// since the native call has already returned by then.
			CloseDest( Dest );
			((Bitmap)img).UnlockBits(imgData); 
			handle.Free();
			return ret;
		}

		// Histogram Functions
		public Image BrightnessHistogramEqualizeImage(Image srcImg, uint loThreshold, uint hiThreshold)
		{
			// The brightness equalizer always gets flags 0; only the two thresholds come from the
			// caller.
			uint flags = 0;
			
			Image	  pImg = srcImg;
			InplaceProcessData ProcessData;
			// InplacePreprocessImage supplies the hSrc pointer, BPP and inStride for the native
			// call, and InplacePostprocessImage turns the result flag and ProcessData into the
			// image returned.
			InplacePreprocessImage(pImg, out ProcessData);
			Boolean bRet = IS40_BrightnessHistogramEqualizeImage(ProcessData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height, ProcessData.BPP, ProcessData.inStride, loThreshold, hiThreshold, flags);
			return InplacePostprocessImage(bRet, ProcessData);
			

		}

		public Image BrightnessHistogramStretchImage(Image srcImg, double lowLimit, double highLimit, uint midPoint, uint flags)
		{
			// Same preprocess, native call and postprocess sequence as the equalizer, with the
			// caller's limits, midpoint and flags passed through.
			Image	  pImg = srcImg;
			InplaceProcessData ProcessData;
			InplacePreprocessImage(pImg, out ProcessData);
			Boolean bRet = IS40_BrightnessHistogramStretchImage(ProcessData.hSrc,(uint)srcImg.Width, (uint)srcImg.Height, ProcessData.BPP, ProcessData.inStride, lowLimit, highLimit, midPoint, flags);
			return InplacePostprocessImage(bRet, ProcessData);

		}

		public int[] GetBrightnessHistogram(Image srcImg, uint flags)
		{
			int [] pHistogram;
			// The bin count is chosen by exact equality with BitPerPixelIs16: 65536 bins for that
			// value, and 256 bins for any other flags value, including one that merely contains
			// that bit.
			if ( flags == (uint)HistogramStretchMode.BitPerPixelIs16 )
				pHistogram = new int[256 * 256];
			else
				pHistogram = new int[256 * 1];
			InplaceProcessData ProcessData;
			InplacePreprocessImage(srcImg, out ProcessData);
			Boolean bRet = IS40_GetBrightnessHistogram(ProcessData.hSrc,(uint)srcImg.Width, (uint)srcImg.Height, ProcessData.BPP, ProcessData.inStride, pHistogram, flags); 
			// Postprocessing still runs to finish with ProcessData, but its image is discarded and
			// only the histogram array is returned.
			InplacePostprocessImage(bRet, ProcessData);
			if (bRet == false)
				return null;
			return pHistogram;

		}

		public int[,] GetImageChannelHistograms(Image srcImg, uint flags)
		{
			int [,] pHistogram;
			InplaceProcessData ProcessData;
			InplacePreprocessImage(srcImg, out ProcessData);
			// channels starts as the preprocessed BPP and is halved above 4, so a BPP of 6 gives 3
			// histogram rows and a BPP of 8 gives 4.
			uint channels = ProcessData.BPP;
			if ( channels > 4 ) 
				channels = channels / 2;
			// Each channel row gets 65536 bins only when flags equals BitPerPixelIs16 exactly, and
			// 256 bins otherwise.
			if ( flags == (uint)HistogramStretchMode.BitPerPixelIs16 )
				pHistogram = new int[channels, 256 * 256];
			else
				pHistogram = new int[channels, 256];

			// The native call writes every channel's counts into the two-dimensional array, one
			// row per channel.
			Boolean bRet = IS40_GetImageChannelHistograms(ProcessData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height, ProcessData.BPP, ProcessData.inStride, pHistogram, flags); 

			InplacePostprocessImage(bRet, ProcessData);
		
			if (bRet == false)
				return null;
			return pHistogram;
		}		

		public uint[] GetOneBitHistogram(Image srcImg)
		{
			uint flags = 0;
			
			// Two counters, one for each value a one-bit pixel can take.
			uint [] histogram = new uint[2];
			Bitmap sBmp = (Bitmap)srcImg;

			// The bits are locked in the image's own pixel format, so the native call gets the
			// real row stride from data.Stride.
			BitmapData data = sBmp.LockBits(new Rectangle(0, 0, srcImg.Width, srcImg.Height),
                                ImageLockMode.ReadWrite, srcImg.PixelFormat);
			Boolean bRet = IS40_GetOneBitHistogram(data.Scan0, (uint)srcImg.Width, (uint)srcImg.Height, 
				(uint)data.Stride, histogram, flags);
			// The bits are unlocked before the result is checked, so the bitmap is released on
			// failure too.
			sBmp.UnlockBits(data);
			if (bRet)
				return histogram;
			else
				return null;
		}

		public Image HistogramEqualizeImage(Image srcImg, uint loThreshold, uint hiThreshold, ChannelsEnum flags)
		{
			
			Image   pImg = (Image)srcImg.Clone();


			InplaceProcessData ProcessData;
			// bpp is taken from Utils.GetImageBytesPP and halved above 4, so 6 becomes 3 and 8
			// becomes 4; this value, rather than ProcessData.BPP, is what the native equalizer
			// receives.
			uint bpp = (uint)Utils.GetImageBytesPP(srcImg);
			if ( bpp > 4 )
				bpp /= 2;
			InplacePreprocessImage(srcImg, out ProcessData);
			// The ChannelsEnum value is cast to uint and passed as the native flags.
			Boolean bRet = IS40_HistogramEqualizeImage(ProcessData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height, bpp, ProcessData.inStride, loThreshold, hiThreshold, (uint)flags);
			return InplacePostprocessImage(bRet, ProcessData);
		}
		public Image HistogramStretchImage(Image srcImg, double lowLimit, double highLimit, uint midPoint, HistogramStretchMode flags)
		{
			Image	  pImg = (Image)srcImg.Clone();

			InplaceProcessData ProcessData;
			// As in HistogramEqualizeImage, a bytes-per-pixel value above 4 is halved before it
			// goes to the native stretch.
			uint bpp = (uint)Utils.GetImageBytesPP(srcImg);
			if ( bpp > 4 )
				bpp /= 2;
			InplacePreprocessImage(srcImg, out ProcessData);
			// The HistogramStretchMode value is cast to uint and passed as the native flags.
			Boolean bRet = IS40_HistogramStretchImage(ProcessData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height, bpp, ProcessData.inStride, lowLimit, highLimit, midPoint, (uint)flags);
			return InplacePostprocessImage(bRet, ProcessData);
		}

		public Image SaturationHistogramStretchImage(Image srcImg, double lowLimit, double highLimit, uint midPoint, uint flags)
		{
			Image	  pImg = (Image)srcImg.Clone();
			InplaceProcessData ProcessData;
			uint bpp = (uint)Utils.GetImageBytesPP(srcImg);
			if ( bpp > 4 )
				bpp /= 2;
			// Same preprocess, native call and postprocess sequence; the stretch receives
			// ProcessData.BPP.
			InplacePreprocessImage(srcImg, out ProcessData);
			Boolean bRet = IS40_SaturationHistogramStretchImage(ProcessData.hSrc, (uint)srcImg.Width, (uint)srcImg.Height, ProcessData.BPP, ProcessData.inStride, lowLimit, highLimit, midPoint, flags);
			return InplacePostprocessImage(bRet, ProcessData);
		}

		
		public ICCProfile GetICCProfile(string fileName, uint TiffFrameIdx)
		{
			uint flags = 0;
			ObjManager objMan;
			// The native call fills the profile's handle and its length field, both passed by
			// reference.
			ICCProfile iccProfile = new ICCProfile();
			objMan = OpenFileSource (fileName);
			// TiffFrameIdx picks the frame whose profile is read; the source is closed before the
			// result is checked, so it is released on failure too.
			bool bRet = IS40_GetICCProfile(objMan.objManager, TiffFrameIdx, ref iccProfile.handle, ref iccProfile.ICCLenght, flags);
			CloseSource( objMan );
			if (bRet)
				return iccProfile;
			return null;
		}

		public bool SetOutputICCProfile(ref ICCProfile profile)
		{
			uint flags = 0;
			// A null profile sends a zero pointer and a length of 0 to the native setter.
			if (profile != null)
				return IS40_SetOutputICCProfile(profile.handle, profile.ICCLenght, flags);
			return IS40_SetOutputICCProfile(IntPtr.Zero, 0, flags);
		}

		// Icon functions 
		public bool AddIcon(ref ISIconStruct ICS)
		{
			// The icon struct is passed by reference to native code.
			return IS40_AddIcon(ref ICS);
		}

		public bool ClearIcons(bool clearOutputIcons)
		{
			return IS40_ClearIcons(clearOutputIcons);
		}

		
		public bool FinishIconWrite(string fileName)
		{
			uint flags = 0;
			bool bRet;
			// The destination is opened with append set to false before the collected icons are
			// written to it.
			ObjManager Dest = OpenFileDest(fileName, false);
			bRet = IS40_FinishIconWrite( Dest.objManager, flags);
			CloseDest( Dest );
			return bRet;
		}

		public bool GetIconFrame(uint index, ref ISIconStruct ico)
		{
			// index picks which frame native code copies into ico.
			return IS40_GetIconFrame(index, ref ico);
		}

		public uint ReadIconFrames(string fileName)
		{
			uint retVal = 0;
			ObjManager objMan = OpenFileSource (fileName);
			// retVal receives the frame count; on failure the method returns 0, so a failed read
			// and an empty file give the same result.
			bool bRet = IS40_ReadIconFrames(objMan.objManager, ref retVal);
			CloseSource( objMan );
			if (!bRet)
				return 0;
			return retVal;
		}

		// IPTC Methods
		public IPTCWriter IPTCCopyTagsFromInputToOutput(string fileName, uint frameIdx)
		{
			uint flags = 0;
			// A reader that cannot be created ends the copy early with null, before any writer is
			// made.
			IPTCReader reader = IPTCInitialize(fileName, frameIdx);
			if ( reader == null ) return null;
			IPTCWriter writer = IPTCWriteInit();
			bool bRet = IS40_IPTCCopyTagsFromInputToOutput(writer.objWriter, reader.objReader, flags);
			// The reader is released whether or not the copy succeeded; on success the writer is
			// handed to the caller, who can release it with IPTCWriteDestroy.
			IPTCRelease(reader);
			if (bRet)
				return writer;
			return null;
		}

		public byte[] IPTCExport(IPTCWriter writer, uint flags)
		{
			IntPtr pBuff = IntPtr.Zero;
			uint size = 0;
			// The native call sets pBuff to the exported data, which the copy below reads.
			bool bRet = IS40_IPTCExport(writer.objWriter, ref pBuff, ref size, flags);

			if (bRet)
			{
				// Exactly size bytes are copied from the native buffer into a new managed array.
				byte[] bffr = new byte[size];
				Marshal.Copy(pBuff, bffr, 0, (int)size);
				return bffr;
			}
			return null;
		}

		public byte[] IPTCGetTag(IPTCReader reader, uint section, uint tagID, uint index)
		{
			uint sz = 0;
			IntPtr pBuff = IntPtr.Zero;
			// section, tagID and index are passed straight to native code, which reports the tag's
			// buffer and its length.
			bool bRet = IS40_IPTCGetTag(reader.objReader, section, tagID, index, ref pBuff, ref sz);
			if (!bRet)
				return null;
			byte[] bffr = new byte[sz];
			Marshal.Copy(pBuff, bffr, 0, (int)sz);
			return bffr;
		}

		public byte[] IPTCGetTagList(IPTCReader reader, uint flags)
		{
			IntPtr pBuff = IntPtr.Zero;
			uint size = 0;
			// The tag list comes back as a raw byte buffer and is copied out by length, without
			// being parsed here.
			bool bRet = IS40_IPTCGetTagList(reader.objReader, ref pBuff, ref size, flags);
			if (!bRet)
				return null;
			byte[] bffr = new byte[size];
			Marshal.Copy(pBuff, bffr, 0, (int)size);
			return bffr;
		}

		public IPTCReader IPTCInitialize(string fileName, uint frameIdx)
		{
			uint flags = 0;
			ObjManager objMan = OpenFileSource (fileName);
			IPTCReader reader = new IPTCReader();
			reader.objReader = IS40_IPTCInitialize(objMan.objManager, frameIdx, flags);
			// The file source is closed right after the reader is created, whatever the outcome.
			CloseSource( objMan );

			// A zero native handle is the failure signal, and it is turned into null.
			if (reader.objReader != IntPtr.Zero)
				return reader;
			else
				return null;
		}

		public IPTCReader IPTCInitializeFromByteArray(byte[] data)
		{
			uint flags = 0;
			IPTCReader reader = new IPTCReader();
			// The length passed is the array's element count; a zero handle is returned as null.
			reader.objReader = IS40_IPTCInitializeFromByteArray(data, (uint)data.GetLength(0), flags);
			if (reader.objReader != IntPtr.Zero)
				return reader;
			else
				return null;
		}

		public bool IPTCRelease(IPTCReader reader)
		{
			return IS40_IPTCRelease(reader.objReader);
		}

		public bool IPTCWriteAddTagData(IPTCWriter writer, uint section, uint tagID, byte[] data)
		{
			return IS40_IPTCWriteAddTagData(writer.objWriter, section, tagID, data, (uint)data.GetLength(0));
		}

		public bool IPTCWriteDestroy(IPTCWriter writer)
		{
			// A null writer gives false without calling native code.
			if ( writer == null ) return false;
			return IS40_IPTCWriteDestroy(writer.objWriter);
		}

		public IPTCWriter IPTCWriteInit()
		{
			IPTCWriter writer = new IPTCWriter();
			// As with the readers, a zero handle from native code becomes null.
			writer.objWriter = IS40_IPTCWriteInit();
			if (writer.objWriter != IntPtr.Zero)
				return writer;
			return null;
		}

		// JPEG properties
		public bool AddJPGOutputMarker(byte[] data, JPGMarkerType dataType)
		{
			// The marker's length is taken from the array, and the enum is cast to uint for native
			// code.
			return IS40_AddJPGOutputMarker(data, (uint)data.GetLength(0), (uint)dataType);
		}

		public bool AddJPGOutputText([MarshalAs(UnmanagedType.LPStr)] string text)
		{
			// The text is passed straight to native code and its result is returned.
			bool bRet = IS40_AddJPGOutputText(text);
			return bRet;
		}

		public bool ClearJPGInputMarkers()
		{
			return IS40_ClearJPGInputMarkers();
		}

		public bool ClearJPGOutputMarkers()
		{
			return IS40_ClearJPGOutputMarkers();
		}

		public bool ClearJPGOutputText()
		{
			return IS40_ClearJPGOutputText();
		}

		public void CopyJPGInputMetadataToOutputMetadata()
		{
			IS40_CopyJPGInputMetadataToOutputMetadata();
		}

		public bool CopyJPGWithNewMarkers(string srcFileName, string dstFileName, uint flag)
		{
			// Source and destination are opened together, and the destination is closed first once
			// the native copy returns.
			ObjManager objMan = OpenFileSource(srcFileName);
			ObjManager dstMan = OpenFileDest(dstFileName, false);
			bool bRet = IS40_CopyJPGWithNewMarkers(objMan.objManager, dstMan.objManager, flag);
			CloseDest(dstMan);
			CloseSource(objMan);
			return bRet;

		}

		public JPGDIM GetJPGDims(string fileName)
		{
			uint flags = 0;
			ObjManager objMan;
			JPGDIM jpg = new JPGDIM();
			uint type = 0;
			objMan = OpenFileSource (fileName);
			// A new DPI struct is created and handed to native code with the other outputs.
			jpg.DPIStruct = new IS4DPIStruct();
			IS40_GetJPGDims(objMan.objManager, ref jpg.width, ref jpg.height, ref jpg.bitDepth, ref type, ref jpg.flags, jpg.DPIStruct, flags);
			CloseSource( objMan );
			// The colour space arrives as a raw uint and is cast to ColorSpaceType only after the
			// source has been closed.
			jpg.colorSpace = (ColorSpaceType)type;
			return jpg;
		}

		public byte[] GetJPGInputMarker(uint index, ref JPGMarkerType dataType)
		{
			IntPtr buffer = IntPtr.Zero;
			uint size = 0;
			uint type = 0;
			// The marker's buffer, length and type come from native code; dataType is updated only
			// when the call succeeds.
			bool bRet = IS40_GetJPGInputMarker(index, ref buffer, ref size, ref type);
			if (!bRet)
				return null;
			byte[] data = new byte[size];

			Marshal.Copy(buffer, data, 0, (int)size);
			dataType = (JPGMarkerType)type;

			return data;
		}

		public uint GetJPGInputMarkerCount()
		{
			return IS40_GetJPGInputMarkerCount();
		}

		public uint GetJPGInputMarkerInfo(uint index, ref JPGMarkerType dataType)
		{
			uint size = 0;
			uint type = 0;
			// dataType is assigned before the result is checked, so on failure it holds the value
			// cast from 0.
			bool bRet = IS40_GetJPGInputMarkerInfo(index, ref size, ref type);
			dataType = (JPGMarkerType)type;

			if (!bRet)
				return 0;
			else
				return size;
		}

		public string GetJPGInputText(uint index)
		{
			String retstring = "";
			IntPtr ret = IS40_GetJPGInputText(index);
			// A zero pointer gives an empty string; otherwise the native text is decoded as ANSI.
			if (ret != IntPtr.Zero)
				retstring = Marshal.PtrToStringAnsi(ret);
			return retstring;
		}

		public uint GetJPGInputTextCount()
		{
			return IS40_GetJPGInputTextCount();
		}

		public bool GetJPGMCUSize(string fileName, ref uint MCUX, ref uint MCUY)
		{
			ObjManager objMan = OpenFileSource(fileName);
			// The MCU width and height are written straight into the caller's ref parameters.
			bool bRet = IS40_GetJPGMCUSize(objMan.objManager, ref MCUX, ref MCUY);
			CloseSource(objMan);
			return bRet;
		}

		public byte[] GetJPGOutputMarker(uint index, ref JPGMarkerType dataType)
		{
			IntPtr buffer = IntPtr.Zero;
			uint size = 0;
			uint type = 0;
			// Works like GetJPGInputMarker, but reads the output marker list.
			bool bRet = IS40_GetJPGOutputMarker(index, ref buffer, ref size, ref type);
			if (!bRet)
				return null;
			byte[] data = new byte[size];
			dataType = (JPGMarkerType)type;

			Marshal.Copy(buffer, data, 0, (int)size);
			return data;
		}

		public uint GetJPGOutputMarkerCount()
		{
			return IS40_GetJPGOutputMarkerCount();
		}

		public bool JPGCanDoLosslessTransform(string fileName, uint flag)
		{
			ObjManager objMan = OpenFileSource(fileName);
			// flag is passed through unchanged, and the source is closed before the answer is
			// returned.
			bool bRet = IS40_JPGCanDoLosslessTransform(objMan.objManager, flag);
			CloseSource(objMan);
			return bRet;
		}

		public bool JPGTransform(string srcFileName, string dstFileName, uint flags)
		{
			ObjManager objMan = OpenFileSource(srcFileName);
			ObjManager dstMan = OpenFileDest(dstFileName, false);
			// The destination is closed before the source; the native call reads one and writes
			// the other.
			bool bRet = IS40_JPGTransform(objMan.objManager, dstMan.objManager, flags);
			CloseDest( dstMan );
			CloseSource( objMan );
			return bRet;
		}

		public bool JPGTransformCrop(string srcFileName, string dstFileName, ref Rectangle cropRect, uint flags)
		{
			ObjManager objMan = OpenFileSource(srcFileName);
			ObjManager dstMan = OpenFileDest(dstFileName, false);
			// cropRect is passed by reference, so the native transform receives the caller's own
			// rectangle.
			bool bRet = IS40_JPGTransformCrop(objMan.objManager, dstMan.objManager, ref cropRect, flags);
			CloseDest( dstMan );
			CloseSource( objMan );
			return bRet;
		}
		
		public Image ReadJPG(string fileName, uint bitsPerPixel, uint flags)
		{
			uint width = 0;
			uint height = 0;
			IntPtr pBuffer = IntPtr.Zero;
			Bitmap pImg = null;
			ObjManager objMan = OpenFileSource(fileName);
			
			pBuffer = IS40_ReadJPG(objMan.objManager, ref width, ref height, bitsPerPixel, flags);
			if (pBuffer != IntPtr.Zero)
			{
				PixelFormat pFormat;
				//build image
				Bitmap img;
				// Row bytes are rounded up to a multiple of 4, so a width of 101 at 24 bits gives
				// 303 bytes, which becomes 304.
				uint stride =  width * bitsPerPixel / 8;
				
				if (stride % 4 != 0)
					stride += (4 - (stride % 4));

				byte[] chanMap;
				
				// Any depth other than 8, 24 or 32 falls back to 24bpp RGB, while the stride still
				// comes from the requested bitsPerPixel.
				switch (bitsPerPixel)
				{
				case 8:
					pFormat = PixelFormat.Format8bppIndexed;
					break;
				case 24:
					pFormat = PixelFormat.Format24bppRgb;
					break;
				case 32:
					pFormat = PixelFormat.Format32bppArgb;
					break;
				default:
					pFormat = PixelFormat.Format24bppRgb;
					break;
				}

				try
				{
					// The native rows are copied into a bitmap that GDI+ owns, and the buffer is freed.
					img = CopyToBitmap(pBuffer, width, height, stride, pFormat);
					//for 24 or 32 bit jpg images need to flip channel order
					chanMap = null;
					if ( img.PixelFormat == PixelFormat.Format24bppRgb)
					{
						// Map {2, 1, 0} swaps the first and third bytes of each pixel and leaves
						// the middle byte in place.
						chanMap =new byte[3];
						chanMap [0] = 2; chanMap[1] = 1; chanMap[2] = 0; 
						ReorderChannels( img, chanMap);
					}
					else 
						if(img.PixelFormat == PixelFormat.Format32bppArgb)
					{
						// For 32-bit pixels the fourth byte keeps position 3 while the first and
						// third are swapped.
						chanMap = new byte[4];
						chanMap [0] = 2; chanMap[1] = 1; chanMap[2] = 0; chanMap[3] = 3;
						ReorderChannels( img, chanMap);
					}
					else
					{
						// 8 bit JPEG data is grayscale, so each index gets its own gray level.
						Utils.SetGrayPalette(img);
					}
					pImg = img;
				}
				catch
				{
					// Any exception while copying or reordering gives null.
					pImg = null;
				}
			}
			else
			{
				pImg = null;
			}
			
			// The source is closed only after decoding, so it is released on both paths.
			CloseSource( objMan );

			return pImg;
		}

		public bool ReadJPGMarkers(string fileName)
		{
			ObjManager objMan = OpenFileSource(fileName);
			uint flags = 0;
			// Reads the file's markers with flags 0; the index-based input getters then work on
			// what was read.
			bool bRet = IS40_ReadJPGMarkers(objMan.objManager, flags);
			CloseSource(objMan);		
			return bRet;
		}

		public void SetJPGDCT(DCTType DCT)
		{
			IS40_SetJPGDCT((uint)DCT);
		}

		public void SetJPGDCTScaleFactors(uint numerator, uint denominator)
		{
			IS40_SetJPGDCTScaleFactors(numerator, denominator);
		}

		public void SetJPGDownsampleFactors(uint[] HFactors, uint[] VFactors)
		{
			// Both factor arrays are passed to native code as they are.
			IS40_SetJPGDownsampleFactors(HFactors, VFactors);
		}

		public bool SetJPGOutputMarker(uint index, byte[] data, JPGMarkerType dataType)
		{
			// Replaces the output marker at index with data, whose length is taken from the array.
			return IS40_SetJPGOutputMarker(index, data, (uint)data.GetLength(0), (uint)dataType);
		}

		public void SetJPGSmoothingFactor(uint smoothing)
		{
			IS40_SetJPGSmoothingFactor(smoothing);
		}

		public uint WriteJPG(string fileName, Image img, uint quality, IS4DPIStruct DPIStruct, bool append, uint flags)
		{
			byte[] chanMap1 = null;
			Image pImg = null;
			uint ret;
			// img is replaced by the result of Utils.ConvertTo24Bits before any channel
			// reordering.
			img = Utils.ConvertTo24Bits(img);

			if ( img.PixelFormat == PixelFormat.Format24bppRgb)
			{
				chanMap1 =new byte[3];
				chanMap1 [0] = 2; chanMap1[1] = 1; chanMap1[2] = 0; 
				// The first and third bytes are swapped in place on img before the write,
				// mirroring the swap ReadJPG makes after reading.
				ReorderChannels( img, chanMap1);
			}
			else 
				if(img.PixelFormat == PixelFormat.Format32bppArgb)
			{
				chanMap1 = new byte[4];
				chanMap1 [0] = 2; chanMap1[1] = 1; chanMap1[2] = 0; chanMap1[3] = 3;
				ReorderChannels( img, chanMap1);
			}
			


			pImg = img;
			
			// Lock the bitmap's bits.  
			BitmapData imgData = ((Bitmap)pImg).LockBits(new Rectangle(0, 0, 
											pImg.Width, pImg.Height), 
										 ImageLockMode.ReadOnly, 
										 pImg.PixelFormat); 
			IntPtr imgPointer = imgData.Scan0;
			
			// When append is true the destination is opened in append mode, and the writer is then
			// positioned at offset 0.
			ObjManager Dest = OpenFileDest(fileName, append);
			Seek( Dest, 0, OriginType.AbsolutePosition);
			// The native writer reads rows at the locked bits' own stride.
			uint stride = (uint)imgData.Stride;

			// The bit depth passed comes from the image's pixel format through
			// Utils.GetImageBitsPP.
			ret = IS40_WriteJPG( Dest.objManager, imgPointer, (uint)pImg.Width, (uint)pImg.Height, (uint)Utils.GetImageBitsPP( pImg ), stride, quality, DPIStruct, flags);
			// The destination is closed before the bits are unlocked, once the native write has
			// returned.
			CloseDest( Dest );
			((Bitmap)pImg).UnlockBits(imgData); 
			return ret;
		}

		public Image ReadMetafile(string fileName, uint defWidth, uint defHeight, Color clrBackground, uint flags)
		{
			uint width = 0;
			uint height = 0;
			IntPtr pBuff = IntPtr.Zero;

			// The background colour is passed as its 32-bit ARGB value cast to uint.
			pBuff = IS40_ReadMetafile(fileName, ref width, ref height, defWidth, defHeight, (uint)clrBackground.ToArgb(), flags);
			if (pBuff != IntPtr.Zero)
			{
				Bitmap pImg;
				// Three bytes per pixel padded to a multiple of 4, so a width of 10 gives 30
				// bytes, which becomes 32.
				uint stride = 3*width;
				if (stride % 4 != 0)
					stride += (4 - (stride % 4));
	
				try
				{
					// Copies the rendered rows into a 24bpp bitmap; an exception gives null.
					pImg = CopyToBitmap(pBuff, width, height, stride, PixelFormat.Format24bppRgb);
				}
				catch
				{
					pImg = null;
				}
				return pImg;
			}
			return null;
		}

		public Image ReadMetafileHandle(System.IntPtr Emf, uint defWidth, uint defHeight, Color clrBackground, uint flags)
		{
			uint width = 0;
			uint height = 0;
			IntPtr pBuff = IntPtr.Zero;
			Bitmap pImg = null;
			uint stride = 0;

			// Same as ReadMetafile, but starts from a metafile handle instead of a file name.
			pBuff = IS40_ReadMetafileHandle(Emf, ref width, ref height, defWidth, defHeight, (uint)clrBackground.ToArgb(), flags);
			
			if (pBuff != IntPtr.Zero)
			{
				// Same 24bpp stride rule: 3 times the width, rounded up to a multiple of 4.
				stride = 3*width;
				if (stride % 4 != 0)
					stride += (4 - (stride % 4));

				try
				{
					pImg = CopyToBitmap(pBuff, width, height, stride, PixelFormat.Format24bppRgb);
				}
				catch
				{
					pImg = null;
				}
				return pImg;
			}
			return null;
		}

		public uint WriteRGBToMetafile(string fileName, Image img, MetafileTypeEnum typeFile, uint flags)
		{
			ObjManager dstMan = OpenFileDest(fileName, false);
			Bitmap pImg = (Bitmap)img;
			BitmapData srcData;
			uint ret = 0;
			// The bits are locked in the image's own format, and the lock stride goes to the
			// native writer.
			srcData = pImg.LockBits(new Rectangle(0, 0 , img.Width, img.Height), ImageLockMode.ReadWrite, img.PixelFormat);
			ret =  IS40_WriteRGBToMetafile(dstMan.objManager, srcData.Scan0, (uint)img.Width, (uint)img.Height, (uint)srcData.Stride, (uint)typeFile, flags);
			// The destination is closed before the bits are unlocked, once the native write has
			// returned.
			CloseDest( dstMan );
			pImg.UnlockBits(srcData);
			return ret;
		}

		public bool AlphaBlend8BitGray(Image bottomImg, Image topImg, int xPos, int yPos)
		{
			uint flags = 0;

			// flags becomes 0 when the bottom image is 8 bits per pixel, and 1 for any other
			// depth.
			int bpp = Utils.GetImageBitsPP(bottomImg);
			if (bpp == 8)
				flags = 0;
			else
				flags = 1;
			
			BitmapData SrcTopData, SrcOutData;
			// Both images are locked whole for read and write; xPos and yPos are passed as the top
			// image's offsets.
			SrcOutData = ((Bitmap)bottomImg).LockBits(new Rectangle(0, 0 , bottomImg.Width, bottomImg.Height), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
			SrcTopData = ((Bitmap)topImg).LockBits(new Rectangle(0, 0 , topImg.Width, topImg.Height), ImageLockMode.ReadWrite, topImg.PixelFormat);
			IntPtr srcTop, srcOut;
			uint topStride, outStride;
			
			srcOut = SrcOutData.Scan0;
			srcTop = SrcTopData.Scan0;
			topStride = (uint)SrcTopData.Stride;
			outStride = (uint)SrcOutData.Stride;
			
			Boolean bRet = IS40_AlphaBlend8BitGray(srcOut, (uint)bottomImg.Width, (uint)bottomImg.Height,
							outStride, srcTop, (uint)topImg.Width, (uint)topImg.Height, topStride,
							xPos, yPos, flags);
			((Bitmap)bottomImg).UnlockBits(SrcOutData);
			((Bitmap)topImg).UnlockBits(SrcTopData);
			return bRet;
		}

		public bool AlphaBlendColor(Image img, Image Alpha, Color clrBlend, int xPos, int yPos, uint flags)
		{
			BitmapData imgData, AlphaData;
			imgData = ((Bitmap)img).LockBits(new Rectangle(0, 0 , img.Width, img.Height), ImageLockMode.ReadWrite, img.PixelFormat);
			AlphaData = ((Bitmap)Alpha).LockBits(new Rectangle(0, 0 , Alpha.Width, Alpha.Height), ImageLockMode.ReadWrite, Alpha.PixelFormat);

			// The bytes per pixel of img and the blend colour as a 32-bit ARGB value go with both
			// buffers to native code.
			bool bRet = IS40_AlphaBlendColor(imgData.Scan0, (uint)img.Width, (uint)img.Height,
				(uint)Utils.GetImageBytesPP(img), (uint)imgData.Stride,
				AlphaData.Scan0, (uint)Alpha.Width, (uint)Alpha.Height, (uint)AlphaData.Stride,
				(uint)clrBlend.ToArgb(),
				xPos, yPos,  flags);

			((Bitmap)img).UnlockBits(imgData);
			((Bitmap)Alpha).UnlockBits(AlphaData);
			return bRet;
		}

		public bool AlphaBlend(Image bottomImg, Image topImg, byte[,] alphaMask, int xPos, int yPos)
		{
			uint flags = 0;

			BitmapData SrcTopData, SrcOutData;
			SrcOutData = ((Bitmap)bottomImg).LockBits(new Rectangle(0, 0 , bottomImg.Width, bottomImg.Height), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
			SrcTopData = ((Bitmap)topImg).LockBits(new Rectangle(0, 0 , topImg.Width, topImg.Height), ImageLockMode.ReadWrite, topImg.PixelFormat);
			IntPtr srcTop, srcOut;
			uint topStride, outStride;



			srcOut = SrcOutData.Scan0;
			srcTop = SrcTopData.Scan0;
			topStride = (uint)SrcTopData.Stride;
			outStride = (uint)SrcOutData.Stride;
			
			// The managed two-dimensional alpha mask is passed directly to native code together
			// with both locked buffers.
			Boolean bRet = IS40_AlphaBlendRGB(srcOut, (uint)bottomImg.Width, (uint)bottomImg.Height,
							outStride, srcTop, (uint)topImg.Width, (uint)topImg.Height, topStride,
							alphaMask, xPos, yPos, flags);
			((Bitmap)bottomImg).UnlockBits(SrcOutData);
			((Bitmap)topImg).UnlockBits(SrcTopData);
			return bRet;
			
		}

		public bool AlphaBlend(Image bottomImg, Image topImg, int xPos, int yPos)
		{
			uint flags = 0;
			Boolean bRet;
			BitmapData SrcTopData, SrcOutData;
			SrcOutData = ((Bitmap)bottomImg).LockBits(new Rectangle(0, 0 , bottomImg.Width, bottomImg.Height), ImageLockMode.ReadWrite, bottomImg.PixelFormat);
			SrcTopData = ((Bitmap)topImg).LockBits(new Rectangle(0, 0 , topImg.Width, topImg.Height), ImageLockMode.ReadWrite, topImg.PixelFormat);
			IntPtr srcTop, srcOut;
			uint topStride, outStride;

			srcOut = SrcOutData.Scan0;
			srcTop = SrcTopData.Scan0;
			topStride = (uint)SrcTopData.Stride;
			outStride = (uint)SrcOutData.Stride;
			
			// A 24bpp bottom image takes the RGBA-onto-RGB blend, and every other bottom format
			// takes the RGBA-to-RGBA blend.
			if (bottomImg.PixelFormat == PixelFormat.Format24bppRgb)
				bRet = IS40_AlphaBlendRGBA(srcOut, (uint)bottomImg.Width, (uint)bottomImg.Height,
									outStride, srcTop, (uint)topImg.Width, (uint)topImg.Height, topStride, xPos, yPos, flags);
			else
				bRet = IS40_AlphaBlendRGBAToRGBA(srcOut, (uint)bottomImg.Width, (uint)bottomImg.Height,
									outStride, srcTop, (uint)topImg.Width, (uint)topImg.Height, topStride, xPos, yPos, flags);
			((Bitmap)bottomImg).UnlockBits(SrcOutData);
			((Bitmap)topImg).UnlockBits(SrcTopData);
			return bRet;
		}	
		
	}
}
