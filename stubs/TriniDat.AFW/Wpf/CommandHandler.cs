// Stands in for TriniDat.AFW.Wpf.CommandHandler: binds routed commands to a view model's handlers.
using System;
using System.Windows;
using System.Windows.Input;

namespace TriniDat.AFW.Wpf
{
    public class CommandHandler
    {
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
        /// A routed command is bound for every window, so it runs from any element that raises it;
        /// a command the resources don't hold (null) binds nothing.
        /// </summary>
        public void Register<T>(ICommand command, Func<T, bool> canExecute, Action<T> execute)
        {
            if (command == null)
                return;
            var binding = new CommandBinding(command,
                (sender, e) => execute(Convert<T>(e.Parameter)),
                (sender, e) => e.CanExecute = canExecute(Convert<T>(e.Parameter)));
            CommandManager.RegisterClassCommandBinding(typeof(Window), binding);
        }

        private static T Convert<T>(object parameter) => parameter is T value ? value : default(T);
    }
}
