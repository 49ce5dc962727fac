/*
 * Serves write-off reasons over an API: GET returns one reason by its encrypted key or the whole
 * list, POST and PUT send each row of a JSON array through an EDI import, and DELETE removes one
 * reason by its encrypted key. GET and DELETE decrypt the key from the query string, and POST and
 * PUT hand newly created keys back encrypted. Every handler reports through the shared
 * appendSuccess, appendError, errors and data members, so one request can return successes and
 * errors side by side. Deletes run only when the AllowAPIDeletes app setting is true.
 */
using System;
using System.Collections;
using System.Data;

namespace WJAPI.API {

    public class WriteOffReasons : APIBase {

        /// <summary>
        /// The path is kept for the handlers; getHandler splits it on '/'.
        /// </summary>
        public WriteOffReasons(string path) {

            this.path = path;
        } // WriteOffReasons


        public override void deleteHandler() {
            // The AllowAPIDeletes setting goes through u.convertBoolean with false passed as the
            // default, and deletion goes ahead only when the result is true.
            bool allowedAPIDelete = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

            if (!allowedAPIDelete) {

                // When deletes are turned off, the request is refused before the query string is
                // read or any module object is built.
                responseInvalid();
                return;
            } // if

            MELVOTRO.Modules.Admin.Billing.WriteOffReasons o = new MELVOTRO.Modules.Admin.Billing.WriteOffReasons();
            GALTEVIO.Framework.RemoteObjectRequest req = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            com.TheSilentGroup.Fluorine.ASObject response = new com.TheSilentGroup.Fluorine.ASObject();

            try {

                // Each of the three checks (the query has keys, writeOffReasonKey is present, and
                // it is non-empty) adds the same "-504" code, so the caller cannot tell which one
                // failed.
                if (request.QueryString.HasKeys()) {

                    if (request.QueryString["writeOffReasonKey"] != null) {

                        if (request.QueryString["writeOffReasonKey"].Length > 0) {

                            GALTEVIO.Framework.DataManager d = new GALTEVIO.Framework.DataManager();
                            ArrayList deleted = new ArrayList();

                            com.TheSilentGroup.Fluorine.ASObject deleteData = new com.TheSilentGroup.Fluorine.ASObject();
                            // The key arrives encrypted, and the decrypted text goes under
                            // WriteOffReasonKey in the single item that is deleted.
                            deleteData["WriteOffReasonKey"] = Decrypt(request.QueryString["writeOffReasonKey"]);
                            deleted.Add(deleteData);

                            // Only deletedItems is filled in, so updateData receives a one-element
                            // deletion list under the "lines" parameter.
                            d.deletedItems = deleted.ToArray();


                            // Clearing first makes "lines" the only parameter on the request.
                            req.clearParams();
                            req.addParam("lines", d.toASObject());
                            o.updateData((com.TheSilentGroup.Fluorine.ASObject) req);

                            response.Add("message", "Reject Reason Deleted.");
                            appendSuccess(response);

                        } else
                            errors.Add("-504");

                    } else
                        errors.Add("-504");

                } else
                    errors.Add("-504");


            } catch (System.Exception e) {
                // Errors from Decrypt or updateData end up here, and because appendSuccess comes
                // after updateData, a failed delete never also reports success.
                appendError("Unknown error: " + e.Message);
            } finally {

            } // try
        } // deleteHandler


