// Stands in for EWSoftware PDI's integer properties (SEQUENCE); 0 when absent.
namespace EWSoftware.PDI.Properties
{
    public class IntegerProperty
    {
        public IntegerProperty(int value) { Value = value; }
        public int Value { get; set; }
    }
}
