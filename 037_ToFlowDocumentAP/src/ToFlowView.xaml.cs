using System.Windows.Controls;

namespace ToFlowDocumentAP
{
    /// <summary>
    /// Interaction logic for ToFlowView.xaml
    /// </summary>
    public partial class ToFlowView : UserControl
    {
        /// <summary>
        /// Settings panel whose DataContext is set to ToFlowDocumentViewModel by
        /// ToFlowDocumentDesignDetails.
        /// </summary>
        public ToFlowView()
        {
            InitializeComponent();
        }
    }
}
