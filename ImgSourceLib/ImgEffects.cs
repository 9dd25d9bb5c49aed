/*
 * Wraps a native image-effects library so it can work on GDI+ bitmaps, and adds a managed set of
 * automatic colour adjustments, a soft-focus effect and an anisotropic denoiser. Most native
 * effects take one of two paths. The in-place path clones the image, locks its bits, lets the
 * native function rewrite them and unlocks them. The two-buffer path locks the source and a new
 * bitmap of the same size and format, so the native function reads one and writes the other.
 * Transform methods register a transform with the library, run TransformProcess, then clear the
 * library's transform list. The automatic adjustments fill imgCurrent and data with
 * InitAutoEffects, rewrite data through look-up tables or colour-space round trips, and rebuild a
 * bitmap with ToBitmap.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Imaging;

namespace ImgSourceLib
{
    /// <summary>
    /// Holds the working state of the automatic adjustments (imgCurrent, data, datahsl, datalab)
    /// between InitAutoEffects, the histogram builders and ToBitmap. Any method that reads data has
    /// to run after InitAutoEffects has filled it, because the field is null until then. The native
    /// effect wrappers read none of these fields, so they can be called in any order, but the
    /// automatic methods replace the shared fields on every call.
    /// </summary>
    public class ImgEffects
    {
        #region P/Invoke DLL Imports
        /// <summary>
        /// Read only by bluranisotropic, which uses it to turn theta from degrees into radians;
        /// theta 30 gives 30*PI/180, about 0.524.
        /// </summary>
        private const double PI = 3.141592653589793;

        /// <summary>
        /// Working bitmap of the automatic adjustments. InitAutoEffects sets it to a converted copy
        /// of the input. AutoLevels, _AutoContrast and AutoColors replace it with the bitmap they
        /// return, and SoftFocus returns it after drawing into it, so the caller's result and this
        /// field are the same object until the next automatic call.
        /// </summary>
        public Bitmap imgCurrent;
        /// <summary>
        /// One entry per pixel in row-major order, filled by bitmaptodata, so its length is
        /// width*height. The histogram builders take data.Length as the pixel count, and every
        /// lookup-table pass rewrites it in place before ToBitmap writes it back out.
        /// </summary>
        private ColorEx[] data;
        /// <summary>
        /// Per-pixel hue, saturation and lightness, filled by BuildHSLHistograms at the same
        /// indices as data and read back by AutoColors.
        /// </summary>
        private HSL[] datahsl;
        /// <summary>
        /// Per-pixel Lab values, allocated and filled inside AutoWhiteBalance and read only there.
        /// </summary>
        private DataLab[] datalab;

        /// <summary>
        /// Takes the key as an ANSI C string. RegisterISourceDLL calls it from the constructor, so
        /// every instance makes this call before it can run any effect.
        /// </summary>
        [DllImport("_ISEffects40.dll", CharSet=CharSet.Ansi,EntryPoint="_ISE40_Initialize")] 
        private static extern void ISE40_Initialize(
            [MarshalAs(UnmanagedType.LPStr) ]string pKey);

        /// <summary>
        /// Takes no arguments. The finalizer calls it, so it runs once for each finalized instance,
        /// at a time the garbage collector chooses.
        /// </summary>
        [DllImport("_ISEffects40.dll", CharSet=CharSet.Ansi,EntryPoint="_ISE40_Exit")] 
        private static extern void ISE40_Exit();

        /// <summary>
        /// In-place entry points like this one take a single pixel pointer with bytes per pixel and
        /// row stride and write their result back into that buffer. The wrappers hand them the
        /// Scan0 and Stride of a locked clone, and a false return makes the wrapper return null.
        /// </summary>
        [DllImport("_ISEffects40.dll", CharSet=CharSet.Ansi,EntryPoint="_ISE40_AdjustTint")] 
        private static extern bool ISE40_AdjustTint(IntPtr pIn,
            uint uWidth,
            uint uHeight, 
            uint uBytesPerPixel,
            uint uRowStride,
            int iTint,
            uint uFlags);

        /// <summary>
        /// Two-buffer entry points take separate input and output pointers, each with its own
        /// stride. The wrappers pass the locked source and a new bitmap of the same size and pixel
        /// format. Crackle reaches this one only after converting its input with
        /// Utils.ConvertTo24Bits.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_CrackleRGB")] 
        private static extern bool ISE40_CrackleRGB(IntPtr pIn,
            uint w, 
            uint h, 
            uint uInRowStride,
            IntPtr pOut, 
            uint uOutRowStride,
            uint mode,
            uint uDefinition, 
            uint uFlags);

        /// <summary>
        /// clr arrives as Color.ToArgb cast to uint, that is 0xAARRGGBB with alpha in the top byte;
        /// opaque red becomes 0xFFFF0000.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_DuotoneImage")] 
        private static extern bool ISE40_DuotoneImage(IntPtr pRGB,
            uint w, 
            uint h,
            uint uBytesPerPixel,
            uint uRowStride,
            uint clr,
            uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_Fingerprint")] 
        private static extern bool ISE40_Fingerprint(IntPtr pIn, 
            uint uWidth, 
            uint uHeight,
            uint uInRowStride,
            IntPtr pOut,
            uint uOutRowStride,
            double fDepth, 
            uint uFilterSize, 
            uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_GauzyRGB")] 
        private static extern bool ISE40_GauzyRGB(IntPtr pIn,
            uint w, 
            uint h, 
            uint uInRowStride,
            IntPtr pOut, 
            uint uOutRowStride,
            double fBlurAmount,
            double fSharpAmount,
            double fClarity,
            uint uMode);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_GenerateColoredNoise")] 
        private static extern bool ISE40_GenerateColoredNoise(IntPtr pIn,
            uint uWidth,
            uint uHeight,
            uint uRowStride,
            uint clrLow,
            uint uSize, 
            uint uMode);

        /// <summary>
        /// Fills an 8-bit mask laid out at uOutRowStride. The match colour (h, s, vOrL), the three
        /// tolerances and the start pixel come straight from the private wrapper without range
        /// checks.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_GetHSVColorMatchMaskFromImage")] 
        private static extern bool ISE40_GetHSVColorMatchMaskFromImage(IntPtr pHSV,
            uint uWidth,
            uint uHeight,
            uint uInRowStride,
            IntPtr p8BitMask,
            uint uOutRowStride,
            uint uStartX,
            uint uStartY,
            double h,
            double s,
            double vOrL, 
            uint uFillMode, 
            double fHTolerance,
            double fSTolerance,
            double fVOrLTolerance, 
            uint uFlags);

        /// <summary>
        /// Takes no flags argument. bSmoothDots is a managed bool, which the default marshalling
        /// passes as a 4-byte Win32 BOOL.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_HalftoneImage")] 
        private static extern bool ISE40_HalftoneImage(IntPtr pIn, 
            uint uWidth, 
            uint uHeight, 
            uint uBytesPerPixel, 
            uint uRowStride, 
            uint uMaxDotSize, 
            bool bSmoothDots);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_InvertImage")] 
        private static extern bool ISE40_InvertImage(IntPtr pIn, 
            uint uWidth, 
            uint uHeight, 
            uint uBytesPerPixel, 
            uint uRowStride,
            uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_MosaicImage")] 
        private static extern bool ISE40_MosaicImage(IntPtr pIn,
            uint uWidth, 
            uint uHeight, 
            uint uBytesPerPixel, 
            uint uRowStride, 
            uint uSquareSize);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_OilPaintRGB")] 
        private static extern bool ISE40_OilPaintRGB(IntPtr pInRGB,
            uint uWidth,
            uint uHeight,
            uint uInRowStride,
            IntPtr pOutRGB, 
            uint uOutRowStride,
            uint uBrushWidth, 
            uint uMaxDensity, 
            uint uFlags);

        /// <summary>
        /// Takes no bytes-per-pixel argument. Posterize calls it only on the image returned by
        /// Utils.ConvertTo24Bits, passing that image's width, height and stride.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_PosterizeRGB")] 
        private static extern bool ISE40_PosterizeRGB(IntPtr pIn, 
            uint uWidth, 
            uint uHeight,
            uint uRowStride, 
            uint uFlags);

        /// <summary>
        /// Takes no row strides, so the wrapper passes only the two buffer addresses, the size, the
        /// mode, the filter switch and the darkness value.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_Scribble")] 
        private static extern bool ISE40_Scribble(IntPtr pIn,
            uint uWidth, 
            uint uHeight,
            IntPtr pOut,
            uint uMode, 
            bool bFilterFirst, 
            uint uDark);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_SolarizeImage")] 
        private static extern bool ISE40_SolarizeImage(IntPtr pIn,
            uint uWidth,
            uint uHeight, 
            uint uBytesPerPixel,
            uint uRowStride, 
            uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_Stipple")] 
        private static extern bool ISE40_Stipple(IntPtr pIn,
            uint w, 
            uint h, 
            uint uInRowStride,
            IntPtr pOut, 
            uint uOutRowStride,
            uint uSize, 
            uint uFilter, 
            uint uMode);

        /// <summary>
        /// Input and output pixel sizes are separate here. TintGrayscale reads the source at its
        /// own stride and writes into a new 24-bit bitmap, whose bytes per pixel and stride it
        /// passes as uOutBpp and uOutRowStride.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_TintGrayscale")] 
        private static extern bool ISE40_TintGrayscale(IntPtr pIn, 
            uint uWidth, 
            uint uHeight, 
            uint uInRowStride,
            IntPtr pOut,
            uint uOutBpp, 
            uint uOutRowStride, 
            uint clrTint, 
            uint uFlags);

        [DllImport("_ISEffects40.dll", CharSet=CharSet.Ansi,EntryPoint="_ISE40_WatercolorTintRGB")] 
        private static extern bool ISE40_WatercolorTintRGB(IntPtr pInRGB,
            uint uWidth,
            uint uHeight,
            uint uInRowStride,
            IntPtr pOutRGB, 
            uint uOutRowStride,
            double fBlur, 
            uint uFlags);

        /// <summary>
        /// The FFT helpers and NextPowerOfTwo bind to _ISource40.dll, a different file from the
        /// effects declared above, although their entry points share the _ISE40_ prefix.
        /// </summary>
        [DllImport("_ISource40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_AllocFFTGrid")] 
        private static extern IntPtr ISE40_AllocFFTGrid(uint uWidth, uint uHeight);

        [DllImport("_ISource40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_DoFFT")] 
        private static extern bool ISE40_DoFFT(IntPtr pInputB,
            ref Double pInputD,
            uint uWidth, 
            uint uHeight, 
            uint uRowStride,
            ref double grid);

        [DllImport("_ISource40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_DoFFTInverse")] 
        private static extern bool ISE40_DoFFTInverse(uint uWidth, 
            uint uHeight, 
            ref double grid);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_FilterFFT")] 
        private static extern bool ISE40_FilterFFT(ref double grid,
            uint width, 
            uint height, 
            uint uFilterType,
            ref double pParams);

        [DllImport("_ISource40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_MakeGrayscaleFromFFT")] 
        private static extern bool ISE40_MakeGrayscaleFromFFT(IntPtr pOutB,
            ref double pOutD,
            ref double grid,
            uint width,
            uint height,
            uint uRowStride,
            bool bTransformed, 
            bool bSCaled);

        [DllImport("_ISource40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_NextPowerOfTwo")] 
        private static extern uint ISE40_NextPowerOfTwo(uint val);


        /// <summary>
        /// In this signature the output stride comes before the output pointer; AdaptiveUnsharpMask
        /// passes its arguments in that order.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_AdaptiveUnsharpMask")] 
        private static extern bool ISE40_AdaptiveUnsharpMask(IntPtr pIn,
            uint w, uint h, uint bpp, uint uInRowStride,
            uint uOutRowStride, IntPtr pOut, 
            uint uThreshold, double fAmount, 
            uint uFlags);


        /// <summary>
        /// The noise adders work in place on one buffer. Some wrappers add ChannelsEnum.alpha to
        /// uFlags for 4-byte pixels and some pass the caller's flags unchanged, so each wrapper has
        /// to be checked on its own.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_AddGaussianNoise")] 
        private static extern bool ISE40_AddGaussianNoise(IntPtr pIn,
            uint uWidth, uint uHeight,
            uint uBytesPerPixel, uint uInRowStride,
            double fVariance, double fMean,
            bool bMonochromatic, uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddNegativeExpNoise")] 
        private static extern bool ISE40_AddNegativeExpNoise(IntPtr pIn,
            uint uWidth, uint uHeight,
            uint uBytesPerPixel, uint uInRowStride,
            double fVariance,
            bool bMonochromatic, uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_AddRayleighNoise")] 
        private static extern bool ISE40_AddRayleighNoise(IntPtr pIn, 
            uint uWidth, uint uHeight,
            uint uBytesPerPixel, uint uInRowStride,
            double fVariance, 
            bool bMonochromatic, uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_AddUniformNoise")] 
        private static extern bool ISE40_AddUniformNoise(IntPtr pIn, 
            uint uWidth, uint uHeight,
            uint uBytesPerPixel, uint uInRowStride,
            double fVariance, double fMean,
            bool bMonochromatic, uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_ArithmeticMeanFilter")] 
        private static extern bool ISE40_ArithmeticMeanFilter(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_BlurImage")] 
        private static extern bool ISE40_BlurImage(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, double k,
            uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_DustAndScratches")] 
        private static extern bool ISE40_DustAndScratches(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, uint uThreshold,
            double fAmount, uint uFlags);

        /// <summary>
        /// pMean is marshalled as a pointer to the first element of a managed double array.
        /// FindImageMean gives it one slot per byte of a pixel, so a 3-byte image gets three slots.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_FindImageMean")] 
        private static extern bool ISE40_FindImageMean(IntPtr pIn,
            uint uWidth, uint uHeight,
            uint uBytesPerPixel, uint uInRowStride,
            [MarshalAs(UnmanagedType.LPArray)] double[] pMean,
            uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_FindImageStandardDeviation")] 
        private static extern bool ISE40_FindImageStandardDeviation(IntPtr pIn,
            uint uWidth, uint uHeight,
            uint uBytesPerPixel, uint uInRowStride,
            [MarshalAs(UnmanagedType.LPArray)] double[] pStdDeviation,
            uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_GeometricMeanFilter")] 
        private static extern bool ISE40_GeometricMeanFilter(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_HarmonicMeanFilter")] 
        private static extern bool ISE40_HarmonicMeanFilter(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, uint uFlags);

        /// <summary>
        /// Takes per-channel means and standard deviations as arrays, together with the four k
        /// weights. LocalHistogramEnhancement computes both arrays over the whole image before
        /// making this call.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_LocalHistogramEnhancement")] 
        private static extern bool ISE40_LocalHistogramEnhancement(IntPtr pIn,
            uint uWidth, uint uHeight,
            uint uBytesPerPixel, uint uInRowStride,
            IntPtr pOut, uint uOutRowStride,
            uint uFilterSize,
            [MarshalAs(UnmanagedType.LPArray)] double[] pMeans,
            [MarshalAs(UnmanagedType.LPArray)] double[] pStdDeviations,
            double k0, double k1, double k2, double k3,
            uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_MaximumFilter")] 
        private static extern bool ISE40_MaximumFilter(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, uint uFlags);

        /// <summary>
        /// Takes no bytes-per-pixel value. MedianFilter1Bit passes N straight through with flags 0.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_MedianFilter1Bit")] 
        private static extern bool ISE40_MedianFilter1Bit(IntPtr pIn,
            uint uWidth, uint uHeight,
            uint uInRowStride, IntPtr pOut,
            uint uOutRowStride, uint N, 
            uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_MedianFilterImage")] 
        private static extern bool ISE40_MedianFilterImage(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_MidpointFilter")] 
        private static extern bool ISE40_MidpointFilter(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_MinimumFilter")] 
        private static extern bool ISE40_MinimumFilter(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_SharpenImage")] 
        private static extern bool ISE40_SharpenImage(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, double k, uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_ThresholdFilter")] 
        private static extern bool ISE40_ThresholdFilter(IntPtr pIn,
            uint uWidth, uint uHeight,
            uint uBytesPerPixel, uint uInRowStride,
            uint uMinVal, uint uMaxVal, uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_YpMeanFilter")] 
        private static extern bool ISE40_YpMeanFilter(IntPtr pIn,
            uint uWidth, uint uHeight,
            IntPtr pOut, uint uBytesPerPixel,
            uint uInRowStride, uint uOutRowStride,
            uint uFilterSize, int iP, uint uFlags);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_CannyEdgeDetector")] 
        private static extern bool ISE40_CannyEdgeDetector(IntPtr pIn,
            uint w, uint h, uint uInRowStride,
            IntPtr pOut, uint uOutRowStride,
            double fSigma, double tLow,
            double tHigh, uint uFlags);


        /// <summary>
        /// Returns its result through hOut, with the result's size in outW and outH, so the output
        /// buffer and its size are set by the library. DropShadow starts all three at zero and
        /// builds the returned bitmap from them.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_DropShadow")] 
        private static extern bool ISE40_DropShadow(IntPtr pIn,
            uint inW, uint inH, uint uBpp,
            ref IntPtr hOut,
            ref uint outW, ref uint outH,
            int iOffsetMax,
            int diffusion,
            uint clrBackground,
            uint clrShadow,
            int iDeg, uint uFlags);

        /// <summary>
        /// iOctaves, fPersistence and fScale pass through unchanged; GenerateHugoNoise widens its
        /// int scale to this double.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_GenerateHugoNoise")] 
        private static extern bool ISE40_GenerateHugoNoise(IntPtr pOut,
            uint uWidth, uint uHeight,
            uint uRowStride, int iOctaves,
            double fPersistence, double fScale);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_GeneratePerlinNoise")] 
        private static extern bool ISE40_GeneratePerlinNoise(IntPtr pOut,
            uint uWidth, uint uHeight,
            uint uRowStride, double fScale);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_Get3DSplinePoints")] 
        private static extern bool ISE40_Get3DSplinePoints(uint uOutPoints,
            uint uInPoints, uint uDegree,
            ref double inX, ref double inY,
            ref double inZ, ref double outX,
            ref double outY, ref double outZ);


        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_GetLastError")] 
        private static extern uint ISE40_GetLastError();

        /// <summary>
        /// buf is a StringBuilder, which the marshaller passes as a writable ANSI character buffer
        /// of the builder's capacity and copies back into the builder after the call.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_GetLibVersion")] 
        private static extern void ISE40_GetLibVersion(System.Text.StringBuilder buf);

        /// <summary>
        /// uNumColors gives the length of both clrs and fPercentages. The linear wrapper passes
        /// clrs.Length after checking that the two arrays have the same length.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_GradientFillImageLinear")] 
        private static extern bool ISE40_GradientFillImageLinear(IntPtr pOut, 
            uint uWidth, uint uHeight, uint uBpp, 
            uint uRowStride, double fLinePoint1X, 
            double fLinePoint1Y, double fLinePoint2X, 
            double fLinePoint2Y, 
            ref RGBQuad[] clrs, 
            [MarshalAs(UnmanagedType.LPArray)] double[] fPercentages, 
            uint uNumColors, int iMode, double fPower, 
            uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_GradientFillImageRadial")] 
        private static extern bool ISE40_GradientFillImageRadial(IntPtr pOut, 
            uint uWidth, uint uHeight, uint uBpp, 
            uint uRowStride, double fMaxDistance, 
            int iCenterX, int iCenterY, 
            ref RGBQuad[] clrs, 
            [MarshalAs(UnmanagedType.LPArray)] double[] fPercentages, 
            uint uNumColors, int iMode, double fPower, 
            uint uFlags);

        /// <summary>
        /// eStyle receives the BlurStyle enum cast to int: linear 0, radial 1, zoom 2. length is an
        /// int, unlike the uint sizes around it.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_MotionBlur")] 
        private static extern bool ISE40_MotionBlur(IntPtr pIn, 
            uint uWidth, uint uHeight, uint uInRowStride, 
            IntPtr pOut, uint uOutRowStride, uint uBpp, double fAngle, 
            double fDistance, int length, int eStyle);

        /// <summary>
        /// to and from are passed by reference as System.Drawing.Point values, each a pair of
        /// 32-bit ints.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_PushImage")] 
        private static extern bool ISE40_PushImage(IntPtr pInBuf,
            uint uWidth,
            uint uHeight, 
            uint uBytesPerPixel,
            uint uRowStride, 
            IntPtr pOutBuf,
            ref System.Drawing.Point to, 
            ref System.Drawing.Point from, 
            uint uFlags);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_ShadeBevelEdge")] 
        private static extern bool ISE40_ShadeBevelEdge(IntPtr pIn, 
            uint uWidth, uint uHeight, uint uInRowStride, 
            uint uBevelSize, uint uBpp, 
            uint uFlags,
            double leftPct, 
            double topPct,
            double rightPct,
            double bottomPct,
            double fSmoothFactor);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_CloseGray")] 
        private static extern bool ISE40_CloseGray(IntPtr pInGray,
            uint uWidth, uint uHeight, uint uInRowStride,
            ref Int32[][] piMask,
            int N,
            IntPtr pOutGray, uint uOutRowStride);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_IntersectBuffers")] 
        private static extern bool ISE40_IntersectBuffers(
            IntPtr pA, IntPtr pB, IntPtr pOut, uint uLen);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_InvertBuffer")] 
        private static extern bool ISE40_InvertBuffer(IntPtr pBuf, uint uLen);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_OpenGray")] 
        private static extern bool ISE40_OpenGray(IntPtr pInGray,
            uint uWidth, uint uHeight, uint uInRowStride,
            ref Int32[][] piMask,
            int N,
            IntPtr pOutGray, uint uOutRowStride);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi, EntryPoint="_ISE40_MorphoBoundaryExtraction1Bit")] 
        private static extern bool ISE40_MorphoBoundaryExtraction1Bit(
            IntPtr pIn, uint uWidth, uint uHeight, uint uInRowStride, 
            IntPtr pOut, uint uOutRowStride, 
            ref Int32[][] pMask, uint N, uint J, uint uFlags);

        /// <summary>
        /// These calls share a handle. InitializePerlinNoise3D creates it, the slice calls read
        /// from it, and DestroyPerlinNoise3D releases it. Each public slice method creates one
        /// handle and destroys it before returning.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_DestroyPerlinNoise3D")] 
        private static extern bool ISE40_DestroyPerlinNoise3D(IntPtr hPerlin);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_GetPerlinNoise3DSliceBYTE")] 
        private static extern bool ISE40_GetPerlinNoise3DSliceBYTE(
            IntPtr hPerlin,
            IntPtr pOut,
            uint uWidth,
            uint uHeight,
            uint uRowStride, 
            double fScale,
            double fZOffset);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_GetPerlinNoise3DSliceDouble")] 
        private static extern bool ISE40_GetPerlinNoise3DSliceDouble(
            IntPtr hPerlin,
            IntPtr pOut, 
            uint uWidth,
            uint uHeight,
            uint uRowStride, 
            double fScale,
            double fZOffset);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_InitializePerlinNoise3D")] 
        private static extern IntPtr ISE40_InitializePerlinNoise3D(uint uFlags);
        #endregion

        #region P/Invoke Transform section

        /// <summary>
        /// Each Add...Transform call registers one transform sized to the given width and height,
        /// and nothing is drawn until TransformProcess. None of these calls take a handle, so the
        /// list of registered transforms lives in the native library, not in this object, and stays
        /// there until ClearAllTransforms.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddBumpMapDisplacementTransform")] 
        private static extern bool ISE40_AddBumpMapDisplacementTransform(uint uWidth, 
            uint uHeight,double fAmount, IntPtr pBMBuf,uint uBMWidth, uint uBMHeight);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddEllipticalTransform")] 
        private static extern bool ISE40_AddEllipticalTransform(uint uWidth, 
            uint uHeight, double fRadiusX, double fRadiusY, int iXoffset, 
            int iYOffset, uint uMode);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddGlassBlockTransform")] 
        private static extern bool ISE40_AddGlassBlockTransform(
            uint uWidth, uint uHeight, uint uBlockWidth, uint uBlockHeight, 
            uint uBevelSize, uint uBevelOffset, bool bSmoothBevels,  
            double fBlockMagnification, double fDistortionFrequency, 
            double fDistortionIntensity);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddLensTransform")] 
        private static extern bool ISE40_AddLensTransform(uint uWidth, 
            uint uHeight, double fMaxRadius, int iOffsetX, int iOffsetY);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddLineSliceTransform")] 
        private static extern bool ISE40_AddLineSliceTransform(uint uWidth, 
            uint uHeight, int iOffset1, int iOffset2, int eStyle);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddMarbleTransform")] 
        private static extern bool ISE40_AddMarbleTransform(uint uWidth, 
            uint uHeight, double fAmount, double fXScale, double fYScale);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddOffsetTransform")] 
        private static extern bool ISE40_AddOffsetTransform(uint uWidth, 
            uint uHeight, double xOffset, double yOffset, int iStyle);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddPerlinDisplacementTransform")] 
        private static extern bool ISE40_AddPerlinDisplacementTransform(
            uint uWidth, uint uHeight, double fAmount, double fXScale, double fYScale);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddPinchTransform")] 
        private static extern bool ISE40_AddPinchTransform(uint uWidth, uint uHeight, 
            double fMaxRadius, double fAmount, int iOffsetX, int iOffsetY);

        /// <summary>
        /// pPoints is marshalled as a pointer to its first Point, with uNumPoints giving how many
        /// follow; PolygonTransform passes points.Length.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddPolygonTransform")] 
        private static extern bool ISE40_AddPolygonTransform(uint uWidth, 
            uint uHeight, Point[] pPoints, uint uNumPoints, uint uMode);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddRandomTransform")] 
        private static extern bool ISE40_AddRandomTransform(uint uWidth, 
            uint uHeight, double fAmount);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddRippleTransform")] 
        private static extern bool ISE40_AddRippleTransform(uint uWidth, 
            uint uHeight, double fMaxRadius, double fAmount, double fPeriods, 
            double fOffsetX, double fOffsetY, int iDampenStyle);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddSpinTransform")] 
        private static extern bool ISE40_AddSpinTransform(uint uWidth, 
            uint uHeight, double fMaxRadius, double fMaxAngleOffsetDeg, 
            int iOffsetX, int iOffsetY);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddSpinWaveTransform")] 
        private static extern bool ISE40_AddSpinWaveTransform(uint uWidth, 
            uint uHeight, double fMaxRadius, double fMaxAngleOffsetDeg, 
            double fPeriods, int iOffsetX, int iOffsetY);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddWaveTransform")] 
        private static extern bool ISE40_AddWaveTransform(uint uWidth, uint uHeight,
            double fMaxOffsetPercent, double fPeriods, int iStyle);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddWowTransform")] 
        private static extern bool ISE40_AddWowTransform(
            uint uWidth, uint uHeight, double fMaxRadius, int eStyle);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_AddZigZagTransform")] 
        private static extern bool ISE40_AddZigZagTransform(
            uint uWidth, uint uHeight, 
            double fMaxOffsetPercent, int iPeriods, int eStyle);

        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_GetTransformDimensions")] 
        private static extern bool ISE40_GetTransformDimensions(
            uint uWidth, uint uHeight, 
            ref double fMinX, ref double fMinY, ref double fMaxX, ref double fMaxY);

        /// <summary>
        /// Empties the native transform list. Each public transform method calls it right after
        /// TransformProcess, so no registered transform outlives the method that added it.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_ClearAllTransforms")] 
        private static extern void ISE40_ClearAllTransforms();

        /// <summary>
        /// Applies the transforms registered when it is called, reading pIn and writing pOut at
        /// their own strides. uMode and clrBack come from the public method's transformMode and
        /// clrBack.
        /// </summary>
        [DllImport("_ISEffects40.dll",CharSet=CharSet.Ansi,EntryPoint="_ISE40_TransformProcess")] 
        private static extern bool ISE40_TransformProcess(IntPtr pIn,
            uint uWidth, uint uHeight, uint uInRowStride,
            IntPtr pOut, uint uOutRowStride, uint uBytesPerPixel,
            uint uMode, uint clrBack);

        #endregion

        public ImgEffects()
        {
            // The effects DLL has to be initialized with its
            // key before any of its functions are used.
            RegisterISourceDLL(); 
        }

        #region DLL Registration Procedures
        private void RegisterISourceDLL()
        {
            ISE40_Initialize("{00000000-0000-0000-0000-000000000000}"); 
        }
        #endregion

        // Free anything that needs to be freed here
        // also called the Exit procedure from the DLLs
        ~ImgEffects()
        {           
            // imgCurrent is not disposed here: the auto effects return it, so the caller owns it.
            // Each instance calls Exit when finalized.
            ISE40_Exit();
        }

        // this procedure prepares the image for pinning
        // so it can be sent to the dll to be processed.
        private void PreprocessImage(Image img, out ProcessData processData)
        {
            // lock the bits of the source image so that it
            // can be pinned and have it's pixel address passed to
            // the DLL.
            BitmapData bData = ((Bitmap)img).LockBits(new Rectangle(0,0,img.Width, img.Height),
                ImageLockMode.ReadWrite, img.PixelFormat); 

            // Bitmap rows can be padded, so the stride can be larger than width times bytes per
            // pixel: a 10-pixel row of 3-byte pixels holds 30 bytes but may have a 32-byte stride.
            // Every native call is given this stride rather than a width-based figure.
            uint inStride = (uint)bData.Stride;

            // Get the input pixel address from the BitmapData
            IntPtr hSrc = bData.Scan0;

            // The output is a bitmap of the same format that GDI+ owns, locked until
            // PostprocessImage, so the DLLs write straight into it at its own stride
            Bitmap dst = new Bitmap(img.Width, img.Height, img.PixelFormat);
            // The output is locked in the source's pixel format so it has the same layout the
            // native function reads. Both bitmaps stay locked until PostprocessImage unlocks them,
            // so every PreprocessImage call must be followed by PostprocessImage with the same
            // ProcessData.
            BitmapData dData = dst.LockBits(new Rectangle(0,0,img.Width, img.Height),
                ImageLockMode.ReadWrite, img.PixelFormat);
            // Because the output comes from LockBits, its rows are padded to dData.Stride, and
            // that stride goes to the native call as the output stride, separately from the input
            // stride.
            IntPtr hDst = dData.Scan0;

            // create a class wrapper to pass to the functions
            processData = new ProcessData(img, bData, hSrc, hDst, (uint)Utils.GetImageBytesPP(img), inStride, (uint)dData.Stride, new GCHandle());
            // dst and dData are not constructor arguments, so they are set here. PostprocessImage
            // needs both to unlock the output and return it.
            processData.dst = dst;
            processData.dData = dData;
        }

        // Performs the postporcessing
        private Image PostprocessImage(bool res,ProcessData processData)
        {
            // unlock our source and output bits; the output bitmap now holds the result
            ((Bitmap)processData.img).UnlockBits(processData.bData);
            // Both unlocks run before the result is checked, so neither bitmap is left locked when
            // the native call fails. On failure the output bitmap is dropped and the caller gets
            // null.
            processData.dst.UnlockBits(processData.dData);

            if(!res) // not sucessful
                return null;

            Bitmap dimg = null;
            try 
            {                  
                dimg = processData.dst;
            } 
            catch
            {
                dimg = null;
            }
            if(dimg == null)
                return null;

            return dimg;
        }

        // this procedure prepares the image for pinning
        // so it can be sent to the dll to be processed.
        private void InplacePreprocessImage(Image img, out InplaceProcessData inplaceProcessData)
        {
            // lock the bits of the source image so that it
            // can be pinned and have it's pixel address passed to
            // the DLL.
            BitmapData bData = ((Bitmap)img).LockBits(new Rectangle(0,0,img.Width, img.Height),
                ImageLockMode.ReadWrite, img.PixelFormat); 

            // The input stride is read once here and reused as the output stride, because the
            // in-place path writes back into the same rows.
            uint inStride = (uint)bData.Stride;

            // Calculate the output auto adjusted stride; for speed
            // we can just set it to our input stride since the image
            // being returned is ultimately the same size as the input
            // image. Also, our inplace assumes no auto-adjustment
            uint outStride = inStride;
            
            // Get the input pixel address from the BitmapData
            IntPtr hSrc = bData.Scan0;
            // Source and destination are the same address because the native function rewrites the
            // locked pixels; this path allocates no second buffer.
            IntPtr hDst = hSrc;

            // create a class wrapper to pass to the functions
            inplaceProcessData = new InplaceProcessData(
                img, bData, hSrc, hDst, (uint)Utils.GetImageBytesPP(img), inStride, outStride);
        }

        // Performs the postporcessing
        private Image InplacePostprocessImage(bool res,InplaceProcessData inplaceProcessData)
        {           
            // unlock our source bits, which writes the effect into the image
            ((Bitmap)inplaceProcessData.img).UnlockBits(inplaceProcessData.bData);

            // The unlock runs first, so the image is usable again whether or not the call
            // succeeded. On failure the possibly modified clone is not returned.
            if(!res) // not sucessful
                return null;
            
            Bitmap dimg = null;
            try 
            {                  
                dimg = (Bitmap)inplaceProcessData.img;
            } 
            catch
            {
                dimg = null;
            }
            if(dimg == null)
                return null;

            return dimg;
        }
        #region Image Processing Effects
        public Image AdjustTint(Image img, int tint, uint flags)
        {
            // The clone is what gets locked, modified and returned, so the in-place path leaves
            // the caller's image unchanged.
            img = (Image) img.Clone();

            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);
        
            // tint is passed as a signed int with the caller's flags. The locked clone's bytes per
            // pixel and stride describe its layout to the native call.
            bool res = ISE40_AdjustTint(
                inplaceProcessData.hSrc,
                (uint)img.Width, (uint)img.Height, inplaceProcessData.BPP,
                inplaceProcessData.inStride, tint, flags);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image Crackle(Image srcImg, uint mode, uint definition, uint flags)
        {
            // Only the image returned by Utils.ConvertTo24Bits is locked and handed to the native
            // call, so the caller's own bitmap is never locked here.
            Image img = Utils.ConvertTo24Bits(srcImg);
            ProcessData processData;
            PreprocessImage(img, out processData);

            bool res = ISE40_CrackleRGB(
                processData.hSrc,
                (uint)img.Width, (uint)img.Height,
                processData.inStride,
                processData.hDst,
                processData.outStride,
                mode,
                definition,
                flags);

            return PostprocessImage(res, processData);
        }

        public Image DuotoneImage(Image img, Color clr, uint flags)
        {
            // Clone first for the same reason as AdjustTint: the in-place path writes into the
            // bitmap it locks.
            img = (Image) img.Clone();

            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            // The colour's ARGB value is cast to uint; see the ISE40_DuotoneImage declaration for
            // the bit layout.
            bool res = ISE40_DuotoneImage(
                inplaceProcessData.hSrc,             
                (uint)img.Width, (uint)img.Height, inplaceProcessData.BPP,
                inplaceProcessData.inStride, (uint) clr.ToArgb(), flags);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image Fingerprint(Image img, double depth, uint filterSize, uint flags)
        {
            ProcessData processData;           
            // No conversion or clone is made here. The source is locked as given, in its own pixel
            // format, and the result goes to the separate output bitmap built by PreprocessImage.
            PreprocessImage(img, out processData);

            bool res = ISE40_Fingerprint(
                processData.hSrc, 
                (uint)img.Width, (uint)img.Height,
                processData.inStride,
                processData.hDst, processData.outStride,
                depth, filterSize, flags);

            return PostprocessImage(res, processData);
        }

        public Image Gauzy(Image srcImg, double blurAmount, double sharpAmount, 
            double clarity, uint mode)
        {
            // Converted with Utils.ConvertTo24Bits before locking, like Crackle. blurAmount,
            // sharpAmount, clarity and mode then pass through unchanged.
            Image img = Utils.ConvertTo24Bits(srcImg);
            ProcessData processData;           
            PreprocessImage(img, out processData);

            bool res = ISE40_GauzyRGB(
                processData.hSrc, 
                (uint)img.Width, (uint)img.Height,
                processData.inStride,
                processData.hDst, processData.outStride,
                blurAmount, sharpAmount, clarity, mode);

            return PostprocessImage(res, processData);
        }

        public Image GenerateColoredNoise(uint width, uint height, 
            Color clrLow, uint size, EnumGenerateNoiseMode mode)
        {
            InplaceProcessData inplaceProcessData;
            // A new blank bitmap serves as the buffer, so the in-place path becomes a fill: the
            // native call writes noise straight into the locked pixels of this bitmap.
            Bitmap img = new Bitmap((int)width, (int)height, PixelFormat.Format24bppRgb);
            InplacePreprocessImage(img, out inplaceProcessData);

            // mode is an EnumGenerateNoiseMode cast to uint, so Perlin gives 0 and Uniform gives
            // 5. The low colour is packed with ToArgb.
            bool res = ISE40_GenerateColoredNoise(inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, inplaceProcessData.inStride,
                (uint) clrLow.ToArgb(),
                size, (uint) mode);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        /// <summary>
        /// Locks the image in its own format and has the native function write an 8-bit mask into a
        /// pinned managed array sized for 4-byte-aligned rows. Unlike the shared helpers, it does
        /// its own locking and pinning.
        /// </summary>
        private Image GetHSVColorMatchMaskFromImage(Image img, uint startX, uint startY,
            double h, double s, double l, uint fillMode, double hTolerance, 
            double sTolerance, double lTolerance, uint flags)
        {
            BitmapData bData = ((Bitmap)img).LockBits(new Rectangle(0,0,img.Width, img.Height),
                ImageLockMode.ReadWrite, img.PixelFormat); 

            uint inStride = (uint)bData.Stride;
            IntPtr hSrc = bData.Scan0;

            // we're outputting an 8 bit image
            uint uBPP = 1;

            // Mask rows are padded up to a multiple of four bytes: width 10 gives 10 bytes, 10%4
            // is 2, so 2 are added for a 12-byte stride, while width 12 stays at 12.
            uint outputStride =(uint) (img.Width * uBPP);
            // align on 32 bit boundary
            unchecked 
            {  
                if(outputStride%4 != 0)
                    outputStride += (4 - (outputStride%4));
            }
            // The buffer holds padded rows, so its length is stride times height: 12 times 5 rows
            // gives 60 bytes for a 10-by-5 image.
            uint len = outputStride * (uint)img.Height;

            byte[] outBuf = new byte[len];

            // Pinning keeps the garbage collector from moving the array while the native function
            // writes through its address.
            GCHandle gcHandle = GCHandle.Alloc(outBuf, GCHandleType.Pinned);
            IntPtr hDst = gcHandle.AddrOfPinnedObject();

            bool res = ISE40_GetHSVColorMatchMaskFromImage(hSrc,
                (uint)img.Width, (uint)img.Height,
                inStride, 
                hDst,
                outputStride,
                startX, startY, h, s, l, fillMode,
                hTolerance, sTolerance, lTolerance,
                flags);

            // The pin is released and the source unlocked right after the call, before res is
            // checked, so both happen on success and on failure.
            gcHandle.Free();
            // unlock our source bits
            ((Bitmap)img).UnlockBits(bData);

            if(!res) // not sucessful
                return null;

            Bitmap dimg = null;
            // Here is an evil trick, that saves us a potentially painfully 
            // slow copy. Since the library knows what to do with the image
            // we can pass it the byte array without actually doing a copy
            // of the data
            // Make a new Bitmap that contains the effect applied to the original
            try 
            {                  
                dimg = new Bitmap(
                    img.Width,
                    img.Height,
                    (int)outputStride,
                    PixelFormat.Format8bppIndexed, 
                    hDst);
            } 
            catch
            {
                dimg = null;
            }
            if(dimg == null)
                return null;

            return dimg;
        }

        public Image HalftoneImage(Image srcImg, uint maxDotSize, bool smoothDots)
        {
            // Converted with Utils.ConvertTo24Bits and then processed in place without a Clone
            // call, so the image returned by the conversion is the one modified and returned.
            Image img = Utils.ConvertTo24Bits(srcImg);
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_HalftoneImage(
                inplaceProcessData.hSrc,
                (uint)img.Width, (uint)img.Height, inplaceProcessData.BPP, 
                inplaceProcessData.inStride, maxDotSize, smoothDots);

            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image InvertImage(Image img)
        {
            // Bytes per pixel is read from the caller's image before cloning; the clone has the
            // same format. Three bytes gives flags 0, and any other size gives 1.
            uint flags = (uint)(Utils.GetImageBytesPP(img) == 3 ? 
                0 : 1);  // alpha channel, don't adjust

            img = (Image) img.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_InvertImage(inplaceProcessData.hSrc,
                (uint)img.Width,(uint)img.Height,inplaceProcessData.BPP, 
                inplaceProcessData.inStride, flags);

            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image MosaicImage(Image img, uint squareSize)
        {
            // The clone is the image modified and returned; squareSize goes to the native call
            // unchanged.
            img = (Image) img.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_MosaicImage(inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height,inplaceProcessData.BPP,
                inplaceProcessData.inStride, squareSize);

            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image OilPaint(Image srcImg, uint brushWidth, uint maxDensity, uint flags)
        {
            // Converted with Utils.ConvertTo24Bits, then handled by the two-buffer path, so the
            // result is a new bitmap in the converted image's format.
            Image img = Utils.ConvertTo24Bits(srcImg);
            ProcessData processData;
            PreprocessImage(img, out processData);

            bool res = ISE40_OilPaintRGB(
                processData.hSrc,
                (uint)img.Width, (uint)img.Height,
                processData.inStride,
                processData.hDst,
                processData.outStride,
                brushWidth, maxDensity, flags);

            return PostprocessImage(res, processData);
        }

        public Image Posterize(Image srcImg, uint flags)
        {
            // Processed in place on the converted image without a separate Clone; the converted
            // image is what comes back on success.
            Image img = Utils.ConvertTo24Bits(srcImg);
            
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_PosterizeRGB(
                inplaceProcessData.hSrc,
                (uint)img.Width, (uint)img.Height,
                inplaceProcessData.inStride,
                flags);

            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image Scribble(Image srcImg, uint mode, bool filterFirst, uint dark)
        {
            Image img = Utils.ConvertTo24Bits(srcImg);
            ProcessData processData;
            PreprocessImage(img, out processData);

            // Only the two base addresses and the size are passed. Neither processData.inStride
            // nor processData.outStride goes to this call.
            bool res = ISE40_Scribble(
                processData.hSrc,
                (uint)img.Width, (uint)img.Height,
                processData.hDst,
                mode, filterFirst, dark);

            return PostprocessImage(res, processData);
        }

        public Image SolarizeImage(Image img, uint flags)
        {
            // Cloned before the in-place path, like the other in-place effects that take the
            // caller's image directly.
            img = (Image) img.Clone();
            
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_SolarizeImage(
                inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, 
                inplaceProcessData.BPP,
                inplaceProcessData.inStride,
                flags);

            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image Stipple(Image srcImg, uint size, uint filter, uint mode)
        {
            // Converted with Utils.ConvertTo24Bits, then run through the two-buffer path with
            // size, filter and mode passed through.
            Image img = Utils.ConvertTo24Bits(srcImg);
            ProcessData processData;
            PreprocessImage(img, out processData);

            bool res = ISE40_Stipple(
                processData.hSrc,
                (uint)img.Width, (uint)img.Height,
                processData.inStride,
                processData.hDst,
                processData.outStride,
                size, filter, mode);

            return PostprocessImage(res, processData);
        }

        public Image TintGrayscale(Image img, Color clrTint, uint flags )
        {
            // get src info 
            BitmapData bData = ((Bitmap)img).LockBits(new Rectangle(0,0,img.Width, img.Height),
                ImageLockMode.ReadWrite, 
                img.PixelFormat); 

            // create dst and get dst info
            Bitmap tImg = new Bitmap(img.Width, img.Height, PixelFormat.Format24bppRgb);
            // The output is always created and locked as 24-bit, whatever the input format, so its
            // stride and bytes per pixel are read from tImg, not from the source.
            BitmapData tData = tImg.LockBits(new Rectangle(0,0,tImg.Width, tImg.Height),
                ImageLockMode.ReadWrite, 
                tImg.PixelFormat); 

            // The bool result is not checked: both bitmaps are unlocked and tImg is returned
            // whether or not the call succeeded.
            ISE40_TintGrayscale(bData.Scan0, 
                (uint)img.Width, (uint)img.Height,
                (uint)bData.Stride,
                tData.Scan0,
                (uint)Utils.GetImageBytesPP(tImg),
                (uint)tData.Stride,
                (uint)clrTint.ToArgb(),flags);

            ((Bitmap)img).UnlockBits(bData);
            tImg.UnlockBits(tData);
            return tImg;
        }

        public Image WatercolorTint(Image srcImg, double blur, uint flags)
        {
            // Converted with Utils.ConvertTo24Bits, then run through the two-buffer path; blur and
            // flags pass through unchanged.
            Image img = Utils.ConvertTo24Bits(srcImg);
            ProcessData processData;
            PreprocessImage(img, out processData);

            bool res = ISE40_WatercolorTintRGB(
                processData.hSrc,
                (uint)img.Width, (uint)img.Height,
                processData.inStride,
                processData.hDst,
                processData.outStride,
                blur, flags);

            return PostprocessImage(res, processData);
        }

        public Image AdaptiveUnsharpMask(Image img, uint filterSize, 
            uint threshold, double amount, uint flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            // processData.BPP comes from the locked source. The call passes the output stride
            // before the output pointer, in the order the import declares.
            bool res = ISE40_AdaptiveUnsharpMask(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.BPP, processData.inStride, processData.outStride,
                processData.hDst, threshold, amount, flags);
            return PostprocessImage(res, processData);
        }

        public Image AddGaussianNoise(Image img, double variance, double mean,
            bool monochromatic, ChannelsEnum flags)
        {
            // For 4-byte pixels, ChannelsEnum.alpha is OR-ed into the caller's flags before the
            // uint cast; any other pixel size leaves flags unchanged. The test reads the original
            // image before it is cloned.
            uint fl = (uint) ((Utils.GetImageBytesPP(img) == 4) ?
                (ChannelsEnum.alpha | flags) : flags);
            img = (Image) img.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_AddGaussianNoise(
                inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, 
                inplaceProcessData.BPP, inplaceProcessData.inStride,
                variance, mean, monochromatic, fl);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image AddNegativeExpNoise(Image img, double variance, 
            bool monochromatic, ChannelsEnum flags)
        {
            // Same alpha rule as AddGaussianNoise: the alpha bit is added only for 4-byte pixels.
            uint fl = (uint) ((Utils.GetImageBytesPP(img) == 4) ?
                (ChannelsEnum.alpha | flags) : flags);
            img = (Image) img.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_AddNegativeExpNoise(
                inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, 
                inplaceProcessData.BPP, inplaceProcessData.inStride,
                variance, monochromatic, fl);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image AddRayleighNoise(Image img, double variance, 
            bool monochromatic, ChannelsEnum flags)
        {
            // Unlike the Gaussian and negative-exponential wrappers, this one passes flags
            // unchanged and adds no alpha bit for 4-byte pixels.
            img = (Image) img.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_AddRayleighNoise(
                inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, 
                inplaceProcessData.BPP, inplaceProcessData.inStride,
                variance, monochromatic, (uint) flags);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image AddUniformNoise(Image img, double variance, 
            double mean, bool monochromatic, ChannelsEnum flags)
        {
            // flags pass unchanged here too, with no alpha bit added, and variance and mean go
            // straight through.
            img = (Image) img.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_AddUniformNoise(
                inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, 
                inplaceProcessData.BPP, inplaceProcessData.inStride,
                variance, mean, monochromatic, (uint) flags);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image ArithmeticMeanFilter(Image img, uint filterSize, 
            ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            // The alpha bit is added after PreprocessImage, using the locked source's BPP; for a
            // 4-byte image it is OR-ed into the caller's channels.
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_ArithmeticMeanFilter(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, fl);
            return PostprocessImage(res, processData);
        }

        public Image BlurImage(Image img, uint filterSize, double k, 
            ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            // Same alpha rule as ArithmeticMeanFilter. k is passed alongside filterSize.
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_BlurImage(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, k, fl);
            return PostprocessImage(res, processData);
        }

        public Image DustAndScratches(Image img, uint filterSize, uint threshold, 
            double amount, ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            // Same alpha rule. filterSize, threshold and amount pass through unchanged.
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_DustAndScratches(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, threshold, amount, fl);
            return PostprocessImage(res, processData);
        }

        /// <summary>
        /// Locks the image through the in-place helpers without cloning it, lets the native
        /// function fill an array, and unlocks it again through InplacePostprocessImage, whose
        /// image result is discarded. The array is returned even when the call fails.
        /// </summary>
        private double[] FindImageMean(Image img, ChannelsEnum flags)
        {
            uint fl = (uint) ((Utils.GetImageBytesPP(img) == 4) ?
                (ChannelsEnum.alpha | flags) : flags);
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            // One slot per byte of a pixel: a 3-byte image gets three means.
            double[] mean = new double[inplaceProcessData.BPP];
            bool res = ISE40_FindImageMean(
                inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, 
                inplaceProcessData.BPP, inplaceProcessData.inStride, mean, fl);
            InplacePostprocessImage(res, inplaceProcessData);
            return mean;
        }

        private double[] FindImageStandardDeviation(Image img, ChannelsEnum flags)
        {
            uint fl = (uint) ((Utils.GetImageBytesPP(img) == 4) ?
                (ChannelsEnum.alpha | flags) : flags);
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            // Sized like the mean array, one standard deviation per byte of a pixel.
            double[] stdDeviation = new double[inplaceProcessData.BPP];
            bool res = ISE40_FindImageStandardDeviation(
                inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, 
                inplaceProcessData.BPP, inplaceProcessData.inStride, 
                stdDeviation, fl);
            InplacePostprocessImage(res, inplaceProcessData);
            return stdDeviation;
        }

        public Image GeometricMeanFilter(Image img, uint filterSize, 
            ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_GeometricMeanFilter(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, fl);
            return PostprocessImage(res, processData);

        }

        public Image HarmonicMeanFilter(Image img, uint filterSize, 
            ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_HarmonicMeanFilter(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, fl);
            return PostprocessImage(res, processData);

        }

        public Image LocalHistogramEnhancement(Image srcImg, uint filterSize, 
            double k0, double k1, double k2, double k3, ChannelsEnum flags)
        {
            Image img = Utils.ConvertTo24Bits(srcImg);
            // The statistics are computed before PreprocessImage locks the image. Each helper
            // locks and unlocks the same bitmap itself, and LockBits on a bitmap that is already
            // locked throws.
            double[] mean = FindImageMean(img, flags);
            double[] stdDeviation = FindImageStandardDeviation(img, flags);

            ProcessData processData;
            PreprocessImage(img, out processData);
            // flags is cast to uint here without the alpha bit; the two helpers above add that bit
            // themselves only for 4-byte images.
            bool res = ISE40_LocalHistogramEnhancement(
                processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.BPP, processData.inStride,
                processData.hDst, processData.outStride,
                filterSize,
                mean, stdDeviation, 
                k0, k1, k2, k3, (uint) flags);
            return PostprocessImage(res, processData);
        }

        public Image MaximumFilter(Image img, uint filterSize, ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_MaximumFilter(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, fl);
            return PostprocessImage(res, processData);
        }

        public Image MedianFilter1Bit(Image img, uint N)
        {
            // Flags are fixed at 0, and the native call gets strides but no bytes-per-pixel value.
            uint flags = 0;
            ProcessData processData;
            PreprocessImage(img, out processData);

            bool res = ISE40_MedianFilter1Bit(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.inStride, processData.hDst, processData.outStride,
                N, flags);
            return PostprocessImage(res, processData);
        }

        public Image MedianFilterImage(Image img, uint filterSize, ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            // Same alpha rule as the other two-buffer filters: the bit is added only when the
            // locked source has 4 bytes per pixel.
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_MedianFilterImage(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, fl);
            return PostprocessImage(res, processData);
        }

        public Image MidpointFilter(Image img, uint filterSize, ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_MidpointFilter(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, fl);
            return PostprocessImage(res, processData);
        }

        public Image MinimumFilter(Image img, uint filterSize, ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_MinimumFilter(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, fl);
            return PostprocessImage(res, processData);
        }

        public Image SharpenImage(Image img, uint filterSize, double k, 
            ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            // Same alpha rule; k is passed after filterSize.
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_SharpenImage(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, k, fl);
            return PostprocessImage(res, processData);
        }

        public Image ThresholdFilter(Image img, uint minVal, uint maxVal,
            ChannelsEnum flags)
        {
            // Bytes per pixel is read before cloning, and the alpha bit is added for 4-byte
            // pixels. minVal and maxVal pass through unchanged.
            uint fl = (uint) ((Utils.GetImageBytesPP(img) == 4) ?
                (ChannelsEnum.alpha | flags) : flags);
            img = (Image) img.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_ThresholdFilter(inplaceProcessData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                inplaceProcessData.BPP, inplaceProcessData.inStride,
                minVal, maxVal, fl);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image YpMeanFilter(Image img, uint filterSize, int iP, 
            ChannelsEnum flags)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            // Same alpha rule. iP is the only signed parameter passed to this filter.
            uint fl = (uint) ((processData.BPP == 4) ? 
                (ChannelsEnum.alpha | flags) : flags);
            bool res = ISE40_YpMeanFilter(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.hDst, processData.BPP, 
                processData.inStride, processData.outStride,
                filterSize, iP, fl);
            return PostprocessImage(res, processData);
        }

        public Image CannyEdgeDetector(Image img, double sigma, double low, double high)
        {
            // Flags are fixed at 0, and sigma, low and high go to the native call unchanged.
            uint flags = 0;
            ProcessData processData;
            PreprocessImage(img, out processData);
            bool res = ISE40_CannyEdgeDetector(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                processData.inStride, processData.hDst, processData.outStride,
                sigma, low, high, flags);
            return PostprocessImage(res, processData);
       }

        public Image DropShadow(Image srcImg, int offsetMax, int diffusion, 
            Color clrBackground, Color clrShadow, int deg, uint flags)
        {
            // Works on the image returned by Utils.ConvertTo32Bits. That image is locked in place
            // only so its pixels can be read; the result comes back in a separate buffer.
            Image img = Utils.ConvertTo32Bits(srcImg);
            InplaceProcessData inplaceProcessData;
            // Starts at zero and is filled by the native call together with outWidth and
            // outHeight.
            IntPtr hDst = IntPtr.Zero;
            uint outWidth = 0;
            uint outHeight = 0;
            InplacePreprocessImage(img, out inplaceProcessData);

            bool res = ISE40_DropShadow(inplaceProcessData.hSrc, 
                (uint) img.Width, (uint) img.Height, inplaceProcessData.BPP, 
                ref hDst, ref outWidth, ref outHeight,
                offsetMax, diffusion, (uint) clrBackground.ToArgb(),
                (uint) clrShadow.ToArgb(),
                deg, flags);
            // The input is unlocked before res is checked, so it is released on both outcomes; the
            // image this returns is not used.
            InplacePostprocessImage(res, inplaceProcessData);

            if(!res)
                return null;

            Bitmap dimg = null;
            // The output stride is worked out from the returned width with the same 4-byte
            // rounding as the HSV mask: 101 pixels at 4 bytes is 404, already aligned, while 101
            // at 3 bytes is 303 and becomes 304.
            uint outStride = outWidth * inplaceProcessData.BPP;
            // align on 32 bit boundary
            unchecked 
            {  
                if(outStride%4 != 0)
                    outStride += (4 - (outStride%4));
            }
            // Make a new Bitmap that contains the effect applied to the original
            try 
            {                  
                // This Bitmap constructor wraps the native buffer at hDst without copying it, so
                // the returned image reads that memory for as long as it is used.
                dimg = new Bitmap(
                    (int) outWidth,
                    (int) outHeight,
                    (int)outStride,
                    img.PixelFormat, 
                    hDst);
            } 
            catch
            {
                dimg = null;
            }

            return dimg;
        }

        public Image GenerateHugoNoise(uint width, uint height, int octaves, 
            double persistence, int scale)
        {
            InplaceProcessData inplaceProcessData;
            // A blank 8-bit indexed bitmap is the buffer the native call fills in place; scale is
            // widened from int to the double parameter.
            Bitmap img = new Bitmap((int)width, (int)height, PixelFormat.Format8bppIndexed);
            InplacePreprocessImage(img, out inplaceProcessData);
            bool res = ISE40_GenerateHugoNoise(inplaceProcessData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                inplaceProcessData.inStride, 
                octaves, persistence, scale);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image GeneratePerlinNoise(uint width, uint height, double scale)
        {
            InplaceProcessData inplaceProcessData;
            // Same fill pattern as GenerateHugoNoise, into a new 8-bit indexed bitmap.
            Bitmap img = new Bitmap((int)width, (int)height, PixelFormat.Format8bppIndexed);
            InplacePreprocessImage(img, out inplaceProcessData);
            bool res = ISE40_GeneratePerlinNoise(inplaceProcessData.hSrc, 
                (uint) img.Width, (uint) img.Height, 
                inplaceProcessData.inStride, scale);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        private void Get3DSplinePoints(uint outPoints, uint inPoints, uint degree,
            ref double inX, ref double inY,
            ref double inZ, ref double outX,
            ref double outY, ref double outZ)
        {
            ISE40_Get3DSplinePoints(outPoints, inPoints, degree, 
                ref inX, ref inY, ref inZ,
                ref outX, ref outY, ref outZ);
        }

        public uint GetLastError()
        {
            return ISE40_GetLastError();
             
        }

        public string GetLibVersion()
        {
            // A capacity of 40 and a Length of 40 give the native function a 40-character buffer.
            // Setting Length pads the builder with '\0' characters.
            System.Text.StringBuilder verString = 
                new System.Text.StringBuilder(40);
            verString.Length = 40; // expand it out to max length

            ISE40_GetLibVersion(verString);
            return verString.ToString();
        }

        public Image GradientFillImageLinear(
            uint width, uint height, 
            uint Bpp, double linePoint1X, 
            double linePoint1Y, double linePoint2X, 
            double linePoint2Y, 
            ref RGBQuad[] clrs, 
            double[] percentages, 
            int mode, double power, 
            uint flags)
        {
            InplaceProcessData inplaceProcessData;
            PixelFormat pfQuery;
            // Maps the requested bytes per pixel to a pixel format for the new bitmap: 1 gives
            // 8-bit indexed, 2 gives Rgb555, 3 gives 24-bit, 4 gives 32-bit ARGB, and any other
            // value falls back to 24-bit.
            switch (Bpp)
            {
                case 1:
                    pfQuery = PixelFormat.Format8bppIndexed;
                    break;
                case 2:
                    pfQuery = PixelFormat.Format16bppRgb555;
                    break;
                case 3:
                    pfQuery = PixelFormat.Format24bppRgb;
                    break;
                case 4:
                    pfQuery = PixelFormat.Format32bppArgb;
                    break;
                default:
                    pfQuery = PixelFormat.Format24bppRgb;
                    break;
            }
            Bitmap img = new Bitmap((int)width, (int)height, pfQuery);
            InplacePreprocessImage(img, out inplaceProcessData);
            if(clrs.Length != percentages.Length)
                return null;

            // The caller's Bpp, not the locked bitmap's, is passed as the pixel size. The colour
            // count is clrs.Length, which the check above has made equal to percentages.Length.
            bool res = ISE40_GradientFillImageLinear(
                inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, 
                Bpp, inplaceProcessData.inStride, 
                linePoint1X, linePoint1Y, linePoint2X, linePoint2Y, 
                ref clrs, percentages, (uint) clrs.Length, 
                mode, power, flags);

            return InplacePostprocessImage(res, inplaceProcessData);
        }

        public Image GradientFillImageRadial(
            uint width, uint height, 
            uint Bpp, double maxDistance, 
            int centerX, int centerY, 
            ref RGBQuad[] clrs, 
            double[] percentages, uint numColors, 
            double power, uint flags)
        {
            // Fixed at 0 here, while the linear fill takes mode from its caller.
            int mode = 0;
            InplaceProcessData inplaceProcessData;
            PixelFormat pfQuery;
            // Same mapping as the linear fill, except that 2 bytes per pixel gives
            // Format16bppArgb1555 rather than Rgb555.
            switch (Bpp)
            {
                case 1:
                    pfQuery = PixelFormat.Format8bppIndexed;
                    break;
                case 2:
                    pfQuery = PixelFormat.Format16bppArgb1555;
                    break;
                case 3:
                    pfQuery = PixelFormat.Format24bppRgb;
                    break;
                case 4:
                    pfQuery = PixelFormat.Format32bppArgb;
                    break;
                default:
                    pfQuery = PixelFormat.Format24bppRgb;
                    break;
            }
            Bitmap img = new Bitmap((int)width, (int)height, pfQuery);
            InplacePreprocessImage(img, out inplaceProcessData);

            if(clrs.Length != percentages.Length)
                return null;

            // Unlike the linear fill, this passes the locked bitmap's BPP and the caller's
            // numColors rather than clrs.Length.
            bool res = ISE40_GradientFillImageRadial(
                inplaceProcessData.hSrc, 
                (uint)img.Width, (uint)img.Height, 
                inplaceProcessData.BPP, inplaceProcessData.inStride, 
                maxDistance, centerX, centerY,
                ref clrs, percentages, numColors, mode, power, flags);

            return InplacePostprocessImage(res, inplaceProcessData);
        }

        /// <summary>
        /// The numeric values of these members (0, 1, 2) are what MotionBlur passes to the native
        /// eStyle parameter, so their order must not change.
        /// </summary>
        public enum BlurStyle{linear, radial, zoom}
        public Image MotionBlur(Image img, double angle, 
            double distance, int length, BlurStyle style)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            // processData.BPP is passed after the strides, in the order the import declares.
            bool res = ISE40_MotionBlur(processData.hSrc, 
                (uint) img.Width, (uint) img.Height, processData.inStride, 
                processData.hDst, processData.outStride, processData.BPP, 
                angle, distance, length, (int) style);
            return PostprocessImage(res, processData);
        }

        public Image PushImage(Image img,
            ref Point to, ref Point from)
        {
            uint flags = 0;
            ProcessData processData;
            PreprocessImage(img, out processData);
            // Only the input stride is passed; the output buffer is the new bitmap from
            // PreprocessImage.
            bool res = ISE40_PushImage(processData.hSrc,
                (uint)img.Width, (uint)img.Height, processData.BPP, 
                processData.inStride,
                processData.hDst,
                ref to, ref from, flags);
            return PostprocessImage(res, processData);
        }

        public Image ShadeBevelEdge(Image img, uint bevelSize, double leftPct, double topPct,
            double rightPct, double bottomPct, double smoothFactor)
        {
            // Three-byte images get flags 0 and four-byte images get 1, decided before the clone
            // is made.
            uint flags = (uint)(Utils.GetImageBytesPP(img) == 4 ? 1 : 0);
            img = (Image)img.Clone();
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);
            // The bevel size and the four edge percentages go through unchanged, with the clone's
            // stride and BPP.
            bool res = ISE40_ShadeBevelEdge(inplaceProcessData.hSrc, 
                (uint) img.Width, (uint) img.Height, inplaceProcessData.inStride, 
                bevelSize, inplaceProcessData.BPP, flags, leftPct, topPct,
                rightPct, bottomPct, smoothFactor);
            return InplacePostprocessImage(res, inplaceProcessData);
        }

        private Image CloseGray(Image img, ref int[][] piMask)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            bool res = ISE40_CloseGray(
                processData.hSrc, (uint) img.Width, (uint) img.Height, 
                processData.inStride,
                ref piMask, (int)Math.Sqrt(piMask.Length), 
                processData.hDst, processData.outStride);
            return PostprocessImage(res, processData);
        }

        
        private IntPtr IntersectBuffers(IntPtr buf1, IntPtr buf2, 
            uint uLen)
        {
            return IntPtr.Zero;
        }

        private byte[] invertBuffer(ref byte[] buf)
        {
            // Pinned so the native function can write through a fixed address; the pin is released
            // right after the call.
            GCHandle gcHandle = GCHandle.Alloc(buf, GCHandleType.Pinned);
            IntPtr buffer = gcHandle.AddrOfPinnedObject();
            // Rank is 1 for a one-dimensional array, so nSize equals buf.Length: a 300-byte buffer
            // passes 300.
            uint nSize = (uint)buf.Length / (uint)buf.Rank;
            ISE40_InvertBuffer(buffer, nSize);
            gcHandle.Free();
            return buf;
        }

        private Image OpenGray(Image img, ref int[][] piMask)
        {
            ProcessData processData;
            PreprocessImage(img, out processData);
            bool res = ISE40_OpenGray(
                processData.hSrc, (uint) img.Width, (uint) img.Height, 
                processData.inStride,
                ref piMask, (int)Math.Sqrt(piMask.Length), 
                processData.hDst, processData.outStride);
            return PostprocessImage(res, processData);
        }

        private Image MorphoBoundaryExtraction1Bit(Image img, 
            ref int[][] pMask, uint N, uint J, uint flags)
        {
            return img;
        }

        private bool DestroyPerlinNoise3D(IntPtr hPerlin)
        {
            bool res = ISE40_DestroyPerlinNoise3D(hPerlin);
            return res;
        }
 
        public Image GetPerlinNoise3DSliceBYTE(uint width, uint height, 
            int scale, double zOffset)
        {
            uint flags = 0;
            // scale is read as a percentage: 150 becomes a factor of 1.5, and 25 becomes 0.25.
            double factor = scale / 100.0;
            Bitmap img = new Bitmap((int)width, (int)height, PixelFormat.Format8bppIndexed);
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);
            // The noise handle is created for this one call and destroyed on the next lines,
            // before the bitmap is unlocked. No handle is kept in the object between calls.
            IntPtr ptr = InitializePerlinNoise3D(flags);
            bool res = ISE40_GetPerlinNoise3DSliceBYTE(
                ptr, inplaceProcessData.hSrc, 
                width, height, inplaceProcessData.inStride,
                factor, zOffset);
            DestroyPerlinNoise3D(ptr);
            return InplacePostprocessImage(res, inplaceProcessData);
            
        }


       

        public Image GetPerlinNoise3DSliceDouble(uint width, uint height, 
            int scale, double zOffset)
        {
            uint flags = 0;
            // Same percent-to-factor conversion as the byte slice: 50 becomes 0.5.
            double factor = scale / 100.0;
            Bitmap img = new Bitmap((int)width, (int)height, PixelFormat.Format8bppIndexed);
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);
            IntPtr ptr = InitializePerlinNoise3D(flags);
            bool res = ISE40_GetPerlinNoise3DSliceBYTE(
                ptr, inplaceProcessData.hSrc, 
                width, height, inplaceProcessData.inStride,
                factor, zOffset);
            DestroyPerlinNoise3D(ptr);
            return InplacePostprocessImage(res, inplaceProcessData);
            
        }


        private IntPtr InitializePerlinNoise3D(uint flags)
        {
            return ISE40_InitializePerlinNoise3D(flags);
        }
        #region Transform Functions

        /// <summary>
        /// Registers one elliptical transform sized to this image, runs it on a clone through
        /// TransformProcess, then clears the list. The native list is empty again when the method
        /// returns.
        /// </summary>
        public Image EllipticalTransform(Image img, double radiusX, double radiusY, 
            int xOffset, int yOffset, uint mode,
            uint transformMode, Color clrBack)
        {
            ISE40_AddEllipticalTransform((uint) img.Width, (uint) img.Height, 
                radiusX, radiusY, xOffset, yOffset, mode);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            // Clearing after processing means the next transform method does not find this
            // transform still registered in the native list.
            ClearAllTransforms();
            return rimg;
        }

        public Image GlassBlockTransform(Image img, 
            uint blockWidth, uint blockHeight, uint bevelSize, uint bevelOffset, 
            bool smoothBevels, double blockMagnification, double distortionFrequency, 
            double distortionIntensity, uint transformMode, Color clrBack)
        {        
            // All glass-block parameters go to the native call unchanged; only the image size is
            // taken from img.
            ISE40_AddGlassBlockTransform((uint) img.Width, (uint) img.Height, 
                blockWidth, blockHeight, 
                bevelSize, bevelOffset, smoothBevels,
                blockMagnification, distortionFrequency, distortionIntensity);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image LensTransform(Image img, double maxRadius,
            int offsetX, int offsetY, uint transformMode, Color clrBack)
        {
            // Same register, process, clear order as the elliptical transform, with the lens
            // centre offset given in ints.
            ISE40_AddLensTransform((uint)img.Width, (uint)img.Height,
                maxRadius, offsetX, offsetY);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image LineSliceTransform(Image img, int offset1, int offset2,
            int eStyle, uint transformMode, Color clrBack)
        {
            // The offsets and eStyle pass through unchanged; the list is cleared after processing.
            ISE40_AddLineSliceTransform((uint)img.Width, (uint)img.Height, 
                offset1, offset2, eStyle);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image MarbleTransform(Image img, double amount, 
            double xScale, double yScale, uint transformMode, Color clrBack)
        {
            // amount and the two scales pass through unchanged.
            ISE40_AddMarbleTransform((uint)img.Width, (uint)img.Height,
                amount, xScale, yScale);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image OffsetTransform(Image img, double xOffset, double yOffset,
            int style, uint transformMode, Color clrBack)
        {
            // Offsets are doubles here, and style is an int passed through as iStyle.
            ISE40_AddOffsetTransform((uint)img.Width, (uint)img.Height, 
                xOffset, yOffset, style);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image PerlinDisplacementTransform(Image img, double amount, 
            double xScale, double yScale, uint transformMode, Color clrBack)
        {
            // Same parameters as the marble transform, sent to the Perlin displacement entry
            // point.
            ISE40_AddPerlinDisplacementTransform((uint)img.Width, (uint)img.Height, 
                amount, xScale, yScale);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image PinchTransform(Image img, double maxRadius, double amount, 
            int offsetX, int offsetY, uint transformMode, Color clrBack)
        {
            ISE40_AddPinchTransform((uint)img.Width, (uint)img.Height, 
                maxRadius, amount, offsetX, offsetY);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image PolygonTransform(Image img, Point[] points, uint mode, 
            uint transformMode, Color clrBack)
        {
            // The point count comes from the array itself, so the caller cannot pass a count that
            // differs from points.Length.
            ISE40_AddPolygonTransform((uint)img.Width, (uint)img.Height, 
                points, (uint)points.Length, mode);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image RandomTransform(Image img, double amount, 
            uint transformMode, Color clrBack)
        {
            // Only amount is passed besides the size.
            ISE40_AddRandomTransform((uint)img.Width, (uint)img.Height, amount);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image RippleTransform(Image img, double maxRadius, double amount,
            double periods, double offsetX, double offsetY, int dampenStyle, 
            uint transformMode, Color clrBack)
        {
            // Unlike the other centred transforms, the ripple offsets are doubles; dampenStyle
            // goes through as an int.
            ISE40_AddRippleTransform((uint)img.Width, (uint)img.Height,
                maxRadius, amount, periods,
                offsetX, offsetY, dampenStyle);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image SpinTransform(Image img, double maxRadius, 
            double maxAngleOffsetDeg, int offsetX, int offsetY,
            uint transformMode, Color clrBack)
        {
            // maxAngleOffsetDeg is in degrees, as the name of the native parameter states; the
            // offsets are ints.
            ISE40_AddSpinTransform((uint)img.Width, (uint)img.Height,
                maxRadius, maxAngleOffsetDeg,
                offsetX, offsetY);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image SpinWaveTransform(Image img, double maxRadius, 
            double maxAngleOffsetDeg, double periods, int offsetX,
            int offsetY, uint transformMode, Color clrBack)
        {
            // Adds a periods value to the spin parameters; the same register, process, clear order
            // applies.
            ISE40_AddSpinWaveTransform((uint)img.Width, (uint)img.Height,
                maxRadius, maxAngleOffsetDeg, periods,
                offsetX, offsetY);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        private bool AddUserTransform()
        {
            return false;
        }

        public Image WaveTransform(Image img, double maxOffsetPercent, 
            double periods, int style, uint transformMode, Color clrBack)
        {
            // maxOffsetPercent and periods are doubles, and style goes through as iStyle.
            ISE40_AddWaveTransform((uint)img.Width, (uint)img.Height,
                maxOffsetPercent, periods, style);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image WowTransform(Image img, double maxRadius, int style, 
            uint transformMode, Color clrBack)
        {
            // maxRadius and style are the only parameters besides the size.
            ISE40_AddWowTransform((uint)img.Width, (uint)img.Height,
                maxRadius, style);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }

        public Image ZigZagTransform(Image img, double maxOffsetPercent, int periods,
            int style, uint transformMode, Color clrBack)
        {
            // Unlike WaveTransform, periods is an int here.
            ISE40_AddZigZagTransform((uint)img.Width, (uint)img.Height,
                maxOffsetPercent, periods, style);
            Image rimg = TransformProcess(img, transformMode, clrBack);
            ClearAllTransforms();
            return rimg;
        }


        public bool GetTransformDimensions(Image img, 
            ref double minX, ref double minY, 
            ref double maxX, ref double maxY)
        {
            InplaceProcessData inplaceProcessData;
            InplacePreprocessImage(img, out inplaceProcessData);
            bool res = ISE40_GetTransformDimensions((uint)img.Width, (uint)img.Height,
                ref minX, ref minY, ref maxX, ref maxY);
            ((Bitmap)img).UnlockBits(inplaceProcessData.bData);
            return res;
        }

        private Image TransformProcess(Image srcImg,
            uint mode, Color clrBack)
        {
            ProcessData processData;
            // The clone is what gets locked, so the caller's image is not held locked; the result
            // is the separate output bitmap from PreprocessImage.
            Image img = (Image)srcImg.Clone();
            PreprocessImage(img, out processData);
            // Whatever transforms are registered at this moment are applied. The public transform
            // methods register exactly one before calling here.
            bool res = ISE40_TransformProcess(processData.hSrc,
                (uint)img.Width, (uint)img.Height, processData.inStride,
                processData.hDst, processData.outStride, processData.BPP,
                mode, (uint) clrBack.ToArgb());
            return PostprocessImage(res, processData);
        }

        private void ClearAllTransforms()
        {
            ISE40_ClearAllTransforms();
        }
        #endregion

        #endregion
        #region Automatical Adjustments section

        /// <summary>
        /// Copies pixel bytes into data one row at a time. Within a row, a running index picks the
        /// field by index%3, so each group of three bytes fills R, G and B in memory order. The row
        /// padding is then skipped.
        /// </summary>
        private unsafe void bitmaptodata(byte* bitmap,ColorEx[] data,int width,int stride,int height)
        {
            int x,y;
            int index=0;
            int i=0;

            {	
                for(y=0;y<height;y++)
                {	
                    // The byte counter runs over 3*width bytes, so width 10 copies 30 bytes into
                    // ten entries of data.
                    for(x=0;x<3*width;x++)
                    {	
                        if(index%3==0)
                            data[index/3].R=bitmap[i];
                        else if(index%3==1)
                            data[index/3].G=bitmap[i];
                        else
                            data[index/3].B=bitmap[i];
                        index++;
                        i++;
                    }
                    // x stops at 3*width, and this loop moves i on by stride minus 3*width: a
                    // stride of 32 and width 10 skip 2 padding bytes, so row 1 starts at byte 32.
                    for(;x<stride;x++)
                        i++;
                }
            }
        }


        /// <summary>
        /// Mirror of bitmaptodata: writes R, G and B back to the same byte positions they were read
        /// from and leaves the padding bytes of each row as they were.
        /// </summary>
        private unsafe void datatobitmap(byte* bitmap,ColorEx[] data,int width,int stride,int height)
        {
            int x,y;
            int index=0;
            int i=0;
			
            {
                for(y=0;y<height;y++)
                {	
                    for(x=0;x<3*width;x++)
                    {	
                        if(index%3==0)
                            bitmap[i]=data[index/3].R;
                        else if(index%3==1)
                            bitmap[i]=data[index/3].G;
                        else
                            bitmap[i]=data[index/3].B;
                        index++;
						
                        i++;
                    }
                    for(;x<stride;x++)
                        i++;
                }
            }
        }

        /// <summary>
        /// Each channel value is a byte, so every occurrence array needs at least 256 slots. Counts
        /// are added to, not reset, so the arrays must start at zero.
        /// </summary>
        private void rgbhistogram(ColorEx[] data,int datalength, 
            int[] ColorOccurrence_R,int[] ColorOccurrence_G, int[] ColorOccurrence_B)
        {
            int i;
            for(i=0;i<datalength;i++){
                ColorOccurrence_R[data[i].R]++;
                ColorOccurrence_G[data[i].G]++;
                ColorOccurrence_B[data[i].B]++;
            }
        }

        /// <summary>
        /// Converts 0-255 RGB to H, S and L in 0..1. Pure red (255,0,0) gives cmax 1, cmin 0, L 0.5
        /// and S 1. The red branch then gives H = deltaB-deltaG = 0; pure green gives H = 1/3.
        /// </summary>
        unsafe private static void rgbtohsl(byte R,byte G,byte B,
            out double H,out double S,out double L)
        {
            H=0;
            S=0;

            double r=R/255.0;
            double g=G/255.0;
            double b=B/255.0;
            double cmin=Math.Min(r,Math.Min(g,b));
            double cmax=Math.Max(r,Math.Max(g,b));
            double delta=cmax-cmin;
	
            L=(cmax+cmin)/2.0f;
            // Grey has no hue or saturation, so H and S stay 0 and only L is set: (128,128,128)
            // gives L of about 0.502.
            if(delta==0)
                return;
            // Saturation divides by the sum for dark colours and by 2 minus the sum for light
            // ones, so S stays within 0..1 on both sides of L 0.5.
            if(L<0.5)
                S=delta/(cmax+cmin);
            else
                S=delta/(2-cmax-cmin);

            double deltaR=((cmax-r)/6.0f+delta/2.0f)/delta;
            double deltaG=((cmax-g)/6.0f+delta/2.0f)/delta;
            double deltaB=((cmax-b)/6.0f+delta/2.0f)/delta;
            
            if(r==cmax)
                H=deltaB-deltaG;
            else if(g==cmax)
                H=0.3333333333333333+deltaR-deltaB;
            else if(b==cmax)
                H=0.6666666666666666+deltaG-deltaR;
            // Shifts the red-branch result, which can be negative, back into 0..1; H values above
            // 1 are brought down the same way.
            if(H<0)
                H+=1;
            if(H>1)
                H-=1;



        }
        /// <summary>
        /// Wraps vH once into 0..1, then returns a piecewise-linear ramp: rising from v1 to v2
        /// below 1/6, flat at v2 below 1/2, falling back to v1 by 2/3, and v1 after that.
        /// </summary>
        private static double Hue_2_RGB(double v1,double v2,double vH)  
        {  
            if (vH<0)
                vH+=1.0;
            if (vH>1)
                vH-=1.0;

            if ((6*vH)<(1))
                return (v1+(v2-v1)*6*vH);
            if ((2*vH)<(1))
                return (v2);
            if ((3*vH)<(2))
                return (v1+(v2-v1)*((0.6666666666666666)-vH)*6);
            return (v1);
        }

        /// <summary>
        /// Inverse of rgbtohsl. H=0, S=1, L=0.5 gives v2=1 and v1=0, so red samples the ramp at 1/3
        /// and gets 1, green at 0 gets 0, and blue at -1/3 wraps to 2/3 and gets 0, which returns
        /// (255,0,0).
        /// </summary>
        unsafe private static void hsltorgb(ref byte R,ref byte G,ref byte B,double H,double S,double L)
        {
            // Zero saturation is grey, so all three channels take L directly. The cast truncates:
            // L 0.999 gives 254, not 255.
            if(S==0)
            {
                R=(byte)(255.0*L);
                G=(byte)(255.0*L);
                B=(byte)(255.0*L);
                return;
            }

            double v1,v2;

            if(L<0.5)
                v2=L*(1+S);
            else
                v2=(L+S)-(S*L);
            v1=2.0f*L-v2;
		

            R=(byte)(255.0*Hue_2_RGB(v1,v2,H+(0.3333333333333333)));
            G=(byte)(255.0*Hue_2_RGB(v1,v2,H));
            B=(byte)(255.0*Hue_2_RGB(v1,v2,H-(0.3333333333333333)));
        }
        /// <summary>
        /// Converts every pixel of data to HSL, stores the scaled values in datahsl and counts
        /// them. Hue is scaled by 2*255 and saturation and lightness by 255, so hue gets about
        /// twice as many buckets.
        /// </summary>
        unsafe private void hslhistogram(ColorEx[] data,HSL[] datahsl,int datalength,
            int[] ColorOccurrence_h,int[] ColorOccurrence_s, int[] ColorOccurrence_l)
        {
            int i;
            double H,S,L;
            for(i=0;i<datalength;i++){
                rgbtohsl(data[i].R,data[i].G,data[i].B,out H,out S,out L);
                // The casts truncate: H of 0.5 gives 255, and S of 0.999 gives 254.
                datahsl[i].H=(int)(2.0f*255.0f*H);
                datahsl[i].S=(byte)(255.0f*S);
                datahsl[i].L=(byte)(255.0f*L);

                ColorOccurrence_h[datahsl[i].H]++;
                ColorOccurrence_s[datahsl[i].S]++;
                ColorOccurrence_l[datahsl[i].L]++;
            }
        }


        /// <summary>
        /// Standard sRGB to CIE XYZ to CIELAB conversion. Gamma is removed per channel, the values
        /// are mixed into XYZ, divided by the white point in ux, uy and uz, and passed through a
        /// piecewise cube root. White (255,255,255) gives L 100 with a and b near 0.
        /// </summary>
        private static void rgbtolab(byte R,byte G,
            byte B,out double L,out double a,out double b)
        {
            double x, y, z;
            double fR = R / 255.0;
            double fG = G / 255.0;
            double fB = B / 255.0;
            // Below 0.04045 the sRGB curve is linear, so the value is simply divided by 12.92;
            // above it, the power law applies.
            if(fR>0.04045)
                fR=Math.Pow((fR + 0.055) / 1.055,2.4);
            else
                fR/=12.92;

            if(fG>0.04045)
                fG=Math.Pow((fG + 0.055) / 1.055,2.4);
            else
                fG/=12.92;

            if(fB>0.04045)
                fB=Math.Pow((fB + 0.055) / 1.055,2.4);
            else
                fB/=12.92;

            fR *=100.0f;
            fG *=100.0f;
            fB *=100.0f;

            x = fR *0.4124 + fG * 0.3576 + fB * 0.1805;
            y = fR*0.2126 + fG * 0.7152+fB * 0.0722;
            z = fR*0.0193 + fG * 0.1192 + fB * 0.9505;


            // unit values
            double ux=95.047;
            double uy=100.0;
            double uz=108.883;

            double l= x/ux;
            double m= y/uy;
            double n= z/uz;



            // Cube root above 0.008856 and a straight line below it. Black gives m =
            // 0.13793103448275862, so L = 116*m - 16 = 0.
            if(l> 0.008856)
                l=Math.Pow(l, 0.3333333333333333);
            else
                l=7.787 * l + 0.13793103448275862;
			
            if(m> 0.008856)
                m=Math.Pow(m, 0.3333333333333333);
            else
                m=7.787 * m + 0.13793103448275862;


            if(n> 0.008856)
                n=Math.Pow(n, 0.3333333333333333);
            else
                n=7.787 * n + 0.13793103448275862;



            L= 116.0 * m - 16;
            a= 500.0 * (l - m);
            b= 200.0 * (m - n);

        }

        /// <summary>
        /// Inverse of rgbtolab. Cubing undoes the cube root, the white-point scale and the
        /// XYZ-to-RGB matrix are applied, gamma is added back, and each channel is clamped to 0..1
        /// before the byte cast.
        /// </summary>
        private static void labtorgb(out byte R,out byte G,out 
            byte B,double L,double a,double b)
        {


            double x,y,z;
	
            double ux=95.047;
            double uy=100.0;
            double uz=108.883;
		
            double var_Y = ( L + 16 ) /116;
            double var_X = a / 500 + var_Y;
            double var_Z = var_Y - b / 200;
             
            // The cube test picks the branch that rgbtolab used for the forward direction; values
            // that fall below the threshold go back through the linear segment.
            if ( var_Y * var_Y * var_Y > 0.008856 ) 
                var_Y = var_Y * var_Y * var_Y;
            else                              
                var_Y = ( var_Y - 0.13793103448275862 ) / 7.787;

            if ( var_X * var_X * var_X > 0.008856 ) 
                var_X = var_X * var_X * var_X;
            else                           
                var_X = ( var_X - 0.13793103448275862 ) /7.787;

            if ( var_Z * var_Z * var_Z > 0.008856 ) 
                var_Z = var_Z * var_Z * var_Z;
            else                              
                var_Z = ( var_Z - 0.13793103448275862 ) / 7.787;

            x =          ux * var_X;
            y =        uy* var_Y;
            z =  uz* var_Z;

            // X, Y and Z are capped at the white point only from above, so a very bright Lab input
            // cannot go past reference white before the matrix.
            x=Math.Min(x,ux);
            y=Math.Min(y,uy);
            z=Math.Min(z,uz);

            var_X=x/100.0;
            var_Y=y/100.0;
            var_Z=z/100.0;

            double r= var_X *  3.2406 + var_Y * -1.5372 + var_Z * -0.4986;
            double g=var_X * -0.9689 + var_Y *  1.8758 + var_Z *  0.0415;
            double bb=var_X *  0.0557 + var_Y * -0.2040 + var_Z *  1.0570;

			
            if ( r > 0.0031308 ) 
                r = 1.055 * Math.Pow( r, 0.4166666666666667 )-0.055;
            else                      
                r = 12.92 * r;

            if ( g > 0.0031308 ) 
                g = 1.055 * Math.Pow( g, 0.4166666666666667 )-0.055;
            else                      
                g = 12.92 * g;

            if ( bb > 0.0031308 ) 
                bb = 1.055 * Math.Pow( bb, 0.4166666666666667 ) - 0.055;
            else                      
                bb = 12.92 * bb;

            // The matrix can give values outside 0..1 for colours sRGB cannot show, so each
            // channel is clamped first; 255*1 then gives 255 exactly.
            if ( r > 1 ) 
                r = 1;

            if ( g > 1 ) 
                g = 1;

            if ( bb > 1 ) 
                bb = 1;

            if ( r < 0 ) 
                r = 0;

            if ( g < 0 ) 
                g = 0;

            if ( bb < 0 ) 
                bb = 0;

            R= (byte)(255*r );
            G= (byte)(255*g );

            B= (byte)(255*bb );


        }



        /// <summary>
        /// Clamps to 0..255 and rounds half up: -3 gives 0, 12.5 gives 13, 254.6 gives 255, and 300
        /// gives 255.
        /// </summary>
        private byte RoundToByte(double x)
        {
            if (x < 0) return (byte)0;
            if (x >= 255) return (byte)255;
            return (byte)(x + 0.5);
        }

        /// <summary>
        /// Same clamping and rounding for float input. arraytoimage uses this overload when writing
        /// the denoised values back into pixels.
        /// </summary>
        private byte RoundToByte(float x)
        {
            if (x < 0) return (byte)0;
            if (x >= 255) return (byte)255;
            return (byte)(x + 0.5f);
        }

        /// <summary>
        /// Flat index i maps to row i/rowLen and byte i%rowLen of that row: with rowLen 30 and
        /// stride 32, i=31 reads src[33], skipping the two padding bytes of row 0.
        /// </summary>
        private unsafe void imagetoarray(byte* src, float [] dest, int N, int rowLen, int stride)
        {
            for (int i = 0; i<N;i++)
                dest[i] = (float)src[i / rowLen * stride + i % rowLen];
        }


        /// <summary>
        /// Same index mapping as imagetoarray, rounding each float through RoundToByte, so
        /// out-of-range results are clamped rather than wrapped.
        /// </summary>
        private unsafe void arraytoimage(byte* dest, float [] src, int N, int rowLen, int stride)
        {
            for (int i = 0; i<N;i++)
                dest[i / rowLen * stride + i % rowLen] = RoundToByte(src[i]);
        }

        private unsafe float [] ImageToArray(Image src)
        {
            if(src == null) return null;
            // Three floats per pixel in row-major order, matching the 24-bit locked layout below.
            float [] res = new float[src.Width * src.Height * 3];
            Bitmap bmp = src as Bitmap;
            Rectangle rect = new  Rectangle(0, 0, src.Width, src.Height);
            // Locking in Format24bppRgb has GDI+ hand back the pixels in that layout whatever the
            // bitmap's own format, so the array always holds three bytes per pixel.
            System.Drawing.Imaging.BitmapData bitmapData
                = bmp.LockBits(rect,
                System.Drawing.Imaging.ImageLockMode.ReadOnly,
                System.Drawing.Imaging.PixelFormat.Format24bppRgb); 

            byte* src1 = (byte *)(void *)bitmapData.Scan0;
            // Copies width*height*3 bytes from Scan0, skipping the row padding in the stride.
            imagetoarray(src1, res, src.Width*src.Height*3, src.Width*3, bitmapData.Stride);
            bmp.UnlockBits(bitmapData);
            return res;
        }

        private unsafe Image ArrayToImage(float [] src, int w, int h)
        {
            if(src == null) return null;
            // The parameterless-format constructor creates a 32-bit ARGB bitmap. Locking it as
            // 24-bit below lets the three-float layout be written directly, and GDI+ converts the
            // pixels back into the bitmap's own format when it is unlocked.
            Bitmap nb = new Bitmap(w, h);
            Rectangle rect = new  Rectangle(0, 0,nb.Width, nb.Height);
            BitmapData bitmapData
                = nb.LockBits(rect,
                ImageLockMode.WriteOnly,
                PixelFormat.Format24bppRgb); 
            byte* img2 = (byte *)(void *)bitmapData.Scan0;
            arraytoimage(img2, src, 3*nb.Width*nb.Height, 3*nb.Width, bitmapData.Stride);
            nb.UnlockBits(bitmapData);
            return nb; 
        }

        /// <summary>
        /// Turns each structure tensor in one row into a diffusion tensor. It takes the eigenvalues
        /// a and b and their eigenvector angles, then rebuilds the tensor as tmp1 times the outer
        /// product of (g,h) plus tmp2 times that of (e,f), writing the result back into src in
        /// place.
        /// </summary>
        private void greycloopbody(float[] src, int width, int y, float power1, float power2)
        {
            float e, f;

            for(int x=0; x < width; x++)
            {
                int i = 3*(y*width+x);
					
                float  a,b,c,d;
                /*
                                    (Tgx, Tix),
                                    (Tix, Tgy)
                */
                float Tgx = src[i];
                float Tix = src[i+1];
                float Tgy = src[i+1];
                float Tiy = src[i+2];
					
                float T = Tgx+Tiy;
                // D is the discriminant of the 2x2 eigenvalue equation; it is negative only by
                // float rounding, so a negative value is taken as 0.
                float D = T*T-4*(Tgx*Tiy-Tix*Tgy);
					
                if(D < 0) D = 0;
					
                D = (float)Math.Sqrt(D);
					
                a = 0.5f*(T-D);
                b = 0.5f*(T+D);
					
                // d and c are the angles of the eigenvectors for b and a, which stand at right
                // angles. d comes from the tensor's entries, so it stays defined where the
                // gradient lies along an axis.
                d = 0.5f*(float)Math.Atan2(2*Tix,Tgx-Tiy);
                c = d+(float)Math.PI/2;
					
                e = (float)Math.Cos(d);
                f = (float)Math.Sin(d);
					
					
                float g = (float)Math.Cos(c);
                float h = (float)Math.Sin(c);
					

                // Both weights fall as the total gradient energy a+b grows. With a+b of 99, power1
                // 0.1 gives tmp1 of about 0.631, and power2 1 gives tmp2 of 0.01, so smoothing
                // along (e,f) is damped far more.
                float tmp1 =(float)Math.Pow( 1+a+b, -power1);
                float tmp2 =(float)Math.Pow( 1+a+b, -power2);
					
                // Example: Tgx 4, Tix 0, Tiy 1 gives a=1, b=4, d=0, c=PI/2, so e=1, f=0, g≈0, h=1.
                // The new tensor is [tmp2, 0, tmp1].
                src[i] =tmp1*g*g + tmp2*e*e;
                src[i+1]=tmp1*g*h + tmp2*e*f;
                src[i+2]=tmp1*h*h + tmp2*f*f;
            }
        }


        private float [] get_structure_tensorXY(float[] src, int w, int h)
        {
            if(src == null)
                return null;

            // The result array starts zeroed, which get_structure_tensorxy depends on because it
            // adds each channel's contribution with +=.
            float [] res = new float[3*w*h];
            get_structure_tensorxy(src, res, w, h);
            return res;
        }

        /// <summary>
        /// Separable smoothing. The x pass runs only when the width is above 1 and the y pass only
        /// when the height is above 1, and both are skipped when sigma is 0 or less. Deriche works
        /// in place, so the returned array is the same one passed in.
        /// </summary>
        private float [] blur(float[] src, int w, int h, float sigma, bool cond)
        {
            if(src!=null)
            {
                if(w > 1 && sigma>0)
                    src = Deriche(src, w, h, sigma, true, cond);
                if(h>1 && sigma>0)
                    src = Deriche(src, w, h, sigma, false, cond);
            }
            return src;
        }

        /// <summary>
        /// Averages several oriented line integrals. For each angle, bluranisotropic adds a
        /// streamline average into dest; the sum is then divided by the number of angles and
        /// clamped to 0..255. A null tensor gives null, and an amplitude of 0 or less returns null
        /// without blurring.
        /// </summary>
        private float [] Blur_anisotropic(float[] src, int w, int h, float[] G, float amplitude, float dl,
            float da, float gauss_prec, bool fast_approx)
        {
            if(src!=null && amplitude > 0)
            {	
                if(G == null)return null;

                // Amplitude 20 gives sigma = sqrt(40), about 6.32, which scales how far each
                // streamline walks.
                float sigma=(float)Math.Sqrt(2*amplitude);
                float[] dest = new float [w*h*3];
                float[] tmp=new float[w*h*3];

                int nb_iter=0;
                // The start angle is (360 % (int)da) / 2, centring the angles inside the full
                // turn: da 30 gives 0, 30, ..., 330, which is 12 passes, and da 35 starts at 5 and
                // makes 11.
                for(float theta = 360%(int)da/2.0f ; theta < 360 ; theta+=da)
                {
                    bluranisotropic(src,dest,G, tmp,
                        theta,sigma, dl,da,gauss_prec, fast_approx?1:0, w, h);
                    nb_iter++;
                }
				
                for(int cpt_y=0;cpt_y<h;cpt_y++)
                    for(int cpt_x=0;cpt_x<w;cpt_x++)
                        for(int cpt_z=0;cpt_z<3;cpt_z++)
                        {
                            // Dividing by nb_iter turns the sum of per-angle averages into their
                            // mean, and the clamp keeps the result inside the byte range before
                            // ArrayToImage rounds it.
                            float _tmp = dest[(cpt_y*w+cpt_x)*3+cpt_z]/nb_iter;
                            dest[(cpt_y*w+cpt_x)*3+cpt_z] =  _tmp<0?0:_tmp>255?255:_tmp;
                        }
                return dest;
            }
            return null;
        }

        /// <summary>
        /// Leaves the data untouched when sigma is below 0.1; otherwise it filters the array in
        /// place along one axis and returns the same array.
        /// </summary>
        private float [] Deriche(float[] src, int w, int h, float sigma, bool axe, bool cond)
        {
            if(src==null || sigma < 0.1)
                return src;

            deriche(src, sigma, axe?1:0, cond?1:0, w, h);
            return src;
        }

        // works with 3-channel images
        private void get_structure_tensorxy(float[] src, float [] res,
            int width, int height)
        {
            // A rolling window over one channel: s3 is the centre pixel, s2 its left neighbour, s0
            // the pixel above it and s6 the pixel below. s1, s4 and s7 are read fresh for the next
            // column on each step, and the shifts at the end of the loop move the window one
            // column right.
            float s0,s1,s2,s3,s4,s5,s6,s7;
            float dxNext,dxPrev,dyNext,dyPrev;

            for(int chan=0;chan<3;chan++) // for each channel
            {
                int y=0;
                int prevY=0;
                // For a one-row image nextY starts at 0 rather than 1, so the row below the centre
                // is the centre row itself and vertical differences are 0.
                int nextY = 1>=height ? height-1 : 1;
                // When nextY passes the last row, the condition steps it back by one and runs one
                // more iteration only if that makes it equal to y; this processes the final row
                // with nextY == y. Columns run the same way, and nextX is the column to the right.
                while(nextY<height || y==(nextY=nextY-1))
                {
                    // At the start of a row the left neighbour equals the centre (s2 = s3), so
                    // dxPrev is 0 in column 0. The same edge repeat applies at the top row, where
                    // prevY equals y.
                    s0 = src[3*(prevY*width)+chan];
                    s2 = s3 = src[3*(y*width)+chan];
                    s5 = s6 = src[3*(nextY*width)+chan];

                    int x=0;
                    int nextX = 1>=width ? width-1 : 1;
                    while(nextX<width || x==(nextX=nextX-1))
                    {
                        s1 = src[3*(prevY*width+nextX)+chan];
                        s4 = src[3*(y*width+nextX)+chan];
                        s7 = src[3*(nextY*width+nextX)+chan];

                        // Forward and backward differences in x and y. For a row of 10, 20, 40,
                        // column 1 has dxNext 20 and dxPrev 10, so the xx entry gains
                        // 0.5*(400+100) = 250.
                        dxNext=s4-s3;
                        dxPrev=s3-s2;
                        dyNext=s6-s3;
                        dyPrev=s3-s0;

                        // The += sums the three channels into one tensor per pixel, so colour
                        // edges in any channel count toward the same structure.
                        res[3*(y*width+x)+0] += 0.5f*(dxNext*dxNext+dxPrev*dxPrev);
                        res[3*(y*width+x)+1] += 0.25f*(dxNext*dyNext+dxNext*dyPrev+dxPrev*dyNext+dxPrev*dyPrev);
                        res[3*(y*width+x)+2] += 0.5f*(dyNext*dyNext+dyPrev*dyPrev);

                        s0=s1;
                        s1=s2;
                        s2=s3;
                        s3=s4;
                        s4=s5;
                        s5=s6;
                        s6=s7;

                        x++;
                        nextX++;
                    }
                    prevY=y++;
                    nextY++;
                }
            }
        }

        /// <summary>
        /// Recursive Gaussian smoothing in the Deriche form. A causal pass runs left to right into
        /// temp, an anti-causal pass runs right to left, and the two outputs are summed back into
        /// src. alpha is 1.695/sigma, so sigma 1.5 gives about 1.13.
        /// </summary>
        private void deriche(float [] src, float sigma, int axe, int cond, int width, int height)
        {
            float deriche_alpha=1.695f/sigma;
            float deriche_expo =(float)Math.Exp((double)(-deriche_alpha));

            float deriche_b2=(float)Math.Exp((double)(-2*deriche_alpha));
            float deriche_b1=-2*deriche_expo;

            float deriche_k=(1-deriche_expo)*(1-deriche_expo)/(1+2*deriche_alpha*deriche_expo-deriche_b2);
            float deriche_a0=deriche_k;
            float deriche_a1=deriche_k*(deriche_alpha-1)*deriche_expo;
            float deriche_a2=deriche_k*(deriche_alpha+1)*deriche_expo;
            float deriche_a3=-deriche_k*deriche_b2;
			
            // Steady-state gains for a constant input. Starting the recursions at input times
            // these values makes a flat signal stay flat at the borders when cond is set; with
            // cond 0 the history starts at zero.
            float deriche_left=(deriche_a0+deriche_a1)/(1+deriche_b1+deriche_b2);
            float deriche_right=(deriche_a2+deriche_a3)/(1+deriche_b1+deriche_b2);

            // temp holds one row or one column of causal outputs, so it is sized for the longer of
            // the two and reused for every line.
            float [] temp=new float[width>height?width:height];


            if(axe != 0) // x-axis
            {
                // Compute for the 3 channels
                for(int chan=0;chan<3;chan++)
                {
                    for(int y=0;y<height;y++)
                    {
                        int x=0;
                        int i=0;
                        float prec2_out=0, prec_out=0, prec_in=0;

                        if(cond!=0)
                        {
                            prec_in=src[3*(width*y+x)+chan];
                            prec2_out=prec_out=deriche_left*prec_in;
                        }

                        for(int cpt=0; cpt<width ; cpt++)
                        {
                            float cur_in=src[3*(width*y+x)+chan];
                            x++;
                            float cur_out=temp[i++]=
                                deriche_a0*cur_in
                                + deriche_a1*prec_in
                                - deriche_b1*prec_out
                                - deriche_b2*prec2_out;
                            prec_in=cur_in;
                            prec2_out=prec_out;
                            prec_out=cur_out;
                        }

                        float next_in=0, next2_in=0, next_out=0, next2_out=0;

                        if(cond!=0)
                        {
                            // After the forward loop x equals width, so x-1 is the last pixel of
                            // the row, which seeds the backward recursion.
                            next_in=next2_in=src[3*(width*y+x-1)+chan];
                            next_out=next2_out=deriche_right*next_in;
                        }

                        for(int cpt=width-1; cpt>=0 ; cpt--)
                        {	
                            x--;
                            float cur_in = src[3*(width * y + x)+chan];
                            float cur_out = deriche_a2 * next_in + deriche_a3 * next2_in
                                - deriche_b1 * next_out - deriche_b2 * next2_out;
                            next2_in = next_in;
                            next_in = cur_in;
                            next2_out = next_out;
                            next_out = cur_out;

                            // temp is read back in reverse with --i, pairing each causal output
                            // with the anti-causal output for the same pixel.
                            src[3*(width * y + x)+chan] = temp[--i] + cur_out;
                        }
                    }
                }
            }
            else // y-axis
            {
                for(int chan=0;chan<3;chan++)
                {
                    for(int x=0;x<width;x++)
                    {
                        int y=0;
                        int i=0;
                        float prec2_out=0, prec_out=0, prec_in=0;

                        if(cond!=0)
                        {
                            prec_in=src[3*(width*y+x)+chan];
                            prec2_out=prec_out=deriche_left*prec_in;
                        }
			    
                        for(int cpt=0;cpt<height;cpt++)
                        {
                            float cur_in=src[3*(width*y+x)+chan];
                            y++;
                            float cur_out=temp[i++]=deriche_a0*cur_in
                                +deriche_a1*prec_in
                                - deriche_b1*prec_out
                                - deriche_b2*prec2_out;
                            prec_in=cur_in;
                            prec2_out=prec_out;
                            prec_out=cur_out;
                        }

                        float next_in=0, next2_in=0, next_out=0, next2_out=0;

                        if(cond!=0)
                        {
                            // y equals height after the forward loop, so y-1 is the bottom pixel
                            // of the column, mirroring the x-axis case.
                            next_in=next2_in=src[3*(width*(y-1)+x)+chan];
                            next_out=next2_out=deriche_right*next_in;
                        }
			    
                        for(int cpt=height-1;cpt>=0;cpt--)
                        {	
                            y--;
                            float cur_in = src[3*(width*y+x)+chan];
                            float cur_out = deriche_a2 * next_in + deriche_a3 * next2_in 
                                - deriche_b1 * next_out - deriche_b2 * next2_out;
                            next2_in = next_in;
                            next_in = cur_in;
                            next2_out = next_out;
                            next_out = cur_out;

                            src[3*(width*y+x)+chan] = temp[--i] + cur_out;
                        }
                    }
                }
            }
            temp = null;
        }

        /// <summary>
        /// Line-integral smoothing along one direction theta. The first pass turns the tensor G at
        /// each pixel into a step vector of length below dl, stored in W. The second pass walks
        /// from each pixel along those steps and adds the weighted mean of the colours it visits
        /// into dest.
        /// </summary>
        private void bluranisotropic(float[] src, float [] dest,
            float [] G, float[] W, float theta, float sqrt2amplitude, 
            float dl, float da, float gauss_prec, int fast_approx,
            int width, int height)
        {
            int adr;
            float sum0, sum1, sum2;
            int w1 = width-1;
            int h1 = height-1;
            float deg2rad=(float)(theta*PI/180.0f);

            float ctheta=(float)Math.Cos(deg2rad);
            float stheta=(float)Math.Sin(deg2rad);

            for(int y=0;y<height;y++)
                for(int x=0;x<width;x++)
                {
                    adr=3*(y*width+x);
                    float Rx=G[adr];
                    float Rc=G[adr+1];
                    float Ry=G[adr+2];

                    float u = Rx*ctheta + Rc*stheta;
                    float v = Rc*ctheta + Ry*stheta;

                    // The 0.1 keeps lgth above zero where the tensor gives no direction. The step
                    // length dl*sqrt(u²+v²)/lgth is therefore always shorter than dl.
                    float lgth = (float)Math.Sqrt(0.1f + u*u+v*v);
                    float k = dl/lgth;
                    W[adr] = u*k;
                    W[adr+1] = v*k;
                    W[adr+2] = lgth;

                }

            for(int y=0;y<height;y++)
                for(int x=0;x<width;x++)
                {
                    adr=3*(y*width+x);

                    sum0 = sum1 = sum2 = 0;
				
                    float u = W[adr];
                    float v = W[adr+1];

                    float l = W[adr+2];
                    float l2 = l * sqrt2amplitude;
                    // The walk stops once its path length pc reaches gauss_prec times l2. With
                    // gauss_prec 2, l 1 and sqrt2amplitude 6.32, the limit is 12.65, which allows
                    // 16 steps of 0.8.
                    float gauss_limit = gauss_prec*l2;

                    float gaussDU2=2*l2*l2;
				
                    float s = 0f, _gx = u, _gy = v;
                    float _cx=x, _cy = y;

                    for(float pc = 0.0f; pc<gauss_limit ; pc+=dl)
                    {
                        // The walk stops before the last column and row, so a pixel that starts
                        // there takes no samples and falls to the else branch, which adds its own
                        // value.
                        if(_cx < 0 || _cx >= w1 || _cy < 0 || _cy >= h1)
                            break;

                        int cx2 = (int)(_cx+0.5);
                        int cy2 = (int)(_cy+0.5);

                        float _G0 = W[3*(cy2*width+cx2)];
                        float _G1 = W[3*(cy2*width+cx2)+1];

                        // Tensor directions have no sign, so the next step is flipped whenever it
                        // points against the previous one; this keeps the walk from turning back
                        // on itself.
                        if(_gx*_G0 + _gy*_G1 < 0)
                        { _G0 = -_G0; _G1 = -_G1; }

                        adr = 3*(cy2*width+cx2);

                        if(fast_approx==1)
                        {
                            sum0 += src[adr];
                            sum1 += src[adr+1];
                            sum2 += src[adr+2];
                            s++;
                        }
                        else
                        {
                            // Gaussian weight over path length: at pc 0.8 with l2 6.32 the weight
                            // is exp(-0.64/80), about 0.992. fast_approx replaces it with an equal
                            // weight of 1.
                            float kv = (float)Math.Exp( - pc*pc / gaussDU2);
                            sum0 += kv * src[adr];
                            sum1 += kv * src[adr+1];
                            sum2 += kv * src[adr+2];

                            s+=kv;
                        }

                        // Each assignment records the new step as the previous direction and moves
                        // the position in the same statement.
                        _cx += _gx = _G0;
                        _cy += _gy = _G1;
                    }

                    adr=3*(y*width+x);
                    if(s>0)
                    {
                        dest[adr] += sum0/s;
                        dest[adr+1] += sum1/s;
                        dest[adr+2] += sum2/s;
                    }
                    else
                    {
                        dest[adr] += src[adr];
                        dest[adr+1] += src[adr+1];
                        dest[adr+2] += src[adr+2];
                    }
                }
        }

        


        private void rgbtoint(int[] C, byte[] rgb, int size)
        {
            // Starts at byte 0 and steps by 4, so byte 3 (alpha) of every pixel is never read here.
            int l=0;
            for(int i=0;i<size;i++) {
                // Packs bytes 0 to 2 (blue, green, red) of each 4-byte pixel into one int, in 10-bit
                // fields at bits 0, 10 and 20. Each field has 2 spare bits above its 8-bit value, so
                // the 1-2-1 blur sum can reach 4*255 = 1020 without spilling into the next field.
                C[i]=rgb[l]+(rgb[l+1]<<10)+(rgb[l+2]<<20);
                l+=4;
            }
        }

        private void inttorgb(int[] C, byte[] rgb, int size)
        {
            int l=0;
            for(int i=0;i<size;i++) {
                // Skips byte 3 of each pixel so the three fields go back to the same bytes
                // rgbtoint read them from; byte 3 keeps whatever the copied buffer held.
                rgb[l++]=(byte)(C[i]&0xFF);
                rgb[l++]=(byte)((C[i]>>10)&0xFF);
                rgb[l++]=(byte)((C[i]>>20)&0xFF);
                l++;
            }
        }

        /// <summary>
        /// Two passes of a 1-2-1 blur on packed pixels, horizontal into Ctmp and then vertical back
        /// into C. Because the three channels sit in separate 10-bit fields of each int, one
        /// integer add blurs all three at once.
        /// </summary>
        private void blur3w32(int[] C,int[] Ctmp,int w,int h) {
            int i;
            for(int y=0;y<h;y++) {
                // The first and last columns are copied unchanged, since the 1-2-1 kernel has no
                // left or right neighbour there.
                Ctmp[y*w]=C[y*w];
                for(int x=1;x<w-1;x++) {
                    i=y*w+x;
                    // Example for one field: 10, 20, 30 sum to 10+40+30 = 80, and >>2 gives 20.
                    // The mask 0x0FF3FCFF is 0xFF | 0xFF<<10 | 0xFF<<20, which keeps the low 8
                    // bits of each field and clears the 2 bits the shift moved down from the field
                    // above.
                    Ctmp[i]=((C[i-1]+2*C[i]+C[i+1])>>2)&0x0FF3FCFF;
                }
                Ctmp[(y+1)*w-1]=C[(y+1)*w-1];
            }
            // Rows 0 and h-1 are not written by this pass, so they keep the values C held before
            // the horizontal pass.
            for(int y=1;y<h-1;y++) {
                for(int x=0;x<w;x++) {
                    i=y*w+x;
                    // Adding 0x200802, which is 2 | 2<<10 | 2<<20, puts 2 into each field before
                    // the >>2, so this pass rounds to nearest while the horizontal pass truncates:
                    // 10, 20, 31 give 81+2 = 83 and then 20.
                    C[i]=((Ctmp[i-w]+2*Ctmp[i]+Ctmp[i+w]+0x200802)>>2)&0x0FF3FCFF;
                }
            }
        }
		
        /// <summary>
        /// Scales every byte by c and caps it at 255 by truncation. c 1.2 turns 200 into 240 and
        /// 230 into 255.
        /// </summary>
        private void brightnessw32(byte[] rgb_in, byte[] rgb_out, int size, double c) {
            double n;
            // The loop covers all four bytes of each pixel, so alpha is scaled too: 255 stays 255
            // for any c of 1 or more and drops when c is below 1.
            for(int i=0;i<4*size;i++) {
                n=rgb_in[i]*c;
                if(n<255) rgb_out[i]=(byte)n; else rgb_out[i]=255;
            }
        }

        /// <summary>
        /// Reads the bitmap into rgb, runs Nops blur passes on the packed form, and unpacks into
        /// the same rgb array, which the caller receives; the bitmap itself is not written.
        /// </summary>
        private void Blur3(ref Bitmap b, int Nops, out byte[] rgb) {
            BitmapData bData=b.LockBits(new Rectangle(0,0,b.Width,b.Height),ImageLockMode.ReadOnly,b.PixelFormat);
            int[] C=new int[b.Width*b.Height],Ctmp=new int[b.Width*b.Height];
            rgb=new byte[4*b.Width*b.Height];
            // Copies 4*width*height bytes from Scan0, which matches the pixel data only when
            // pixels are 4 bytes and rows have no padding. Both hold for the 32-bit ARGB image
            // SoftFocus passes in.
            System.Runtime.InteropServices.Marshal.Copy(bData.Scan0,rgb,0,4*b.Width*b.Height);
            b.UnlockBits(bData);
            rgbtoint(C,rgb,b.Width*b.Height);
            for(int i=0;i<Nops;i++)
                blur3w32(C,Ctmp,b.Width,b.Height);
            inttorgb(C,rgb,b.Width*b.Height);
        }
		
        /// <summary>
        /// Scales the buffer into a new array and copies it into b through a write-only lock. rgb
        /// must hold 4*width*height bytes laid out like b.
        /// </summary>
        private void ChangeBrightness(ref Bitmap b, double c, byte[] rgb) {
            byte[] output = new byte[4*b.Width*b.Height];
            brightnessw32(rgb,output,b.Width*b.Height,c);
			
            BitmapData bData=b.LockBits(new Rectangle(0,0,b.Width,b.Height),ImageLockMode.WriteOnly,b.PixelFormat);
            System.Runtime.InteropServices.Marshal.Copy(output,0,bData.Scan0,4*b.Height*b.Width);
            b.UnlockBits(bData);
        }

        /// <summary>
        /// Draws b over original at constant opacity. The matrix copies red, green and blue and
        /// multiplies alpha by the given value, so with alpha 0.4 an opaque pixel ends up 40% b and
        /// 60% original.
        /// </summary>
        private void Blend(ref Bitmap original, Bitmap b, float alpha) {

            ColorMatrix cm=new ColorMatrix();
            cm.Matrix00=cm.Matrix11=cm.Matrix22=1;
            cm.Matrix33=alpha;
            cm.Matrix44=1;
			
            ImageAttributes ia=new ImageAttributes();
            ia.SetColorMatrix(cm,ColorMatrixFlag.Default,ColorAdjustType.Bitmap);
			
            Graphics g=Graphics.FromImage(original);
            g.DrawImage(b,new Rectangle(0,0,b.Width,b.Height),
                0,0,b.Width,b.Height,
                GraphicsUnit.Pixel,
                ia);
            g.Dispose();
        }

        /// <summary>
        /// A bucket array with its pixel total. The builders set pixelsCount themselves, and
        /// ClipHistogram measures its clip percentages against that count.
        /// </summary>
        class Histogram
        {
            public int[] ColorOccurrence; // histogram
            public int pixelsCount; // size;
            /// <summary>
            /// Used for the hue histogram, whose 2*255 buckets differ from the default 256.
            /// </summary>
            public Histogram(int size)
            {
                ColorOccurrence = new int[size];
            }
            public Histogram(Histogram hist,int[] lut)
            {
                pixelsCount=hist.pixelsCount;
                ColorOccurrence=new int[hist.ColorOccurrence.Length];
                
                for(int i=0;i<hist.ColorOccurrence.Length;i++){
                    ColorOccurrence[lut[i]]+=hist.ColorOccurrence[i];
                }
            }
            public Histogram()
            {
                ColorOccurrence = new int[256];
            }
        }
        
        /// <summary>
        /// Builds a stretch table. It counts buckets in from the dark end and then from the light
        /// end until each running count reaches percentage per cent of pixelsCount. Buckets at or
        /// below pixelOffset map to 0, those at or above endOffset map to the top, and the rest are
        /// spread linearly between.
        /// </summary>
        private int[] ClipHistogram(Histogram h, double percentage)
        {
            int[] lut=new int[h.ColorOccurrence.Length];
            
            int occur = h.ColorOccurrence[0];
            int pixelOffset = 0;
            
            
            // The clip count is percentage*pixelsCount/100: 0.1 per cent of a million pixels is
            // 1000.
            while(occur < ((double)(percentage * h.pixelsCount) / 100.0 )){
                occur += h.ColorOccurrence[pixelOffset];
                pixelOffset++;
            }
            
            occur = h.ColorOccurrence[h.ColorOccurrence.Length-1];
            
            int endOffset = (h.ColorOccurrence.Length-1);
            
            while(occur < ((double)(percentage * h.pixelsCount) / 100.0 )){
                occur += h.ColorOccurrence[endOffset];
                lut[endOffset] = h.ColorOccurrence.Length-1;
                
                endOffset--;
            }
            
            
            
            for(int i=0;i<h.ColorOccurrence.Length;i++){
                
                if(i <= pixelOffset){
                    lut[i] = 0;	
                }else if(i >= endOffset){
                    lut[i] = h.ColorOccurrence.Length-1;
                }else
                {
                    int val;
                    // With pixelOffset 10, endOffset 245 and 256 buckets, i=100 maps to 90*255/234
                    // = 98 by integer division, i=11 to 1, and i=244 to 255.
                    val=((i - pixelOffset) * (h.ColorOccurrence.Length-1) / (endOffset -  pixelOffset - 1)); 
                    if(val > h.ColorOccurrence.Length-1)val=h.ColorOccurrence.Length-1;
                    if(val < 0)val=0;
                    lut[i]=val;
                }
            }
            
            return lut;
            
        }

        

        /// <summary>
        /// Requires data to have been filled by InitAutoEffects. Each channel gets its own
        /// 256-bucket histogram, and every pixel count is data.Length.
        /// </summary>
        private Histogram[] BuildRGBHistograms()
        {
            Histogram[] res = new Histogram[3];
            res[0] = new Histogram();
            res[1] = new Histogram();
            res[2] = new Histogram();
            rgbhistogram(data,data.Length,
                res[0].ColorOccurrence, res[1].ColorOccurrence, res[2].ColorOccurrence);
            res[0].pixelsCount=data.Length;
            res[1].pixelsCount=data.Length;
            res[2].pixelsCount=data.Length;
            return res;
        }

        
        private Histogram[] BuildHSLHistograms()
        {
            // datahsl is replaced on every call, so its values always belong to the current data.
            datahsl=new HSL[data.Length];
            datahsl[0].H = 0;
            datahsl[0].S = 0;
            datahsl[0].L = 0;
            Histogram[] res = new Histogram[3];
            // The hue histogram has 2*255 buckets to match the 2*255 scale hslhistogram uses for
            // hue; saturation and lightness use the default 256.
            res[0]=new Histogram(2*255);
            res[1]=new Histogram();
            res[2]=new Histogram();
            hslhistogram(data,datahsl,data.Length,
                res[0].ColorOccurrence, res[1].ColorOccurrence,
                res[2].ColorOccurrence);
            res[0].pixelsCount=data.Length;
            res[1].pixelsCount=data.Length;
            res[2].pixelsCount=data.Length;
            return res;
        }

        /// <summary>
        /// Sums the R, G and B histograms into one, so a single table stretches all three channels
        /// alike and keeps the colour balance. pixelsCount stays at the pixel count, not three
        /// times it, so the clip percentage in ClipHistogram is measured against the pixel count while
        /// the summed buckets hold three times as many entries.
        /// </summary>
        private Histogram BuildMonochromaticHistogram()
        {
            Histogram res = new Histogram();
            Histogram[] rgbHist = BuildRGBHistograms();
            for(int i=0;i<res.ColorOccurrence.Length;i++){
                res.ColorOccurrence[i]=rgbHist[0].ColorOccurrence[i]+
                    rgbHist[1].ColorOccurrence[i]+
                    rgbHist[2].ColorOccurrence[i];
            }
            res.pixelsCount=rgbHist[0].pixelsCount;
            return res;
        }

        public void InitAutoEffects(Image img)
        {
            // Defaults to 24-bit, the layout bitmaptodata and datatobitmap assume, which every
            // caller of ToBitmap relies on.
            InitAutoEffects(img, PixelFormat.Format24bppRgb);
        }

        public unsafe void InitAutoEffects(Image img, PixelFormat pixelFormat)
        {

            Graphics g;

            // A different source format is redrawn into a new bitmap of the requested format; a
            // matching one is cloned. Either way imgCurrent ends up as a separate bitmap from the
            // caller's.
            if(img.PixelFormat != pixelFormat)
            {
                imgCurrent = new Bitmap(img.Width, img.Height, 
                    pixelFormat);
                g = Graphics.FromImage(imgCurrent);
                g.DrawImage(img, 0, 0, img.Width, img.Height);
                g.Dispose();
            }
            else
            {
                imgCurrent =(Bitmap) img.Clone();
            }
            int width=imgCurrent.Width;
            int height=imgCurrent.Height;
            data = new ColorEx[imgCurrent.Width*imgCurrent.Height];
			
            {
                // Locked as 24-bit whatever imgCurrent's format, so GDI+ hands over three bytes
                // per pixel even for the 32-bit image SoftFocus asks for.
                BitmapData sData=
                    imgCurrent.LockBits(new Rectangle(0,0,imgCurrent.Width, imgCurrent.Height),ImageLockMode.ReadOnly,PixelFormat.Format24bppRgb);
                bitmaptodata((byte *)(void *)sData.Scan0,data,width,sData.Stride,height);

                imgCurrent.UnlockBits(sData);
            }
        }

        /// <summary>
        /// Writes data into a clone of imgCurrent, locked in imgCurrent's own format. datatobitmap
        /// writes three bytes per pixel, so the layout matches only when imgCurrent is 24-bit. That
        /// holds after the one-argument InitAutoEffects, which every caller of ToBitmap uses.
        /// </summary>
        public unsafe Bitmap ToBitmap()
        {
            int width=imgCurrent.Width;
            int height=imgCurrent.Height;
            Bitmap conversion=(Bitmap)imgCurrent.Clone();
			
            BitmapData sData=conversion.LockBits(new Rectangle(0,0,conversion.Width, conversion.Height),ImageLockMode.ReadWrite,imgCurrent.PixelFormat);
            datatobitmap((byte *)(void *)sData.Scan0,data,width,sData.Stride,height);
            conversion.UnlockBits(sData);
            return conversion;
        }

        /// <summary>
        /// Stretches each channel with its own table, clipping 0.1 per cent at each end. Because
        /// the channels are stretched separately, the colour balance can shift, unlike
        /// AutoContrast.
        /// </summary>
        public Bitmap AutoLevels(Image img)
        {
            InitAutoEffects(img);
        
            Histogram[] rgbHist = BuildRGBHistograms();
            int[] lut_r=ClipHistogram(rgbHist[0],0.1);
            int[] lut_g=ClipHistogram(rgbHist[1],0.1);
            int[] lut_b=ClipHistogram(rgbHist[2],0.1);
            for(int i=0;i<data.Length;i++){
                // Table values stay within 0..255, so the byte casts do not wrap.
                data[i].R=(byte)lut_r[data[i].R];
                data[i].G=(byte)lut_g[data[i].G];
                data[i].B=(byte)lut_b[data[i].B];
            }
            // The clone that ToBitmap filled becomes imgCurrent and is returned, so the result is
            // the same object as the field.
            imgCurrent=ToBitmap();
            return imgCurrent;
        }

        public Bitmap AutoContrast(Image img)
        {
            // Clips 0.5 per cent at each end by default.
            return AutoContrast(img, 0.5);
        }

        public Bitmap AutoContrast(Image img, double clip)
        {
            InitAutoEffects(img);
            return _AutoContrast(clip);
            
        }

        /// <summary>
        /// Does not call InitAutoEffects and works on data as it stands, so AutoWhiteBalance can
        /// run it on data it has already changed. The single summed histogram gives one table for
        /// all three channels.
        /// </summary>
        private Bitmap _AutoContrast(double clip)
        {
            
            Histogram rgbHist = BuildMonochromaticHistogram();
            int[] lut=ClipHistogram(rgbHist,clip);
            for(int i=0;i<data.Length;i++){
                data[i].R=(byte)lut[data[i].R];
                data[i].G=(byte)lut[data[i].G];
                data[i].B=(byte)lut[data[i].B];
            }
            imgCurrent=ToBitmap();
            return imgCurrent;
        }

        /// <summary>
        /// Stretches lightness with a 0.1 per cent clip and saturation with a 0.01 per cent clip,
        /// leaves hue as stored, and converts each pixel back to RGB in data.
        /// </summary>
        public Bitmap AutoColors(Image img)
        {
            InitAutoEffects(img);
            Histogram[] hslHist = BuildHSLHistograms();
            int[] lut_l=ClipHistogram(hslHist[2],0.1);
            int[] lut_s=ClipHistogram(hslHist[1],0.01);
            for(int i=0;i<data.Length;i++){
                // The stored integers are turned back into fractions before FromHSL. Because
                // data[i] is an array element of struct type, the call changes the element itself,
                // not a copy.
                data[i].FromHSL(datahsl[i].H/512.0,
                    lut_s[datahsl[i].S]/256.0,
                    lut_l[datahsl[i].L]/256.0);
                
            }
            imgCurrent=ToBitmap();
            return imgCurrent;
        }

        struct DataLab
        {
            public double L,a,b;
        }

        /// <summary>
        /// Moves every pixel's a and b against the image's mean a and b, scaled by the pixel's
        /// lightness, then runs _AutoContrast with a 0.3 per cent clip on the result.
        /// </summary>
        public Bitmap AutoWhiteBalance(Image img)
        {
            InitAutoEffects(img);
            datalab = new DataLab[data.Length];
            double a=0,b=0;
            for(int i=0;i<data.Length;i++)
            {
                
                data[i].ToLab(out datalab[i].L,out datalab[i].a,out datalab[i].b);
                a+=datalab[i].a;
                b+=datalab[i].b;
            }
			
            double avga = a/data.Length;
            double avgb = b/data.Length;

            for(int i=0;i<data.Length;i++)
            {
                double aa,bb;
                // Brighter pixels are shifted more: with a mean a of 5, a pixel at L 50 gets aa =
                // -5*0.5*1.1 = -2.75.
                aa=-avga*(datalab[i].L/100.0)*1.1;
                bb=-avgb*(datalab[i].L/100.0)*1.1;
                data[i].FromLab(datalab[i].L,
                    datalab[i].a+aa,
                    datalab[i].b+bb);
            }
            return _AutoContrast(0.3);
        }

        /// <summary>
        /// Denoises along image structure. It presmooths the colours, builds and smooths a
        /// structure tensor, turns that into a diffusion tensor, then averages line integrals along
        /// it with Blur_anisotropic. Out-of-range arguments are replaced by fixed defaults, and
        /// null input returns null.
        /// </summary>
        public Image ImageDenoising(Image src,float amplitude,float sharpness,float anisotropy,float alpha,
            float sigma, float dl,float da,float gauss_prec,bool fast_approx)
        {
            if(src!=null)
            {
                if(amplitude<=0)
                    amplitude=20;
                if(sharpness<0)
                    sharpness=0.2f;
                if(anisotropy<0 || anisotropy>1)
                    anisotropy=0.9f;
                if(alpha<0)
                    alpha=0.1f;
                if(sigma<0)
                    sigma=1.5f;
                if(dl<=0)
                    dl=0.8f;
                if(da<=0)
                    da=30;
                if(gauss_prec<=0)
                    gauss_prec=2;

                float [] image = ImageToArray(src);
                if(image == null)return null;

                // Sharpness 0.2 gives power1 0.2 and power2 0.1. Anisotropy 0.9 then gives power =
                // 0.1/0.1000001, about 1. The 1.0000001 keeps the divisor above zero when
                // anisotropy is exactly 1.
                float power1 = (float)Math.Max(sharpness, 0.00001);
                float power2 = 0.5f*power1;
                float power = power2/(1.0000001f-anisotropy);
				
				
                // Presmoothing with alpha reduces noise before gradients are taken; the blurred
                // array replaces image and is also what gets filtered later.
                image =  blur(image, src.Width, src.Height, alpha, false);
				
                float [] G = get_structure_tensorXY(image, src.Width, src.Height);
                				
                // Smoothing the tensor with sigma spreads edge directions over neighbouring
                // pixels, so the walk follows steadier directions.
                if(sigma>0)
                    G = blur(G, src.Width, src.Height, sigma, false);
				
                // power2 becomes greycloopbody's power1 and power becomes its power2, so the
                // larger exponent falls on the gradient direction.
                for(int y=0;y<src.Height;y++)
                    greycloopbody(G, src.Width, y, power2, power);

				
                float [] f = Blur_anisotropic(image, src.Width, src.Height, G, amplitude, dl, da,
                    gauss_prec, fast_approx);
                return ArrayToImage(f, src.Width, src.Height);
            }
            return null;
        }

        public Bitmap SoftFocus(Image img, int radius, int strength, int brightness)
        {
            InitAutoEffects(img,PixelFormat.Format32bppArgb);
            byte[] output;
			
            // The blur reads imgCurrent, but the returned buffer is written only into blurred, so
            // imgCurrent still holds the sharp image for the blend below.
            Blur3(ref imgCurrent, radius,out output);
            Bitmap blurred=new Bitmap(imgCurrent.Width,imgCurrent.Height,PixelFormat.Format32bppArgb);
            // brightness is a percentage: 20 gives c = 1.2 applied to the blurred bytes, and -20
            // gives 0.8.
            ChangeBrightness(ref blurred,1.0+brightness/100f,output);
            // strength is a percentage of opacity for the blurred layer: 40 draws it at alpha 0.4
            // over imgCurrent, which is then returned.
            Blend(ref imgCurrent, blurred, strength/100f);
            return imgCurrent;
        }


        #endregion

        /// <summary>
        /// Holds what an effect writing to a separate buffer needs after the native call: the
        /// locked source, both addresses and strides, and the locked output bitmap.
        /// </summary>
        private class ProcessData
        {
            /// <summary>
            /// Locked source image whose bData PostprocessImage hands back to UnlockBits.
            /// </summary>
            public Image img;
            public BitmapData bData;
            public IntPtr hSrc;
            public IntPtr hDst;
            public uint inStride;
            public uint outStride;
            public GCHandle gcHandle;
            public uint BPP;
            /// <summary>
            /// Output bitmap and its lock data, set by PreprocessImage after the constructor;
            /// PostprocessImage unlocks dData and returns dst.
            /// </summary>
            public Bitmap dst;
            public BitmapData dData;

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
        }

        /// <summary>
        /// Lock state for the in-place path: hDst equals hSrc and outStride equals inStride, so
        /// bData is the only lock to release.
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

        /// <summary>
        /// One pixel as read by bitmaptodata: the three bytes of a 24-bit pixel in memory order,
        /// stored in fields R, G and B.
        /// </summary>
        private struct ColorEx
        {
            public byte R;
            public byte G;
            public byte B;

            public byte GetIntensity()
            {
                return (byte)((7471*B + 38470*G + 19595*R) >> 16);
            }

            public void ToHSL(out double H, out double S, out double L)
            {
                H=0;
                S=0;
                L=0;
                ImgEffects.rgbtohsl(R, G, B, out H, out S, out L);
            }

            public void ToHSL(out int H, out byte S, out byte L)
            {
                double h, s, l;
                ToHSL(out h, out s, out l);
                H=(int)(2.0*255.0*h);
                S=(byte)(255.0*s);
                L=(byte)(255.0*l);
            }

            private double Hue_2_RGB(double v1, double v2, double vH)
            {
                if (vH<0)
                    vH+=1.0;
                if (vH>1)
                    vH-=1.0;

                if ((6*vH)<(1))
                    return (v1+(v2-v1)*6*vH);
                if ((2*vH)<(1))
                    return (v2);
                if ((3*vH)<(2))
                    return (v1+(v2-v1)*((0.6666666666666666)-vH)*6);
                return (v1);
            }

            /// <summary>
            /// Writes the converted bytes straight into this struct's fields through ref, which is
            /// why it works on data[i] in place.
            /// </summary>
            public void FromHSL(double H, double S, double L)
            {
                ImgEffects.hsltorgb(ref R, ref G, ref B, H, S, L);
            }

            /// <summary>
            /// Passes the stored bytes in their field order to rgbtolab and returns L, a and b.
            /// </summary>
            public void ToLab(out double L, out double a, out double b)
            {
                L=0;
                a=0;
                b=0;
                ImgEffects.rgbtolab(R, G, B, out L, out a, out b);
            }

            /// <summary>
            /// Overwrites all three fields through out, clamped to the byte range by labtorgb.
            /// </summary>
            public void FromLab(double L, double a, double b)
            {
                ImgEffects.labtorgb(out R, out G, out B, L, a, b);
            }
        }

        /// <summary>
        /// The numeric values matter: GenerateColoredNoise casts the member to uint and passes it
        /// as the native mode.
        /// </summary>
        public enum EnumGenerateNoiseMode
        {
            Perlin = 0,
            Hugo = 1,
            Gaussian = 2,
            NegativeExponential = 3,
            Rayleigh = 4,
            Uniform = 5
        }

        private struct HSL
        {
            /// <summary>
            /// An int rather than a byte because hue is scaled by 2*255, which can go past a byte's
            /// 255.
            /// </summary>
            public int H;
            public byte S;
            public byte L;
        }

        private struct RGB
        {
            public byte R;
            public byte G;
            public byte B;
        }
    
    }

}
