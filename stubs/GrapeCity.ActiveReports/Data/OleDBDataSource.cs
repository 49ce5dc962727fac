// Stands in for ActiveReports' OleDBDataSource (report data source): runs its SQL through System.Data.OleDb when the report runs.
using System.Data;
using System.Data.OleDb;

namespace GrapeCity.ActiveReports.Data
{
    public class OleDBDataSource
    {
        public string ConnectionString { get; set; } = "";
        public string SQL { get; set; } = "";

        internal DataTable Fill()
        {
            var table = new DataTable();
            if (string.IsNullOrEmpty(ConnectionString) || string.IsNullOrEmpty(SQL)) return table;
            using (var adapter = new OleDbDataAdapter(SQL, ConnectionString)) adapter.Fill(table);
            return table;
        }
    }
}
