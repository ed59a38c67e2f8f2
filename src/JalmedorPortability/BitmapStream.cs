using System;
using System.IO;
using System.Runtime.InteropServices;

namespace Jalmedor.Portability
{
	/// <summary>
	/// Builds an 8-bit grey BMP file in memory (256-entry grey palette) from a native block of
	/// width*height pixels stored top row first, so that System.Drawing.Bitmap can load it.
	/// </summary>
	public sealed class BitmapStream
	{
		private BitmapStream()
		{
		}

		public static Stream Get8BitBitmapStream(int i_Width, int i_Height, IntPtr i_Bits)
		{
			return Build(i_Width, i_Height, i_Bits, false);
		}

		/// <summary>The picture turned a quarter clockwise: the result is height wide and width high.</summary>
		public static Stream GetRotated8BitBitmapStream(int i_Width, int i_Height, IntPtr i_Bits)
		{
			return Build(i_Width, i_Height, i_Bits, true);
		}

		private static Stream Build(int i_Width, int i_Height, IntPtr i_Bits, bool i_Rotate)
		{
			byte[] Pixels = new byte[i_Width * i_Height];
			Marshal.Copy(i_Bits, Pixels, 0, Pixels.Length);
			int Width = i_Rotate ? i_Height : i_Width;
			int Height = i_Rotate ? i_Width : i_Height;
			int Stride = (Width + 3) & ~3;
			int BitsOffset = 14 + 40 + 256 * 4;

			MemoryStream Stream = new MemoryStream(BitsOffset + Stride * Height);
			BinaryWriter Writer = new BinaryWriter(Stream);
			Writer.Write((byte)'B');
			Writer.Write((byte)'M');
			Writer.Write(BitsOffset + Stride * Height);
			Writer.Write(0);
			Writer.Write(BitsOffset);
			Writer.Write(40);
			Writer.Write(Width);
			Writer.Write(Height);
			Writer.Write((short)1);
			Writer.Write((short)8);
			Writer.Write(0);
			Writer.Write(Stride * Height);
			Writer.Write(0);
			Writer.Write(0);
			Writer.Write(256);
			Writer.Write(0);
			for (int i = 0; i < 256; i++)
			{
				Writer.Write((byte)i);
				Writer.Write((byte)i);
				Writer.Write((byte)i);
				Writer.Write((byte)0);
			}
			// BMP rows run bottom-up; a rotated pixel (x, y) comes from source (y, i_Height-1-x).
			byte[] Row = new byte[Stride];
			for (int y = Height - 1; y >= 0; y--)
			{
				for (int x = 0; x < Width; x++)
				{
					Row[x] = i_Rotate ? Pixels[(i_Height - 1 - x) * i_Width + y] : Pixels[y * i_Width + x];
				}
				Writer.Write(Row);
			}
			Writer.Flush();
			Stream.Position = 0;
			return Stream;
		}
	}
}
