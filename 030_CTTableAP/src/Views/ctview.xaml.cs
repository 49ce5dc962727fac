/*
 * WPF UserControl code-behind whose constructor just builds the elements declared in its paired
 * XAML file.
 */
using System.Windows;
using System.Windows.Controls;

namespace CTTableAP.Views
{
    /// <summary>
    /// ctview.xaml 的互動邏輯
    /// </summary>
    public partial class CTView : UserControl
    {
        public CTView()
        {
            InitializeComponent();
        }
    }
}
