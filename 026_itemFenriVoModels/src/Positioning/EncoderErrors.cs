/// <summary>
/// The bits of the absolute encoder's status word.
/// </summary>
namespace item.FenriVo.Models.Positioning
{
    public enum EncoderErrors
    {
        NoEEPROMExists = 0,
        Timeout = 1,
        ConfigurationError = 2,
        InitializationError = 3,
        CommunicationError = 4,
        DataInITMNotCompatibleWithAbsoluteEncoder = 5,
    }
}
