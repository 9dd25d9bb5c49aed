/*
 * Declares the managed entry points the ImgSource class uses to call native code. These cover
 * Win32 memory and GDI cleanup in kernel32 and gdi32, the core _ISource40 imaging library, and the
 * _SAJ2K10, _SAFPX10 and _SARAW22 libraries. Every import is a static extern method, and the
 * runtime binds it by entry-point name on its first call, so a missing DLL or export only surfaces
 * when that method is first used. Image data mostly crosses as raw IntPtr buffers described by
 * width, height, row stride and pixel size. Opaque IntPtr handles returned by one import are
 * passed back into others. Strings go as ANSI copies, blittable arrays are pinned for the call,
 * ref arguments return values by address, and four instance fields at the end hold per-object
 * state.
 */
using System;
using System.Text;
using System.Drawing;
using System.Runtime.InteropServices;

namespace ImgSourceLib
{
    public partial class ImgSource
    {
        /// <summary>
        /// Frees a global memory handle through kernel32. SetLastError=true makes the runtime store
        /// the Win32 error code, so Marshal.GetLastWin32Error is meaningful right after a failing
        /// call. By the Win32 contract, a return of IntPtr.Zero means success and the original
        /// handle coming back means failure. ExactSpelling stops the runtime from also probing
        /// names with an A or W suffix.
        /// </summary>
        [DllImport( "kernel32.dll", EntryPoint="GlobalFree", ExactSpelling=true, CharSet=CharSet.Auto, SetLastError=true, CallingConvention=CallingConvention.StdCall )]
        private static extern IntPtr GlobalFree( IntPtr hMem );

        /// <summary>
        /// Deletes a GDI object, such as the bitmap handle Bitmap.GetHbitmap makes.
        /// </summary>
        [DllImport( "gdi32.dll", EntryPoint="DeleteObject", ExactSpelling=true )]
        private static extern bool DeleteObject( IntPtr hObject );

        /// <summary>
        /// pKey reaches the native side as a null-terminated ANSI copy that the marshaller frees
        /// when the call returns, so that pointer is only valid during the call. No calling
        /// convention is named, so the platform default applies, which is StdCall on 32-bit
        /// Windows.
        /// </summary>
        [DllImport( "_ISource40.dll", EntryPoint="_IS40_Initialize" )]
        private static extern void IS40_Initialize( 
			[MarshalAs( UnmanagedType.LPStr ) ] string pKey
			);

		/// <summary>
		/// Same shape as IS40_Initialize but bound in the separate _SAJ2K10 library. That DLL loads
		/// only when one of its imports is first called, so if it is absent, only calls into it
		/// throw and the _ISource40 imports keep working.
		/// </summary>
		[DllImport("_SAJ2K10.dll",EntryPoint="_SAJ2K_Initialize")]
		private static extern void SAJ2K_Initialize(
			[MarshalAs( UnmanagedType.LPStr ) ] string pKey
			);


		/// <summary>
		/// Key setup for _SARAW22, whose other imports sit at the end of this class. Like the other
		/// two initializers it returns void, so the signature offers no way to see whether the key
		/// was taken.
		/// </summary>
		[DllImport("_SARAW22.dll",EntryPoint="_SARAW_Initialize")]
		private static extern void SARAW_Initialize(
			[MarshalAs( UnmanagedType.LPStr ) ] string pKey
			);

		/// <summary>
		/// Takes no arguments and returns nothing, so whatever it does acts only on state held
		/// inside _ISource40.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Exit" )]
		private static extern void IS40_Exit();

		/// <summary>
		/// Takes a line-reader handle of the kind IS40_InitReadBMPLines returns. The bool return is
		/// marshalled as a 4-byte Win32 BOOL, the P/Invoke default for bool, so any nonzero native
		/// result reads as true.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyReadBMPLines" )]
		private static extern bool IS40_DestroyReadBMPLines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// Releases a writer handle of the kind IS40_InitWriteBMPLines returns. Nothing on the
		/// managed side clears the caller's IntPtr afterwards, so the variable still holds the old
		/// value once the call is done.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyWriteBMPLines" )]
		private static extern bool IS40_DestroyWriteBMPLines( 
			IntPtr hSingle 
			);

        /// <summary>
        /// The dimensions come back through ref parameters, so the caller's variables are
        /// overwritten only by the native side. The DPI struct is a class with sequential layout, so
        /// the native side gets a pointer to the caller's object and fills it in.
        /// </summary>
        [DllImport("_ISource40.dll", EntryPoint="_IS40_GetBMPDims")]
        private static extern bool IS40_GetBMPDims(
            IntPtr hSource,
            ref uint puWidth,
            ref uint puHeight,
            ref uint puBitDepth,
            [In, Out] IS4DPIStruct pDPIStruct,
            uint uFlags
            );

		/// <summary>
		/// pPalColors is in/out through the address of the caller's uint. pal is raw memory the
		/// caller provides, for example from Marshal.AllocHGlobal, and it must be large enough for
		/// every palette entry the native side writes, because no capacity is passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetBMPPalette" )]
		private static extern bool IS40_GetBMPPalette( 
			IntPtr hSource, 
			ref uint pPalColors, 
			IntPtr pal, 
			uint uFlags 
			);

		/// <summary>
		/// pPal is the caller's palette array, passed as the flat buffer that the native side fills.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitReadBMPLines" )]
		private static extern IntPtr IS40_InitReadBMPLines( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight,
			[Out] RGBQuad[]  pPal
			);

		/// <summary>
		/// iHeight is a signed Int32 while uWidth is unsigned, so a negative height can be passed.
		/// pPal carries no direction attribute and therefore uses the default in-only array
		/// marshalling. The DPI object is marked [In], so nothing the native side does to it is
		/// copied back.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitWriteBMPLines" )]
		private static extern IntPtr IS40_InitWriteBMPLines( 
			IntPtr hDest, 
			uint uWidth, 
			Int32 iHeight, 
			uint uBitsPerPixel, 
			uint uColors, 
			RGBQuad[]    pPal, 
			[In] IS4DPIStruct pDPIStruct,
			uint uFlags
			);

		/// <summary>
		/// Returns the decoded image as a native pointer that the marshaller does not touch, so the
		/// memory stays allocated until something releases it. The width and height come back
		/// through the ref arguments. Each row holds at least width × bits / 8 bytes; at 24 bits
		/// and width 100 that is 100 × 24 / 8 = 300.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadBMP" )]
		private static extern IntPtr IS40_ReadBMP( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			uint	uBitsPerPixel, 
			IntPtr  pPal, 
			uint    uFlags 
			);

		/// <summary>
		/// pRow is a byte array, a blittable type, so it is pinned and written in place during the
		/// call without needing [Out]. Only a pointer crosses, not a length, so the array must be
		/// at least one full row long. puRowIndex returns which row was delivered.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadNextBMPLine" )]
		private static extern bool IS40_ReadNextBMPLine( 
			IntPtr hSingle, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pRow, 
			ref uint    puRowIndex 
			);


		/// <summary>
		/// Returns a uint rather than a bool, like the other whole-image writers in this file.
		/// uInRowStride is the byte distance between rows of pImg. For example, if rows are padded
		/// to 4-byte boundaries, a 24-bit image 101 pixels wide has 303 pixel bytes per row and a
		/// stride of 304.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteBMP" )]
		private static extern uint IS40_WriteBMP( 
			IntPtr hDest, 
			IntPtr pImg, 
			uint    uWidth, 
			Int32   iHeight, 
			uint    uBitsPerPixel, 
			uint    uInRowStride, 
			uint    uColors, 
			IntPtr  pPal,
			[In] IS4DPIStruct pDPIStruct,
			uint    uFlags 
			);


		/// <summary>
		/// Sends one row from a pinned byte array. No length goes with it, so the array must hold
		/// the full row for the width and depth the writer was set up with.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteNextBMPLine" )]
		private static extern bool IS40_WriteNextBMPLine( 
			IntPtr hSingle,
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pRow 
			);

				
		/// <summary>
		/// Takes a single buffer and no output pointer, so pRGBA is changed in place. clrBlend is a
		/// packed color passed as a plain 32-bit uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AlphaBlendSolidColor" )]
		private static extern bool IS40_AlphaBlendSolidColor( 
			IntPtr  pRGBA, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uRowStride, 
			uint    clrBlend, 
			uint    uFlags
			);

		/// <summary>
		/// Has the same in-place buffer parameters as IS40_AlphaBlendSolidColor plus a double
		/// fAmount before uFlags. A double is passed by value on the stack, so the order of
		/// parameters here must match the native prototype exactly.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_BlendSolidColor" )]
		private static extern bool IS40_BlendSolidColor( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride,  
			uint    clrBlend,  
			double  fAmount,  
			uint    uFlags 
			);

		/// <summary>
		/// Input and output are separate raw pointers with their own row strides, so the two
		/// buffers may use different row padding. The caller keeps both allocated for the duration
		/// of the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CombineImageChannels" )]
		private static extern bool IS40_CombineImageChannels( 
			IntPtr  pInputPlanes, 
			uint    uWidth,
			uint    uHeight, 
			uint    uBytesPerPixel, 
			uint    uInRowStride,
			IntPtr  pOutput, 
			uint    uOutRowStride,
			uint    uFlags 
			);

		/// <summary>
		/// Mixes marshalling styles: pRGB and pRGBA are raw pointers, while pAlpha is a byte array
		/// pinned for the call. With a 10×10 image and uARowStride of 10, the alpha array needs at
		/// least 10 × 10 = 100 bytes.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CombineRGBAndAToRGBA" )]
		private static extern bool IS40_CombineRGBAndAToRGBA( 
			IntPtr  pRGB, 
			uint    uWidth,  
			uint    uHeight, 
			uint    uRGBRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pAlpha, 
			uint    uARowStride, 
			IntPtr  pRGBA,
			uint    uRGBARowStride, 
			uint    uFillAlpha,
			uint    uFlags 
			);

		/// <summary>
		/// pOrderArray is pinned and only its address crosses, so uOrderArraySize carries its
		/// length. The two must agree, or the native side reads past the array or ignores part of
		/// it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReorderChannels" )]
		private static extern bool IS40_ReorderChannels( 
			IntPtr  pInput,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel, 
			uint    uInRowStride, 
			IntPtr  pOutput,  
			uint    uOutRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pOrderArray, 
			uint    uOrderArraySize 
			);

		/// <summary>
		/// Same signature as IS40_ReorderChannels, bound to its own entry point. The two are told
		/// apart only by which native function they reach, so a caller must pick the one that
		/// matches its data.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReorderChannels16" )]
		private static extern bool IS40_ReorderChannels16( 
			IntPtr  pInput,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel, 
			uint    uInRowStride, 
			IntPtr  pOutput,  
			uint    uOutRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pOrderArray, 
			uint    uOrderArraySize 
			);

		/// <summary>
		/// Takes one buffer and no output pointer, so the conversion happens in place. Rows are
		/// uRowStride bytes apart.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBAToBGRA" )]
		private static extern bool IS40_RGBAToBGRA( 
			IntPtr  pRGBA,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride, 
			uint    uFlags 
			);

		/// <summary>
		/// In place like IS40_RGBAToBGRA, with rows uRowStride bytes apart and three bytes per
		/// pixel implied by the name only.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBToBGR" )]
		private static extern bool IS40_RGBToBGR( 
			IntPtr  pRGB,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride, 
			uint    uFlags 
			);

		/// <summary>
		/// Writes into a separate buffer with its own stride, and that buffer must be larger than
		/// the input: a 10-pixel row needs at least 30 bytes in and 40 bytes out. uFillAlpha is
		/// passed as a full uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBToRGBA" )]
		private static extern bool IS40_RGBToRGBA( 
			IntPtr  pRGB,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  pRGBAOut, 
			uint    uOutRowStride, 
			uint    uFillAlpha 
			);

		/// <summary>
		/// pOutPlanes is a two-dimensional byte array, which the marshaller passes as one row-major
		/// block. Element [i, j] sits at offset i × n + j, where n is the length of the second
		/// dimension, so in a byte[3, 1000] element [1, 0] is at offset 1000. The array is pinned,
		/// so native writes land in it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SplitImage" )]
		private static extern bool IS40_SplitImage( 
			IntPtr  pInput,  
			uint    uWidth, 
			uint    uHeight, 
			uint    uBytesPerPixel, 
			uint    uInRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[,]  pOutPlanes, 
			uint    uOutRowStride, 
			uint    uFlags 
			);

		/// <summary>
		/// iXOffset and iYOffset are signed, so negative shifts can be passed. uBackGround is a
		/// 32-bit value, and the output gets its own pointer and stride.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ShiftImageChannels" )]
		private static extern bool IS40_ShiftImageChannels( 
			IntPtr  pImage, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uBytesPerPixel, 
			uint    uInRowStride, 
			IntPtr  pOutImage, 
			uint    uOutRowStride, 
			Int32   iXOffset, 
			Int32   iYOffset, 
			uint    uBackGround, 
			uint    uFlags 
			);

		/// <summary>
		/// Three raw buffers, each with its own row stride. For a 10-pixel-wide image, the RGBA
		/// rows hold at least 40 bytes, the RGB rows 30 and the alpha rows 10.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SplitRGBAToRGBPlusA" )]
		private static extern bool IS40_SplitRGBAToRGBPlusA( 
			IntPtr  pRGBA, 
			uint    uWidth,  
			uint    uHeight, 
			uint    uRGBARowStride, 
			IntPtr  pRGB, 
			uint    uRGBRowStride, 
			IntPtr  pAlpha, 
			uint    uARowStride, 
			uint    uFlags 
			);

		/// <summary>
		/// pPal is a raw pointer paired with uColors, so at least uColors palette entries must be
		/// readable at that address for the whole call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_8BitToRGB" )]
		private static extern bool IS40_8BitToRGB( 
			IntPtr  p8Bit, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uInRowStride, 
			IntPtr  pRGB, 
			uint    uOutRowStride, 
			uint    uColors, 
			IntPtr  pPal, 
			uint    uFlags 
			);

		/// <summary>
		/// Same parameters as IS40_8BitToRGB, but the output rows need room for four bytes per
		/// pixel: at width 10, at least 40 bytes.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_8BitToRGBA" )]
		private static extern bool IS40_8BitToRGBA( 
			IntPtr  p8Bit, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uInRowStride, 
			IntPtr  pRGBA, 
			uint    uOutRowStride, 
			uint    uColors, 
			IntPtr  pPal, 
			uint    uFlags 
			);

		/// <summary>
		/// Both colors and the tolerance are plain uints, and the answer comes only through the
		/// 4-byte BOOL return.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ColorCompare" )]
		private static extern bool IS40_ColorCompare( 
			uint    x, 
			uint    y,  
			uint    uTolerance 
			);

		/// <summary>
		/// Takes no output buffer, so pRGB is edited in place. uBytesPerPixel and uRowStride
		/// together tell the native side where each pixel starts.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ColorReplaceImage" )]
		private static extern bool IS40_ColorReplaceImage( 
			IntPtr  pRGB, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uBytesPerPixel, 
			uint    uRowStride, 
			uint    clrOld, 
			uint    clrNew, 
			uint    uTolerance, 
			uint    uFlags 
			);

		/// <summary>
		/// Returns the count directly as a uint instead of through a ref argument. Nothing is
		/// written into the image.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CountImageColors" )]
		private static extern uint IS40_CountImageColors( 
			IntPtr  pRGB, 
			uint    uWidth,
			uint    uHeight,
			uint    uBytesPerPixel, 
			uint    uRowStride, 
			uint    uFlags 
			);

		/// <summary>
		/// Returns an opaque handle of the kind that IS40_FindClosestColor and
		/// IS40_DestroyColorMatcher take as hISCM. pPal is a raw pointer with uPalColors entries.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CreateColorMatcher" )]
		private static extern IntPtr IS40_CreateColorMatcher( 
			IntPtr pPal, 
			uint uPalColors 
			);

		/// <summary>
		/// Releases a matcher handle. After this call the IntPtr must not be passed to
		/// IS40_FindClosestColor, because the managed side cannot tell a released handle from a
		/// live one.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyColorMatcher" )]
		private static extern bool IS40_DestroyColorMatcher( 
			IntPtr hISCM 
			);

		/// <summary>
		/// Takes the three components as separate bytes and returns a signed Int32 rather than a
		/// uint, so negative results are representable.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FindClosestColor" )]
		private static extern Int32 IS40_FindClosestColor( 
			IntPtr hISCM, 
			Byte r, 
			Byte g, 
			Byte b 
			);

		/// <summary>
		/// puColors is a pinned Int32 array that receives the results in place. Only a pointer
		/// crosses, so the array must be long enough for every entry the native side writes.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FindColorsUsedIn8BitImage" )]
		private static extern bool IS40_FindColorsUsedIn8BitImage( 
			IntPtr p8Bit, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] Int32[] puColors 
			);

		/// <summary>
		/// uColors goes in by value, while puColorsFound comes back through the address of the
		/// caller's uint, so the two can differ after the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Get8BitPaletteFromRGB" )]
		private static extern bool IS40_Get8BitPaletteFromRGB( 
			IntPtr pImage,  
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			uint uColors, 
			IntPtr pPal, 
			ref uint  puColorsFound,  
			uint uFlags 
			);

