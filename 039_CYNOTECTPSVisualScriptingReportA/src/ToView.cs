using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// This element provides a window to view the information in a report.
    /// </summary>
    public class ToView : VisualScriptElement
    {
        #region Private members and methods

        private readonly IVisualScriptElementRuntimeHost m_host;

        /// <summary>
        /// Counts the calls so far, so that each call's tables are placed below the rows added by
        /// earlier calls in the same window.
        /// </summary>
        private int m_executionCount;

        #endregion

        #region Public methods and constructors

        /// <summary>
        /// Constructor used during design time.
        /// </summary>
        public ToView()
        {
            CategorizationTag = "Reporting";
        }

        /// <summary>
        /// Constructor used during run time.
        /// </summary>
        /// <param name="host"> Host that will be running this asset </param>
        public ToView(IVisualScriptElementRuntimeHost host)
        {
            m_host = host;
        }

        /// <summary>
        /// Run action with DVH data
        /// </summary>
        /// <param name="dvhs">dvhs related to given structures</param>
        [ActionPackExecuteMethod]

        public void ExecuteForDvh(IEnumerable<DVHData> dvhs)
        {
            // Nothing is shown for empty input, so the window is neither requested nor changed.
            if (dvhs == null || !dvhs.Any())
            {
                // nothing to report => return
                return;
            }

            List<ReportTable> tables = new List<ReportTable>();
            tables.Add(ToReport.CreateTableForDvhs(dvhs));

            Execute(tables);
        }

        /// <summary>
        /// Method that will be executed.
        /// </summary>
        /// <param name="tables">List of tables. This will always contain one table</param>
        [ActionPackExecuteMethod]
        public void Execute(List<ReportTable> tables)
        {
            // create window
            ContentControl contentControl = m_host.GetViewForElement(GetHashCode(), DisplayName);

            // on the first execution create a new grid
            if (m_executionCount == 0)
            {
                // Later calls reuse this grid, so content already shown from earlier executions
                // stays in place.
                contentControl.Content = new Grid();
            }

            // get grid
            var grid = contentControl.Content as Grid;

            // iterate through tables
            for (int i = 0; i < tables.Count; i++)
            {
                // create grid
                var table = CreateGridForTable(tables[i]);

                // define the row on which to show the element
                Grid.SetRow(table, i + m_executionCount);

                // add a new row with a star height
                grid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(1, GridUnitType.Star) });

                // add the grid
                grid.Children.Add(table);
            }

            // increase execution count.
            m_executionCount++;

            return;
        }

        /// <summary>
        /// Creates a grid that contains a given report table
        /// </summary>
        /// <param name="table">table for which the grid is created</param>        
        /// <returns>Grid that contains the input report table</returns>
        private Grid CreateGridForTable(ReportTable table)
        {
            // define list view
            var listView = new ListView();
            var gridView = new GridView();
            listView.View = gridView;
            listView.Margin = new Thickness(10);

            // column headers
            string[] headers;
            // The first row supplies the column headers and is left out of the list items below.
            if (table.HasHeaderRow && table.RowCount >= 1)
            {
                // header information for grid view column header
                headers = table.Rows.First().Cells.Select(c => c.Text).ToArray();
            }
            else
            {
                // Fallback names are "Column 1", "Column 2" and so on, one for each column.
                headers = Enumerable.Range(1, table.ColumnCount + 1).Select(n => "Column " + n).ToArray();
            }

            // Define columns
            for (int i = 0; i < table.ColumnCount; i++)
            {
                gridView.Columns.Add(new GridViewColumn
                {
                    Header = headers[i],
                    DisplayMemberBinding = new Binding($"[{i}].{nameof(ReportTableCell.Text)}")
                });
            }

            listView.ItemsSource = table.HasHeaderRow ? table.Rows.Skip(1) : table.Rows;

            var grid = new Grid();

            // Gives the caption about a tenth of the height with a 30-pixel minimum, and the list
            // about nine tenths.
            grid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(10, GridUnitType.Star), MinHeight = 30 });
            grid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(90, GridUnitType.Star) });

            Label captionLabel = new Label();
            captionLabel.Content = table.Caption;
            grid.Children.Add(captionLabel);
            Grid.SetRow(listView, 1);
            grid.Children.Add(listView);

            return grid;
        }
        #endregion

        #region Public properties

        /// <summary>
        /// Name for Scripting to be shown during design time     
        /// </summary>
        public override string DisplayName { get { return "To View"; } }

        /// <summary>
        /// Value specifies if the asset will have a runtime window
        /// </summary>
        public override bool RequiresRuntimeWindow { get { return true; } }

        #endregion
    }
}
