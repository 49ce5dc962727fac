// Stands in for Winnovative's PdfFooterOptions: the footer height and the elements drawn in it.
using System.Collections.Generic;

namespace Winnovative
{
    public class PdfFooterOptions
    {
        public float FooterHeight { get; set; }

        public List<HtmlToPdfVariableElement> Elements { get; } = new List<HtmlToPdfVariableElement>();

        public void AddElement(HtmlToPdfVariableElement element) => Elements.Add(element);

        public List<LineElement> Lines { get; } = new List<LineElement>();

        public void AddElement(LineElement element) => Lines.Add(element);
    }
}
