/*
 * Defines bit-flag values for image channels, where each combined member is the sum of
 * single-channel bits.
 */
namespace ImgSourceLib
{
    /// <summary>
    /// One or more channels
    /// </summary>
    public enum ChannelsEnum
    {
        Red = 1,
        Green = 2,
        Blue = 4,
        alpha = 8,
        RG = Red + Green,
        RB = Red + Blue,
        BG = Green + Blue,
        RGB = Red + Green + Blue,
        All = RGB + alpha,
        /// <summary>
        /// Equals 9, the same bits as Red plus alpha.
        /// </summary>
        BitPerPixelIs16 = 8 + 1
    }
}
