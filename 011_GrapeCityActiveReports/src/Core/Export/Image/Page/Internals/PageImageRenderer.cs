/*
 * Rasterizes a single layout area into an in-memory image for renderers that need a bitmap of a
 * report item. Each call builds its own ImageGenerator whose stream provider returns one shared
 * MemoryStream for every page. OpenGenerator sets the output format and DPI, and ItemRenderer
 * draws the area. The stream is then rewound and returned inside an ImageInfo together with the
 * MIME type.
 */
using System.IO;
using GrapeCity.ActiveReports.Drawing.Core;
using GrapeCity.ActiveReports.Export.Image.Page;
using GrapeCity.ActiveReports.Extensibility.Layout;
using GrapeCity.ActiveReports.Extensibility.Rendering;
using GrapeCity.ActiveReports.Extensibility.Rendering.Components;
using GrapeCity.ActiveReports.Rendering.Export;
using GrapeCity.ActiveReports.PageReportModel;
using GrapeCity.ActiveReports.Rendering.Image;
using GrapeCity.ActiveReports.Rendering.Tools;

namespace GrapeCity.ActiveReports.Core.Export.Image.Page.Internals
{
	internal class PageImageRenderer : IImageRenderer
	{
		private readonly IFontsFactory _fonts;
		private readonly IRenderersFactory _factory;
		private readonly IImageConverterService _converterService;

		public PageImageRenderer(IFontsFactory fonts, IRenderersFactory renderersFactory, IImageConverterService converterService = null)
		{
			_fonts = fonts;
			_factory = renderersFactory;
			_converterService = converterService;
		}
		public ImageInfo Render(ILayoutArea area, string mimeType, System.Drawing.SizeF dpi)
		{
			return Render(area, mimeType, dpi, true, true, false);
		}

		/// <summary>
		/// Draws only the background. The defaults keep the background on and borders off, while
		/// content is switched off.
		/// </summary>
		public ImageInfo RenderBackground(ILayoutArea area, string mimeType, System.Drawing.SizeF dpi)
		{
			return Render(area, mimeType, dpi, false);
		}

		private ImageInfo Render(ILayoutArea area, string mimeType, System.Drawing.SizeF dpi,
			bool doContent = true, bool doBackground = true, bool doBorders = false)
		{
			var memoryStream = new MemoryStream();
			// Every page number maps to the same memory stream through MakeUndisposable. The
			// stream is read back after the generator is disposed.
			ImageGenerator rasterGenerator = ImageGenerator.Create(_ => memoryStream.MakeUndisposable(), _factory, _fonts, _converterService);
			// The using disposes the generator that OpenGenerator returns, which releases its
			// image manager after the area is drawn.
			using (OpenGenerator(mimeType, out mimeType, rasterGenerator, dpi))
				new ItemRenderer(area, rasterGenerator).Render(TargetDeviceKind.All, doContent, doBackground, doBorders);
			memoryStream.Seek(0, SeekOrigin.Begin);
			return new ImageInfo(memoryStream, mimeType);
		}

		private System.IDisposable OpenGenerator(string mimeType, out string realMime, ImageGenerator rasterGenerator,
			System.Drawing.SizeF dpi)
		{
			// An unrecognised MIME type maps to PNG and is reported as "image/png". For example,
			// "image/x-foo" yields Png with realMime "image/png". Other formats keep the caller's
			// string unchanged.
			ImageFormats format = GetFormat(mimeType);
			switch (format)
			{
				case ImageFormats.Png:
					realMime = "image/png";
					break;
				default:
					realMime = mimeType;
					break;
			}

			rasterGenerator.Format = format;
			rasterGenerator.DpiX = dpi.Width;
			rasterGenerator.DpiY = dpi.Height;
			return rasterGenerator;
		}

		private static ImageFormats GetFormat(string mimeType)
		{
			// Matching ignores case, so "IMAGE/JPEG" selects JPEG. A null mimeType throws
			// NullReferenceException here.
			switch (mimeType.ToLower())
			{
				case "image/gif":
					return ImageFormats.Gif;
				case "image/jpeg":
					return ImageFormats.Jpeg;
				case "image/bmp":
					return ImageFormats.Bmp;
				case "image/tiff":
					return ImageFormats.Tiff;
				case "image/png":
					return ImageFormats.Png;
				default:
					return ImageFormats.Png;
			}
		}
	}
}