        public override void getHandler() {

            GALTEVIO.Framework.RemoteObjectRequest req = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            var items = u.OverrideBlank(path).Split('/');

            DataTable dt = new DataTable();
            // This stays 0 unless the single-key branch parses a key.
            long writeOffReasonKey = 0;

            MELVOTRO.Modules.Admin.Billing.WriteOffReasons o = new MELVOTRO.Modules.Admin.Billing.WriteOffReasons();

            string requestKey = "writeOffReasonKey";
            string objKey = "writeOffReason";

            try {

                // Without a writeOffReasonKey, the full list is loaded.
                if (request.QueryString.HasKeys() && request.QueryString[requestKey] != null) {

                    if (request.QueryString[requestKey] != null) {

                        // For an empty key this adds "-504" but leaves dt as a new, empty
                        // DataTable, so the isZap step below still adds that converted empty table
                        // under writeOffReason.
                        if (request.QueryString[requestKey].Length > 0) {

                            // When the decrypted text is not a whole number, Convert.ToInt64
                            // throws, and the catch below reports that as "Unknown error: ...".
                            writeOffReasonKey = Convert.ToInt64(Decrypt(request.QueryString[requestKey]));

                            req.clearParams();
                            req.addParam(requestKey, writeOffReasonKey);

                            var resp = o.getData((com.TheSilentGroup.Fluorine.ASObject) req);
                            // A single fetch reads the table at data.table, while the full list
                            // below reads data.list; a reply of any other shape fails the cast and
                            // goes to the catch.
                            dt = (DataTable) ((com.TheSilentGroup.Fluorine.ASObject) ((com.TheSilentGroup.Fluorine.ASObject) resp)["data"])["table"];


                        } else
                            errors.Add("-504");
                    } // if


                } else {

                    req.clearParams();
                    var resp = o.loadWriteOffReasons((com.TheSilentGroup.Fluorine.ASObject) req);
                    dt = (DataTable) ((com.TheSilentGroup.Fluorine.ASObject) ((com.TheSilentGroup.Fluorine.ASObject) resp)["data"])["list"];

                } // if

                // Runs after both lookup paths, so isZap applies to the single-key fetch and to
                // the full list alike. With isZap=1 the table's row list is wrapped in a
                // one-element list, so the reply holds [[rows]] rather than [rows]. A missing or
                // blank isZap counts as 0, and any other value sends back the flat list.
                if (u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1) {

                    ArrayList a = new ArrayList();
                    a.Add(getArrayListFromDataTable(dt));

                    data.Add(objKey, a);

                } else
                    data.Add(objKey, getArrayListFromDataTable(dt));



            } catch (System.Exception e) {
                appendError("Unknown error: " + e.Message);
            } finally {

            } // try

        } // getHandler
      
        public override void postHandler() {

            // One importer is built per request and reused for every row in the array.
            MELVOTRO.Framework.CommonObjects.EDI ediUpload = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.WriteOffReasons, companyKey, userKey);

            com.TheSilentGroup.Fluorine.ASObject data = new com.TheSilentGroup.Fluorine.ASObject();
            com.TheSilentGroup.Fluorine.ASObject resp;
            com.TheSilentGroup.Fluorine.ASObject src = new com.TheSilentGroup.Fluorine.ASObject();

            // The array limit is checked before any row is processed: 100 rows are accepted, 101
            // are refused with -500 and status 429, and an empty array gets -501 and status 400
            // below.
            if (Convert.ToBoolean(((dynamic) parms["array"]).Length > 100)) {

                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-500"), "writeOffReasons"));

                appendError(data);

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            } // if

            if (Convert.ToBoolean(((dynamic) parms["array"]).Length == 0)) {

                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-501"), "writeOffReasons"));

                appendError(data);

                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            } // if

            // Rows are processed one by one, and a failing row adds an error and the loop goes on,
            // so earlier rows already imported stay imported.
            foreach (com.TheSilentGroup.Fluorine.ASObject row in (IEnumerable) parms["array"]) {

                data = new com.TheSilentGroup.Fluorine.ASObject();
                resp = new com.TheSilentGroup.Fluorine.ASObject();
                src = new com.TheSilentGroup.Fluorine.ASObject();

                // src is rebuilt for every row, so no field carries over from the previous row.
                addWriteOffReasonsFields(src, row);

                resp = ediUpload.ProcessData((object) src, false);

                if (resp.ContainsKey("errors")) {

                    var err = new com.TheSilentGroup.Fluorine.ASObject();

                    // gridKey is only set when the row supplies a non-blank value; otherwise it
                    // keeps whatever it held before, which may come from an earlier row in the
                    // same request.
                    if (u.OverrideBlank(row["gridKey"]).Length > 0)
                        gridKey = Convert.ToString(row["gridKey"]);

                    err.Add("error", responseErrors(resp, "writeOffReasons", StatusCodes.BAD_REQUEST));

                    appendError(err);

                } else {

                    // The new key is encrypted so the client gets the same form of key that
                    // getHandler and deleteHandler decrypt.
                    if (resp.ContainsKey("WriteOffReasonKey"))
                        data.Add("writeOffReasonKey", Encrypt(Convert.ToString(resp["WriteOffReasonKey"])));

                    // The submitted row is echoed back as it was received, not as stored.
                    data.Add("data", row);
                    appendSuccess(data);

                } // if
            } // foreach

        } // postHandler
 
