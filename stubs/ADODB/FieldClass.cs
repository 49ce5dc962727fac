// Stands in for ADO's Field: a value that is set, and kept as UnderlyingValue once its collection is updated.
namespace ADODB
{
    public class FieldClass : Field
    {
        public object Value { get; set; }

        public object UnderlyingValue { get; internal set; }
    }
}
