// Stands in for ApiDataObject of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
namespace CYNOTEC.TPS.Common.Model.API
{
    public class ApiDataObject
    {
        public string Id { get; set; }

        public string Name { get; set; }

        public string Comment { get; set; }

        public override string ToString()
        {
            return Id;
        }
    }
}
