// Stands in for TriniDat.AFW.Wpf.ViewModel: a view model with command handlers and application resources.
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using TriniDat.AFW.Shared;

namespace TriniDat.AFW.Wpf
{
    public abstract class ViewModel : WpfModel, IDisposable
    {
        protected ViewModel()
        {
            CommandHandler = new CommandHandler(this);
        }

        protected CommandHandler CommandHandler { get; private set; }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool isDisposing)
        {
        }

        /// <summary>
        /// Looks the key up in the running application's resources; without an application or
        /// resource it gives default(T). Without a key, the calling member's (or initialized
        /// field's) name is the key.
        /// </summary>
        public static T GetResource<T>([CallerMemberName] string resourceKey = null) => GetResource<T>((object)resourceKey);

        public static T GetResource<T>(object resourceKey)
        {
            var resource = Application.Current?.TryFindResource(resourceKey);
            return resource is T value ? value : default(T);
        }
    }
}
