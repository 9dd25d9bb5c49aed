using System;
using System.Runtime.InteropServices;

namespace ImgSourceLib
{
	public partial class ImgSource
	{
		/// <summary>
		/// Values are the codes the native library expects, so the numbers matter more than the
		/// declaration order; several are outside the 1..8 range and must not be renumbered.
		/// </summary>
		public enum TIFFCompresion
		{
			noCompresion			= 1,
			CCITTHuffmanRLE			= 2,
			CCITT3fax				= 3,
			CCITT4fax				= 4,
			LZW						= 5,
			CCITTRLE				= 0x8003,
			JPEG					= 7,
			DeflateZIP 				= 8,
			MacintoshPackBits		= 0x8005,
			DeflateZIPDiffID		= 0x80B2,
			PixarZIP				= 0x808D
		}

		/// <summary>
		/// Values are passed through as filter indices, so keep them contiguous from 0 to 18 and
		/// append any new mode after the last one.
		/// </summary>
		public enum ResizeMode
		{
			BoxFilter = 0,
			TriangleFilter = 1,
			HammingFilter = 2,
			GaussianFilter = 3,
			BellFilter = 4,
			BSplineFilter = 5,
			Cubic1Filter = 6,
			Cubic2Filter = 7,
			Lanczos3Filter = 8,
			MitchellFilter = 9,
			SincFilter = 10,
			HermiteFilter = 11,
			HanningFilter = 12,
			CatromFilter = 13,
			AreaAverageFastReductionOnly = 14,
			AreaAverageReductionOnly = 15,
			BilinearInterpolation = 16,
			BicubicInterpolation = 17,
			NearestNeighbor	= 18
		}

		public enum MetafileTypeEnum
		{
			WindowsMetafile	= 0,
			EWindowsMetafile = 1,
			AldusPlaceableMetafile = 2
		}

		public struct ISPSDThumbnailInfo
		{
			public int	colorOrder;
			public int	format;				/* kJpegRGB... */
			public int	width;
			public int	height;
			public int	widthbytes;
			public int	size;
			public int	csize;
			public short	bitspixel;
			public short	planes;
		}

		public struct ISIconStruct
		{
			public uint index;
			public IntPtr hDIBXOR;
			public IntPtr hDIBAND;
			public uint width;
			public uint height;
			public uint bitDepth;
		}

		/// <summary>
		/// Red, Green and Blue are single bits meant to be OR-ed together; the combined members are
		/// just their unions, from 3 to 7.
		/// </summary>
		public enum HistogramStretchMode
		{
			Red				= 1,
			Green			= 2,
			Blue			= 4,
			RG				= Red | Green,
			RB				= Red | Blue,
			BG				= Blue | Green,
			RGB				= Red | Green | Blue,
			/// <summary>
			/// MidPointDivision is a separate bit that can be OR-ed onto a channel mask.
			/// </summary>
			MidPointDivision= 8,
			/// <summary>
			/// This value equals MidPointDivision | Red, so it cannot be told apart from that
			/// combination as a flag; compare it as a whole value.
			/// </summary>
			BitPerPixelIs16     =9
		}

		public enum RetainMode
		{
			Even = 6,
			Odd = 7

		}

		/// <summary>
		/// Sizes run from the smallest level at 1 to the largest at 6; each step up scales the
		/// previous one by four.
		/// </summary>
		public enum PCDDim
		{
			Base16thPart = 1,
			BaseOn4thPart = 2,
			Base = 3,
			Base4Times = 4,
			Base16Times = 5,
			Base64Time = 6
		}

		#region	File Specific Struct

		public struct PAXDIM
		{
			public uint width;
			public uint height;
			public uint bitDepth;
			public RGBQuad[]  pal;	
		};

		public enum RAWQaulity
		{
			Worst = 0,
			Normal = 1,
			Good = 2,
			Best = 3
		}

		public struct TLADIM
		{
			public uint width;
			public uint height;
			public uint bitDepth;
			public uint stripSize;
			public RGBQuad[] pal;	
			public	IS4DPIStruct DPIStruct;
		}

		public struct JPGDIM 
		{
			public uint width;
			public uint height;
			public uint bitDepth;
			public	ColorSpaceType colorSpace;	
			public	uint flags;				
			public	IS4DPIStruct DPIStruct;
		};

