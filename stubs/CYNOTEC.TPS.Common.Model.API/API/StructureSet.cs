// Stands in for StructureSet of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
using System.Collections.Generic;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class StructureSet : ApiDataObject
    {
        public IEnumerable<Structure> Structures { get; set; }

        public Image Image { get; set; }
    }
}
