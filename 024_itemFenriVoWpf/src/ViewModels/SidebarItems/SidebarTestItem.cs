/*
 * Functional area with no model that only shows the title passed in.
 */
namespace item.FenriVo.Wpf.ViewModels.SidebarItems
{
    using item.FenriVo.Translation;

    public class SidebarTestItem : FunctionalArea
    {
        public SidebarTestItem(TranslatedString title) : base(null)
        {
            Title = title;
        }
    }
}
