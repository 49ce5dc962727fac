using System.Reflection;
using System.Windows;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using Ninject;

namespace item.FenriVo.Wpf
{
    /// <summary>
    /// The tool's application: the app project's App derives from it and sets the kernel, through
    /// which Create builds the view models; Dispatcher hands GUI work to the application's thread.
    /// </summary>
    public class Application : System.Windows.Application
    {
        private static ResourceDictionary _helpResources;

        public Application()
        {
            Dispatcher = new GuiDispatcher(base.Dispatcher);
        }

        public static new IGuiDispatcher Dispatcher { get; private set; }

        public static IKernel Kernel { get; protected set; }

        /// <summary>
        /// The version (major.minor.build) and the revision of the application's assembly.
        /// </summary>
        public static string VersionString => AppVersion.ToString(3);

        public static string BuildString => AppVersion.Revision.ToString();

        private static System.Version AppVersion => (Assembly.GetEntryAssembly() ?? typeof(Application).Assembly).GetName().Version;

        public static T Create<T>() => Kernel.Get<T>();

        /// <summary>
        /// Puts the help documents of the language in the application's resources in place of the
        /// ones loaded before.
        /// </summary>
        public static void LoadHelpResources(string languageCode)
        {
            var resources = Current?.Resources;
            if (resources == null)
            {
                return;
            }
            if (_helpResources != null)
            {
                resources.MergedDictionaries.Remove(_helpResources);
            }
            _helpResources = TranslationEngine.LoadHelpResources(languageCode);
            resources.MergedDictionaries.Add(_helpResources);
        }

        /// <summary>
        /// Warns that the axis is about to move; Accept goes on.
        /// </summary>
        public static MessageResult ShowMovementWarning()
        {
            return new ErrorMessage("Title_Caution", "Warning_Movement")
            {
                Icon = MessageIcon.Warning,
                HasRetryButton = true,
                RetryKey = "Button_Cancel",
            }.RunOnce();
        }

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
