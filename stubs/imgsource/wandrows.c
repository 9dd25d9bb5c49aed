/* Helpers shared by the stand-ins for the native imaging DLLs _ISource40.dll (isource.c) and
   _ISEffects40.dll (iseffects.c): they carry a caller's pixel rows, with their row stride, into an
   ImageMagick wand and back. */
#include "wandrows.h"

const char *gdi_map(uint32_t bpp)
{
    return bpp == 1 ? "I" : bpp == 3 ? "BGR" : bpp == 4 ? "BGRA" : NULL;
}

MagickWand *wand_in(const uint8_t *p, uint32_t w, uint32_t h, uint32_t stride, const char *map)
{
    MagickWand *wand;
    PixelWand *back;
    uint32_t y;
    MagickBooleanType ok;

    if (!p || !map || !w || !h)
        return NULL;
    MagickWandGenesis();    /* does nothing once ImageMagick is up */
    wand = NewMagickWand();
    back = NewPixelWand();
    ok = MagickNewImage(wand, w, h, back);
    DestroyPixelWand(back);
    for (y = 0; ok && y < h; y++)
        ok = MagickImportImagePixels(wand, 0, y, w, 1, map, CharPixel, p + (size_t)y * stride);
    if (!ok)
        wand = DestroyMagickWand(wand);
    return wand;
}

int wand_out(MagickWand *wand, MagickBooleanType ok, uint8_t *p, uint32_t w, uint32_t h,
             uint32_t stride, const char *map)
{
    uint32_t y;

    if (!p)
        ok = MagickFalse;
    for (y = 0; ok && y < h; y++)
        ok = MagickExportImagePixels(wand, 0, y, w, 1, map, CharPixel, p + (size_t)y * stride);
    DestroyMagickWand(wand);
    return ok == MagickTrue;
}
