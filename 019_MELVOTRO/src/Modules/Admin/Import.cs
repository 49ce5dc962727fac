/*
 * Exports one import/export definition as CSV. generateExportSQL reads the definition's detail
 * rows and builds a SELECT over the caller's company. It fills sbColumnHeaders with the matching
 * labels as it goes. The caller then runs that SQL and passes the resulting table, with the same
 * builder, to generateExportCsv, which writes the header line first. The two methods share only
 * that builder, so generateExportSQL must run first.
 */
using System;
using System.Data;
using System.Text;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin
{
    /// <summary>
    /// Export side of the data exchange: builds the SELECT for an import/export definition and
    /// writes a table as CSV under its column headers.
    /// </summary>
    public class Import : RemoteObjectHandler
    {
        /// <summary>
        /// Builds the SELECT of the definition parms["importExportKey"] over the caller's company;
        /// the column labels go to sbColumnHeaders, comma-separated.
        /// </summary>
        public string generateExportSQL(ASObject request, ref StringBuilder sbColumnHeaders)
        {
            // A failed initRequest makes the method return the response text in place of any SQL.
            if (!initRequest(request, true, false)) return response.ToString();

            string doubleQuote = "\"";
            long importExportKey = u.OverrideBlank(parms["importExportKey"], 0, "");

            d.RemoveParameters(false);
            d.AddParameter("@ImportExportKey", importExportKey, 0, 0);
            DataTable dt = d.ExecuteDataTable("sptImportExportDetailGet");

            StringBuilder sbColumns = new StringBuilder();
            sbColumns.Append("SELECT ");
            foreach (DataRow row in dt.Rows)
            {
                string field = Convert.ToString(row["DBFieldName"]);
                switch (field.ToUpper())
                {
                    // Each listed flag column is turned into text: 1 becomes 'Yes', and 0 or NULL
                    // becomes 'No'.
                    case "ACTIVE": case "AUTOROLLDATE": case "DISPLAYONDASHBOARD": case "EBITDAACCOUNT": case "EXPENSEACTIVE":
                    case "INCLUDEINFORECAST": case "LOCKED": case "ISACTIVE": case "ONHOLD": case "POSITIVEOUTCOME": case "TAXABLE":
                    case "TIMEACTIVE": case "TAXABLE2": case "USEDEFAULTPROBABILITY": case "USEUNITRATE":
                        sbColumns.Append("CASE WHEN " + field + " = 1 then 'Yes' ELSE 'No' End as " + field + ", ");
                        break;
                    default:
                        sbColumns.Append(field + ", ");
                        break;
                }
                string label = u.OverrideBlank(row["label"]);
                // Only the exact label ID is wrapped in double quotes; every other label is
                // written bare.
                sbColumnHeaders.Append(label == "ID" ? doubleQuote + label + doubleQuote + "," : label + ",");
            }
            // Drops the trailing ", " from the column list and the trailing "," from the headers
            // left by the last loop pass.
            sbColumns.Remove(sbColumns.Length - 2, 2);
            sbColumnHeaders.Remove(sbColumnHeaders.Length - 1, 1);
            sbColumns.Append(" FROM ");

            // @ImportExportKey is still set from the detail query, since no RemoveParameters call
            // comes between, so this reads the same definition's table name.
            DataRow drIE = d.ExecuteDataRow("sptImportExportGet");
            sbColumns.Append(drIE["TableName"]);
            sbColumns.Append(" WHERE CompanyKey = " + companyKey.ToString());
            // The Active = 1 filter is added only when parms["active"] is true; a missing value
            // counts as false.
            if (u.OverrideBlank(parms["active"], false, ""))
                sbColumns.Append(" AND Active = 1 ");
            // Only definition key 6 gets an ORDER BY; other exports come in whatever order the
            // database returns.
            if (importExportKey == 6)
                sbColumns.Append(" ORDER by DisplayOrder");
            return sbColumns.ToString();
        }

        /// <summary>
        /// The header line, then one line per row; numbers bare, everything else in double quotes.
        /// </summary>
        public string generateExportCsv(DataTable dt, ref StringBuilder sbColumnHeaders)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(sbColumnHeaders.ToString() + Environment.NewLine);
            foreach (DataRow row in dt.Rows)
            {
                foreach (DataColumn column in dt.Columns)
                {
                    // Text has its inner quotes doubled, so He said "hi" is written as "He said
                    // ""hi""".
                    if (isNumber(column.DataType.ToString()))
                        sb.Append(row[column.ColumnName]);
                    else
                        sb.Append("\"" + Convert.ToString(row[column.ColumnName]).Replace("\"", "\"\"") + "\"");
                    sb.Append(",");
                }
                // Removes the comma left after the row's last column before ending the line.
                sb.Remove(sb.Length - 1, 1);
                sb.Append(Environment.NewLine);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Compares CLR type full names; System.Double and any other unlisted type are written
        /// quoted.
        /// </summary>
        private bool isNumber(string value)
        {
            switch (value)
            {
                case "System.Int64": case "System.Int32": case "System.Int16": case "System.Byte": case "System.Decimal":
                    return true;
                default:
                    return false;
            }
        }
    }
}
