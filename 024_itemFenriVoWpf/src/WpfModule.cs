/*
 * Registers WPF-layer services with Ninject: the GUI dispatcher maps to one existing object, and
 * the message model, options and motor settings each resolve to one shared instance per kernel.
 */
using item.FenriVo.Models;
using item.FenriVo.Services;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew;
using Ninject.Modules;

namespace item.FenriVo.Wpf
{
    public class WpfModule : NinjectModule
    {
        public override void Load()
        {
            // Application.Dispatcher is read once, when Load runs, and that same object is
            // returned on every resolve.
            Bind<IGuiDispatcher>()
                .ToConstant(Application.Dispatcher);

            Bind<MessageModel>()
                 .ToSelf()
                 .InSingletonScope();

            Bind<Options>()
                 .ToSelf()
                 .InSingletonScope();

            Bind<MotorSettings>()
                .ToSelf()
                .InSingletonScope();
        }
    }
}
