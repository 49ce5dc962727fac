// Stands in for Patient of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
using System;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class Patient : ApiDataObject
    {
        public string FirstName { get; set; }

        public string LastName { get; set; }

        public DateTime? DateOfBirth { get; set; }
    }
}
