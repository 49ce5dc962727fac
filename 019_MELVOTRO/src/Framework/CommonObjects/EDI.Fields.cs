/*
 * Copies, merges and validates import rows for the partial EDI class, where each row and record is
 * an ASObject used as a Hashtable. getExistingDetail finds an earlier detail by key, while
 * updateFields and updateSingleField copy columns from an incoming row into a stored record;
 * custom-field columns are merged as nested tables rather than overwritten. getCF and validateCF
 * load a CustomFields set, fill it from the row, validate it and write it to the database,
 * recording any errors on the row. validateCF resets newCustomFieldKey and, for project imports,
 * stores CFchangedValuesList, which logCFs later reads to write one log event per change.
 * GetCFPrefix supplies the column prefix for each import type, and createValidateRow builds a
 * renamed copy of a row for the validation step.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using static GALTEVIO.Framework.Validation;
namespace MELVOTRO.Framework.CommonObjects
{
    public partial class EDI
    {
        /// <summary>
        /// Returns the first element whose keyName column, with blanks read as 0, equals key. An
        /// empty ASObject is returned when key is zero or negative or when nothing matches, so
        /// callers always get a non-null object.
        /// </summary>
        private ASObject getExistingDetail(long key, string keyName, ref Array existingDetailArray)
        {
            ASObject result = new ASObject();
            // A key of zero or below cannot match a stored detail, so the scan is skipped.
            if (key <= 0L)
            {
                return result;
            }
            foreach (ASObject od in existingDetailArray)
            {
                if (u.OverrideBlank(od[keyName], 0L) == key)
                {
                    return od;
                }
            }
            return result;
        }
        /// <summary>
        /// Copies row columns into rec according to validationScope. The columns named by the row's
        /// CF1Key, CF2Key and CF3Key entries hold nested custom-field tables and are merged rather
        /// than overwritten.
        /// </summary>
        private void updateFields(ref ASObject rec, ref ASObject row, ValidationFieldScope validationScope = ValidationFieldScope.AllFields)
        {
            string columnName = "";
            string projectCF1 = "";
            string projectCF2 = "";
            string projectCF3 = "";
            if (((Hashtable)row).ContainsKey("CF1Key"))
            {
                projectCF1 = System.Convert.ToString(row["CF1Key"]);
            }
            if (((Hashtable)row).ContainsKey("CF2Key"))
            {
                projectCF2 = System.Convert.ToString(row["CF2Key"]);
            }
            if (((Hashtable)row).ContainsKey("CF3Key"))
            {
                projectCF3 = System.Convert.ToString(row["CF3Key"]);
            }
            // In header-only scope, details is copied as a whole, and only those columns listed in
            // columnMapValidationHeader that the row actually has are copied.
            if (validationScope == ValidationFieldScope.HeaderFieldsOnly)
            {
                rec["details"] = row["details"];
                foreach (DictionaryEntry deThisColumn in columnMapValidationHeader)
                {
                    columnName = u.OverrideBlank(deThisColumn.Key);
                    if (columnName.Length > 0)
                    {
                        if (((Hashtable)row).ContainsKey(columnName)) rec[columnName] = row[columnName];
                    }
                }
            }
            else
            {
                // In every other scope, each row column is copied except the three custom-field
                // columns, which take the merge branch below.
                foreach (DictionaryEntry deThisColumn in (Hashtable)row)
                {
                    columnName = u.OverrideBlank(deThisColumn.Key);
                    if ((columnName == projectCF1) || (columnName == projectCF2) || (columnName == projectCF3))
                    {
                        // The cast assumes a custom-field column holds a table. A table without a
                        // values entry is neither merged nor copied.
                        if (Convert.ToBoolean(((Hashtable)row[columnName]).ContainsKey("values")))
                        {
                            Hashtable myhashtable2 = (Hashtable)((Hashtable)rec)[columnName];
                            Hashtable myhashtable3 = (Hashtable)((Hashtable)row)[columnName];
                            // If rec lacks the column, an empty container with an empty values
                            // table is created first, so the merge always has a target.
                            if (!((Hashtable)rec).ContainsKey(columnName))
                            {
                                ((Hashtable)rec).Add(columnName, new ASObject());
                                ((Hashtable)rec[columnName]).Add("values", new ASObject());
                                myhashtable2 = (Hashtable)((Hashtable)rec)[columnName];
                            }
                            // The fields list is replaced outright, while values below is merged.
                            myhashtable2["fields"] = myhashtable3["fields"];
                            // Values are merged key by key, so keys that exist only in rec
                            // survive. For example, rec values {f1:A, f2:B} merged with row values
                            // {f2:C} gives {f1:A, f2:C}.
                            if (!myhashtable2["values"].Equals(myhashtable3["values"]))
                            {
                                Hashtable myValuesTable = (Hashtable)myhashtable2["values"];
                                foreach (DictionaryEntry deTheseValues in (IEnumerable)myhashtable3["values"]) myValuesTable[deTheseValues.Key] = deTheseValues.Value;
                            }
                            myhashtable2["hier"] = myhashtable3["hier"];
                        }
                    }
                    else if (columnName.Length > 0)
                    {
                        ((Hashtable)rec)[columnName] = row[columnName];
                    }
                }
            }
        }
        /// <summary>
        /// Copies one column from row into dest under the name toField, and only when row has
        /// fromField. Exceptions are reported through appendError instead of being thrown.
        /// </summary>
        private void updateSingleField(ASObject row, ref ASObject dest, string fromField, ref string toField)
        {
            try
            {
                if (((Hashtable)row).ContainsKey(fromField))
                {
                    ((Hashtable)dest)[toField] = row[fromField];
                }
            }
            catch (Exception e)
            {
                appendError("updateSingleField: " + e.Message, "", 0L, "");
            }
        }
        /// <summary>
        /// Picks the field set in this order: a positive CustomFieldKey selects an existing
        /// instance through ObjectFieldSetKey; otherwise, when FieldSetKey is zero and entity is
        /// not empty, the set is looked up by entity and companyKey; otherwise a positive
        /// FieldSetKey is used. Data is then loaded and the prefixed row columns are applied.
        /// </summary>
        private CustomFields getCF(string entity, string prefix, ref ASObject row, long CustomFieldKey = 0L, long FieldSetKey = 0L)
        {
            string columnName;
            int prefixLength = prefix.Length;
            CustomFields cfThis = new CustomFields(ref this.s, this.u.GetConnectionString());
            if (CustomFieldKey > 0L)
            {
                cfThis.ObjectFieldSetKey = CustomFieldKey;
            }
            else if ((FieldSetKey == 0L) & (entity.Length > 0))
            {
                cfThis.FieldSetKey = cfThis.GetFieldSetKey(entity, this.companyKey);
            }
            else if (FieldSetKey > 0L)
            {
                cfThis.FieldSetKey = FieldSetKey;
            }
            cfThis.getData(false);
            foreach (DictionaryEntry deThisColumn in (Hashtable)row)
            {
                columnName = deThisColumn.Key.ToString();
                // A column must be strictly longer than the prefix to count, so a column named
                // exactly the prefix is ignored.
                if (columnName.Length > prefixLength)
                {
                    if (columnName.Substring(0, prefixLength) == prefix)
                    {
                        // The field name starts one character after the prefix, and empty values
                        // are skipped. For example, prefix "CF" and column "CF_Color" update field
                        // "Color".
                        if (row[columnName].ToString().Length > 0) cfThis.UpdateField(columnName.Substring(prefixLength + 1), Convert.ToString(row[columnName]), false);
                    }
                }
            }
            return cfThis;
        }
        /// <summary>
        /// Returns true and does nothing when there is neither an instance key nor a field set.
        /// Otherwise it loads the existing instance or creates a new one, copies the row's nested
        /// values onto the set's fields, validates, writes to the database, and returns false after
        /// adding cf.ErrorString to the row when errors remain.
        /// </summary>
        private bool validateCF(CustomFields cf, string cfKey, ref ASObject row, long customFieldKey, bool updateExisting = false)
        {
            string key;
            CFManager cfManager = new CFManager();
            // Reset first, so a key from an earlier row is never left behind when no new instance
            // is created.
            this.newCustomFieldKey = 0L;
            cf.ClearErrors();
            if (customFieldKey > 0L)
            {
                cf.ObjectFieldSetKey = customFieldKey;
                cf.getData(false);
            }
            else if (cf.FieldSetKey > 0L)
            {
                // The new instance key is kept in newCustomFieldKey for the caller.
                this.newCustomFieldKey = cf.CreateNew();
            }
            else
            {
                return true;
            }
            ASObject result = cfManager.loadCF(cf.FieldSetKey, 0L, false, (int)this.userKey, "", false, 0L);
            foreach (ASObject rowField in (IEnumerable)result["fields"])
            {
                ASObject rowCF = (ASObject)row[cfKey];
                // Values in the nested table are keyed "f" followed by FieldDefKey, for example
                // "f12", but they are written to the set by FieldName.
                key = "f" + rowField["FieldDefKey"];
                ASObject rowValues = (ASObject)rowCF["values"];
                if (Convert.ToBoolean(rowValues.ContainsKey(key)))
                {
                    cf.UpdateField(Convert.ToString(rowField["FieldName"]), this.u.OverrideBlank(rowValues[key]), false);
                }
            }
            cf.Validated = cf.Validate(updateExisting);
            cf.ForceUpdate = false;
            // The database write is attempted before ErrorCount is checked.
            cf.UpdateDatabase();
            if (cf.ErrorCount > 0L)
            {
                this.addRowError(ref row, cf.ErrorString, 0L);
                return false;
            }
            // Changed values are kept only for Projects and ProjectUpdate imports, and only when
            // there are no errors; logCFs reads them.
            if (this.impType == ImportType.Projects | this.impType == ImportType.ProjectUpdate)
            {
                this.CFchangedValuesList = cf.ChangedValues;
            }
            return true;
        }
        /// <summary>
        /// Writes one "CF_Field Changed" event per entry in CFchangedValuesList against the
        /// project. The project number is left empty when no project row is found, and nothing is
        /// logged when the list is null.
        /// </summary>
        private void logCFs(long projectKey)
        {
            string description = string.Empty;
            DataRow dr = this.f.GetProjectRow(projectKey);
            string projectNumber = string.Empty;
            if (dr != null)
            {
                projectNumber = this.u.OverrideBlank(dr["ProjectNumber"], string.Empty);
            }
            if (CFchangedValuesList != null)
            {
                foreach (var change in CFchangedValuesList)
                {
                    description = "Custom Field " + change;
                    this.f.LogEvent(this.companyKey, this.userKey, "Project", projectKey, "CF_Field Changed", projectKey, description, projectNumber, "", 0L);
                }
            }
        }
        /// <summary>
        /// Maps the import type, and for some types the scope, to the column prefix that getCF
        /// matches. For Leads and Opportunities, the default CustomFieldsDetail scope falls through
        /// to "CF_".
        /// </summary>
        private string GetCFPrefix(ImportType ImportType, EntityUsage Scope = EntityUsage.CustomFieldsDetail)
        {
            switch (ImportType)
            {
                case ImportType.Leads:
                case ImportType.Opportunities:
                    switch (Scope)
                    {
                        case EntityUsage.CustomFields:
                            return "CF_Lead_";
                        case EntityUsage.CustomFields2:
                            return "CF_Company_";
                        case EntityUsage.CustomFields3:
                            return "CF_Contact_";
                        default:
                            return "CF_";

                    }
                case ImportType.Activities:
                    return "CF_Activity_";
                case ImportType.Contacts:
                    return "CF_Contact_";
                case ImportType.Projects:
                    // For projects, only the header scope has a prefix; any other scope returns a
                    // marker prefix.
                    if (Scope == EntityUsage.CustomFieldsHeader)
                    {
                        return "CF_Project_";
                    }
                    else
                    {
                        return "CF_NOT_SUPPORTED_";
                    }
                case ImportType.Employees:
                    return "CF_Employees_";
                case ImportType.Companies:
                    return "CF_Company_";
                case ImportType.PurchaseOrders:
                case ImportType.InsertionOrders:
                case ImportType.BroadcastOrder:
                    // Purchase, insertion and broadcast orders share the PO header and detail
                    // prefixes with Vouchers below.
                    if (Scope == EntityUsage.CustomFieldsHeader)
                    {
                        return "CF_PO_Header_";
                    }
                    else
                    {
                        return "CF_PO_Detail_";
                    }
                case ImportType.Vouchers:
                    if (Scope == EntityUsage.CustomFieldsHeader)
                    {
                        return "CF_PO_Header_";
                    }
                    else
                    {
                        return "CF_PO_Detail_";
                    }
                default:
                    return "CF_";
            }
        }
        /// <summary>
        /// Returns true only for a non-null object that implements IValidation.
        /// </summary>
        private bool entityModuleImplementsIValidation(object entityModule)
        {
            if (entityModule != null)
            {
                if (entityModule is IValidation)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// When validateRowMap is set, only mapped keys plus tagged and errors are copied, with
        /// mapped keys renamed; for example, with a map Qty to Quantity, the row {Qty:5, Note:x}
        /// becomes {Quantity:5}. Without a map, every key except _updateMode is copied.
        /// </summary>
        private ASObject createValidateRow(ref ASObject row)
        {
            ASObject re = new ASObject();
            foreach (DictionaryEntry entry in (Hashtable)row)
            {
                string key = Convert.ToString(entry.Key);
                if (this.validateRowMap != null)
                {
                    if (this.validateRowMap.Contains(key) | key == "tagged" | key == "errors")
                    {
                        string key2;
                        if ((key == "tagged") | (key == "errors"))
                        {
                            key2 = key;
                        }
                        else
                        {
                            key2 = Convert.ToString(this.validateRowMap[key]);
                        }
                        re[key2] = entry.Value;
                    }
                }
                else if (key != "_updateMode") //This one is not meant for validate function. 
                {
                    re[key] = entry.Value;
                }
                // The details entry is always rebuilt, even when the map omits it. Each element is
                // converted through createValidateDetail and replaces any copy made above, and the
                // cast requires details to be an object array.
                if (key == "details")
                {
                    System.Collections.ArrayList A = new System.Collections.ArrayList();
                    object[] itemValue = (object[])entry.Value;
                    int i = 0;
                    while (i <= (int)(Convert.ToInt32(itemValue.Length) - 1))
                    {
                        // i is passed by reference, so the loop continues from whatever value
                        // createValidateDetail leaves in it, plus one.
                        A.Add(this.createValidateDetail(ref itemValue, ref i));
                        i++;
                    }
                    re["details"] = A.ToArray();
                }
            }
            return re;
        }
    }
}
