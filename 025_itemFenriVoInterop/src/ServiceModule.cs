/*
 * Ninject module that binds IServiceInterface to ServiceInterface in singleton scope, so all
 * requests to one kernel share a single instance.
 */
using item.FenriVo.Services;
using Ninject.Modules;

namespace item.FenriVo.Interop
{
    public class ServiceModule : NinjectModule
    {
        public override void Load()
        {
            Bind<IServiceInterface>().To<ServiceInterface>().InSingletonScope();
        }
    }
}
