/* Stand-in for _ISource40.dll, the core of a commercial imaging library, with only the calls the
   program's jobs make through ImgSourceLib.ImgSource and CPrintPro's ResizeImage: file source and
   destination managers, file type detection, reading any format into a 24-bit buffer, JPEG
   writing, the output ICC profile, resizing, channel reordering and the colour adjustments.
   ImageMagick's MagickWand decodes, encodes, converts profiles, resizes and does gamma and
   brightness/contrast; the rest is plain C.
   Buffers the reader returns come from malloc (the wrapper frees them with Marshal.FreeHGlobal).
   The reader and writer use R,G,B order, which the wrapper swaps to and from GDI+'s B,G,R; the
   adjustments work in place on the caller's GDI+ rows. A .NET bool is an int here. */
#include <ctype.h>
#include <math.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "wandrows.h"

/* ImgSource.FileType */
enum { FT_ERROR, FT_BMP, FT_GIF, FT_JPG, FT_PNG, FT_PCX, FT_TIFF, FT_WMF, FT_EMF, FT_PAX, FT_PSD,
       FT_TLAENC, FT_TLA, FT_WBMP, FT_TGA, FT_PCDOVERVIEW, FT_PCD, FT_JP2, FT_J2K, FT_FPX, FT_PBM,
       FT_PGM, FT_PPM };

typedef struct { FILE *f; char *path; } Mgr;                  /* a source or destination */
typedef struct { double x, y; uint32_t units; } DPI;          /* ImgSource.IS4DPIStruct */

static int users;                                             /* Initialize calls not yet Exited */
static uint8_t *out_icc;                                      /* the output ICC profile */
static uint32_t out_icc_len;

EXPORT void _IS40_Initialize(const char *key)
{
    (void)key;
    MagickWandGenesis();
    __atomic_add_fetch(&users, 1, __ATOMIC_SEQ_CST);
}

EXPORT int32_t _IS40_SetOutputICCProfile(const uint8_t *profile, uint32_t len, uint32_t flags)
{
    (void)flags;
    free(out_icc);
    out_icc = NULL;
    out_icc_len = 0;
    if (!profile || !len)
        return 1;
    if (!(out_icc = malloc(len)))
        return 0;
    memcpy(out_icc, profile, len);
    out_icc_len = len;
    return 1;
}

/* Every finalizer calls this: once the last user has gone, the library's state is dropped. */
EXPORT void _IS40_Exit(void)
{
    int n = __atomic_load_n(&users, __ATOMIC_SEQ_CST);

    while (n > 0 && !__atomic_compare_exchange_n(&users, &n, n - 1, 0, __ATOMIC_SEQ_CST,
                                                 __ATOMIC_SEQ_CST))
        ;
    if (n == 1)
        _IS40_SetOutputICCProfile(NULL, 0, 0);
}

static Mgr *open_mgr(const char *path, const char *mode)
{
    FILE *f;
    Mgr *m;

    if (!path || !(f = fopen(path, mode)))
        return NULL;
    m = calloc(1, sizeof *m);
    m->f = f;
    m->path = strdup(path);
    return m;
}

EXPORT void *_IS40_OpenFileSource(const char *path) { return open_mgr(path, "rb"); }

EXPORT void *_IS40_OpenFileDest(const char *path, int32_t append)
{
    return open_mgr(path, append ? "ab" : "wb");
}

/* Closes a manager; returns its position, the bytes read or written */
static uint32_t close_mgr(Mgr *m)
{
    long pos;

    if (!m)
        return 0;
    pos = ftell(m->f);
    fclose(m->f);
    free(m->path);
    free(m);
    return pos < 0 ? 0 : (uint32_t)pos;
}

EXPORT uint32_t _IS40_CloseSource(void *h) { return close_mgr(h); }
EXPORT uint32_t _IS40_CloseDest(void *h) { return close_mgr(h); }

/* origin: ImgSource.OriginType (0 start, 1 current position, 2 end) */
EXPORT int32_t _IS40_Seek(void *h, int32_t offset, uint32_t origin)
{
    static const int whence[] = { SEEK_SET, SEEK_CUR, SEEK_END };
    Mgr *m = h;

    return m && origin < 3 && fseek(m->f, offset, whence[origin]) == 0;
}

/* The hook table the plug-ins take to reach the core's source managers */
static const struct {
    void *(*open_source)(const char *);
    uint32_t (*close_source)(void *);
    int32_t (*seek)(void *, int32_t, uint32_t);
} ext_hook = { _IS40_OpenFileSource, _IS40_CloseSource, _IS40_Seek };

EXPORT const void *_IS40_GetExtHook(uint32_t flags)
{
    (void)flags;
    return &ext_hook;
}

