/*
 * Code-behind that only loads the DRR display control's XAML layout.
 */
using System.Windows.Controls;

namespace FieldDRRAP.Views
{

    public partial class DRRDisplayView : UserControl
    {
        public DRRDisplayView()
        {
            InitializeComponent();
        }
    }
}
