using System.Windows.Controls;

namespace EndFlowDocumentAP
{
    /// <summary>
    /// Interaction logic for EndFlowView.xaml
    /// </summary>
    public partial class EndFlowView : UserControl
    {
        public EndFlowView()
        {
            // Loads the XAML layout, an empty grid.
            InitializeComponent();
        }
    }
}