		/// <summary>
		/// Values are the second byte of the JPEG application markers, APP1 = 0xE1 through APP14 =
		/// 0xEE.
		/// </summary>
		public enum JPGMarkerType
		{
			JPEG_APP1 = 0xE1,
			JPEG_APP2 = 0xE2,
			JPEG_APP3 = 0xE3,
			JPEG_APP4 = 0xE4,
			JPEG_APP5 = 0xE5,
			JPEG_APP6 = 0xE6,
			JPEG_APP7 = 0xE7,
			JPEG_APP8 = 0xE8,
			JPEG_APP9 = 0xE9,
			JPEG_APP10 = 0xEA,
			JPEG_APP11 = 0xEB,
			JPEG_APP12 = 0xEC,
			JPEG_APP13 = 0xED,
			JPEG_APP14 = 0xEE
		}

		/// <summary>
		/// Each value packs the two-byte PNM magic into an int with the first character in the high
		/// byte. For example, 'P' (80) &lt;&lt; 8 plus '6' (54) gives 20534 for BinPPM.
		/// </summary>
		public enum PNMFileType
		{
			PlainPBM = (((int)('P')) <<8) + ((int)('1')),
			PlainPGM = (((int)('P')) <<8) + ((int)('2')),
			PlainPPM = (((int)('P')) <<8) + ((int)('3')),
			BinPBM = (((int)('P')) <<8) + ((int)('4')),
			BinPGM = (((int)('P')) <<8) + ((int)('5')),
			BinPPM = (((int)('P')) <<8) + ((int)('6'))
		}

		public struct PNMDIM
		{
			public uint width;
			public uint height;
			public uint maxVal;
			public PNMFileType format;
		}

		public struct PSDDIM
		{
			public uint width;
			public uint height;
			public uint bitsPerPixel;
			public uint mode;
			public IS4DPIStruct DPIStruct;
		};

		public struct JP2DIM
		{
			public uint width;
			public uint height;
			public uint	pixelBitDepth;
			public	uint compBitDepth;
		}



		/// <summary>
		/// This enum is excluded from COM visibility, while the other types keep their default
		/// visibility.
		/// </summary>
		[ComVisible( false)]
		public enum JPEG2000SaveOptions
		{
			Defaults = 0, 
			UseRealValuedEncoding = 0x8, 
			WriteAsABareJpeg2000DataStream = 0x10, 
			VerticallyStripeCausalContexts = 0x80, 
			DisallowMulticomponentTransforms = 0x20, 
			EnableLazyCodingMode = 0x40 
		};

		public enum ProgressiveEncodingType
		{
			LayerResolutionComponentPosition = 0, 
			ResolutionLayerComponentPosition = 1, 
			ResolutionComponentPositionLayer = 2, 
			PositionComponentResolutionLayer = 3, 
			ComponentPositionResolutionLayer = 4 
		};
		

		/// <summary>
		/// Values are numeric TIFF tag IDs, so they must match the tag numbers written in the file
		/// rather than follow any order.
		/// </summary>
		public enum TIFFTag
		{
			TIFFTAG_DOTRANGE			= 336,
			TIFFTAG_EXTRASAMPLES		= 338,
			TIFFTAG_XMP_DATA			= 700,
			TIFFTAG_ANNOTATIONS			= 32932,
			TIFFTAG_RICHTIFFIPTC		= 33723,
			TIFFTAG_PHOTOSHOP			= 34377,
			TIFFTAG_ICCPROFILE			= 34675,
			TIFFTAG_ORIENTATION		    = 274,
			TIFFTAG_IMAGEWIDTH			= 256,
			TIFFTAG_IMAGELENGTH		    = 257,
			TIFFTAG_BITSPERSAMPLE		= 258,
			TIFFTAG_COMPRESSION		    = 259,
			TIFFTAG_PHOTOMETRIC		    = 262,
			TIFFTAG_RESOLUTIONUNIT		= 296,
			TIFFTAG_XRESOLUTION		    = 282,
			TIFFTAG_YRESOLUTION		    = 283,
			TIFFTAG_NUMBEROFINKS		= 334,
			TIFFTAG_DOCUMENTNAME		= 269,
			TIFFTAG_IMAGEDESCRIPTION	= 270,
			TIFFTAG_MAKE				= 271,
			TIFFTAG_MODEL				= 272,
			TIFFTAG_ROWSPERSTRIP		= 278,
			TIFFTAG_PAGENAME			= 285,
			TIFFTAG_SOFTWARE			= 305,
			TIFFTAG_DATETIME			= 306,
			TIFFTAG_ARTIST				= 315,
			TIFFTAG_HOSTCOMPUTER		= 316,
			TIFFTAG_INKNAMES			= 333,
			TIFFTAG_TARGETPRINTER		= 337,
			TIFFTAG_TILEWIDTH			= 322,
			TIFFTAG_TILELENGTH			= 323,
			TIFFTAG_INKSET				= 332
		
		}

