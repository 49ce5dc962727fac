using System.Windows;
using System.Windows.Controls;

namespace GS_DVHAP_Ext
{
    /// <summary>
    /// Interaction logic for GS_DVHView_Ext.xaml
    /// </summary>
    public partial class GS_DVHView_Ext : UserControl
    {
        /// <summary>
        /// Loads the XAML whose Image binds to DvhImage; the view model builds the image in its
        /// constructor, before this view is shown.
        /// </summary>
        public GS_DVHView_Ext()
        {
            InitializeComponent();
        }
    }
}
