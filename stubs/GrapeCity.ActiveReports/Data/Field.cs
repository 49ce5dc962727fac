// Stands in for ActiveReports' report Field (report renderer stand-in): a named value of the current row.
namespace GrapeCity.ActiveReports.Data
{
    public class Field
    {
        public Field(string name) { Name = name; }
        public string Name { get; }
        public object Value { get; set; }
    }
}
