using System;
using System.Windows.Input;

namespace TextInputAPExt.Handlers
{
    /// <summary>
    /// ICommand that wraps either a parameterless action or an action taking an object. CanExecute
    /// is fixed at construction and CanExecuteChanged is never raised.
    /// </summary>
    public class CommandHandler : ICommand
    {
        private Action _action;
        private Action<object> _actionObject;
        private bool _canExecute;

        public event EventHandler CanExecuteChanged;

        public CommandHandler(Action action, bool canExecute)
        {
            _action = action;
            _canExecute = canExecute;
        }


        public CommandHandler(Action<object> action, bool canExecute)
        {
            _actionObject = action;
            _canExecute = canExecute;
        }


        public bool CanExecute(object parameter)
        {
            return _canExecute;
        }

        public void Execute(object parameter)
        {

   
            // A null parameter calls the parameterless action and a non-null one calls the object
            // action. Each instance sets only one of them, so the parameter must match the
            // constructor used.
            if (parameter == null)
                _action();
            else
                _actionObject(parameter);
        }
    }
}
