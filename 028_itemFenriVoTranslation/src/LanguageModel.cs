/*
 * Describes one selectable language: its culture, a display name built from the culture's native
 * name, and a flag image looked up by key in a shared flag resource dictionary.
 */
using System;
using System.Windows;
using System.Windows.Media;
using TriniDat.AFW.Shared;
using System.Globalization;

namespace item.FenriVo.Translation {
  public class LanguageModel : WpfModel {
    public CultureInfo Culture { get; private set; }
    public ImageSource Image { get; private set; }
    public String Name { get; private set; }

    private static ResourceDictionary FlagResources;

    public LanguageModel(string cultureCode, string imageSource) {
      this.Culture = new CultureInfo(cultureCode);
      var text = Culture.NativeName.ToCharArray();
      // Only the first character is raised, e.g. a native name of "español" becomes "Español".
      text[0] = Char.ToUpper(text[0]);
      this.Name = new String(text);
      // The static dictionary is rebuilt from the same source on every construction, before
      // GetResource reads it.
      FlagResources = new ResourceDictionary();
      FlagResources.Source = new Uri("/item.FenriVo.Translation;component/LanguageFlags/LanguageFlags.xaml", UriKind.RelativeOrAbsolute);
      this.Image = GetResource<ImageSource>(imageSource);
    }

    protected static R GetResource<R>(object resourceKey) {
      return (R)FlagResources[resourceKey];
    }
  }
}
