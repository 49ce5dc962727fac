namespace Viewpoint
{
    /// <summary>
    /// Browser event sink the caller hands to IScriptWindow.SetBrowserEventSink. Nothing here calls its
    /// members and its interface id is not known here, so it is a plain interface with no members.
    /// </summary>
    public interface IWebBrowserEvents2
    {
    }
}
