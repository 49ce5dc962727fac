/*
 * Holds a message text and font size, set once by the constructor, for a message view to bind to.
 */
namespace StructureDetailAP.ViewModels
{
    public class MessageViewModel
    {
        public string ErrorMessage { get; set; }

        public int FontSize { get; set; }

        public MessageViewModel(string errorMessage, int fontSize)
        {
            this.ErrorMessage = errorMessage;
            this.FontSize = fontSize;
        }
    }
}
