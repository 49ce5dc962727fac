using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.SidebarItems
{
    /// <summary>
    /// Sidebar entry that shows the digital inputs of the controller.
    /// </summary>
    public class IOMonitor : SidebarItem
    {
        public IOMonitor(IServiceInterface service) : base(service.GetDigitalInput())
        {
            Title = new TranslatedString("Title_IOMonitor");
        }
    }
}
