// Stands in for DVHPoint of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.Types): a plain holder of the data a caller sets.
namespace CYNOTEC.TPS.Common.Model.Types
{
    public struct DVHPoint
    {
        public DVHPoint(DoseValue dose, double volume, string volumeUnit)
        {
            DoseValue = dose;
            Volume = volume;
            VolumeUnit = volumeUnit;
        }

        public DoseValue DoseValue { get; private set; }

        public double Volume { get; private set; }

        public string VolumeUnit { get; private set; }
    }
}
