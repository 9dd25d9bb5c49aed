/* Stand-in for _ISEffects40.dll, the effects part of a commercial imaging library, with only the
   calls the editor's effect panels make through ImgSourceLib.ImgEffects. Each works on the caller's
   GDI+ rows (B,G,R or B,G,R,A, with their row strides), in place or from pIn to pOut. ImageMagick's
   MagickWand does the filters it has as such (mean, median, maximum, minimum, negate, solarize,
   posterize, hue); the rest is plain C. Channel flags (ImgSourceLib.ChannelsEnum) pick the pixel's
   bytes by bit: bit 0 the first byte, up to bit 3 the fourth (alpha). A .NET bool is an int here. */
#include <math.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include "wandrows.h"

static int users;    /* Initialize calls not yet Exited */

EXPORT void _ISE40_Initialize(const char *key)
{
    (void)key;
    MagickWandGenesis();
    __atomic_add_fetch(&users, 1, __ATOMIC_SEQ_CST);
}

/* Every finalizer calls this; calls beyond the Initialize calls do nothing. */
EXPORT void _ISE40_Exit(void)
{
    int n = __atomic_load_n(&users, __ATOMIC_SEQ_CST);

    while (n > 0 && !__atomic_compare_exchange_n(&users, &n, n - 1, 0, __ATOMIC_SEQ_CST,
                                                 __ATOMIC_SEQ_CST))
        ;
}

static uint8_t clamp255(double v) { return v <= 0 ? 0 : v >= 255 ? 255 : (uint8_t)lround(v); }

/* Copies from in the channels that flags leave out */
static void keep_channels(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out, uint32_t bpp,
                          uint32_t in_stride, uint32_t out_stride, uint32_t flags)
{
    uint32_t x, y, c;

    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++)
            for (c = 0; c < bpp; c++)
                if (!(flags >> c & 1))
                    out[(size_t)y * out_stride + x * bpp + c] = in[(size_t)y * in_stride + x * bpp + c];
}

/* An ImageMagick statistic over a size x size window, from in to out */
static int statistic(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out, uint32_t bpp,
                     uint32_t in_stride, uint32_t out_stride, uint32_t size, uint32_t flags,
                     StatisticType type)
{
    MagickWand *wand;

    if (!size || !(wand = wand_in(in, w, h, in_stride, gdi_map(bpp)))
        || !wand_out(wand, MagickStatisticImage(wand, type, size, size), out, w, h, out_stride,
                     gdi_map(bpp)))
        return 0;
    keep_channels(in, w, h, out, bpp, in_stride, out_stride, flags);
    return 1;
}

/* The geometric ('g') or harmonic ('h') mean, or the midpoint ('m') of a size x size window */
static int window_filter(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out, uint32_t bpp,
                         uint32_t in_stride, uint32_t out_stride, uint32_t size, uint32_t flags, int kind)
{
    long x, y, i, j, lo = -((long)size - 1) / 2, hi = (long)size / 2;
    uint32_t c;

    if (!in || !out || !size)
        return 0;
    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++)
            for (c = 0; c < bpp; c++) {
                double acc = 0, mn = 255, mx = 0, v;
                long n = 0, zero = 0;
                for (j = y + lo; j <= y + hi; j++)
                    for (i = x + lo; i <= x + hi; i++) {
                        if (j < 0 || i < 0 || j >= h || i >= w)
                            continue;
                        v = in[(size_t)j * in_stride + i * bpp + c];
                        n++;
                        zero |= v == 0;
                        acc += kind == 'g' ? log(v > 0 ? v : 1) : kind == 'h' ? 1 / (v > 0 ? v : 1) : 0;
                        mn = fmin(mn, v);
                        mx = fmax(mx, v);
                    }
                v = kind == 'm' ? (mn + mx) / 2 : zero ? 0 : kind == 'g' ? exp(acc / n) : n / acc;
                out[(size_t)y * out_stride + x * bpp + c] = clamp255(v);
            }
    keep_channels(in, w, h, out, bpp, in_stride, out_stride, flags);
    return 1;
}

/* out = in + k * (box mean - in): k > 0 blurs, k < 0 sharpens */
static int mix_mean(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out, uint32_t bpp,
                    uint32_t in_stride, uint32_t out_stride, uint32_t size, double k, uint32_t flags)
{
    uint32_t x, y;

    if (!statistic(in, w, h, out, bpp, in_stride, out_stride, size, flags, MeanStatistic))
        return 0;
    for (y = 0; y < h; y++)
        for (x = 0; x < w * bpp; x++) {
            uint8_t *d = out + (size_t)y * out_stride + x;
            double s = in[(size_t)y * in_stride + x];
            *d = clamp255(s + k * (*d - s));
        }
    return 1;
}

