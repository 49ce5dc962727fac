using System.Data;
using GALTEVIO.Framework;

namespace MELVOTRO
{
    public enum ParameterDir
    {
        Input = ParameterDirection.Input,
        Output = ParameterDirection.Output,
        InputOutput = ParameterDirection.InputOutput,
        ReturnValue = ParameterDirection.ReturnValue
    }

    public enum ParameterType
    {
        Long = SqlDbType.BigInt,
        Int = SqlDbType.Int,
        String = SqlDbType.VarChar
    }

    /// <summary>
    /// Short names of the SQL parameter types.
    /// </summary>
    public static class P
    {
        public const SqlDbType INT = SqlDbType.Int;
    }

    /// <summary>
    /// The DAL's AddParameter in the forms the modules call it: value first, then direction and
    /// type, or value and SQL type.
    /// </summary>
    public static class DALParameters
    {
        public static void AddParameter(this DAL d, string name, object value, ParameterDir direction)
        {
            if (direction == ParameterDir.Input)
                d.AddParameter(name, value);
            else
                d.AddParameter(name, SqlDbType.Variant, (ParameterDirection)direction, 0, value);
        }

        public static void AddParameter(this DAL d, string name, object value, ParameterDir direction, ParameterType type)
        {
            d.AddParameter(name, (SqlDbType)type, (ParameterDirection)direction, 0, value);
        }

        public static void AddParameter(this DAL d, string name, object value, SqlDbType type)
        {
            d.AddParameter(name, type, value);
        }
    }
}
