// Stands in for BeamCalculationLog of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
using System.Collections.Generic;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class BeamCalculationLog
    {
        public string Category { get; set; }

        public IEnumerable<string> MessageLines { get; set; }
    }
}
