// Stands in for TriniDat.AFW.Wpf.CommandHandler: binds routed commands to a view model's handlers.
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace TriniDat.AFW.Wpf
{
    public class CommandHandler
    {
        private readonly object _owner;

        /// <summary>
        /// The handlers run only for elements that show the owner (its view or an element inside it).
        /// </summary>
        public CommandHandler(object owner)
        {
            _owner = owner;
        }

        public void Register(ICommand command, Action execute)
        {
            Register(command, () => true, execute);
        }

        public void Register(ICommand command, Func<bool> canExecute, Action execute)
        {
            Register<object>(command, parameter => canExecute(), parameter => execute());
        }

        public void Register<T>(ICommand command, Action<T> execute)
        {
            Register(command, parameter => true, execute);
        }

        /// <summary>
        /// A routed command is bound for every window; it runs for an element inside the owner's
        /// view, and an element outside leaves it to the next handler (so two view models may
        /// handle one command, each for its own view). A command the resources don't hold (null)
        /// binds nothing.
        /// </summary>
        public void Register<T>(ICommand command, Func<T, bool> canExecute, Action<T> execute)
        {
            if (command == null)
                return;
            var binding = new CommandBinding(command,
                (sender, e) => execute(Convert<T>(e.Parameter)),
                (sender, e) =>
                {
                    if (ShowsOwner(e.OriginalSource as DependencyObject))
                        e.CanExecute = canExecute(Convert<T>(e.Parameter));
                });
            CommandManager.RegisterClassCommandBinding(typeof(Window), binding);
        }

        private bool ShowsOwner(DependencyObject element)
        {
            for (; element != null; element = (element is Visual ? VisualTreeHelper.GetParent(element) : null) ?? LogicalTreeHelper.GetParent(element))
            {
                if ((element as FrameworkElement)?.DataContext == _owner || (element as FrameworkContentElement)?.DataContext == _owner)
                    return true;
            }
            return false;
        }

        private static T Convert<T>(object parameter) => parameter is T value ? value : default(T);
    }
}
