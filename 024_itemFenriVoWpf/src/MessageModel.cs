using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf
{
    /// <summary>
    /// The tool's shared message boxes (clearance warnings, controller locked), one per kernel.
    /// </summary>
    public class MessageModel : WpfModel
    {
    }
}
