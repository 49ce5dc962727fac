// Stands in for User of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
namespace CYNOTEC.TPS.Common.Model.API
{
    public class User : ApiDataObject
    {

    }
}
