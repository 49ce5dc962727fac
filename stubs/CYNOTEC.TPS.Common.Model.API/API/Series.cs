// Stands in for Series of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
using System.Collections.Generic;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class Series : ApiDataObject
    {
        public IEnumerable<Image> Images { get; set; }

        public SeriesModality Modality { get; set; }
    }
}
