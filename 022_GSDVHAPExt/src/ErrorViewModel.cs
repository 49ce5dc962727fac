/*
 * Holds an error message and a font size, both set by the constructor, for display as the
 * DataContext of ErrorView when the DVH element cannot draw a plot.
 */
namespace GS_DVHAP_Ext
{
    public class ErrorViewModel
    {
        private string _errorMessage;
        private int _fontSize;

        public string ErrorMessage
        {
            get
            {
                return _errorMessage;
            }
            set
            {
                _errorMessage = value;
            }
        }

        public int FontSize
        {
            get
            {
                return _fontSize;
            }
            set
            {
                _fontSize = value;
            }
        }

        public ErrorViewModel(string errorMessage, int fontSize)
        {
            _errorMessage = errorMessage;
            _fontSize = fontSize;
        }
    }
}
