/*
 * Provides the GcBitmap-backed page surface that ImageGenerator uses when WIC bitmaps are
 * unsupported. Create builds a bitmap sized in pixels from ImageInfo2, licenses it and opens
 * aliased graphics on it. Drawing then goes through Graphics, and Save encodes the bitmap as GIF,
 * PNG, JPEG or BMP. Any other format throws ArgumentOutOfRangeException. Dispose releases only the
 * bitmap, so whoever draws must dispose the graphics, as ImageGenerator.NewPage does before
 * saving.
 */
using System;
using System.Drawing;
using System.IO;
using GrapeCity.ActiveReports.Export.Image.Page;
using GrapeCity.ActiveReports.Rendering.Tools;
using GrapeCity.Documents.Drawing;
using GrapeCity.Documents.Imaging;

namespace GrapeCity.ActiveReports.Core.Export.Image.Page.Internals
{
	internal class GcBitmapPage : IPageImage, IDisposable
	{
		public static IImage Load(Stream stream)
		{
			return GrapeCity.Documents.Drawing.Image.FromStream(stream, false, 0);
		}

		public static IPageImage Create(ImageInfo2 info)
		{
			// The third argument is true only when the background color is not transparent. The
			// resolution is stored from the DPI in ImageInfo2.
			var bmp = new GrapeCity.Documents.Imaging.GcBitmap(info.SizePx.Width, info.SizePx.Height, !info.BackgroundColor.IsTransparent(), info.DpiX, info.DpiY, false);
			bmp.ApplyLicenseKey(ImageGenerator.LicenseKey);
			var graphics = bmp.CreateGraphics(info.BackgroundColor);
			graphics.Renderer.Aliased = true;
	
			return new GcBitmapPage(bmp, graphics, info);
		}
		
		private readonly GrapeCity.Documents.Imaging.GcBitmap _bitmap;
		private readonly ImageInfo2 _info;
		private readonly GcBitmapGraphics _graphics;
		private GcBitmapPage(GrapeCity.Documents.Imaging.GcBitmap bitmap, GcBitmapGraphics graphics, ImageInfo2 info)
		{
			_bitmap = bitmap;
			_graphics = graphics;
			_info = info;
		}

		/// <summary>
		/// Only the bitmap is released here. The graphics object is disposed separately by the
		/// page's owner.
		/// </summary>
		public void Dispose()
		{
			_bitmap.Dispose();
		}

		public GcGraphics Graphics { get { return _graphics; } }

		public void Save(Stream outputStream, ImageFormats format)
		{
			switch (format)
			{
				case ImageFormats.Gif:
					_bitmap.SaveAsGif(outputStream);
					break;
				case ImageFormats.Png:
					_bitmap.SaveAsPng(outputStream);
					break;
				case ImageFormats.Jpeg:
					// The quality comes from ImageInfo2.JpegQuality, which ImageRendering
					// validates to the range 0 to 100.
					_bitmap.SaveAsJpeg(outputStream, null, _info.JpegQuality);
					break;
				case ImageFormats.Bmp:
					_bitmap.SaveAsBmp(outputStream);
					break;
				default:
					throw new ArgumentOutOfRangeException("format", format, "Unsupported image type");
			}
		}
	}
}
