/*
 * Options view; FieldDetailDesignTimeDetails.View creates it once and binds it to the working flag
 * view model.
 */
using System.Windows;
using System.Windows.Controls;
using StructureDetailAP.ViewModels;

namespace FieldDetailAP.Views
{
    /// <summary>
    /// Interaction logic for FieldDetailDesignView.xaml
    /// </summary>
    public partial class FieldDetailDesignView : UserControl

    {
        public FieldDetailDesignView()
        {
            InitializeComponent();
        }
    }
}
