/*
 * Exposes the public image export: settings, their validation and the choice of generator for the
 * requested format. Render checks its arguments, replaces null settings with defaults and
 * validates them. It then drives DocumentRenderer with a generator that writes each page to the
 * stream the provider returns for that page number. TIFF output goes to a TIFF page generator,
 * WIC-based when GcWicBitmap is supported. Every other format goes to ImageGenerator. The
 * generator is disposed even when rendering throws or is cancelled.
 */
using System;
using System.Drawing;
using System.IO;
using System.Threading;
using GrapeCity.ActiveReports.Core.Export.Image.Page.Internals;
using GrapeCity.ActiveReports.Drawing.Core;
using GrapeCity.ActiveReports.ImageRenderers.PageControl;
using GrapeCity.ActiveReports.Rendering.Export;
using GrapeCity.ActiveReports.rsProcessing.ObjectBuilder;
using GrapeCity.ActiveReports.Extensibility.Rendering;
using GrapeCity.ActiveReports.Extensibility.Rendering.Components;
using GrapeCity.ActiveReports.Rendering.Components;
using GrapeCity.ActiveReports.Rendering.Image;
using GrapeCity.ActiveReports.Rendering.Tools;
using GrapeCity.Documents.Imaging.Windows;

namespace GrapeCity.ActiveReports.Export.Image.Page
{
	/// <summary>
	/// Defaults produce transparent 96-DPI images for the Export target, with LZW compression for
	/// TIFF and quality 90 for JPEG.
	/// </summary>
	public sealed class ImageRenderingSettings
	{
		public ImageFormats OutputFormat { get; set; }

		public PageControllerSettings PageSettings { get; set; } = new PageControllerSettings();

		public WatermarkSettings Watermark { get; set; } = new WatermarkSettings();

		public Color BackgroundColor { get; set; } = Color.Transparent;

		public PageReportModel.TargetDeviceKind Target { get; set; } = PageReportModel.TargetDeviceKind.Export;

		public short DpiX { get; set; } = 96;

		public short DpiY { get; set; } = 96;

		public TiffCompressionType TiffCompression { get; set; } = TiffCompressionType.Lzw;

		public bool TiffDithering { get; set; }

		public int JpegQuality { get; set; } = 90;
	}

	public sealed class ImageRendering
	{
		private readonly IFontsFactory _fonts;
		private readonly IRenderersFactory _factory;
		private readonly IImageConverterService _converterService;
		public ImageRendering(IFontsFactory fonts = null, IRenderersFactory factory = null, IImageConverterService converterService = null)
		{
			_fonts = fonts ?? FontsFactory.Instance;
			_factory = factory ?? RenderersFactory.Instance;
			_converterService = converterService;
		}
		
		public void Render(IReport report, Func<int, Stream> streamProvider, ImageRenderingSettings settings)
		{
			Render(report, streamProvider, settings, CancellationToken.None);
		}

		public void Render(IReport report, Func<int, Stream> streamProvider, ImageRenderingSettings settings, CancellationToken cancel)
		{
			if (report == null)
				throw new ArgumentNullException("report");
			if (streamProvider == null)
				throw new ArgumentNullException("streamProvider");
			// Null settings mean all defaults, and they are validated like supplied ones before
			// any generator exists.
			var settingsToUse = settings ?? new ImageRenderingSettings();
			new Validator().ValidateAndTrow(settingsToUse);
			IGenerator generator = CreateGenerator(streamProvider, settingsToUse);
			try
			{
				// Output is paginated when the report is fixed-page, whatever
				// PageSettings.IsPaginated says.
				new DocumentRenderer(report, generator, cancel)
					.Render(settingsToUse.Target, report.IsFixedPage() || settingsToUse.PageSettings.IsPaginated, settingsToUse.PageSettings, settingsToUse.Watermark, report.EvaluationPosition);
			}
			finally
			{
				(generator as IDisposable)?.Dispose();
			}
		}

		private IGenerator CreateGenerator(Func<int, Stream> streamProvider, ImageRenderingSettings settings)
		{
			// Compression and dithering reach only the TIFF generators, and JpegQuality reaches
			// only ImageGenerator.
			switch (settings.OutputFormat)
			{
				case ImageFormats.Tiff:
					if (GcWicBitmap.IsSupported)
						return new WicTiffPageGenerator(streamProvider, _factory, _fonts, _converterService)
						{
							BackgroundColor = settings.BackgroundColor,
							DpiX = settings.DpiX,
							DpiY = settings.DpiY,
							Compression = settings.TiffCompression,
							Dithering = settings.TiffDithering
						};
					return new TiffPageGenerator(streamProvider, _factory, _fonts, _converterService)
					{
						BackgroundColor = settings.BackgroundColor,
						DpiX = settings.DpiX,
						DpiY = settings.DpiY,
						Compression = settings.TiffCompression,
						Dithering = settings.TiffDithering
					};
				default:
					var result = ImageGenerator.Create(streamProvider, _factory, _fonts, _converterService);
					result.BackgroundColor = settings.BackgroundColor;
					result.Format = settings.OutputFormat;
					result.DpiX = settings.DpiX;
					result.DpiY = settings.DpiY;
					result.JpegQuality = settings.JpegQuality;
					return result;
			}
		}
		/// <summary>
		/// Requires positive DPI on both axes, a non-negative start page and a JPEG quality from 0
		/// to 100 inclusive.
		/// </summary>
		private class Validator : ValidatorBase<ImageRenderingSettings>
		{
			public Validator()
			{
				RuleFor(settings => settings.DpiX).GreaterThan(0d, "'DpiX' must be greater than 0");
				RuleFor(settings => settings.DpiY).GreaterThan(0d, "'DpiY' must be greater than 0");
				RuleFor(settings => settings.PageSettings.StartPage).GreaterThanOrEqualTo(0d, "'PageSettings.StartPage' must be greater than or equal to 0");

				RuleFor(settings => settings.JpegQuality)
					.GreaterThanOrEqualTo(0d, "'JpegQuality' must be greater than or equal to 0")
					.LessThanOrEqualTo(100d, "'JpegQuality' must be less than or equal to 100");
			}
		}
	}
}
