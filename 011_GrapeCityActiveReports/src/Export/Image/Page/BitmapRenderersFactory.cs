/*
 * Wraps a renderers factory so that image renderer requests are answered by a PageImageRenderer.
 * That renderer rasterizes items through ImageGenerator. Every other request, and any item the
 * inner factory has no graphics renderer for, goes to the inner factory. Null arguments fall back
 * to the shared renderers and fonts factories.
 */
using System.Collections.Concurrent;
using GrapeCity.ActiveReports.Core.Export.Image.Page.Internals;
using GrapeCity.ActiveReports.Drawing;
using GrapeCity.ActiveReports.Drawing.Core;
using GrapeCity.ActiveReports.Extensibility.Rendering;
using GrapeCity.ActiveReports.Extensibility.Rendering.Components;
using GrapeCity.ActiveReports.Rendering.Image;
using GrapeCity.ActiveReports.Rendering.Tools;

namespace GrapeCity.ActiveReports.Export.Image.Page
{
	public sealed class BitmapRenderersFactory : IRenderersFactory
	{
		private readonly IRenderersFactory _graphicsFactory;
		private readonly IImageRenderer _imageRenderer;

		public BitmapRenderersFactory(IFontsFactory fonts = null, IRenderersFactory graphicsFactory = null, IImageConverterService converterService = null)
		{
			_graphicsFactory = graphicsFactory ?? RenderersFactory.Instance;
			_imageRenderer = new PageImageRenderer(fonts ?? FontsFactory.Instance, _graphicsFactory, converterService);
		}
		public TRenderer GetRenderer<TRenderer>(IReportItem reportItem) 
			where TRenderer : class, IRenderer
		{
			// The rasterizing renderer is substituted only for items that have an
			// IGraphicsRenderer in the inner factory. Otherwise the inner factory's own
			// IImageRenderer, or null, is returned.
			if (typeof(TRenderer) == typeof(IImageRenderer) && _graphicsFactory.GetRenderer<IGraphicsRenderer>(reportItem) != null)
				return (TRenderer)(IRenderer)_imageRenderer;
			return _graphicsFactory.GetRenderer<TRenderer>(reportItem);
		}
	}
}
