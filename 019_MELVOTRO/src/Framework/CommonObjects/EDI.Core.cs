/*
 * Holds the import types and the state one import run keeps, picks the entity module for the
 * chosen type, and looks incoming rows up against existing data. The constructor stores the
 * company and user keys, builds the two request objects and sets entityModule from the import
 * type. FindMatchingEntityRecord depends on that module: it calls the module's getData through
 * reqExisting, which it clears and refills for each row. The record it returns starts with the
 * company key and gains the fields of the first match found. Detail lines go through
 * createValidateDetail into the same row builder the header uses.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Framework.CommonObjects
{
    /// <summary>
    /// Core of the import engine: the import types, the state one EDI object keeps between rows,
    /// and the constructor that picks the entity module the rows are validated and saved through.
    /// </summary>
    public partial class EDI
    {
        /// <summary>
        /// Every value is set explicitly and the numbers have gaps (there is no 19, 71 or 78), so a
        /// new member needs its own explicit number, and casting an int that falls in a gap yields
        /// a value with no name.
        /// </summary>
        public enum ImportType
        {
            Contacts = 1,
            ContactHistory = 2,
            Employees = 3,
            ExpenseReportItems = 4,
            PurchaseItems = 5,
            GLAccounts = 6,
            PaymentTerms = 7,
            SalesTax = 8,
            Services = 9,
            BillingItems = 10,
            Invoices = 11,
            Vouchers = 12,
            Projects = 13,
            ProjectTasks = 14,
            ProjectCreativeBriefs = 15,
            ProjectEstimates = 16,
            ProjectChangeOrders = 17,
            PurchaseOrders = 18,
            VendorPayments = 20,
            TimeSheets = 21,
            ExpenseReports = 22,
            MiscProjectCosts = 23,
            JournalEntries = 24,
            ProjectTypes = 25,
            Classes = 26,
            ProjectStatus = 27,
            Departments = 28,
            ProjectBillingStatus = 29,
            Calendar = 30,
            BroadcastItems = 31,
            PrintItems = 32,
            GLCompanies = 33,
            InsertionOrders = 34,
            ProjectTaskAssignments = 35,
            Leads = 36,
            Companies = 37,
            Opportunities = 38,
            Activities = 39,
            ReportGroups = 40,
            OpportunityStages = 41,
            OpportunityStatus = 42,
            OpportunityOutcome = 43,
            CompanyTypes = 44,
            CalendarTypes = 45,
            CalendarResources = 46,
            UserRoles = 47,
            Sources = 48,
            ActivityTypes = 49,
            PaymentMethods = 50,
            WriteOffReasons = 51,
            StandardText = 52,
            MediaMarkets = 53,
            GLClasses = 54,
            Offices = 55,
            Teams = 56,
            CreditCardCharges = 57,
            ServiceRateSheets = 58,
            ItemRateSheets = 59,
            FinancialBudgets = 60,
            BillingGroups = 61,
            CreditCardTransactions = 62,
            CurrencyRates = 63,
            Titles = 64,
            TitleRateSheets = 65,
            TitleServices = 66,
            RequestRejectReasons = 67,
            Calendar454 = 68,
            AddMultiple = 69,
            MarketingGroups = 70,
            Time = 72,
            ProjectSpecSheets = 73,
            RequestSpecSheets = 74,
            LaborBudgets = 75,
            Request = 76,
            BroadcastOrder = 77,
            /// <summary>
            /// Conversations is listed here with 116, out of numeric order; its place in the list
            /// has no effect on its value.
            /// </summary>
            Conversations = 116,
            Address = 79,
            MediaPlans = 80,
            MediaPlanVouchers = 81,
            Deliverables = 82,
            MediaPlanRelease = 83,
            Todos = 84,
            Receipts = 115,
            Retainer = 118,
            Publication = 120,
            Station = 122,
            Campaign = 124,
            ProjectUpdate = 125,
            ProjectStaffRates = 127,
            BillingSchedules = 135,
            // Names the API endpoints use for the types above.
            API = BillingItems,
            /// <summary>
            /// Each alias below shares its target's number, so ImportType.API ==
            /// ImportType.BillingItems and the constructor's switch treats both alike. A switch
            /// cannot list an alias and its target as separate cases, and ToString on a shared
            /// value may return either name.
            /// </summary>
            AdminBillingGroup = BillingGroups,
            BroadcastItem = BroadcastItems,
            COMPANY_TYPES = CompanyTypes,
            CURRENCY_RATE = CurrencyRates,
            ERols = CalendarResources,
            EXPENSEREPORTITEM = ExpenseReportItems,
            GLCLASS = GLClasses,
            ItemRateSheet = ItemRateSheets,
            MarketEDI = MediaMarkets,
            MeetingTypes = CalendarTypes,
            OPPORTUNITY_STAGES = OpportunityStages,
            OPP_STATUS = OpportunityStatus,
            OppOutcome = OpportunityOutcome,
            PROJECT_BILLING_CODES = ProjectBillingStatus,
            ProjectStatusCode = ProjectStatus,
            PurchaseItem = PurchaseItems,
            RateSheets = TitleRateSheets,
            RequestRejectReason = RequestRejectReasons,
            SERIES = PaymentTerms,
            SalesTaxRateFile = SalesTax,
            Service = Services,
            WJ_WEBSERVICES_API = Offices,
            import_Users = Teams,
            ActivityType = ActivityTypes,
            Department = Departments,
            ReportGroup = ReportGroups,
            /// <summary>
            /// Some values carry several names: ItemRateSheets, ItemRateSheet and ItemRateSX are
            /// all 59, and ProjectBillingStatus, PROJECT_BILLING_CODES and ProjectBillCodes are all
            /// 29.
            /// </summary>
            ItemRateSX = ItemRateSheets,
            ProjectBillCodes = ProjectBillingStatus,
            APICompanyTypes = CompanyTypes,
            SalesTaxRate = SalesTax,
            opportunityCSV = OpportunityStatus,
            paymentMethodCSV = PaymentMethods
        }

        /// <summary>
        /// Passed to GetEntity to choose which entity name to use. Members after Unspecified count
        /// up implicitly, so CustomFields is 1 and CustomFields3 is 7; inserting a member shifts
        /// the numbers of those after it.
        /// </summary>
        private enum EntityUsage
        {
            Unspecified = 0,
            CustomFields,
            GetData,
            Update,
            CustomFieldsHeader,
            CustomFieldsDetail,
            CustomFields2,
            CustomFields3
        }

        /// <summary>
        /// Passed to GetEntityKeyField; the lookup in FindMatchingEntityRecord asks for AllFields.
        /// </summary>
        private enum ValidationScope
        {
            AllFields = 0,
            HeaderOnly = 1,
            DetailOnly = 2
        }

        public DBSession s = new DBSession();
        public RemoteObjectHandler remoteObjectHandler;
        public bool parentChildMode;
        public string DetailObjectName = "";
        public Hashtable columnMapValidationHeader = new Hashtable();
        public Hashtable columnMapValidationDetail = new Hashtable();

        private GALTEVIO.Framework.Utilities u = new GALTEVIO.Framework.Utilities();
        private DAL d = new DAL();
        private Functions f = new Functions();
        private Validation v;
        private Hashtable validateRowMap;
        private ASObject resp;
        /// <summary>
        /// reqExisting is kept apart from req so that the per-row lookup, which clears
        /// reqExisting's parameters, leaves any parameters on req untouched.
        /// </summary>
        private RemoteObjectRequest req;
        private RemoteObjectRequest reqExisting;
        private bool hasErrors = false;
        private long companyKey;
        private long userKey;
        private CustomFields CFH;
        private CustomFields CFD;
        private long newCustomFieldKey;
        private List<string> CFchangedValuesList;
        /// <summary>
        /// Typed as object and called through dynamic, so getData is bound at run time; a module
        /// without a matching getData fails only when a row is looked up, not when it is compiled.
        /// </summary>
        private object entityModule;
        private ImportType impType;

        /// <summary>
        /// Both request objects carry the same company and user keys, so every module call made
        /// through them is scoped to this company and user.
        /// </summary>
        public EDI(ImportType importFunction, long companyKey, long userKey)
        {
            this.companyKey = companyKey;
            this.userKey = userKey;
            req = new RemoteObjectRequest(companyKey, userKey);
            reqExisting = new RemoteObjectRequest(companyKey, userKey);
            impType = importFunction;
            // A type with no module here leaves entityModule null.
            switch (importFunction)
            {
                case ImportType.ActivityTypes: entityModule = new Modules.Admin.CM.ActivityType(); break;
                case ImportType.CalendarResources: entityModule = new Modules.Admin.CM.CalendarResource(); break;
                case ImportType.CalendarTypes: entityModule = new Modules.Admin.CM.CalendarType(); break;
                case ImportType.CompanyTypes: entityModule = new Modules.Admin.CM.CompanyType(); break;
                case ImportType.OpportunityStages: entityModule = new Modules.Admin.CM.OppStage(); break;
                case ImportType.OpportunityStatus: entityModule = new Modules.Admin.CM.OppStatus(); break;
                case ImportType.OpportunityOutcome: entityModule = new Modules.Admin.CM.OppOutcome(); break;
                case ImportType.Sources: entityModule = new Modules.Admin.CM.Source(); break;
                case ImportType.Departments: entityModule = new Modules.Admin.Company.Department(); break;
                case ImportType.Offices: entityModule = new Modules.Admin.Company.Office(); break;
                case ImportType.Teams: entityModule = new Modules.Admin.Company.Team(); break;
                case ImportType.ReportGroups: entityModule = new Modules.Admin.Company.ReportGroup(); break;
                case ImportType.CurrencyRates: entityModule = new Modules.Admin.GL.CurrencyRate(); break;
                case ImportType.GLClasses: entityModule = new Modules.Admin.GL.GLClass(); break;
                case ImportType.GLCompanies: entityModule = new Modules.Admin.GL.GLCompany(); break;
                case ImportType.ItemRateSheets: entityModule = new Modules.Admin.Purchasing.ItemRateSheet(); break;
                case ImportType.StandardText: entityModule = new Modules.Admin.Purchasing.StandardText(); break;
                case ImportType.ProjectTypes: entityModule = new Modules.Admin.Project.ProjectTypes(); break;
                case ImportType.ProjectStatus: entityModule = new Modules.Admin.Project.ProjectStatusCodes(); break;
                case ImportType.ProjectBillingStatus: entityModule = new Modules.Admin.Project.ProjectBillingCodes(); break;
                case ImportType.RequestRejectReasons: entityModule = new Modules.Admin.Project.RequestRejectReason(); break;
                case ImportType.Services: entityModule = new Modules.Admin.Billing.Services(); break;
                case ImportType.ServiceRateSheets: entityModule = new Modules.Admin.Billing.ServiceRateSheet(); break;
                case ImportType.Titles: entityModule = new Modules.Admin.Billing.Title(); break;
                case ImportType.TitleRateSheets: entityModule = new Modules.Admin.Billing.TitleRateSheet(); break;
                case ImportType.BillingGroups: entityModule = new Modules.Admin.Billing.BillingGroup(); break;
                case ImportType.BillingItems: entityModule = new Modules.Admin.Billing.BillingItem(); break;
                case ImportType.SalesTax: entityModule = new Modules.Admin.Billing.SalesTaxRates(); break;
                case ImportType.PaymentTerms: entityModule = new Modules.Admin.Billing.PaymentTerms(); break;
                case ImportType.PaymentMethods: entityModule = new Modules.Admin.Billing.PaymentMethods(); break;
                case ImportType.WriteOffReasons: entityModule = new Modules.Admin.Billing.WriteOffReasons(); break;
                case ImportType.MediaMarkets: entityModule = new Modules.Admin.Media.MediaMarket(); break;
                // The only module here built with arguments: the company and user keys, narrowed
                // from long to int.
                case ImportType.MediaPlanRelease: entityModule = new Modules.Media.Release((int)companyKey, (int)userKey); break;
                case ImportType.ProjectStaffRates: entityModule = new Modules.Projects.ProjectStaffRates(); break;
            }
        }

        /// <summary>
        /// Looks the row up through the entity module's getData, by its key field or else its ID.
        /// A match comes back as the record to update; with none the record holds only the
        /// company key, so the row is inserted. A lookup error goes on the row and sets hasErrors.
        /// </summary>
        private ASObject FindMatchingEntityRecord(ImportType importType, ref ASObject row)
        {
            ASObject record = new ASObject();
            // The non-short-circuit | still gives a plain boolean here. For example, Contacts sets
            // record["OwnerCompanyKey"] = companyKey, while Services sets record["CompanyKey"].
            record[importType == ImportType.Companies | importType == ImportType.Contacts ? "OwnerCompanyKey" : "CompanyKey"] = companyKey;
            string keyField = GetEntityKeyField(importType, ValidationScope.AllFields);
            string idField = GetEntityID(importType);
            // ?? falls back to the alias ID column only when the main ID column is null, so an
            // empty string in the main column is used as the ID.
            object id = row[idField] ?? row[GetAliasEntityID(importType)];
            long key = u.OverrideBlank(row[keyField], 0L);
            // A row with no usable identifier skips the lookup. For example, key 0 and an empty ID
            // return the bare record, which is then treated as new.
            if (key <= 0 && u.OverrideBlank(id).Length == 0)
                return record;

            reqExisting.clearParams();
            // Both the key and the ID are passed even when one of them is 0 or empty; getData
            // decides which of them to match on.
            reqExisting.addParam(keyField, key);
            reqExisting.addParam(idField, id);
            ASObject found = (ASObject)((dynamic)entityModule).getData(reqExisting);
            // The response may carry an errors array. Each entry is either a Hashtable whose
            // message entry is used, or a value that is turned into a string.
            if (((Hashtable)found).ContainsKey("errors") && ((Array)found["errors"]).Length > 0)
            {
                foreach (object error in (Array)found["errors"])
                    addRowError(ref row, error is Hashtable ? Convert.ToString(((Hashtable)error)["message"]) : Convert.ToString(error));
                // After a lookup error the bare record is returned, the same as when nothing
                // matched.
                return record;
            }

            // The ?. makes a response without data give a null table, which then counts as no
            // match. GetEntity with GetData names the entry under data that holds the rows.
            object table = ((ASObject)found["data"])?[GetEntity(importType, EntityUsage.GetData)];
            Hashtable match = null;
            // getData may return either a DataTable or an array of Hashtables; in both cases only
            // the first row is used, so with two matches the first one wins.
            if (table is System.Data.DataTable dt)
            {
                if (dt.Rows.Count > 0)
                {
                    match = new Hashtable();
                    foreach (System.Data.DataColumn col in dt.Columns)
                        match[col.ColumnName] = dt.Rows[0][col] == DBNull.Value ? null : dt.Rows[0][col];
                }
            }
            else if (table is Array rows && rows.Length > 0)
            {
                match = (Hashtable)rows.GetValue(0);
            }
            if (match != null)
            {
                // The match's values are written over the record, so a CompanyKey column in the
                // match replaces the value set at the start.
                foreach (DictionaryEntry entry in match)
                    record[entry.Key] = entry.Value;
            }
            return record;
        }

        /// <summary>
        /// Builds the validation row of detail line i the same way as the header's.
        /// </summary>
        private ASObject createValidateDetail(ref object[] details, ref int i)
        {
            // The element is cast to ASObject, so a detail line of any other type throws
            // InvalidCastException. detail is a local copy of the reference: if createValidateRow
            // assigns a new object to its parameter, details[i] still holds the old one.
            ASObject detail = (ASObject)details[i];
            return createValidateRow(ref detail);
        }
    }
}
