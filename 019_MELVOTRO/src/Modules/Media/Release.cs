using System;
using System.Data;
using System.Data.SqlClient;
using GALTEVIO;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Media
{
    /// <summary>
    /// Handles media plan releases by turning the selected plan lines into purchase orders. It also
    /// implements IValidation for the import path.
    /// </summary>
    public class Release : RemoteObjectHandler, IValidation
    {
        /// <summary>
        /// Last stamp handed out, shared by every instance in the process and read or written only
        /// under releaseStampLock.
        /// </summary>
        private static long lastReleaseStamp = 0;
        private static readonly object releaseStampLock = new object();

        private bool bImport = false;

        public Release()
        {
        }

        public Release(int companyKey, int userKey)
            : base(companyKey, userKey)
        {
            // cs constructor
        }

        public ASObject getData(ASObject request)
        {
            // InitRequest will automatically check to see if the
            // SessionID is valid or if the authToken is valid.
            // Failure will result in the error object being returned.   

            // Request is an array of name/value pairs.
            if (!this.initRequest(request, true))
            {
                return this.response;
            }

            return this.setResponse();
        }

        public ASObject updateData(ASObject request)
        {
            // InitRequest will automatically check to see if the
            // SessionID is valid or if the authToken is valid.
            // Failure will result in the error object being returned.   

            // Request is an array of name/value pairs.
            if (!this.initRequest(request, true))
            {
                return this.response;
            }

            // rel only gets CompanyKey set; the orders are built from the "lines" insertedItems.
            var rel = (ASObject)parms["MediaPlanRelease"];
            var details = (Array)((ASObject)parms["lines"])["insertedItems"];
            // The stored procedure call in createOrders runs inside this transaction on d's
            // connection.
            d.BeginTransaction();

            // Set out transaction flag so that commit and rollback don't occur prior to our
            // intention to complete the transaction.
            bool transactionOK = true;

            // Keep DB connection open so the transaction stays on it.
            d.AutoCloseConnection = false;
            try
            {
                rel["CompanyKey"] = this.companyKey;
                // createOrders reports stored procedure failures through appendError instead of
                // throwing, so errorsExist has to be checked to roll back.
                this.createOrders(details);
                if (errorsExist)
                {
                    d.RollbackTransaction();
                    transactionOK = false;
                }
            }
            catch (Exception e)
            {
                d.RollbackTransaction();
                transactionOK = false;
                this.appendError(e.Message, "row");
            }

            // Commit runs at most once, and never after either path above has rolled back.
            if (transactionOK)
            {
                d.CommitTransaction();
            }

            // Clear this release's rows out of the worker table once the batch is done.
            if (releaseRowsWritten)
            {
                // Runs after both commit and rollback, so worker rows are cleared whether or not
                // the release succeeded.
                endReleaseBatch(releaseTimeStamp);
                releaseRowsWritten = false;
            }

            // Restores the default once the transaction is finished.
            d.AutoCloseConnection = true;

            // The response always reports 0 here; no release key is sent back.
            response["MediaPlanReleaseKey"] = 0;
            return this.setResponse();
        }

        // Monotonic release timestamp used to tag the worker table rows for
        // this release. Each release gets its own slot so concurrent releases
        // of multiple MPs in the same company don't see each other's rows.
        private static long NextReleaseStamp()
        {
            lock (releaseStampLock)
            {
                // Whole seconds since the Unix epoch.
                long t = Convert.ToInt64((DateTime.UtcNow - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds);
                // Two releases in the same second, or a clock that steps back, still get distinct
                // stamps. For example, two calls at second 1000 return 1000 and 1001.
                if (t <= lastReleaseStamp) { t = lastReleaseStamp + 1; }
                lastReleaseStamp = t;
                return t;
            }
        }

        private void createOrders(Array details)
        {
            // The order date is the server's local date, with no time part.
            DateTime today = DateTime.Today;
            long retValCreateOrders;
            DataTable dtRelDetails = new DataTable();
            DataRow relDetailRow;
            // Stamp every row in this batch with the same value so the proc
            // can read back exactly the rows it wants without touching any
            // other concurrent release's data.
            releaseTimeStamp = NextReleaseStamp();

            // With no column mappings, SqlBulkCopy copies columns by position, so this order must
            // match the worker table's column order.
            dtRelDetails.Columns.Add(new DataColumn("CompanyKey"));
            dtRelDetails.Columns.Add(new DataColumn("MediaPlanDetailKey"));
            dtRelDetails.Columns.Add(new DataColumn("TimeStamp"));

            foreach(ASObject release in details) {
                relDetailRow = dtRelDetails.NewRow();
                relDetailRow["CompanyKey"] = this.companyKey;
                // Blank detail keys are written as 0.
                relDetailRow["MediaPlanDetailKey"] = u.OverrideBlank(release["MediaPlanDetailKey"], 0);
                relDetailRow["TimeStamp"] = releaseTimeStamp;
                dtRelDetails.Rows.Add(relDetailRow);
            }
            // Set before the bulk copy, so cleanup still runs if the copy or the stored procedure
            // throws.
            releaseRowsWritten = true;

            // This uses its own connection from the config string rather than d's, so the inserted
            // rows are outside the transaction. A rollback does not remove them; endReleaseBatch
            // does.
            SqlBulkCopy insertOrderDetails = new SqlBulkCopy(u.GetAppSetting("ConnectionString"));
            insertOrderDetails.BulkCopyTimeout = 300;
            insertOrderDetails.DestinationTableName = "tMediaPlanReleaseOrderWorker";
            insertOrderDetails.WriteToServer(dtRelDetails);

            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@UserKey", this.userKey);
            d.AddParameter("@PODate", today);
            // The stored procedure reads back only the worker rows carrying this stamp.
            d.AddParameter("@TimeStamp", releaseTimeStamp);
            d.ExecNonQuery(CommandType.StoredProcedure, "sptMediaPlanDetailCreateOrders", true);
            retValCreateOrders = d.ReturnValue;
            // A negative return value means failure and is mapped to text by releaseErrorMessage.
            // Zero or positive means success.
            if(retValCreateOrders<0) {
                appendError(releaseErrorMessage(retValCreateOrders), "release", retValCreateOrders.ToString(), "releaseFailed");
            }
        }

        // Timestamp that tags this release's rows in the worker table.
        private long releaseTimeStamp = 0;

        // True once createOrders has actually written rows for this batch.
        // endReleaseBatch only runs when this is set.
        private bool releaseRowsWritten = false;

        // Clears out only this release's batch of rows from the worker
        // table, matched by its timestamp.
        private void endReleaseBatch(long timeStamp)
        {
            // Failures are swallowed so cleanup cannot change an outcome that was already
            // committed or rolled back.
            try
            {
                using (SqlConnection conn = new SqlConnection(u.GetAppSetting("ConnectionString")))
                {
                    conn.Open();
                    // Matching on both company and stamp removes only this batch, leaving other
                    // concurrent releases untouched.
                    using (var cmd = new SqlCommand("delete tMediaPlanReleaseOrderWorker where CompanyKey = @c and [Timestamp] = @ts", conn))
                    {
                        cmd.CommandTimeout = 300;
                        cmd.Parameters.AddWithValue("@c", this.companyKey);
                        cmd.Parameters.AddWithValue("@ts", (int)timeStamp);
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                // Cleanup failures are ignored.
            }
        }

        private string releaseErrorMessage(long retVal)
        {
            // Maps the stored procedure's negative return codes to user messages. Unknown codes
            // still show their number.
            switch (retVal)
            {
                case -100:
                    return "A release for one of these media plans is already running. Please wait for it to finish before releasing again.";
                case -8:
                    return "The release stopped before it finished because an order could not be created. The Vendor ID is invalid for this GLCompany. Fix the problem and release again.";
                case -3:
                    return "The release stopped before it finished because an order could not be created. The Media Estimate belongs to a different company. Fix the problem and release again.";
                case -2:
                    return "The release stopped before it finished because an order could not be created. The Project Status on the selected project does not allow Expenses to be added. Fix the problem and release again.";
                case -1:
                    return "The release stopped before it finished because an order could not be created. This purchase order number has already been used. Fix the problem and release again.";
                default:
                    // Fallback for any code that isn't one of the known failures above.
                    return "The release stopped before it finished because an order could not be created. Error code " + retVal.ToString() + ". Fix the problem and release again.";
            }
        }

        public ASObject deleteData(ASObject request)
        {
            // InitRequest will automatically check to see if the
            // SessionID is valid or if the authToken is valid.
            // Failure will result in the error object being returned.   

            // Request is an array of name/value pairs.
            if (!this.initRequest(request, true))
            {
                return this.response;
            }

            return this.setResponse();
        }

        /// <summary>
        /// For imports, resolves SpotLinkID to a MediaPlanDetailKey and sets it as the entity key.
        /// </summary>
        public bool prepImport(ref Validation validation)
        {
            long mediaPlanDetailKey = 0;
            string spotLinkID = "";

            // If this is a fieldScope validation, then skip - not relevant.
            if (validation.fieldScope != Validation.ValidationFieldScope.HeaderFieldsOnly)
            {
                // This is an Import - set the proper field value for special processing in the Import
                validation.setFieldValue("Import", true);

                // Setting the table value(this table) to the answer. Primary Key fields are protected, so setting the EntityKey
                spotLinkID = validation.getFieldValue("SpotLinkID");
                // An empty SpotLinkID leaves the key unset, and validateData then reports it as
                // required.
                if (spotLinkID.Length > 0)
                {
                    mediaPlanDetailKey = f.ValidMediaPlanDetail(validation.companyKey, validation.getFieldValue("SpotLinkID"),0);
                    validation.setEntityKey("MediaPlanDetailKey", mediaPlanDetailKey, true);
                }
            }
            return (!validation.rowErrorsExist);
        }

        // The Import calls this to validate the data.
        // Return a FALSE only if the data has a fatal error.
        public bool validateData(ref Validation validation)
        {
            try {
                // Required checks are skipped for field-level-only validation.
                if (validation.fieldScope != Validation.ValidationFieldScope.HeaderFieldsOnly)
                {
                    validation.required("SpotLinkID");
                    validation.required("MediaPlanDetailKey");
                }

                // set data info etc using validation methods from the Framework
                // Return true if there are no row errors, else false
                return (!validation.rowErrorsExist);
            } catch (Exception e)
            {
                // The error is recorded both on the handler and on the validation row, and the row
                // is treated as fatal.
                this.appendError(e.Message, "row");
                validation.addRowError(e.Message);
                return false;
            }
        }
    }
}
