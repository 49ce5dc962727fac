using System.Windows;
using System.Windows.Controls;

namespace GS_DVHAP_Ext
{
    /// <summary>
    /// Interaction logic for ErrorView.xaml
    /// </summary>
    public partial class ErrorView : UserControl
    {
        /// <summary>
        /// Loads the XAML that binds ErrorMessage and FontSize from the DataContext, which the pack
        /// element sets to an ErrorViewModel.
        /// </summary>
        public ErrorView()
        {
            InitializeComponent();
        }
    }
}
