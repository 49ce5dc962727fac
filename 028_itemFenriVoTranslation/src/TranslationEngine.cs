/*
 * Looks up UI strings for the current UI culture in the assembly's embedded resources and
 * announces culture switches. Initialize creates the single Engine that the other code reads.
 * SetCulture changes the UI culture and then raises CultureChanged. TranslateString falls back to
 * part of the key when no usable text exists.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Globalization;
using System.Threading;
using System.Windows;

namespace item.FenriVo.Translation {

  public class TranslationEngine {
    #region properties

    public event EventHandler CultureChanged;

    public CultureInfo CurrentCulture {
      get {
        return (Thread.CurrentThread.CurrentUICulture);
      }
      private set {
        Thread.CurrentThread.CurrentUICulture = value;
        // Setting the default as well makes threads started afterwards use the chosen culture.
        CultureInfo.DefaultThreadCurrentUICulture = value;
      }
    }

    private ResourceManager _TranslationProvider;
    private static ResourceDictionary _HelpResources;
    #endregion

    #region construtors
    private TranslationEngine() {
      _TranslationProvider = new ResourceManager("item.FenriVo.Translation.TextResources.Resources", Assembly.GetExecutingAssembly());
    }

    #endregion

    public void SetCulture(CultureInfo culture) {
      CurrentCulture = culture;
      // Raised only after the culture is set, so handlers that translate again read the new
      // culture.
      OnCultureChanged();
    }

    public string TranslateString(string key) {
      return (TranslateString(key, CurrentCulture));
    }

    public string TranslateString(string key, CultureInfo culture) {
      try {
        string translatedString = null;

        try {
          translatedString = _TranslationProvider.GetString(key, culture);
        } catch {
          //using key (defaultvalue) if can't find with culture in resources
        }
        if(string.IsNullOrWhiteSpace(translatedString)) {
          try {
            // With no usable text, e.g. key "Menu_File_Open" yields "Open", and a key without
            // underscores is returned whole.
            if(key.Contains('_')) {
              //returns the part of the key after the last underscore
              return key.Substring(key.LastIndexOf('_') + 1);
            }
          } catch(Exception  ) {
          }
          return key;
        }
        // Every "NoT:" occurrence is removed, e.g. "NoT:Hello" returns "Hello".
        if(translatedString.StartsWith("NoT:")) {
          translatedString = translatedString.Replace("NoT:", "");
        }
        // Resource text stores these escapes as two literal characters, and they are turned into a
        // real newline, carriage return and tab.
        return translatedString.Replace("\\n", "\n").Replace("\\r", "\r").Replace("\\t", "\t");
      } catch(Exception  ) {
        return key;
      }
    }

    private void OnCultureChanged() {
      CultureChanged?.Invoke(this, new EventArgs());
    }

    public static ResourceDictionary LoadHelpResources(string languageCode) {
      _HelpResources = new ResourceDictionary();
      // E.g. languageCode "de" loads HelpResources.de.xaml, which replaces any dictionary held in
      // the static field.
      _HelpResources.Source = new Uri("/item.FenriVo.Translation;component/HelpResources/HelpResources." + languageCode + ".xaml", UriKind.RelativeOrAbsolute);
      return _HelpResources;
    }

    #region static members
    public static TranslationEngine Engine {
      get;
      private set;
    }

    public static void Initialize() {
      Engine = new TranslationEngine();
    }
    #endregion
  }
}
