/*
 * Message text and font size for MessageView: 16 for the null-plan error, 12 for log lines.
 */
namespace StructureDetailAP.ViewModels
{
    public class MessageViewModel
    {
        public string ErrorMessage { get; set; }
        public int FontSize { get; set; }

        public MessageViewModel(string errorMessage, int fontSize)
        {
            ErrorMessage = errorMessage;
            FontSize = fontSize;
        }
    }
}
