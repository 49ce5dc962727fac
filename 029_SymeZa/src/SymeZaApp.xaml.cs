using System.Windows;

namespace SymeZa
{
    /// <summary>
    /// The updater's main window; a silent start closes it as soon as it is shown.
    /// </summary>
    public partial class SymeZaApp : Window
    {
        public SymeZaApp(bool silent)
        {
            InitializeComponent();
            if (silent)
                Loaded += (sender, e) => Close();
        }

        private void CloseClick(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
