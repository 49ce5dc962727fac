// Stands in for TriniDat.AFW.Wpf.ViewModel: a view model with command handlers and application resources.
using System.Windows;
using TriniDat.AFW.Shared;

namespace TriniDat.AFW.Wpf
{
    public abstract class ViewModel : WpfModel
    {
        protected ViewModel()
        {
            CommandHandler = new CommandHandler();
        }

        protected CommandHandler CommandHandler { get; private set; }

        /// <summary>
        /// Looks the key up in the running application's resources; without an application or
        /// resource it gives default(T).
        /// </summary>
        public static T GetResource<T>(object resourceKey)
        {
            var resource = Application.Current?.TryFindResource(resourceKey);
            return resource is T value ? value : default(T);
        }
    }
}
