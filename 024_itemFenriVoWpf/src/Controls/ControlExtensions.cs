using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// Tree and command helpers of the controls.
    /// </summary>
    internal static class ControlExtensions
    {
        /// <summary>
        /// The nearest ancestor of type T, through the visual tree and, where an element has no
        /// visual parent (popup content), the logical tree.
        /// </summary>
        public static T GetParent<T>(this DependencyObject element) where T : DependencyObject
        {
            var current = Parent(element);
            while (current != null && !(current is T))
            {
                current = Parent(current);
            }
            return (T)current;
        }

        /// <summary>
        /// The element itself or its nearest ancestor of the given type, or null.
        /// </summary>
        public static DependencyObject GetVisual(this DependencyObject element, Type type)
        {
            var current = element;
            while (current != null && !(type?.IsInstanceOfType(current) ?? false))
            {
                current = Parent(current);
            }
            return current;
        }

        /// <summary>
        /// A routed command is asked on behalf of the target element.
        /// </summary>
        public static bool CanExecute(this ICommand command, object parameter, IInputElement target)
        {
            return command is RoutedCommand routed ? routed.CanExecute(parameter, target) : command.CanExecute(parameter);
        }

        public static void Execute(this ICommand command, object parameter, IInputElement target)
        {
            if (command is RoutedCommand routed)
                routed.Execute(parameter, target);
            else
                command.Execute(parameter);
        }

        private static DependencyObject Parent(DependencyObject element)
        {
            var parent = element is Visual || element is System.Windows.Media.Media3D.Visual3D ? VisualTreeHelper.GetParent(element) : null;
            return parent ?? LogicalTreeHelper.GetParent(element);
        }
    }
}
