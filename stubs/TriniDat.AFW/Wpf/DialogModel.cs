// Stands in for TriniDat.AFW.Wpf.DialogModel<T>: a view model shown as a modal dialog by the window manager.
using System;
using TriniDat.AFW.Wpf.Windows;

namespace TriniDat.AFW.Wpf
{
    public abstract class DialogModel<T> : ViewModel<T> where T : class
    {
        protected DialogModel(T model) : base(model)
        {
            InitializeCommandBindings();
        }

        /// <summary>
        /// Raised when the dialog asks its window to close.
        /// </summary>
        public event EventHandler CloseRequested;

        public DialogResult Result { get; protected set; }

        public bool HasRun { get; private set; }

        /// <summary>
        /// Shows the dialog modally and returns its result.
        /// </summary>
        public DialogResult Run()
        {
            Result = DialogResult.None;
            WindowManager.ShowDialog(this);
            OnDialogClosed();
            return Result;
        }

        /// <summary>
        /// Shows the dialog once; a dialog that has run already returns its result again.
        /// </summary>
        public DialogResult RunOnce()
        {
            if (!HasRun)
            {
                HasRun = true;
                Run();
            }
            return Result;
        }

        protected virtual void InitializeCommandBindings()
        {
        }

        protected virtual void OnDialogConfirmed()
        {
            Result = DialogResult.Yes;
            OnCloseRequested();
        }

        protected virtual void OnDialogClosed()
        {
        }

        protected void OnCloseRequested()
        {
            CloseRequested?.Invoke(this, EventArgs.Empty);
        }
    }
}