		/// <summary>
		/// Values are bit flags; 3 is unused, so paethFilter sits on its own bit at 4.
		/// </summary>
		public enum TLAFilter
		{
			NoFilter		=    0,
			horzSubatractive	=    1,
			vertSubatractive 	=    2,
			paethFilter		=    4
		}

		public struct WBMPDim
		{
			public uint width;
			public uint height;
		}

		public enum RAWBitDepth
		{
			RAW24		= 24,
			RAW48		= 48
		}

		public struct RAWDIM
		{
			public uint width;
			public uint height;
			public string make;
			public string model;
			public double isoSpeed;
			public double shutter;
			public double aperture;
			public double focalLens;
		}

		public enum OriginType
		{
			AbsolutePosition	= 0,
			FromCurrent			= 1,
			FromEOF				= 2
		}

		public struct GIFDIM
		{
			public uint width;
			public uint height;
			public uint bitDepth;
			public int backGdIndx;
			public int transIndx;
			public	RGBQuad[] pal;
			public	bool Interlaced;		// True if prog
		}

		/// <summary>
		/// Values follow the TIFF Orientation tag, which ranges from 1 to 8; 0 is not a valid
		/// orientation.
		/// </summary>
		public enum TIFFOrientation
		{
			TopLeft		=	1,
			TopRight	=	2,
			BottomRight	=	3,
			BottomLeft	=	4,
			LeftTop		=	5,
			RightTop	=	6,
			RightBottom	=	7,
			LeftBottom	=	8
		}

		
		public struct TIFFDIM 
		{
			public uint width;
			public uint height;
			public uint bitDepth;
			public RGBQuad[] pal;	
			public	IS4DPIStruct DPIStruct;
		};

		public struct PCXDIM
		{
			public uint width;
			public uint height;
			public uint bitDepth;
			public	IS4DPIStruct DPIStruct;
			public RGBQuad[] pal;	
		};
	

		public struct TGADIM
		{
			public uint width;
			public uint height;
			public uint bitDepth;
			public RGBQuad[] pal;	
			public	IS4DPIStruct DPIStruct;
		}

		public struct PNGDIM
		{
			public uint width;
			public uint height;
			public uint bitDepth;			// Bit Depth
			public uint colorType;			// Color Type
			public uint interlaceType;		// Interlace Type
			public uint transIndex;			// For PLTE only, Indexed
			public uint transRed;			// Red color value of transparent color
			public uint transGreen;			// Green color value of transparent color
			public uint transBlue;			// Blue color value of transparent color
			public uint transGray;			// Gray color value of transparent color
			public RGBQuad[] pal;
			public IS4DPIStruct	DPIStruct;			// DPI
		}

		public struct FPXDIM
		{
			public uint width;
			public uint height;
			public uint tileWidth;
			public uint tileHeight;
		}

		public enum FPXCompression
		{
			NoCompression =	0,
			JPG = 1
		}
		#endregion