EXPORT int32_t _ISE40_ArithmeticMeanFilter(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out,
                                           uint32_t bpp, uint32_t in_stride, uint32_t out_stride,
                                           uint32_t size, uint32_t flags)
{
    return statistic(in, w, h, out, bpp, in_stride, out_stride, size, flags, MeanStatistic);
}

EXPORT int32_t _ISE40_MedianFilterImage(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out,
                                        uint32_t bpp, uint32_t in_stride, uint32_t out_stride,
                                        uint32_t size, uint32_t flags)
{
    return statistic(in, w, h, out, bpp, in_stride, out_stride, size, flags, MedianStatistic);
}

EXPORT int32_t _ISE40_MaximumFilter(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out,
                                    uint32_t bpp, uint32_t in_stride, uint32_t out_stride,
                                    uint32_t size, uint32_t flags)
{
    return statistic(in, w, h, out, bpp, in_stride, out_stride, size, flags, MaximumStatistic);
}

EXPORT int32_t _ISE40_MinimumFilter(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out,
                                    uint32_t bpp, uint32_t in_stride, uint32_t out_stride,
                                    uint32_t size, uint32_t flags)
{
    return statistic(in, w, h, out, bpp, in_stride, out_stride, size, flags, MinimumStatistic);
}

EXPORT int32_t _ISE40_GeometricMeanFilter(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out,
                                          uint32_t bpp, uint32_t in_stride, uint32_t out_stride,
                                          uint32_t size, uint32_t flags)
{
    return window_filter(in, w, h, out, bpp, in_stride, out_stride, size, flags, 'g');
}

EXPORT int32_t _ISE40_HarmonicMeanFilter(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out,
                                         uint32_t bpp, uint32_t in_stride, uint32_t out_stride,
                                         uint32_t size, uint32_t flags)
{
    return window_filter(in, w, h, out, bpp, in_stride, out_stride, size, flags, 'h');
}

EXPORT int32_t _ISE40_MidpointFilter(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out,
                                     uint32_t bpp, uint32_t in_stride, uint32_t out_stride,
                                     uint32_t size, uint32_t flags)
{
    return window_filter(in, w, h, out, bpp, in_stride, out_stride, size, flags, 'm');
}

/* k, 0-1: how far each pixel moves to the mean of its size x size window */
EXPORT int32_t _ISE40_BlurImage(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out, uint32_t bpp,
                                uint32_t in_stride, uint32_t out_stride, uint32_t size, double k,
                                uint32_t flags)
{
    return mix_mean(in, w, h, out, bpp, in_stride, out_stride, size, k, flags);
}

/* k, 0-1: how far each pixel moves away from the mean of its size x size window */
EXPORT int32_t _ISE40_SharpenImage(const uint8_t *in, uint32_t w, uint32_t h, uint8_t *out,
                                   uint32_t bpp, uint32_t in_stride, uint32_t out_stride,
                                   uint32_t size, double k, uint32_t flags)
{
    return mix_mean(in, w, h, out, bpp, in_stride, out_stride, size, -k, flags);
}

/* Sharpens, by amount (0-1) of the difference from the 3 x 3 mean, only the colour channels whose
   3 x 3 variance exceeds threshold, so flat and noisy areas stay as they are; alpha is kept. */
EXPORT int32_t _ISE40_AdaptiveUnsharpMask(const uint8_t *in, uint32_t w, uint32_t h, uint32_t bpp,
                                          uint32_t in_stride, uint32_t out_stride, uint8_t *out,
                                          uint32_t threshold, double amount, uint32_t flags)
{
    long x, y, i, j;
    uint32_t c;

    (void)flags;
    if (!in || !out || !bpp)
        return 0;
    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++)
            for (c = 0; c < bpp; c++) {
                double s = 0, s2 = 0, v = in[(size_t)y * in_stride + x * bpp + c], mean;
                long n = 0;
                for (j = y - 1; j <= y + 1; j++)
                    for (i = x - 1; i <= x + 1; i++)
                        if (j >= 0 && i >= 0 && j < h && i < w) {
                            double u = in[(size_t)j * in_stride + i * bpp + c];
                            s += u;
                            s2 += u * u;
                            n++;
                        }
                mean = s / n;
                if (c < 3 && s2 / n - mean * mean > threshold)
                    v += amount * (v - mean);
                out[(size_t)y * out_stride + x * bpp + c] = clamp255(v);
            }
    return 1;
}

/* Adds noise of the given mean and variance to the channels flags pick; monochromatic: the same
   noise to every channel of a pixel */
