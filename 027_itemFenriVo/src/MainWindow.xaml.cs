using System.Windows;

namespace item.FenriVo
{
    /// <summary>
    /// The tool's main window; it shows its DataContext.
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
        }
    }
}