		/// <summary>
		/// Values must match the native library's return codes; IS_ERR_OK is 0, and only
		/// IS_ERR_TRIALVERSION is negative.
		/// </summary>
		public enum ErrorEnum
		{
			IS_ERR_TRIALVERSION = -1,			// An imaging manager is run in extension. Limited only to the width of 360 pixels.       
			IS_ERR_OK = 0,
			IS_ERR_MEM = 1,    			// Not enough memory       
			IS_ERR_FILEOPEN = 2,       	// File cannot be opened     
			IS_ERR_FILEREAD = 3,       	// File is not valid or not supported      
			IS_ERR_FILEWRITE = 4,      	// File can not be written      	
			IS_ERR_BADPARAM = 5, 			// Bad parameter       
			IS_ERR_INVALIDBMP = 6,			// The file is not a valid bmp file      
			IS_ERR_BMPRLE = 7,		 	// The bitmap is compressed in RLE. Cannot be loaded.        
			IS_ERR_INVALIDGIFVERSION = 8,	// The gif is not GIF87a or GIF89a       
			IS_ERR_INVALIDJPG = 9,			// The jpg file is not readable       
			IS_ERR_DC = 10,					// Error in DC       
			IS_ERR_DIB = 11,       		// Error in Dib        
			IS_ERR_INVALIDGIF = 12,		// The gif file is not valid       
			IS_ERR_NORESOURCE = 13,		// More resources like disk space are needed       
			IS_ERR_CALLBACKCANCEL = 14,   // Due to cancelation in callback       
			IS_ERR_INVALIDPNG = 15,		// The PNG file is not valid       
			IS_ERR_PNGCREATE = 16,		// Error in creating the png file       
			IS_ERR_INTERNAL = 17,			// Internal error       
			IS_ERR_FONT = 18,				// Font assignment error       
			IS_ERR_INTTIFF = 19,       	// Retained. For backward compatibility.      
			IS_ERR_INVALIDTIFF = 20,		// The tiff file is incorrect. 		
			IS_ERR_NOTIFFLZW = 21,  		// Old LZW compression used in the Tiff

			IS_ERR_INVALIDPCX = 22,		// PCX file is incomplete/corrupted		
			IS_ERR_CREATEBMP = 23,		// Error in creating bmp
			IS_ERR_NOLINES = 24,			// No lines in DIB
			IS_ERR_GETDIB = 25,			// Error in getting DIB
			IS_ERR_NODEVOP = 26,			// No device operation support
			IS_ERR_INVALIDWMF = 27,		// Invalid Windows Meta File
			IS_ERR_DEPTHMISMATCH = 28,	// Error in depth mismatch
			IS_ERR_BITBLT = 29,			// Error in BitBlt
			IS_ERR_BUFTOOSMALL = 30,		// Buffer is too small
			IS_ERR_TOOMANYCOLORS = 31,	// File contains too many colors

			IS_ERR_INVALIDTGA = 32,		// File is an invalid TGA file
			IS_ERR_NOTGATHUMBNAIL = 33,	// No thumbnail in the file

			IS_ERR_RESERVED3 = 34,

			IS_ERR_CREATEDIB = 35,		// Error in creating DIB
			IS_ERR_NOLZW = 36,			// LZW undefined
			IS_ERR_SELECTOBJ = 37,		// Error in selecting a bitmap into DC
			IS_ERR_BADMANAGER = 38,		// Invalid imaging manager

			IS_ERR_OBSOLETE = 39,			// This object/function is not used anymore and obsolete
			IS_ERR_CREATEDIBSECTION = 40,	// Error in creating DIB section

			IS_ERR_SETWINMETAFILEBITS = 41,		// Error in SetWinMetafileBits
			IS_ERR_GETWINMETAFILEBITS = 42,		// Error in GetWinMetafileBits

			IS_ERR_PAXPWD = 43,					// PAX file password not matched
			IS_ERR_INVALIDPAX = 44,				// A corrupt PAX file
			IS_ERR_NOSUPPORT = 45,				// The feature is not available on this platform
			IS_ERR_INVALIDPSD = 46,				// PSD file is corrupt
			IS_ERR_PSDNOTSUPPORTED = 47,		// PSD file version not supported

			IS_ERR_DECRYPT = 48,				// Decryption error
			IS_ERR_ENCRYPT = 49,				// Encryption error

			IS_ERR_COMPRESSION = 50,			// Compression error
			IS_ERR_DECOMPRESSION = 51,			// Decompression error

			IS_ERR_INVALIDTLA = 52,				// File is corrupt
			IS_ERR_INVALIDWBMP = 53,			// A corrupt WBMP file

			IS_ERR_NOTIFFTAG = 54,				// TIFF tag is not available in file
			IS_ERR_NOLOCALSTORAGE =	55,			// memmgt.lib not compiled to use native windows global/local heap functions

			IS_ERR_INVALIDEXIF = 56,			// EXIF file data are corrupt
			IS_ERR_NOEXIFSTRING	= 57,			// No EXIF strings can be found in the file

