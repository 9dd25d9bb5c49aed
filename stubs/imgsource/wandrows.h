/* Helpers shared by the stand-ins for the native imaging DLLs _ISource40.dll (isource.c) and
   _ISEffects40.dll (iseffects.c): they carry a caller's pixel rows, with their row stride, into an
   ImageMagick wand and back. */
#ifndef WANDROWS_H
#define WANDROWS_H
#include <stdint.h>
#include <wand/MagickWand.h>

#define EXPORT __attribute__((visibility("default")))

/* The channel map of a pixel of bpp bytes as GDI+ keeps it in memory (B,G,R[,A]); NULL if none */
const char *gdi_map(uint32_t bpp);
/* A wand holding the w x h rows at p; NULL when there is nothing to take */
MagickWand *wand_in(const uint8_t *p, uint32_t w, uint32_t h, uint32_t stride, const char *map);
/* When ok, writes the wand's w x h pixels to the rows at p; destroys the wand; returns ok */
int wand_out(MagickWand *wand, MagickBooleanType ok, uint8_t *p, uint32_t w, uint32_t h,
             uint32_t stride, const char *map);
#endif