EXPORT int32_t _ISE40_AddGaussianNoise(uint8_t *img, uint32_t w, uint32_t h, uint32_t bpp,
                                       uint32_t stride, double variance, double mean,
                                       int32_t monochromatic, uint32_t flags)
{
    static unsigned seed;
    uint32_t x, y, c;
    double sd = sqrt(fmax(variance, 0)), n = 0;

    if (!img)
        return 0;
    if (!seed)
        seed = (unsigned)time(NULL);
    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++)
            for (c = 0; c < bpp; c++) {
                uint8_t *v = img + (size_t)y * stride + x * bpp + c;
                if (c == 0 || !monochromatic) {    /* Box-Muller */
                    double u1 = (rand_r(&seed) + 1.0) / (RAND_MAX + 2.0), u2 = rand_r(&seed) / (RAND_MAX + 1.0);
                    n = mean + sd * sqrt(-2 * log(u1)) * cos(2 * M_PI * u2);
                }
                if (flags >> c & 1)
                    *v = clamp255(*v + n);
            }
    return 1;
}

/* Oil paint: each pixel takes the mean colour of the most frequent of maxDensity + 1 intensity
   levels within the brush (brushWidth wide) around it. */
EXPORT int32_t _ISE40_OilPaintRGB(const uint8_t *in, uint32_t w, uint32_t h, uint32_t in_stride,
                                  uint8_t *out, uint32_t out_stride, uint32_t brush,
                                  uint32_t max_density, uint32_t flags)
{
    long x, y, j, r = brush / 2, levels = (long)(max_density > 255 ? 255 : max_density) + 1;
    long count[256], sum[256][3];

    (void)flags;
    if (!in || !out)
        return 0;
    for (y = 0; y < h; y++) {
        memset(count, 0, sizeof count);
        memset(sum, 0, sizeof sum);
        /* the window slides along the row: a column enters on the right, one leaves on the left */
        for (x = -r; x < (long)w; x++) {
            long add = x + r, del = x - r - 1, best = 0, l;
            for (j = y - r; j <= y + r; j++) {
                if (j < 0 || j >= h)
                    continue;
                if (add < w) {
                    const uint8_t *p = in + (size_t)j * in_stride + add * 3;
                    l = (p[0] + p[1] + p[2]) * levels / 766;
                    count[l]++, sum[l][0] += p[0], sum[l][1] += p[1], sum[l][2] += p[2];
                }
                if (del >= 0) {
                    const uint8_t *p = in + (size_t)j * in_stride + del * 3;
                    l = (p[0] + p[1] + p[2]) * levels / 766;
                    count[l]--, sum[l][0] -= p[0], sum[l][1] -= p[1], sum[l][2] -= p[2];
                }
            }
            if (x < 0)
                continue;
            for (l = 1; l < levels; l++)
                if (count[l] > count[best])
                    best = l;
            for (j = 0; j < 3; j++)
                out[(size_t)y * out_stride + x * 3 + j] = (uint8_t)(sum[best][j] / count[best]);
        }
    }
    return 1;
}

/* The in-place effects, through a wand over the caller's rows */
#define IN_PLACE(img, w, h, bpp, stride, call)                                           \
    do {                                                                                 \
        MagickWand *wand = wand_in(img, w, h, stride, gdi_map(bpp));                     \
        return wand && wand_out(wand, call, img, w, h, stride, gdi_map(bpp));            \
    } while (0)

/* flags bit 0: keep alpha, as ImageMagick's negate does for every image */
EXPORT int32_t _ISE40_InvertImage(uint8_t *img, uint32_t w, uint32_t h, uint32_t bpp, uint32_t stride,
                                  uint32_t flags)
{
    (void)flags;
    IN_PLACE(img, w, h, bpp, stride, MagickNegateImage(wand, MagickFalse));
}

/* Inverts the values above the middle */
EXPORT int32_t _ISE40_SolarizeImage(uint8_t *img, uint32_t w, uint32_t h, uint32_t bpp,
                                    uint32_t stride, uint32_t flags)
{
    (void)flags;
    IN_PLACE(img, w, h, bpp, stride, MagickSolarizeImage(wand, QuantumRange / 2.0));
}

/* Four levels per channel */
EXPORT int32_t _ISE40_PosterizeRGB(uint8_t *img, uint32_t w, uint32_t h, uint32_t stride, uint32_t flags)
{
    (void)flags;
    IN_PLACE(img, w, h, 3, stride, MagickPosterizeImage(wand, 4, MagickFalse));
}

/* Turns the hue by tint degrees (-180 to 180) */
EXPORT int32_t _ISE40_AdjustTint(uint8_t *img, uint32_t w, uint32_t h, uint32_t bpp, uint32_t stride,
                                 int32_t tint, uint32_t flags)
{
    (void)flags;
    IN_PLACE(img, w, h, bpp, stride, MagickModulateImage(wand, 100, 100, 100 + tint / 1.8));
}
