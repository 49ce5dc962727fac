// Stands in for Winnovative's HtmlToPdfVariableElement: an HTML block repeated in the header or footer of each page.
namespace Winnovative
{
    public class HtmlToPdfVariableElement
    {
        public HtmlToPdfVariableElement(string htmlString, string baseUrl)
        {
            HtmlString = htmlString;
            BaseUrl = baseUrl;
        }

        public string HtmlString { get; private set; }

        public string BaseUrl { get; private set; }

        public int HtmlViewerWidth { get; set; }

        public bool FitHeight { get; set; }
    }
}
