using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.SidebarItems
{
    /// <summary>
    /// Sidebar entry that shows the analog inputs of the controller.
    /// </summary>
    public class AnalogMonitor : SidebarItem
    {
        public AnalogMonitor(IServiceInterface service) : base(service.GetAnalogInput())
        {
            Title = new TranslatedString("Title_AnalogMonitor");
        }
    }
}
