using System.Windows.Controls;

namespace FieldDRRAP.Views
{
    /// <summary>
    /// Interaction logic for DRRDesignView.xaml
    /// </summary>
    public partial class DRRDesignView : UserControl
    {
        /// <summary>
        /// Panel for picking setup-only output and target display, bound to DRRViewModel.
        /// </summary>
        public DRRDesignView()
        {
            InitializeComponent();
        }
    }
}
