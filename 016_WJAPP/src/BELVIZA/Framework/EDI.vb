' Finds the existing record that an imported row refers to, so that the row can update that record
' instead of inserting a new one. FindMatchingEntityRecord first reads a starting key from the
' row, in the column named by GetEntityKeyField. The Select Case on the import type then chains
' fallback lookups, such as IDs, emails, names or stored procedures, until a key above zero turns
' up. It loads that record through entityModule and narrows the response down to the entity object
' inside "data". It shares resp, req, dr, itemAddress, hasErrors and other members declared
' outside the method, and it marks the row with "_updateMode" whenever the returned object is not
' empty.
Imports System.Data.SqlClient
Imports System.Object
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine
Imports System.Web.HttpUtility
Imports System.Data.SqlDbType
Namespace WJAPP.Framework
Partial Public Class EDI

	''' <summary>
	''' ImportedRow is changed in place: it gains "_updateMode" when a match is found, or a row
	''' error when a work order or account balance is access-denied. The return value is the matched
	''' record as an ASObject, or an empty ASObject when nothing matched.
	''' </summary>
	Private Function FindMatchingEntityRecord(ByVal ImportType As ImportType, ByRef ImportedRow As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		' The key column depends on the import type and is looked up over all fields, so this
		' generic key is the starting point for every branch. Several branches, such as Contacts,
		' GLAccount, Company and Checks, replace it with their own column.
		Dim columntoMatchOn As String = GetEntityKeyField(ImportType, ValidationScope.AllFields)
		' Throughout the method, a key at or below zero means "not found yet". Each fallback
		' lookup is guarded by entityKey <= 0, so the first lookup that succeeds wins.
		Dim entityKey As Long = u.OverrideBlank(ImportedRow.Item(columntoMatchOn), 0, "")
		' resp is reset here so that a result left from the previous row cannot be returned.
		' Branches that find nothing leave it empty, and the Count check at the end then keeps the
		' row in insert mode.
		resp = New com.TheSilentGroup.Fluorine.ASObject
		Select Case ImportType
			Case EDI.ImportType.Contacts
				' Contacts ignore the generic key and start from the UserKey column.
				entityKey = u.OverrideBlank(ImportedRow.Item("UserKey"), 0, "")
				' If UserKey gives nothing, the contact is looked up by email as a Contact-type
				' user.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("Email")).Length > 0 Then entityKey = f.validUser(companyKey, ImportedRow.Item("Email"), GALTEVIO.Framework.UserType.Contact, -1, 0)
				' As a last resort the name is joined as first name, a space, then last name. For
				' example, a row with a blank UserKey and Email but FirstName "Ann" and LastName
				' "Lee" is looked up as "Ann Lee". If the email lookup already returned a key,
				' this line is skipped.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("FirstName")).Length > 0 And u.OverrideBlank(ImportedRow.Item("LastName")).Length > 0 Then entityKey = f.validUser(companyKey, ImportedRow.Item("FirstName") & " " & ImportedRow.Item("LastName"), GALTEVIO.Framework.UserType.Contact, -1, 0)
				If entityKey > 0 Then

					req.clearParams()
					req.addParam("contactKey", entityKey)
					req.addParam("companyKey", companyKey)
					resp = entityModule.getContact(req)
					' The address list is copied into itemAddress before resp is narrowed to the
					' contact object, because after the next line the address table is no longer
					' reachable from resp.
					itemAddress = GALTEVIO.Framework.RemoteObjectRequest.getArrayFromDataTable(resp, "addressListUser", False)
					resp = resp.Item("data").Item("contact")
				End If
			Case EDI.ImportType.Users
				' Users try UserID first, then email, then the joined name. All of these use the
				' Admin user type rather than Contact.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("UserID")).Length Then entityKey = f.validUserID(companyKey, ImportedRow.Item("UserID"), -1)
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("Email")).Length > 0 Then entityKey = f.validUser(companyKey, ImportedRow.Item("Email"), GALTEVIO.Framework.UserType.Admin, -1, 0)
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("FirstName")).Length > 0 And u.OverrideBlank(ImportedRow.Item("LastName")).Length > 0 Then entityKey = f.validUser(companyKey, ImportedRow.Item("FirstName") & " " & ImportedRow.Item("LastName"), GALTEVIO.Framework.UserType.Admin, -1, 0)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("userKey", entityKey)
					resp = entityModule.loadEditModule(req)
					itemAddress = GALTEVIO.Framework.RemoteObjectRequest.getArrayFromDataTable(resp, "addresses", False)
					' Preferences come from the first row of the "preferences" table and are
					' merged into the user object below.
					Dim preferences = GALTEVIO.Framework.RemoteObjectRequest.getASObjectFromFirstRow(resp, "preferences", False)
					resp = GALTEVIO.Framework.RemoteObjectRequest.getASObjectFromFirstRow(resp, "user", False)
					'add pref to resp
					For Each Data As DictionaryEntry In preferences
						' User fields take precedence: a preference whose key already exists on
						' the user object is skipped. This also keeps Add from throwing on a
						' duplicate key.
						If Not resp.ContainsKey(Data.Key) Then resp.Add(Data.Key, Data.Value)
					Next

				End If
			Case EDI.ImportType.Item
				' Item, WorkType and Product all call ValidItem with different item types (Label,
				' Service, JobPart). The same ItemID can therefore match a different item
				' depending on the import type.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("ItemID")).Length Then entityKey = f.ValidItem(companyKey, ImportedRow.Item("ItemID"), GALTEVIO.Framework.ItemType.Label, -1)
				If entityKey > 0 Then
					req.clearParams()
					' The load passes the ItemID rather than the key just found. The key only
					' decides whether a load happens at all.
					req.addParam("ItemID", ImportedRow.Item("ItemID"))
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					dr = dt.Rows(0)
					resp = u.getASObjectFromDataRow(dr, False)
				End If
			Case EDI.ImportType.GLAccount
				' GL accounts start from the GLAccountKey column, not the generic key.
				entityKey = u.OverrideBlank(ImportedRow.Item("GLAccountKey"), 0, "")
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("AccountNumber")).Length > 0 Then
					' The first lookup uses the account number together with the account type and
					' rollup values from the row.
					entityKey = f.ValidGLAccount(companyKey, ImportedRow.Item("AccountNumber"), u.OverrideBlank(ImportedRow.Item("AccountType"), 0, ""), u.OverrideBlank(ImportedRow.Item("Rollup"), 0, ""), -1, 0, 0)
					If entityKey <= 0 Then
						' If the stricter lookup misses, the account is looked up again by account
						' number alone, and that row's GLAccountKey is taken when a row comes
						' back.
						dr = f.GetAccountRow(companyKey, ImportedRow.Item("AccountNumber"))
						If Not IsNothing(dr) Then
							entityKey = dr.Item("GLAccountKey")
						End If
					End If
					req.addParam("accountNumber", ImportedRow.Item("AccountNumber"))
				End If

				' However the key was found, the account is loaded by key and narrowed to the
				' "glAccount" object.
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("GLAccountKey", entityKey)
					resp = entityModule.getGLAccount(req)
					resp = resp.Item("data").Item("glAccount")
				End If
			Case EDI.ImportType.Terms
				' Terms are matched by description, and the load also passes the description
				' rather than the key.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("TermsDescription")).Length Then entityKey = f.ValidPaymentTerms(companyKey, ImportedRow.Item("TermsDescription"), -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("TermsDescription", ImportedRow.Item("TermsDescription"))
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					dr = dt.Rows(0)
					resp = u.getASObjectFromDataRow(dr, False)
				End If
			Case EDI.ImportType.SalesTax
				' Sales tax has no key lookup. The rates are fetched by SalesTaxID for this
				' company, and the first row of "list" becomes the result when there is one.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("SalesTaxID")).Length > 0 Then
					req.clearParams()
					req.addParam("salesTaxID", ImportedRow.Item("SalesTaxID"))
					req.addParam("companyKey", companyKey)
					resp = entityModule.getSalesTaxRatesByID(req)
					Dim dt As DataTable = resp.item("data").item("list")
					If dt.Rows.Count > 0 Then
						dr = dt.Rows(0)
						resp = u.getASObjectFromDataRow(dr, False)
					End If
				End If

			Case EDI.ImportType.BillingItem
				' The ContainsKey check keeps the method from reading a ServiceKey column that the
				' import does not have. A service is loaded only when the key is above zero.
				If ImportedRow.ContainsKey("ServiceKey") Then
					If u.OverrideBlank(ImportedRow.Item("ServiceKey"), 0, "") > 0 Then
						req.clearParams()
						req.addParam("serviceKey", ImportedRow.Item("ServiceKey"))
						resp = entityModule.getData(req)
						resp = resp.item("data").item("service")
					End If
				End If
			Case EDI.ImportType.Application
				' Applications are matched by WorkTypeID, and the "billingItem" object is
				' returned.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("WorkTypeID")).Length Then
					req.clearParams()
					req.addParam("workTypeID", ImportedRow.Item("WorkTypeID"))
					resp = entityModule.getData(req)
					resp = resp.item("data").item("billingItem")
				End If
			Case EDI.ImportType.VendorInvoice
				If ImportedRow.ContainsKey("InvoiceKey") Then
					If u.OverrideBlank(ImportedRow.Item("InvoiceKey"), 0, "") > 0 Then
						' After the invoice loads, ProjectKey is overwritten with the
						' ProjectNumber value and ClientKey with the result of f.GetCustomerID.
						' Those two fields therefore no longer hold the keys that were loaded.
						resp = entityModule.getData(ImportedRow.Item("InvoiceKey"))
						resp.Item("ProjectKey") = resp.Item("ProjectNumber")
						resp.Item("ClientKey") = f.GetCustomerID(resp.Item("ClientKey"))
					End If
				End If
			Case EDI.ImportType.Voucher
				If ImportedRow.ContainsKey("VoucherKey") Then
					If u.OverrideBlank(ImportedRow.Item("VoucherKey"), 0, "") > 0 Then
						req.clearParams()
						' The voucher load is sent an Import flag of 1 along with the VoucherKey.
						req.addParam("Import", 1)
						req.addParam("VoucherKey", ImportedRow.Item("VoucherKey"))
						resp = entityModule.getData(req)
						resp = resp.item("data").item("voucher")
					End If
				End If
			Case EDI.ImportType.task
				If ImportedRow.ContainsKey("TaskKey") Then
					If u.OverrideBlank(ImportedRow.Item("TaskKey"), 0, "") > 0 Then
						req.clearParams()
						req.addParam("taskKey", ImportedRow.Item("TaskKey"))
						resp = entityModule.getTask(req)
						' The task's tTaskUser table is converted twice, and only when it exists.
						' "details" receives it as an array, and tTaskUser itself is replaced by a
						' list of ASObjects.
						dtDetail = resp.item("data").item("task").item("tTaskUser")
						If Not IsNothing(dtDetail) Then
							resp.item("data").item("task").item("details") = u.getArrayFromDataTable(dtDetail)
							resp.item("data").item("task").item("tTaskUser") = u.getListOfASObjectFromDataTable(dtDetail, False)
						End If
						' resp is narrowed only after the conversion, so both converted forms stay
						' on the returned task object.
						resp = resp.item("data").item("task")
					End If
				End If
			Case EDI.ImportType.Payment
				' Payments prefer the PaymentKey column. The vendor and check-number lookup is
				' used only when PaymentKey is absent and both VendorKey and CheckNumber columns
				' are present.
				If ImportedRow.ContainsKey("PaymentKey") Then
					req.clearParams()
					req.addParam("lists", "")
					req.addParam("paymentKey", ImportedRow.Item("PaymentKey"))
					resp = entityModule.loadPaymentEdit(req)
					Dim dt As DataTable = resp.item("data").item("paymentHeader")
					' If the header table is empty, resp keeps the full loadPaymentEdit response.
					If dt.Rows.Count > 0 Then
						dr = dt.Rows(0)
						resp = u.getASObjectFromDataRow(dr, False)
					End If
				ElseIf ImportedRow.ContainsKey("VendorKey") And ImportedRow.ContainsKey("CheckNumber") Then
					d.RemoveParameters(False)
					d.AddParameter("@CompanyKey", companyKey, 0, 0)
					d.AddParameter("@VendorID", ImportedRow.Item("VendorKey"), 0, 0)
					d.AddParameter("@CheckNumber", ImportedRow.Item("CheckNumber"), 0, 0)
					' The row from sptPaymentGetByVendorCheckNumber, scoped to this company,
					' becomes the result only when a row is returned.
					dr = d.ExecuteDataRow("sptPaymentGetByVendorCheckNumber")
					If Not IsNothing(dr) Then
						resp = u.getASObjectFromDataRow(dr, False)
					End If
				End If
			Case EDI.ImportType.MiscCost
				' Misc costs are matched only by the MiscCostKey column, with no fallback lookup.
				entityKey = u.OverrideBlank(ImportedRow.Item("MiscCostKey"), 0, "")
				If entityKey > 0 Then
					req.clearParams()
					resp = entityModule.getMiscCostByKey(req, entityKey)
				End If
			Case EDI.ImportType.ProjectType
				' Project types are validated by name, and the load also passes the name.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("ProjectTypeName")).Length Then entityKey = f.validProjectType(companyKey, ImportedRow.Item("ProjectTypeName"), -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("ProjectTypeName", ImportedRow.Item("ProjectTypeName"))
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					dr = dt.Rows(0)
					resp = u.getASObjectFromDataRow(dr, False)
				End If
			Case EDI.ImportType.ProjectStatus
				' Project statuses use their own load call, getProjectStatusCodesData, keyed by
				' ProjectStatusID.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("ProjectStatusID")).Length Then entityKey = f.validProjectStatus(companyKey, ImportedRow.Item("ProjectStatusID"), -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("ProjectStatusID", ImportedRow.Item("ProjectStatusID"))
					resp = entityModule.getProjectStatusCodesData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					dr = dt.Rows(0)
					resp = u.getASObjectFromDataRow(dr, False)
				End If
			Case EDI.ImportType.Department
				' Departments are validated by name but loaded by the key that was found. This
				' differs from ProjectType, which loads by name.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("DepartmentName")).Length Then entityKey = f.ValidDepartment(companyKey, ImportedRow.Item("DepartmentName"), -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("DepartmentKey", entityKey)
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					dr = dt.Rows(0)
					resp = u.getASObjectFromDataRow(dr, False)
				End If
			Case EDI.ImportType.ProjectBillingStatus
				' Project billing statuses are validated and loaded by ProjectBillingStatusID.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("ProjectBillingStatusID")).Length Then entityKey = f.validProjectBillingStatus(companyKey, ImportedRow.Item("ProjectBillingStatusID"), -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("ProjectBillingStatusID", ImportedRow.Item("ProjectBillingStatusID"))
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					dr = dt.Rows(0)
					resp = u.getASObjectFromDataRow(dr, False)
				End If
			Case EDI.ImportType.WorkType
				' WorkType uses the Service item type. Unlike Item, it guards against an empty
				' table before reading the first row.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("ItemID")).Length Then entityKey = f.ValidItem(companyKey, ImportedRow.Item("ItemID"), GALTEVIO.Framework.ItemType.Service, -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("ItemID", ImportedRow.Item("ItemID"))
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					If dt.Rows.Count > 0 Then
						dr = dt.Rows(0)
						resp = u.getASObjectFromDataRow(dr, False)
					End If
				End If
			Case EDI.ImportType.Product
				' Product uses the JobPart item type, with the same empty-table guard.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("ItemID")).Length Then entityKey = f.ValidItem(companyKey, ImportedRow.Item("ItemID"), GALTEVIO.Framework.ItemType.JobPart, -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("ItemID", ImportedRow.Item("ItemID"))
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					If dt.Rows.Count > 0 Then
						dr = dt.Rows(0)
						resp = u.getASObjectFromDataRow(dr, False)
					End If
				End If
			Case EDI.ImportType.leads
				' Leads follow the same email-then-name chain as contacts, but through
				' validUserLead. Their addresses come from the "tAddress" table.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("Email")).Length > 0 Then entityKey = f.validUserLead(companyKey, ImportedRow.Item("Email"), -1, 0)
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("FirstName")).Length > 0 And u.OverrideBlank(ImportedRow.Item("LastName")).Length > 0 Then entityKey = f.validUserLead(companyKey, ImportedRow.Item("FirstName") & " " & ImportedRow.Item("LastName"), -1, 0)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("userLeadKey", entityKey)
					req.addParam("companyKey", companyKey)
					resp = entityModule.loadLead(req)
					itemAddress = GALTEVIO.Framework.RemoteObjectRequest.getArrayFromDataTable(resp, "tAddress", False)
					resp = resp.Item("data").Item("lead")
				End If
			Case EDI.ImportType.Company
				' Companies start from the CompanyKey column. They then try CustomerID, VendorID,
				' CompanyName and Phone in that order, and the first positive key wins. For
				' example, if CustomerID matches, VendorID, CompanyName and Phone are never looked
				' up.
				entityKey = u.OverrideBlank(ImportedRow.Item("CompanyKey"), 0, "")
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("CustomerID")).Length > 0 Then entityKey = f.ValidClient(companyKey, ImportedRow.Item("CustomerID"), 0, -1)
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("VendorID")).Length > 0 Then entityKey = f.ValidVendor(companyKey, ImportedRow.Item("VendorID"), 0, -1)
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("CompanyName")).Length > 0 Then entityKey = f.validCompanyName(companyKey, ImportedRow.Item("CompanyName"), -1, 0)
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("Phone")).Length > 0 Then entityKey = f.validCompanyPhone(companyKey, ImportedRow.Item("Phone"), -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("companyKey", entityKey)
					resp = entityModule.getCompany(req)
					' The first row of the company's address list supplies a default AddressKey,
					' which is copied onto the company object. With no address rows, the company's
					' AddressKey is left as loaded.
					Dim defAddresskey As Long = 0
					Dim dt As DataTable = resp.item("data").item("addressListCompany")
					If dt.Rows.Count > 0 Then
						If Not IsNothing(dt.Rows(0).Item("AddressKey")) Then
							defAddresskey = dt.Rows(0).Item("AddressKey")
							resp.item("data").item("company")("AddressKey") = defAddresskey
						End If
					End If
					' The full address list is kept in itemAddress before resp is narrowed to the
					' company.
					itemAddress = GALTEVIO.Framework.RemoteObjectRequest.getArrayFromDataTable(resp, "addressListCompany", False)
					resp = resp.Item("data").Item("company")
					' The ACH routing and account numbers are replaced with the result of
					' u.Decrypt only when BillableClient is not 1. For billable clients they stay
					' as loaded.
					If u.OverrideBlank(resp.Item("BillableClient"), 0, "") <> 1 Then
						resp("ACHRoutingNumber") = u.Decrypt(u.OverrideBlank(resp.Item("ACHRoutingNumber"), ""), True, False)
						resp("ACHAccountNumber") = u.Decrypt(u.OverrideBlank(resp.Item("ACHAccountNumber"), ""), True, False)
					End If
				End If

			Case EDI.ImportType.Opportunity
				' Opportunities start from LeadKey. When that is missing, the opportunity is
				' looked up by OpportunityID and its LeadKey is parsed as the key.
				entityKey = u.OverrideBlank(ImportedRow.Item("LeadKey"), 0, "")
				If entityKey <= 0 Then
					req.clearParams()
					req.addParam("id", ImportedRow.Item("OpportunityID"))
					resp = entityModule.getOpportunityByID(req)
					Dim existingOpportunity As com.TheSilentGroup.Fluorine.ASObject = resp.Item("data").Item("opportunity")
					If Not IsNothing(existingOpportunity) Then entityKey = Long.Parse(u.OverrideBlank(existingOpportunity.Item("LeadKey"), 0, ""))
					' resp is cleared after the ID lookup so that the raw getOpportunityByID
					' response is never returned as a match. If no later step finds a key, the row
					' stays in insert mode.
					resp = New com.TheSilentGroup.Fluorine.ASObject
				End If

				If entityKey <= 0 Then
					' The last fallback needs all three columns. The linked company name and the
					' account manager are resolved to keys, and the subject is trimmed and cut to
					' 200 characters before sptLeadFindOpportunity runs.
					If ImportedRow.ContainsKey("LinkedCompanyName") And ImportedRow.ContainsKey("AccountManagerKey") And ImportedRow.ContainsKey("Subject") Then
						d.RemoveParameters(False)
						d.AddParameter("@CompanyKey", companyKey, 0, 0)
						d.AddParameter("@ContactCompanyKey", f.validCompanyName(companyKey, ImportedRow.Item("LinkedCompanyName"), -1, 0), 0, 0)
						d.AddParameter("@AccountManagerKey", f.validUser(companyKey, ImportedRow.Item("AccountManagerKey"), GALTEVIO.Framework.UserType.Admin, -1, 0), 0, 0)
						d.AddParameter("@Subject", Left(ImportedRow.Item("Subject").Trim, 200), 0, 0)
						ds = d.ExecuteDataset("sptLeadFindOpportunity")
						' The first row's LeadKey is used only when ReturnValue is 1 and Populated
						' is true. Otherwise entityKey stays at or below zero and nothing is
						' loaded.
						If d.ReturnValue = 1 Then
							If d.Populated Then
								dr = ds.Tables(0).Rows(0)
								entityKey = u.OverrideNull(dr.Item("LeadKey"), 0)
							End If
						End If
					End If
				End If

				If entityKey > 0 Then
					req.clearParams()
					req.addParam("LeadKey", entityKey)
					resp = entityModule.loadOpportunity(req)
					' The loaded opportunity is returned as the "tLead" object.
					resp = resp.Item("data").Item("tLead")

				End If
			' Activity and CrmAdvance share one lookup, which loads by a positive ActivityKey and
			' returns the "activity" object.
			Case EDI.ImportType.Activity, EDI.ImportType.CrmAdvance
				If ImportedRow.ContainsKey("ActivityKey") Then
					If u.OverrideBlank(ImportedRow.Item("ActivityKey"), 0, "") > 0 Then
						req.clearParams()
						req.addParam("activityKey", ImportedRow.Item("ActivityKey"))
						resp = entityModule.loadEditModule(req)
						resp = resp.Item("data").Item("activity")
					End If
				End If
			Case EDI.ImportType.ReportGroup
				' Report groups are validated by GroupName and loaded by the key that was found.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("GroupName")).Length Then entityKey = f.validReportGroup(companyKey, ImportedRow.Item("GroupName"), -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("ReportGroupKey", entityKey)
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					dr = dt.Rows(0)
					resp = u.getASObjectFromDataRow(dr, False)
				End If
			Case EDI.ImportType.Class
				' Classes are validated by ClassID and loaded by ClassKey.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("ClassID")).Length Then entityKey = f.ValidClassID(companyKey, ImportedRow.Item("ClassID"), -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("ClassKey", entityKey)
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					dr = dt.Rows(0)
					resp = u.getASObjectFromDataRow(dr, False)
				End If
			Case EDI.ImportType.Office
				' Offices are validated by OfficeID and loaded by that same ID.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("OfficeID")).Length Then entityKey = f.ValidOffice(companyKey, ImportedRow.Item("OfficeID"), -1)
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("OfficeID", ImportedRow.Item("OfficeID"))
					resp = entityModule.getData(req)
					Dim dt As DataTable = resp.item("data").item("table")
					dr = dt.Rows(0)
					resp = u.getASObjectFromDataRow(dr, False)
				End If
			Case EDI.ImportType.subscriptionModule
				' subscriptionModule and Subscriptions match identically, by rate sheet name.
				If ImportedRow.Contains("RateSheetName") Then
					req.clearParams()
					req.addParam("rateSheetName", ImportedRow.Item("RateSheetName"))
					resp = entityModule.getRateSheetByName(req)
					resp = resp.Item("data").Item("rateSheet")
				End If
			Case EDI.ImportType.Subscriptions
				If ImportedRow.Contains("RateSheetName") Then
					req.clearParams()
					req.addParam("rateSheetName", ImportedRow.Item("RateSheetName"))
					resp = entityModule.getRateSheetByName(req)
					resp = resp.Item("data").Item("rateSheet")
				End If
			Case EDI.ImportType.GLBudget
				Dim data As New List(Of com.TheSilentGroup.Fluorine.ASObject)()
				' GL budgets are matched by name, trimmed and cut to 75 characters, through
				' sptGLBudgetGetByName.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("BudgetName")).Length Then
					d.RemoveParameters(False)
					d.AddParameter("@CompanyKey", companyKey, 0, 0)
					d.AddParameter("@GLBudgetName", Left(ImportedRow.Item("BudgetName").Trim, 75), 0, 0)
					dr = d.ExecuteDataRow("sptGLBudgetGetByName")
					' When the procedure returns nothing, the key is forced to 0 so the load below
					' is skipped.
					If Not d.Populated Then
						entityKey = 0
					Else
						entityKey = u.OverrideNull(dr.Item("GLBudgetKey"), 0)
					End If
				End If
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("GLBudgetKey", entityKey)
					resp = entityModule.loadEdit(req)
					' Only the first row of "tGLBudget" is returned. If that table is empty, resp
					' keeps the whole loadEdit response.
					Dim dt As DataTable = resp.item("data").item("tGLBudget")
					If dt.Rows.Count > 0 Then
						dr = dt.Rows(0)
						resp = u.getASObjectFromDataRow(dr, False)
					End If
				End If
			Case EDI.ImportType.BillingGroup
				' Billing groups are matched by BillingGroupCode, and the "billingGroup" object is
				' returned.
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("BillingGroupCode")).Length Then
					req.clearParams()
					req.addParam("billingGroupCode", ImportedRow.Item("BillingGroupCode"))
					resp = entityModule.getData(req)
					resp = resp.Item("data").Item("billingGroup")
				End If
			Case EDI.ImportType.PPDViewerSubscription
				' Card entries are matched by FITID. Here "_updateMode" is also set on the
				' returned object itself, not only on the imported row.
				If ImportedRow.ContainsKey("FITID") Then
					req.clearParams()
					req.addParam("FITID", ImportedRow.Item("FITID"))
					resp = entityModule.getCCEntryByFITID(req)
					dr = resp.item("data").item("ccEntry")
					If Not IsNothing(dr) Then
						resp = u.getASObjectFromDataRow(resp.item("data")("ccEntry"))
						resp.Item("_updateMode") = True
					End If
				End If
			Case EDI.ImportType.Address
				' Addresses need an AddressName. In this branch entityKey holds the owning
				' company's key, resolved from CompanyKey, VendorID, ClientID or CompanyName, and
				' the address is then matched by name within that owner.
				If ImportedRow.Contains("AddressName") Then
					entityKey = u.OverrideBlank(ImportedRow.Item("CompanyKey"), 0, "")
					If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("VendorID")).Length > 0 Then entityKey = f.ValidVendor(companyKey, ImportedRow.Item("VendorID"), 0, -1)
					If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("ClientID")).Length > 0 Then entityKey = f.ValidClient(companyKey, ImportedRow.Item("ClientID"), 0, -1)

					If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("CompanyName")).Length > 0 Then entityKey = f.validCompanyName(companyKey, ImportedRow.Item("CompanyName"), 0, 0)
					Dim existingAddress = f.ValidAddressName(entityKey, ImportedRow.Item("AddressName"), -1)
					If existingAddress > 0 Then
						req.clearParams()
						req.addParam("addressKey", existingAddress)
						resp = entityModule.getAddress(req)
						Dim dt As DataTable = resp.item("data").item("address")
						dr = dt.Rows(0)
						resp = u.getASObjectFromDataRow(dr, False)
					End If
				End If
			Case EDI.ImportType.Campaign
				' Campaigns start from CampaignKey. Otherwise the client is resolved from the
				' ClientKey column, and the campaign is looked up by that client together with
				' CampaignID.
				entityKey = u.OverrideBlank(ImportedRow.Item("CampaignKey"), 0, "")
				If entityKey <= 0 And u.OverrideBlank(ImportedRow.Item("CampaignID")).Length > 0 Then
					Dim clientKey = f.ValidClient(companyKey, ImportedRow.Item("ClientKey"), 0, -1)
					entityKey = f.ValidCampaign(companyKey, clientKey, ImportedRow.Item("CampaignID"), 0, -1)
				End If
				If entityKey > 0 Then
					req.clearParams()
					req.addParam("campaignKey", entityKey)
					resp = entityModule.loadEditModule(req)
					resp = resp.Item("data").Item("campaign")
					Dim segments As DataTable
					d.RemoveParameters(False)
					d.AddParameter("@CampaignKey", entityKey, 0, 0)
					' The campaign's segment list from sptCampaignSegmentGetList is attached to
					' the result under "segments" as a DataTable.
					segments = d.ExecuteDataTable("sptCampaignSegmentGetList")
					resp.Add("segments", segments)
				End If
			Case EDI.ImportType.ActivityItem
				If ImportedRow.ContainsKey("ActivityKey") Then
					If u.OverrideBlank(ImportedRow.Item("ActivityKey"), 0, "") > 0 Then
						req.clearParams()
						req.addParam("ActivityKey", ImportedRow.Item("ActivityKey"))
						resp = entityModule.getDetails(req)
						resp = resp.Item("data").Item("activity")
						' The activity's ProjectKey is replaced with the project's ProjectNumber,
						' but only when f.GetProjectRow returns a row.
						Dim activityProjectKey = resp.Item("ProjectKey")
						dr = f.GetProjectRow(activityProjectKey)
						If Not IsNothing(dr) Then resp.Item("ProjectKey") = dr.Item("ProjectNumber")
					End If
				End If
			Case EDI.ImportType.CrmCampaign
				' CRM campaigns are matched by DeliverableID, and the "deliverable" object is
				' returned.
				If ImportedRow.ContainsKey("DeliverableID") Then
					req.clearParams()
					req.addParam("DeliverableID", ImportedRow.item("DeliverableID"))
					resp = entityModule.getDeliverableByID(req)
					resp = resp.item("data").item("deliverable")
				End If
			Case EDI.ImportType.SpecSheet
				If ImportedRow.ContainsKey("FullSpecID") Then
					' The spec sheet is loaded with whatever key validSpecSheet returns for the
					' FullSpecID.
					entityKey = f.validSpecSheet(companyKey, ImportedRow.Item("FullSpecID"), -1)
					req.clearParams()
					req.addParam("specSheetKey", entityKey)
					resp = entityModule.initEditSingle(req)
					resp = resp.item("data").item("spec")
				End If

			Case EDI.ImportType.Assignments
				' Assignments rely only on the generic key read at the top of the method.
				If entityKey > 0 Then
					d.RemoveParameters(False)
					d.AddParameter("@AssignmentKey", SqlDbType.Int, entityKey)
					Dim assignmentRow As DataRow = d.ExecuteDataTable("sptAssignmentGet").Rows(0)
					resp = u.getASObjectFromDataRow(assignmentRow, False)
				End If

			Case EDI.ImportType.Checks
				' Checks start from the CheckKey column. Two reference-number lookups follow, and
				' each runs only while the key is still at or below zero.
				entityKey = u.OverrideBlank(ImportedRow.Item("CheckKey"), 0, "")
				Dim data As New List(Of com.TheSilentGroup.Fluorine.ASObject)()

				If entityKey <= 0 Then
					d.RemoveParameters(False)
					d.AddParameter("@ClientID", ImportedRow.Item("ClientKey"), 0, 0)
					d.AddParameter("@DepositID", ImportedRow.Item("DepositID"), 0, 0)
					d.AddParameter("@ReceiptDate", ImportedRow.Item("CheckDate"), 0, 0)
					d.AddParameter("@ReferenceNumber", ImportedRow.Item("ReferenceNumber"), 0, 0)
					' The first lookup matches on client, deposit, check date and reference number
					' together.
					dr = d.ExecuteDataRow("sptCheckGetByRefNumber")
					If Not IsNothing(dr) Then
						entityKey = u.OverrideBlank(dr.Item("CheckKey"), 0, "")
					End If
				End If

				' If the check key is already known, whether from the row or from the first
				' lookup, the Else branch reloads the check by key with sptCheckGet. That full row
				' then replaces the row from the reference-number lookup. Only the second lookup's
				' row is used directly.
				If entityKey <= 0 Then
					d.RemoveParameters(False)
					d.AddParameter("@CompanyKey", companyKey, 0, 0)
					d.AddParameter("@ClientID", ImportedRow.Item("ClientKey"), 0, 0)
					d.AddParameter("@ReferenceNumber", ImportedRow.Item("ReferenceNumber"), 0, 0)
					dr = d.ExecuteDataRow("sptCheckGetByRefNumberClientID")

					If Not IsNothing(dr) Then
						entityKey = u.OverrideBlank(dr.Item("CheckKey"), 0, "")
					End If
				Else
					d.RemoveParameters(False)
					d.AddParameter("@CheckKey", entityKey, 0, 0)
					dr = d.ExecuteDataRow("sptCheckGet")
				End If

				' dr is whichever row the last query returned, so resp holds the check from
				' sptCheck(Get/GetByRefNumberClientID) when one was found.
				If Not IsNothing(dr) Then
					resp = u.getASObjectFromDataRow(dr, False)
				End If

				If entityKey > 0 Then
					Dim dataCheckApplAP As com.TheSilentGroup.Fluorine.ASObject
					data = New List(Of com.TheSilentGroup.Fluorine.ASObject)()
					' Each entry in the row's "details" is matched to an existing check
					' application. Entries with no CheckApplKey are matched by the check's key and
					' the detail's InvoiceKey, which is passed as @InvoiceNumber. Entries with a
					' CheckApplKey are matched by that key.
					If Not IsNothing(ImportedRow.Item("details")) Then
						Dim applicationLength As Integer = ImportedRow.Item("details").Length - 1
						Dim x As Integer = 0
						Do While x <= applicationLength
							Dim detail As Object = ImportedRow.Item("details")(x)
							Dim CheckApplKey As Long = u.OverrideBlank(detail("CheckApplKey"), 0, "")

							If CheckApplKey <= 0 Then
								d.RemoveParameters(False)
								d.AddParameter("@CheckKey", u.OverrideBlank(dr.Item("CheckKey"), 0, ""), 0, 0)
								d.AddParameter("@InvoiceNumber", u.OverrideBlank(detail("InvoiceKey")), 0, 0)
								Dim checkApplRow As DataRow = d.ExecuteDataRow("sptCheckApplGetByCheckKeyInvNum")
								dataCheckApplAP = u.getASObjectFromDataRow(checkApplRow, False)
							Else
								d.RemoveParameters(False)
								d.AddParameter("@CheckApplKey", u.OverrideBlank(CheckApplKey), 0, 0)
								Dim checkApplKeyRow As DataRow = d.ExecuteDataRow("sptCheckApplGet")
								dataCheckApplAP = u.getASObjectFromDataRow(checkApplKeyRow, False)
							End If
							Dim deletedFlag = False

							' An entry with deleteItem set to 1 is added as loaded, without an
							' update flag.
							If detail("deleteItem") = 1 Then
								deletedFlag = True
								data.Add(dataCheckApplAP)
							End If

							' Any other entry whose application was found is added with updateItem
							' = 1. An entry whose lookup returned an empty object is left out of
							' the list.
							If dataCheckApplAP.Count > 0 And deletedFlag = False Then
								dataCheckApplAP.Add("updateItem", 1)
								data.Add(dataCheckApplAP)
							End If
							x = x + 1
						Loop
					End If
				End If
				' "invoices" is added only when a check was loaded, so a Checks row that matched
				' no check stays in insert mode.
				If resp.Count > 0 Then resp.Add("invoices", data.ToArray())
			Case EDI.ImportType.ProjectRequest
				If ImportedRow.ContainsKey("RequestID") Then
					' Project requests resolve RequestID to a key and load the request by that
					' key.
					entityKey = f.ValidProjectRequestID(companyKey, ImportedRow.Item("RequestID"), -1)
					req.clearParams()
					req.addParam("RequestKey", entityKey)
					resp = entityModule.getRequestByKey(req)

					Dim cf As New GALTEVIO.Framework.CFManager()
					If resp.Count > 0 Then
						' When the request loaded, its custom fields are loaded from FieldSetKey
						' and CustomFieldKey (0 when null) and stored under "CF".
						resp("CF") = cf.loadCF(resp("FieldSetKey"), u.OverrideNull(resp("CustomFieldKey"), 0), False, userKey, "", False, 0)
					End If

				End If

			Case EDI.ImportType.Quote
				If ImportedRow.ContainsKey("FullSpecID") Then
					' Quotes load a spec sheet only when the FullSpecID value is not Nothing. The
					' "spec" object is taken from getSingleSpecSheet rather than initEditSingle.
					If Not IsNothing(ImportedRow.Item("FullSpecID")) Then
						entityKey = f.validSpecSheet(companyKey, ImportedRow.Item("FullSpecID"), -1)
						req.clearParams()
						req.addParam("specSheetKey", entityKey)
						resp = entityModule.getSingleSpecSheet(req)
						resp = resp.item("data").item("spec")
					End If
				End If

			Case EDI.ImportType.Timesheet
				If ImportedRow.ContainsKey("TimeKey") Then
					' TimeKey is compared as a string, so any non-empty value leads to a load.
					If u.OverrideBlank(ImportedRow.Item("TimeKey"), String.Empty) <> String.Empty Then
						req.clearParams()
						req.addParam("TimeKey", ImportedRow.Item("TimeKey"))
						resp = entityModule.loadTime(req)
						resp = resp.Item("data").Item("timeEntry")
					End If
				End If
			Case EDI.ImportType.WorkOrder, EDI.ImportType.AccountBalance
				If ImportedRow.ContainsKey("ProjectKey") Then
					If u.OverrideBlank(ImportedRow.Item("ProjectKey"), 0, "") > 0 Then
						req.clearParams()
						req.addParam("projectKey", ImportedRow.Item("ProjectKey"))
						resp = entityModule.getData(req)
						' When access is denied, the row gets an error and hasErrors is set. The
						' method then returns the unnarrowed response at once, which skips the
						' "_updateMode" step below.
						If resp.Item("accessDenied") = True Then
							addRowError(ImportedRow, "|0|Access Denied|", 0)
							hasErrors = True
							Return resp
						End If
						resp = resp.item("data").item("project")
					End If
				End If
			Case EDI.ImportType.StationList
				If ImportedRow.ContainsKey("StationID") Then

					d.RemoveParameters(False)
					d.AddParameter("@StationID", ImportedRow.Item("StationID"), 0, 0)
					' StationList and PubsList use the same procedure and differ only in
					' @MediaKind, which is 1 here and 2 for PubsList.
					d.AddParameter("@MediaKind", 1, 0, 0)
					d.AddParameter("@CompanyKey", companyKey, 0, 0)
					dr = d.ExecuteDataRow("sptCompanyMediaGetByStationID")
					If Not IsNothing(dr) Then
						resp = u.getASObjectFromDataRow(dr, False)
					End If
				End If
			Case EDI.ImportType.PubsList
				If ImportedRow.ContainsKey("StationID") Then
					d.RemoveParameters(False)
					d.AddParameter("@StationID", ImportedRow.Item("StationID"), 0, 0)
					d.AddParameter("@MediaKind", 2, 0, 0)
					d.AddParameter("@CompanyKey", companyKey, 0, 0)
					dr = d.ExecuteDataRow("sptCompanyMediaGetByStationID")
					If Not IsNothing(dr) Then
						resp = u.getASObjectFromDataRow(dr, False)
					End If
				End If
			Case EDI.ImportType.MediaPlan
				' A blank PlanID is passed as an empty string. When a plan is found, its
				' ProjectKey is overwritten with the ProjectNumber value.
				Dim PlanKey = f.ValidMediaPlan(companyKey, u.OverrideBlank(ImportedRow.Item("PlanID"), ""), -1)
				If PlanKey > 0 Then
					resp = entityModule.getPlan(PlanKey)
					resp("ProjectKey") = resp("ProjectNumber")
				End If
			Case EDI.ImportType.MediaPlanVoucher
				' The vendor must resolve first. The voucher is then matched by vendor, invoice
				' number and invoice link ID, and MediaPlanKey and VendorKey are overwritten with
				' PlanID and VendorID.
				Dim vendorKey = f.ValidVendor(companyKey, u.OverrideBlank(ImportedRow.Item("VendorKey"), ""), 0, -1)
				If vendorKey > 0 Then
					Dim voucherKey = f.ValidMediaPlanVoucher(companyKey, vendorKey, u.OverrideBlank(ImportedRow.item("InvoiceNumber"), ""), u.OverrideBlank(ImportedRow.item("InvoiceLinkID"), ""), -1)
					If voucherKey > 0 Then
						resp = entityModule.getMediaPlanVoucher(voucherKey)
						resp("MediaPlanKey") = resp("PlanID")
						resp("VendorKey") = resp("VendorID")
					End If
				End If
			Case Else
				' Any other import type uses a generic lookup. The parameter name comes from
				' GetEntityID, its value from the row column named by GetAliasEntityID, and the
				' result from the first row of the table named by GetEntity for GetData.
				req.clearParams()
				req.addParam("CompanyKey", companyKey)
				req.addParam(GetEntityID(ImportType), u.OverrideBlank(ImportedRow.Item(GetAliasEntityID(ImportType))))
				resp = entityModule.getData(req)
				resp = GALTEVIO.Framework.RemoteObjectRequest.getASObjectFromFirstRow(resp, GetEntity(ImportType, EntityUsage.GetData), False)
		End Select
		' Any non-empty result marks the row for update. An empty one leaves the row to be
		' inserted.
		If resp.Count > 0 Then ImportedRow.Item("_updateMode") = True
		Return resp
	End Function

End Class
End Namespace
