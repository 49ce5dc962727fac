// Stands in for EWSoftware PDI's TransparencyProperty (TRANSP); opaque when absent.
namespace EWSoftware.PDI.Properties
{
    public class TransparencyProperty
    {
        public TransparencyProperty(bool isTransparent) { IsTransparent = isTransparent; }
        public bool IsTransparent { get; set; }
    }
}
