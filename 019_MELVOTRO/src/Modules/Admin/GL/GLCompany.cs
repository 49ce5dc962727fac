/*
 * Handles administration of GL companies belonging to the logged-in companyKey. It lists them with
 * their addresses, access rows and invoice/estimate template lookups, loads or saves one, and
 * deletes one. It also maintains which entities may use a GL company and stores or clears its
 * report logo. Each public method starts with initRequest and usually a rights check, then reuses
 * the shared command object d, clearing its parameters before every command. isOwnGLCompany
 * confirms a GL company key belongs to companyKey before a load or delete, and isInFolder keeps
 * logo deletion inside the logos folder. updateEntityList sends each posted row through
 * updateGLCompanyAccess, which inserts or deletes an access row depending on its Selected flag.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using GALTEVIO.Framework;
using MELVOTRO.Framework.Utility;
using System.Collections.Generic;
using com.TheSilentGroup.Fluorine;
using System.IO;

namespace MELVOTRO.Modules.Admin.GL
{
    public class GLCompany : RemoteObjectHandler, IValidation
    {
        public ASObject loadGLCompanies(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("", 0, "adminsetup_globaloptionslists"))
            {
                return setResponseAccessDenied();
            }

            //init
            packageSetup(data, "", "", "UseBillingTitles,ShowICTSetup,ShowInactiveInCriteria,LayoutFromGLCompany,EnableInvoiceEstimateLayouts", "", "");

            //query data

            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            // The three result tables are taken by position, so the stored procedure must return
            // companies, addresses and access rows in that order.
            DataSet ds = d.ExecuteDataset("sptGLCompanyGetAllDetails");
            addTable(ds.Tables[0], "glcompanies", "");
            addTable(ds.Tables[1], "addresses", "");
            addTable(ds.Tables[2], "glcompanyaccess", "");


            //set up layout filter
            ASObject init = (ASObject)data["init"];
            // This relies on packageSetup above having placed an init object with a prefs entry in
            // data, so the order of these steps matters.
            ASObject prefs = (ASObject)init["prefs"];

            // When ShowInactiveInCriteria is true, the filter is empty and inactive templates are
            // listed. When it is false or blank, the filter is "Active".
            string activeFilter = Convert.ToBoolean(u.OverrideBlank(prefs["ShowInactiveInCriteria"], false, "")) ? "" : "Active";

            //add a list object
            data.Add("lists", new ASObject());

            //grab lists and add to the list object
            d.RemoveParameters(false);
            // spInitLoad is asked for one named list at a time with a null CheckTime. The block
            // below repeats the call for estimate templates, and both lists share activeFilter.
            d.AddParameter("@List", "tInvoiceTemplate", 0, 0);
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.AddParameter("@UserKey", userKey, 0, 0);

            dt = d.ExecuteDataTable("spInitLoad");
            ((ASObject)data["lists"]).Add("tInvoiceTemplate", LookupUtils.packageLookupList(dt, "TemplateName", "InvoiceTemplateKey", "", "", activeFilter, false, false, 0, "All", "", "", false, 0, "Is Blank"));

            d.RemoveParameters(false);
            d.AddParameter("@List", "tEstimateTemplate", 0, 0);
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.AddParameter("@UserKey", userKey, 0, 0);

            dt = d.ExecuteDataTable("spInitLoad");
            ((ASObject)data["lists"]).Add("tEstimateTemplate", LookupUtils.packageLookupList(dt, "TemplateName", "EstimateTemplateKey", "", "", activeFilter, false, false, 0, "All", "", "", false, 0, "Is Blank"));

            //set response and return data
            data["companyKey"] = companyKey;
            return setResponse();
        }

        public ASObject loadGLCompany(ASObject request)
        {
            if (!initRequest(request)) return response;

            //get data
            long GLCompanyKey = u.OverrideBlank(parms["GLCompanyKey"], 0, "");
            // A key of 0, including a blank one, skips the ownership check and is passed straight
            // to sptGLCompanyGet. Any other key must belong to the current company.
            if (GLCompanyKey != 0 && !isOwnGLCompany(GLCompanyKey))
            {
                return setResponseAccessDenied();
            }

            d.RemoveParameters(false);
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0);
            ASObject glCompany = d.ExecuteASObject(CommandType.StoredProcedure, "sptGLCompanyGet");

            data["GLCompany"] = glCompany;
            return setResponse();
        }

        //access
        public ASObject loadGLCompanyAccess(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("", 0, "adminsetup_glcompanyaccess"))
            {
                return setResponseAccessDenied();
            }

            //set up parameters
            string entity = u.OverrideBlank((parms["Entity"]));
            long entityKey = u.OverrideBlank(parms["EntityKey"], 0, "");

            //init
            packageSetup(data, "", "", "", "", "");

            //pull table
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.AddParameter("@Entity", entity, 0, 0);
            d.AddParameter("@EntityKey", entityKey, 0, 0);
            dt = d.ExecuteDataTable("sptGLCompanyAccessGetListForEntity");
            addTable(dt, "GLCompanyList", "");

            return setResponse();
        }

        //lists
        public ASObject loadLists(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("", 0, "adminsetup_globaloptionslists"))
            {
                return setResponseAccessDenied();
            }

            //set up parameters
            object glCompanyKey = ((Hashtable)parms)["glCompanyKey"];

            //pull table
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0);
            dt = d.ExecuteDataTable("sptGLCompanyAccessGetListForGLCompany");
            addTable(dt, "entityList", "");

            return setResponse();
        }

        //update
        public ASObject updateGLCompany(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("", 0, "adminsetup_globaloptionslists"))
            {
                return setResponseAccessDenied();
            }

            // Any exception while building or running the update, such as a missing glCompany
            // object, is reported through appendError, and a response is still returned.
            ASObject glCompany = (ASObject)parms["glCompany"];
            try
            {
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.OverrideBlank(glCompany["GLCompanyKey"], 0, ""), 0, 0);
                d.AddParameter("@GLCompanyID", SqlDbType.VarChar, 50, u.DBValue(glCompany["GLCompanyID"]), 0, 0);
                d.AddParameter("@GLCompanyName", u.DBValue(glCompany["GLCompanyName"]), 0, 0);
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(glCompany["Active"], 0, ""), 0, 0);
                // Optional foreign keys go through u.DBValue with 0L as the second argument. Text
                // fields use the single-argument form.
                d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(glCompany["AddressKey"], 0L), 0, 0);
                d.AddParameter("@PrintedName", u.DBValue(glCompany["PrintedName"]), 0, 0);
                d.AddParameter("@WebSite", SqlDbType.VarChar, 100, u.DBValue(glCompany["WebSite"]), 0, 0);
                d.AddParameter("@Phone", SqlDbType.VarChar, 50, u.DBValue(glCompany["Phone"]), 0, 0);
                d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(glCompany["Fax"]), 0, 0);
                d.AddParameter("@Email", SqlDbType.VarChar, 100, u.DBValue(glCompany["Email"]), 0, 0);
                d.AddParameter("@EINNumber", SqlDbType.VarChar, 30, u.DBValue(glCompany["EINNumber"]), 0, 0);
                d.AddParameter("@StateEINNumber", SqlDbType.VarChar, 30, u.DBValue(glCompany["StateEINNumber"]), 0, 0);
                d.AddParameter("@BankAccountKey", SqlDbType.Int, 16, u.DBValue(glCompany["BankAccountKey"], 0L), 0, 0);
                d.AddParameter("@LayoutKey", SqlDbType.Int, 16, u.DBValue(glCompany["LayoutKey"], 0L), 0, 0);
                d.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(glCompany["InvoiceTemplateKey"], 0L), 0, 0);
                d.AddParameter("@EstimateTemplateKey", SqlDbType.Int, 16, u.DBValue(glCompany["EstimateTemplateKey"], 0L), 0, 0);
                //forex
                d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(glCompany["CurrencyID"]), 0, 0);
                d.AddParameter("@DefaultEmailInvoiceMessage", u.OverrideBlank(glCompany["DefaultEmailInvoiceMessage"]), 0, 0);
                d.AddParameter("@GLCoDefaultCCReceiptMessage", u.OverrideBlank(glCompany["GLCoDefaultCCReceiptMessage"]), 0, 0);

                d.ExecNonQuery("sptGLCompanyUpdate");

                long ret = d.ReturnValue;
                // -1 means the GL company ID is already taken. Any other value, including the key
                // of a new or updated row, is passed back unchanged.
                switch (ret) {
                    case -1:
                        appendError("This Company ID already exists.");
                        break;

                    default:
                        break;
                }

                // The return value is stored even when it is -1, so the client gets the error code
                // in GLCompanyKey.
                data["GLCompanyKey"] = ret;
                response["GLCompanyKey"] = ret;
            }
            catch (Exception error)
            {
                appendError(error.Message);
            }

            return setResponse();
        }

        public ASObject deleteGLCompany(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("", 0, "adminsetup_globaloptionslists"))
            {
                return setResponseAccessDenied();
            }

            object glCompanyKey = ((Hashtable)parms)["glCompanyKey"];
            // Only a GL company owned by the current companyKey may be deleted. Any other key gets
            // access denied before the delete runs.
            if (!isOwnGLCompany(glCompanyKey))
            {
                return setResponseAccessDenied();
            }
            d.RemoveParameters(false);
            d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0);
            d.ExecNonQuery("sptGLCompanyDelete");

            if (d.ReturnValue < 0)
            {
                // Codes -1 to -8 each name the kind of record that blocks the delete. Any other
                // negative code sets results to false with no message.
                switch (d.ReturnValue)
                {
                    case -1:
                        appendError("The company could not be deleted because there are GL Transactions posted to this company.");
                        break;
                    case -2:
                        appendError("The company could not be deleted because there are Vendor Invoices entered to this company.");
                        break;
                    case -3:
                        appendError("The company could not be deleted because there are Client Invoices entered to this company.");
                        break;
                    case -4:
                        appendError("The company could not be deleted because there are Payments entered to this company.");
                        break;
                    case -5:
                        appendError("The company could not be deleted because there are Receipts entered to this company.");
                        break;
                    case -6:
                        appendError("The company could not be deleted because there are Journal Entries entered to this company.");
                        break;
                    case -7:
                        appendError("The company could not be deleted because there are Projects entered to this company.");
                        break;
                    case -8:
                        appendError("The company could not be deleted because there are Media Estimates entered to this company.");
                        break;
                    default:
                        break;
                }
                data["results"] = false;
            }
            else
            {
                data["results"] = true;
            }
            return setResponse();
        }

        //save accessible companies
        public ASObject updateEntityList(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("", 0, "adminsetup_glcompanyaccess"))
            {
                return setResponseAccessDenied();
            }

            // The update delegate is passed by ref as null, and no delete handler is given. Every
            // row goes through updateGLCompanyAccess, and updateDM's return value is discarded.
            DataManager dm = new DataManager((ASObject)parms["entityList"]);
            DataManager.UpdateMethodCall method = null;
            updateDM(dm, "tGLCompanyAccess", "EntityKey", ref method, updateGLCompanyAccess, null);

            return setResponse();
        }

        private long updateGLCompanyAccess(ASObject item)
        {
            // Convert.ToBoolean turns a null Selected into false, so a row without the flag has
            // its access removed. The method returns the entity key for inserts and 0 for deletes.
            bool isSelected = Convert.ToBoolean(item["Selected"]);
            long entityKey = 0;
            if (isSelected)
            {
                entityKey = insertGLCompanyAccess(item);
            }
            else
            {
                deleteGLCompanyAccess(item);
            }
            return entityKey;
        }

        private void deleteGLCompanyAccess(ASObject item)
        {
            string entity = Convert.ToString(item["Entity"]);
            // Keys are narrowed to int, so values outside the Int32 range throw OverflowException.
            int entityKey = Convert.ToInt32(item["EntityKey"]);
            int GLCompanyKey = Convert.ToInt32(item["GLCompanyKey"]);
            d.RemoveParameters(false);
            d.AddParameter("@Entity", entity, 0, 0);
            d.AddParameter("@EntityKey", entityKey, 0, 0);
            d.AddParameter("GLCompanyKey", GLCompanyKey, 0, 0);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.ExecNonQuery("sptGLCompanyAccessDeleteOne");
        }

        private long insertGLCompanyAccess(ASObject item)
        {
            string entity = Convert.ToString(item["Entity"]);
            int entityKey = Convert.ToInt32(item["EntityKey"]);
            int GLCompanyKey = Convert.ToInt32(item["GLCompanyKey"]);
            //SQL insert query               
            d.RemoveParameters(false);
            d.AddParameter("@Entity", entity, 0, 0);
            d.AddParameter("@EntityKey", entityKey, 0, 0);
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.ExecNonQuery("sptGLCompanyAccessInsert");
            return entityKey;
        }

        public ASObject saveLogos(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("", 0, "adminsetup_globaloptionslists"))
            {
                return setResponseAccessDenied();
            }

            //set up parameters

            d.RemoveParameters(false);

            d.AddParameter("@companyKey", companyKey, 0, 0);
            d.AddParameter("@glCompanyKey", ((Hashtable)parms)["glCompanyKey"], 0, 0);
            // Convert.ToString turns a missing reportLogo into an empty string, so that is stored
            // instead of null.
            d.AddParameter("@reportLogo", (object)Convert.ToString(((Hashtable)parms)["reportLogo"]), 0, 0);

            // The text update is parameterized and limited by both CompanyKey and GLCompanyKey, so
            // it touches at most the one matching GL company of this company.
            String sql = "Update tGLCompany Set ReportLogo = @reportLogo ";

            sql += "Where CompanyKey = @companyKey";
            sql += " and GLCompanyKey =@glCompanyKey ";

            d.ExecNonQuery(CommandType.Text, sql, true);

            return setResponse();
        }

        public ASObject removeLogo(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("", 0, "adminsetup_globaloptionslists"))
            {
                return setResponseAccessDenied();
            }

            //set up parameters
            #region Set Parameters
            string logoPath = u.GetAppSetting("CommonFilePath") + @"logos\";
            string logoName = u.OverrideBlank((parms["fileName"]));
            // A blank glCompanyKey becomes 0 through OverrideBlank.
            long glCompanyKey = u.OverrideBlank(parms["glCompanyKey"], 0, "");
            #endregion
            //remove the file
            try
            {
                // An empty file name skips the file delete, but the database reference is still
                // cleared below.
                if (logoName.Length > 0)
                {
                    string logoFile = u.EndsWith(logoPath, "\\") + logoName;
                    // A name such as "..\\other.png" resolves outside the logos folder and fails
                    // isInFolder, so no file is deleted. A file that does not exist is silently
                    // skipped.
                    if (isInFolder(logoPath, logoFile) && File.Exists(logoFile))
                    {
                        File.Delete(logoFile);
                    }
                }

                //remove from database
                d.RemoveParameters(false);

                d.AddParameter("@companyKey", companyKey, 0, 0);
                d.AddParameter("@glCompanyKey", glCompanyKey, 0, 0);

                String sql = "Update tGLCompany Set ReportLogo = null";

                sql += " Where CompanyKey = @companyKey";
                sql += " and GLCompanyKey = @glCompanyKey";

                d.ExecNonQuery(CommandType.Text, sql, true);
            }
            catch (Exception)
            {
                // Any failure in the file or database step is reported as the code "-5". Because
                // both steps share this try, an exception during the file delete also skips the
                // database update.
                appendError("-5");
            }
            return setResponse();
        }

        private bool isOwnGLCompany(object glCompanyKey)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0);
            // The row comes back only if the GL company key is paired with the current CompanyKey.
            ASObject row = d.ExecuteASObject(CommandType.Text, "select GLCompanyKey from tGLCompany where CompanyKey = @CompanyKey and GLCompanyKey = @GLCompanyKey");
            // No row, or a row without GLCompanyKey, means the key is not owned by the current
            // company.
            return row != null && row["GLCompanyKey"] != null;
        }

        private static bool isInFolder(string folder, string path)
        {
            // An empty folder resolves to the current directory. A separator is appended so a root
            // like "C:\files\logos" cannot match "C:\files\logos2\a.png".
            string root = Path.GetFullPath(string.IsNullOrEmpty(folder) ? "." : folder);
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                root += Path.DirectorySeparatorChar;
            }
            // The candidate is normalized first, so "C:\files\logos\..\a.png" becomes
            // "C:\files\a.png" and fails. The comparison ignores case.
            return Path.GetFullPath(path).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        private void updateCompanyAccess(long GLCompanyKey, string entity, List<int> entityKeys)
        {
            //execute sproc with check for uniqueness
            try
            {
                // Turning AutoCloseConnection off keeps one connection open across all the
                // inserts, so they can be committed or rolled back together.
                d.AutoCloseConnection = false;
                foreach (int item in entityKeys)
                {
                    //SQL insert query               
                    d.RemoveParameters(false);
                    d.AddParameter("@Entity", entity, 0, 0);
                    d.AddParameter("@EntityKey", item, 0, 0);
                    d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0);
                    d.AddParameter("@CompanyKey", companyKey, 0, 0);
                    d.ExecNonQuery("sptGLCompanyAccessInsert");
                }

                // Both the success path and the catch path close the connection and set
                // AutoCloseConnection back to true, so later calls on d behave normally.
                d.CommitTransaction();
                d.CloseConnection();
                d.AutoCloseConnection = true;
            }
            catch (Exception ex)
            {
                //rollback
                d.RollbackTransaction();
                d.CloseConnection();
                d.AutoCloseConnection = true;
                appendError(ex.Message);
            }
        }
        //EDI integration
        public ASObject updateEDI(ASObject request)
        {
            if (!initRequest(request)) return response;

            // updateGLCompany runs its own initRequest, rights check and save on the same request
            // before this method builds the response.
            updateGLCompany(request);
            return setResponse();
        }

        public Boolean prepImport(ref Validation validation)
        {
            Functions f = new Functions();
            validation.validLength("GLCompanyName", 500);
            validation.validLength("GLCompanyID", 50);
            validation.validLength("PrintedName", 500);
            validation.validLength("Phone", 50);
            validation.validLength("Fax", 50);
            validation.validLength("EINNumber", 30);
            validation.validLength("StateEINNumber", 30);
            validation.validLength("WebSite", 100);
            // AddressKey and BankAccountKey are resolved through Functions lookups. The bank
            // account must be a GL account of type Bank.
            validation.setEntityKey("AddressKey", f.ValidAddressName(validation.companyKey, validation.getFieldValue("AddressKey"), -1), false);
            validation.setEntityKey("BankAccountKey", f.ValidGLAccount(validation.companyKey, validation.getFieldValue("BankAccountKey"),
            GLAccountType.Bank, false, -1, 0, 0), false);
            validation.validBoolean("Active");
            return !(validation.rowErrorsExist);
        }

        public Boolean validateData(ref Validation validation)
        {
            // Only name and ID are required. All other fields may be empty on import.
            validation.required("GLCompanyName");
            validation.required("GLCompanyID");
            return !(validation.rowErrorsExist);
        }
    }

}
