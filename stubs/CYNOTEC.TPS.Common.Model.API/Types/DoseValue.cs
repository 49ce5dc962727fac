// Stands in for DoseValue of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.Types).
using System.Globalization;

namespace CYNOTEC.TPS.Common.Model.Types
{
    public struct DoseValue
    {
        public enum DoseUnit
        {
            Unknown,
            Gy,
            cGy,
            Percent
        }

        public DoseValue(double value, DoseUnit unit)
        {
            Dose = value;
            Unit = unit;
        }

        public double Dose { get; private set; }

        public DoseUnit Unit { get; private set; }

        public string UnitAsString
        {
            get { return Unit == DoseUnit.Percent ? "%" : Unit.ToString(); }
        }

        public string ValueAsString
        {
            get { return Dose.ToString("0.###", CultureInfo.InvariantCulture); }
        }

        public override string ToString()
        {
            return ValueAsString + " " + UnitAsString;
        }
    }
}
