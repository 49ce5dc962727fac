/*
 * Loads a company's standard setup data into the database: Load methods read rows from the tables
 * collection and pass each row to an Insert helper, and every helper runs one named procedure on
 * d. Every helper first calls RemoveParameters(false) on d, then adds its own parameters, so d
 * holds state for only one call at a time. The helpers that return a key read @oIdentity after
 * ExecNonQuery, so the read must follow the execution. Load methods report progress by appending
 * HTML fragments to msbStatus. A failing row is caught there and not rethrown, and the rows after
 * it are skipped.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;

using GALTEVIO;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin
{
	public partial class LoadSettings : RemoteObjectHandler
	{
        /// <summary>
        /// Reads the POTypes rows, translates each row's header and detail field set keys through
        /// mhFieldSets, and inserts one purchase order type per row for companyKey.
        /// </summary>
        protected void LoadPOTypes()
        {
            // The cast sits outside the try block, so a tables entry of the wrong type throws
            // InvalidCastException to the caller instead of being reported in msbStatus.
            Array VectPOTypes = (System.Array)tables["POTypes"];
            try {

                // Each element is cast to ASObject. A row of another type throws inside the try,
                // and rows already inserted before it remain in the database.
                foreach (ASObject item in VectPOTypes) {

                    // The fallback of 0L given to OverrideNull marks "no header field set", which
                    // skips the mhFieldSets lookup below.
                    long lHeaderFieldSetKey = u.OverrideNull(item["HeaderFieldSetKey"], 0L);
                    long lHeaderFieldSetKeyActual;
                    // Only a positive source key is translated. For example, a row with
                    // HeaderFieldSetKey 12, where mhFieldSets maps 12 to 57, inserts the type with
                    // 57. A key of 0 or less passes 0 without touching the map.
                    if (lHeaderFieldSetKey > 0)
                    {
                        lHeaderFieldSetKeyActual = Convert.ToInt64(mhFieldSets[lHeaderFieldSetKey]);
                    }
                    else
                    {
                        lHeaderFieldSetKeyActual = 0;
                    }
                    // Same translation as the header key, done separately so a type can have a
                    // header field set with no detail set, or the reverse.
                    long lDetailFieldSetKey = u.OverrideNull(item["DetailFieldSetKey"], 0L);
                    long lDetailFieldSetKeyActual;
                    if (lDetailFieldSetKey > 0)
                    {
                        lDetailFieldSetKeyActual = Convert.ToInt64(mhFieldSets[lDetailFieldSetKey]);
                    }
                    else
                    {
                        lDetailFieldSetKeyActual = 0;
                    }

                    string POTypeName = u.OverrideNull(item["PurchaseOrderTypeName"], "");
                    string POTypeDescription = u.OverrideNull(item["Description"], "");
                    // companyKey is passed in explicitly here. InsertPOType takes the company as
                    // an argument rather than reading the field, unlike the other helpers.
                    InsertPOType(this.companyKey, POTypeName, POTypeDescription, lHeaderFieldSetKeyActual, lDetailFieldSetKeyActual);
                    
                }
                // Appended only after every row has been inserted. Any exception replaces this
                // line with the error text.
                this.msbStatus.Append("<br>Loaded PO Types ");
            } catch (Exception exc) {
                this.msbStatus.Append("<br>PO Types Error: ");
                this.msbStatus.Append(exc.Message);
            }
        }
        /// <summary>
        /// Replaces all customized terms for companyKey: the existing rows are deleted, then one
        /// row is inserted for each StringCompany entry.
        /// </summary>
        protected void LoadStringCompany()
        {

            // The cast and the delete both run before the try, so a failure in either reaches the
            // caller rather than msbStatus.
            Array VectStringCompany = (System.Array)tables["StringCompany"];
            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
            // The delete must come before the inserts, or the new rows would be removed too. If
            // the loop later fails, the company keeps only the terms inserted before the failing
            // row.
            this.d.ExecNonQuery("sptStringCompanyDeleteAll");

            try
            {
                 foreach (ASObject item in VectStringCompany)
                {

                    // Each of the four texts falls back to an empty string, so a missing field is
                    // stored as "" rather than skipping the row.
                    string sStringID = u.OverrideNull(item["StringID"], "");
                    string sStringSingular = u.OverrideNull(item["StringSingular"], "");
                    string sStringPlural = u.OverrideNull(item["StringPlural"], "");
                    string sStringDropDown = u.OverrideNull(item["StringDropDown"], "");

                    InsertStringCompany(this.companyKey, sStringID, sStringSingular, sStringPlural, sStringDropDown);
                    
                }
                this.msbStatus.Append("<br>Loaded Customized Terms");
            }
            catch (Exception exc)
            {
                this.msbStatus.Append("<br> Customized Terms Error: ");
                this.msbStatus.Append(exc.Message);
            }
        }
        /// <summary>
        /// Inserts one payment type per PaymentType row. Prefix falls back to "" and Active falls
        /// back to true, but the key and name are read without fallbacks.
        /// </summary>
        protected void LoadPaymentType()
        {

            Array vectPaymentTypes = (Array)tables["PaymentType"];

            try
            {
                foreach (ASObject item in vectPaymentTypes)
                {

                    // The (long) cast unboxes, so it succeeds only when the stored value is a
                    // boxed long. An int or null throws, and the exception is caught below, which
                    // stops the rest of the rows.
                    InsertPaymentType((long)item["PaymentType"],
                        u.OverrideNull(item["Prefix"], ""),
                        (bool)u.OverrideNull(item["Active"], true),
                        (string)item["PaymentTypeName"]);
                }
                this.msbStatus.Append("<br>Loaded Payment Types");
            }
            catch (Exception exc)
            {
                this.msbStatus.Append("<br>Payment Types Error: ");
                this.msbStatus.Append(exc.Message);
            }
        }
        private long InsertSecurityGroup(string sGroupName, string sStandardDesktop, int iChangeLayout, int iChangeDesktop, int iChangeWindow)
        {

            d.RemoveParameters(false);
            d.AddParameter("@GroupName", SqlDbType.VarChar, 100, sGroupName, 0, 0);
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey, 0, 0);
            // The size argument is sStandardDesktop.Length, so sStandardDesktop must not be null.
            // An empty string gives a size of 0.
            d.AddParameter("@StandardDesktop", SqlDbType.Text, sStandardDesktop.Length, sStandardDesktop, 0,0);
            d.AddParameter("@ChangeLayout", SqlDbType.Int, 16, iChangeLayout, 0,0);
            d.AddParameter("@ChangeDesktop", SqlDbType.Int, 16, iChangeDesktop,0,0 );
            d.AddParameter("@ChangeWindow", SqlDbType.Int, 16, iChangeWindow,0,0);
            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("spLoadStandardSecurityGroup");
            return d.GetIdentity("@oIdentity");
        }

        /// <summary>
        /// Links one right to a security group by sending the fixed entity type "Security Group"
        /// with the group key as the entity key.
        /// </summary>
        protected void InsertRights(long mlSecurityGroupKey, long mlRightKey)
        {

            this.d.RemoveParameters(false);
            this.d.AddParameter("@EntityType", SqlDbType.VarChar, 100, "Security Group", 0, 0);
            this.d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlSecurityGroupKey, 0, 0);
            this.d.AddParameter("@RightKey", SqlDbType.VarChar, 100, mlRightKey, 0, 0);
            this.d.AddIdentity( "@oIdentity");
            this.d.ExecNonQuery("sptRightAssignedInsert");
        }
        /// <summary>
        /// Creates a field definition for companyKey and returns its new key. That key is the
        /// lFieldDefKey that InsertFieldSetField expects.
        /// </summary>
        protected long InsertFormField(string sEntity, string sFieldName, int lType,
            string sCaption, int lSize, long lMinSize, long lMaxSize, long lTextRows, 
            string sValues, long lRequired, long lOnlyAuthorEdit)
        {

            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            this.d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sEntity);
            this.d.AddParameter("@FieldName", SqlDbType.VarChar, 75, sFieldName);
            // Description, Hint, MapTo and the three DisplayWhen parameters are always null.
            // Active and DisplayViewMode are always 1, so every field created here starts active
            // with no conditional display.
            this.d.AddParameter("@Description", SqlDbType.VarChar, 300, DBNull.Value);
            this.d.AddParameter("@DisplayType", SqlDbType.Int, 16, lType);
            this.d.AddParameter("@Caption", SqlDbType.VarChar, 75, sCaption);
            this.d.AddParameter("@Hint", SqlDbType.VarChar, 300, DBNull.Value);
            this.d.AddParameter("@Size", SqlDbType.Int, 16, lSize);
            this.d.AddParameter("@MinSize", SqlDbType.Int, 16, lMinSize);
            this.d.AddParameter("@MaxSize", SqlDbType.Int, 16, lMaxSize);
            this.d.AddParameter("@TextRows", SqlDbType.Int, 16, lTextRows);
            this.d.AddParameter("@ValueList", SqlDbType.VarChar, 3000, sValues);
            this.d.AddParameter("@Required", SqlDbType.Int, 16, lRequired);
            this.d.AddParameter("@Active", 1);
            this.d.AddParameter("@OnlyAuthorEdit", SqlDbType.Int, 16, lOnlyAuthorEdit);
            this.d.AddParameter("@MapTo", SqlDbType.Int, 16, DBNull.Value);
            this.d.AddParameter("@DisplayViewMode", 1);
            this.d.AddParameter("@DisplayWhen", SqlDbType.TinyInt, 16, DBNull.Value);
            this.d.AddParameter("@DisplayWhenFieldDefKey", SqlDbType.TinyInt, 16, DBNull.Value);
            this.d.AddParameter("@DisplayWhenValue", DBNull.Value);
            this.d.AddIdentity("@oIdentity");
            this.d.ExecNonQuery("spCF_tFieldDefInsert");
            return this.d.GetIdentity("@oIdentity");
        }
        /// <summary>
        /// Adds a field to a form layout by field name at the given display order. It returns
        /// nothing, so the caller must already know lFormLayoutKey.
        /// </summary>
        protected void InsertFormLayoutDetail(long lFormLayoutKey, string sFieldName, long lDisplayOrder)
        {
            this.d.RemoveParameters(false);
            this.d.AddParameter("@FormLayoutKey", SqlDbType.Int, 16, lFormLayoutKey);
            this.d.AddParameter("@FieldName", SqlDbType.VarChar, 75, sFieldName);
            this.d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder);
            this.d.AddIdentity("@oIdentity");
            this.d.ExecNonQuery("sptFormLayoutDetailInsert");

        }
        protected void InsertFormLayout( string sLayoutName)
        {

            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            this.d.AddParameter("@LayoutName", SqlDbType.VarChar, 100, sLayoutName);
            this.d.AddIdentity("@oIdentity");

            this.d.ExecNonQuery( "sptFormLayoutInsert");



        }

        /// <summary>
        /// Creates a form definition for companyKey that always starts active. The int flags and
        /// mlDefaultFormLayoutKey are passed through unchanged.
        /// </summary>
        protected void InsertForm(string msFormName, string msFormPrefix, string msDescription, int miWorkingLevel, int miformType, int miOnlyAuthorCanClose, int miOnlyAuthorEditDate, int miOnlyAuthOrAssignCanEdit, int miNotifyAssignee, int miNotifyAuthorOnClose, int miNotifyAuthorOnUpdate, int miOnlyAuthorEdit, long mlDefaultFormLayoutKey, string msDisplayColor)
        {
            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            this.d.AddParameter("@FormName", SqlDbType.VarChar, 100, msFormName);
            this.d.AddParameter("@FormPrefix", SqlDbType.VarChar, 10, msFormPrefix);
            this.d.AddParameter("@Description", SqlDbType.VarChar, 500, msDescription);
            this.d.AddParameter("@WorkingLevel", SqlDbType.Int, 16, miWorkingLevel);
            this.d.AddParameter("@Active", 1);
            this.d.AddParameter("@FormType", SqlDbType.Int, 16, miformType);
            this.d.AddParameter("@OnlyAuthorCanClose", SqlDbType.Int, 16, miOnlyAuthorCanClose);
            this.d.AddParameter("@OnlyAuthorEditDate", SqlDbType.Int, 16, miOnlyAuthorEditDate);
            this.d.AddParameter("@OnlyAuthOrAssignCanEdit", SqlDbType.Int, 16, miOnlyAuthOrAssignCanEdit);
            this.d.AddParameter("@NotifyAssignee", SqlDbType.Int, 16, miNotifyAssignee);
            this.d.AddParameter("@NotifyAuthorOnClose", SqlDbType.TinyInt, 16, miNotifyAuthorOnClose);
            this.d.AddParameter("@NotifyAuthorOnUpdate", SqlDbType.TinyInt, 1, miNotifyAuthorOnUpdate);
            this.d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 1, miOnlyAuthorEdit);
            this.d.AddParameter("@DefaultFormLayoutKey", SqlDbType.Int, 16, mlDefaultFormLayoutKey);
            this.d.AddParameter("@DisplayColor", SqlDbType.VarChar, 20, msDisplayColor);
            this.d.AddIdentity("@oIdentity");
            this.d.ExecNonQuery("sptFormDefInsert");

        }
        /// <summary>
        /// Returns the new field set key, or -1 when companyKey already has a field set with this
        /// associated entity and name. In that case nothing is inserted.
        /// </summary>
        protected long InsertFieldSet(long lEntityKey, string sEntity, string sName)
        {

            this.d.RemoveParameters(false);
            // The lookup filters on company, entity and name only, not on lEntityKey. A second set
            // named "Y" for entity "X" returns -1 even under a different owner.
            this.d.AddParameter("@CompanyKey", this.companyKey);
            this.d.AddParameter("@AssociatedEntity", sEntity);
            this.d.AddParameter("@FieldSetName", u.OverrideBlank(sName, ""));
            DataTable dt = this.d.ExecuteDataTable("spCF_tFieldSetGetByName");
            // Any matching row counts, so with two existing matches the result is still -1.
            // Callers must check for -1 before passing the key to InsertFieldSetField.
            if( dt.Rows.Count > 0) 
            {
                return -1;

            }
             else {

                // The lookup's parameters are cleared before the insert parameters are added.
                // Otherwise the two sets would mix on d.
                this.d.RemoveParameters(false);
                this.d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, lEntityKey);
                this.d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sEntity);
                // The lookup sends the name through OverrideBlank, but the insert sends sName as
                // given.
                this.d.AddParameter("@FieldSetName", SqlDbType.VarChar, 75, sName);
                // The creating user is recorded from userKey, while the company comes from the
                // lookup's companyKey.
                this.d.AddParameter("@UserKey", SqlDbType.Int, 16, this.userKey);
                this.d.AddIdentity("@oIdentity");
                this.d.ExecNonQuery("spCF_tFieldSetInsert");
                return this.d.GetIdentity("@oIdentity");
            }
		}
        /// <summary>
        /// Places an existing field definition into a field set at a display order. Both keys must
        /// already exist, for example as returned by InsertFieldSet and InsertFormField.
        /// </summary>
        protected void InsertFieldSetField(long lFieldSetKey, long lFieldDefKey, long lDisplayOrder)
        {

            this.d.RemoveParameters(false);
            this.d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, lFieldSetKey);
            this.d.AddParameter("@FieldDefKey", SqlDbType.Int, 16, lFieldDefKey);
            // DisplayOrder is declared as TinyInt, which in SQL Server holds 0 to 255, so orders
            // outside that range cannot be stored in this column.
            this.d.AddParameter("@DisplayOrder", SqlDbType.TinyInt, 16, lDisplayOrder);
            this.d.ExecNonQuery("spCF_tFieldSetFieldInsert");
        }
        /// <summary>
        /// Inserts an expense type for companyKey. The sales account and class go through DBValue,
        /// while the expense account is sent as given.
        /// </summary>
        protected void InsertExpenseType(string sExpenseID, string sDescription, string sExpenseAccountNumber, string sWorkTypeID, string sSalesAccountNumber, string sClassID)
        {

            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            this.d.AddParameter("@Description", SqlDbType.VarChar, 100, sDescription);
            this.d.AddParameter("@ExpenseID", SqlDbType.VarChar, 50, sExpenseID);
            this.d.AddParameter("@ExpenseGLAccount", SqlDbType.VarChar, 100, sExpenseAccountNumber);
            this.d.AddParameter("@SalesGLAccount", SqlDbType.VarChar, 100, u.DBValue(sSalesAccountNumber));
            this.d.AddParameter("@ClassID", SqlDbType.VarChar, 100, u.DBValue( sClassID));
            // An empty sWorkTypeID is sent as null. A null sWorkTypeID throws
            // NullReferenceException here before any parameter reaches the database.
            if (sWorkTypeID.Length == 0)
            {
                this.d.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, DBNull.Value);
            }
            else
            {
                this.d.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, sWorkTypeID);
            }
            this.d.ExecNonQuery("spLoadStandardExpenseType");

        }
        /// <summary>
        /// Inserts a work type for companyKey with a standard price of ZeroValue and a null
        /// description and class.
        /// </summary>
        protected void InsertWorkType(string sWorktypeID, string sWorkTypeName, string sAccountNumber)
        {
            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            this.d.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, sWorktypeID);
            this.d.AddParameter("@WorkTypeName", SqlDbType.VarChar, 200, sWorkTypeName);
            this.d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value);
            this.d.AddParameter("@StandardPrice", this.d.ZeroValue );
            this.d.AddParameter("@GLAccount", SqlDbType.VarChar, 100, sAccountNumber);
            this.d.AddParameter("@ClassID", SqlDbType.VarChar, 100, DBNull.Value );
            this.d.ExecNonQuery( "spLoadStandardWorkType");

        }

        /// <summary>
        /// Inserts a purchase order type with the five caller values sent through DBValue. Every
        /// label is an empty string, both text keys are null, markup is ZeroValue and Active is 1.
        /// </summary>
        protected void InsertPOType(long lCompanyKey, string sPurchaseOrderTypeName, string sDescription,
            long lHeaderFieldSetKey, long lDetailFieldSetKey)
        {
            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(lCompanyKey));
            this.d.AddParameter("@PurchaseOrderTypeName", SqlDbType.VarChar, 200, u.DBValue( sPurchaseOrderTypeName));
            this.d.AddParameter("@Description", SqlDbType.VarChar, 1000, u.DBValue( sDescription));
            // LoadPOTypes passes 0 here when a row has no field set, so this value is 0 whenever
            // no field set was mapped.
            this.d.AddParameter("@HeaderFieldSetKey", SqlDbType.Int, 16, u.DBValue(lHeaderFieldSetKey));
            this.d.AddParameter("@DetailFieldSetKey", SqlDbType.Int, 16, u.DBValue(lDetailFieldSetKey));
            this.d.AddParameter("@StandardHeaderTextKey", SqlDbType.Int, 16, DBNull.Value);
            this.d.AddParameter("@StandardFooterTextKey", SqlDbType.Int, 16, DBNull.Value);
            this.d.AddParameter("@MarkupType", this.d.ZeroValue);
            this.d.AddParameter("@SubjectLabel", SqlDbType.VarChar, 50, "");
            this.d.AddParameter("@QtyLabel", SqlDbType.VarChar, 50, "");
            this.d.AddParameter("@UnitCostLabel", SqlDbType.VarChar, 50, "");
            this.d.AddParameter("@UserDate1Label", SqlDbType.VarChar, 50, "");
            this.d.AddParameter("@UserDate2Label", SqlDbType.VarChar, 50, "");
            this.d.AddParameter("@UserDate3Label", SqlDbType.VarChar, 50, "");
            this.d.AddParameter("@UserDate4Label", SqlDbType.VarChar, 50, "");
            this.d.AddParameter("@UserDate5Label", SqlDbType.VarChar, 50, "");
            this.d.AddParameter("@UserDate6Label", SqlDbType.VarChar, 50, "");
            this.d.AddParameter("@Active", 1);
            this.d.AddIdentity("@oIdentity");

            this.d.ExecNonQuery("sptPurchaseOrderTypeInsert");
        }

        /// <summary>
        /// Inserts a service for companyKey with the hourly cost and five rates as Money values.
        /// Description1 through Description5 are always null.
        /// </summary>
        protected void InsertService(string sServiceCode, string sDescription,
            decimal cHourlyCost, decimal cHourlyRate1, decimal cHourlyRate2,
            decimal cHourlyRate3, decimal cHourlyRate4, decimal cHourlyRate5,
            string sWorkTypeID, string sGLAccountNumber, string sClassID)
        {

            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            this.d.AddParameter("@ServiceCode", SqlDbType.VarChar, 50, sServiceCode);
            this.d.AddParameter("@Description", SqlDbType.VarChar, 100, sDescription);
        
            this.d.AddParameter("@HourlyRate1", SqlDbType.Money, 16, cHourlyRate1 );
            this.d.AddParameter("@HourlyRate2", SqlDbType.Money, 16, cHourlyRate2);
            this.d.AddParameter("@HourlyRate3", SqlDbType.Money, 16, cHourlyRate3);
            this.d.AddParameter("@HourlyRate4", SqlDbType.Money, 16, cHourlyRate4);
            this.d.AddParameter("@HourlyRate5", SqlDbType.Money, 16, cHourlyRate5);
            this.d.AddParameter("@Active", 1);
            this.d.AddParameter("@Description1", SqlDbType.VarChar, 100, DBNull.Value);
            this.d.AddParameter("@Description2", SqlDbType.VarChar, 100, DBNull.Value);
            this.d.AddParameter("@Description3", SqlDbType.VarChar, 100, DBNull.Value);
            this.d.AddParameter("@Description4", SqlDbType.VarChar, 100, DBNull.Value);
            this.d.AddParameter("@Description5", SqlDbType.VarChar, 100, DBNull.Value);
            // sWorkTypeID is sent as given, while the GL account and class go through DBValue.
            this.d.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, sWorkTypeID);
            this.d.AddParameter("@GLAccountNumber", SqlDbType.VarChar, 100, u.DBValue( sGLAccountNumber));
            this.d.AddParameter("@ClassID", SqlDbType.VarChar, 50, u.DBValue(sClassID));
            this.d.AddParameter("@HourlyCost", SqlDbType.Money, 16, cHourlyCost);
            this.d.ExecNonQuery("spLoadStandardService");
        }
        /// <summary>
        /// Inserts an item for companyKey. An empty unit description or work type ID becomes null,
        /// and a null string for either throws NullReferenceException at its Length check.
        /// </summary>
        protected void InsertItem(string sItemID, string sItemType, string sItemName, 
            decimal cUnitCost, decimal cUnitRate, string sUnitDescription, 
            string sWorkTypeID, string sExpenseAccountNumber, decimal dQuantityOnHand,
            string sSalesAccountNumber, string sClassID)
        {
            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            this.d.AddParameter("@ItemID", SqlDbType.VarChar, 50, sItemID );
            this.d.AddParameter("@ItemName", SqlDbType.VarChar, 100, sItemName);
            this.d.AddParameter("@UnitCost", SqlDbType.Money, 16, cUnitCost);
            this.d.AddParameter("@UnitRate", SqlDbType.Money, 16, cUnitRate);
            // This empty check turns an empty unit description into null, while the sales account
            // and class rely on DBValue instead.
            if (sUnitDescription.Length == 0)
            {
                this.d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, DBNull.Value);
            }
            else
            {
                this.d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, sUnitDescription);
            }
            this.d.AddParameter("@StandardDescription", SqlDbType.VarChar, 1000, DBNull.Value);
            if (sWorkTypeID.Length == 0)
            {
                this.d.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, DBNull.Value);
            }
            else
            {
                this.d.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, sWorkTypeID);
            }
            this.d.AddParameter("@ExpenseAccountNumber", SqlDbType.VarChar, 100, sExpenseAccountNumber);
            this.d.AddParameter("@SalesAccountNumber", SqlDbType.VarChar, 100, u.DBValue(sSalesAccountNumber));
            this.d.AddParameter("@ClassID", SqlDbType.VarChar, 50, u.DBValue(sClassID));
            // This call passes 9 and 3 as trailing arguments, where the other calls in this file
            // pass 0, 0 or nothing.
            this.d.AddParameter("@QuantityOnHand", SqlDbType.Decimal, 16, dQuantityOnHand, 9, 3);
            this.d.AddParameter("@ItemType", SqlDbType.Int, 16, sItemType);
            this.d.ExecNonQuery("spLoadStandardItem");
        }
        /// <summary>
        /// Inserts an active media market for companyKey. POKind is added without an explicit type,
        /// unlike the other parameters.
        /// </summary>
        protected void InsertMediaMarket(string sMarketID, string sMarketName, int iRank, int POKind )
        {

            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            this.d.AddParameter("@MarketID", SqlDbType.VarChar, 50, sMarketID);
            this.d.AddParameter("@MarketName", SqlDbType.VarChar, 200, sMarketName);
            this.d.AddParameter("@POKind", POKind);
            this.d.AddParameter("@Active", 1);
            // The rank goes through DBValue with 0L as its second argument.
            this.d.AddParameter("@Rank", SqlDbType.Int, 16, u.DBValue(iRank, 0L));
            this.d.AddIdentity("@oIdentity");
            this.d.ExecNonQuery("sptMediaMarketInsert");

        }
        /// <summary>
        /// Only the project type name is required. Any subject the caller omits is sent as an empty
        /// string, so InsertProjectType("Name") sends eight empty subjects.
        /// </summary>
        protected void InsertProjectType(string msProjectTypeName,
                                string msSubject1 = "",

                                string msSubject2 = "",
                                string msSubject3 = "",
                                string msSubject4 = "",
                                string msSubject5 = "",
                                string msSubject6 = "",
                                string msSubject7 = "",
                                string msSubject8 = "")
        {
 

            // Description and ProjectNumPrefix are always null, and the next project number starts
            // at ZeroValue.
            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            this.d.AddParameter("@ProjectTypeName", SqlDbType.VarChar, 100, msProjectTypeName);
            this.d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value);
            this.d.AddParameter("@Subject1", SqlDbType.VarChar, 200, msSubject1);
            this.d.AddParameter("@Subject2", SqlDbType.VarChar, 200, msSubject2);
            this.d.AddParameter("@Subject3", SqlDbType.VarChar, 200, msSubject3);
            this.d.AddParameter("@Subject4", SqlDbType.VarChar, 200, msSubject4);
            this.d.AddParameter("@Subject5", SqlDbType.VarChar, 200, msSubject5);
            this.d.AddParameter("@Subject6", SqlDbType.VarChar, 200, msSubject6);
            this.d.AddParameter("@Subject7", SqlDbType.VarChar, 200, msSubject7);
            this.d.AddParameter("@Subject8", SqlDbType.VarChar, 200, msSubject8);
            this.d.AddParameter("@ProjectNumPrefix", SqlDbType.VarChar, 20, DBNull.Value);
            this.d.AddParameter("@NextProjectNum", this.d.ZeroValue);
            this.d.ExecNonQuery("spLoadStandardProjectType");

		}

        /// <summary>
        /// Takes the raw source row rather than separate values. It calls an update procedure with
        /// TaskPriorityKey set to ZeroValue, with the company added from companyKey.
        /// </summary>
        protected void InsertTaskPriority(ASObject item)
        {

            this.d.RemoveParameters(false);
            this.d.AddParameter("@TaskPriorityKey", this.d.ZeroValue);
            this.d.AddParameter("@CompanyKey", this.companyKey);
            this.d.AddParameter("@PriorityName", u.DBValue(item["PriorityName"]));
            // Active, DisplayOrder and IsDefault are each read with 0L and "" given to
            // OverrideBlank, so a missing value does not stop the call.
            this.d.AddParameter("@Active", u.OverrideBlank(item["Active"], 0L, ""));
            this.d.AddParameter("@DisplayOrder", u.OverrideBlank(item["DisplayOrder"], 0L, ""));
            this.d.AddParameter("@IsDefault", u.OverrideBlank(item["IsDefault"], 0L, ""));
            this.d.ExecNonQuery("sptTaskPriorityUpdate");

        }
        /// <summary>
        /// Inserts a write-off reason only when companyKey has none with this name. A duplicate is
        /// skipped silently and nothing is returned, unlike InsertFieldSet, which returns -1.
        /// </summary>
        protected void InsertWriteOffReason(string msReasonName, string msDescription)
        {
            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", this.companyKey);
            this.d.AddParameter("@ReasonName", u.OverrideBlank(msReasonName, ""));
            DataTable dt = this.d.ExecuteDataTable("sptWriteOffReasonGetByName");
            if (dt.Rows.Count == 0)
            {
                // The lookup's parameters must be cleared here, because the insert adds a typed
                // @CompanyKey and @ReasonName of its own.
                this.d.RemoveParameters(false);
                this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
                this.d.AddParameter("@ReasonName", SqlDbType.VarChar, 100, msReasonName);
                this.d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue( msDescription));
                this.d.AddParameter("@Active", 1);
                this.d.AddIdentity("@oIdentity");
                this.d.ExecNonQuery("sptWriteOffReasonInsert");
            }

        }

        /// <summary>
        /// Inserts an active billing status for companyKey. There is no name lookup before the
        /// insert, unlike InsertWriteOffReason and InsertFieldSet.
        /// </summary>
        protected void InsertBillingStatusCode(string msProjectBillingStatusID, string msProjectBillingStatus, string mlDisplayOrder)
        {
            this.d.RemoveParameters(false);
            this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
            // The status ID and name are added without explicit types, while the company and
            // display order are declared as Int.
            this.d.AddParameter("@ProjectBillingStatusID", msProjectBillingStatusID);
            this.d.AddParameter("@ProjectBillingStatus", msProjectBillingStatus);
            this.d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, mlDisplayOrder);
            this.d.AddParameter("@Active", 1);
            this.d.AddIdentity("@oIdentity");
            this.d.ExecNonQuery("sptProjectBillingStatusInsert");



        }
    }
}