		/// <summary>
		/// Returns a uint count directly. pPal is caller memory sized for up to uColors entries.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetFirstNColorsInRGB" )]
        private static extern uint IS40_GetFirstNColorsInRGB( 
			IntPtr pRGB, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride,  
			uint uColors, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// The output is 1-bit, so each row needs at least ceil(width / 8) bytes: 10 pixels need 2
		/// bytes and 16 pixels need 2, but 17 need 3. uMode and uParam are plain uints.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GrayscaleTo1Bit" )]
		private static extern bool IS40_GrayscaleTo1Bit( 
			IntPtr  pImg8, 
			uint    w,  
			uint    h, 
			uint    uInRowStride, 
			IntPtr  pImg1, 
			uint    uOutRowStride, 
			uint    uMode, 
			uint    uParam, 
			uint    uFlags 
			);

		/// <summary>
		/// Input and output are raw pointers, and only one stride, the output's, is passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_HSLToRGB" )]
		private static extern bool IS40_HSLToRGB( 
			IntPtr pInputD,  
			uint uWidth,  
			uint uHeight,  
			uint uOutRowStride, 
			IntPtr pOutput 
			);

		/// <summary>
		/// Converts a single value. The three color bytes are ref parameters, so the results are
		/// written straight into the caller's variables.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_HSLToRGBSingle" )]
		private static extern bool IS40_HSLToRGBSingle( 
			double h,  
			double s,  
			double l,  
			ref byte r,  
			ref byte g,  
			ref byte b 
			);

		/// <summary>
		/// Same signature as IS40_HSLToRGB, bound to its own entry point.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_HSVToRGB" )]
		private static extern bool IS40_HSVToRGB( 
			IntPtr pInputD,  
			uint uWidth,  
			uint uHeight,  
			uint uOutRowStride, 
			IntPtr pOutput 
			);

		/// <summary>
		/// Mirrors IS40_HSLToRGBSingle, with v in the third double's place.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_HSVToRGBSingle" )]
		private static extern bool IS40_HSVToRGBSingle( 
			double h,  
			double s,  
			double v,  
			ref byte r,  
			ref byte g,  
			ref byte b 
			);

		/// <summary>
		/// In place, sized by channels per pixel rather than bytes per pixel as in the 8-bit
		/// variants below.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ImageToGrayScale" )]
		private static extern bool IS40_ImageToGrayScale( 
			IntPtr	pInput,  
			uint	uWidth,  
			uint	uHeight,  
			uint	uChannelsPerPixel,  
			uint	uRowStride,  
			uint	uFlags 
			);

		/// <summary>
		/// Writes a separate single-byte-per-pixel output with its own stride. At width 10, an
		/// output row needs at least 10 bytes, whatever uBytesPerPixel the input has.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ImageToGrayScale8Bit" )]
		private static extern bool IS40_ImageToGrayScale8Bit( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uInRowStride,  
			IntPtr  pOutput,  
			uint    uOutRowStride,  
			uint    uFlags 
			);

		/// <summary>
		/// Has the same parameters as IS40_ImageToGrayScale8Bit plus three doubles before uFlags,
		/// all passed by value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ImageToGrayScale8BitWeighted" )]
		private static extern bool IS40_ImageToGrayScale8BitWeighted( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uInRowStride,  
			IntPtr  pOutput,  
			uint    uOutRowStride,  
			double  rw,  
			double  gw,  
			double  bw,  
			uint    uFlags 
			);

		/// <summary>
		/// In-place counterpart of the weighted 8-bit call, with the same three doubles and no
		/// output buffer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ImageToGrayScaleWeighted" )]
		private static extern bool IS40_ImageToGrayScaleWeighted( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uChannelsPerPixel,  
			uint    uRowStride,  
			double  rw,  
			double  gw,  
			double  bw,  
			uint    uFlags 
			);

		/// <summary>
		/// bPadRows is a bool, which P/Invoke passes as a 4-byte BOOL, so true arrives as 1. At 4
		/// bits per pixel, 10 pixels pack into 5 bytes; at 1 bit, the same 10 pixels need 2.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Pack8BitBuffer" )]
		private static extern bool IS40_Pack8BitBuffer( 
			IntPtr  pInput,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride,  
			IntPtr  pOutput,  
			uint    uBPP, 
			bool    bPadRows, 
			uint    uOutRowStride 
			);

		/// <summary>
		/// bFSDither travels as a 4-byte BOOL, and puColorsUsed comes back through the caller's
		/// uint. pal receives up to uColors palette entries.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_QuantizeRGBATo8Bit" )]
		private static extern bool IS40_QuantizeRGBATo8Bit( 
			IntPtr  pRGBA,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  pOut8, 
			uint    uOutRowStride, 
			uint    uColors, 
			IntPtr  pal, 
			bool    bFSDither, 
			ref uint  puColorsUsed,  
			uint    uFlags 
			);

		/// <summary>
		/// Dithering is chosen by two uints here instead of the BOOL in IS40_QuantizeRGBATo8Bit.
		/// Otherwise the input and output pointers, strides and palette are laid out the same way.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_QuantizeRGBTo8Bit" )]
		private static extern bool IS40_QuantizeRGBTo8Bit( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  p8Bit, 
			uint    uOutRowStride, 
			uint    uColors, 
			IntPtr  pPal, 
			uint    uDitherStyle, 
			uint    uDitherErrorMax, 
			uint    uFlags 
			);

		/// <summary>
		/// No stride parameters are taken. At 2 bytes per output pixel, 10 pixels read 30 bytes and
		/// write 20. The two bools each cross as 4-byte BOOLs.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGB24ToRGB16" )]
		private static extern bool IS40_RGB24ToRGB16( 
			IntPtr  pRGB24,  
			uint    uWidth,  
			uint    uHeight,  
			IntPtr  pRGB16,  
			bool    bX555,  
			bool    bSetHighBitIn555 
			);

		/// <summary>
		/// uK is a uint passed just before uFlags. The output is 1-bit, so its stride follows the
		/// ceil(width / 8) rule.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBTo1Bit" )]
		private static extern bool IS40_RGBTo1Bit( 
			IntPtr  pRGB,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  p1Bit, 
			uint    uOutRowStride, 
			uint    uK, 
			uint    uFlags 
			);

		/// <summary>
		/// Has the same layout as IS40_RGBTo8BitDithered without the two dither values.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBTo8BitBestFit" )]
		private static extern bool IS40_RGBTo8BitBestFit( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  p8Bit, 
			uint    uOutRowStride, 
			uint    uColors, 
			IntPtr  pPal, 
			uint    uFlags 
			);

		/// <summary>
		/// The palette pointer is named pal here rather than pPal. It still has to point at memory
		/// that holds uColors entries.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBTo8BitDithered" )]
		private static extern bool IS40_RGBTo8BitDithered( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  p8Bit, 
			uint    uOutRowStride, 
			uint    uColors, 
			IntPtr pal, 
			uint    uDitherStyle, 
			uint    uDitherErrorMax, 
			uint    uFlags 
			);

		/// <summary>
		/// pOutD is a raw pointer, and no output stride is passed, only the input's.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBToHSL" )]
		private static extern bool IS40_RGBToHSL( 
			IntPtr pInput,  
			uint uWidth,  
			uint uHeight,  
			uint uInRowStride, 
			IntPtr pOutD 
			);

		/// <summary>
		/// The three results are ref doubles written into the caller's variables.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBToHSLSingle" )]
		private static extern bool IS40_RGBToHSLSingle( 
			byte r,  
			byte g,  
			byte b,  
			ref double h,  
			ref double s,  
			ref double l 
			);

		/// <summary>
		/// Same signature as IS40_RGBToHSL.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBToHSV" )]
		private static extern bool IS40_RGBToHSV( 
			IntPtr pInput,  
			uint uWidth,  
			uint uHeight,  
			uint uInRowStride, 
			IntPtr pOutD 
			);

		/// <summary>
		/// Same signature as IS40_RGBToHSLSingle, bound to the HSV entry point.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RGBToHSVSingle" )]
		private static extern bool IS40_RGBToHSVSingle( 
			byte r,  
			byte g,  
			byte b,  
			ref double h,  
			ref double s,  
			ref double v 
			);

		/// <summary>
		/// The two indexes are bytes, so values above 255 cannot be passed. No stride is taken,
		/// unlike most 8-bit calls in this file.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SwapPaletteEntriesIn8Bit" )]
		private static extern bool IS40_SwapPaletteEntriesIn8Bit( 
			IntPtr p8,  
			uint uWidth,  
			uint uHeight,  
			IntPtr pPal,  
			byte idx1,  
			byte idx2 
			);

		/// <summary>
		/// No stride parameters are taken for either buffer. uInBPP is the only description of how
		/// the input is packed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_UnpackBufferTo8Bit" )]
		private static extern bool IS40_UnpackBufferTo8Bit( 
			IntPtr		pInput,  
			uint		uWidth,
			uint		uHeight,  
			uint		uInBPP, 
			IntPtr		pOut8Bit 
			);

		/// <summary>
		/// Draws into a device context. An hDC obtained from Graphics.GetHdc must be returned with
		/// ReleaseHdc before that Graphics is used again. iXPos and iYPos are signed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Draw1Bit" )]
		private static extern bool IS40_Draw1Bit( 
			IntPtr hDC, 
			IntPtr p1Bit,  
			uint uWidth,  
			uint uHeight,  
			uint uRowStride,  
			RGBQuad[]  pPal,  
			Int32 iXPos,  
			Int32 iYPos,  
			IntPtr  hPal 
			);

		/// <summary>
		/// Same parameters as IS40_Draw1Bit, with an 8-bit buffer. pPal uses default array
		/// marshalling, which copies it in for the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Draw8Bit" )]
		private static extern bool IS40_Draw8Bit( 
			IntPtr hDC, 
			IntPtr p8Bit, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			RGBQuad[] pPal, 
			Int32 iXPos, 
			Int32 iYPos, 
			IntPtr hPal 
			);

		/// <summary>
		/// pptCenter is a ref System.Drawing.Point, two 32-bit ints X then Y, 8 bytes, passed by
		/// address. bFill is a 4-byte BOOL.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawEllipseOn1Bit" )]
		private static extern bool IS40_DrawEllipseOn1Bit( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride,  
			uint    uColor, 
			ref Point  pptCenter,    
			uint    uHorizRadius, 
			uint    uVertRadius, 
			bool    bFill, 
			uint    uFlags 
			);

		/// <summary>
		/// fOpacity is a double passed by value. pPal crosses as an LPArray, and uPalColors is the
		/// only count the native side sees for it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawEllipseOnImage" )]
		private static extern bool IS40_DrawEllipseOnImage( 
			IntPtr  pImage,
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uRowStride,  
			uint    uColorSpec, 
			ref Point  pptCenter,    
			uint    uHorizRadius, 
			uint    uVertRadius, 
			bool    bFill,  
			double  fOpacity, 
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[] pPal, 
			uint    uPalColors, 
			uint    uFlags 
			);

		/// <summary>
		/// Takes a GDI bitmap handle. A handle made by Bitmap.GetHbitmap belongs to the caller, who
		/// frees it with DeleteObject, imported above.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawHBITMAP" )]
		private static extern bool IS40_DrawHBITMAP( 
			IntPtr hDC, 
			IntPtr hBmp, 
			Int32 iXPos, 
			Int32 iYPos, 
			uint uOutWidth, 
			uint uOutHeight, 
			IntPtr hPal 
			);

		/// <summary>
		/// Adds a source start point to IS40_DrawHBITMAP's parameters. The source coordinates are
		/// unsigned, while the destination position is signed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawHBITMAPCropped" )]
		private static extern bool IS40_DrawHBITMAPCropped( 
			IntPtr hDC, 
			IntPtr hBmp, 
			Int32 iXPos, 
			Int32 iYPos, 
			uint uSrcXStart, 
			uint uSrcYStart, 
			uint uOutWidth, 
			uint uOutHeight, 
			IntPtr hPal 
			);

		/// <summary>
		/// Both end points go by reference as 8-byte Point structs. The value is the target 1-bit
		/// color.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawLineOn1Bit" )]
		private static extern bool IS40_DrawLineOn1Bit( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride,  
			uint    uColor, 
			ref Point  pptStart,  
			ref Point  pptEnd,  
			uint    uFlags 
			);

		/// <summary>
		/// Like IS40_DrawLineOn1Bit, but for images with uBytesPerPixel bytes per pixel, and the
		/// color is passed as a uColorSpec.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawLineOnImage" )]
		private static extern bool IS40_DrawLineOnImage( 
			IntPtr  pImage,
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uRowStride,  
			uint    uColorSpec, 
			ref Point  pptStart,  
			ref Point  pptEnd,  
			uint    uFlags 
			);

		/// <summary>
		/// Draws a raw RGB buffer. An hPal handle is passed after the signed position.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawRGB" )]
		private static extern bool IS40_DrawRGB( 
			IntPtr hDC, 
			IntPtr pRGB, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			Int32   iXPos, 
			Int32   iYPos, 
			IntPtr hPal 
			);


		/// <summary>
		/// Same order as IS40_DrawRGB, with different parameter names: outDC is the device context
		/// and inWidth and inHeight the size.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawRGBA" )]
		private static extern bool IS40_DrawRGBA( 
			IntPtr outDC,
			IntPtr pRGBA, 
			uint inWidth, 
			uint inHeight, 
			uint uRowStride,  
			Int32 xPos, 
			Int32 yPos, 
			IntPtr  hPal 
			);

		/// <summary>
		/// clrTransparent is a plain uint color value, and the bitmap is passed as a GDI handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawTransparentBitmap" )]
		private static extern bool IS40_DrawTransparentBitmap( 
			IntPtr hDC, 
			IntPtr hBmp, 
			Int32 iXPos, 
			Int32 iYPos, 
			uint clrTransparent 
			);

		/// <summary>
		/// Like IS40_DrawRGB, but with a transparent color in place of the palette handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawTransparentRGB" )]
		private static extern bool IS40_DrawTransparentRGB( 
			IntPtr hDC, 
			IntPtr pRGB, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			Int32 iXPos, 
			Int32 iYPos, 
			uint clrTransparent 
			);

		/// <summary>
		/// Unlike IS40_Draw1Bit, it takes a target width and height and no palette handle. A 100×50
		/// source with uOutWidth 200 and uOutHeight 100 is drawn twice as large on each axis.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_StretchDraw1Bit" )]
		private static extern bool IS40_StretchDraw1Bit( 
			IntPtr  hDC, 
			IntPtr  p1Bit, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uRowStride, 
			RGBQuad[] pPal, 
			Int32   iXPos, 
			Int32   iYPos, 
			uint    uOutWidth, 
			uint    uOutHeight 
			);

		/// <summary>
		/// The 8-bit counterpart of IS40_StretchDraw1Bit, with the same parameter order.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_StretchDraw8Bit" )]
		private static extern bool IS40_StretchDraw8Bit( 
			IntPtr  hDC, 
			IntPtr  p8Bit, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uRowStride,  
			RGBQuad[] pPal,  
			Int32   iXPos, 
			Int32   iYPos, 
			uint    uOutWidth, 
			uint    uOutHeight 
			);

		/// <summary>
		/// Same as IS40_DrawRGB, but the target size is given and no palette handle is passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_StretchDrawRGB" )]
		private static extern bool IS40_StretchDrawRGB( 
			IntPtr hDC, 
			IntPtr pRGB, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			Int32   iXPos, 
			Int32   iYPos, 
			uint    uOutWidth, 
			uint    uOutHeight 
			);

		/// <summary>
		/// Works in place on pImage. fGamma is a double.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AdjustGamma" )]
		private static extern bool IS40_AdjustGamma( 
			IntPtr pImage,  
			uint uWidth,  
			uint uHeight,  
			uint uBytesPerPixel, 
			uint uRowStride, 
			double fGamma,
			uint  uFlags 
			);

		/// <summary>
		/// In place, with two doubles passed by value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AdjustBrightnessContrast" )]
		private static extern bool IS40_AdjustBrightnessContrast( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel, 
			uint    uRowStride, 
			double  fBrightness,  
			double  fContrast,  
			uint    uFlags 
			);

		/// <summary>
		/// pFilter is a double[,] passed as one row-major block. In a 3×5 array, element [1, 2]
		/// sits at index 1 × 5 + 2 = 7. uFilterCols and uFilterRows are the only size information
		/// the native side receives, and k is a plain double.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ApplyConvolutionFilterToImage" )]
		private static extern bool IS40_ApplyConvolutionFilterToImage( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uComponentsPerPixel,  
			uint    uInRowStride,  
			IntPtr  pImageOut,  
			uint    uOutRowStride,  
			uint    uFilterCols,  
			uint    uFilterRows,  
			[MarshalAs( UnmanagedType.LPArray ) ] double[,]  pFilter,  
			double  k,  
			uint    uFlags 
			);

		/// <summary>
		/// Neither pLUT nor pMatrix has a length parameter; only their addresses cross, with the
		/// double[,] laid out row-major. No stride beyond uRowStride is passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ApplyLUTAndCrossoverMatrixToRGB" )]
		private static extern bool IS40_ApplyLUTAndCrossoverMatrixToRGB( 
			IntPtr  pRGB, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]   pLUT, 
			[MarshalAs( UnmanagedType.LPArray ) ] double[,]  pMatrix 
			);

		/// <summary>
		/// pLUTs is a raw pointer, unlike the pinned pLUT array in the crossover call. The caller
		/// therefore builds the tables in memory that stays put for the whole call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ApplyLUTsToImage" )]
		private static extern bool IS40_ApplyLUTsToImage( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uChannelsPerPixel, 
			uint    uRowStride, 
			IntPtr  pLUTs,  
			uint    uFlags 
			);

		/// <summary>
		/// uDoFeedback is a uint rather than a bool. pMatrix is a one-dimensional double array with
		/// no count beside it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ApplyMatrixToImage" )]
		private static extern bool IS40_ApplyMatrixToImage( 
			IntPtr  pImage, 
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uInRowStride,  
			IntPtr  pImageOut, 
			uint    uOutRowStride,  
			uint    uDoFeedback, 
			double  fFeedback, 
			[MarshalAs( UnmanagedType.LPArray ) ] double[]   pMatrix, 
			uint    uFlags 
			);

		/// <summary>
		/// pRect is a ref System.Drawing.Rectangle: four 32-bit ints X, Y, Width and Height, 16
		/// bytes, passed by address. No stride or pixel size is passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ApplyRedEyeFilter" )]
		private static extern bool IS40_ApplyRedEyeFilter( 
			IntPtr  pRGB, 
			uint    uWidth,  
			uint    uHeight,  
			ref Rectangle  pRect, 
			uint    uSatLevel,  
			uint    uColorRange 
			);

		/// <summary>
		/// In place on an RGB buffer, with two thresholds and a mode passed as uints.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AutoBrightnessRGB" )]
		private static extern bool IS40_AutoBrightnessRGB( 
			IntPtr  pRGB,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride, 
			uint    uLowThreshold, 
			uint    uHighThreshold, 
			uint    uMode 
			);

		/// <summary>
		/// Input and output are separate buffers with their own strides. uLevel is a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_BlurImage" )]
		private static extern bool IS40_BlurImage( 
			IntPtr  pImage, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uComponentsPerPixel, 
			uint    uInRowStride, 
			IntPtr  pOut, 
			uint    uOutRowStride, 
			uint    uLevel, 
			uint    uFlags 
			);

		/// <summary>
		/// Both buffers are byte[,] arrays pinned for the call and laid out row-major. A byte[4,
		/// 12] holds row r at offset r × 12, so row 2 starts at 24. The width parameters are in
		/// bytes, not pixels.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CopyBuffer" )]
		private static extern bool IS40_CopyBuffer( 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[,]  pInputBuf, 
			uint  uInWidthBytes,  
			uint  uHeight,  
			uint  uOutWidthBytes, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[,]  pOutputBuf 
			);

		/// <summary>
		/// Reads an image and writes a separate mask, each with its own stride. clrMatch,
		/// uTolerance and uOutputLevel are all uints.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Create8BitMaskFromColor" )]
		private static extern bool IS40_Create8BitMaskFromColor( 
			IntPtr pRGB, 
			uint uWidth, 
			uint uHeight, 
			uint uBytesPerPixel, 
			uint uInRowStride,  
			IntPtr pMask, 
			uint uOutRowStride,  
			uint clrMatch, 
			uint uTolerance  , 
			uint uOutputLevel, 
			uint uFlags 
			);

		/// <summary>
		/// pCropRect crosses by address as a 16-byte Rectangle. With 1-bit output, a crop 20 pixels
		/// wide needs rows of at least 3 bytes.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Crop1Bit" )]
		private static extern bool IS40_Crop1Bit( 
			IntPtr  pIn,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  pOut, 
			uint    uOutRowStride, 
			ref Rectangle  pCropRect 
			);

		/// <summary>
		/// uBytesPerPixel comes last here, after the rectangle, whereas most calls put it right
		/// after the height. A crop 50 pixels wide at 3 bytes per pixel fills 150 bytes of each
		/// output row.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CropImage" )]
		private static extern bool IS40_CropImage( 
			IntPtr  pIn, 
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  pOut, 
			uint    uOutRowStride, 
			ref Rectangle  pCropRect,  
			uint    uBytesPerPixel 
			);

