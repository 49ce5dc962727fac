using System;
using System.Collections.Generic;
using System.Linq;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// This asset adds report tables or a summary table of DVH data as a new section to a report.
    /// </summary>
    public class ToReport : VisualScriptElement
    {
        #region Public properties and methods
        /// <summary>
        /// Constructor used during design time.
        /// </summary>
        public ToReport()
        {
            CategorizationTag = "Reporting";
        }

        /// <summary>
        /// Constructor used during run time.
        /// </summary>
        /// <param name="host"> Host that will be running this asset </param>
        public ToReport(IVisualScriptElementRuntimeHost host)
        {
        }

        /// <summary>
        /// Method that will be executed.
        /// </summary>
        /// <param name="data"> Input report to be given forward </param>
        /// <param name="tables"> List of tables </param>
        /// <returns> Report to be forwarded to next element </returns>
        [ActionPackExecuteMethod]
        public ReportData ExecuteForTables(ReportData data, List<ReportTable> tables)
        {
            ReportSection newSection = new ReportSection();
            foreach (var table in tables)
            {
                newSection.Items.Add(table);
            }
            data.ReportDocument.Sections.Add(newSection);
            return data;
        }

        /// <summary>
        /// Runs report action with DVH data input
        /// </summary>
        /// <param name="report">input report for the action</param>
        /// <param name="dvhs">dvhs related to given structures</param>
        /// <returns>returns modified report</returns>
        [ActionPackExecuteMethod]
        public ReportData Execute(ReportData report, IEnumerable<DVHData> dvhs)
        {
            // An empty or missing DVH input leaves the report unchanged and adds no empty section.
            if (dvhs == null || !dvhs.Any())
            {
                return report;
            }
                        
            ReportSection section = new ReportSection();
            section.Header = "DVH Information";
            ReportTable table = CreateTableForDvhs(dvhs);            
            section.Items.Add(table);
            report.ReportDocument.Sections.Add(section);
            return report;          
        }

        /// <summary>
        /// Creates a table where the input data is added into
        /// </summary>
        /// <param name="dvhs">dvhs related to given structures</param>
        /// <returns>returns the created table</returns>
        public static ReportTable CreateTableForDvhs(IEnumerable<DVHData> dvhs)
        {
            var table = new ReportTable
            {
                ColumnCount = 8,
                RowCount = dvhs.Count() + 1,                
                HasHeaderRow = true
            };          

            AddDvHsToTable(dvhs, table);

            return table;
        }
        #endregion

        #region Private methods
       
        /// <summary>
        /// Function that adds a header row to output table with correct units to given module parameters
        /// </summary>
        /// <param name="unitString">name of the unit used. We can parse this information from the dvh curve type</param>
        /// <param name="table">Output table in which the header row is added</param>
        private static void AddTableHeaderRow(string unitString, ReportTable table)
        {
            table.AppendCell(new ReportTableCell() { Text = "Structure" });
            table.AppendCell(new ReportTableCell() { Text = "Plan" });
            table.AppendCell(new ReportTableCell() { Text = "Course" });
            table.AppendCell(new ReportTableCell() { Text = "Volume [cm3]" });            
            table.AppendCell(new ReportTableCell() { Text = "Coverage" });
            // The dose unit in these headers comes from the first DVH only, so every row is
            // assumed to use that same unit.
            table.AppendCell(new ReportTableCell() { Text = "Min [" + unitString + "]" });
            table.AppendCell(new ReportTableCell() { Text = "Max [" + unitString + "]" });
            table.AppendCell(new ReportTableCell() { Text = "Mean [" + unitString + "]" });
        }

        /// <summary>
        /// Function that adds a DVH data to output table.
        /// </summary>
        /// <param name="dvhs">input dvhs to be added</param>
        /// <param name="table">Output table in which the parameters are added</param>
        private static void AddDvHsToTable(IEnumerable<DVHData> dvhs, ReportTable table)
        {
            // True means the header row is still to be written; it is written once, before the
            // first DVH.
            var headerRowAdded = true;
            foreach (var dvh in dvhs)
            {
                if (headerRowAdded)
                {
                    AddTableHeaderRow(dvh.MinDose.UnitAsString, table);
                    headerRowAdded = false;
                }

                var courseId = string.Empty;
                var planId = string.Empty;
                var structId = string.Empty;

                // The details string is expected to hold course, plan and structure separated by
                // backslashes; any other count of parts leaves all three cells empty.
                var idArr = CalculateDvh.GetDvhDetails(dvh).Split('\\');
                if (idArr.Length == 3)
                {
                    courseId = idArr[0];
                    planId = idArr[1];
                    structId = idArr[2];
                }

                table.AppendCell(new ReportTableCell() { Text = structId });
                table.AppendCell(new ReportTableCell() { Text = planId });
                table.AppendCell(new ReportTableCell() { Text = courseId });
                // These numbers are formatted with the current culture, unlike the invariant
                // formatting in CalculateDvhMetrics.
                table.AppendCell(new ReportTableCell() { Text = dvh.Volume.ToString("F1") });
                // Coverage values are fractions shown as percentages, for example 0.985 becomes
                // "98.5".
                table.AppendCell(new ReportTableCell() { Text = (dvh.Coverage * 100).ToString("F1") + " / " + (dvh.SamplingCoverage * 100).ToString("F1") });
                table.AppendCell(new ReportTableCell() { Text = dvh.MinDose.ValueAsString });
                table.AppendCell(new ReportTableCell() { Text = dvh.MaxDose.ValueAsString });
                table.AppendCell(new ReportTableCell() { Text = dvh.MeanDose.ValueAsString });
            }
        }
        #endregion

        #region Public annotations
        /// <summary>
        /// Name for Scripting to be shown during design time     
        /// </summary>
        public override string DisplayName { get { return "To Report"; } }

        #endregion       
    }
}
