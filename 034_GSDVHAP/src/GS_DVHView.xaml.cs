using System.Windows.Controls;

namespace GS_DVHAP
{
    /// <summary>
    /// Interaction logic for GS_DVHView.xaml
    /// </summary>
    public partial class GS_DVHView : UserControl
    {
        /// <summary>
        /// Displays the view model's DvhImage scaled uniformly to fit the available space.
        /// </summary>
        public GS_DVHView()
        {
            InitializeComponent();
        }
    }
}
