using System.Data;
using GALTEVIO.Framework;

namespace MELVOTRO
{
    /// <summary>
    /// Lookups the other parts call by the MELVOTRO name.
    /// </summary>
    public static class Utilities
    {
        /// <summary>
        /// The user's row, as the framework's Functions reads it.
        /// </summary>
        public static DataRow GetUserRow(long userKey)
        {
            return new Functions().GetUserRow(userKey);
        }
    }
}