        /// <summary>
        /// Goes through the same steps as postHandler, with the same 100-row and empty-array limits
        /// and the same field mapping; nothing here treats a PUT differently from a POST.
        /// </summary>
        public override void putHandler() {

            MELVOTRO.Framework.CommonObjects.EDI ediUpload = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.WriteOffReasons, companyKey, userKey);

            com.TheSilentGroup.Fluorine.ASObject data = new com.TheSilentGroup.Fluorine.ASObject();
            com.TheSilentGroup.Fluorine.ASObject resp;
            com.TheSilentGroup.Fluorine.ASObject src = new com.TheSilentGroup.Fluorine.ASObject();

            // Same limit as postHandler: more than 100 rows returns -500 with status 429, and
            // nothing is imported.
            if (Convert.ToBoolean(((dynamic) parms["array"]).Length > 100)) {

                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-500"), "writeOffReasons"));

                appendError(data);

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
                return;

            } // if

            if (Convert.ToBoolean(((dynamic) parms["array"]).Length == 0)) {

                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-501"), "writeOffReasons"));

                appendError(data);

                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;

            } // if

            foreach (com.TheSilentGroup.Fluorine.ASObject row in (IEnumerable) parms["array"]) {

                data = new com.TheSilentGroup.Fluorine.ASObject();
                resp = new com.TheSilentGroup.Fluorine.ASObject();
                src = new com.TheSilentGroup.Fluorine.ASObject();

                addWriteOffReasonsFields(src, row);

                // The whole row is handed to the shared importer, and an "errors" key in its reply
                // marks this row as failed.
                resp = ediUpload.ProcessData((object) src, false);

                if (resp.ContainsKey("errors")) {

                    var err = new com.TheSilentGroup.Fluorine.ASObject();

                    if (u.OverrideBlank(row["gridKey"]).Length > 0)
                        gridKey = Convert.ToString(row["gridKey"]);

                    err.Add("error", responseErrors(resp, "writeOffReasons", StatusCodes.BAD_REQUEST));

                    appendError(err);

                } else {

                    // A successful update reply is only expected to hold a key if the import
                    // returns one; without it, the success entry carries just the echoed row.
                    if (resp.ContainsKey("WriteOffReasonKey"))
                        data.Add("writeOffReasonKey", Encrypt(Convert.ToString(resp["WriteOffReasonKey"])));

                    data.Add("data", row);
                    appendSuccess(data);

                } // if
            } // foreach

        } //putHandler

        private void addWriteOffReasonsFields(com.TheSilentGroup.Fluorine.ASObject dest, object src) {

            // The handler's isImport flag is copied onto every row sent to the import.
            dest["isImport"] = isImport;

            // Only reasonName, description and active, paired with the import names ReasonName,
            // Description and Active, are carried from the client row along with isImport; any
            // other field in the row is not passed to the import.
            addField(dest, (com.TheSilentGroup.Fluorine.ASObject) src, "ReasonName", "reasonName");
            addField(dest, (com.TheSilentGroup.Fluorine.ASObject) src, "Description", "description");
            addField(dest, (com.TheSilentGroup.Fluorine.ASObject) src, "Active", "active");

        } // addWriteOffReasonsFields

    } // WriteOffReasons
} // WJAPI.API
