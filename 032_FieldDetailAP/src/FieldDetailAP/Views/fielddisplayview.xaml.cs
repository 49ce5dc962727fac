/*
 * Per-beam field block; the pack element sets its DataContext to
 * FieldDisplayViewModel.FieldDetails and wraps it in a BlockUIContainer, while InitializeComponent
 * loads the XAML layout.
 */
using System.Security.Policy;
using System.Windows;
using System.Windows.Controls;
using ImageTesting.Services;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;
using Image = System.Windows.Controls.Image;
using WpfImage = System.Windows.Controls.Image;

namespace FieldDetailAP.Views
{
    /// <summary>
    /// Interaction logic for FieldDisplayView.xaml
    /// </summary>
    public partial class FieldDisplayView : System.Windows.Controls.UserControl
    {
        public FieldDisplayView()
        {
            InitializeComponent();
        }
    }
}
