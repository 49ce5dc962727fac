using System.Windows;
using item.FenriVo.Interop;
using item.FenriVo.Translation;
using item.FenriVo.Wpf;
using Ninject;

namespace item.FenriVo
{
    /// <summary>
    /// Starts the tool: the translation engine, then the kernel with the view-model bindings
    /// (WpfModule) and the controller service (ServiceModule), then the main window showing the
    /// main view model (which hooks the window's Closing, so the window is the application's
    /// main window first).
    /// </summary>
    public partial class App
    {
        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);
            TranslationEngine.Initialize();
            Kernel = new StandardKernel(new WpfModule(), new ServiceModule());
            MainWindow = new MainWindow();
            MainWindow.DataContext = Create<MainViewModel>();
            MainWindow.Show();
        }

        protected override void OnExit(ExitEventArgs e)
        {
            Kernel?.Dispose();
            base.OnExit(e);
        }
    }
}
