// Stands in for ITHit's LogLevel enumeration (WebDAV client logger).
namespace ITHit.WebDAV.Client.Logger
{
    public enum LogLevel
    {
        All, Debug, Info, Warn, Error, Fatal, Off
    }
}
