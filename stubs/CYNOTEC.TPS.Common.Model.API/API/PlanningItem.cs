// Stands in for PlanningItem of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
// The dose-volume queries read the cumulative DVH the caller set for the structure.
using System;
using System.Collections.Generic;
using System.Linq;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class PlanningItem : ApiDataObject
    {
        public Dose Dose { get; set; }

        public StructureSet StructureSet { get; set; }

        public IEnumerable<Structure> StructuresSelectedForDvh { get; set; } = Enumerable.Empty<Structure>();

        /// <summary>
        /// Cumulative DVH of each structure: absolute dose, volume in percent.
        /// </summary>
        public IDictionary<Structure, DVHData> CumulativeDvhs { get; } = new Dictionary<Structure, DVHData>();

        public DVHData GetDVHCumulativeData(Structure structure, DoseValuePresentation dosePresentation, VolumePresentation volumePresentation, double binWidth)
        {
            DVHData dvh;
            return CumulativeDvhs.TryGetValue(structure, out dvh) ? dvh : null;
        }

        /// <summary>
        /// Dose at which the curve falls to the volume, interpolated between the two curve points
        /// around it.
        /// </summary>
        public DoseValue GetDoseAtVolume(Structure structure, double volume, VolumePresentation volumePresentation, DoseValuePresentation requestedDosePresentation)
        {
            var curve = CumulativeDvhs[structure].CurveData;
            var percent = volumePresentation == VolumePresentation.AbsoluteCm3 ? volume * 100 / structure.Volume : volume;
            for (int i = 1; i < curve.Length; i++)
            {
                if (curve[i].Volume <= percent)
                {
                    var a = curve[i - 1];
                    var b = curve[i];
                    var t = a.Volume == b.Volume ? 0 : (a.Volume - percent) / (a.Volume - b.Volume);
                    return new DoseValue(a.DoseValue.Dose + t * (b.DoseValue.Dose - a.DoseValue.Dose), b.DoseValue.Unit);
                }
            }
            return new DoseValue(curve.Last().DoseValue.Dose, curve.Last().DoseValue.Unit);
        }

        /// <summary>
        /// Volume that gets at least the dose, interpolated between the two curve points around it.
        /// </summary>
        public double GetVolumeAtDose(Structure structure, DoseValue dose, VolumePresentation requestedVolumePresentation)
        {
            var curve = CumulativeDvhs[structure].CurveData;
            var percent = curve.Last().Volume;
            for (int i = 1; i < curve.Length; i++)
            {
                if (curve[i].DoseValue.Dose >= dose.Dose)
                {
                    var a = curve[i - 1];
                    var b = curve[i];
                    var t = (dose.Dose - a.DoseValue.Dose) / (b.DoseValue.Dose - a.DoseValue.Dose);
                    percent = a.Volume + t * (b.Volume - a.Volume);
                    break;
                }
            }
            return requestedVolumePresentation == VolumePresentation.AbsoluteCm3 ? percent * structure.Volume / 100 : percent;
        }
    }
}
