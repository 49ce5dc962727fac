// Stands in for Beam of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class Beam : ApiDataObject
    {
        public PlanSetup Plan { get; set; }

        public IEnumerable<ControlPoint> ControlPoints { get; set; }

        public ExternalBeamTreatmentUnit TreatmentUnit { get; set; }

        public string EnergyModeDisplayName { get; set; }

        public Technique Technique { get; set; }

        public IEnumerable<Wedge> Wedges { get; set; }

        public IEnumerable<Block> Blocks { get; set; }

        public IEnumerable<Bolus> Boluses { get; set; }

        public Image ReferenceImage { get; set; }

        public MetersetValue Meterset { get; set; }

        public MLCPlanType MLCPlanType { get; set; }

        public double SSD { get; set; }

        public VVector IsocenterPosition { get; set; }

        public int DoseRate { get; set; }

        public bool IsSetupField { get; set; }

        public GantryDirection GantryDirection { get; set; }

        public double WeightFactor { get; set; }

        public string ToleranceTableLabel { get; set; }

        public IEnumerable<BeamCalculationLog> CalculationLogs { get; set; }

        public Fluence OptimalFluence { get; set; }

        /// <summary>
        /// Outlines of structures in the beam's eye view, as the caller gives them.
        /// </summary>
        public IDictionary<Structure, Point[][]> StructureOutlines { get; set; }

        public Point[][] GetStructureOutlines(Structure structure, bool inBEV)
        {
            Point[][] outlines;
            return StructureOutlines != null && StructureOutlines.TryGetValue(structure, out outlines) ? outlines : new Point[0][];
        }

        public Fluence GetOptimalFluence()
        {
            return OptimalFluence;
        }

        // The stand-in's machines use the IEC 61217 scale, so angles are shown as stored.
        public double GantryAngleToUser(double value)
        {
            return value;
        }

        public double CollimatorAngleToUser(double value)
        {
            return value;
        }

        public double PatientSupportAngleToUser(double value)
        {
            return value;
        }

        /// <summary>
        /// Jaw positions in cm, e.g. "X1: -5.0 X2: 5.0 Y1: -5.0 Y2: 5.0".
        /// </summary>
        public string JawPositionsToUserString(VRect<double> jaws)
        {
            return string.Format(CultureInfo.InvariantCulture, "X1: {0:F1} X2: {1:F1} Y1: {2:F1} Y2: {3:F1}", jaws.X1 / 10, jaws.X2 / 10, jaws.Y1 / 10, jaws.Y2 / 10);
        }
    }
}
