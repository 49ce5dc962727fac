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

   
            // The object action, when set, receives the parameter as given; otherwise the
            // parameterless action is called. Each instance sets only one of them.
            if (_actionObject != null)
                _actionObject(parameter);
            else
                _action();
        }
    }
}
