using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// This asset gives the cumulative DVHs of the structures of a plan, for ToReport, ToFile and
    /// ToView.
    /// </summary>
    public class CalculateDvh : VisualScriptElement
    {
        /// <summary>
        /// "course\plan\structure" of each DVH produced here; a DVHData does not tell where it
        /// comes from.
        /// </summary>
        private static readonly ConditionalWeakTable<DVHData, string> sm_dvhDetails = new ConditionalWeakTable<DVHData, string>();

        /// <summary>
        /// Constructor used during design time.
        /// </summary>
        public CalculateDvh()
        {
            CategorizationTag = "Reporting";
        }

        /// <summary>
        /// Constructor used during run time.
        /// </summary>
        /// <param name="host"> Host that will be running this asset </param>
        public CalculateDvh(IVisualScriptElementRuntimeHost host)
        {
        }

        /// <summary>
        /// Absolute dose against relative volume for every structure of the plan that has a DVH.
        /// </summary>
        [ActionPackExecuteMethod]
        public IEnumerable<DVHData> Calculate(PlanSetup planSetup)
        {
            if (planSetup == null)
            {
                throw new ArgumentNullException("planSetup");
            }
            var dvhs = new List<DVHData>();
            if (planSetup.StructureSet == null || planSetup.StructureSet.Structures == null)
            {
                return dvhs;
            }
            var courseId = planSetup.Course != null ? planSetup.Course.Id : string.Empty;
            foreach (var structure in planSetup.StructureSet.Structures)
            {
                var dvh = planSetup.GetDVHCumulativeData(structure, DoseValuePresentation.Absolute, VolumePresentation.Relative, 0.1);
                if (dvh == null)
                {
                    continue;
                }
                sm_dvhDetails.Remove(dvh);
                sm_dvhDetails.Add(dvh, courseId + "\\" + planSetup.Id + "\\" + structure.Id);
                dvhs.Add(dvh);
            }
            return dvhs;
        }

        /// <summary>
        /// Returns "course\plan\structure" of a DVH from Calculate, or an empty string.
        /// </summary>
        public static string GetDvhDetails(DVHData dvh)
        {
            string details;
            return sm_dvhDetails.TryGetValue(dvh, out details) ? details : string.Empty;
        }

        /// <summary>
        /// Name for Scripting to be shown during design time
        /// </summary>
        public override string DisplayName { get { return "Calculate DVH"; } }
    }
}
