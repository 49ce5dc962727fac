/*
 * Serves a notes widget through a remote object handler: it sets up module packages, lists an
 * entity's notes, inserts or updates a note, reorders notes and deletes them. Each public method
 * first calls initRequest and then checks the notes_view right, returning the response or an
 * access-denied response early. Writes that touch the Company entity or a company note also need
 * notes_edit. All stored procedure calls share the handler's d parameter set. Because
 * isCompanyNote clears and reuses d, it runs before a method adds its own parameters.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Notes
{
    //
    // Notes.Widget Module Methods
    //
    public class Notes : RemoteObjectHandler
    {
        private DBSession s = new DBSession();

        public ASObject loadModule(ASObject request)
        {
            if (!this.initRequest(request, true, false))
                return response;

            if (!this.checkAccess("", 0, "notes_view", true, false, false, ""))
                return this.setResponseAccessDenied();

            // The notes_view and notes_edit packages are set up only when loaded("loaded") returns
            // false, but the admin package list below is set up on every call that passes the
            // access check.
            if (!loaded("loaded"))
            {
                packageSetup(data, "", "notes_view,notes_edit", "", "", "");
            }

            // The package list is one comma-separated string, so the trailing commas on the first
            // two lines are what join the segments.
            string packageList = "adminsetup_templates,adminsetup,adminsetup_acctinfo,adminsetup_globaloptions,adminsetup_globaloptionslists,adminsetup_GLSettings,";
            packageList += "adminsetup_CM,adminsetup_timeoptions,adminsetup_media,adminsetup_specsheet,adminsetup_projrequest,adminsetup_forms,";
            packageList += "adminsetup_purchasing,adminsetup_custfields,adminsetup_glcompanyaccess,adminsetup_billing,gl_currencyrates,adminsetup_scheduleReports";
            string settingList = "UseBillingTitles,UseMedia,UseStatusOnDeliverables,UseStatusOnToDo,UseTypeOnToDo,UseGLCompany,UseClass,MultiCurrency";

            packageSetup(data, "", packageList, settingList, "", "");

            return this.response;
        }

        public ASObject getNotes(ASObject request)
        {
            if (!this.initRequest(request, true, false))
                return response;

            if (!this.checkAccess("", 0, "notes_view", true, false, false, ""))
                return this.setResponseAccessDenied();

            //
            // Request Notes
            //
            d.RemoveParameters(false);
            d.AddParameter("@Entity", parms["Entity"]);
            // this.companyKey is the alternative value given to OverrideBlank for EntityKey, so a
            // request without a key reads the company's notes.
            d.AddParameter("@EntityKey", u.OverrideBlank(parms["EntityKey"], this.companyKey, ""));
            this.addTable(d.ExecuteDataTable("sptNoteGetWidgetList"), "notes", "");
            this.setEndTime();
            return response;
        }

        public ASObject saveNotes(ASObject request)
        {
            if (!this.initRequest(request, true, false))
                return response;

            if (!this.checkAccess("", 0, "notes_view", true, false, false, ""))
                return this.setResponseAccessDenied();

            // Either an explicit Company entity or an existing note in the company's list requires
            // notes_edit. A null entity becomes an empty string here, so unlike updateNoteOrder it
            // does not count as Company.
            if ((Convert.ToString(parms["entity"]) == "Company" || isCompanyNote(((ASObject)parms["note"])["NoteKey"])) && !this.hasRight("notes_edit", true))
                return this.setResponseAccessDenied();

            ASObject note = (ASObject)parms["note"];
            // A blank or missing NoteKey becomes 0, which selects the insert branch below.
            long noteKey = u.OverrideBlank(note["NoteKey"], 0L, "");
            // The note body is passed through FormatHTML before it is stored, and both branches
            // send it as a Text parameter.
            string field = u.FormatHTML(u.OverrideBlank(note["NoteField"]));


            if (noteKey == 0)
            {
                //
                // Insert Note
                //
                d.RemoveParameters(false);
                // New notes get group key 0, while updates below pass DBNull for it.
                d.AddParameter("@NoteGroupKey", 0L);
                d.AddParameter("@Subject", u.OverrideBlank(note["Subject"]));
                d.AddParameter("@NoteField", SqlDbType.Text, field);
                d.AddParameter("@InactiveDate", u.DBValue(note["InactiveDate"]));
                // ToShortDateString uses the server's clock and current culture and drops the time
                // of day.
                d.AddParameter("@DateCreated", System.DateTime.Now.ToShortDateString());
                d.AddParameter("@CreatedBy", this.userKey);
                d.AddParameter("@DateUpdated", System.DateTime.Now.ToShortDateString());
                d.AddParameter("@UpdatedBy", this.userKey);
                // The output identity parameter is read only after ExecNonQuery. It turns noteKey
                // from 0 into the new row's key returned to the caller.
                d.AddIdentity("@oIdentity");
                d.AddParameter("@Entity", u.OverrideBlank(parms["entity"]));
                d.AddParameter("@EntityKey", u.OverrideBlank(parms["entityKey"], this.companyKey, ""));
                d.ExecNonQuery("sptNoteInsert");
                noteKey = d.GetIdentity("@oIdentity");
            }
            else
            {
                //
                // Update Note
                //
                d.RemoveParameters(false);
                d.AddParameter("@NoteKey", noteKey);
                d.AddParameter("@NoteGroupKey", DBNull.Value);
                d.AddParameter("@Subject", u.OverrideBlank(note["Subject"]));
                d.AddParameter("@NoteField", SqlDbType.Text, field);
                d.AddParameter("@InactiveDate", u.DBValue(note["InactiveDate"]));
                d.AddParameter("@DateUpdated", System.DateTime.Now.ToShortDateString());
                d.AddParameter("@UpdatedBy", this.userKey);
                d.AddParameter("@Entity", u.OverrideBlank(parms["entity"]));
                d.AddParameter("@EntityKey", u.OverrideBlank(parms["entityKey"], this.companyKey, ""));
                d.ExecNonQuery("sptNoteUpdate");
            }

            // The caller gets back the key of the inserted or updated note, along with the note
            // object as it was received.
            response["noteKey"] = noteKey;
            response["note"] = note;
            this.setEndTime();
            return response;
        }

        public ASObject updateNoteOrder(ASObject request)
        {
            if (!this.initRequest(request, true, false))
                return response;

            if (!this.checkAccess("", 0, "notes_view", true, false, false, ""))
                return this.setResponseAccessDenied();

            // Here a blank entity defaults to Company, so reordering without an entity always
            // needs notes_edit.
            if ((u.OverrideBlank(parms["entity"], "Company") == "Company" || isCompanyNote(parms["dragKey"])) && !this.hasRight("notes_edit", true))
                return this.setResponseAccessDenied();

            d.RemoveParameters(false);
            d.AddParameter("@Entity", u.OverrideBlank(parms["entity"], "Company"));
            d.AddParameter("@EntityKey", parms["entityKey"]);
            // dragKey is the note being moved and displayOrder is its new position. The
            // procedure's result set is returned as the "list" table.
            d.AddParameter("@InsertedNoteKey", parms["dragKey"]);
            d.AddParameter("@InsertedNoteOrder", parms["displayOrder"]);
            this.addTable(d.ExecuteDataTable("sptNoteUpdateOrder"), "list", "");

            return setResponse();
        }

        public ASObject deleteNote(ASObject request)
        {
            if (!this.initRequest(request, true, false))
                return response;

            if (!this.checkAccess("", 0, "notes_view", true, false, false, ""))
                return this.setResponseAccessDenied();

            if ((Convert.ToString(parms["entity"]) == "Company" || isCompanyNote(parms["noteKey"])) && !this.hasRight("notes_edit", true))
                return this.setResponseAccessDenied();

            d.RemoveParameters(false);
            // Only the key reaches the delete procedure. The entity value is used only in the
            // rights check above.
            d.AddParameter("@NoteKey", parms["noteKey"]);
            d.ExecNonQuery("sptNoteDelete");

            return setResponse();
        }

        // True when the key is one of the company's notes, the list getNotes shows for the company.
        private bool isCompanyNote(object noteKey)
        {
            // Clearing d here discards any parameters a caller had already added.
            d.RemoveParameters(false);
            d.AddParameter("@Entity", "Company");
            d.AddParameter("@EntityKey", this.companyKey);
            // The key is concatenated into a DataTable filter. For example, key 42 gives "NoteKey
            // = 42" and returns true if any company note row has that key, while a blank key
            // filters on 0.
            return d.ExecuteDataTable("sptNoteGetWidgetList").Select("NoteKey = " + u.OverrideBlank(noteKey, 0L, "")).Length > 0;
        }
    }
}