/* A WBMP multi-byte integer */
static int mb_int(const uint8_t *b, size_t n, size_t *off, uint32_t *v)
{
    *v = 0;
    while (*off < n) {
        uint8_t c = b[(*off)++];
        *v = (*v << 7) | (c & 0x7f);
        if (!(c & 0x80))
            return *v > 0;
    }
    return 0;
}

/* The file type of a header b (n bytes) of a file of size bytes */
static uint32_t guess_type(const uint8_t *b, size_t n, long size)
{
    size_t off = 2;
    uint32_t w, h;

    if (n >= 2 && b[0] == 'B' && b[1] == 'M') return FT_BMP;
    if (n >= 4 && !memcmp(b, "GIF8", 4)) return FT_GIF;
    if (n >= 3 && !memcmp(b, "\xff\xd8\xff", 3)) return FT_JPG;
    if (n >= 8 && !memcmp(b, "\x89PNG\r\n\x1a\n", 8)) return FT_PNG;
    if (n >= 4 && (!memcmp(b, "II*\0", 4) || !memcmp(b, "MM\0*", 4))) return FT_TIFF;
    if (n >= 4 && !memcmp(b, "8BPS", 4)) return FT_PSD;
    if (n >= 12 && !memcmp(b, "\0\0\0\x0cjP  \r\n\x87\n", 12)) return FT_JP2;
    if (n >= 4 && !memcmp(b, "\xff\x4f\xff\x51", 4)) return FT_J2K;
    if (n >= 8 && !memcmp(b, "\xd0\xcf\x11\xe0\xa1\xb1\x1a\xe1", 8)) return FT_FPX;
    if (n >= 4 && !memcmp(b, "\xd7\xcd\xc6\x9a", 4)) return FT_WMF;
    if (n >= 4 && (b[0] == 1 || b[0] == 2) && !memcmp(b + 1, "\0\x09\0", 3)) return FT_WMF;
    if (n >= 44 && !memcmp(b, "\1\0\0\0", 4) && !memcmp(b + 40, " EMF", 4)) return FT_EMF;
    if (n >= 3 && b[0] == 'P' && b[1] >= '1' && b[1] <= '6' && isspace(b[2]))
        return (b[1] - '1') % 3 == 0 ? FT_PBM : (b[1] - '1') % 3 == 1 ? FT_PGM : FT_PPM;
    if (n >= 7 && !memcmp(b, "PCD_OPA", 7)) return FT_PCDOVERVIEW;
    if (n >= 2055 && !memcmp(b + 2048, "PCD_IPI", 7)) return FT_PCD;
    if (n >= 128 && b[0] == 0x0a && b[1] <= 5 && b[2] == 1 && b[3] && b[3] <= 8 && !(b[3] & (b[3] - 1)))
        return FT_PCX;
    /* the formats without a signature: a WBMP header whose size matches the file's, or a TGA header
       with a known image type and depth */
    if (n >= 4 && !b[0] && !b[1] && mb_int(b, n, &off, &w) && mb_int(b, n, &off, &h)
        && (long long)off + (w + 7) / 8 * (long long)h == size)
        return FT_WBMP;
    if (n >= 18 && b[1] <= 1 && (b[2] & ~8) >= 1 && (b[2] & ~8) <= 3 && (b[12] | b[13])
        && (b[14] | b[15]) && (b[16] == 8 || b[16] == 15 || b[16] == 16 || b[16] == 24 || b[16] == 32))
        return FT_TGA;
    return FT_ERROR;
}

/* Reads the header from the current position, which it keeps */
EXPORT uint32_t _IS40_GuessFileType(void *h)
{
    Mgr *m = h;
    uint8_t b[2056];
    size_t n;
    long pos, size;

    if (!m)
        return FT_ERROR;
    pos = ftell(m->f);
    n = fread(b, 1, sizeof b, m->f);
    fseek(m->f, 0, SEEK_END);
    size = ftell(m->f) - pos;
    fseek(m->f, pos, SEEK_SET);
    return guess_type(b, n, size);
}

/* Reads the image from the current position into top-down rows padded to 4 bytes, R,G,B for
   uBitsPerPixel 24, R,G,B,A for 32 or gray for 8. An image with its own ICC profile is converted to
   the output profile when one is set. NULL when the file can't be read (PAX, TLA, FlashPix and EMF
   never can). */
