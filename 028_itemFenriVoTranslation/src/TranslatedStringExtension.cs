/*
 * Markup extension that turns a translation key into text in XAML. When it can reach a
 * FrameworkElement from the target, it keeps a TranslatedString for the key in that element's
 * resources and returns a one-way binding to its Text. Otherwise it returns the key translated
 * once in the current culture.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Markup;

namespace item.FenriVo.Translation {
  public class TranslatedStringExtension : MarkupExtension {
    [ConstructorArgument("key")]
    public string Key { get; private set; }

    public TranslatedStringExtension(string key) {
      this.Key = key;
    }

    public override object ProvideValue(IServiceProvider serviceProvider) {
      var target = (IProvideValueTarget)serviceProvider.GetService(typeof(IProvideValueTarget));
      // Inside templates the target is not yet a DependencyObject, so returning the extension
      // itself lets WPF apply it again later.
      if(!(target.TargetObject is DependencyObject)) {
        return (this);
      }
      var dependencyObject = (DependencyObject)target.TargetObject;

      // Climbs the logical tree to the nearest FrameworkElement, because the resource is stored in
      // that element's Resources dictionary.
      while(!(dependencyObject is FrameworkElement) && dependencyObject != null) {
        dependencyObject = LogicalTreeHelper.GetParent(dependencyObject);
      }
      var targetElement = dependencyObject as FrameworkElement;
      if(targetElement != null) {
        var resource = CreateRessource(targetElement);
        return new Binding("Text") { Source = resource, Mode = BindingMode.OneWay }.ProvideValue(serviceProvider);
      }
      return item.FenriVo.Translation.TranslationEngine.Engine.TranslateString(Key);
    }

    private TranslatedString CreateRessource(FrameworkElement target) {
      // Resources.Add throws if the same key is used twice on one element, so a key already
      // used there shares its string.
      var existing = target.Resources[Key + "TranslatedString"] as TranslatedString;
      if(existing != null) {
        return existing;
      }
      var translatedString = new TranslatedString(Key);
      // The resource key is the translation key plus a suffix, e.g. "Save" is stored as
      // "SaveTranslatedString".
      target.Resources.Add(Key + "TranslatedString", translatedString);
      return translatedString;
    }
  }
}
