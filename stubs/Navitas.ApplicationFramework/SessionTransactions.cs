// Stands in for Navitas.ApplicationFramework's session transactions: emulating another office (PCC/office ID).
namespace Navitas.ApplicationFramework.GDS
{
    public class SessionTransactions
    {
        private readonly WebServicesGDS gds;

        internal SessionTransactions(WebServicesGDS gds)
        {
            this.gds = gds;
        }

        public bool EmulateGDSID(string agentSine, string dutyCode, string officeID)
        {
            if (gds.Credentials == null)
            {
                return gds.Answer(false, "NO SESSION - NOT SIGNED IN");
            }
            gds.OfficeID = officeID;
            return gds.Answer(true, "EMULATED " + officeID);
        }
    }
}
