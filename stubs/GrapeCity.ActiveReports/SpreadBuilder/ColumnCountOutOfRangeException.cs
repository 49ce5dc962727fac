// Stands in for SpreadBuilder's ColumnCountOutOfRangeException (spreadsheet writer): a cell past the last column of a sheet.
using System;

namespace GrapeCity.SpreadBuilder
{
    public class ColumnCountOutOfRangeException : Exception
    {
        public ColumnCountOutOfRangeException() : base("The column lies past the last column of the sheet.") { }
    }
}
