using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin
{
    public partial class LoadSettings : RemoteObjectHandler
    {
        // The preference and layout loaders reach the utilities under this name (the data helper is the handler's db).
        private GALTEVIO.Framework.Utilities Utils { get { return u; } }

        /// <summary>
        /// Returns the value under Field; if the lookup throws, "" when bIsString and a long 0
        /// otherwise.
        /// </summary>
        public object GetField(ASObject row, string Field, bool bIsString)
        {
            try
            {
                return row[Field];
            }
            catch (System.Exception)
            {
                if (bIsString) return "";
                return 0L;
            }
        }
    }
}
