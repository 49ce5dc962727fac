/*
 * Sidebar item that shows the service's actual-values model under the translated Title_IsValues
 * title.
 */
using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.SidebarItems
{
    public class ActualValues : SidebarItem
    {
        public ActualValues(IServiceInterface service) :
            base(service.GetActualValues())
        {
            Title = new TranslatedString("Title_IsValues");
        }
    }
}
