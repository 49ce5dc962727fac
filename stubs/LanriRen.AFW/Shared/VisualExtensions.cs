// Stands in for LanriRen.AFW.Shared's visual-tree extensions: finds an element's nearest ancestor of a type.
using System.Windows;
using System.Windows.Media;

namespace LanriRen.AFW.Shared
{
    public static class VisualExtensions
    {
        public static T GetVisual<T>(this DependencyObject element) where T : DependencyObject
        {
            var current = element;
            while (current != null && !(current is T))
            {
                current = VisualTreeHelper.GetParent(current);
            }
            return (T)current;
        }
    }
}
