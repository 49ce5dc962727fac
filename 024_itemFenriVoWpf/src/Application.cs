using item.FenriVo.Services;
using Ninject;

namespace item.FenriVo.Wpf
{
    /// <summary>
    /// The tool's application: the app project's App derives from it and sets the kernel, through
    /// which Create builds the view models; Dispatcher hands GUI work to the application's thread.
    /// </summary>
    public class Application : System.Windows.Application
    {
        public Application()
        {
            Dispatcher = new GuiDispatcher(base.Dispatcher);
        }

        public static new IGuiDispatcher Dispatcher { get; private set; }

        public static IKernel Kernel { get; protected set; }

        public static T Create<T>() => Kernel.Get<T>();

        private class GuiDispatcher : IGuiDispatcher
        {
            private readonly System.Windows.Threading.Dispatcher _dispatcher;

            public GuiDispatcher(System.Windows.Threading.Dispatcher dispatcher)
            {
                _dispatcher = dispatcher;
            }

            public void BeginInvoke(System.Action action) => _dispatcher.BeginInvoke(action);

            public void Invoke(System.Action action) => _dispatcher.Invoke(action);
        }
    }
}
