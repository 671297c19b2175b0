// Stand-in for the fingerprint engine's extractor, which no registry serves. Written from the
// forms' calls: it loads a BMP as gray pixels and builds a template of ridge directions.
namespace Suprema
{
	using System;
	using System.Drawing;
	using System.IO;

	public enum UFE_MODE
	{
		UFE_MODE_SFR200,
		UFE_MODE_SFR300,
		UFE_MODE_SFR300v2,
		UFE_MODE_GENERAL
	}

	public enum UFE_STATUS
	{
		UFE_OK,
		UFE_ERR_FILE_NOT_FOUND,
		UFE_ERR_NOT_BITMAP,
		UFE_ERR_NO_FINGERPRINT
	}

	public class UFExtractor
	{
		// A gradient below this mean energy a pixel, or less aligned than this, is no ridge.
		private const double MIN_ENERGY = 100;
		private const double MIN_COHERENCE = 0.3;
		private const int MAX_GRID = 16;

		// The scanner mode, core detection and SIF are kept as set, but change nothing here.
		public UFE_MODE Mode { get; set; }
		public bool DetectCore { get; set; }
		public int TemplateSize { get; set; }
		public bool UseSIF { get; set; }

		public static UFE_STATUS LoadImageFromBMPFile(string fileName, out byte[] image, out int width, out int height)
		{
			image = null;
			width = height = 0;
			if (!File.Exists(fileName))
			{
				return UFE_STATUS.UFE_ERR_FILE_NOT_FOUND;
			}
			byte[] data = File.ReadAllBytes(fileName);
			if (data.Length < 2 || data[0] != 'B' || data[1] != 'M')
			{
				return UFE_STATUS.UFE_ERR_NOT_BITMAP;
			}
			try
			{
				using (Bitmap bitmap = new Bitmap(new MemoryStream(data)))
				{
					width = bitmap.Width;
					height = bitmap.Height;
					image = new byte[width * height];
					for (int y = 0; y < height; y++)
					{
						for (int x = 0; x < width; x++)
						{
							Color c = bitmap.GetPixel(x, y);
							image[y * width + x] = (byte)((c.R + c.G + c.B) / 3);
						}
					}
				}
			}
			catch (ArgumentException)
			{
				width = height = 0;
				return UFE_STATUS.UFE_ERR_NOT_BITMAP;
			}
			return UFE_STATUS.UFE_OK;
		}

		public static void GetErrorString(UFE_STATUS status, out string message)
		{
			switch (status)
			{
				case UFE_STATUS.UFE_OK:
					message = "OK";
					break;
				case UFE_STATUS.UFE_ERR_FILE_NOT_FOUND:
					message = "The image file is not found";
					break;
				case UFE_STATUS.UFE_ERR_NOT_BITMAP:
					message = "The file is not a bitmap image";
					break;
				case UFE_STATUS.UFE_ERR_NO_FINGERPRINT:
					message = "No fingerprint is found in the image";
					break;
				default:
					message = "Unknown error " + (int)status;
					break;
			}
		}

		/// <summary>
		/// Splits the image into a grid of at most 16 x 16 blocks, as many as TemplateSize holds, and
		/// writes the grid's side and then, for each block, its ridge direction in degrees plus one,
		/// or 0 where it holds no ridges. The resolution is not needed for that.
		/// </summary>
		public UFE_STATUS Extract(byte[] image, int width, int height, int resolution, byte[] template, out int templateSize, out int quality)
		{
			int grid = Math.Min(MAX_GRID, (int)Math.Sqrt(Math.Max(0, TemplateSize - 1)));
			int ridgeBlocks = 0;
			double coherenceSum = 0;

			templateSize = quality = 0;
			for (int block = 0; block < grid * grid; block++)
			{
				int x0 = block % grid * width / grid, x1 = (block % grid + 1) * width / grid;
				int y0 = block / grid * height / grid, y1 = (block / grid + 1) * height / grid;
				double gxx = 0, gyy = 0, gxy = 0;
				for (int y = Math.Max(y0, 1); y < Math.Min(y1, height - 1); y++)
				{
					for (int x = Math.Max(x0, 1); x < Math.Min(x1, width - 1); x++)
					{
						double gx = image[y * width + x + 1] - image[y * width + x - 1];
						double gy = image[(y + 1) * width + x] - image[(y - 1) * width + x];
						gxx += gx * gx;
						gyy += gy * gy;
						gxy += gx * gy;
					}
				}
				double energy = gxx + gyy;
				double coherence = energy > 0 ? Math.Sqrt((gxx - gyy) * (gxx - gyy) + 4 * gxy * gxy) / energy : 0;
				byte direction = 0;
				if (energy > MIN_ENERGY * (x1 - x0) * (y1 - y0) && coherence > MIN_COHERENCE)
				{
					// The ridges run across the mean gradient, a quarter turn from it.
					double degrees = (Math.Atan2(2 * gxy, gxx - gyy) * 90 / Math.PI + 90) % 180;
					direction = (byte)(Math.Round(degrees) % 180 + 1);
					ridgeBlocks++;
					coherenceSum += coherence;
				}
				template[1 + block] = direction;
			}
			if (ridgeBlocks == 0)
			{
				return UFE_STATUS.UFE_ERR_NO_FINGERPRINT;
			}
			template[0] = (byte)grid;
			templateSize = 1 + grid * grid;
			quality = (int)(100 * coherenceSum / (grid * grid));
			return UFE_STATUS.UFE_OK;
		}
	}
}
