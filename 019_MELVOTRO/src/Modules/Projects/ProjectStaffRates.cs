/*
 * Updates the hourly rate on project staff assignments from edited lines, and supplies import
 * validation rules for the same data. updateEDI checks the prjEditTeam right and converts the
 * lines entry to an ASObject. It then hands that object to the inherited updateDM, with
 * AssignmentKey as the key field and this class's update and delete callbacks, and stores the key
 * map it returns. prepImport and validateData report success when the Validation object records no
 * row errors.
 */
using System;
using GALTEVIO.Framework;
using static GALTEVIO.Framework.DataManager;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Projects
{
    public class ProjectStaffRates : RemoteObjectHandler, IValidation
    {
        DBSession s = new DBSession();
        bool _forAPI = false;
        string _apiVerb = "";

        public ProjectStaffRates()
        {
            _forAPI = false;
        }

        public ProjectStaffRates(bool forAPI, string verb = "")
        {
            // The verb is stored in upper case and stays empty when none is given.
            _forAPI = forAPI;
            if (verb.Length > 0)
                _apiVerb = verb.ToUpper();
        }

        public ASObject updateEDI(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("prjEditTeam"))
                return setResponseAccessDenied();

            UpdateMethodCall update = updateProjectStaffRates;

            response["keyMap"] = updateDM(unboxASObject(parms, "lines"), "lines", "AssignmentKey", ref update, updateProjectStaffRates, deleteProjectStaffRates, false);

            return setResponse();
        }

        /// <summary>
        /// The entry under key as an ASObject; a plain Hashtable is copied into one.
        /// </summary>
        private ASObject unboxASObject(ASObject source, string key)
        {
            object value = source[key];
            // Null or an existing ASObject is returned as is; any type other than Hashtable fails
            // the cast.
            if (value == null || value is ASObject) return (ASObject)value;
            ASObject result = new ASObject();
            foreach (System.Collections.DictionaryEntry entry in (System.Collections.Hashtable)value)
                result[entry.Key] = entry.Value;
            return result;
        }

        private long updateProjectStaffRates(ASObject dataItem)
        {
            // Only a positive AssignmentKey triggers sptAssignmentUpdate. The key is returned in
            // every case, so a line without a key yields 0 and makes no database call.
            var assignmentKey = (int)u.OverrideBlank(dataItem["AssignmentKey"], 0);
            if (assignmentKey > 0)
            {
                d.RemoveParameters();
                d.AddParameter("@AssignmentKey", (long)assignmentKey);
                d.AddParameter("@HourlyRate", u.OverrideBlank(dataItem["HourlyRate"], 0.0, "", 2));
                d.ExecNonQuery("sptAssignmentUpdate");
            }

            return assignmentKey;

        }

        private void deleteProjectStaffRates(ASObject dataItem)
        {
            // Deleting a line runs the same rate update as saving it, so no assignment is removed
            // here.
            updateProjectStaffRates(dataItem);
        }

        public bool prepImport(ref Validation validation)
        {
            // The handler takes its company and user keys from the validation context before the
            // rules run, and the user key is then stamped as the row's UserKey.
            companyKey = validation.companyKey;
            userKey = validation.userKey;

            validation.validLength("ProjectNumber", 100);
            validation.validNumber("HourlyRate", 0.0, false);

            validation.setEntityKey("UserKey", userKey);

            return !validation.rowErrorsExist;
        }

        public bool validateData(ref Validation validation)
        {
            validation.required("HourlyRate");
            validation.required("UserKey");
            validation.required("ProjectKey");

            return !validation.rowErrorsExist;
        }
    }
}
