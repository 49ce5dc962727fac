// Stands in for Ninject.Modules.NinjectModule: a module that declares its bindings in Load.
using Ninject.Syntax;

namespace Ninject.Modules
{
    public abstract class NinjectModule : INinjectModule
    {
        public IKernel Kernel { get; private set; }

        public void OnLoad(IKernel kernel)
        {
            Kernel = kernel;
            Load();
        }

        public abstract void Load();

        protected IBindingToSyntax<T> Bind<T>()
        {
            return new BindingBuilder<T>(((StandardKernel)Kernel).AddBinding(typeof(T)));
        }
    }
}
