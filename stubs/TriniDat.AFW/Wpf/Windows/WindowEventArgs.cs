// Stands in for TriniDat.AFW.Wpf.Windows.WindowEventArgs: the view model of a window that opened or closed.
using System;

namespace TriniDat.AFW.Wpf.Windows
{
    public class WindowEventArgs : EventArgs
    {
        public WindowEventArgs(object viewModel)
        {
            ViewModel = viewModel;
        }

        public object ViewModel { get; private set; }
    }
}
