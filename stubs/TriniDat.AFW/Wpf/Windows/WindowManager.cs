// Stands in for TriniDat.AFW.Wpf.Windows.WindowManager: opens windows that show a view model through its data template.
using System;
using System.Windows;

namespace TriniDat.AFW.Wpf.Windows
{
    public static class WindowManager
    {
        public static event EventHandler<WindowEventArgs> WindowClosed;

        /// <summary>
        /// The application's main window.
        /// </summary>
        public static Window MainWindow => Application.Current?.MainWindow;

        public static Window ShowWindow(object viewModel, WindowPosition position)
        {
            var window = CreateWindow(viewModel);
            window.WindowStartupLocation = WindowStartupLocation.Manual;
            window.Left = position.Left;
            window.Top = position.Top;
            window.Width = position.Width;
            window.Height = position.Height;
            window.Show();
            return window;
        }

        public static Window ShowWindow(object viewModel, Size size)
        {
            var window = CreateWindow(viewModel);
            window.Width = size.Width;
            window.Height = size.Height;
            window.Show();
            return window;
        }

        /// <summary>
        /// Shows a dialog modally over the main window; the dialog closes its window through
        /// CloseRequested.
        /// </summary>
        public static void ShowDialog<T>(DialogModel<T> dialog) where T : class
        {
            var window = CreateWindow(dialog);
            window.SizeToContent = SizeToContent.WidthAndHeight;
            EventHandler close = (sender, e) => window.Close();
            dialog.CloseRequested += close;
            try
            {
                window.ShowDialog();
            }
            finally
            {
                dialog.CloseRequested -= close;
            }
        }

        private static Window CreateWindow(object viewModel)
        {
            var window = new Window { Content = viewModel, DataContext = viewModel };
            if (MainWindow != null && MainWindow.IsLoaded)
            {
                window.Owner = MainWindow;
                window.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            }
            window.Closed += (sender, e) => WindowClosed?.Invoke(null, new WindowEventArgs(viewModel));
            return window;
        }
    }
}
