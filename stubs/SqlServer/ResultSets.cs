// Plain stand-in for Microsoft SQL Server: the empty result sets of the procedures listed in ResultSets.txt beside the program.
using System;
using System.Collections.Generic;
using System.IO;

namespace SqlServer
{
    /// <summary>Each line of the file is one result set: the procedure's name, then its columns as "Name type" separated
    /// by commas (int, bigint, datetime, nvarchar(n) or nvarchar(max)); a procedure's lines come in the order it
    /// returns them. Blank lines and lines starting with # are skipped.</summary>
    public class ResultSets
    {
        /// <summary>The empty result set's shape for every call not listed: one nullable int column without a name.</summary>
        public static readonly TdsColumn[] OneIntColumn = { new TdsColumn("", "int") };
        private static readonly List<TdsColumn[]> Unlisted = new List<TdsColumn[]> { OneIntColumn };
        private readonly Dictionary<string, List<TdsColumn[]>> _procedures = new Dictionary<string, List<TdsColumn[]>>(StringComparer.OrdinalIgnoreCase);

        public ResultSets(string path)
        {
            foreach (string line in File.ReadAllLines(path))
            {
                string text = line.Trim();
                if (text.Length == 0 || text.StartsWith("#")) continue;
                int space = text.IndexOf(' ');
                if (space < 0) throw new InvalidDataException(path + ": no columns in \"" + text + "\"");
                string[] parts = text.Substring(space + 1).Split(',');
                var columns = new TdsColumn[parts.Length];
                for (int i = 0; i < parts.Length; i++)
                {
                    string[] column = parts[i].Trim().Split(' ');
                    if (column.Length != 2) throw new InvalidDataException(path + ": \"" + parts[i].Trim() + "\" is not a column and its type");
                    columns[i] = new TdsColumn(column[0], column[1]);
                }
                string procedure = text.Substring(0, space);
                if (!_procedures.ContainsKey(procedure)) _procedures[procedure] = new List<TdsColumn[]>();
                _procedures[procedure].Add(columns);
            }
        }

        public int Count
        {
            get { return _procedures.Count; }
        }

        /// <summary>The procedure's result sets; one of one int column without a name when it is not listed.</summary>
        public List<TdsColumn[]> For(string procedure)
        {
            List<TdsColumn[]> sets;
            return _procedures.TryGetValue(procedure, out sets) ? sets : Unlisted;
        }
    }
}
