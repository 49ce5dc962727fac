/*
 * Builds, once on first access, a shared positioning group holding a reference drive page and a
 * test drive page.
 */
using item.FenriVo.Translation;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas
{
    public static class PositioningGroup
    {
        public static FunctionalGroup PositioningParameters { get; private set; }
        
        static PositioningGroup()
        {
            PositioningParameters = new FunctionalGroup(
                new TranslatedString("Title_Positioning"),
                Application.Create<ReferenceDrive>(),
                Application.Create<TestDrive>());
        }
    }
}
