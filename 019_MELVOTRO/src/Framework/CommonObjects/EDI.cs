
/*
 * Exposes ProcessData on EDI, passing the data and update flag (default true) straight to
 * ProcessDataStandard.
 */
namespace MELVOTRO.Framework.CommonObjects
{
    public partial class EDI
    {
        public com.TheSilentGroup.Fluorine.ASObject ProcessData(object data, bool UpdateExisiting = true)
        {
            return ProcessDataStandard(data, UpdateExisiting);
        }
    }
}
