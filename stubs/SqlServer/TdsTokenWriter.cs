// Plain stand-in for Microsoft SQL Server: writes the tokens of a tabular-result reply (LOGINACK, ENVCHANGE, COLMETADATA, RETURNSTATUS, DONE).
using System;
using System.IO;
using System.Text;

namespace SqlServer
{
    public class TdsTokenWriter
    {
        public const byte Done = 0xFD;
        public const byte DoneProc = 0xFE;
        public const byte DoneInProc = 0xFF;
        public const ushort DoneAttention = 0x0020;
        public const ushort CmdSelect = 0x00C1;
        public const byte EnvDatabase = 1;
        public const byte EnvLanguage = 2;
        public const byte EnvPacketSize = 4;
        public const byte EnvCollation = 7;
        public const byte EnvBeginTransaction = 8;
        public const byte EnvCommitTransaction = 9;
        public const byte EnvRollbackTransaction = 10;
        public const byte EnvResetConnectionAck = 18;
        /// <summary>SQL_Latin1_General_CP1_CI_AS: LCID 1033, ignore case, kana and width; SQL sort order 52 (code page 1252).</summary>
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        private readonly MemoryStream _out = new MemoryStream();

        public byte[] ToArray()
        {
            return _out.ToArray();
        }

        /// <summary>An environment change whose values are B_VARCHAR text (database, language, packet size).</summary>
        public void EnvChange(byte type, string newValue, string oldValue)
        {
            EnvChange(type, Encoding.Unicode.GetBytes(newValue), Encoding.Unicode.GetBytes(oldValue), 2);
        }

        /// <summary>An environment change whose values are B_VARBYTE (collation, transaction descriptors, reset ack).</summary>
        public void EnvChange(byte type, byte[] newValue, byte[] oldValue)
        {
            EnvChange(type, newValue, oldValue, 1);
        }

        /// <summary>LOGINACK for TDS 7.4 and the T-SQL interface.</summary>
        public void LoginAck(string programName)
        {
            byte[] name = Encoding.Unicode.GetBytes(programName);
            Byte(0xAD);
            UInt16(10 + name.Length);
            Byte(1);
            Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
            Byte((byte)programName.Length);
            Bytes(name);
            Bytes(new byte[] { 14, 0, 0x03, 0xE8 });
        }

        /// <summary>Column metadata of the given nullable columns: the shape of an empty result set.</summary>
        public void ColumnMetadata(TdsColumn[] columns)
        {
            Byte(0x81);
            UInt16(columns.Length);
            foreach (TdsColumn column in columns)
            {
                UInt32(0);
                UInt16(0x0001);
                Bytes(column.TypeInfo);
                Byte((byte)column.Name.Length);
                Bytes(Encoding.Unicode.GetBytes(column.Name));
            }
        }

        public void ReturnStatus(int value)
        {
            Byte(0x79);
            UInt32((uint)value);
        }

        public void DoneToken(byte token, ushort status, ushort command)
        {
            Byte(token);
            UInt16(status);
            UInt16(command);
            Bytes(new byte[8]);
        }

        private void EnvChange(byte type, byte[] newValue, byte[] oldValue, int unit)
        {
            Byte(0xE3);
            UInt16(3 + newValue.Length + oldValue.Length);
            Byte(type);
            Byte((byte)(newValue.Length / unit));
            Bytes(newValue);
            Byte((byte)(oldValue.Length / unit));
            Bytes(oldValue);
        }

        private void Byte(byte value)
        {
            _out.WriteByte(value);
        }

        private void UInt16(int value)
        {
            Bytes(BitConverter.GetBytes((ushort)value));
        }

        private void UInt32(uint value)
        {
            Bytes(BitConverter.GetBytes(value));
        }

        private void Bytes(byte[] value)
        {
            _out.Write(value, 0, value.Length);
        }
    }
}
