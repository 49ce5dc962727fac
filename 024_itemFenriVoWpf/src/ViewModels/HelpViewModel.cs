using System.Diagnostics;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf.ViewModels
{
    /// <summary>
    /// The help hint of the main window: it shows itself when a page is selected and opens the
    /// online help at a page's search key.
    /// </summary>
    public class HelpViewModel : WpfModel
    {
        private bool _isVisible;

        public bool IsVisible
        {
            get { return _isVisible; }
            set
            {
                _isVisible = value;
                OnPropertyChanged(() => IsVisible);
            }
        }

        public void StartAutoShowing()
        {
            IsVisible = true;
        }

        public void OpenOnlineHelp(string searchKey)
        {
            try
            {
                Process.Start(AppSettingsHelpUrl + System.Uri.EscapeDataString(searchKey ?? ""));
            }
            catch
            {
            }
        }

        private static string AppSettingsHelpUrl => Services.AppSettings.Get("OnlineHelpUrl") ?? "";
    }
}
