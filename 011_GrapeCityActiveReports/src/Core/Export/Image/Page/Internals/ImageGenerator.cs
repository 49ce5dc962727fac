/*
 * Turns report pages into single-frame raster images, one output stream per page. Create picks
 * WIC-backed page images when GcWicBitmap is supported and GcBitmap pages otherwise. Each NewPage
 * call sizes a bitmap from the page's twip size and the current DPI, then hands back a canvas over
 * its graphics. Disposing that canvas opens the page's stream, disposes the graphics and encodes
 * the bitmap in Format. Format, colors, DPI and quality are public fields, so callers must set
 * them before pages are requested. Outline, link, toggle and sorting callbacks do nothing, and
 * interactivity is reported as none.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using GrapeCity.ActiveReports.Drawing;
using GrapeCity.ActiveReports.Drawing.Core;
using GrapeCity.ActiveReports.Export.Image.Page;
using GrapeCity.ActiveReports.Extensibility.Rendering;
using GrapeCity.ActiveReports.Extensibility.Rendering.Components;
using GrapeCity.ActiveReports.Rendering.Export;
using GrapeCity.ActiveReports.Rendering.Image;
using GrapeCity.Documents.Drawing;
using GrapeCity.Documents.Imaging.Windows;

namespace GrapeCity.ActiveReports.Core.Export.Image.Page.Internals
{
	/// <summary>
	/// A capability to save page images. Basically a factory for IDrawingCanvas for native graphics.
	/// </summary>
	internal class ImageGenerator : IGenerator, IDisposable
	{
		/// <summary>
		/// Applied to every GcBitmap in GcBitmapPage.Create.
		/// </summary>
		internal const string LicenseKey = "<license-key>";
		/// <summary>
		/// Divisor that converts page sizes in twips to inches before they are scaled by DPI.
		/// </summary>
		protected const float TwipsPerInch = 1440F;

		public ImageFormats Format = ImageFormats.Png;
		public Color BackgroundColor = Color.Transparent;

		public float DpiX = 96; //Same as GDI 
		public float DpiY = 96;

		public int JpegQuality;

		public static ImageGenerator Create(Func<int, Stream> pageStream, IRenderersFactory renderersFactory, IFontsFactory fonts, IImageConverterService converterService = null)
		{
			if (!GcWicBitmap.IsSupported)
				return new ImageGenerator(
					pageStream,
					renderersFactory,
					GcBitmapPage.Create,
					GcBitmapPage.Load,
					fonts,
					converterService
				);

			return new ImageGenerator(
				pageStream,
				renderersFactory,
				WicPageImage.Create,
				WicPageImage.Load,
				fonts,
				converterService
			);
		}

		private readonly Func<int, Stream> _streamProvider;
		private readonly Func<ImageInfo2, IPageImage> _createBitmapFn;
		private readonly Func<Stream, IImage> _load;
		private readonly IRenderersFactory _renderersFactory;
		private readonly IFontsFactory _fonts;
		private readonly IImageConverterService _converterService;
		/// <summary>
		/// Created in the constructor and replaced in Init, so canvases from NewPage use whichever
		/// manager was current when the page was created.
		/// </summary>
		private ImageManager _commonImages2;
		/// <summary>
		/// Stays null until IGenerator.Init runs, so MetricsProvider returns null before then.
		/// </summary>
		private ITextMetricsProvider _textMetricsProvider;

		private ImageGenerator(Func<int, Stream> streamProvider, IRenderersFactory renderersFactory,
			Func<ImageInfo2, IPageImage> createBitmapFn,
			Func<Stream, IImage> load, IFontsFactory fonts, IImageConverterService converterService = null)
		{
			_streamProvider = streamProvider;
			_createBitmapFn = createBitmapFn;
			_load = load;
			// A null factory falls back to the shared RenderersFactory instance.
			_renderersFactory = renderersFactory ?? GrapeCity.ActiveReports.Rendering.Tools.RenderersFactory.Instance;
			_fonts = fonts;
			_converterService = converterService;

			_commonImages2 = new ConvertingImageManager(load, converterService);
		}

		/// <summary>
		/// Clears the metrics provider and disposes the current image manager. The null check lets
		/// Dispose run twice without throwing.
		/// </summary>
		void IDisposable.Dispose()
		{
			_textMetricsProvider = null;
			if (_commonImages2 != null)
				_commonImages2.Dispose();
			_commonImages2 = null;
		}

		protected ImageManager Images { get { return _commonImages2; } }
		protected IFontsFactory Fonts { get { return _fonts; } }

		public IDrawingCanvas NewPage(int pageNumber, SizeF sizeTwips)
		{
			var bitmap = _createBitmapFn(new ImageInfo2
			{
				BackgroundColor = BackgroundColor,
				SizePx = new Size((int)(sizeTwips.Width * DpiX / TwipsPerInch), (int)(sizeTwips.Height * DpiY / TwipsPerInch)),
				DpiX = DpiX,
				DpiY = DpiY,
				JpegQuality = JpegQuality,
			});

			return new GraphicsCanvas(bitmap.Graphics, Images, Fonts, true)
			{
				OnDispose = () =>
				{
					using (var stream = _streamProvider(pageNumber))
					using (bitmap)
					{
						bitmap.Graphics.Dispose();
						bitmap.Save(stream, Format);
					}
				}
			};
		}

	 	/// <summary>
	 	/// Creates a fresh image manager and the text metrics provider for the report about to
	 	/// render.
	 	/// </summary>
	 	void IGenerator.Init(IReport report)
	 	{
			_commonImages2 = new ConvertingImageManager(_load, _converterService);
			_textMetricsProvider = new TextMetricsProvider(_fonts, true);
		}

		bool IGenerator.IsDelayedContentSupported => false;
		bool IGenerator.ProfessionalEdition => false;
		InteractivityType IGenerator.InteractivitySupport => InteractivityType.None;
		ITextMetricsProvider IGenerator.MetricsProvider => _textMetricsProvider;
		IRenderersFactory IGenerator.RenderersFactory => _renderersFactory;

		void IGenerator.StartOutline(string key, string parentKey, int targetPage, RectangleF targetArea, string name) { }

		void IGenerator.EndOutline(string key) { }

		void IGenerator.AddBookmark(string key , int sourcePage , RectangleF sourceArea , int targetPage , RectangleF targetArea) { }

		void IGenerator.BookmarkGoTo(string key, int sourcePage, RectangleF sourceArea) { }

		void IGenerator.UrlGoTo(string link, int sourcePage, RectangleF sourceArea) { }

		void IGenerator.DrillthroughGoTo(string reportName, IDictionary<string, object> parameters, int sourcePage, RectangleF sourceArea) { }

		void IGenerator.FinishLinks() { }
		void IGenerator.AddToggle(string key, int sourcePage, RectangleF sourceArea) { }
		void IGenerator.AddSorting(string key, int sourcePage, RectangleF sourceArea) { }
	}
}
