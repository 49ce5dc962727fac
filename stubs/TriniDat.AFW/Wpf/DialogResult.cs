// Stands in for TriniDat.AFW.Wpf.DialogResult: how a dialog was closed.
namespace TriniDat.AFW.Wpf
{
    public enum DialogResult
    {
        None,
        Yes,
        No,
    }
}