EXPORT uint8_t *_IS40_ReadImage(void *h, uint32_t *pw, uint32_t *ph, uint32_t bits, uint32_t flags)
{
    Mgr *m = h;
    const char *map = bits == 8 ? "I" : bits == 24 ? "RGB" : bits == 32 ? "RGBA" : NULL;
    uint32_t type, w = 0, ht = 0, stride = 0;
    long pos, size;
    uint8_t *blob, *rows = NULL;
    const char *ext;
    char *name;
    size_t len;
    MagickWand *wand;
    MagickBooleanType ok;

    (void)flags;
    if (!m || !pw || !ph || !map)
        return NULL;
    type = _IS40_GuessFileType(m);
    if (type == FT_ERROR || type == FT_EMF || type == FT_PAX || type == FT_TLA || type == FT_TLAENC
        || type == FT_FPX)
        return NULL;
    pos = ftell(m->f);
    fseek(m->f, 0, SEEK_END);
    size = ftell(m->f) - pos;
    fseek(m->f, pos, SEEK_SET);
    if (size <= 0 || !(blob = malloc(size)))
        return NULL;
    if (fread(blob, 1, size, m->f) != (size_t)size) {
        free(blob);
        return NULL;
    }
    /* The file's extension tells ImageMagick the format where the signature doesn't (a camera RAW
       such as .nef is a TIFF inside); a TGA, WBMP or Photo CD is named so whatever its extension. */
    ext = strrchr(m->path, '.');
    if (!ext || strchr(ext, '/'))
        ext = "";
    name = malloc(strlen(ext) + 12);
    sprintf(name, "%simage%s", type == FT_TGA ? "TGA:" : type == FT_WBMP ? "WBMP:"
            : type == FT_PCD || type == FT_PCDOVERVIEW ? "PCD:" : "", ext);
    MagickWandGenesis();
    wand = NewMagickWand();
    MagickSetFilename(wand, name);
    ok = MagickReadImageBlob(wand, blob, size);
    free(name);
    free(blob);
    if (ok) {
        uint8_t *own = NULL;

        MagickResetIterator(wand);    /* the first frame; a PSD's merged image */
        if (type == FT_TGA)
            MagickAutoOrientImage(wand);    /* ImageMagick leaves a TGA's rows as stored */
        if (out_icc && (own = MagickGetImageProfile(wand, "icc", &len)) != NULL)
            MagickProfileImage(wand, "icc", out_icc, out_icc_len);
        MagickRelinquishMemory(own);
        MagickTransformImageColorspace(wand, sRGBColorspace);
        w = MagickGetImageWidth(wand);
        ht = MagickGetImageHeight(wand);
        stride = (w * (bits / 8) + 3) & ~3u;
        ok = w && ht && (rows = calloc(ht, stride)) != NULL;
    }
    if (!wand_out(wand, ok, rows, w, ht, stride, map)) {
        free(rows);
        return NULL;
    }
    *pw = w;
    *ph = ht;
    return rows;
}

/* Writes a JPEG of quality 1-100 at the destination's position, with the DPI given (units as in
   JFIF: 1 per inch, 2 per cm) and the output ICC profile when one is set; returns the bytes
   written. */
EXPORT uint32_t _IS40_WriteJPG(void *h, const uint8_t *img, uint32_t w, uint32_t ht, uint32_t bits,
                               uint32_t stride, uint32_t quality, const DPI *dpi, uint32_t flags)
{
    Mgr *m = h;
    const char *map = bits == 8 ? "I" : bits == 24 ? "RGB" : bits == 32 ? "RGBA" : NULL;
    MagickWand *wand;
    uint8_t *jpg = NULL;
    size_t len = 0;

    (void)flags;
    if (!m || !(wand = wand_in(img, w, ht, stride, map)))
        return 0;
    MagickSetImageFormat(wand, "JPEG");
    MagickSetImageCompressionQuality(wand, quality);
    if (dpi && dpi->x > 0 && dpi->y > 0) {
        MagickSetImageResolution(wand, dpi->x, dpi->y);
        MagickSetImageUnits(wand, dpi->units == 1 ? PixelsPerInchResolution
                            : dpi->units == 2 ? PixelsPerCentimeterResolution : UndefinedResolution);
    }
    if (out_icc)
        MagickSetImageProfile(wand, "icc", out_icc, out_icc_len);
    jpg = MagickGetImageBlob(wand, &len);
    if (!jpg || fwrite(jpg, 1, len, m->f) != len)
        len = 0;
    MagickRelinquishMemory(jpg);
    DestroyMagickWand(wand);
    return (uint32_t)len;
}

