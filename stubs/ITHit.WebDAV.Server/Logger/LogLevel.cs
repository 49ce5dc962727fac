// Stands in for ITHit's LogLevel (WebDAV server logger); Error_ is the same level as Error.
namespace ITHit.WebDAV.Logger
{
    public enum LogLevel
    {
        All = 0, Debug = 1, Information = 2, Warning = 3, Error = 4, Error_ = 4, Off = 5
    }
}
