// Stands in for CDO's Configuration: the settings of a message, held in ADO fields.
using ADODB;

namespace CDO
{
    public interface Configuration
    {
        Fields Fields { get; }
    }
}
