/*
 * Loads, lists and saves a single deposit for a remoting client. loadModule returns the deposit
 * row, its selected checks with their summed amount and any reconciliation date. getCheckList
 * reloads only the checks and the total, and updateData saves the deposit ID and date. Each public
 * method reads the deposit key from parms and must pass checkAccess on tDeposit before it touches
 * the database.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using com.TheSilentGroup.Fluorine;
using GALTEVIO;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Billing
{
    public class Deposits : RemoteObjectHandler
    {
        public ASObject loadModule(ASObject request)
        {
            long entityKey;
            //! parms: depositKey

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }
            // This method reads the key as depositKey, while the other two methods read
            // DepositKey. A missing key becomes 0 and still goes through checkAccess.
            entityKey = Convert.ToInt64(this.u.OverrideBlank(parms["depositKey"], 0));
            if (!base.checkAccess("tDeposit", entityKey, "", true, false))
            {
                return base.setResponseAccessDenied();
            }
            // End standard code to start init.

            // Ensure that the package gets only loaded once into the session.
            if (!this.loaded("loaded"))
            {
                base.packageSetup(data, "", "gl_accountrecs", "", "", "");
            }

            // Setup auto-criteria.
            d.RemoveParameters(false);
            d.AddParameter("@DepositKey", entityKey);
            DataRow dr = d.ExecuteDataRow("sptDepositGet");
            data.Add("deposit", this.u.getASObjectFromDataRow(dr));

            // build up the data object to hand back to the client
            dt = this.getCheckList(entityKey);
            base.addTable(dt, "checks");
            // Compute sums CheckAmount over all rows; a deposit with no checks yields DBNull, not
            // 0.
            data.Add("totalReceipts", dt.Compute("Sum(CheckAmount)", ""));

            DateTime? recDate;
            // No parameter reset happens here, so this runs with the parameters getCheckList left
            // on d, which are only @DepositKey.
            DataRow dr2 = d.ExecuteDataRow("sptDepositGetReconDate");
            // A date is sent only when a row exists and its ReconDate is non-blank; otherwise
            // reconDate goes back as null.
            if (dr2 != null && u.OverrideBlank(dr2["ReconDate"]).Length > 0)
            {
                recDate = Convert.ToDateTime(dr2["ReconDate"]);
                bool cleared = Convert.ToBoolean(dr2["Cleared"]);
            }
            else
            {
                recDate = null;
            }
            data.Add("reconDate", recDate);

            return this.setResponse();
        }

        /// <summary>
        /// Reloads the checks and total without the deposit row or the recon date.
        /// </summary>
        public ASObject getCheckList(ASObject request)
        {
            long entityKey;

            //! parms: DepositKey

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }
            entityKey = Convert.ToInt64(this.u.OverrideBlank(parms["DepositKey"], 0));
            if (!base.checkAccess("tDeposit", entityKey, "", true, false))
            {
                return base.setResponseAccessDenied();
            }
            // End standard code to start init.

            dt = this.getCheckList(entityKey);
            base.addTable(dt, "checks");
            data.Add("totalReceipts", dt.Compute("Sum(CheckAmount)", ""));

            return this.setResponse();
        }

        /// <summary>
        /// Clears d's parameters and queries the selected checks by deposit key. loadModule and the
        /// public getCheckList both call it.
        /// </summary>
        DataTable getCheckList(long DepositKey)
        {
            d.RemoveParameters(false);
            d.AddParameter("@DepositKey", DepositKey);
            return d.ExecuteDataTable("sptDepositGetSelectedList");
        }

        public ASObject updateData(ASObject request)
        {
            long entityKey;

            //! parms: DepositKey, DepositID, DepositDate

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }
            entityKey = Convert.ToInt64(this.u.OverrideBlank(parms["DepositKey"], 0));
            if (!base.checkAccess("tDeposit", entityKey, "", true, false))
            {
                return base.setResponseAccessDenied();
            }
            // End standard code to start init.

            d.AddParameter("@DepositKey", entityKey);
            // DepositID and DepositDate pass straight from parms with no defaults.
            d.AddParameter("@DepositID", parms["DepositID"]);
            d.AddParameter("@DepositDate", parms["DepositDate"]);
            d.ExecNonQuery("sptDepositUpdate");
            // A negative return value is appended as a row error whose text is the code itself,
            // and the response is still built.
            if (d.ReturnValue < 0)
            {
                base.appendError(d.ReturnValue.ToString(), "row");
            }

            return this.setResponse();
        }
    }
}
