// Stands in for CDO's Configuration object: an ADO field collection, empty until fields are set.
using ADODB;

namespace CDO
{
    public class ConfigurationClass : Configuration
    {
        public Fields Fields { get; } = new FieldsClass();
    }
}