/* uMode: ImgSource.ResizeMode, each taken to the nearest ImageMagick filter */
EXPORT int32_t _IS40_ResizeImage(const uint8_t *in, uint32_t w, uint32_t h, uint32_t in_stride,
                                 uint8_t *out, uint32_t out_w, uint32_t out_h, uint32_t out_stride,
                                 uint32_t components, uint32_t mode, uint32_t flags)
{
    static const FilterTypes filter[] = {
        BoxFilter, TriangleFilter, HammingFilter, GaussianFilter, QuadraticFilter /* Bell */,
        SplineFilter /* B-spline */, CubicFilter, CatromFilter /* Cubic2 */, LanczosFilter,
        MitchellFilter, SincFilter, HermiteFilter, HanningFilter, CatromFilter,
        BoxFilter /* area average, fast */, BoxFilter /* area average */,
        TriangleFilter /* bilinear */, CatromFilter /* bicubic */, PointFilter /* nearest */ };
    const char *map = gdi_map(components);
    MagickWand *wand;

    (void)flags;
    if (mode >= sizeof filter / sizeof *filter || !out_w || !out_h
        || !(wand = wand_in(in, w, h, in_stride, map)))
        return 0;
    return wand_out(wand, MagickResizeImage(wand, out_w, out_h, filter[mode], 1.0), out, out_w,
                    out_h, out_stride, map);
}

/* Pixel channel c of the output is channel order[c] of the input; in place when out is NULL */
EXPORT int32_t _IS40_ReorderChannels(uint8_t *in, uint32_t w, uint32_t h, uint32_t bpp,
                                     uint32_t in_stride, uint8_t *out, uint32_t out_stride,
                                     const uint8_t *order, uint32_t n)
{
    uint32_t x, y, c;
    uint8_t px[16];

    if (!in || !order || n != bpp || bpp > sizeof px)
        return 0;
    for (c = 0; c < n; c++)
        if (order[c] >= bpp)
            return 0;
    if (!out) {
        out = in;
        out_stride = in_stride;
    }
    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++) {
            uint8_t *s = in + (size_t)y * in_stride + x * bpp, *d = out + (size_t)y * out_stride + x * bpp;
            memcpy(px, s, bpp);
            for (c = 0; c < n; c++)
                d[c] = px[order[c]];
        }
    return 1;
}

/* out = in ^ (1 / gamma) */
EXPORT int32_t _IS40_AdjustGamma(uint8_t *img, uint32_t w, uint32_t h, uint32_t bpp, uint32_t stride,
                                 double gamma, uint32_t flags)
{
    MagickWand *wand = wand_in(img, w, h, stride, gdi_map(bpp));

    (void)flags;
    return wand && wand_out(wand, MagickGammaImage(wand, gamma), img, w, h, stride, gdi_map(bpp));
}

/* brightness and contrast from -1 to 1 */
EXPORT int32_t _IS40_AdjustBrightnessContrast(uint8_t *img, uint32_t w, uint32_t h, uint32_t bpp,
                                              uint32_t stride, double brightness, double contrast,
                                              uint32_t flags)
{
    MagickWand *wand = wand_in(img, w, h, stride, gdi_map(bpp));

    (void)flags;
    return wand && wand_out(wand, MagickBrightnessContrastImage(wand, brightness * 100, contrast * 100),
                            img, w, h, stride, gdi_map(bpp));
}

/* luts: one 256-entry table per colour channel (NULL leaves it); a fourth channel, alpha, is kept.
   Flag 512 (16-bit tables) is not handled. */
EXPORT int32_t _IS40_ApplyLUTsToImage(uint8_t *img, uint32_t w, uint32_t h, uint32_t channels,
                                      uint32_t stride, const uint8_t *const *luts, uint32_t flags)
{
    uint32_t x, y, c;

    if (!img || !luts || !channels || (flags & 512))
        return 0;
    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++)
            for (c = 0; c < channels && c < 3; c++)
                if (luts[c]) {
                    uint8_t *v = img + (size_t)y * stride + x * channels + c;
                    *v = luts[c][*v];
                }
    return 1;
}

/* Brings the mean brightness of the B,G,R image to the middle of the low and high thresholds (0-255)
   through one gamma curve on all three channels. */
EXPORT int32_t _IS40_AutoBrightnessRGB(uint8_t *img, uint32_t w, uint32_t h, uint32_t stride,
                                       uint32_t low, uint32_t high, uint32_t mode)
{
    uint32_t x, y, i;
    double sum = 0, mean, target, g;
    uint8_t lut[256];

    (void)mode;
    if (!img || !w || !h)
        return 0;
    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++) {
            const uint8_t *p = img + (size_t)y * stride + x * 3;
            sum += 0.114 * p[0] + 0.587 * p[1] + 0.299 * p[2];
        }
    mean = fmin(fmax(sum / ((double)w * h), 1), 254);
    target = fmin(fmax((low + high) / 2.0, 1), 254);
    g = log(target / 255) / log(mean / 255);
    for (i = 0; i < 256; i++)
        lut[i] = (uint8_t)lround(255 * pow(i / 255.0, g));
    for (y = 0; y < h; y++)
        for (x = 0; x < w * 3; x++)
            img[(size_t)y * stride + x] = lut[img[(size_t)y * stride + x]];
    return 1;
}
