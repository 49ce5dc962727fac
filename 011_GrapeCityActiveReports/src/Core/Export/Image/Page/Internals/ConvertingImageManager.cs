/*
 * Loads report images for page rendering, first letting an optional converter service replace each
 * image. When a converter is set, a null result from it keeps the original image. The resulting
 * stream is then decoded by the load delegate passed in by the caller.
 */
using System;
using System.IO;
using GrapeCity.ActiveReports.Drawing.Core;
using GrapeCity.ActiveReports.Extensibility.Rendering;
using GrapeCity.ActiveReports.Rendering.Image;
using GrapeCity.Documents.Drawing;

namespace GrapeCity.ActiveReports.Core.Export.Image.Page.Internals
{
	internal sealed class ConvertingImageManager : ImageManager
	{
		private readonly Func<Stream, IImage> _load;
		private readonly IImageConverterService _converterService;

		public ConvertingImageManager(Func<Stream, IImage> load, IImageConverterService converterService = null)
			: base(converterService)
		{
			_load = load;
			_converterService = converterService;
		}

		protected override IImage LoadGcImage(ImageInfo image, string cacheId)
		{
			if (_converterService != null)
			{
				ImageInfo converted;
				if ((converted = _converterService.Convert(image)) == null)
					converted = image;
				image = converted;
			}
			return _load(image.Stream);
		}
	}
}
