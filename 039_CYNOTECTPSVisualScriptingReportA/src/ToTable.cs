/*
 * Turns an incoming object or collection into ReportTable objects, reading a design-time list of
 * property paths from each object. At design time, stored ToTableDetailsData is pushed into the
 * details view when the view is first created and pulled back each time Data is read. IncomingType
 * tells the view which root type its property paths start from. At run time, CreateTable formats
 * each configured property through PropertyPath.GetFormattedValue and builds either one table with
 * a row per object or a two-column property/value table. Each call that passes the null and
 * empty-property checks adds one to the host's ReportTableCount, which is capped at 25.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// A visual script element for adding tables to a report.
    /// </summary>
    public sealed class ToTable : VisualScriptElement, IDesignTimeDetails
    {
        #region Privates

        private ToTableDetailsData m_detailsData;
        private ToTableDetailsView m_view;
        /// <summary>
        /// Set only by the runtime constructor; its ReportTableCount is the shared counter that
        /// CreateTable checks and increments.
        /// </summary>
        private ScriptBase m_scriptBase;

        #endregion

        /// <summary>
        /// Root type for the view's property picker; it stays null until IncomingType is assigned.
        /// </summary>
        private Type m_incomingType;

        /// <summary>
        /// Constructs a new ToTable element for tooling.
        /// </summary>
        public ToTable()
        {
            CategorizationTag = "Reporting";
            m_detailsData = new ToTableDetailsData();
        }

        /// <summary>
        /// Constructs a new ToTable element for writing a object to a table.
        /// This constructor is for the Runtime use.
        /// </summary>
        public ToTable(IVisualScriptElementRuntimeHost host)
        {
            // A host that is not a ScriptBase makes this cast throw InvalidCastException.
            m_scriptBase = (ScriptBase)host;
            m_detailsData = new ToTableDetailsData();
        }

        #region IVisualScriptElement

        /// <summary>
        /// Returns a reference to the design time details object.
        /// </summary>
        public override IDesignTimeDetails DesignTimeDetails
        {
            get { return this; }
        }

        #endregion

        #region IVisualScriptElement properties

        /// <summary>
        /// Sets the name of the component to be visible in the ToolBox (the area where elements for VS can be selected.)
        /// </summary>
        public override string DisplayName
        {
            get { return "To Table"; }
        }

        public override bool RequiresDetailedView
        {
            get { return true; }
        }

        #endregion

        #region IDesignTimeDetails

        /// <summary>
        /// Does nothing here; view values reach m_detailsData only when Data is read, through
        /// GetDataFromView.
        /// </summary>
        public void SaveChanges()
        {
        }

        public void DiscardChanges()
        {
        }

        UserControl IDesignTimeDetails.View
        {
            get
            {
                // The view is built once, and stored details are copied into it only at that
                // point; later changes go through the Data setter.
                if (m_view == null)
                {
                    m_view = new ToTableDetailsView();
                    SetDataToView();
                }
                // Runs on every access, so a root type changed after the view was built still
                // reaches it.
                m_view.SetRootType(m_incomingType);
                return m_view;
            }
        }

        private void SetDataToView()
        {
            if (m_detailsData == null || m_view == null)
            {
                return;
            }

            m_view.SetPropertyList(m_detailsData.Rows);
            m_view.IsSingleTableSelected = m_detailsData.IsSingleTableSelected;
            m_view.CaptionMode = m_detailsData.CaptionMode;
            m_view.CustomCaptionText = m_detailsData.CaptionCustomText;
        }

        private void GetDataFromView()
        {
            if (m_detailsData == null || m_view == null)
            {
                return;
            }
            m_detailsData.IsSingleTableSelected = m_view.IsSingleTableSelected;
            m_detailsData.CaptionCustomText = m_view.CustomCaptionText;
            m_detailsData.CaptionMode = m_view.CaptionMode;
            
            // Refills the existing Rows list in place, so the list instance held by m_detailsData
            // stays the same.
            m_detailsData.Rows.Clear();
            foreach (var pathData in m_view.GetPropertyList())
            {
                m_detailsData.Rows.Add(pathData);
            }
        }

        object IDesignTimeDetails.Data
        {
            get
            {
                GetDataFromView();
                return m_detailsData;
            }
            set
            {
                // A value of any other type leaves m_detailsData null, and SetDataToView then
                // returns without touching the view.
                m_detailsData = value as ToTableDetailsData;
                SetDataToView();
            }
        }

        Type IDesignTimeDetails.DataType
        {
            get { return typeof(ToTableDetailsData); }
        }

        Type[] IDesignTimeDetails.IncomingType
        {
            get
            {
                // Before IncomingType is set, this returns a one-element array holding null.
                return new[] { m_incomingType };
            }
            set
            {
                // A null or empty array falls back to object, and only the first element of a
                // longer array is used.
                m_incomingType = typeof(object);
                if (value != null && value.Length > 0)
                {
                    m_incomingType = value[0];
                }
                if (m_view != null)
                {
                    m_view.SetRootType(m_incomingType);
                }
            }
        }

        /// <summary>
        /// Gets or sets the dose unit that is defined in the Eclipse Scripting API root script object.
        /// The unit can be modified by the user in the Script Editor user settings.
        /// </summary>
        public DoseValue.DoseUnit EclipseDoseUnit { get; set; }

        /// <summary>
        /// Returns true if the element content is ok.
        /// </summary>
        public bool IsContentValid
        {
            get { return true; }
        }

        #endregion

        /// <summary>
        /// Adds a single value or a list of values as a table(s) to the report.
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        [ActionPackExecuteMethod]
        public List<ReportTable> CreateTable(object input)
        {                       
            var rt = new List<ReportTable>(); // return value

            if (input == null)
            {
                return rt;
            }

            var properties = m_detailsData.Rows;

            if (!properties.Any())
            {
                return rt;
            }

            // The limit is checked before incrementing, so with 24 tables already counted this
            // call succeeds and raises the count to 25, and the next call throws.
            if (m_scriptBase.ReportTableCount >= 25)
            {
                throw new System.ApplicationException("Maximum number of tables exceeded (" + 25 + ")");
            }

            m_scriptBase.ReportTableCount += 1;

            var inputObjectList = new List<object>();
            // Any IEnumerable is expanded into its elements, so a string input becomes one object
            // per character.
            var isEnumerable = typeof(IEnumerable).IsAssignableFrom(input.GetType());
            if (isEnumerable)
            {
                inputObjectList.AddRange(((IEnumerable)input).Cast<object>());
            }
            else
            {
                inputObjectList.Add(input);
            }

            // By this point the count has already been incremented, so an empty collection still
            // uses up one of the 25 tables.
            if (!inputObjectList.Any())
            {
                return rt;
            }

            // Collections always give one multi-column table; a single object gives one as well
            // when IsSingleTableSelected is set, and otherwise gets the two-column layout.
            if (isEnumerable || m_detailsData.IsSingleTableSelected)
            {
                return new List<ReportTable>{CreateSingleMultiColumnTable(inputObjectList, properties)};
            }
            return CreateMultipleTwoColumnTables(inputObjectList, properties);
        }


        private List<ReportTable> CreateMultipleTwoColumnTables(IEnumerable<object> inputObjectList, IEnumerable<PropertyPathWithDisplayName> properties)
        {
            var returnValue = new List<ReportTable>();

            foreach (var obj in inputObjectList)
            {
                // With 3 properties the table is 4 rows by 2 columns: a Property/Value header plus
                // one row per property, 8 cells in all. More than 998 properties makes the
                // RowCount setter throw.
                var table = new ReportTable { ColumnCount = 2, RowCount = properties.Count() + 1 }; // +1 for header row
                table.Caption = "Properties";
                table.HasHeaderRow = true;
                table.AppendCell(new ReportTableCell { Text = "Property" });
                table.AppendCell(new ReportTableCell { Text = "Value" });

                if (m_detailsData.CaptionMode == CaptionModeEnum.Custom)
                {
                    table.Caption = m_detailsData.CaptionCustomText;
                }
                else if (m_detailsData.CaptionMode == CaptionModeEnum.CalculationResultId)
                {
                    // Only ApiDataObject inputs get their Id as caption; other objects keep
                    // "Properties".
                    if (obj is CYNOTEC.TPS.Common.Model.API.ApiDataObject)
                    {
                        var dataObject = obj as CYNOTEC.TPS.Common.Model.API.ApiDataObject;
                        table.Caption = dataObject.Id;
                    }
                }
                // The table is added before it is filled; because it is a reference, the cells
                // appended below still appear in the returned list.
                returnValue.Add(table);

                foreach (var p in properties)
                {
                    var fv = p.PropertyPath.GetFormattedValue(obj);
                    // A unit such as "Gy" is shown as "Name [Gy]" in the label cell; an empty unit
                    // adds nothing.
                    var unit = string.IsNullOrEmpty(fv.Unit) ? string.Empty : " [" + fv.Unit + "]";
                    table.AppendCell(new ReportTableCell { Text = (p.DisplayName + unit) });
                    table.AppendCell(new ReportTableCell { Text = fv.Value });
                }
            }
            return returnValue;
        }

        private ReportTable CreateSingleMultiColumnTable(IEnumerable<object> inputObjectList, IEnumerable<PropertyPathWithDisplayName> properties)
        {
            // With 2 properties and 3 objects this gives 3 columns (row number plus properties)
            // and 4 rows, so 12 cells. More than 98 properties or 998 objects makes a setter
            // throw.
            var table = new ReportTable
                            {
                                ColumnCount = properties.Count() + 1,
                                RowCount = inputObjectList.Count() + 1 // plus one for header - row
                            };
            table.Caption = "Properties";
            // CalculationResultId mode has no effect here; only Custom replaces the default
            // caption.
            if (m_detailsData.CaptionMode == CaptionModeEnum.Custom)
            {
                table.Caption = m_detailsData.CaptionCustomText;
            }
            table.HasHeaderRow = true;

            table.AppendCell(new ReportTableCell { Text = "#" });
            foreach (var t in properties)
            {
                var cell = new ReportTableCell();
                cell.Text = t.DisplayName;
                table.AppendCell(cell);
            }

            var i = 0;
            // Taken after the header cells are appended; the row's indexer reads the first
            // ColumnCount cells lazily, so it returns the header cell objects themselves.
            var firstRowOfTable = table.Rows.First();        
            foreach (var obj in inputObjectList)
            {
                table.AppendCell(new ReportTableCell {Text = (i+1).ToString() });
                var propertyCounter = 0;
                foreach (var p in properties)
                {
                    var fv = p.PropertyPath.GetFormattedValue(obj);
                    // Units are read only from the first object and appended to the header names,
                    // so a unit that changes in later objects is not shown.
                    if (i == 0) // first row
                    {
                        var unit = string.IsNullOrEmpty(fv.Unit) ? string.Empty : " [" + fv.Unit + "]";
                        // Index +1 skips the "#" column; since ReportTableCell is a class, this
                        // edits the header cell already stored in the table.
                        firstRowOfTable[propertyCounter + 1].Text += unit;
                        ++propertyCounter;
                    }
                    table.AppendCell(new ReportTableCell { Text = fv.Value });
                }
                i++;
            }

            return table;
        }

        /// <summary>
        /// Appends an empty section to the report's document and returns it so items can be added
        /// to it.
        /// </summary>
        private static ReportSection AddNewReportSection(ReportData report)
        {
            var section = new ReportSection();
            report.ReportDocument.Sections.Add(section);
            return section;
        }
    }

    /// <summary>
    /// Serialized with XML root "DetailsData". Rows is a public field, so XmlSerializer includes it
    /// alongside the properties.
    /// </summary>
    [Serializable]
    [System.Xml.Serialization.XmlRoot("DetailsData")]
    public class ToTableDetailsData
    {
        /// <summary>
        /// List that defines what data should be printed in rows of the table.
        /// </summary>
        public List<PropertyPathWithDisplayName> Rows = new List<PropertyPathWithDisplayName>();
        /// <summary>
        /// Consulted only when the input is a single non-enumerable object.
        /// </summary>
        public bool IsSingleTableSelected { get; set; }
        public CaptionModeEnum CaptionMode { get; set; }
        public string CaptionCustomText { get; set; }
    }

    /// <summary>
    /// Pairs the label shown in the table with the path whose GetFormattedValue supplies each
    /// cell's value and unit.
    /// </summary>
    [Serializable]
    public class PropertyPathWithDisplayName
    {
        public string DisplayName { get; set; }
        public PropertyPath PropertyPath { get; set; }
    }
}
