// Stands in for DataDynamics ActiveReports' Field (report renderer stand-in): a named value of the current row.
namespace DataDynamics.ActiveReports
{
    public class Field
    {
        public Field(string name) { Name = name; }
        public string Name { get; }
        public object Value { get; set; }
    }
}
