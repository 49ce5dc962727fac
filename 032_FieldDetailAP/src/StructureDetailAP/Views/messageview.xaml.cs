/*
 * Message block; the pack element wraps each instance in a BlockUIContainer with a
 * MessageViewModel as DataContext.
 */
using System.Windows;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.API;
using StructureDetailAP.ViewModels;


namespace StructureDetailAP.Views
{
    /// <summary>
    /// Interaction logic for ErrorView.xaml
    /// </summary>
    public partial class MessageView : UserControl
    {
        public MessageView()
        {
            InitializeComponent();
        }
    }
}