		/// <summary>
		/// In place, with no output buffer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Deinterlace" )]
		private static extern bool IS40_Deinterlace( 
			IntPtr pImage,  
			uint uWidth,  
			uint uHeight,  
			uint uBytesPerPixel, 
			uint uRowStride,  
			uint uFlags 
			);

		/// <summary>
		/// Has an output pointer but, unlike most two-buffer calls here, no output stride.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DeinterlaceCollapse" )]
		private static extern bool IS40_DeinterlaceCollapse( 
			IntPtr  pMem, 
			uint    uWidth, 
			uint    uHeight,  
			uint    uBytesPerPixel, 
			uint    uRowStride,  
			IntPtr  pOut, 
			uint    uFlags 
			);

		/// <summary>
		/// In place on pImage.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DespeckleImage" )]
		private static extern bool IS40_DespeckleImage( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel, 
			uint    uRowStride, 
			uint    uFlags 
			);

		/// <summary>
		/// Both strings are ANSI copies, so characters outside the system code page are replaced
		/// before the native side sees them. pTextRect is passed by address, so the native side can
		/// read it and write it back. textColor comes after uFlags.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawSmoothTextOnRGB" )]
		private static extern bool IS40_DrawSmoothTextOnRGB( 
			IntPtr  pRGB,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pText, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pFontName, 
			uint    uFontHeight, 
			uint    uSmoothingFactor, 
			ref Rectangle  pTextRect,  
			uint    uDrawFlags, 
			uint    uFlags,  
			uint    textColor 
			);
            
