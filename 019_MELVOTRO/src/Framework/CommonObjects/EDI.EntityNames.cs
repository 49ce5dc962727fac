/*
 * Turns flat import rows into address objects on a remote request, records per-row validation
 * errors, fills the header and detail column label maps, converts DataTables into lists of
 * ASObject rows, and maps each ImportType to the entity name, key field, ID field and display
 * label that the import uses. updateExistingAddr picks an address by name and passes it to
 * updateAddress, which copies prefixed row columns into it and attaches it to the request.
 * addRowError and addRowErrorObject write onto the row itself and set the shared hasErrors flag;
 * both stamp each error with GetEntity(impType). createColumnMaps and appendDetailColumnMaps fill
 * the shared columnMapValidationHeader and columnMapValidationDetail maps.
 * getArrayListFromDataTable uses IsNumeric and IsDate to decide how each cell is stored.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Security.Cryptography;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Framework.CommonObjects
{
    public partial class EDI
    {
        /// <summary>
        /// Finds the first address in addrList whose AddressName equals addrTargetName, using
        /// exact, case-sensitive string equality, and hands it to updateAddress. The matched
        /// element itself is passed on, so changes made downstream show up in that array entry. If
        /// nothing matches, an empty ASObject goes on instead, and updateAddress then treats it as
        /// new. For example, a row with HomeCity but no "Home" entry in addrList produces a new
        /// Home address with AddressKey 0.
        /// </summary>
        private void updateExistingAddr(ref RemoteObjectRequest req, ref ASObject row, string addrType, ref Array addrList, string addrTargetName)
        {
            int i;
            // Stays empty when no name matches, which is what makes updateAddress add AddressKey
            // and AddressName to it.
            ASObject addrTarget = new ASObject();

            // Linear scan that stops at the first match, so when two addresses share a name the
            // earlier one is updated.
            for (i = 0; i <= addrList.Length - 1; i++)
            {
                ASObject addr = (ASObject)addrList.GetValue(i);
                if (((Hashtable)addr)["AddressName"].ToString() == addrTargetName)
                {
                    addrTarget = addr;
                    break;
                }
            }
            // Runs whether or not a match was found; updateAddress itself decides whether the row
            // has anything for this address type.
            updateAddress(ref req, ref addrTarget, ref row, addrType);
        }

        /// <summary>
        /// Copies one address type's columns from a flat import row into addr and attaches addr to
        /// req, but only when the row has at least one column with that type's prefix. Row columns
        /// are named as the addrType prefix plus the field, such as "HomeCity" or
        /// "CompanyPostalCode". A recognized type adds two params: a boolean update flag and the
        /// address object. An addrType outside the five handled cases still has its fields copied
        /// into addr, but nothing is added to req.
        /// </summary>
        private void updateAddress(ref RemoteObjectRequest req, ref ASObject addr, ref ASObject row, string addrType)
        {

            // The non-short-circuit | evaluates all seven ContainsKey checks, and the block runs
            // if any one key is present, even with an empty value. For example, addrType "Home"
            // with a row holding only "HomeState" passes. A row with none of the seven keys is
            // skipped, so req gets neither the flag nor the address.
            if (((Hashtable)row).ContainsKey(addrType + "Address1") | ((Hashtable)row).ContainsKey(addrType + "Address2") | ((Hashtable)row).ContainsKey(addrType + "Address3") | ((Hashtable)row).ContainsKey(addrType + "City") | ((Hashtable)row).ContainsKey(addrType + "State") | ((Hashtable)row).ContainsKey(addrType + "PostalCode") | ((Hashtable)row).ContainsKey(addrType + "Country"))
            {
                // A null addrType becomes the empty string here and matches no case, so no flag is
                // set.
                switch (addrType ?? "")
                {
                   
                    // PersonalWork and Business raise the same updateBusiness flag, and below they
                    // are both sent under the businessAddress name.
                    case "PersonalWork":
                        {
                            req.addParam("updateBusiness", true);
                            break;
                        }

                    case "Business":
                        {
                            req.addParam("updateBusiness", true);
                            break;
                        }

                    case "Company":
                        {
                            req.addParam("updateCompany", true);
                            break;
                        }

                    case "Home":
                        {
                            req.addParam("updateHome", true);
                            break;
                        }

                    case "Other":
                        {
                            req.addParam("updateOther", true);
                            break;
                        }
                }

                // A target without AddressKey counts as new. It gets key 0 and, as its name, the
                // raw addrType such as "Company". An existing address keeps its key and name,
                // except that PersonalWork renames it below.
                if (!((Hashtable)addr).ContainsKey("AddressKey"))
                {
                    ((Hashtable)addr).Add("AddressKey", 0);
                    ((Hashtable)addr).Add("AddressName", addrType);
                }

                // Each call pairs the prefixed row column, for example "HomeAddress1", with the
                // plain address field name "Address1". fieldName is reassigned before every call
                // because it is passed by ref.
                string fieldName = "Address1";
                updateSingleField(row, ref addr, addrType +  "Address1", ref fieldName);
                fieldName = "Address2";
                updateSingleField(row, ref addr, addrType +  "Address2", ref fieldName);
                fieldName = "Address3";
                updateSingleField(row, ref addr, addrType +  "Address3", ref fieldName);
                fieldName = "City";
                updateSingleField(row, ref addr, addrType +  "City", ref fieldName);
                fieldName = "State";
                updateSingleField(row, ref addr, addrType +  "State", ref fieldName);
                fieldName = "PostalCode";
                updateSingleField(row, ref addr, addrType +  "PostalCode", ref fieldName);
                fieldName = "Country";
                updateSingleField(row, ref addr, addrType +  "Country", ref fieldName);

                // Runs only after all seven field copies, so the address attached to req has
                // already been filled from the row.
                switch (addrType ?? "")
                {
                    // Sets AddressName to "Personal Work" for both new and existing addresses. On
                    // a new address this replaces the "PersonalWork" written above. The address is
                    // then sent as businessAddress, like Business.
                    case "PersonalWork":
                        {
                                ((Hashtable)addr)["AddressName"] = "Personal Work";
                                req.addParam("businessAddress", addr);
                            break;
                        }

                    case "Business":
                        {
                            req.addParam("businessAddress", addr);
                            break;
                        }

                    case "Company":
                        {
                            // When the row's _updateMode is false or absent, the address is
                            // flagged as MainAddress before being sent. Convert.ToBoolean of a
                            // missing Hashtable entry, which is null, gives false. In update mode
                            // MainAddress is left as it is.
                            if (!Convert.ToBoolean(((Hashtable)row)["_updateMode"]))
                            {
                                ((Hashtable)addr).Add("MainAddress", true);
                            }
                            req.addParam("companyAddress", addr);
                            break;
                        }

                    case "Home":
                        {
                            req.addParam("homeAddress", addr);
                            break;
                        }

                    case "Other":
                        {
                            req.addParam("otherAddress", addr);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Splits validationColumnMap, whose values are Hashtables holding a "label" and an
        /// optional "section", into the header and detail label maps under the same key. A section
        /// of "detail" goes to the detail map, any other section goes to the header map, and
        /// entries with no section go to the header map. Example: key "Qty" with section "detail"
        /// and label "Quantity" gives columnMapValidationDetail["Qty"] = "Quantity", while key
        /// "Name" with only a label lands in the header map.
        /// </summary>
        private void createColumnMaps(Hashtable validationColumnMap)
        {
            Hashtable validationColumnMapItem;

            foreach (DictionaryEntry item in validationColumnMap)
            {
                validationColumnMapItem = (Hashtable)item.Value;

                if (validationColumnMapItem.ContainsKey("section"))
                {
                    // The section value passes through u.OverrideBlank before ToString and is
                    // compared to "detail" exactly, including case.
                    if (u.OverrideBlank(validationColumnMapItem["section"]).ToString() == "detail")
                    {
                        columnMapValidationDetail.Add(item.Key, validationColumnMapItem["label"]);
                    }

                    else
                    {
                        // Neither section branch checks for an existing key before Add, unlike the
                        // no-section branch below.
                        columnMapValidationHeader.Add(item.Key, validationColumnMapItem["label"]);
                    }
                }
                else
                {
                    // Entries without a section are skipped when the header map already holds
                    // their key, so the label stored first is kept.
                    if (!columnMapValidationHeader.Contains(item.Key))
                    {
                        columnMapValidationHeader.Add(item.Key, validationColumnMapItem["label"]);
                    }
                }
            }
        }

        /// <summary>
        /// Adds only "detail" entries whose key is not yet in the detail map. Entries with no
        /// section or another section are ignored, and the header map is never touched. Because of
        /// the Contains check, running this again with the same map adds nothing. Unlike
        /// createColumnMaps, it reads the section with a plain ToString.
        /// </summary>
        private void appendDetailColumnMaps(Hashtable validationColumnMap)
        {
            Hashtable validationColumnMapItem;

            foreach (DictionaryEntry item in validationColumnMap)
            {
                validationColumnMapItem = (Hashtable)item.Value;

                if (validationColumnMapItem.ContainsKey("section"))
                {
                    if (validationColumnMapItem["section"].ToString() == "detail")
                    {
                        if (!columnMapValidationDetail.Contains(item.Key))
                        {
                            columnMapValidationDetail.Add(item.Key, validationColumnMapItem["label"]);
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Records a validation message on the row itself by appending to the row's "errors" list
        /// and setting hasErrors. Each entry holds the message, the entity from GetEntity(impType)
        /// with the default usage, and rowindexOrKey, which defaults to 0. Example: with impType
        /// Vouchers the entity is "", because Unspecified matches no Vouchers case and GetEntity
        /// reaches its final return.
        /// </summary>
        private void addRowError(ref ASObject row, string errorText, long rowindexOrKey = 0)
        {
            // The list is created on the first error only, so rows without errors carry no
            // "errors" key, and later errors on the same row go into the same list.
            if (!((Hashtable)row).ContainsKey("errors"))
            {
                ((Hashtable)row)["errors"] = new ArrayList();
            }

            ASObject errorObject = new ASObject();
            ArrayList errors = (ArrayList)((Hashtable)row)["errors"];
            ((Hashtable)errorObject).Add("message", errorText);
            ((Hashtable)errorObject).Add("entity", GetEntity(impType));
            ((Hashtable)errorObject).Add("rowIndex", rowindexOrKey);
            // The row's ChildGridKey is copied only when the row has one, and then travels with
            // the error.
            if (((Hashtable)row).ContainsKey("ChildGridKey"))
            {
                ((Hashtable)errorObject).Add("ChildGridKey", ((Hashtable)row)["ChildGridKey"]);
            }
        
            errors.Add(errorObject);
            // Only ever set to true in this file.
            hasErrors = true;
        }

        /// <summary>
        /// Works like addRowError but takes the message and field from a prebuilt error object. A
        /// fresh ASObject is built, so only "message" and "field" are carried over and any other
        /// keys in errorObject are dropped. Entity, rowIndex and ChildGridKey come from this
        /// instance and row, exactly as in addRowError.
        /// </summary>
        private void addRowErrorObject(ref ASObject row, ASObject errorObject,  long rowindexOrKey = 0)
        {
            if (!((Hashtable)row).ContainsKey("errors"))
            {
                ((Hashtable)row)["errors"] = new ArrayList();
            }

            ASObject newErrorObject = new ASObject();
            ArrayList errors = (ArrayList)((Hashtable)row)["errors"];
            ((Hashtable)newErrorObject).Add("message", ((Hashtable)errorObject)["message"]);
            ((Hashtable)newErrorObject).Add("field", ((Hashtable)errorObject)["field"]);
            ((Hashtable)newErrorObject).Add("entity", GetEntity(impType));
            ((Hashtable)newErrorObject).Add("rowIndex", rowindexOrKey);
            if (((Hashtable)row).ContainsKey("ChildGridKey"))
            {
                ((Hashtable)newErrorObject).Add("ChildGridKey", ((Hashtable)row)["ChildGridKey"]);
            }

            errors.Add(newErrorObject);
            hasErrors = true;
        }
        
        /// <summary>
        /// Forwards a general, not row-bound, error to remoteObjectHandler and to u.ErrorAdd. When
        /// remoteObjectHandler is null nothing happens at all, so the message does not reach
        /// u.ErrorAdd either. The row index is sent as a string, for example 42 becomes "42".
        /// </summary>
        private void appendError(string message, string entity="", long rowindex=0, string errorType="")
        {
            if (remoteObjectHandler != null)
            {
                remoteObjectHandler.appendError(message, entity,rowindex.ToString(),errorType);
                u.ErrorAdd(message);
            }
        }

        /// <summary>
        /// Maps an import type and a usage to the entity name string used elsewhere in the import.
        /// The usage selects between variants: GetData mostly gives "table", Update gives the
        /// type's update name, and the custom-field usages give custom-field entity names. Types
        /// not listed, and some usages, yield "". "NotSupported" is a real return value, not an
        /// error. Casing differs between results, for example "contactData" for Update and
        /// "ContactData" otherwise.
        /// </summary>
        private string GetEntity (ImportType ImportType, EntityUsage EntityUseage = EntityUsage.Unspecified)
        {
            switch (ImportType)
            {
                case ImportType.Address:
                    {
                        return "address";
                    }
                // Returns "table" for every usage; the inner switch does not change the result.
                case ImportType.BillingItems:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                        }

                        return "table";
                    }
                // The custom-field detail usage is answered with the marker string "NotSupported";
                // every other usage gives "campaign".
                case ImportType.Campaign:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.CustomFieldsDetail:
                                {
                                    return "NotSupported";
                                }

                        }

                        return "campaign";
                    }
                case ImportType.Conversations:
                    {
                        return "data";
                    }

                case ImportType.Receipts:
                    {
                        return "receipt";
                    }

                // The Update and default results differ only in the case of the first letter;
                // custom fields use "Contact".
                case ImportType.Contacts:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.Update:
                                {
                                    return "contactData";
                                }
                            case EntityUsage.CustomFields:
                                {
                                    return "Contact";
                                }

                        }
                        return "ContactData";
                    }

                case ImportType.Deliverables:
                    {
                        return "deliverable";
                    }

                // Custom fields for opportunities resolve to "Lead"; Update and everything else
                // differ only in case.
                case ImportType.Opportunities:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.CustomFields:
                                {
                                    return "Lead";
                                }

                            case EntityUsage.Update:
                                {
                                    return "opportunity";
                                }
                        }
                        return "Opportunity";
                    }

                // The four item imports share one mapping: "table" for GetData and "Item" for
                // anything else.
                case ImportType.ExpenseReportItems:
                case ImportType.PurchaseItems:
                case ImportType.BroadcastItems:
                case ImportType.PrintItems:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                        }

                        return "Item";
                    }

                // GetData gives "tProject", header and general custom fields give "Project",
                // detail custom fields are not supported, and any other usage gives "project".
                case ImportType.Projects:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.CustomFields:
                            case EntityUsage.CustomFieldsHeader:
                                {
                                    return "Project";
                                }
                            case EntityUsage.CustomFieldsDetail:
                                {
                                    return "NotSupported";
                                }
                            case EntityUsage.GetData:
                                {
                                    return "tProject";
                                }

                        }

                        return "project";
                    }

                case ImportType.Request:
                    {
                        return "request";
                    }

                case ImportType.GLAccounts:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                        }

                        return "GLAccount";
                    }

                case ImportType.GLCompanies:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                        }

                        return "glCompany";
                    }

                case ImportType.TimeSheets:
                    {
                        return "timeEntry";
                    }

                // Same shape as Departments, Teams, Offices, SalesTax, ProjectStatus,
                // ProjectBillingStatus, PaymentTerms, ProjectTypes, CompanyTypes and
                // BillingGroups: "table" for GetData, the type name for Update, and "" for every
                // other usage, including Unspecified.
                case ImportType.GLClasses:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "GLClass";
                                }
                        }

                        return "";
                    }

                case ImportType.Departments:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "Department";
                                }
                        }

                        return "";
                    }

                // Both budget imports give "item" for every usage.
                case ImportType.FinancialBudgets:
                    {
                        return "item";
                    }

                case ImportType.LaborBudgets:
                    {
                        return "item";
                    }

                case ImportType.Teams:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "Team";
                                }
                        }

                        return "";
                    }

                case ImportType.Offices:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "Office";
                                }
                        }

                        return "";
                    }

                case ImportType.SalesTax:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "SalesTax";
                                }
                        }

                        return "";
                    }

                case ImportType.ProjectStatus:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "ProjectStatus";
                                }
                        }

                        return "";
                    }

                case ImportType.ProjectBillingStatus:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "ProjectBillingStatus";
                                }
                        }

                        return "";
                    }

                // The default label comes before the GetData case, but a C# switch chooses by
                // value, so GetData still yields "tProject". Every usage returns inside this
                // switch, giving the same results as Projects.
                case ImportType.ProjectUpdate:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.CustomFields:
                            case EntityUsage.CustomFieldsHeader:
                                {
                                    return "Project";
                                }
                            case EntityUsage.CustomFieldsDetail:
                                {
                                    return "NotSupported";
                                }
                            default:
                                {
                                    return "project";
                                }

                            case EntityUsage.GetData:
                                {
                                    return "tProject";
                                }
                        }
                    }

                case ImportType.ProjectTasks:
                    {
                        return "task";
                    }

                case ImportType.PaymentTerms:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "TermsDescription";
                                }
                        }

                        return "";
                    }

                case ImportType.ProjectEstimates:
                    {
                        return "header";
                    }

                case ImportType.ExpenseReports:
                    {
                        return "header";
                    }

                case ImportType.ProjectTypes:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "ProjectType";
                                }
                        }

                        return "";
                    }

                case ImportType.Publication:
                    {
                        return "publication";
                    }

                case ImportType.MiscProjectCosts:
                    {
                        return "misccost";
                    }

                // Only CustomFields gives the plural "Employees"; every other usage gives
                // "employee".
                case ImportType.Employees:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.CustomFields:
                                {
                                    return "Employees";
                                }
                            default:
                                {
                                    return "employee";
                                }
                        }
                    }

                case ImportType.JournalEntries:
                    {
                        return "JournalEntry";
                    }

                // For any usage other than the three listed, such as Unspecified or GetData, break
                // leaves the outer switch and the method returns "" at its end.
                case ImportType.Vouchers:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.Update:
                                {
                                    return "Voucher";
                                }
                            case EntityUsage.CustomFieldsHeader:
                                {
                                    return "PO_Header";
                                }
                            case EntityUsage.CustomFieldsDetail:
                                {
                                    return "PO_Detail";
                                }
                        }
                        break;
                    }

                // The three order imports share a mapping; unlisted usages break out to the final
                // "" like Vouchers.
                case ImportType.PurchaseOrders:
                case ImportType.InsertionOrders:
                case ImportType.BroadcastOrder:

                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.Update:
                                {
                                    return "PurchaseOrder";
                                }
                            case EntityUsage.CustomFieldsHeader:
                                {
                                    return "PO_Header";
                                }
                            case EntityUsage.CustomFieldsDetail:
                                {
                                    return "PO_Detail";
                                }
                        }
                        break;
                    }

                case ImportType.MediaPlans:
                    {
                        return "MediaPlan";
                    }

                case ImportType.MediaPlanVouchers:
                    {
                        return "MediaPlanVoucher";
                    }

                case ImportType.MediaPlanRelease:
                    {
                        return "MediaPlanRelease";
                    }

                case ImportType.Invoices:
                    {
                        return "Invoice";
                    }

                // Custom fields give "Company", Update gives "companyData", and anything else
                // gives "data".
                case ImportType.Companies:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.CustomFields:
                                {
                                    return "Company";
                                }

                            case EntityUsage.Update:
                                {
                                    return "companyData";
                                }
                        }

                        return "data";
                    }

                case ImportType.Activities:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.CustomFields:
                                {
                                    return "Activity";
                                }

                        }

                        return "activity";
                    }

                case ImportType.Todos:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.CustomFields:
                                {
                                    return "Activity";
                                }

                        }
                        return "todo";
                    }

                case ImportType.Services:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                        }

                        return "services";
                    }

                case ImportType.ItemRateSheets:
                    {
                        return "rateSheet";
                    }

                case ImportType.ServiceRateSheets:
                    {
                        return "rateSheet";
                    }

                case ImportType.TitleRateSheets:
                    {
                        return "rateSheet";
                    }

                case ImportType.StandardText:
                    {
                        return "standardText";
                    }

                case ImportType.VendorPayments:
                    {
                        return "payment";
                    }


                case ImportType.ProjectSpecSheets:
                    {
                        return "specSheet";
                    }

                case ImportType.RequestSpecSheets:
                    {
                        return "specSheet";
                    }

                case ImportType.Retainer:
                    {
                        return "retainer";
                    }

                case ImportType.Station:
                    {
                        return "station";
                    }

                // The three custom-field usages pick three different entities, so one lead import
                // can address lead, company and contact custom fields. Any other usage gives
                // "lead".
                case ImportType.Leads:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.CustomFields:
                                {
                                    return "Lead";
                                }

                            case EntityUsage.CustomFields2:
                                {
                                    return "Company";
                                }

                            case EntityUsage.CustomFields3:
                                {
                                    return "Contact";
                                }
                        }

                        return "lead";
                    }

                case ImportType.CreditCardCharges:
                    {
                        return "header";
                    }

                case ImportType.CreditCardTransactions:
                    {
                        return "CreditCardTrans";
                    }

                // Like Vouchers, usages other than GetData and Update break out and end with "".
                case ImportType.MediaMarkets:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "MediaMarket";
                                }
                        }
                        break;
                    }

                case ImportType.CompanyTypes:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "CompanyType";
                                }
                        }

                        return "";
                    }

                case ImportType.BillingGroups:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }

                            case EntityUsage.Update:
                                {
                                    return "billingGroup";
                                }
                        }

                        return "";
                    }

                // Any usage other than GetData gives "TitleName", not an Update-only name.
                case ImportType.Titles:
                    {
                        switch (EntityUseage)
                        {
                            case EntityUsage.GetData:
                                {
                                    return "table";
                                }
                        }
                        return "TitleName";
                    }

                case ImportType.Time:
                    {
                        return "time";
                    }

                // Covers every import type not listed, for example ActivityTypes, which does have
                // a key field in GetEntityKeyField.
                default:
                    {
                        return "";
                    }
            }

            // Reached only through the break statements in the Vouchers, order and MediaMarkets
            // cases.
            return "";
        }
        
        /// <summary>
        /// Returns the name of the key column for an import type. For types with header and detail
        /// records, Scope picks which key is returned. Types not listed fall back to "LineKey".
        /// Casing is not uniform, for example "contactKey", "requestKey", "stationKey" and
        /// "itemRateSheetKey" start in lower case.
        /// </summary>
        private string GetEntityKeyField(ImportType ImportType, ValidationScope Scope = ValidationScope.AllFields)
        {
            switch (ImportType)
            {
                case ImportType.ActivityTypes:
                    {
                        return "ActivityTypeKey";
                    }

                case ImportType.Address:
                    {
                        return "AddressKey";
                    }

                case ImportType.Leads:
                    {
                        return "LeadKey";
                    }

                case ImportType.ExpenseReportItems:
                case ImportType.PurchaseItems:
                case ImportType.BroadcastItems:
                case ImportType.PrintItems:
                    {
                        return "ItemKey";
                    }

                case ImportType.BillingItems:
                    {
                        return "WorkTypeKey";
                    }

                case ImportType.Campaign:
                    {
                        return "CampaignKey";
                    }

                // Only HeaderOnly gives CheckKey. The default AllFields, as well as DetailOnly,
                // gives CheckApplKey.
                case ImportType.Receipts:
                    {
                        if (Scope == ValidationScope.HeaderOnly)
                        {
                            return "CheckKey";
                        }
                        else
                        {
                            return "CheckApplKey";

                        }

                    }

                case ImportType.Conversations:
                    {
                        return "ActivityKey";
                    }

                case ImportType.CreditCardCharges:
                    {
                        return "VoucherKey";
                    }

                case ImportType.Departments:
                    {
                        return "DepartmentKey";
                    }

                case ImportType.Deliverables:
                    {
                        return "DeliverableKey";
                    }

                case ImportType.Projects:
                case ImportType.ProjectUpdate:
                    {
                        return "ProjectKey";
                    }

                case ImportType.GLAccounts:
                    {
                        return "GLAccountKey";
                    }

                case ImportType.GLCompanies:
                    {
                        return "GLCompanyKey";
                    }

                case ImportType.GLClasses:
                    {
                        return "ClassKey";
                    }

                // InsertionOrders and PurchaseOrders return the same key. BroadcastOrder is not
                // listed and gets "LineKey".
                case ImportType.InsertionOrders:
                    {
                        return "PurchaseOrderKey";
                    }

                case ImportType.ItemRateSheets:
                    {
                        return "itemRateSheetKey";
                    }

                case ImportType.FinancialBudgets:
                    {
                        return "GLBudgetKey";
                    }

                case ImportType.LaborBudgets:
                    {
                        return "LaborBudgetKey";
                    }

                case ImportType.Offices:
                    {
                        return "OfficeKey";
                    }

                // Opportunities share "LeadKey" with Leads.
                case ImportType.Opportunities:
                    {
                        return "LeadKey";
                    }

                case ImportType.PaymentTerms:
                    {
                        return "PaymentTermsKey";
                    }

                case ImportType.ProjectSpecSheets:
                    {
                        return "specSheetKey";
                    }

                case ImportType.ProjectStatus:
                    {
                        return "ProjectStatusKey";
                    }

                case ImportType.ProjectBillingStatus:
                    {
                        return "ProjectBillingStatusKey";
                    }

                case ImportType.ProjectTypes:
                    {
                        return "ProjectTypeKey";
                    }

                case ImportType.PurchaseOrders:
                    {
                        return "PurchaseOrderKey";
                    }

                case ImportType.Publication:
                    {
                        return "PublicationKey";
                    }

                case ImportType.Request:
                    {
                        return "requestKey";
                    }

                case ImportType.RequestSpecSheets:
                    {
                        return "specSheetKey";
                    }

                case ImportType.Retainer:
                    {
                        return "RetainerKey";
                    }

                case ImportType.SalesTax:
                    {
                        return "SalesTaxKey";
                    }

                case ImportType.Services:
                    {
                        return "ServiceKey";
                    }

                case ImportType.Station:
                    {
                        return "stationKey";
                    }

                case ImportType.Teams:
                    {
                        return "TeamKey";
                    }

                case ImportType.TimeSheets:
                    {
                        return "TimeKey";
                    }

                case ImportType.CompanyTypes:
                    {
                        return "CompanyTypeKey";
                    }

                case ImportType.BillingGroups:
                    {
                        return "BillingGroupKey";
                    }

                case ImportType.Titles:
                    {
                        return "TitleKey";
                    }

                case ImportType.MiscProjectCosts:
                    {
                        return "MiscCostKey";
                    }

                // The reverse default of Receipts: only DetailOnly gives the detail key, and
                // AllFields or HeaderOnly give "VoucherKey". MediaPlans, MediaPlanVouchers,
                // MediaPlanRelease and Invoices follow the same shape.
                case ImportType.Vouchers:
                    {
                        if (Scope == ValidationScope.DetailOnly)
                        {
                            return "VoucherDetailKey";
                        }
                        else
                        {
                            return "VoucherKey";
                        }
                    }

                case ImportType.MediaPlans:
                    {
                        if (Scope == ValidationScope.DetailOnly)
                        {
                            return "MediaPlanDetailKey";
                        }
                        else
                        {
                            return "MediaPlanKey";
                        }
                    }

                case ImportType.MediaPlanVouchers:
                    {
                        if (Scope == ValidationScope.DetailOnly)
                        {
                            return "MediaPlanVoucherDetailKey";
                        }
                        else
                        {
                            return "MediaPlanVoucherKey";
                        }
                    }

                // At detail scope a release uses the same "MediaPlanDetailKey" as MediaPlans.
                case ImportType.MediaPlanRelease:
                    {
                        if (Scope == ValidationScope.DetailOnly)
                        {
                            return "MediaPlanDetailKey";
                        }
                        else
                        {
                            return "MediaPlanReleaseKey";
                        }
                    }

                case ImportType.Invoices:
                    {
                        if (Scope == ValidationScope.DetailOnly)
                        {
                            return "InvoiceDetailKey";
                        }
                        else
                        {
                            return "InvoiceKey";
                        }
                    }

                case ImportType.Contacts:
                    {
                        return "contactKey";
                    }

                case ImportType.Employees:
                    {
                        return "UserKey";
                    }

                // Follows the Receipts shape: only HeaderOnly gives the header key, so the default
                // AllFields yields "JournalEntryDetailKey".
                case ImportType.JournalEntries:
                    {
                        if (Scope == ValidationScope.HeaderOnly)
                        {
                            return "JournalEntryKey";
                        }
                        else
                        {
                            return "JournalEntryDetailKey";
                        }

                    }

                case ImportType.Companies:
                    {
                        return "CompanyKey";
                    }

                case ImportType.ServiceRateSheets:
                    {
                        return "serviceRateSheetKey";
                    }
            }
            return "LineKey";
        }

        /// <summary>
        /// Returns the name of the field that identifies a record of the given type, such as a
        /// number, code, ID or name column. Types not listed, for example ProjectUpdate or
        /// Vouchers, give "". Contacts and Employees both use "UserID", and PaymentTerms uses
        /// "TermsDescription", the same string GetEntity returns for its Update usage.
        /// </summary>
        private string GetEntityID(ImportType ImportType)
        {
            switch (ImportType)
            {
                case ImportType.SalesTax:
                    {
                        return "SalesTaxID";
                    }

                case ImportType.Services:
                    {
                        return "ServiceCode";
                    }

                case ImportType.ExpenseReportItems:
                case ImportType.PurchaseItems:
                case ImportType.BroadcastItems:
                case ImportType.PrintItems:
                    {
                        return "ItemID";
                    }

                case ImportType.BillingItems:
                    {
                        return "WorkTypeID";
                    }

                case ImportType.Projects:
                    {
                        return "ProjectNumber";
                    }

                case ImportType.GLAccounts:
                    {
                        return "AccountNumber";
                    }

                case ImportType.GLCompanies:
                    {
                        return "GLCompanyID";
                    }

                case ImportType.GLClasses:
                    {
                        return "ClassID";
                    }

                case ImportType.Departments:
                    {
                        return "DepartmentName";
                    }

                case ImportType.Teams:
                    {
                        return "TeamName";
                    }

                case ImportType.Offices:
                    {
                        return "OfficeID";
                    }

                case ImportType.PaymentTerms:
                    {
                        return "TermsDescription";
                    }

                case ImportType.ProjectStatus:
                    {
                        return "ProjectStatusID";
                    }

                case ImportType.ProjectBillingStatus:
                    {
                        return "ProjectBillingStatusID";
                    }

                case ImportType.ProjectTypes:
                    {
                        return "ProjectTypeName";
                    }

                case ImportType.Contacts:
                case ImportType.Employees:
                    {
                        return "UserID";
                    }

                case ImportType.CompanyTypes:
                    {
                        return "CompanyTypeName";
                    }

                case ImportType.BillingGroups:
                    {
                        return "BillingGroupID";
                    }

                case ImportType.Titles:
                    {
                        return "TitleID";
                    }
            }

            return "";
        }

        /// <summary>
        /// Returns a display label for the identifying field of a type, mostly the GetEntityID name
        /// with spaces. Labels are not unique across types: BillingItems and Titles both give "ID",
        /// and both status types give "Status ID". Types not listed give "".
        /// </summary>
        private string GetAliasEntityID(ImportType ImportType)
        {
            switch (ImportType)
            {
                case ImportType.SalesTax:
                    {
                        return "Sales Tax ID";
                    }

                case ImportType.Services:
                    {
                        return "Service Code";
                    }

                case ImportType.ExpenseReportItems:
                case ImportType.PurchaseItems:
                case ImportType.BroadcastItems:
                case ImportType.PrintItems:
                    {
                        return "ItemID";
                    }

                case ImportType.BillingItems:
                    {
                        return "ID";
                    }

                case ImportType.Projects:
                    {
                        return "Project Number";
                    }

                case ImportType.GLAccounts:
                    {
                        return "Account Number";
                    }

                case ImportType.GLCompanies:
                    {
                        return "GL Company ID";
                    }

                case ImportType.GLClasses:
                    {
                        return "Class ID";
                    }

                case ImportType.Departments:
                    {
                        return "Department Name";
                    }

                case ImportType.Teams:
                    {
                        return "Team Name";
                    }

                case ImportType.Offices:
                    {
                        return "Office ID";
                    }

                case ImportType.PaymentTerms:
                    {
                        return "Payment Term";
                    }

                case ImportType.ProjectStatus:
                    {
                        return "Status ID";
                    }

                case ImportType.ProjectBillingStatus:
                    {
                        return "Status ID";
                    }

                case ImportType.ProjectTypes:
                    {
                        return "Project Type";
                    }

                case ImportType.Contacts:
                case ImportType.Employees:
                    {
                        return "User ID";
                    }

                case ImportType.BillingGroups:
                    {
                        return "Billing Group ID";
                    }

                case ImportType.Titles:
                    {
                        return "ID";
                    }
            }

            return "";
        }
        /// <summary>
        /// Converts each DataRow into an ASObject keyed by column name and returns them in table
        /// order. Each cell is handled by the first test it passes: column name ends in "key" (any
        /// case), then non-empty all-digit text, then text that parses as a date, then everything
        /// else. Example: "Amount" holding "125" takes the numeric path, while "12.50" fails
        /// IsNumeric because '.' is not a digit and is then tested with IsDate.
        /// </summary>
        protected ArrayList getArrayListFromDataTable(System.Data.DataTable dt, ArrayList ignoreFieldList = null)
        {
            ArrayList arr = new ArrayList();
            ASObject cols;
            foreach (DataRow item in dt.Rows)
            {
                 cols = new ASObject();
                foreach (DataColumn sub in dt.Columns)
                {
                    // This choice is made by column name only, so "CompanyKey" holding "ABC" still
                    // takes the key path.
                    if (sub.ColumnName.ToLower().EndsWith("key"))
                    {
                        // The ignore list is checked against the lowercased column name, so
                        // entries must be lowercase to match. An ignored column gets no entry at
                        // all in the row object.
                        if (ignoreFieldList != null)
                        {
                            if (!ignoreFieldList.Contains(sub.ColumnName.ToLower()))
                            {
                                cols.Add(sub.ColumnName, u.OverrideBlank(item[sub.ColumnName], 0L, ""));
                            }
                        }
                        else
                        {
                            // This special case for "time_key" and "timekey" applies only when no
                            // ignore list is given. Its value is turned into a string first and
                            // sent through the one-argument u.OverrideBlank instead of the 0L
                            // form.
                            if (sub.ColumnName.ToLower() == "time_key" | sub.ColumnName.ToLower() == "timekey")
                            {
                                cols.Add(sub.ColumnName, u.OverrideBlank(item[sub.ColumnName].ToString()));
                            }
                            else
                            {
                                cols.Add(sub.ColumnName, u.OverrideBlank(item[sub.ColumnName], 0L, ""));
                            }
                        }
                    }
                    else if (item[sub.ColumnName].ToString().Length > 0 && IsNumeric(item[sub.ColumnName].ToString()))
                    {
                        // Reached by non-key cells whose text is non-empty and all digits. The
                        // Length check is needed because IsNumeric returns true for an empty
                        // string.
                        if (ignoreFieldList != null)
                        {
                            if (!ignoreFieldList.Contains(sub.ColumnName.ToLower()))
                            {
                                cols.Add(sub.ColumnName, u.OverrideBlank(item[sub.ColumnName], 0.0, "", 2));
                            }
                        }
                        else
                        {
                            // With no ignore list, string-typed columns use the one-argument call,
                            // while other types get the numeric form with 0.0, "" and 2. So
                            // "00042" in a string column and 42 in an int column go through
                            // different calls.
                            if ((sub.DataType.Name.ToLower() == "string"))
                            {
                                cols.Add(sub.ColumnName, u.OverrideBlank(item[sub.ColumnName]));
                            }
                            else
                            {
                                cols.Add(sub.ColumnName, u.OverrideBlank(item[sub.ColumnName], 0.0, "", 2));
                            }
                        }
                    }

                    else if (IsDate(item[sub.ColumnName].ToString()))
                    {
                        // Date-parsable text keeps the original cell object, for example a
                        // DateTime, and does not pass through u.OverrideBlank.
                        if (ignoreFieldList != null)
                        {
                            if (!ignoreFieldList.Contains(sub.ColumnName.ToLower()))
                            {
                                cols.Add(sub.ColumnName, item[sub.ColumnName]);
                            }
                        }
                        else
                        {
                            cols.Add(sub.ColumnName, item[sub.ColumnName]);
                        }
                    }

                    else
                    {
                        // Covers everything left, including empty or DBNull cells in non-key
                        // columns, since their empty text fails both the numeric and the date
                        // test.
                        if (ignoreFieldList != null)
                        {
                            if (!ignoreFieldList.Contains(sub.ColumnName.ToLower()))
                            {
                                cols.Add(sub.ColumnName, u.OverrideBlank(item[sub.ColumnName], string.Empty));
                            }
                        }
                        else
                        {
                            cols.Add(sub.ColumnName, u.OverrideBlank(item[sub.ColumnName], string.Empty));
                        }
                    }
                }

                // A row object is added for every DataRow, even one whose columns were all
                // ignored, which leaves it empty.
                arr.Add(cols);
            }

            return arr;
        }

        /// <summary>
        /// char.IsNumber accepts Unicode numeric characters beyond 0 to 9, and rejects signs,
        /// decimal points and spaces, so "-5" and "1.0" give false. All on an empty sequence is
        /// true, so "" counts as numeric.
        /// </summary>
        public static bool IsNumeric(string value) => value.All(char.IsNumber);

        /// <summary>
        /// Uses DateTime.TryParse with the current culture and discards the parsed value, returning
        /// only whether parsing succeeded.
        /// </summary>
        public bool IsDate(string value)
        {
            System.DateTime dtDateTime;
            var TryParse = System.DateTime.TryParse(value, out dtDateTime);
            if (TryParse)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Runs when the garbage collector finalizes an EDI instance; its body is empty, so it
        /// frees nothing itself.
        /// </summary>
        ~EDI()
        {
        }
    }
}
