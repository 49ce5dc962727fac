// Stands in for Winnovative's PdfHeaderOptions: the header height and the elements drawn in it.
using System.Collections.Generic;

namespace Winnovative
{
    public class PdfHeaderOptions
    {
        public float HeaderHeight { get; set; }

        public List<HtmlToPdfVariableElement> Elements { get; } = new List<HtmlToPdfVariableElement>();

        public void AddElement(HtmlToPdfVariableElement element) => Elements.Add(element);
    }
}
