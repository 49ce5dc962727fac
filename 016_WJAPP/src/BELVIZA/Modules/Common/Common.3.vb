' Serves client requests carried as ASObject messages: reordering the users of an approval step,
' listing time zones, and listing general-ledger transactions. It also holds helpers that build
' notification email subjects, pass approver notifications through with a warning, and copy change
' attachments. Each request method calls initRequest first and returns the bare response if that
' fails. Otherwise it reads inputs from parms, puts results into data or into tables through
' addTable, and finishes with setResponse. getGLTransactions depends on one open connection on the
' shared DAL, so the temporary tables it fills stay visible to the stored procedures it runs
' afterwards.
Imports System.Data.SqlClient

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.BusinessLogic
Imports GALTEVIO.Framework.Common
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework
Imports WJAPP.Modules.Vouchers

Imports WJAPP.Modules.Projects
Namespace WJAPP.Modules.Common
Partial Public Class Common
	Inherits RemoteObjectHandler

	''' <summary>
	''' Takes the "udatedApprovers" array and an approvalStepKey from parms. A missing or zero step
	''' key returns the response unchanged, without calling setResponse and without touching the
	''' database.
	''' </summary>
	Public Function updateApprovalStepUserOrder(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim approvers As System.Array = parms("udatedApprovers")
		Dim approvalStepKey As Long = OverrideBlank(parms("approvalStepKey"), 0, "")

		Dim sql As String = ""

		If approvalStepKey = 0 Then
			Return response
		End If

		' Each approver needs DisplayOrder and AssignedUserKey, which SQLNumber and SQLKey format
		' into the statement text. Each row is its own statement with no enclosing transaction, so
		' a failure partway leaves the earlier orders saved. An empty array skips the loop, but
		' the status procedure below still runs.
		For Each approver As ASObject In approvers
			sql = "update tApprovalStepUser " & _
				   "set DisplayOrder = " & SQLNumber(approver("DisplayOrder")) & _
				   "Where ApprovalStepKey = " & approvalStepKey.ToString & _
				   " And AssignedUserKey = " & SQLKey(approver("AssignedUserKey"))

			DAL.ExecNonQuery(CommandType.Text, sql)
		Next

		' The DAL parameter list is shared, so it is cleared before the step key is added, and no
		' leftover parameter reaches the procedure.
		DAL.RemoveParameters()
		DAL.AddParameter("@ApprovalStepKey", approvalStepKey)

		' This runs only after every DisplayOrder update, so the procedure sees the final order.
		DAL.ExecNonQuery("sptApprovalStepUpdateStatusNames")
		Return setResponse()
	End Function

	''' <summary>
	''' Builds an email subject for "tChange" or "ProjectRequest". Any other entity returns an empty
	''' string. It reads the entity's row through its own new DAL instance, so the shared DAL's
	''' parameters are left untouched. A non-empty subject column for the action becomes the subject
	''' after its placeholder is replaced with the entity's ID. Otherwise a default text is built
	''' from the action label, the ID and the row's Subject.
	''' </summary>
	Public Function getSubject(ByVal entityKey As Long, ByVal entity As String, ByVal action As String, ByVal approval As ApprovalProcessV2, Optional ByVal actionType As Long = 1, Optional ByVal hasCustomization As Boolean = False) As String

		Dim subject As String = ""
		Dim action_desc As String = ""
		Dim action_desc2 As String = ""
		Dim requestedby As String = ""
		Dim dal As New DAL
		Dim hasCustomSubject As Boolean = False
		Dim customSubject As String = ""
		Dim entityName As String = ""
		Dim entityID As String = ""
		Dim channelPartnerName As String = ""
		Select Case entity
			Case "tChange"
				Dim row As DataRow
				dal.RemoveParameters()
				dal.AddParameter("@ChangeKey", entityKey)
				row = dal.ExecuteDataRow("sptChangeGet")
				channelPartnerName = OverrideBlank(row("Subject"), "")
				' With EntityNumber P100 and VersionNumber 2, entityID is "P100 (2) ", including
				' the trailing space.
				entityID = row("EntityNumber") & " (" & row("VersionNumber") & ") "
				' Any Entity value other than "Project" is labelled "Campaign".
				If row("Entity") = "Project" Then
					entityName = "Project"
				Else
					entityName = "Campaign"
				End If

				' Only complete, reject, newStep, send and sendNotify can take a custom subject.
				' An action not listed leaves action_desc empty, so the default subject starts
				' directly with the entity name.
				Select Case action
					Case "approve"
						action_desc = "APPROVED: "
						action_desc2 = " has been "
					Case "complete"
						If OverrideBlank(row("ApproveEmailSubject"), "").Length > 0 Then
							customSubject = OverrideBlank(row("ApproveEmailSubject"), "").Replace("@@CHANGEREQUESTID@@", entityID)
							hasCustomSubject = True
						End If
						action_desc = "COMPLETED: "
						action_desc2 = " has been "
					Case "reject"
						If OverrideBlank(row("RejectEmailSubject"), "").Length > 0 Then
							customSubject = OverrideBlank(row("RejectEmailSubject"), "").Replace("@@CHANGEREQUESTID@@", entityID)
							hasCustomSubject = True
						End If
						action_desc = "DECLINED: "
						action_desc2 = " has been "
					Case "cancel"
						action_desc = "CANCELLED: "
						action_desc2 = " has been "
					Case "newStep"
						If OverrideBlank(row("ApproveStepSubject"), "").Length > 0 Then
							customSubject = OverrideBlank(row("ApproveStepSubject"), "").Replace("@@CHANGEREQUESTID@@", entityID)
							hasCustomSubject = True
						End If
						action_desc = "STEP COMPLETED: "
						action_desc2 = " had a "
					Case "comment"
						action_desc = "COMMENT ADDED: "
						action_desc2 = " had a "
					Case "send"
						If OverrideBlank(row("SendForApprovalEmailSubject"), "").Length > 0 Then
							customSubject = OverrideBlank(row("SendForApprovalEmailSubject"), "").Replace("@@CHANGEREQUESTID@@", entityID)
							hasCustomSubject = True
						End If
						action_desc = "SENT TO YOU FOR APPROVAL: "
						action_desc2 = " has been "
					Case "sendNotify"
						If OverrideBlank(row("ClientEmailSubject"), "").Length > 0 Then
							customSubject = OverrideBlank(row("ClientEmailSubject"), "").Replace("@@CHANGEREQUESTID@@", entityID)
							hasCustomSubject = True
						End If
						action_desc = "SENT OUT FOR APPROVAL: "
						action_desc2 = " has been "

				End Select
				If hasCustomSubject Then
					subject = customSubject
				Else
					' For action approve, Entity Project, ID "P100 (2) " and Subject "Logo
					' refresh", this gives "APPROVED: Project change request for P100 (2)  - Logo
					' refresh".
					subject = action_desc & entityName & " change request for " & entityID & " - " & channelPartnerName
				End If
			Case "ProjectRequest"
				Dim row As DataRow
				dal.RemoveParameters()
				dal.AddParameter("@RequestKey", entityKey)
				row = dal.ExecuteDataRow("sptRequestGet")
				channelPartnerName = OverrideBlank(row("Subject"), "")
				entityID = row("RequestID")
				' requestedby is used only when hasCustomization is set, and then it is appended
				' as " (name)" to both the custom and the default subject.
				requestedby = OverrideBlank(row("RequestedBy"))
				Dim hasCustomization_desc As String = ""
				If hasCustomization Then
					hasCustomization_desc = " (" & requestedby & ")"
				End If
				' If the procedure returned no row data, the action switch is skipped and the
				' subject stays empty.
				If dal.Populated Then

					Select Case action
						Case "approve"
							action_desc = "(APPROVED)"
							action_desc2 = " has been "
						Case "complete"
							If OverrideBlank(row("ApproveEmailSubject"), "").Length > 0 Then
								customSubject = OverrideBlank(row("ApproveEmailSubject"), "").Replace("@@REQUESTNUMBER@@", entityID)
								hasCustomSubject = True
							End If
							action_desc = "(APPROVED)"
							action_desc2 = " has been "
						Case "reject"
							If OverrideBlank(row("RejectEmailSubject"), "").Length > 0 Then
								customSubject = OverrideBlank(row("RejectEmailSubject"), "").Replace("@@REQUESTNUMBER@@", entityID)
								hasCustomSubject = True
							End If
							action_desc = "(DECLINED)"
							action_desc2 = " has been "
						Case "cancel"
							action_desc = "(CANCELLED)"
							action_desc2 = " has been "
						Case "newStep"
							action_desc = "(STEP COMPLETED)"
							action_desc2 = " had a "
						Case "comment"
							action_desc = "(COMMENT ADDED)"
							action_desc2 = " had a "
						Case "send"
							If OverrideBlank(row("SendForApprovalEmailSubject"), "").Length > 0 Then
								customSubject = OverrideBlank(row("SendForApprovalEmailSubject"), "").Replace("@@REQUESTNUMBER@@", entityID)
								hasCustomSubject = True
							End If
							action_desc = "(SENT TO YOU FOR APPROVAL)"
							action_desc2 = " has been "
						Case "sendNotify"
							If OverrideBlank(row("ClientEmailSubject"), "").Length > 0 Then
								customSubject = OverrideBlank(row("ClientEmailSubject"), "").Replace("@@REQUESTNUMBER@@", entityID)
								hasCustomSubject = True
							End If
							action_desc = "(SENT OUT FOR APPROVAL)"
							action_desc2 = " has been "
						' "confirmation" always uses the custom form. An actionType of 1, 2 or 5
						' picks the SUBMITTED, RESUBMITTED or APPROVED wording.
						Case "confirmation"
							hasCustomSubject = True
							If (actionType = 1) Then
								action_desc = "(SUBMITTED)"
								action_desc2 = " has been "
								customSubject = "Your project request for " & entityID & " " & channelPartnerName & " " & action_desc2 & action_desc
							End If
							If (actionType = 2) Then
								action_desc = "(RESUBMITTED)"
								action_desc2 = " has been "
								customSubject = "Your project request for " & entityID & " " & channelPartnerName & " " & action_desc2 & action_desc
							End If
							If (actionType = 5) Then
								action_desc = "(APPROVED)"
								action_desc2 = " has been "
								customSubject = "Your project request for " & entityID & " " & channelPartnerName & " " & action_desc2 & action_desc
							End If
							' This covers any other actionType. The text is built before the two
							' assignments that follow, so it uses action_desc and action_desc2 as
							' they are at this point, and both are still empty in this branch.
							If customSubject.Length = 0 Then
								customSubject = "Your project request for " & entityID & " " & channelPartnerName & " " & action_desc2 & action_desc
								action_desc = "(SOMETHING)"
								action_desc2 = " has been "
							End If
					End Select
					If hasCustomSubject Then
						subject = customSubject & hasCustomization_desc
					Else
						' For reject with no custom subject, RequestID R-7 and Subject "Signage",
						' this gives "A project request for R-7 - Signage  has been (DECLINED)".
						subject = "A project request for " & entityID & " - " & channelPartnerName & " " & action_desc2 & action_desc & hasCustomization_desc
					End If
				End If
			Case Else

		End Select
		Return subject
	End Function

	''' <summary>
	''' Passes every argument unchanged to approval.NotifyApprovers. A result of 1 only adds a
	''' warning to the response: the caller is not stopped and nothing is thrown.
	''' </summary>
	Public Sub callNotifyApprovers(ByRef approval As ApprovalProcessV2, ByVal entity As String, ByVal entityKeys As String, ByVal messageType As String, ByVal s As DBSession, Optional ByVal message As String = "", Optional ByVal subject As String = "", Optional ByVal fromRoot As Boolean = False, Optional ByVal sendToUserKey As Long = 0)
		'This will return 1 if there are no approvers on the next step
		Dim notifyAppkoved As Integer = approval.NotifyApprovers(entity, entityKeys, messageType, s, message, subject, fromRoot, sendToUserKey)
		If notifyAppkoved = 1 Then
			appendWarning("There are no approvers on the next step.  Please add at least 1 approver before continuing")
		End If
	End Sub

	''' <summary>
	''' Only "tChange" is handled, and every other entity does nothing. It reads the change through
	''' the shared DAL to find the parent Entity and EntityKey, then calls
	''' Change.copyChangeAttachments with a request built for the current company and user.
	''' </summary>
	Private Sub copyEntityAttachments(ByVal entity As String, ByVal entityKey As Long)
		Select Case entity
			Case "tChange"
				Dim dr As DataRow
				DAL.RemoveParameters()
				DAL.Addparameter("@ChangeKey", entityKey)
				dr = DAL.ExecuteDataRow("sptChangeGet")

				Dim oChange As New WJAPP.Modules.Projects.Change
				Dim conRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
				' The new request starts empty, so changeKey, entity and entityKey are its only
				' parameters.
				conRequest.clearParams()
				conRequest.addParam("changeKey", entityKey)
				conRequest.addParam("entity", dr("Entity"))
				conRequest.addParam("entityKey", dr("EntityKey"))
				oChange.copyChangeAttachments(conRequest)

		End Select
	End Sub

	''' <summary>
	''' Delegates to Desktop.loadTimeZones with the same request. It takes the rows from
	''' data.TimeZones.rows in that response and repackages them through packageLookupList on the
	''' "standardName" and "index" fields.
	''' </summary>
	Public Function loadTimeZones(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

        Dim desktop As New WJAPP.Framework.Desktop
        Dim tResponse As ASObject = desktop.loadTimeZones(request)
        Dim rows As System.Array = tResponse("data")("TimeZones")("rows")

        data("TimeZones") = LookupUtils.packageLookupList(rows, "standardName", "index")

        Return setResponse()
	End Function

	''' <summary>
	''' Reads filters from parms.criteria and loads each key list into its own temporary table. It
	''' may add a beginning balance for a single account, then returns the transaction list as
	''' GLTransactions and, if asked, an earlier range as PreviousGLTransactions. The steps must run
	''' in this order, because the procedures run after the temporary tables are created and filled
	''' on the same connection.
	''' </summary>
	Public Function getGLTransactions(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then
			Return response
		End If

		Dim criteria As ASObject = parms("criteria")
		Dim columns As String = OverrideBlank(parms("columns"))

		Dim GLAccountKey As Long = OverrideBlank(criteria("GLAccountKey"), -1)
		Dim GLAccountKeys As String = OverrideBlank(criteria("GLAccountKeys"), "")
		' A single GLAccountKey of 0 or more replaces any GLAccountKeys list. For example, a key
		' of 12 makes the list "12".
		If GLAccountKey > -1 Then
			GLAccountKeys = GLAccountKey
		End If
		Dim startDate As String = OverrideBlank(criteria("StartDate"), "")
		Dim endDate As String = OverrideBlank(criteria("EndDate"), "")
		Dim GLCompanyKeys As String = OverrideBlank(criteria("GLCompanyKeys"), "")
		Dim classKeys As String = OverrideBlank(criteria("ClassKeys"), "")
		Dim departmentKeys As String = OverrideBlank(criteria("DepartmentKeys"), "")
		Dim officeKeys As String = OverrideBlank(criteria("OfficeKeys"), "")
		Dim cashBasis As Integer = OverrideBlank(criteria("CashBasis"), 0)
		Dim cashBasisLegacy As Integer = OverrideBlank(criteria("CashBasisLegacy"), 0)
		Dim includeUnpostingHistory As Boolean = OverrideBlank(criteria("IncludeUnpostingHistory"), 0)

		Dim revalueRates As System.Array = criteria("RevalueRates")

		Dim hasMiroNixMonth As Boolean = False
		Dim hasCustomFields As Boolean = False

		If hasCustomization("MiroNixmonthWorked") Then
			hasMiroNixMonth = True
		Else

			hasMiroNixMonth = False

		End If

		' The match is a plain substring test, so "CF_" anywhere in the columns text counts.
		If columns.IndexOf("CF_") > -1 Then
			hasCustomFields = True
		End If

		Dim cfm As New CFManager

		Dim transactions As String
		' The connection stays open from here on, so the temporary tables created below exist for
		' every later command and procedure call on this DAL. It is set back to True when the
		' run ends, whether or not a statement throws.
		DAL.AutoCloseConnection = False
		Try

		' #revaluerate is created on every run, even when no rates are sent, before
		' GenerateRevalueRates runs on the same connection.
		transactions = "create table #revaluerate (CurrencyID2 varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
		DAL.RemoveParameters()
		DAL.ExecNonQuery(CommandType.Text, transactions)

		'revalue rates
		If Not revalueRates Is Nothing Then
			Me.GenerateRevalueRates(revalueRates)
		End If
		DAL.RemoveParameters()
		' Each filter table is created even when its list is empty, in which case it stays empty.
		' Each comma-separated entry is converted to a Long before it is written into the INSERT,
		' and negative values are skipped.
		DAL.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)")
		If classKeys <> "" Then
			Dim keys As String() = classKeys.Split(",")
			Dim ClassKey As Long
			For ii As Integer = 0 To keys.Length - 1
				ClassKey = OverrideBlank(keys(ii), 0)
				If ClassKey >= 0 Then
					DAL.RemoveParameters()
					DAL.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & ClassKey.ToString() & ")")
				End If
			Next
		End If
		DAL.RemoveParameters()
		DAL.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")
		If GLCompanyKeys <> "" Then
			Dim keys As String() = GLCompanyKeys.Split(",")
			Dim GLCompanyKey As Long
			For ii As Integer = 0 To keys.Length - 1
				GLCompanyKey = OverrideBlank(keys(ii), 0)
				If GLCompanyKey >= 0 Then
					DAL.RemoveParameters()
					DAL.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & GLCompanyKey.ToString() & ")")
				End If
			Next
		End If
		DAL.RemoveParameters()
		DAL.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)")
		If officeKeys <> "" Then
			Dim keys As String() = officeKeys.Split(",")
			Dim officeKey As Long
			For ii As Integer = 0 To keys.Length - 1
				officeKey = OverrideBlank(keys(ii), 0)
				If officeKey >= 0 Then
					DAL.RemoveParameters()
					DAL.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & officeKey.ToString() & ")")
				End If
			Next
		End If
		DAL.RemoveParameters()
		DAL.ExecNonQuery(CommandType.Text, "CREATE TABLE #DepartmentKeys (DepartmentKey int NULL)")
		If departmentKeys <> "" Then
			Dim keys As String() = departmentKeys.Split(",")
			Dim departmentKey As Long
			For ii As Integer = 0 To keys.Length - 1
				departmentKey = OverrideBlank(keys(ii), 0)
				If departmentKey >= 0 Then
					DAL.RemoveParameters()
					DAL.ExecNonQuery(CommandType.Text, "INSERT #DepartmentKeys (DepartmentKey) VALUES (" & departmentKey.ToString() & ")")
				End If
			Next
		End If
		DAL.RemoveParameters()
		DAL.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLAccountKeys (GLAccountKey int NULL)")
		If GLAccountKeys <> "" Then
			Dim keys As String() = GLAccountKeys.Split(",")
			For ii As Integer = 0 To keys.Length - 1
				' GLAccountKey is reused as the loop variable, so after the loop it holds the last
				' key in the list.
				GLAccountKey = OverrideBlank(keys(ii), 0)
				If GLAccountKey >= 0 Then
					DAL.RemoveParameters()
					DAL.ExecNonQuery(CommandType.Text, "INSERT #GLAccountKeys (GLAccountKey) VALUES (" & GLAccountKey.ToString() & ")")
				End If
			Next
		End If

		If GLAccountKeys <> "" Then
			Dim keys As String() = GLAccountKeys.Split(",")
			' With exactly one key, GLAccountKey after the loop is that key, and the beginning
			' balance is fetched for it.
			If keys.Length() = 1 Then
				DAL.RemoveParameters()

				DAL.AddParameter("@GLAccountKey", GLAccountKey)
				DAL.AddParameter("@StartDate", startDate)
				DAL.AddParameter("@CashBasis", cashBasis)
				DAL.AddParameter("@CashBasisLegacy", cashBasisLegacy)
				DAL.AddParameter("@UserKey", userKey)

				' dt is a member rather than a local, and later calls overwrite it once this table
				' has been added.
				dt = DAL.ExecuteDataTable("sptTransactionCorpPLDrillDownBeginBalance")
				dt.TableName = "BeginningBalance"
				addTable(dt)
			End If
		End If

		' The custom-field merge and @HasMiroNixMonth = 1 need both the customization and at
		' least one CF_ column. With the customization but no CF_ columns, the else branch passes
		' 0.
		If hasMiroNixMonth = True And hasCustomFields = True Then
			' The custom-field merge runs on the shared DAL before the list procedure, and is
			' limited to voucher details of vouchers in this company.
			cfm.mergeSPCustomFields(DAL, companyKey, columns, "PO_Detail", "tVoucherDetail", "PO_Detail", "VoucherKey IN (SELECT VoucherKey FROM tVoucher (nolock) WHERE CompanyKey = " & companyKey.ToString() & ")", "PO_Detail")
			DAL.RemoveParameters()

			DAL.AddParameter("@CompanyKey", companyKey)
			DAL.AddParameter("@StartDate", startDate)
			DAL.AddParameter("@EndDate", endDate)
			DAL.AddParameter("@CashBasis", cashBasis)
			DAL.AddParameter("@CashBasisLegacy", cashBasisLegacy)
			DAL.AddParameter("@Entity", OverrideBlank(criteria("Entity"), ""))
			DAL.AddParameter("@Reference", OverrideBlank(criteria("Reference")))
			DAL.AddParameter("@IncludeUnpostingHistory", includeUnpostingHistory)
			DAL.AddParameter("@UserKey", userKey)
			DAL.AddParameter("@HasMiroNixMonth", 1)

			dt = DAL.ExecuteDataTable("sptTransactionDetailList")

			' The table is added only when the DAL reports returned data, so an empty result adds
			' no GLTransactions table.
			If DAL.Populated Then
				addTable(dt, "GLTransactions")
			End If
		Else

			DAL.RemoveParameters()

			DAL.AddParameter("@CompanyKey", companyKey)
			DAL.AddParameter("@StartDate", startDate)
			DAL.AddParameter("@EndDate", endDate)
			DAL.AddParameter("@CashBasis", cashBasis)
			DAL.AddParameter("@CashBasisLegacy", cashBasisLegacy)
			DAL.AddParameter("@Entity", OverrideBlank(criteria("Entity"), ""))
			DAL.AddParameter("@Reference", OverrideBlank(criteria("Reference")))
			DAL.AddParameter("@IncludeUnpostingHistory", includeUnpostingHistory)
			DAL.AddParameter("@UserKey", userKey)
			DAL.AddParameter("@HasMiroNixMonth", 0)

			dt = DAL.ExecuteDataTable("sptTransactionDetailList")

			If DAL.Populated Then
				addTable(dt, "GLTransactions")
			End If
		End If

		'Get the previous transactions if requested
		Dim getPrevious As Long = OverrideBlank(criteria("GetPreviousTransactions"), 0)
		If getPrevious > 0 Then
			' An empty startDate gives Date.MinValue, which falls into the pre-2000 case.
			' Non-empty values are parsed with the invariant culture, so month-first text is
			' expected.
			Dim theDate As DateTime = If(startDate = "", Date.MinValue, Date.Parse(startDate, System.Globalization.CultureInfo.InvariantCulture))
			Dim previousEndDate As String
			' For start dates before 2000, the previous range is fixed to the single day it starts
			' on. Otherwise it ends the day before startDate, so starting on the 1st of a month
			' ends on the last day of the prior month.
			If theDate.Year < 2000 Then
				previousEndDate = "01/01/1950"
			Else
				theDate = theDate.AddDays(-1)
				previousEndDate = theDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
			End If

			DAL.RemoveParameters()

			DAL.AddParameter("@CompanyKey", companyKey)
			DAL.AddParameter("@StartDate", "01/01/1950")
			DAL.AddParameter("@EndDate", previousEndDate)
			DAL.AddParameter("@CashBasis", cashBasis)
			DAL.AddParameter("@CashBasisLegacy", cashBasisLegacy)
			DAL.AddParameter("@Entity", OverrideBlank(criteria("Entity")))
			DAL.AddParameter("@Reference", OverrideBlank(criteria("Reference")))
			DAL.AddParameter("@IncludeUnpostingHistory", includeUnpostingHistory)
			DAL.AddParameter("@UserKey", userKey)

			' This reuses the list procedure for the previous range without @HasMiroNixMonth. Its
			' rows are returned separately as PreviousGLTransactions.
			dt = DAL.ExecuteDataTable("sptTransactionDetailList")

			If DAL.Populated Then
				addTable(dt, "PreviousGLTransactions")
			End If
		End If
		Finally
			DAL.AutoCloseConnection = True
		End Try
		' setResponse runs after the Finally block, so the connection flag is already restored
		' when the response is built.
		Return setResponse()
	End Function
End Class
End Namespace
