/*
 * Holds the single full-screen popup host. The constructor stores the first instance in Instance
 * and throws on any later one. The border becomes visible when a visual child is added and
 * collapses when one is removed.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace item.FenriVo.Wpf.Controls
{
    public class PopupContainer : Border
    {
        #region Singletone

        public static PopupContainer Instance { get; private set; }

        public PopupContainer()
        {
            if (Instance != null)
                throw new InvalidOperationException();
            Instance = this;
        }

        #endregion

        protected override void OnVisualChildrenChanged(DependencyObject visualAdded, DependencyObject visualRemoved)
        {
            Visibility = visualAdded != null ? Visibility.Visible : Visibility.Collapsed;
        }
    }
}
