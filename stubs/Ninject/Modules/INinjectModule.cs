// Stands in for Ninject.Modules.INinjectModule: a set of bindings a kernel loads.
namespace Ninject.Modules
{
    public interface INinjectModule
    {
        void OnLoad(IKernel kernel);
    }
}