			IS_ERR_INVALIDIPTC	= 58,			// IPTC data are corrupt
			IS_ERR_NOIPTCTAG =	59,				// No IPTC tags can be found in the file

			IS_ERR_PNGINTERLACED = 60,			// PNG file is interlaced. Due to a limitation of libpng, interlace cannot be handled (cygwin version only)
			IS_ERR_NONCONVEXPOLY =	61,			// Filling cannot be performed with a nonconvex polygon
			IS_ERR_NOXFORMMAP =	62,				// XformFormMap not enabled
			IS_ERR_INVALIDPCD =	63,				// PCD File corrupt

			IS_ERR_PCDINDEX	= 64,				// No index header in PCD Overview
			IS_ERR_NOEXIFTHUMBNAIL =	65,	// No EXIF thumbnail in the bitmpa

			IS_ERR_NOPNGCHUNK	= 66,			// Request PNG chunk cannot be found
			IS_ERR_INVALIDPSRESOURCE = 67,	// Invalid Photoshop resource
			IS_ERR_IMAGETOOSMALLFORFILTER =	68,// Image too small to be filtered in the scaled size requested
			IS_ERR_ZLIBINIT	= 69,				// Error in initializing ZLIB
			IS_ERR_ZLIBCOMP	= 70,			// Error in ZLIB compression
			IS_ERR_NOPROCSUPPORT =	71,		// The feature is not available on this platform (functions not in kernel)
			IS_ERR_NOPSDRESOURCE =	72,			// Requested resource not available
			IS_ERR_TIFFTILESTRIPMISMATCH =	73,	// Mismatch reading tiff of tile/strip type
			IS_ERR_TIFFPLANARMISMATCH	 =	74,	// Image is a planar TIFF
			IS_ERR_NOTILESTRIP	= 75,			// This library needs compiling with tile/strip support
			IS_ERR_BADMARKERTYPE = 76,			// Invalid marker type in marker list
			IS_ERR_INVALIDICO =	  77,			// Invalid icon file
			IS_ERR_INVALIDPNM =	  78,			// Invalid PNM format file
			IS_ERR_ENDOFANIMATION =	79,			// No more animation
			IS_ERR_MISSINGEXIFTAGS = 80,		// Missing exif tags
			IS_ERR_INVALIDGEOTIFF = 81,			// Invalid geotiff tags
			IS_ERR_NOGEOTIFFTAG = 82,			// Tir not geotiff

			/// <summary>
			/// Codes from 1000 upwards are kept apart from the numbered library errors above.
			/// </summary>
			IS_ERR_EXTBASE	= 1000			// Proprietery base error value

		};

		public enum OverlayMode
		{
			BottomToTop		= 0,
			LogicAND		= 1,
			LogicOR			= 2,
			LogicXOR		= 3,
			LogicNOR		= 4,
			LogicNAND		= 5,
			LogicXNOR		= 6
		}

		/// <summary>
		/// Error = 0 is what an unrecognised file maps to, so 0 must never be given to a real
		/// format.
		/// </summary>
		public enum FileType
		{
			Error = 0,
			BMP = 1,
			GIF = 2,
			JPG = 3,
			PNG = 4,
			PCX = 5,
			TIFF = 6,
			WMF = 7,
			EMF = 8,
			PAX = 9,
			PSDPhotoShop = 10,
			TLAEncrypt = 11,
			TLA = 12,
			WBMP = 13,
			TGA = 14,
			PCDIndexOverview = 15,
			PCD = 16,
			JPEG2000 = 17,
			JPEG2000DataStream = 18,
			FlashPix = 19,
			PBM = 20,
			PGM = 21,
			PPM = 22
		}
	}

	/// <summary>
	/// Field order is blue, green, red, then the fourth byte, which is the byte layout of a palette
	/// entry; reordering the fields changes any marshalled layout.
	/// </summary>
	public struct RGBQuad
	{
		public byte			rgbBlue;			// Blue
		public byte			rgbGreen;			// Green
		public byte			rgbRed;				// Red
		public byte			rgbReserverd;			// Aplha

		public RGBQuad( byte  _rgbBlue, byte _rgbGreen, byte  _rgbRed, byte  _rgbReserved) 
		{
			rgbBlue = _rgbBlue;
			rgbGreen = _rgbGreen;
			rgbRed=_rgbRed;
			rgbReserverd= _rgbReserved;
		}

	}
}
