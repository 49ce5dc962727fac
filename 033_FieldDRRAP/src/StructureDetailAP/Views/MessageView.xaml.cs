using System.Windows.Controls;
using FieldDRRAP.ViewModels;


namespace StructureDetailAP.Views
{
    /// <summary>
    /// Interaction logic for ErrorView.xaml
    /// </summary>
    public partial class MessageView : UserControl
    {
        /// <summary>
        /// Shows a single message string at the font size held by its MessageViewModel.
        /// </summary>
        public MessageView()
        {
            InitializeComponent();
        }
    }
}
