namespace Viewpoint
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The shell's IWebBrowser2 (like IWebBrowser beside IViewpointSrv2), as IScriptWindow.WebBrowser
    /// returns it. Nothing here calls its members, so none are declared.
    /// </summary>
    [ComImport, Guid("D30C1661-CDAF-11D0-8A3E-00C04FC9E26E"), TypeLibType((short)0x1050)]
    public interface IWebBrowser2
    {
    }
}
