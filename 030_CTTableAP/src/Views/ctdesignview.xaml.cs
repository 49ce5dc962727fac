/*
 * Code-behind for a WPF UserControl whose layout lives in the paired XAML; the constructor only
 * loads that markup.
 */
using System.Windows;
using System.Windows.Controls;

namespace CTTableAP.Views
{
    /// <summary>
    /// ctdesignview.xaml 的互動邏輯
    /// </summary>
    public partial class CTDesignView : UserControl
    {
        public CTDesignView()
        {
            InitializeComponent();
        }
    }
}
