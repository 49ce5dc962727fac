// Stands in for the WSH shell object (CLSID 72C24DD5-D70A-438B-8A42-98424B88AFB8): creates shortcuts.
using System.Runtime.InteropServices;

namespace IWshRuntimeLibrary
{
    [Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8")]
    public class WshShell
    {
        public IWshShortcut CreateShortcut(string pathLink) => new WshShortcut(pathLink);
    }
}