		/// <summary>
		/// The native ANSI LOGFONT that the *2 text functions read; Font.ToLogFont fills it. Being a
		/// class, it is passed by value and the native side gets a pointer to it.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Ansi)]
		public class LOGFONT
		{
			/// <summary>
			/// Five 32-bit ints totalling 20 bytes. With Sequential layout, the field order here is
			/// the order of bytes in memory, so reordering fields would shift every later field.
			/// </summary>
			public int lfHeight, lfWidth, lfEscapement, lfOrientation, lfWeight;
			/// <summary>
			/// Eight single bytes that follow the ints and take the offset from 20 to 28.
			/// </summary>
			public byte lfItalic, lfUnderline, lfStrikeOut, lfCharSet, lfOutPrecision, lfClipPrecision, lfQuality, lfPitchAndFamily;
			/// <summary>
			/// ByValTStr with SizeConst 32 embeds the name inline as 32 ANSI bytes, so the class
			/// marshals to 20 + 8 + 32 = 60 bytes. A longer face name is cut to 31 characters plus
			/// the terminator.
			/// </summary>
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst=32)]
			public string lfFaceName;
		}

		/// <summary>
		/// Replaces the font name and height of IS40_DrawSmoothTextOnRGB with a LOGFONT, so the
		/// weight, italic and other fields also reach the native side. [In] means nothing is copied
		/// back into the object.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawSmoothTextOnRGB2" )]
		private static extern bool IS40_DrawSmoothTextOnRGB2( 
			IntPtr  pRGB,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pText, 
			[In] LOGFONT  pLogFont, 
			uint    uSmoothingFactor, 
			ref Rectangle  pTextRect,  
			uint    uDrawFlags, 
			uint    uFlags,  
			uint    textColor 
			);
        
		/// <summary>
		/// Same parameters as IS40_DrawSmoothTextOnRGB, bound to the RGBA entry point. The buffer
		/// parameter keeps the name pRGB.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DrawSmoothTextOnRGBA" )]
		private static extern bool IS40_DrawSmoothTextOnRGBA( 
			IntPtr  pRGB,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pText, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pFontName, 
			uint    uFontHeight, 
			uint    uSmoothingFactor, 
			ref Rectangle  pTextRect,  
			uint    uDrawFlags, 
			uint    uFlags,  
			uint    textColor 
			);
        
        
		/// <summary>
		/// The LOGFONT form of IS40_DrawSmoothTextOnRGBA, with the same parameter order after the
		/// font.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DrawSmoothTextOnRGBA2")]
		private static extern bool IS40_DrawSmoothTextOnRGBA2(
			IntPtr  pRGB,
			uint    uWidth,
			uint    uHeight,
			uint    uRowStride,
			[MarshalAs( UnmanagedType.LPStr ) ] string  pText,
			[In] LOGFONT  pLogFont,
			uint    uSmoothingFactor,
			ref Rectangle  pTextRect,
			uint    uDrawFlags,
			uint    uFlags,
		    uint    textColor
			);

		/// <summary>
		/// Unlike the smooth-text calls, it takes no smoothing factor. The last uint, uTextBit, is
		/// the value drawn into the 1-bit buffer.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DrawTextOn1Bit")]
		private static extern bool IS40_DrawTextOn1Bit(
			IntPtr p1Bit,
			uint width,
			uint height,
			uint uRowStride,
			[MarshalAs( UnmanagedType.LPStr ) ] string  drawText,
			[MarshalAs( UnmanagedType.LPStr ) ] string  fontName,
			uint uFontPixels,
			ref Rectangle pTextRect,
			uint uDrawFlags,
			uint uFlags,
			uint uTextBit
			);

		/// <summary>
		/// The LOGFONT replaces fontName and uFontPixels; the rest matches IS40_DrawTextOn1Bit.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DrawTextOn1Bit2")]
		private static extern bool IS40_DrawTextOn1Bit2(
			IntPtr p1Bit,
			uint width,
			uint height,
			uint uRowStride,
			[MarshalAs( UnmanagedType.LPStr ) ] string  drawText,
			[In] LOGFONT pLogFont,
			ref Rectangle pTextRect,
			uint uDrawFlags,
			uint uFlags,
			uint uTextBit
			);

		/// <summary>
		/// The palette crosses as an LPArray with uPalColors as its only count. uTextColorIndex
		/// comes before it.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DrawTextOn8Bit")]
		private static extern bool IS40_DrawTextOn8Bit(
			IntPtr p8Bit,
			uint width,
			uint height,
			uint uRowStride,
			[MarshalAs( UnmanagedType.LPStr ) ] string  drawText,
			[MarshalAs( UnmanagedType.LPStr ) ] string  fontName,
			uint uFontPixels,
			ref Rectangle pTextRect,
			uint uDrawFlags,
			uint uFlags,
			uint uTextColorIndex,
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[]   pPal,
			uint uPalColors
			);

		/// <summary>
		/// The LOGFONT form of IS40_DrawTextOn8Bit.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DrawTextOn8Bit2")]
		private static extern bool IS40_DrawTextOn8Bit2(
			IntPtr p8Bit,
			uint width,
			uint height,
			uint uRowStride,
			[MarshalAs( UnmanagedType.LPStr ) ] string  drawText,
			[In] LOGFONT pLogFont,
			ref Rectangle pTextRect,
			uint uDrawFlags,
			uint uFlags,
			uint uTextColorIndex,
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[]   pPal,
			uint uPalColors
			);

		/// <summary>
		/// clrText is a packed uint color passed last.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DrawTextOnRGB")]
		private static extern bool IS40_DrawTextOnRGB(
			IntPtr pRGB, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pText, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pFontName, 
			uint uFontPixels, 
			ref Rectangle pTextRect, 
			uint uDrawFlags, 
			uint uFlags, 
			uint clrText
			);
        
		/// <summary>
		/// The rectangle parameter is named textRect here but is passed by address, like pTextRect
		/// in the other calls.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DrawTextOnRGB2")]
		private static extern bool IS40_DrawTextOnRGB2(
			IntPtr pRGB, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pText, 
			[In] LOGFONT   pLogFont, 
			ref Rectangle textRect, 
			uint uDrawFlags, 
			uint uFlags, 
			uint clrText
			);

		/// <summary>
		/// Same parameters as IS40_DrawTextOnRGB, for an RGBA buffer.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DrawTextOnRGBA")]
		private static extern bool IS40_DrawTextOnRGBA( 
			IntPtr	pRGBA, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pText, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pFontName, 
			uint uFontPixels, 
			ref Rectangle pTextRect, 
			uint uDrawFlags, 
			uint uFlags, 
			uint clrText 
			);

		/// <summary>
		/// The LOGFONT form of IS40_DrawTextOnRGBA.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DrawTextOnRGBA2")]
		private static extern bool IS40_DrawTextOnRGBA2( 
			IntPtr	pRGBA, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pText, 
			[In] LOGFONT	pLogFont, 
			ref Rectangle textRect, 
			uint uDrawFlags, 
			uint uFlags, 
			uint clrText 
			);


		/// <summary>
		/// Takes four buffers, each with its own stride: a bump map, a texture, an output and a
		/// mask. The two angles are doubles passed by value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EmbossRGB" )]
		private static extern bool IS40_EmbossRGB( 
			IntPtr  pInBump8,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBumpRowStride, 
			double  azimuth, 
			double  elevation, 
			uint    uWidth45, 
			IntPtr  texture, 
			uint    uTextureRowStride, 
			IntPtr  pOutRGB, 
			uint    uOutRowStride, 
			IntPtr  pMask8, 
			uint    uMaskRowStride, 
			uint    uFlags 
			);

		/// <summary>
		/// pFillRect crosses as a 16-byte Rectangle by address. The fill color is a uint
		/// uColorSpec.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FillSolidRect" )]
		private static extern bool IS40_FillSolidRect( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uRowStride, 
			ref Rectangle  pFillRect,  
			uint    uColorSpec, 
			uint    uFlags 
			);

		/// <summary>
		/// The 1-bit form takes no pixel size. uIdxFill is the bit value written.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FillSolidRect1Bit" )]
		private static extern bool IS40_FillSolidRect1Bit( 
			IntPtr  p1Bit,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uRowStride, 
			ref Rectangle  pFillRect, 
			uint    uIdxFill 
			);

		/// <summary>
		/// Same parameters as IS40_FillSolidRect, bound to the single-channel entry point.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FillSolidRectSingleChannel" )]
		private static extern bool IS40_FillSolidRectSingleChannel( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uRowStride, 
			ref Rectangle  pFillRect,  
			uint    uColorSpec, 
			uint    uFlags 
			);

		/// <summary>
		/// fOpacity is a double passed before uFlags. The rectangle goes by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FillTransparentRectOnImage" )]
		private static extern bool IS40_FillTransparentRectOnImage( 
			IntPtr  pImage, 
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel, 
			uint    uRowStride, 
			ref Rectangle  pFillRect, 
			uint    clrBlend, 
			double  fOpacity, 
			uint    uFlags 
			);

		/// <summary>
		/// Three raw buffers with no strides at all, followed by three doubles.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FindNormalizedDifference" )]
		private static extern bool IS40_FindNormalizedDifference( 
			IntPtr  p1,  
			IntPtr  p2,  
			IntPtr  pOutput,
			uint    uWidth,  
			uint    uHeight,  
			double  dMin,  
			double  dMax,  
			double  dThreshold 
			);

		/// <summary>
		/// In place on a 1-bit buffer, with no flags parameter.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FlipHorizontal1Bit" )]
		private static extern bool IS40_FlipHorizontal1Bit( 
			IntPtr  pImg, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uRowStride 
			);

		/// <summary>
		/// pptStart is an 8-byte Point passed by address. Fill mode and tolerance are uints.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FloodFillImage" )]
		private static extern bool IS40_FloodFillImage( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uRowStride, 
			ref Point  pptStart,  
			uint    clrFill,  
			uint    uFillMode, 
			uint    uTolerance,  
			uint    uFlags 
			);

		/// <summary>
		/// Input and output are separate. fSigma is a double.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GaussianBlurImage" )]
		private static extern bool IS40_GaussianBlurImage( 
			IntPtr  pInput,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uComponentsPerPixel,  
			uint    uInRowStride, 
			IntPtr  pOutput,  
			uint    uOutRowStride, 
			double  fSigma, 
			uint    uFlags 
			);

		/// <summary>
		/// pPal is a ref to a single RGBQuad, not an array, so only one element's address is
		/// passed. pImageRect also goes by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetBorder" )]
		private static extern bool IS40_GetBorder( 
			IntPtr pImg,  
			uint uWidth,  
			uint uHeight,  
			uint uBitsPerPixel, 
			uint uRowStride, 
			ref RGBQuad pPal,  
			uint uTolerance, 
			uint uColorSpec, 
			ref Rectangle  pImageRect,  
			uint uFlags 
			);

		/// <summary>
		/// pptCenter goes by address, and the mask output has its own stride.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetColorMatchMaskFromImage" )]
		private static extern bool IS40_GetColorMatchMaskFromImage( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uInRowStride, 
			IntPtr  p8BitMask,  
			uint    uOutRowStride, 
			ref Point  pptCenter,  
			uint    clr, 
			uint    uFillMode, 
			uint    uClrTolerance, 
			uint    uFlags 
			);


		/// <summary>
		/// pInPoints has no attributes and uses default in-only array marshalling. phOutPoints is a
		/// ref Point[], so the native side receives a pointer to an array pointer rather than a
		/// pointer to the points.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetConvexHull" )]
		private static extern bool IS40_GetConvexHull( 
			Point[] pInPoints, 
			uint uNumInPoints, 
			ref Point[]  phOutPoints,  
			ref uint  puNumHullPoints 
			);

		/// <summary>
		/// pInPoints is a row-major double[,]: with one row per point, [i, 0] and [i, 1] sit at
		/// indexes 2i and 2i + 1. The three ref IntPtr outputs receive native addresses, and
		/// puNumRows receives their length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPolygonScanlineArray" )]
		private static extern bool IS40_GetPolygonScanlineArray( 
			[MarshalAs( UnmanagedType.LPArray ) ] double[,]  pInPoints, 
			uint    uNumInPoints, 
			ref IntPtr    puRowArray,  
			ref IntPtr    puDoubleLeftXArray, 
			ref IntPtr    puDoubleRightXArray, 
			ref uint    puNumRows, 
			uint uFlags 
			);

		/// <summary>
		/// Measures text without an image buffer. pWidth and pHeight come back through the caller's
		/// uints, and the rectangle goes by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTextLineSize" )]
		private static extern bool IS40_GetTextLineSize( 
			[MarshalAs( UnmanagedType.LPStr ) ] string  drawText,  
			[MarshalAs( UnmanagedType.LPStr ) ] string  fontName,  
			uint    fontPixels, 
			ref Rectangle  pTextRect,  
			uint    uDrawFlags, 
			uint    uFlags, 
			ref uint  pWidth,  
			ref uint  pHeight 
			);

		/// <summary>
		/// The LOGFONT form of IS40_GetTextLineSize.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTextLineSize2" )]
		private static extern bool IS40_GetTextLineSize2( 
			[MarshalAs( UnmanagedType.LPStr ) ] string  drawText,  
			[In] LOGFONT pLogFont, 
			ref Rectangle  pTextRect,  
			uint    uDrawFlags, 
			uint    uFlags, 
			ref uint  pWidth,  
			ref uint  pHeight 
			);


		/// <summary>
		/// In place, sized by components per pixel.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_HorizontalFlipImage" )]
		private static extern bool IS40_HorizontalFlipImage( 
			IntPtr pImg,  
			uint uWidth,  
			uint uHeight,  
			uint uComponentsPerPixel, 
			uint uRowStride, 
			uint uFlags 
			);

		/// <summary>
		/// No stride is passed for the mask. fFadeWidthRatio is a double.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_MakeRectFadeMask" )]
		private static extern bool IS40_MakeRectFadeMask( 
			IntPtr  p8BitMask, 
			uint    uWidth, 
			uint    uHeight,  
			double  fFadeWidthRatio 
			);

		/// <summary>
		/// Input and output are separate buffers, each with its own stride.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_MedianFilterImage" )]
		private static extern bool IS40_MedianFilterImage( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uComponentsPerPixel,  
			uint    uInRowStride, 
			IntPtr  pOut, 
			uint    uOutRowStride,  
			uint    uFlags 
			);

		/// <summary>
		/// In place. The single double after the stride is the only tuning value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ModifyImageSaturation" )]
		private static extern bool IS40_ModifyImageSaturation( 
			IntPtr  pInput,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel, 
			uint    uRowStride, 
			double  S 
			);

		/// <summary>
		/// mask is an Int32[,] laid out row-major, so in a [3, 3] mask the centre element [1, 1]
		/// sits at index 4. The Int32 after it is signed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_MorphoDilationGray" )]
		private static extern bool IS40_MorphoDilationGray( 
			IntPtr  pInGray,  
			uint    w,  
			uint    h,  
			uint    uInRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] Int32[,]   mask, 
			Int32 N, 
			IntPtr  pOutGray, 
			uint    uOutRowStride 
			);

		/// <summary>
		/// Same parameters as IS40_MorphoDilationGray, bound to the erosion entry point.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_MorphoErosionGray" )]
		private static extern bool IS40_MorphoErosionGray( 
			IntPtr  pInGray,  
			uint    w,  
			uint    h,  
			uint    uInRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] Int32[,]   mask, 
			Int32   N, 
			IntPtr  pOutGray, 
			uint    uOutRowStride 
			);

		/// <summary>
		/// One stride is shared by both inputs and the output, so all three buffers must use the
		/// same row layout.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_NormalizedDifferenceImage" )]
		private static extern bool IS40_NormalizedDifferenceImage( 
			IntPtr pImage1, 
			IntPtr pImage2, 
			uint uWidth, 
			uint uHeight, 
			uint uBytesPerPixel, 
			uint uRowStride,
			IntPtr pImageOut, 
			uint uFlags 
			);

		/// <summary>
		/// pPoints is a pinned Point array with uNumPoints as its count. The over-image has its own
		/// width, height and stride, so it can differ in size from the target.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_PolygonFillImage" )]
		private static extern bool IS40_PolygonFillImage( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uInRowStride,  
			[MarshalAs( UnmanagedType.LPArray ) ] Point[] pPoints, 
			uint    uNumPoints, 
			IntPtr  pOverImage, 
			uint    uOverW, 
			uint    uOverH,  
			uint    uOverRowStride, 
			uint    uClrSpec, 
			double  fOpacity, 
			IntPtr pPal,
			uint      uPalColors,
			uint    uFlags 
			);

		/// <summary>
		/// Point[] with default in-only marshalling. uPoints is the only count.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_PolygonIsConvex" )]
		private static extern bool IS40_PolygonIsConvex( 
			Point[] pPoints,
			uint uPoints 
			);

		/// <summary>
		/// Eight Points go by reference: four for the input corners and four for the output, named
		/// by corner 00, 10, 11 and 01. The input and output sizes and strides are independent.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_PolygonWarpImage" )]
		private static extern bool IS40_PolygonWarpImage( 
			IntPtr pInput, 
			uint uInWidth, 
			uint uInHeight, 
			uint uInRowStride, 
			IntPtr pOutput, 
			uint uOutWidth, 
			uint uOutHeight, 
			uint uOutRowStride, 
			ref Point pIn00, 
			ref Point pIn10, 
			ref Point pIn11, 
			ref Point pIn01, 
			ref Point pOut00, 
			ref Point pOut10, 
			ref Point pOut11, 
			ref Point pOut01, 
			uint uBitsPerPixel, 
			IntPtr pPal,
			uint uPalColors,
			uint uFlags 
			);

		/// <summary>
		/// pal is an RGBQuad array with uNumColors as its count. The two Points go by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_PushImage" )]
		private static extern bool IS40_PushImage( 
			IntPtr	pInBuf, 
			uint uWidth, 
			uint uHeight, 
			uint uBytesPerPixel, 
			uint uRowStride, 
			IntPtr	pOutBuf,
			RGBQuad[]	pal, 
			uint	uNumColors,
			ref Point	pptFrom, 
			ref Point	pptTo,
			uint	uFlags
			);

		/// <summary>
		/// No handle is passed, so the value is held inside _ISource40 rather than in any object
		/// here.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetTextTransparency" )]
		private static extern void IS40_SetTextTransparency( double fTransparency );

		/// <summary>
		/// Input and output are separate buffers, and uLevel is a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SharpenImage" )]
		private static extern bool IS40_SharpenImage( 
			IntPtr  pImage, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uComponentsPerPixel, 
			uint    uInRowStride, 
			IntPtr  pOut, 
			uint    uOutRowStride, 
			uint    uLevel, 
			uint    uFlags 
			);

		/// <summary>
		/// uThreshold is a uint, while the amount and sigma are doubles, in that order.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_UnsharpMaskImage" )]
		private static extern bool IS40_UnsharpMaskImage( 
			IntPtr  pInput,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uComponentsPerPixel,  
			uint    uInRowStride, 
			IntPtr  pOutput,  
			uint    uOutRowStride, 
			uint    uThreshold, 
			double  fAmount,  
			double  fSigma, 
			uint    uFlags 
			);

		/// <summary>
		/// Takes only a stride and a height, with no width, and works in place.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_VerticalFlipImage" )]
		private static extern bool IS40_VerticalFlipImage( 
			IntPtr pBuffer, 
			uint uRowStride, 
			uint uHeight 
			);

		/// <summary>
		/// Both handles come from the EXIF create calls below: a writer first, then a reader.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFCopyTagsToWriter" )]
		private static extern bool IS40_EXIFCopyTagsToWriter( 
			IntPtr hEXIFWriter,  
			IntPtr hEXIFReader,  
			uint uFlags 
			);

		/// <summary>
		/// Returns an opaque reader handle of the kind the EXIF get calls take as hEXIFReader.
		/// uFrameIdx picks a frame of the source.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFCreateReader" )]
		private static extern IntPtr IS40_EXIFCreateReader( 
			IntPtr hSource,  
			uint uFrameIdx,  
			uint uFlags 
			);

		/// <summary>
		/// pData is pinned only for the duration of this call, and uDataLen gives its length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFCreateReaderFromByteArray" )]
		private static extern IntPtr IS40_EXIFCreateReaderFromByteArray( 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pData, 
			uint uDataLen,  
			uint uFlags 
			);

		/// <summary>
		/// Returns an opaque writer handle of the kind IS40_EXIFWriterAddTag and IS40_EXIFWriteTags
		/// take.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFCreateWriter" )]
		private static extern IntPtr IS40_EXIFCreateWriter( 
			uint uFlags 
			);

		/// <summary>
		/// Releases a reader handle. The IntPtr is not cleared on the managed side.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFDestroyReader" )]
		private static extern bool IS40_EXIFDestroyReader( 
			IntPtr hEXIFReader 
			);

		/// <summary>
		/// Unlike the reader's destroy call, it also takes a flags value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFDestroyWriter" )]
		private static extern bool IS40_EXIFDestroyWriter( 
			IntPtr hEXIFWriter,  
			uint uFlags 
			);

		/// <summary>
		/// phString receives a native address and puLen a length. The marshaller copies nothing
		/// behind the pointer, so reading it takes Marshal.PtrToStringAnsi or Marshal.Copy.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFGetString" )]
		private static extern bool IS40_EXIFGetString( 
			IntPtr  hEXIFReader,  
			uint    uTag,  
			uint    uFlags, 
			ref IntPtr  phString,  
			ref uint  puLen 
			);

		/// <summary>
		/// puTagType, phData and puLen all come back by address. The data behind phData is native
		/// memory.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFGetTagData" )]
		private static extern bool IS40_EXIFGetTagData( 
			IntPtr  hEXIFReader, 
			uint    uTag, 
			uint    uFlags, 
			ref uint  puTagType,  
			ref IntPtr  phData,  
			ref uint  puLen 
			);

		/// <summary>
		/// Returns the tag list the same way IS40_EXIFGetString returns a string: a native pointer
		/// plus a length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFGetTagList" )]
		private static extern bool IS40_EXIFGetTagList( 
			IntPtr  hEXIFReader, 
			ref IntPtr  phString,  
			ref uint  puLen,  
			uint    uFlags 
			);

		/// <summary>
		/// puPos and puIFDPos are ref Int32 despite the pu prefix, so they can hold signed values.
		/// puOutFlags is unsigned.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFGetTagPos" )]
		private static extern bool IS40_EXIFGetTagPos( 
			IntPtr  hEXIFReader,  
			uint    uTag,  
			uint    uFlags, 
			ref Int32   puPos,  
			ref Int32   puIFDPos, 
			ref uint    puOutFlags 
			);

		/// <summary>
		/// phData is passed by value as IntPtr, not by ref, so the native side gets the caller's
		/// address and nothing is written back into the managed variable. puDataLen is in/out.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFGetThumbnail" )]
		private static extern bool IS40_EXIFGetThumbnail( 
			IntPtr  hEXIFReader,  
			IntPtr  phData, 
			ref uint  puDataLen 
			);

		/// <summary>
		/// Same pattern as IS40_EXIFGetThumbnail: a by-value IntPtr and a ref length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFGetUserComment" )]
		private static extern bool IS40_EXIFGetUserComment( 
			IntPtr hEXIFReader,  
			IntPtr phData,  
			ref uint puDataLen 
			);

		/// <summary>
		/// The thumbnail bytes are pinned for the call, and uDataLen is their count.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFSetThumbnailInWriter" )]
		private static extern bool IS40_EXIFSetThumbnailInWriter( 
			IntPtr  hEXIFWriter, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pThumbnailData, 
			uint    uDataLen, 
			uint    uFlags 
			);

		/// <summary>
		/// pData is raw memory holding uDataCount items. The bytes that takes depend on uTagType.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFWriterAddTag" )]
		private static extern bool IS40_EXIFWriterAddTag( 
			IntPtr hEXIFWriter,  
			uint uTagID,  
			uint uTagType,  
			uint uDataCount,  
			IntPtr pData,  
			uint uIFD,  
			uint uFlags 
			);

		/// <summary>
		/// phData is by value and puDataLen is in/out.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EXIFWriteTags" )]
		private static extern bool IS40_EXIFWriteTags( 
			IntPtr    hEXIFWriter,  
			IntPtr    phData,
			ref uint  puDataLen,  
			uint      uFlags 
			);

		/// <summary>
		/// Returns a native pointer and a length through its ref arguments. The data behind the
		/// pointer is not copied by the marshaller.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetErrorList" )]
		private static extern void IS40_GetErrorList( 
			ref IntPtr  hOutData, 
			ref uint  puLen,  
			uint    uFlags 
			);

		/// <summary>
		/// Returns an IntPtr. The plug-in libraries' SetImgSourceHooks imports each take an IntPtr
		/// parameter.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetExtHook" )]
		private static extern IntPtr IS40_GetExtHook( 
			uint uFlags 
			);
		
		/// <summary>
		/// The StringBuilder's Capacity sets the size of the buffer the marshaller hands to the
		/// native side, so it must be set large enough before the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetImgSourceVersion" )]
		private static extern void IS40_GetImgSourceVersion(
			[MarshalAs( UnmanagedType.LPStr )] StringBuilder buf
			);

		
		/// <summary>
		/// Distinct from the Win32 last error. None of the _ISource40 imports sets SetLastError, so
		/// Marshal.GetLastWin32Error tells nothing about them.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetLastError" )]
		private static extern uint IS40_GetLastError();

		/// <summary>
		/// Takes nothing and returns a 4-byte BOOL.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IsMMXSupported" )]
		private static extern bool IS40_IsMMXSupported();


		/// <summary>
		/// Copies between two pinned byte arrays. n is a signed Int32, and no lengths are checked
		/// on the managed side, so n must not exceed either array's length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_MemCopy" )]
		private static extern void IS40_MemCopy( 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[] pDest, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[] pSrc, 
			Int32 n 
			);

		/// <summary>
		/// No handle is passed, so the level is held inside _ISource40.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetDebugMessageLevel" )]
		private static extern void IS40_SetDebugMessageLevel( 
			uint uLevel 
			);

		/// <summary>
		/// Stores a code that IS40_GetLastError reads, as their shared naming and uint type
		/// suggest.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetLastError" )]
		private static extern void IS40_SetLastError( 
			uint error 
			);

		/// <summary>
		/// The only public method in this file, so code outside ImgSource can call it. The uint
		/// goes by address, and the result replaces the caller's value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SwapLong" )]
		public static extern void IS40_SwapLong( 
			ref  uint pLong 
			);

		/// <summary>
		/// Private, unlike IS40_SwapLong. The ushort goes by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SwapShort" )]
		private static extern void IS40_SwapShort( 
			ref ushort pShort 
			);

		/// <summary>
		/// The bool travels as a 4-byte BOOL, and the return is one too.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_UseMMXMemcopy" )]
		private static extern bool IS40_UseMMXMemcopy( 
			bool  bUseMMXMemcopy 
			);

		/// <summary>
		/// Both buffers are pinned byte arrays whose lengths are passed separately. The result is a
		/// uint, and pOut must really be at least uOutLen bytes long.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ZDeflateBuffer" )]
		private static extern uint IS40_ZDeflateBuffer( 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pIn,  
			uint    uInLen,  
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pOut, 
			uint    uOutLen,  
			uint    uFlags 
			);

		/// <summary>
		/// Same shape as IS40_ZDeflateBuffer, with the same length rules.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ZInflateBuffer" )]
		private static extern uint IS40_ZInflateBuffer( 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pIn, 
			uint    uInLen,  
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pOut, 
			uint    uOutLen,  
			uint    uFlags 
			);

		/// <summary>
		/// Takes a source handle and returns a uint code.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GuessFileType" )]
		private static extern uint IS40_GuessFileType( 
			IntPtr  hSource 
			);

		/// <summary>
		/// pName is an ANSI copy, and both handles are plain IntPtrs.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_LoadResourceBitmap" )]
		private static extern IntPtr IS40_LoadResourceBitmap( 
			IntPtr  hInstance, 
			[MarshalAs( UnmanagedType.LPStr ) ]  string  pName,  
			IntPtr  hInPalette 
			);

		/// <summary>
		/// Width and height come back by address, and the image comes back as a native pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadImage" )]
		private static extern IntPtr IS40_ReadImage( 
			IntPtr  hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			uint uMode, uint uFlags 
			);

		/// <summary>
		/// Returns an IntPtr. If it is a GDI bitmap handle, DeleteObject above is the call that
		/// frees it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadImageToHBITMAP" )]
		private static extern IntPtr IS40_ReadImageToHBITMAP( 
			IntPtr   hSrc, 
			IntPtr   hPal, 
			IntPtr  hDC, 
			uint uFlags 
			);

		/// <summary>
		/// transIndex is signed, while the other sizes and offsets are unsigned. pPal is a raw
		/// pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AddGIFFrame" )]
		private static extern bool IS40_AddGIFFrame( 
			IntPtr hGIS, 
			IntPtr p8, 
			uint uWidth, 
			uint uHeight,  
			uint LeftOfs, 
			uint TopOfs,  
			uint delayTime, 
			Int32 transIndex, 
			uint uBitsPerPixel, 
			IntPtr pPal,  
			uint  uDisposal, 
			uint uFlags 
			);


		/// <summary>
		/// Width and height come back by address, and the returned IntPtr is a handle of the kind
		/// the render and destroy calls take as hGIFAni.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AnimatedGIFRenderInit" )]
		private static extern IntPtr IS40_AnimatedGIFRenderInit( 
			IntPtr  hSource, 
			ref uint  uWidth,
			ref uint  uHeight,
			uint    uFlags 
			);

		/// <summary>
		/// puSleepTicks is passed by reference, so the frame's delay is returned through it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AnimatedGIFRenderNextFrame" )]
		private static extern bool IS40_AnimatedGIFRenderNextFrame( 
			IntPtr hGIFAni, 
			IntPtr pOutput, 
			ref uint puSleepTicks, 
			uint uFlags 
			);

		/// <summary>
		/// Takes no arguments, so it acts on frame state held inside _ISource40.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ClearGIFFrames" )]
		private static extern bool IS40_ClearGIFFrames();

		/// <summary>
		/// Releases a render handle. The caller's IntPtr keeps its old value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyAnimatedGIFRender" )]
		private static extern bool IS40_DestroyAnimatedGIFRender( 
			IntPtr hGIFAni 
			);

		/// <summary>
		/// hGIS here matches the handle type that IS40_AddGIFFrame takes.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyMultiGIF" )]
		private static extern bool IS40_DestroyMultiGIF( 
			IntPtr hGIS 
			);

		/// <summary>
		/// The two indexes are signed, and pbInterlaced is a ref bool, which becomes a pointer to a
		/// 4-byte BOOL.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetGIFDims" )]
		private static extern bool IS40_GetGIFDims( 
			IntPtr  hSource, 
			ref uint  puWidth, 
			ref uint  puHeight, 
			ref uint  puBitDepth, 
			ref Int32  piBackgdIdx, 
			ref Int32  piTransIdx, 
			IntPtr pal,  
			ref bool   pbInterlaced, 
			uint   uFlags 
			);

		/// <summary>
		/// The frame is chosen by index alone, with no handle, so the call reads from state the
		/// library holds. phImage is passed by value, while the other outputs come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetGIFFrame" )]
		private static extern bool IS40_GetGIFFrame( 
			uint   uIndex,  
			IntPtr phImage, 
			ref uint  pWidth, 
			ref uint  pHeight, 
			ref uint  pXpos, 
			ref uint  pYpos, 
			ref uint  pTicks, 
			ref uint  pDisposalMethod, 
			ref uint  pInputFlag, 
			ref uint  pPalType, 
			ref Int32  pClrTransIndex, 
			ref bool   pbInterlaced, 
			IntPtr  pPal, 
			uint   uFlags 
			);

		/// <summary>
		/// Returns the count the library holds, with no handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetGIFFrameCount" )]
		private static extern uint IS40_GetGIFFrameCount();

		/// <summary>
		/// pPal crosses as an LPArray. iTransparent is signed, while uBackground and uLoopCount are
		/// not.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitWriteMultiframedGIF" )]
		private static extern IntPtr IS40_InitWriteMultiframedGIF( 
			IntPtr hDest, 
			uint uScreenWidth,  
			uint uScreenHeight,  
			uint uBitsPerPixel, 
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[]   pPal, 
			uint  uBackground, 
			Int32 iTransparent, 
			uint uLoopCount,
			uint uFlags 
			);

		/// <summary>
		/// piTransColor comes back by address as a signed value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadGIF" )]
		private static extern IntPtr IS40_ReadGIF( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			ref Int32 piTransColor, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// Fills six values by address in one call. The transparency value is signed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadMultiFrameGIF" )]
		private static extern bool IS40_ReadMultiFrameGIF( 
			IntPtr   hSource, 
			ref uint puImageCount,
			ref uint puWidth, 
			ref uint puHeight, 
			ref uint puLoopCount,
			ref uint puBackGround, 
			ref Int32 piTransparency, 
			IntPtr   pPal, 
			uint     uFlags 
			);

		/// <summary>
		/// iBackground and iBitsPerPixel are uint despite the i prefix, while iTransparentIdx is a
		/// signed Int32.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteGIF" )]
		private static extern uint IS40_WriteGIF( 
			IntPtr hDest, 
			IntPtr pImg, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			uint iBackground, 
			Int32 iTransparentIdx, 
			uint iBitsPerPixel, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// In place. The two thresholds are uints.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_BrightnessHistogramEqualizeImage" )]
		private static extern bool IS40_BrightnessHistogramEqualizeImage( 
			IntPtr  pRGB,
			uint uWidth, 
			uint uHeight,  
			uint uBytesPerPixel, 
			uint uRowStride,
			uint uLoThresh, 
			uint uHiThresh, 
			uint uFlags 
			);

		/// <summary>
		/// The limits are doubles, and uMidPoint is a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_BrightnessHistogramStretchImage" )]
		private static extern bool IS40_BrightnessHistogramStretchImage( 
			IntPtr  pRGB,
			uint uWidth, 
			uint uHeight,  
			uint uBytesPerPixel, 
			uint uRowStride, 
			double fLowLimit, 
			double fHighLimit,  
			uint uMidPoint, 
			uint uFlags 
			);

		/// <summary>
		/// pHisto is a pinned int array that receives the counts in place. No length travels with
		/// it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetBrightnessHistogram" )]
		private static extern bool IS40_GetBrightnessHistogram( 
			IntPtr pImage,  
			uint uWidth, 
			uint uHeight, 
			uint uBytesPerPixel, 
			uint uRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] int[]  pHisto,  
			uint uFlags 
			);

		/// <summary>
		/// pHisto is a row-major int[,], so [c, v] sits at c × n + v, where n is the second
		/// dimension's length. In an int[3, 256], [2, 0] is index 512.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetImageChannelHistograms" )]
		private static extern bool IS40_GetImageChannelHistograms( 
			IntPtr  pImage,  
			uint    nWidth, 
			uint    nHeight, 
			uint    uChannelsPerPixel,  
			uint    uRowStride,  
			[MarshalAs( UnmanagedType.LPArray ) ] int[,]  pHisto,
			uint    uFlags 
			);

		/// <summary>
		/// Takes a uint array rather than the int arrays of the other histogram calls.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetOneBitHistogram" )]
		private static extern bool IS40_GetOneBitHistogram( 
			IntPtr  pImage,  
			uint    nWidth,  
			uint    nHeight,  
			uint    uRowStride,
			[MarshalAs( UnmanagedType.LPArray ) ] uint[]  pHisto,  
			uint    uFlags 
			);

		/// <summary>
		/// Same shape as IS40_BrightnessHistogramEqualizeImage, sized by channels per pixel.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_HistogramEqualizeImage" )]
		private static extern bool IS40_HistogramEqualizeImage( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uChannelsPerPixel,
			uint    uRowStride,  
			uint    uLoThresh,  
			uint    uHiThresh,  
			uint    uFlags 
			);

		/// <summary>
		/// Channel-based counterpart of the brightness stretch call, with the same doubles.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_HistogramStretchImage" )]
		private static extern bool IS40_HistogramStretchImage( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight, 
			uint    uChannelsPerPixel,  
			uint    uRowStride,  
			double  fLowLimit, 
			double  fHighLimit, 
			uint    uMidPoint, 
			uint    uFlags 
			);

		/// <summary>
		/// Same parameters as IS40_BrightnessHistogramStretchImage.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SaturationHistogramStretchImage" )]
		private static extern bool IS40_SaturationHistogramStretchImage( 
			IntPtr  pRGB, 
			uint uWidth, 
			uint uHeight, 
			uint uBytesPerPixel,
			uint uRowStride, 
			double fLowLimit, 
			double fHighLimit, 
			uint uMidPoint, 
			uint uFlags 
			);

		/// <summary>
		/// phICC receives a native address and puICCLen its length. uTIFFFrameIdx picks the frame.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetICCProfile" )]
		private static extern bool IS40_GetICCProfile( 
			IntPtr hSource, 
			uint uTIFFFrameIdx, 
			ref IntPtr phICC, 
			ref uint puICCLen,
			uint uFlags 
			);

		/// <summary>
		/// pProfile is a raw pointer with uICCLen bytes behind it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetOutputICCProfile" )]
		private static extern bool IS40_SetOutputICCProfile( 
			IntPtr 	pProfile,
			uint	uICCLen,
			uint	uFlags
			);

		/// <summary>
		/// The structure goes by reference, so the native side can read it and write it back.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AddIcon" )]
		private static extern bool IS40_AddIcon(ref ISIconStruct pICS);

		/// <summary>
		/// The bool travels as a 4-byte BOOL.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ClearIcons")]
		private static extern bool IS40_ClearIcons(bool bClearOutputIcons);


		/// <summary>
		/// Takes a destination handle and flags.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_FinishIconWrite" )]
		private static extern bool IS40_FinishIconWrite(
			IntPtr hDest,
			uint uFlags 
			);

		/// <summary>
		/// uIndex selects a frame, and the structure is filled by reference.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetIconFrame" )]
		private static extern bool IS40_GetIconFrame(
			uint uIndex,
			ref ISIconStruct pICS
			);

		/// <summary>
		/// puCount comes back through the caller's uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadIconFrames" )]
		private static extern bool IS40_ReadIconFrames(
			IntPtr hSrc, 
			ref uint puCount
			);

		/// <summary>
		/// Takes a writer handle first, then a reader handle, the reverse order from the names in
		/// its entry point.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCCopyTagsFromInputToOutput" )]
		private static extern bool IS40_IPTCCopyTagsFromInputToOutput( 
			IntPtr hIPTCW,
			IntPtr hIPTCR,
			uint uFlags
			);

		/// <summary>
		/// hOut receives a native address and uSize its length, both by reference.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCExport" )]
		private static extern bool IS40_IPTCExport( 
			IntPtr  hIPTC,  
			ref IntPtr  hOut, 
			ref uint  uSize,  
			uint    uFlags
			);

		/// <summary>
		/// phData and puLen come back by address. The section, tag and index are all uints.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCGetTag" )]
		private static extern bool IS40_IPTCGetTag( 
			IntPtr hIPTC,  
			uint uSection, 
			uint uTagID, 
			uint uIndex, 
			ref IntPtr  phData,  
			ref uint  puLen 
			);

		/// <summary>
		/// Returns the tag list as a native pointer plus a length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCGetTagList" )]
		private static extern bool IS40_IPTCGetTagList( 
			IntPtr   hIPTC,  
			ref IntPtr   phString,  
			ref uint puLen,  
			uint     uFlags 
			);

		/// <summary>
		/// Returns an opaque IPTC handle read from a source frame.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCInitialize" )]
		private static extern IntPtr IS40_IPTCInitialize( 
			IntPtr hSrc,  
			uint uFrameIdx,  
			uint uFlags 
			);

		/// <summary>
		/// This overload takes the data as a raw IntPtr.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCInitializeFromByteArray" )]
		private static extern IntPtr IS40_IPTCInitializeFromByteArray( 
			IntPtr pData, 
			uint  uDataLength,  
			uint  uFlags 
			);

		/// <summary>
		/// Releases an IPTC handle of the kind the initialize calls return.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCRelease" )]
		private static extern bool IS40_IPTCRelease( 
			IntPtr hIPTC 
			);

		/// <summary>
		/// A second declaration of the same entry point that takes a byte array instead of an
		/// IntPtr. C# picks between the two by argument type, and both reach one native function.
		/// The array is pinned only during this call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCInitializeFromByteArray" )]
		private static extern IntPtr IS40_IPTCInitializeFromByteArray( 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pData, 
			uint  uDataLength,  
			uint  uFlags 
			);

		/// <summary>
		/// The data is pinned for the call, and uDataLen is its count.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCWriteAddTagData" )]
		private static extern bool IS40_IPTCWriteAddTagData( 
			IntPtr hIPTC,  
			uint uSection,  
			uint uID, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pData,  
			uint uDataLen 
			);

		/// <summary>
		/// Releases a handle of the kind IS40_IPTCWriteInit returns.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCWriteDestroy" )]
		private static extern bool IS40_IPTCWriteDestroy( 
			IntPtr hIPTC 
			);

		/// <summary>
		/// Takes no arguments and returns a writer handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IPTCWriteInit" )]
		private static extern IntPtr IS40_IPTCWriteInit();

		/// <summary>
		/// The data is pinned for the call. No handle is taken, so markers accumulate inside the
		/// library.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AddJPGOutputMarker" )]
		private static extern bool IS40_AddJPGOutputMarker( 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pData,  
			uint uDataLen,  
			uint uDataType 
			);

		/// <summary>
		/// The text is an ANSI copy freed after the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AddJPGOutputText" )]
		private static extern bool IS40_AddJPGOutputText( 
			[MarshalAs( UnmanagedType.LPStr ) ] string pText 
			);

		/// <summary>
		/// Takes no arguments, like the other clear calls that follow.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ClearJPGInputMarkers" )]
		private static extern bool IS40_ClearJPGInputMarkers();

		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ClearJPGInputText" )]
		private static extern bool IS40_ClearJPGInputText();

		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ClearJPGOutputMarkers" )]
		private static extern bool IS40_ClearJPGOutputMarkers();

		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ClearJPGOutputText" )]
		private static extern bool IS40_ClearJPGOutputText();

		/// <summary>
		/// Returns void, so the signature gives no way to detect failure.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CopyJPGInputMetadataToOutputMetadata" )]
		private static extern void IS40_CopyJPGInputMetadataToOutputMetadata();

		/// <summary>
		/// Takes a source and a destination handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CopyJPGWithNewMarkers" )]
		private static extern bool IS40_CopyJPGWithNewMarkers( 
			IntPtr hSource, 
			IntPtr hDest,  
			uint uFlag
			);

		/// <summary>
		/// Releases a JPG line-reader handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyReadJPGLines" )]
		private static extern bool IS40_DestroyReadJPGLines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// Releases a JPG line-writer handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyWriteJPGLines" )]
		private static extern bool IS40_DestroyWriteJPGLines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// Six values come back: five by address and the DPI object by [In, Out].
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetJPGDims" )]
		private static extern bool IS40_GetJPGDims( 
			IntPtr  hSource, 
			ref uint  puWidth, 
			ref uint  puHeight, 
			ref uint  puBitDepth,
			ref uint  puColorSpace, 
			ref uint  puFlags, 
			[In, Out] IS4DPIStruct pDPIStruct,
			uint      uFlags 
			);

		/// <summary>
		/// phData receives a native address. The length and type come back through the caller's
		/// uints.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetJPGInputMarker" )]
		private static extern bool IS40_GetJPGInputMarker( 
			uint uIndex, 
			ref IntPtr  phData,  
			ref uint  puDataLen,  
			ref uint  puDataType 
			);

		/// <summary>
		/// Returns the count as a uint with no handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetJPGInputMarkerCount" )]
		private static extern uint IS40_GetJPGInputMarkerCount();

		/// <summary>
		/// puDataType is passed by reference, as in GetJPGInputMarker, so the marker's type comes
		/// back through it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetJPGInputMarkerInfo" )]
		private static extern bool IS40_GetJPGInputMarkerInfo( 
			uint uIndex, 
			ref uint puDataLen,  
			ref uint puDataType 
			);

		/// <summary>
		/// The text is returned as an IntPtr rather than string, so the marshaller neither copies
		/// nor frees it. Marshal.PtrToStringAnsi reads it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetJPGInputText" )]
		private static extern IntPtr IS40_GetJPGInputText( 
			uint  uIndex 
			);

		/// <summary>
		/// Returns the count as a uint with no handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetJPGInputTextCount" )]
		private static extern uint IS40_GetJPGInputTextCount();

		/// <summary>
		/// The two sizes come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetJPGMCUSize" )]
		private static extern bool IS40_GetJPGMCUSize( 
			IntPtr hSource, 
			ref uint pMCUX, 
			ref uint pMCUY 
			);

		/// <summary>
		/// Same out pattern as IS40_GetJPGInputMarker, for the output markers.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetJPGOutputMarker" )]
		private static extern bool IS40_GetJPGOutputMarker(uint uIndex,
			ref IntPtr  phData,
			ref uint  puDataLen,
			ref uint puDataType
			);

		/// <summary>
		/// Returns the count of output markers.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetJPGOutputMarkerCount" )]
		private static extern uint IS40_GetJPGOutputMarkerCount();

		/// <summary>
		/// Width and height come back by address, and the return is a line-reader handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitReadJPGLines" )]
		private static extern IntPtr IS40_InitReadJPGLines( 
			IntPtr hSource, 
			ref uint puWidth,
			ref uint puHeight, 
			uint uBitsPerPixel, 
			uint uFlags 
			);

		/// <summary>
		/// uHeight is unsigned here, unlike the signed height in IS40_InitWriteBMPLines. The DPI
		/// object is [In] only.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitWriteJPGLines" )]
		private static extern IntPtr IS40_InitWriteJPGLines( 
			IntPtr hDest, 
			uint uWidth, 
			uint uHeight, 
			uint uQuality,
			uint uBitsPerPixel,
			[In] IS4DPIStruct pDPIStruct,
			uint uFlags 
			);

		/// <summary>
		/// Returns a 4-byte BOOL.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_JPGCanDoLosslessTransform" )]
		private static extern bool IS40_JPGCanDoLosslessTransform( 
			IntPtr hSource,	
			uint uFlag 
			);

		/// <summary>
		/// Takes a source and a destination handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_JPGTransform" )]
		private static extern bool IS40_JPGTransform( 
			IntPtr  hSource,
			IntPtr hDest,
			uint uFlags
			);

		/// <summary>
		/// The crop rectangle goes by address as a 16-byte Rectangle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_JPGTransformCrop" )]
		private static extern bool IS40_JPGTransformCrop( 
			IntPtr hSource,  
			IntPtr hDest,  
			ref Rectangle pCropRect,  
			uint uFlags 
			);

		/// <summary>
		/// Returns the image as a native pointer, with the dimensions coming back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadJPG" )]
		private static extern IntPtr IS40_ReadJPG( 
			IntPtr hSource,  
			ref uint puWidth, 
			ref uint puHeight,  
			uint uBitsPerPixel,  
			uint uFlags 
			);

		/// <summary>
		/// Reads markers into library-held state.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadJPGMarkers" )]
		private static extern bool IS40_ReadJPGMarkers(
			IntPtr hSource, 
			uint uFlags 
			);

		/// <summary>
		/// pRow is pinned and must hold a full row. puRowIndex comes back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadNextJPGLine" )]
		private static extern bool IS40_ReadNextJPGLine( 
			IntPtr hSingle,  
			[MarshalAs( UnmanagedType.LPArray ) ] byte[] pRow,  
			ref uint puRowIndex 
			);

		/// <summary>
		/// No handle is taken, so the setting is held inside the library.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetJPGDCT" )]
		private static extern void IS40_SetJPGDCT( 
			uint uDCT 
			);

		/// <summary>
		/// Passed as separate integers, so a ratio of one half is 1 and 2.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetJPGDCTScaleFactors" )]
		private static extern void IS40_SetJPGDCTScaleFactors( 
			uint uNumerator, 
			uint uDenominator 
			);

		/// <summary>
		/// Both arrays are pinned for the call, and no counts are passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetJPGDownsampleFactors" )]
		private static extern void IS40_SetJPGDownsampleFactors( 
			[MarshalAs( UnmanagedType.LPArray ) ] uint[]  uHFactors, 
			[MarshalAs( UnmanagedType.LPArray ) ] uint[]  uVFactors 
			);

		/// <summary>
		/// uIdx selects the slot, and the data is pinned for the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetJPGOutputMarker" )]
		private static extern bool IS40_SetJPGOutputMarker( 
			uint uIdx,
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pData, 
			uint uDataLen,  
			uint uDataType 
			);

		/// <summary>
		/// No handle is taken.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetJPGSmoothingFactor" )]
		private static extern void IS40_SetJPGSmoothingFactor( 
			uint uSmoothing 
			);

		/// <summary>
		/// Returns a uint, and the DPI object is [In] only.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteJPG" )]
		private static extern uint IS40_WriteJPG( 
			IntPtr hDest, 
			IntPtr pImg, 
			uint uWidth, 
			uint uHeight, 
			uint uBitsPerPixel, 
			uint uRowStride, 
			uint uQuality, 
			[In] IS4DPIStruct pDPIStruct,
			uint  uFlags 
			);

		/// <summary>
		/// pRow is pinned and must hold a full row.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteNextJPGLine" )]
		private static extern bool IS40_WriteNextJPGLine( 
			IntPtr hSingle,
			[MarshalAs( UnmanagedType.LPArray ) ] byte[] pRow 
			);
			
		/// <summary>
		/// The path is converted to the ANSI code page, so characters outside it are replaced
		/// before the native side sees the name. The dimensions come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadMetafile" )]
		private static extern IntPtr IS40_ReadMetafile( 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pFileName,  
			ref uint    puWidth, 
			ref uint    puHeight, 
			uint    uDefWidth, 
			uint    uDefHeight, 
			uint    clrBackground,  
			uint    uFlags 
			);

		/// <summary>
		/// Same as IS40_ReadMetafile, but takes a handle instead of a path.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadMetafileHandle" )]
		private static extern IntPtr IS40_ReadMetafileHandle( 
			IntPtr  hEmf, 
			ref uint    puWidth,  
			ref uint    puHeight, 
			uint    uDefWidth, 
			uint    uDefHeight, 
			uint    clrBackground, 
			uint    uFlags 
			);


		/// <summary>
		/// Returns a uint. uType is passed before uFlags.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteRGBToMetafile" )]
		private static extern uint IS40_WriteRGBToMetafile( 
			IntPtr  hDest, 
			IntPtr  pImg, 
			uint   uWidth,  
			uint   uHeight, 
			uint   uRowStride, 
			uint   uType,  
			uint   uFlags 
			);

		/// <summary>
		/// The bottom and top images each carry their own width, height and stride. The position is
		/// signed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AlphaBlend8BitGray" )]
		private static extern bool IS40_AlphaBlend8BitGray( 
			IntPtr   pImage1, 
			uint   uBottomWidth, 
			uint   uBottomHeight, 
			uint   uBottomRowStride, 
			IntPtr  pImage2, 
			uint    uTopWidth, 
			uint    uTopHeight,  
			uint	uTopRowStride, 
			Int32   iXPos, 
			Int32   iYPos, 
			uint    uFlags 
			);

		/// <summary>
		/// The alpha buffer has its own size and stride, and the position is signed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AlphaBlendColor" )]
		private static extern bool IS40_AlphaBlendColor( 
			IntPtr   pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uRowStride,  
			IntPtr   pAlpha,  
			uint    uAlphaWidth,  
			uint    uAlphaHeight,  
			uint    uAlphaRowStride,  
			uint    clrBlend, 
			Int32   iXPos, 
			Int32   iYPos, 
			uint    uFlags 
			);

		/// <summary>
		/// pAlphaMask is a row-major byte[,] pinned for the call, with no size of its own passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AlphaBlendRGB" )]
		private static extern bool IS40_AlphaBlendRGB( 
			IntPtr   pRGB1, 
			uint   uBottomWidth, 
			uint   uBottomHeight, 
			uint   uBottomRowStride, 
			IntPtr   pRGB2, 
			uint    uTopWidth, 
			uint    uTopHeight,  
			uint    uTopRowStride,  
			[MarshalAs( UnmanagedType.LPArray ) ] byte[,]  pAlphaMask, 
			Int32   iXPos, 
			Int32   iYPos, 
			uint    uFlags 
			);

		/// <summary>
		/// The parameter names give the RGB image its own width and height, separate from the RGBA
		/// image.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AlphaBlendRGBA" )]
		private static extern bool IS40_AlphaBlendRGBA( 
			IntPtr  pRGB, 
			uint    uWidthRGB, 
			uint    uHeightRGB, 
			uint    uBottomRowStride, 
			IntPtr  pRGBA, 
			uint    uWidthRGBA, 
			uint    uHeightRGBA,  
			uint    uTopRowStride, 
			Int32   iXPos, 
			Int32   iYPos, 
			uint    uFlags 
			);

		/// <summary>
		/// Both images are RGBA, each with its own size and stride.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AlphaBlendRGBAToRGBA" )]
		private static extern bool IS40_AlphaBlendRGBAToRGBA( 
			IntPtr  pRGBA1, 
			uint    uBottomWidth, 
			uint    uBottomHeight, 
			uint    uBottomRowStride, 
			IntPtr  pRGBA2,  
			uint    uTopWidth, 
			uint    uTopHeight, 
			uint    uTopRowStride, 
			Int32   iXPos, 
			Int32   iYPos, 
			uint    uFlags 
			);

		/// <summary>
		/// 1-bit images with their own strides. uMode is a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Overlay1Bit" )]
		private static extern bool IS40_Overlay1Bit( 
			IntPtr pImageBottom, 
			uint uWidthBottom, 
			uint uHeightBottom, 
			uint uBottomRowStride, 
			IntPtr pImageTop, 
			uint uWidthTop, 
			uint uHeightTop,  
			uint uTopRowStride, 
			Int32 iXPos, 
			Int32 iYPos,  
			uint uMode, 
			uint uFlags 
			);

		/// <summary>
		/// The mask has its own stride but no size of its own.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Overlay1BitMasked" )]
		private static extern bool IS40_Overlay1BitMasked( 
			IntPtr  pImageBottom, 
			uint    uWidthBottom, 
			uint    uHeightBottom, 
			uint    uBottomRowStride, 
			IntPtr  pImageTop, 
			uint    uWidthTop, 
			uint    uHeightTop,  
			uint    uTopRowStride, 
			IntPtr  pMask, 
			uint    uMaskRowStride, 
			Int32   iXPos, 
			Int32   iYPos,  
			uint    uFlags 
			);

		/// <summary>
		/// The palettes are RGBQuad arrays, passed as pointers to their Windows RGBQUAD entries.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Overlay8Bit" )]
		private static extern bool IS40_Overlay8Bit( 
			IntPtr  pImageBottom, 
			uint    uWidthBottom, 
			uint    uHeightBottom, 
			uint    uBottomRowStride, 
			uint    uBottomPalColors, 
			RGBQuad[] pPalBottom, 
			IntPtr  pImageTop, 
			uint    uWidthTop, 
			uint    uHeightTop,  
			uint    uTopRowStride,  
			RGBQuad[]  pPalTop, 
			Int32   iXPos, 
			Int32   iYPos,  
			double  fOpacity, 
			uint    uTransColorIdx, 
			uint    uFlags 
			);

		/// <summary>
		/// The size parameters here begin with uu. The palette crosses as an LPArray.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Overlay8BitToRGB" )]
		private static extern bool IS40_Overlay8BitToRGB( 
			IntPtr  pRGB1,  
			uint    uuBottomWidth, 
			uint    uuBottomHeight, 
			uint    uBottomRowStride, 
			IntPtr  p8Bit, 
			uint    uTopWidth, 
			uint    uTopHeight, 
			uint    uTopRowStride,  
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[]  pPal, 
			Int32   iXPos, 
			Int32   iYPos,  
			double  fOpacity, 
			uint    uTransColorIdx, 
			uint    uFlags 
			);

		/// <summary>
		/// uTransColorIdx selects the transparent palette index.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Overlay8BitTransIdxOnRGBA" )]
		private static extern bool IS40_Overlay8BitTransIdxOnRGBA( 
			IntPtr pBottomImg, 
			uint uBottomImageWidth, 
			uint uBottomImageHeight, 
			uint uBottomRowStride, 
			IntPtr pTopImg, 
			uint uTopImageWidth, 
			uint uTopImageHeight, 
			uint uTopRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[] pPalTop, 
			Int32 iXPos, 
			Int32 iYPos, 
			uint uTransColorIdx, 
			uint uFlags 
			);

		/// <summary>
		/// Takes two flag words and a double, with no sizes, since the DIB pointers carry none
		/// here.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OverlayDIBOnDIB" )]
		private static extern bool IS40_OverlayDIBOnDIB( 
			IntPtr pDIBBottom, 
			IntPtr pDIBTop, 
			Int32 iXPos, 
			Int32 iYPos, 
			uint uFlags1, 
			uint uFlags2, 
			double fK
			);

		/// <summary>
		/// Both the opacity and fK are doubles passed by value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OverlayImage" )]
		private static extern bool IS40_OverlayImage( 
			IntPtr pBottom, 
			uint uBottomWidth,  
			uint uBottomHeight, 
			uint uChannelsPerPixel, 
			uint uBottomRowStride, 
			IntPtr pTop, 
			uint uTopWidth,  
			uint uTopHeight, 
			uint uTopRowStride, 
			Int32 iXPos, 
			Int32 iYPos, 
			double fOpacity, 
			double fK, 
			uint uMode, 
			uint uFlags 
			);


		/// <summary>
		/// uPalColors comes before pPal here.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OverlayImage8BitAlpha" )]
		private static extern bool IS40_OverlayImage8BitAlpha( 
			IntPtr pBottomImg, 
			uint uBottomWidth, 
			uint uBottomHeight, 
			uint uBottomRowStride, 
			IntPtr pTopImg, 
			uint uTopWidth, 
			uint uTopHeight, 
			uint uTopRowStride, 
			Int32 iXPos, 
			Int32 iYPos, 
			uint uPalColors, 
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[] pPal, 
			uint uFlags 
			);

		/// <summary>
		/// The palette crosses as an LPArray, with no count.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OverlayImage8BitAlphaOnRGB" )]
		private static extern bool IS40_OverlayImage8BitAlphaOnRGB( 
			IntPtr pBottomImg, 
			uint uBottomWidth, 
			uint uBottomHeight, 
			uint uBottomRowStride, 
			IntPtr pTopImg, 
			uint uTopWidth, 
			uint uTopHeight, 
			uint uTopRowStride, 
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[] pPalTop, 
			Int32 iXPos, 
			Int32 iYPos, 
			uint uFlags 
			);

		/// <summary>
		/// uComponentsPerPixel comes after the position here.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OverlayImageDouble" )]
		private static extern bool IS40_OverlayImageDouble( 
			IntPtr  pImageBottom, 
			uint    uBottomWidth,  
			uint    uBottomHeight,  
			uint    uBottomRowStride,  
			IntPtr  pTop,  
			uint    uTopWidth,  
			uint    uTopHeight,  
			uint    uTopRowStride, 
			Int32   iXPos, 
			Int32   iYPos,  
			uint    uComponentsPerPixel,  
			uint    uFlags 
			);

		/// <summary>
		/// The RGBA image is the bottom one, and fOpacity is a double.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OverlayRGBOnRGBA" )]
		private static extern bool IS40_OverlayRGBOnRGBA( 
			IntPtr  pRGBA, 
			uint    uBottomWidth, 
			uint    uBottomHeight, 
			uint    uBottomRowStride, 
			IntPtr  pRGB, 
			uint    uTopWidth, 
			uint    uTopHeight, 
			uint    uTopRowStride, 
			Int32   iXPos, 
			Int32   iYPos, 
			double  fOpacity, 
			uint    uFlags 
			);

		/// <summary>
		/// clrTrans and uTolerance are uints, passed after the double opacity.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OverlayRGBTrans" )]
		private static extern bool IS40_OverlayRGBTrans( 
			IntPtr    pRGB1, 
			uint    uBottomWidth, 
			uint    uBottomHeight, 
			uint    uBottomRowStride, 
			IntPtr    pRGB2, 
			uint    uTopWidth, 
			uint    uTopHeight, 
			uint    uTopRowStride, 
			Int32   iXPos, 
			Int32   iYPos,  
			double  fOpacity, 
			uint    clrTrans, 
			uint    uTolerance, 
			uint    uFlags 
			);

		/// <summary>
		/// The name is an ANSI copy, and the data is pinned for the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_AddPAXOutputTag" )]
		private static extern bool IS40_AddPAXOutputTag( 
			[MarshalAs( UnmanagedType.LPStr ) ] string pName,  
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pData, 
			uint uDataLen 
			);

		/// <summary>
		/// Takes no arguments and returns void.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ClearPAXOutputTags" )]
		private static extern void IS40_ClearPAXOutputTags();

		/// <summary>
		/// Releases a PAX line-reader handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyReadPAXLines" )]
		private static extern bool IS40_DestroyReadPAXLines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// Releases a PAX line-writer handle.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_DestroyWritePAXLines")]
		private static extern bool IS40_DestroyWritePAXLines(
			IntPtr hSingle
			);

		/// <summary>
		/// The password is an ANSI copy. A null string is passed as a null pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPAXDims" )]
		private static extern bool IS40_GetPAXDims( 
			IntPtr	hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			ref uint  puBitDepth, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pPassword, 
			uint uFlags 
			);

		/// <summary>
		/// pID has no attributes and uses default array marshalling, which pins a byte array for
		/// the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPAXID" )]
		private static extern bool IS40_GetPAXID( 
			IntPtr    hSource, 
			byte[]  pID 
			);

		/// <summary>
		/// The output strings are StringBuilders, so the text written into them reaches the caller,
		/// who sizes them.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPAXInputInfo" )]
		private static extern bool IS40_GetPAXInputInfo( 
			[MarshalAs( UnmanagedType.LPStr ) ] StringBuilder pAppName,  
			[MarshalAs( UnmanagedType.LPStr ) ] StringBuilder pAuthor, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pID 
			);

		/// <summary>
		/// Both the name and the data come back as native addresses.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPAXInputTag" )]
		private static extern bool IS40_GetPAXInputTag( 
			uint  uIndex,
			ref IntPtr  pName,  
			ref IntPtr  phData, 
			ref uint  puDataLen 
			);

		/// <summary>
		/// Returns the count with no handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPAXInputTagCount" )]
		private static extern uint IS40_GetPAXInputTagCount();

		/// <summary>
		/// The password comes before the palette here, unlike in IS40_GetPAXDims.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPAXPalette" )]
		private static extern bool IS40_GetPAXPalette( 
			IntPtr hSource, 
			[MarshalAs( UnmanagedType.LPStr ) ] string pPassword, 
			ref uint pPalColors, 
			IntPtr  pPal, 
			uint uFlags 
			);

		/// <summary>
		/// The palette is a raw pointer, and the password is the last parameter.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_InitReadPAXLines")]
		private static extern IntPtr IS40_InitReadPAXLines(
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			uint uBitsPerPixel,
			IntPtr  pPal,
			[MarshalAs( UnmanagedType.LPStr ) ] string  pPassword 
			);

		/// <summary>
		/// pPal comes before uBitsPerPixel in this writer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitWritePAXLines" )]
		private static extern IntPtr IS40_InitWritePAXLines( 
			IntPtr hDest, 
			uint uWidth, 
			uint uHeight, 
			IntPtr pPal, 
			uint uBitsPerPixel,
			[MarshalAs( UnmanagedType.LPStr ) ] string  pPassword, 
			uint uEncType, 
			uint uFlags 
			);

		/// <summary>
		/// pOutID is a raw pointer that the caller allocates.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_MakePAXID" )]
		private static extern bool IS40_MakePAXID( 
			[MarshalAs( UnmanagedType.LPStr ) ] string pSeedString1,  
			[MarshalAs( UnmanagedType.LPStr ) ] string pSeedString2, 
			IntPtr   pOutID 
			);


		/// <summary>
		/// pRow is a raw IntPtr here, unlike the byte arrays of the BMP and JPG line readers. The
		/// caller must keep the memory fixed for the whole call.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ReadNextPAXLine")]
		private static extern bool IS40_ReadNextPAXLine(
			IntPtr  hSingle, 
			IntPtr   pRow,  
			ref uint  puRowIndex 
			);

		/// <summary>
		/// The password comes after the palette here.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadPAX" )]
		private static extern IntPtr IS40_ReadPAX( 
			IntPtr   hSource, 
			ref uint   puWidth, 
			ref uint   puHeight, 
			uint    uBitsPerPixel, 
			IntPtr   pPal,  
			[MarshalAs( UnmanagedType.LPStr ) ] string  pPassword, 
			uint    uFlags 
			);

		/// <summary>
		/// pID is pinned for the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetPAXOutputInfo" )]
		private static extern bool IS40_SetPAXOutputInfo( 
			[MarshalAs( UnmanagedType.LPStr ) ] string pAppName,  
			[MarshalAs( UnmanagedType.LPStr ) ] string pAuthor, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pID 
			);

		/// <summary>
		/// pRow is a pinned byte array.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteNextPAXLine" )]
		private  static extern bool IS40_WriteNextPAXLine( 
			IntPtr hSingle,  
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pRow 
			);

		/// <summary>
		/// The palette crosses as an LPArray.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WritePAX" )]
		private static extern uint IS40_WritePAX( 
			IntPtr hDest, 
			IntPtr pImg, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			[MarshalAs( UnmanagedType.LPStr ) ]  string pPassword, 
			uint uEncType, 
			uint uBitsPerPixel, 
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[]      pPal, 
			uint uFlags 
			);

		/// <summary>
		/// Returns a count as a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPCDIndexImageCount" )]
		private static extern uint IS40_GetPCDIndexImageCount( 
			IntPtr hSource,
			uint uFlags 
			);

		/// <summary>
		/// uSubImage selects which image is decoded.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadPCD" )]
		private static extern IntPtr IS40_ReadPCD( 
			IntPtr  hSource,
			ref uint puWidth,
			ref uint puHeight,
			uint uSubImage,
			uint uFlags 
			);

		/// <summary>
		/// uIndex selects the index image.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadPCDIndex" )]
		private static extern IntPtr IS40_ReadPCDIndex( 
			IntPtr  hSource,
			ref uint puWidth,
			ref uint puHeight,
			uint uIndex,
			uint uFlags 
			);

		/// <summary>
		/// Releases a PCX line-reader handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyReadPCXLines" )]
		private static extern bool IS40_DestroyReadPCXLines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// Releases a PCX line-writer handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyWritePCXLines" )]
		private static extern bool IS40_DestroyWritePCXLines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// The DPI object is [In, Out], so values the native side writes come back into it.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPCXDims" )]
		private static extern bool IS40_GetPCXDims( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			ref uint puBitDepth, 
			[In, Out] IS4DPIStruct pDPI,
			uint uFlags 
			);

		/// <summary>
		/// pPalColors is in/out.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPCXPalette" )]
		private static extern bool IS40_GetPCXPalette( 
			IntPtr hSource, 
			ref uint pPalColors, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// pPal is a raw pointer, unlike the RGBQuad array of the BMP reader.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitReadPCXLines" )]
		private static extern IntPtr IS40_InitReadPCXLines( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight,
			IntPtr pPal 
			);

		/// <summary>
		/// The palette is a raw pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitWritePCXLines" )]
		private static extern IntPtr IS40_InitWritePCXLines( 
			IntPtr  hDest,
			uint    uWidth,
			uint    uHeight,
			uint    uBitsPerPixel,
			IntPtr  pPal,
			uint    uFlags 
			);

		/// <summary>
		/// pRow is a raw IntPtr.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadNextPCXLine" )]
		private static extern bool IS40_ReadNextPCXLine( 
			IntPtr 	hSingle, 
			IntPtr	pRow, 
			ref uint  puRowIndex 
			);

		/// <summary>
		/// Returns the image as a native pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadPCX" )]
		private static extern IntPtr IS40_ReadPCX( 
			IntPtr hSource,
			ref uint puWidth,
			ref uint puHeight,
			uint uBitsPerPixel, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// pRow is a pinned byte array.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteNextPCXLine" )]
		private static extern bool IS40_WriteNextPCXLine( 
			IntPtr	hSingle, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pRow 
			);

		/// <summary>
		/// The DPI object is [In] only.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WritePCX" )]
		private static extern uint IS40_WritePCX( 
			IntPtr  hDest, 
			IntPtr  pImg, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uBitsPerPixel, 
			uint    uRowStride, 
			IntPtr  pPal, 
			[In] IS4DPIStruct pDPIStruct,
			uint    uFlags 
			);

		/// <summary>
		/// resID and pData are both pinned byte arrays. The description is an ANSI copy.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_AddPSDResource")]
		private static extern bool IS40_AddPSDResource( 
			IntPtr  hPSDMgr, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]	resID, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]	pData, 
			uint	uDataLen,
			[MarshalAs( UnmanagedType.LPStr ) ] string	pDescription, 
			uint	uFlags 
			);

		/// <summary>
		/// Copies from the first handle to the second.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_CopyPSDResourceManager")]
		private static extern bool IS40_CopyPSDResourceManager( 
			IntPtr hPSDMgrSrc,
			IntPtr hPSDMgrDest,
			uint uFlags
			);

		/// <summary>
		/// Takes a source and a destination handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CopyPSDWithNewResources" )]
		private static extern bool IS40_CopyPSDWithNewResources( 
			IntPtr hSource,
			IntPtr hDest,
			uint uFlags
			);

		/// <summary>
		/// Releases a handle of the kind IS40_InitializePSDResourceManager returns.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyPSDResourceManager" )]
		private static extern bool IS40_DestroyPSDResourceManager( 
			IntPtr hPSDMgr 
			);

		/// <summary>
		/// The data is pinned for the call.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ExaminePhotoshopResources")]
		private static extern bool IS40_ExaminePhotoshopResources( 
			[MarshalAs( UnmanagedType.LPArray ) ] 
			byte[]  pPhotoshopData,
			uint uPSLength, 
			uint uFlags
			);

		/// <summary>
		/// phData receives a native address and puDataLen its length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ExportPSDResourceBlock" )]
		private static extern bool IS40_ExportPSDResourceBlock( 
			IntPtr hPSDMgr,  
			ref IntPtr phData,  
			ref uint puDataLen,  
			uint uFlags 
			);

		/// <summary>
		/// The data is pinned only for this call.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_FillPSDResourceManagerFromByteArray")]
		private static extern bool IS40_FillPSDResourceManagerFromByteArray( 
			IntPtr	hPSDMgr, 
			[MarshalAs( UnmanagedType.LPArray ) ] 
			byte[]	pData, 
			uint	uDataLen,
			uint	uFlags 
			);

		/// <summary>
		/// uTiffFrameIdx picks the frame.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_FillPSDResourceManagerFromSource")]
		private static extern bool IS40_FillPSDResourceManagerFromSource( 
			IntPtr	hPSDMgr,
			IntPtr	hSource,
			uint	uTiffFrameIdx,
			uint	uFlags 
			);

		/// <summary>
		/// resID is a raw IntPtr here, unlike the byte array in IS40_AddPSDResource.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_GetPSDResource")]
		private static extern bool IS40_GetPSDResource( 
			IntPtr  hPSDMgr,  
			IntPtr  resID, 
			ref IntPtr  phData,  
			ref uint puDataLen,  
			ref IntPtr  phDesc,  
			ref uint puDescLen,  
			uint    uFlags 
			);

		/// <summary>
		/// pU16Items receives a native address and puItemCount the count.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_GetPSDResourceList")]
		private static extern bool IS40_GetPSDResourceList( 
			IntPtr  hPSDMgr, 
			ref IntPtr  pU16Items, 
			ref uint puItemCount,  
			uint    uFlags 
			);

		/// <summary>
		/// Returns an opaque manager handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitializePSDResourceManager" )]
		private static extern IntPtr IS40_InitializePSDResourceManager( 
			uint uFlags 
			);

		/// <summary>
		/// resID is pinned for the call.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_RemovePSDResource")]
		private static extern bool IS40_RemovePSDResource( 
			IntPtr hPSDMgr,  
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]	resID, 
			uint	uFlags 
			);

		/// <summary>
		/// Returns void. The data is pinned only during the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetPSDOutputResourceBlock" )]
		private static extern void IS40_SetPSDOutputResourceBlock( 
			[MarshalAs( UnmanagedType.LPArray ) ] 
			byte[] pData, 
			uint uDataCount 
			);

		/// <summary>
		/// bCompress is a uint, not a bool.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_AddPNGOutputText")]
		private static extern bool IS40_AddPNGOutputText( 
			[MarshalAs( UnmanagedType.LPStr ) ]	string	pText, 
			[MarshalAs( UnmanagedType.LPStr ) ]	string	pKey, 
			uint	bCompress 
			);

		/// <summary>
		/// Takes no arguments.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ClearPNGInputText" )]
		private static extern bool IS40_ClearPNGInputText();

		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ClearPNGOutputText" )]
		private static extern bool IS40_ClearPNGOutputText();

		/// <summary>
		/// Returns void.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_CopyPNGInputMetadataToOutputMetadata")]
		private static extern void IS40_CopyPNGInputMetadataToOutputMetadata();

		/// <summary>
		/// Releases a PNG line-reader handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyReadPNGLines" )]
		private static extern bool IS40_DestroyReadPNGLines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// Releases a PNG line-writer handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyWritePNGLines" )]
		private static extern bool IS40_DestroyWritePNGLines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// Ten values come back by address, plus the DPI object through [In, Out].
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPNGDims" )]
		private static extern bool IS40_GetPNGDims( 
			IntPtr  hSource, 
			ref uint  puWidth, 
			ref uint  puHeight, 
			ref uint  puBitDepth, 
			ref uint  puColorType, 
			ref uint  puInterlaceType, 
			ref uint  puTransIndex, 
			ref uint  puTransRed, 
			ref uint  puTransGreen,
			ref uint  puTransBlue,
			ref uint  puTransGray, 
			[In, Out] IS4DPIStruct pDPIStruct,
			uint uFlags 
			);

		/// <summary>
		/// The native side writes the key and text into pKey and pText, so each StringBuilder's
		/// capacity must be set before the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPNGInputText" )]
		private static extern bool IS40_GetPNGInputText( 
			uint uIndex,
			[MarshalAs( UnmanagedType.LPStr ) ] StringBuilder  pKey, 
			[MarshalAs( UnmanagedType.LPStr ) ] StringBuilder  pText, 
			ref uint puCompression 
			);

		/// <summary>
		/// Returns the count of text items with no handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPNGInputTextCount" )]
		private static extern uint IS40_GetPNGInputTextCount();

		/// <summary>
		/// pPalColors is in/out.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPNGPalette" )]
		private static extern bool IS40_GetPNGPalette( 
			IntPtr hSource, 
			ref uint pPalColors, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// The palette crosses as an LPArray.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitReadPNGLines" )]
		private static extern IntPtr IS40_InitReadPNGLines( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight,
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[]  pPal,
			uint uFlags 
			);

		/// <summary>
		/// uWidthBytes is a row length in bytes, and fGammaVal is a double.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitWritePNGLines" )]
		private static extern IntPtr IS40_InitWritePNGLines( 
			IntPtr  hDest, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uWidthBytes, 
			uint    uBitDepth, 
			uint    uColors, 
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[]      pPal, 
			uint    uColorType,
			double fGammaVal,
			[In] IS4DPIStruct pDPIStruct,
			uint    uFlags 
			);

		/// <summary>
		/// All five values come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_PNGGetLastBackground" )]
		private static extern void IS40_PNGGetLastBackground( 
			ref uint puIndex, 
			ref uint puRed,  
			ref uint puGreen,  
			ref uint puBlue,  
			ref uint puGray 
			);

		/// <summary>
		/// Reads text into library-held state.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_PNGReadPNGText" )]
		private static extern bool IS40_PNGReadPNGText( 
			IntPtr hSource,
			uint uFlags
			);

		/// <summary>
		/// Passes five uints by value.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_PNGSetDefBackground" )]
		private static extern void IS40_PNGSetDefBackground( 
			uint uIndex,  
			uint uRed, 
			uint uGreen,  
			uint uBlue,  
			uint uGray 
			);

		/// <summary>
		/// No handle is taken.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_PNGSetScreenGamma" )]
		private static extern void IS40_PNGSetScreenGamma( 
			double fScreenGamma 
			);

		/// <summary>
		/// bSet travels as a 4-byte BOOL.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_PNGSetTransparencyIndex" )]
		private static extern void IS40_PNGSetTransparencyIndex( 
			bool bSet,  
			uint uIndex, 
			uint uRed,  
			uint uGreen, 
			uint uBlue, 
			uint uGray 
			);

		/// <summary>
		/// pRow is pinned and must hold a full row.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadNextPNGLine" )]
		private static extern bool IS40_ReadNextPNGLine( 
			IntPtr hSingle,
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pRow, 
			ref uint    puRowIndex 
			);

		/// <summary>
		/// Returns the image as a native pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadPNG" )]
		private static extern IntPtr IS40_ReadPNG( 
			IntPtr  hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			uint    uBitsPerPixel, 
			IntPtr  pPal, uint uFlags 
			);

		/// <summary>
		/// pRow is a pinned byte array.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteNextPNGLine" )]
		private static extern bool IS40_WriteNextPNGLine( 
			IntPtr hSingle,
			[MarshalAs( UnmanagedType.LPArray ) ] byte[] pRow 
			);

		/// <summary>
		/// uComponentBitDepth is per component, while uWidthBytes is the row length in bytes.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WritePNG" )]
		private static extern uint IS40_WritePNG( 
			IntPtr  hDest, 
			IntPtr  pImg, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uWidthBytes, 
			uint    uComponentBitDepth, 
			uint    uColors, 
			IntPtr  pPal, 
			uint    uColorType,
			double fGammaVal,
			[In] IS4DPIStruct pDPIStruct,
			uint    uFlags 
			);

		/// <summary>
		/// Four values come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPNMDims" )]
		private static extern bool IS40_GetPNMDims( 
			IntPtr  hSource, 
			ref uint  puWidth, 
			ref uint  puHeight, 
			ref uint  puMaxVal, 
			ref uint  pFormat, 
			uint uFlags 
			);

		/// <summary>
		/// Returns the image as a native pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadPNM" )]
		private static extern IntPtr IS40_ReadPNM( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			uint uBpp, 
			uint uFlags 
			);

		/// <summary>
		/// uMaxVal is a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WritePNM" )]
		private static extern uint IS40_WritePNM( 
			IntPtr hDest, 
			IntPtr pImg, 
			uint uWidth, 
			uint uHeight, 
			uint uBitsPerPixel, 
			uint uRowStride, 
			uint uMaxVal, 
			uint uFlags 
			);

		/// <summary>
		/// puMode comes back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPSDDims" )]
		private static extern bool IS40_GetPSDDims( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			ref uint puMode,
			[In, Out] IS4DPIStruct pDPIStruct,
			uint uFlags 
			);

		/// <summary>
		/// Adds puBitDepth to IS40_GetPSDDims's outputs.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPSDDimsEx" )]
		private static extern bool IS40_GetPSDDimsEx( 
			IntPtr  hSource, 
			ref uint  puWidth, 
			ref uint  puHeight, 
			ref uint  puBitDepth, 
			ref uint  puMode, 
			[In, Out] IS4DPIStruct pDPIStruct,
			uint uFlags 
			);

		/// <summary>
		/// pPalColors is in/out.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPSDPalette" )]
		private static extern bool IS40_GetPSDPalette( 
			IntPtr hSource, 
			ref uint pPalColors, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// The info structure is filled by reference, and an IntPtr is returned.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPSDThumbnail" )]
		private static extern IntPtr IS40_GetPSDThumbnail( 
			IntPtr hSource,  
			ref ISPSDThumbnailInfo pThumbnailInfo,  
			uint uFlags 
			);

		/// <summary>
		/// Returns the image as a native pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadPSD" )]
		private static extern IntPtr IS40_ReadPSD( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			uint uBitsPerPixel, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// No DPI object is passed, unlike most writers here.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WritePSD" )]
		private static extern uint IS40_WritePSD( 
			IntPtr hDest, 
			IntPtr pImg, 
			uint uWidth, 
			uint uHeight, 
			uint uBitsPerPixel, 
			uint uRowStride, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// Releases a TGA line-writer handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyWriteTGALines" )]
		private static extern bool IS40_DestroyWriteTGALines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// Three values come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTGADims" )]
		private static extern bool IS40_GetTGADims( 
			IntPtr  hSource, 
			ref uint  puWidth, 
			ref uint  puHeight, 
			ref uint  puBitDepth, 
			uint uFlags 
			);

		/// <summary>
		/// pPalColors is in/out.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTGAPalette" )]
		private static extern bool IS40_GetTGAPalette( 
			IntPtr hSource, 
			ref uint pPalColors, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// The palette is a raw pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitWriteTGALines" )]
		private static extern IntPtr IS40_InitWriteTGALines( 
			IntPtr hDest, 
			uint uWidth, 
			uint uHeight, 
			uint uBitsPerPixel, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// Returns the image as a native pointer.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadTGA" )]
		private static extern IntPtr IS40_ReadTGA( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			uint uBitsPerPixel, 
			IntPtr pPal, 
			uint uFlags 
			);

		/// <summary>
		/// pRow is a pinned byte array.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteNextTGALine" )]
		private static extern bool IS40_WriteNextTGALine( 
			IntPtr	hSingle, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]	pRow 
			);

		/// <summary>
		/// The DPI object is [In] only.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteTGA" )]
		private static extern uint IS40_WriteTGA( 
			IntPtr  hDest, 
			IntPtr  pImg, 
			uint    uWidth, 
			uint    uHeight, 
			uint    uBitsPerPixel, 
			uint    uInRowStride, 
			IntPtr  pPal,
			[In] IS4DPIStruct pDPIStruct, 
			uint    uFlags 
			);

		/// <summary>
		/// Releases a TIFF line-writer handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyWriteTIFFLines" )]
		private static extern bool IS40_DestroyWriteTIFFLines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// phData receives a native address and puDataLen its length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTIFFBinaryTag" )]
		private static extern bool IS40_GetTIFFBinaryTag( 
			IntPtr hSource,  
			uint   uFrameIdx, 
			uint   uTiffTagID, 
			ref IntPtr phData,  
			ref uint  puDataLen, 
			uint   uFlags 
			);

		/// <summary>
		/// uPageIndex selects the page.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTIFFDims" )]
		private static extern bool IS40_GetTIFFDims( 
			IntPtr  hSource, 
			uint    uPageIndex, 
			ref uint  puWidth, 
			ref uint  puHeight, 
			ref uint  puBitDepth, 
			[In, Out] IS4DPIStruct pDPIStruct,
			uint    uFlags 
			);

		/// <summary>
		/// Returns a count as a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTIFFPageCount" )]
		private static extern uint IS40_GetTIFFPageCount( 
			IntPtr hSource 
			);

		/// <summary>
		/// pVarData is pinned, with no length passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTIFFTag" )]
		private static extern bool IS40_GetTIFFTag( 
			IntPtr hSource,  
			uint   uFrameIdx, 
			uint   uTiffTagID, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pVarData 
			);

		/// <summary>
		/// The palette crosses as an LPArray.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitWriteTIFFLines" )]
		private static extern IntPtr IS40_InitWriteTIFFLines( 
			IntPtr   hDest, 
			uint	 uWidth, 
			uint	 uHeight, 
			uint     uBitsPerPixel,
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[]  pPal, 
			uint    uCompMode, 
			[In] IS4DPIStruct pDPIStruct, 
			uint    uFlags 
			);

		/// <summary>
		/// uFrameIndex selects the frame.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadTIFF" )]
		private static extern IntPtr IS40_ReadTIFF( 
			IntPtr  hSource, 
			ref uint  puWidth, 
			ref uint  puHeight, 
			uint   uBitsPerPixel, 
			IntPtr  pPal, 
			uint    uFrameIndex, 
			uint    uFlags 
			);

		/// <summary>
		/// Takes a signed Int32, with no handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetTIFF4thChannelAlphaHandlingMode" )]
		private static extern void IS40_SetTIFF4thChannelAlphaHandlingMode( 
			Int32 iAlphaHandlingMode 
			);

		/// <summary>
		/// The data is pinned for the call.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetTIFFBinaryTag" )]
		private static extern void IS40_SetTIFFBinaryTag( 
			uint  uTagID, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]    pData, 
			uint  uDataLen, 
			uint  uFlags 
			);

		/// <summary>
		/// Takes a signed Int32.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetTIFFJPGQuality" )]
		private static extern void IS40_SetTIFFJPGQuality( 
			Int32 iQuality 
			);

		/// <summary>
		/// Takes a signed Int32.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetTIFFOrientation" )]
		private static extern void IS40_SetTIFFOrientation( 
			Int32 iOrientation 
			);

		/// <summary>
		/// Takes a signed Int32.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetTIFFOutputStripSize" )]
		private static extern void IS40_SetTIFFOutputStripSize( 
			Int32 iSize 
			);

		/// <summary>
		/// Takes two uints.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetTIFFOutputTileSize" )]
		private static extern void IS40_SetTIFFOutputTileSize( 
			uint  uTileX,  
			uint  uTileY 
			);

		/// <summary>
		/// pRow is a pinned byte array.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteNextTIFFLine" )]
		private static extern bool IS40_WriteNextTIFFLine( 
			IntPtr	hSingle, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]	pRow 
			);

		/// <summary>
		/// The palette is a raw pointer, and the DPI object is [In] only.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteTIFF" )]
		private static extern uint IS40_WriteTIFF( 
			IntPtr   hDest, 
			IntPtr   pImg, 
			uint     uWidth,  
			uint     uHeight,  
			uint     uBitsPerPixel, 
			uint     uInRowStride, 
			IntPtr   pPal, 
			uint     uCompMode, 
			[In] IS4DPIStruct pDPIStruct,
			uint	 uFlags 
			);


		/// <summary>
		/// Returns an opaque reader handle of the kind the _TR calls take.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CreateTIFFReader_TR" )]
		private static extern IntPtr IS40_CreateTIFFReader_TR( 
			IntPtr  hSource, 
			uint    uFrameIdx, 
			uint    uFlags 
			);

		/// <summary>
		/// Returns an opaque writer handle of the kind the _TW calls take.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CreateTIFFWriter_TW" )]
		private static extern IntPtr IS40_CreateTIFFWriter_TW( 
			IntPtr  hDest, 
			uint    uFlags 
			);

		/// <summary>
		/// Releases a GeoTIFF reader handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyGEOTIFFReader" )]
		private static extern bool IS40_DestroyGEOTIFFReader( 
			IntPtr	hGeoTIFFReader, 
			uint	uFlags 
			);

		/// <summary>
		/// Releases a _TR reader handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyTIFFReader_TR" )]
		private static extern bool IS40_DestroyTIFFReader_TR( 
			IntPtr  hReader, 
			uint    uFlags 
			);

		/// <summary>
		/// Releases a _TW writer handle, here named hTIFF.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyTIFFWriter_TW" )]
		private static extern bool IS40_DestroyTIFFWriter_TW( 
			IntPtr  hTIFF, 
			uint    uFlags 
			);

		/// <summary>
		/// Takes a TIFF reader handle and returns a GeoTIFF reader handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GeoTIFFCreateReader" )]
		private static extern IntPtr IS40_GeoTIFFCreateReader( 
			IntPtr	hTIFFReader,
			uint	uFlags 
			);

		/// <summary>
		/// phData, puDataCount and puDataType all come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GeoTIFFGetTag" )]
		private static extern bool IS40_GeoTIFFGetTag( 
			IntPtr  hGeoTIFFReader, 
			uint    uTagID,  
			ref IntPtr phData,  
			ref uint puDataCount,  
			ref uint puDataType,  
			uint    uFlags 
			);

		/// <summary>
		/// x and y are ref doubles rewritten in place.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GeoTIFFTranslateCoordinates" )]
		private static extern bool IS40_GeoTIFFTranslateCoordinates( 
			IntPtr hGeoTIFFReader, 
			ref double x, 
			ref double y, 
			uint uFlags 
			);

		/// <summary>
		/// Returns a count as a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTIFFPageCount_TR" )]
		private static extern uint IS40_GetTIFFPageCount_TR( 
			IntPtr  hReader 
			);

		/// <summary>
		/// The palette is a raw pointer, and the DPI object is [In] only.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitializeTIFFWriter_TW" )]
		private static extern bool IS40_InitializeTIFFWriter_TW( 
			IntPtr  hWriter,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBitsPerPixel,  
			IntPtr  pPal,  
			uint    uCompMode, 
			[In] IS4DPIStruct pDPIStruct,
			uint    uFlags 
			);

		/// <summary>
		/// uFrameIdx comes after the bits per pixel here.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadTIFF_TR" )]
		private static extern IntPtr IS40_ReadTIFF_TR( 
			IntPtr  hReader, 
			ref uint  pWidth,  
			ref uint  pHeight,  
			uint    uBitsPerPixel, 
			uint    uFrameIdx, 
			IntPtr  pPal, 
			uint    uFlags 
			);

		/// <summary>
		/// The two position uints name the tile position or strip index.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadTIFFTileOrStrip_TR" )]
		private static extern IntPtr IS40_ReadTIFFTileOrStrip_TR( 
			IntPtr  hReader, 
			ref uint  pWidth, 
			ref uint  pHeight, 
			uint    uBitsPerPixel, 
			IntPtr  pPal, 
			uint    xposOrStripIndex, 
			uint    ypos, 
			uint    uFlags 
			);

		/// <summary>
		/// uFrameIdx selects the page.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_SetTIFFPage_TR" )]
		private static extern bool IS40_SetTIFFPage_TR( 
			IntPtr  hReader, 
			uint    uFrameIdx 
			);

		/// <summary>
		/// Takes a writer handle and flags.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteDirectory_TW" )]
		private static extern bool IS40_WriteDirectory_TW( 
			IntPtr hWriter,  
			uint uFlags 
			);

		/// <summary>
		/// Returns a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteTIFF_TW" )]
		private static extern uint IS40_WriteTIFF_TW( 
			IntPtr		hWriter,  
			IntPtr     pImage, 
			uint      uRowStride, 
			uint      uFlags 
			);

		/// <summary>
		/// Releases a TLA line-reader handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyReadTLALines" )]
		private static extern bool IS40_DestroyReadTLALines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// Releases a TLA line-writer handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_DestroyWriteTLALines" )]
		private static extern bool IS40_DestroyWriteTLALines( 
			IntPtr hSingle 
			);

		/// <summary>
		/// The password is an ANSI copy.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTLADims" )]
		private static extern bool IS40_GetTLADims( 
			IntPtr	hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			ref uint  puBitDepth, 
			[MarshalAs( UnmanagedType.LPStr ) ] string pPassword, 
			uint uFlags 
			);

		/// <summary>
		/// phData and puDataLen come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTLAInputTag" )]
		private static extern bool IS40_GetTLAInputTag( 
			uint  uIndex,  
			ref IntPtr phData,  
			ref uint  puDataLen 
			);

		/// <summary>
		/// Returns the count with no handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTLAInputTagCount" )]
		private static extern uint IS40_GetTLAInputTagCount();

		/// <summary>
		/// The string parameter is named pKey here.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetTLAPalette" )]
		private static extern bool IS40_GetTLAPalette( 
			IntPtr hSource, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pKey, 
			ref uint pPalColors, 
			IntPtr  pPal, 
			uint uFlags 
			);

		/// <summary>
		/// Takes bytes per pixel rather than bits.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitReadTLALines" )]
		private static extern IntPtr IS40_InitReadTLALines( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			uint uBytesPerPixel,
			IntPtr  pPal, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pPassword 
			);

		/// <summary>
		/// pDataArray and dataSizeArray are passed by reference, so each is a pointer to the
		/// caller's variable, and uTags gives the count.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_InitWriteTLALines" )]
		private static extern IntPtr IS40_InitWriteTLALines( 
			IntPtr hDest, 
			uint uWidth, 
			uint uHeight, 
			[MarshalAs( UnmanagedType.LPStr ) ] string pPassword, 
			uint uBitsPerPixel, 
			uint uStripSize, 
			uint uFilterType, 
			uint uPalColors,
			IntPtr pPal,
			ref IntPtr  pDataArray, 
			ref uint    dataSizeArray, 
			uint    uTags,  
			uint    uFlags 
			);

		/// <summary>
		/// pRow is a raw IntPtr.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadNextTLALine" )]
		private static extern bool IS40_ReadNextTLALine( 
			IntPtr     hSingle,
			IntPtr     pRow, 
			ref uint    puRowIndex 
			);

		/// <summary>
		/// The password comes before the bytes per pixel.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadTLA" )]
		private static extern IntPtr IS40_ReadTLA( 
			IntPtr    hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pPassword, 
			uint   uBytesPerPixel, 
			IntPtr  pPal, 
			uint   uFlags 
			);

		/// <summary>
		/// pRow is a pinned byte array.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteNextTLALine" )]
		private static extern bool IS40_WriteNextTLALine( 
			IntPtr	hSingle, 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]	pRow 
			);

		/// <summary>
		/// pDataArray and dataSizeArray go by reference, as in IS40_InitWriteTLALines.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteTLA" )]
		private static extern uint IS40_WriteTLA( 
			IntPtr     hDest, 
			IntPtr     pImage, 
			uint       uWidth, 
			uint       uHeight, 
			uint       uBitsPerPixel, 
			uint       uRowStride, 
			uint       uStripSize, 
			uint       uFilterType, 
			uint       uPalColors, 
			IntPtr     pPal, 
			[MarshalAs( UnmanagedType.LPStr ) ] string pPassword,
			ref IntPtr pDataArray,
			ref uint   dataSizeArray,
			uint       uTags, 
			uint       uFlags 
			);

		/// <summary>
		/// Two values come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetWBMPDims" )]
		private static extern bool IS40_GetWBMPDims( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			uint uFlags 
			);

		/// <summary>
		/// The palette crosses as an LPArray.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ReadWBMP" )]
		private static extern IntPtr IS40_ReadWBMP( 
			IntPtr hSource, 
			ref uint puWidth, 
			ref uint puHeight, 
			[MarshalAs( UnmanagedType.LPArray ) ] RGBQuad[]    pPal, 
			uint uBitsPerPixel, 
			uint uFlags 
			);

		/// <summary>
		/// Returns a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_WriteWBMP" )]
		private static extern uint IS40_WriteWBMP( 
			IntPtr hDest, 
			IntPtr pImg, 
			uint uWidth, 
			uint uHeight, 
			uint uRowStride, 
			uint uFlags 
			);

		/// <summary>
		/// maskIdx is a byte, so indexes above 255 cannot be passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Resize8Masked" )]
		private static extern bool IS40_Resize8Masked( 
			IntPtr  pIn, 
			uint    uSrcWidthPix, 
			uint    uSrcHeight, 
			uint    uInRowStride,  
			IntPtr  pOut, 
			uint    uDestWidthPix, 
			uint    uDestHeight, 
			uint    uOutRowStride, 
			IntPtr  pPal, 
			uint    uColors, 
			Byte    maskIdx );

		/// <summary>
		/// phOutDIB is a by-value IntPtr.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ResizeDIB")]
		private static extern bool IS40_ResizeDIB( 
			IntPtr pInDIB, 
			uint uOutW, 
			uint uOutH, 
			IntPtr phOutDIB, 
			uint uMethod, 
			uint uFlags 
			);

		/// <summary>
		/// uComponentsPerPixel comes after the output stride.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ResizeImage")]
		private static extern bool IS40_ResizeImage( 
			IntPtr pImgSrc, 
			uint uWidth,  
			uint uHeight,  
			uint uInRowStride,  
			IntPtr pImgDest,  
			uint uOutWidth,  
			uint uOutHeight, 
			uint uOutRowStride,  
			uint uComponentsPerPixel, 
			uint uMode, 
			uint uFlags 
			);

		/// <summary>
		/// uCutOff is a uint.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ResizeImage1")]
		private static extern bool IS40_ResizeImage1( 
			IntPtr pImgSrc, 
			uint uWidth, 
			uint uHeight, 
			uint uInRowStride,
			IntPtr pImgDest,
			uint uOutWidth,
			uint uOutHeight, 
			uint uOutRowStride,
			uint uCutOff, 
			uint uMode, 
			uint uFlags
			);

		/// <summary>
		/// Input and output each have their own size and stride.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ResizeImage1To8Gray")]
		private static extern bool IS40_ResizeImage1To8Gray( 
			IntPtr pImgSrc, 
			uint uWidth,  
			uint uHeight,  
			uint uInRowStride,  
			IntPtr pImgDest, 
			uint uOutWidth,  
			uint uOutHeight, 
			uint uOutRowStride,  
			uint uMode, 
			uint uFlags 
			);

		/// <summary>
		/// uPalColors comes after the raw palette pointer.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ResizeImage8")]
		private static extern bool IS40_ResizeImage8( 
			IntPtr pImgSrc, 
			uint uWidth,  
			uint uHeight,  
			uint uInRowStride,  
			IntPtr pImgDest, 
			uint uOutWidth,  
			uint uOutHeight, 
			uint uOutRowStride,  
			IntPtr pPal, 
			uint uPalColors, 
			uint uMode, 
			uint uFlags 
			);

		/// <summary>
		/// The palette is a raw pointer with no count.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ResizeImage8To24")]
		private static extern bool IS40_ResizeImage8To24( 
			IntPtr pImgSrc, 
			uint uWidth,  
			uint uHeight,  
			uint uInRowStride,  
			IntPtr pImgDest, 
			uint uOutWidth,  
			uint uOutHeight, 
			uint uOutRowStride,  
			IntPtr	pPal, 
			uint uMode, 
			uint uFlags 
			);

		/// <summary>
		/// clrMask is a uint, and uBytesPerPixel comes after it.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_ResizeImageMasked")]
		private static extern bool IS40_ResizeImageMasked( 
			IntPtr pImage, 
			uint uWidth, 
			uint uHeight, 
			uint uSrcRowStride,  
			IntPtr pImageOut, 
			uint uOutWidth, 
			uint uOutHeight, 
			uint uOutRowStride,  
			uint clrMask, 
			uint uBytesPerPixel, 
			uint uFlags 
			);

		/// <summary>
		/// Returns a size as a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetRotatedBufSize" )]
		private static extern uint IS40_GetRotatedBufSize( 
			double radians, 
			uint uWidth, 
			uint uHeight, 
			uint uBytesPerPixel 
			);

		/// <summary>
		/// pWidth and pHeight come back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetRotatedPixelSize" )]
		private static extern bool IS40_GetRotatedPixelSize( 
			double radians, 
			uint   uWidth,  
			uint   uHeight, 
			ref uint		pWidth, 
			ref uint		pHeight 
			);

		/// <summary>
		/// uRotate is a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_QuickRotate1Bit" )]
		private static extern bool IS40_QuickRotate1Bit( 
			IntPtr pInBuf, 
			uint uWidth, 
			uint uHeight, 
			uint uInRowStride, 
			IntPtr pOutBuf, 
			uint uOutRowStride, 
			uint uRotate 
			);

		/// <summary>
		/// uChannelsPerPixel comes after uRotate.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_QuickRotateImage" )]
		private static extern bool IS40_QuickRotateImage( 
			IntPtr pImage,  
			uint uWidth,  
			uint uHeight,  
			uint uInRowStride,  
			IntPtr pOutput,  
			uint uOutRowStride, 
			uint uRotate, 
			uint uChannelsPerPixel,  
			uint uFlags 
			);

		/// <summary>
		/// Takes no output buffer or strides.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_QuickRotateImageInPlace" )]
		private static extern bool IS40_QuickRotateImageInPlace( 
			IntPtr pImage,  
			uint uWidth,  
			uint uHeight,  
			uint uRotate, 
			uint uChannels, 
			uint uFlags 
			);

		/// <summary>
		/// The RGBQuad palette is copied in, and uPalColors must not exceed its length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RotateImage" )]
		private static extern bool IS40_RotateImage( 
			IntPtr inBuf, 
			uint uWidth,  
			uint uHeight,  
			uint uBytesPerPixel, 
			uint uInRowStride, 
			IntPtr pOut,  
			uint uOutRowStride, 
			RGBQuad[]                        pPal, 
			uint						   uPalColors, 
			double radians, 
			uint uFlags 
			);


		/// <summary>
		/// radians is a double.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_RotateOneBitImage" )]
		private static extern bool IS40_RotateOneBitImage( 
			IntPtr  inBuf,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  pOut, 
			uint    uOutRowStride,  
			double  radians,  
			uint    uFlags 
			);

		/// <summary>
		/// xOffset is signed and comes before the output stride. bFast travels as a 4-byte BOOL.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ShearImageX" )]
		private static extern bool IS40_ShearImageX( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel,  
			uint    uInRowStride, 
			IntPtr  pOut, 
			Int32   xOffset,  
			uint    uOutRowStride, 
			uint    clrBack, 
			bool    bFast, 
			RGBQuad[] pPal, 
			uint    uPalColors 
			);

		/// <summary>
		/// yOffset is signed and comes before the output stride.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ShearImageY" )]
		private static extern bool IS40_ShearImageY( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uBytesPerPixel, 
			uint    uInRowStride, 
			IntPtr  pOut, 
			Int32   yOffset,  
			uint    uOutRowStride, 
			uint    clrBack, 
			bool    bFast, 
			RGBQuad[] pPal, 
			uint	uPalColors 
			);

		/// <summary>
		/// The 1-bit form takes no background or palette.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ShearOneBitX" )]
		private static extern bool IS40_ShearOneBitX( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  pOut, 
			Int32   xOffset, 
			uint    uOutRowStride, 
			uint    uFlags 
			);

		/// <summary>
		/// yOffset is signed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_ShearOneBitY" )]
		private static extern bool IS40_ShearOneBitY( 
			IntPtr  pImage,  
			uint    uWidth,  
			uint    uHeight,  
			uint    uInRowStride, 
			IntPtr  pOut, 
			Int32   yOffset,  
			uint    uOutRowStride, 
			uint    uFlags 
			);

		/// <summary>
		/// Returns a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CloseDest" )]
		private static extern uint IS40_CloseDest( 
			IntPtr hDest 
			);

		/// <summary>
		/// Returns a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_CloseSource" )]
		private static extern uint IS40_CloseSource( 
			IntPtr hSource 
			);

		/// <summary>
		/// Takes a manager handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_EOF" )]
		private static extern bool IS40_EOF( 
			IntPtr hMgr 
			);

		/// <summary>
		/// puPos comes back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetPos" )]
		private static extern bool IS40_GetPos( 
			IntPtr hMgr, 
			ref uint puPos 
			);

		/// <summary>
		/// puSize comes back by address.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_GetSize" )]
		private static extern bool IS40_GetSize( 
			IntPtr    hMgr, 
			ref uint  puSize 
			);

		/// <summary>
		/// Returns a 4-byte BOOL.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IsValidManager" )]
		private static extern bool IS40_IsValidManager( 
			IntPtr hMgr 
			);

		/// <summary>
		/// Same signature as IS40_IsValidManager, bound to a separate entry point.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_IsValidManagerNoErr" )]
		private static extern bool IS40_IsValidManagerNoErr( 
			IntPtr hMgr 
			);

		/// <summary>
		/// The path is converted to the ANSI code page. IsAppend travels as a 4-byte BOOL.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OpenFileDest" )]
		private static extern IntPtr IS40_OpenFileDest( 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pFileName, 
			bool IsAppend 
			);

		/// <summary>
		/// The path is converted to the ANSI code page.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OpenFileSource" )]
		private static extern IntPtr IS40_OpenFileSource( 
			[MarshalAs( UnmanagedType.LPStr ) ] string  pFileName 
			);

		
		/// <summary>
		/// IsAppend travels as a 4-byte BOOL.
		/// </summary>
		[DllImport("_ISource40.dll", EntryPoint="_IS40_OpenHandleDest")]
		private static extern IntPtr IS40_OpenHandleDest(
			IntPtr handle,
			bool IsAppend
			);

		/// <summary>
		/// Takes a single handle.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OpenHandleSource" )]
		private static extern IntPtr IS40_OpenHandleSource( 
			IntPtr      handle 
			);

		/// <summary>
		/// pInBuf is pinned only for the duration of this call, and uBufLen gives its length.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OpenMemorySource" )]
		private static extern IntPtr IS40_OpenMemorySource( 
			[MarshalAs( UnmanagedType.LPArray ) ] byte[]  pInBuf, 
			uint uBufLen 
			);

		/// <summary>
		/// The output buffer is written until the destination is closed, so it must stay fixed
		/// until then.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OpenMemoryDest" )]
		private static extern IntPtr IS40_OpenMemoryDest( 
			IntPtr  pOutBuf, 
			uint uBufLen, 
			bool IsAppend 
			);

		/// <summary>
		/// Takes only flags.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_OpenNullDest" )]
		private static extern IntPtr IS40_OpenNullDest( 
			uint uFlags 
			);

		/// <summary>
		/// pData is pinned, and uDataLen must not exceed its length, since only a pointer crosses.
		/// The result is a uint.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Read" )]
		private static extern uint IS40_Read( 
			IntPtr									hSource, 
			[MarshalAs( UnmanagedType.LPArray ) ]	byte[] pData, 
			uint									uDataLen 
			);

		/// <summary>
		/// uOffset is a signed Int32 despite the u prefix, so negative offsets can be passed.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Seek" )]
		private static extern bool IS40_Seek( 
			IntPtr      hMgr, 
			Int32       uOffset, 
			uint        uOrigin 
			);

		/// <summary>
		/// The handle parameter is named hSource though it is passed to a write.
		/// </summary>
		[DllImport( "_ISource40.dll", EntryPoint="_IS40_Write" )]
		private static extern bool IS40_Write( 
			IntPtr									hSource, 
			[MarshalAs( UnmanagedType.LPArray ) ]	byte[] pData, 
			uint									uDataLen 
			);

		/// <summary>
		/// CharSet.Ansi matches the LPStr attribute. The StringBuilder's Capacity sets the buffer
		/// size.
		/// </summary>
		[DllImport("_SAJ2K10.dll", EntryPoint="_SAJ2K_GetLibVersion",CharSet=CharSet.Ansi)]
		private static extern void J2K_GetLibVersion(
			[MarshalAs( UnmanagedType.LPStr )]StringBuilder version 
			);

		/// <summary>
		/// Takes one IntPtr of hook data.
		/// </summary>
		[DllImport("_SAJ2K10.dll", EntryPoint="_SAJ2K_SetImgSourceHooks")]
		private static extern bool SAJ2K_SetImgSourceHooks(
			IntPtr  hook 
			);

		/// <summary>
		/// scale is a double, and the width and height come back by address.
		/// </summary>
		[DllImport("_SAJ2K10.dll", EntryPoint="_SAJ2K_ReadJ2K")]
		private static extern IntPtr J2K_ReadJ2K( 
			IntPtr  hSrc,
			ref uint  width,
			ref uint  height,
			uint    outBpp,
			double  scale,
			uint    flags
			);

		/// <summary>
		/// Returns a bool, not the uint of the _ISource40 writers, with Quality as a uint.
		/// </summary>
		[DllImport("_SAJ2K10.dll", EntryPoint="_SAJ2K_WriteJ2K")]
		private static extern bool J2K_WriteJ2K(
			IntPtr  hDst,
			IntPtr  srcImg,
			uint    width,
			uint    height,
			uint    BPP,
			uint    Quality,
			uint    uNumLevels,
			[In] IS4DPIStruct pDPIStruct,
			uint    uFlags 
			);

		/// <summary>
		/// Same as J2K_WriteJ2K, but Quality is a double.
		/// </summary>
		[DllImport("_SAJ2K10.dll", EntryPoint="_SAJ2K_WriteJ2KEx")]
		private static extern bool J2K_WriteJ2KEx(
			IntPtr  hDst,
			IntPtr  srcImg,
			uint    width,
			uint    height,
			uint    BPP,
			double  Quality,
			uint    uNumLevels,
			[In] IS4DPIStruct pDPIStruct,
			uint    uFlags 
			);
		/// <summary>
		/// Four values come back by address, plus the DPI object.
		/// </summary>
		[DllImport("_SAJ2K10.dll", EntryPoint="_SAJ2K_GetJ2KDims")]
		private static extern bool J2K_GetJ2KDims(
			IntPtr  hSrc,
			ref uint  width,
			ref uint  height,
			ref uint  pixelBitDepth,
			ref uint  compBitDepth,
			[In, Out] IS4DPIStruct dpiStruct,
			uint    flags
			);

		/// <summary>
		/// A private bool with no initializer, so it starts false for each new ImgSource.
		/// </summary>
		private bool  PluginJ2KAdded;

		/// <summary>
		/// Takes one IntPtr of hook data.
		/// </summary>
		[DllImport("_SAFPX10.dll", EntryPoint="_SAFPX_SetImgSourceHooks")]
		private static extern bool SAFPX_SetImgSourceHooks( 
			IntPtr hooks 
			);

		/// <summary>
		/// CharSet.Ansi matches the LPStr attribute. The parameter keeps the name verion.
		/// </summary>
		[DllImport("_SAFPX10.dll", EntryPoint="_SAFPX_GetLibVersion",CharSet=CharSet.Ansi)]
		private static extern void FPX_GetLibVersion( 
			[MarshalAs( UnmanagedType.LPStr )]StringBuilder verion 
			);

		/// <summary>
		/// Four values come back by address.
		/// </summary>
		[DllImport("_SAFPX10.dll", EntryPoint="_SAFPX_GetFPXDims")]
		private static extern bool FPX_GetFPXDims( 
			IntPtr hSrc,
			ref uint width,
			ref uint height,
			ref uint pTileWidth,
			ref uint pTileHeight
			);


		/// <summary>
		/// subFrmIndx selects the sub-frame.
		/// </summary>
		[DllImport("_SAFPX10.dll", EntryPoint="_SAFPX_ReadFPX")]
		private static extern IntPtr FPX_ReadFPX( 
			IntPtr  hSrc,
			ref uint    pWidth,
			ref uint    pHeight,
			uint    bitsPerPixel,
			uint    subFrmIndx,
			uint    flags
			);

		/// <summary>
		/// Returns a bool, with compType and quality as uints.
		/// </summary>
		[DllImport("_SAFPX10.dll", EntryPoint="_SAFPX_WriteFPX")]
		private static extern bool FPX_WriteFPX( 
			IntPtr  hDst,
			IntPtr  srcImg,
			uint    width,
			uint    height,
			uint    BPP,
			uint    compType,
			uint    quality,
			uint    flags 
			);

		/// <summary>
		/// A private bool with no initializer, so it starts false for each new ImgSource.
		/// </summary>
		private bool  PluginFPXAdded;

		/// <summary>
		/// Takes one IntPtr of hook data.
		/// </summary>
		[DllImport("_SARAW22.dll", EntryPoint="_SARAW_SetImgSourceHooks")]
		private static extern bool SARAW_SetImgSourceHooks( 
			IntPtr hooks 
			);

		/// <summary>
		/// The StringBuilder's Capacity sets the buffer the version is written into.
		/// </summary>
		[DllImport("_SARAW22.dll", EntryPoint="_SARAW_GetLibVersion",CharSet=CharSet.Ansi)]
		private static extern void RAW_GetLibVersion( 
			[MarshalAs( UnmanagedType.LPStr )]StringBuilder vers 
			);

		/// <summary>
		/// make and model are StringBuilders whose Capacity must be set before the call. The four
		/// doubles come back by address.
		/// </summary>
		[DllImport("_SARAW22.dll", EntryPoint="_SARAW_GetRAWDims")]
		private static extern bool RAW_GetRAWDims( 
			IntPtr  hSrc ,
			ref uint  width  ,
			ref uint  height ,
			[MarshalAs( UnmanagedType.LPStr )] StringBuilder  make ,
			[MarshalAs( UnmanagedType.LPStr )] StringBuilder  model,
			ref double  isoSpeed  ,
			ref double  shutter ,
			ref double  aperure ,
			ref double  focalLens ,
			uint    flags 
			);

		/// <summary>
		/// The two profile strings are ANSI copies, and a null string arrives as a null pointer.
		/// iQuality and black are signed ints.
		/// </summary>
		[DllImport("_SARAW22.dll", EntryPoint="_SARAW_ReadRAW")]
		private static extern IntPtr RAW_ReadRAW( 
			IntPtr          hSrc ,
			ref uint    width  ,
			ref uint    height ,
			uint    bitsPerPixel ,
			double  brightness,
			int iQuality,
			int black, 
			[MarshalAs( UnmanagedType.LPStr )] string    cameraProfile ,
			[MarshalAs( UnmanagedType.LPStr )] string    outputProfile ,
			uint    uShotSelect ,
			uint uHighlightMode,
			uint    flags 
			);

		/// <summary>
		/// Takes a uint and returns an IntPtr.
		/// </summary>
		[DllImport("_SARAW22.dll", EntryPoint="_SARAW_SetOutputNoProfileColorSpace")]
		private static extern IntPtr SARAW_SetOutputNoProfileColorSpace(uint csi);

		/// <summary>
		/// A private bool with no initializer, so it starts false for each new ImgSource.
		/// </summary>
		private bool PluginRAWAdded;

		/// <summary>
		/// A private string that stays null until assigned. If passed to RAW_ReadRAW's profile
		/// parameters, null arrives as a null pointer.
		/// </summary>
		private string defaultProfile;
    }
}
