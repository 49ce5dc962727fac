/*
 * A MenuItem that adds a bindable Title string property; no code here reads Title.
 */
using System.Windows;
using System.Windows.Controls;

namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// 区切り線
    /// </summary>
    public class TitleSeparator : MenuItem
    {
        /// <summary>
        /// Title プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty TitleProperty =
            DependencyProperty.Register(nameof(Title), typeof(string), typeof(TitleSeparator));

        /// <summary>
        /// タイトル
        /// </summary>
        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            // Going through the dependency property lets Title be bound, styled and used in
            // templates.
            set { SetValue(TitleProperty, value); }
        }
    }
}
