// Plain stand-in for Microsoft SQL Server: one column of a result set, its name and its TDS type (TYPE_INFO of COLMETADATA).
using System;
using System.IO;

namespace SqlServer
{
    public class TdsColumn
    {
        private const byte IntN = 0x26, DateTimeN = 0x6F, NVarChar = 0xE7;

        /// <summary>sqlType: int, bigint, datetime, nvarchar(n) or nvarchar(max); every column is nullable.</summary>
        public TdsColumn(string name, string sqlType)
        {
            Name = name;
            string type = sqlType.ToLowerInvariant();
            if (type == "int") TypeInfo = new byte[] { IntN, 4 };
            else if (type == "bigint") TypeInfo = new byte[] { IntN, 8 };
            else if (type == "datetime") TypeInfo = new byte[] { DateTimeN, 8 };
            else if (type.StartsWith("nvarchar(") && type.EndsWith(")"))
            {
                string size = type.Substring(9, type.Length - 10);
                int chars;
                int bytes = size == "max" ? 0xFFFF : int.TryParse(size, out chars) ? chars * 2 : -1;
                if (bytes < 0) throw new InvalidDataException("column " + name + ": nvarchar size " + size);
                TypeInfo = new byte[3 + TdsTokenWriter.Collation.Length];
                TypeInfo[0] = NVarChar;
                TypeInfo[1] = (byte)bytes;
                TypeInfo[2] = (byte)(bytes >> 8);
                Buffer.BlockCopy(TdsTokenWriter.Collation, 0, TypeInfo, 3, TdsTokenWriter.Collation.Length);
            }
            else throw new InvalidDataException("column " + name + ": type " + sqlType + " is not served");
        }

        public string Name { get; private set; }

        /// <summary>The type byte, then its largest length (two bytes and the collation for text).</summary>
        public byte[] TypeInfo { get; private set; }
    }
}
