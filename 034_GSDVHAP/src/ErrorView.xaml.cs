/*
 * Hosts the error message; Execute binds an ErrorViewModel as its DataContext.
 */
using System.Windows.Controls;

namespace GS_DVHAP
{
    public partial class ErrorView : UserControl
    {
        public ErrorView()
        {
            InitializeComponent();
        }
    }
}
