// Stands in for ControlPoint of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class ControlPoint
    {
        public Beam Beam { get; set; }

        public VRect<double> JawPositions { get; set; }

        public double CollimatorAngle { get; set; }

        public double GantryAngle { get; set; }

        public double PatientSupportAngle { get; set; }
    }
}
