/*
 * Static helpers between System.Drawing images and the native calls: bit-depth lookup from
 * PixelFormat, 4-byte stride rounding, conversion between ColorPalette and RGBQuad arrays, redraws
 * into 24bpp or 32bpp bitmaps, and disposal that ignores errors. ColorPalette has no public
 * constructor, so palettes of the right size are taken from a throwaway 1x1 indexed bitmap.
 */
using System;
using System.Drawing.Imaging;
using System.Drawing;

namespace ImgSourceLib
{
	internal class Utils
	{
		/// <summary>
		/// Converts the bitmap to 24 bits
		/// </summary>
		/// <param name="srcImg">Source image</param>
		/// <returns>Image converted to 24bits</returns>
		public static Image BitmapTo24Bits(Image srcImg)
		{
			// An image that is already 24bpp comes back as the same object, so the caller may get
			// its input back rather than a new bitmap.
			if (srcImg.PixelFormat !=	PixelFormat.Format24bppRgb)
			{
				Bitmap img = new Bitmap(srcImg.Width, srcImg.Height, PixelFormat.Format24bppRgb);
				Graphics g = Graphics.FromImage(img);
				g.DrawImage(srcImg, 0, 0);
                
				return img;
			}
			return srcImg;
		}

		#region -- Disposal
		/// <summary>
		/// A null image is ignored, and any exception from Dispose is swallowed.
		/// </summary>
		public static void DisposeImage(Image img)
		{
			if(img != null)
			{
				try
				{
					img.Dispose();
				}
				catch
				{}
			}		
		}
		#endregion

		public static Image ConvertTo24Bits(Image srcImg)
		{
			// Always allocates a new bitmap, even for a 24bpp source, unlike BitmapTo24Bits.
			Bitmap img = new Bitmap(srcImg.Width, srcImg.Height, PixelFormat.Format24bppRgb);
			Graphics g = Graphics.FromImage(img);
			g.DrawImage(srcImg, 0, 0);

			return img;
		}

		public static Image ConvertTo32Bits(Image srcImg)
		{
			// The target is 32bpp ARGB, so alpha in the source is kept as the image is drawn.
			Bitmap img = new Bitmap(srcImg.Width, srcImg.Height, PixelFormat.Format32bppArgb);
			Graphics g = Graphics.FromImage(img);
			g.DrawImage(srcImg, 0, 0);
			return img;
		}

		public static int GetImageBitsPP (Image img)
		{
			// Canonical counts as 32, and any format not listed falls through to 24.
			switch (img.PixelFormat)
			{
				case PixelFormat.Format1bppIndexed:
					return 1;
				case PixelFormat.Format4bppIndexed:
					return 4;
				case PixelFormat.Format8bppIndexed:
					return 8;
				case PixelFormat.Format16bppArgb1555:
				case PixelFormat.Format16bppRgb555:
				case PixelFormat.Format16bppRgb565:
				case PixelFormat.Format16bppGrayScale:
					return 16;
				case PixelFormat.Format24bppRgb:
					return 24;
				case PixelFormat.Format32bppArgb:
				case PixelFormat.Format32bppRgb:
				case PixelFormat.Format32bppPArgb:
				case PixelFormat.Canonical:
					return 32;
				case PixelFormat.Format48bppRgb:
					return 48;
				case PixelFormat.Format64bppArgb:
				case PixelFormat.Format64bppPArgb:
					return 64;
			}
			return (24);
		}

		/// <summary>
		/// Integer division: 48bpp gives 6 bytes, while 1bpp and 4bpp give 0.
		/// </summary>
		public static int GetImageBytesPP (Image img)
		{
			// Works for grayscale and RGBA
			return GetImageBitsPP (img) / 8;
		}

		public static int GetImageChannelsNr (Image img)
		{
			// Works for grayscale and RGBA
			int	nrChannels = GetImageBytesPP (img);
			// 48bpp gives 6 bytes and 3 channels, 64bpp gives 8 bytes and 4 channels; 24bpp stays
			// at 3.
			if (nrChannels > 4)	// 16-bits each
				nrChannels /= 2;
			return nrChannels;
		}

		/// <summary>
		/// For example, w = 30 gives (4 - 2) % 4 = 2 and a result of 32, and w = 32 gives (4 - 0) %
		/// 4 = 0 and stays 32.
		/// </summary>
		public static uint GetStride (uint w)
		{
			// Stride is 4 bytes-aligned
			return w + ((4-(w%4))%4);
		}

		static ColorPalette GetColorPalette (int nColors)
		{
			ColorPalette	pal;
			// Two or fewer colours give a 1bpp palette with 2 entries, 3 to 16 give 4bpp with 16,
			// and more than 16 give 8bpp with 256.
			PixelFormat		format = PixelFormat.Format1bppIndexed;

			if (nColors > 16)
				format = PixelFormat.Format8bppIndexed;
			else
			{
				if (nColors > 2)
					format = PixelFormat.Format4bppIndexed;
			}

			Bitmap	bmp = new Bitmap (1, 1, format);
			pal = bmp.Palette;
			// The palette is taken before the bitmap is disposed.
			bmp.Dispose ();

			return pal;
		}

		public static ColorPalette RGBQuadToPalette (RGBQuad[] RGBQuadPal)
		{
			// The readers pass 256-entry arrays, which always give an 8bpp palette of 256 entries.
			int				numColors = RGBQuadPal.GetLength(0);
			ColorPalette	pal = GetColorPalette (numColors);
			
			// Convert now ...
			for (int p=0;p<pal.Entries.GetLength(0) && p<numColors;p++){
				// Alpha is forced to 255 and the reserved byte is dropped; Entries returns the
				// palette's own array, so assigning into it changes pal.
				pal.Entries[p] = Color.FromArgb (255,
					RGBQuadPal[p].rgbRed, RGBQuadPal[p].rgbGreen, RGBQuadPal[p].rgbBlue);
			}
			return pal;
		}

		public static RGBQuad[] PaletteToRGBQuad (ColorPalette pal)
		{
			// An empty palette, as non-indexed images usually have, gives an empty array.
			int				n = pal.Entries.GetLength (0);
			RGBQuad[]	quad = new RGBQuad[n];

			for (int i=0;i<n;i++)
			{
				quad[i].rgbRed = pal.Entries[i].R;
				quad[i].rgbGreen = pal.Entries[i].G;
				quad[i].rgbBlue = pal.Entries[i].B;
				// Alpha goes into the reserved byte, which RGBQuadToPalette drops on the way back.
				quad[i].rgbReserverd = pal.Entries[i].A;
			}
			return quad;
		}

		/// <summary>
		/// Gives an 8-bit indexed image a gray palette: entry i is the gray level i.
		/// </summary>
		public static void SetGrayPalette (Image img)
		{
			// Image.Palette returns a copy, so the edited copy has to be assigned back below for
			// the change to take.
			ColorPalette	pal = img.Palette;

			// i doubles as the channel value, so this only works for palettes of at most 256
			// entries.
			for (int i=0;i<pal.Entries.GetLength(0);i++)
				pal.Entries[i] = Color.FromArgb (i, i, i);
			img.Palette = pal;
		}
		
	}
}
