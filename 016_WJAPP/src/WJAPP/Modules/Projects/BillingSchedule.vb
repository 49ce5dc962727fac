' Serves remote requests for the billing schedule lines of projects, and validates imported
' schedule rows. Each request method starts with initRequest, which returns false when the request
' cannot proceed. It then reads inputs from parms and calls stored procedures through d, clearing
' d's parameters first so values from an earlier call are not sent again. updateBillingSchedule
' saves a line, rereads it, compares it with the row read before the save, and logs each changed
' field; unless the instance was built for the API, it then notifies users through Setup.
' updateEDI sends project lines to that method and campaign lines to a campaign Setup, while
' prepImport and validateData check import rows for IValidation.
Imports Microsoft.VisualBasic
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Imports Google.Dfa
Imports System.Xml

Namespace WJAPP.Modules.Projects
''' <summary>
''' Implements IValidation so that imported rows can be checked through prepImport, which resolves
''' keys and per-row flags, and validateData, which applies cross-field and date-uniqueness rules.
''' </summary>
Public Class BillingSchedule
	Inherits RemoteObjectHandler
	Implements IValidation

Enum ProjectActiveStatus

		''' <summary>
		''' Filter codes run from 0 for All to 6 for TimeAndExpense.
		''' </summary>
		All = 0
		ActiveOnly = 1
		NotClosed = 2
		Time = 3
		Expense = 4
		Template = 5
		TimeAndExpense = 6

	End Enum
#Region "Region: Member Variables and Default Constructors"

    Private s As New DBSession
	''' <summary>
	''' When True, updateBillingSchedule skips notifying users of changes after a save.
	''' </summary>
	Dim _forAPI As Boolean = False
	''' <summary>
	''' Holds the verb from the constructor in upper case, or an empty string when no verb was
	''' given.
	''' </summary>
	Dim _apiVerb As String = ""
	Private htScheduleDirections As Hashtable

	Private Const FROM_PROJECT_START As Short = 1
	Private Const FROM_PROJECT_END As Short = 2
	Private Const AS_SOON_AS_POSSIBLE As Short = 0
	Private Const AS_LATE_AS_POSSIBLE As Short = 0
	Private Const MUST_START_ON As Short = 1
	Private Const MUST_FINISH_ON As Short = 2
	Private Const FINISH_NO_EARLIER_THAN As Short = 3
	Private Const FINISH_NO_LATER_THAN As Short = 4
	Private Const START_NO_EARLIER_THAN As Short = 5
	Private Const START_NO_LATER_THAN As Short = 6
	Private Const DURATION_OF_PROJECT As Short = 7
	''' <summary>
	''' Day codes run from 1 for Sunday to 7 for Saturday, and 0 stands for any day.
	''' </summary>
	Private Const ANY_DAY As Short = 0
	Private Const SUNDAY As Short = 1
	Private Const MONDAY As Short = 2
	Private Const TUESDAY As Short = 3
	Private Const WEDNESDAY As Short = 4
	Private Const THURSDAY As Short = 5
	Private Const FRIDAY As Short = 6
	Private Const SATURDAY As Short = 7

	Sub New()
		_forAPI = False
	End Sub
	''' <summary>
	''' Stores the verb only when it is non-empty, so an empty verb leaves _apiVerb as "".
	''' </summary>
	Sub New(forAPI As Boolean, Optional ByVal verb As String = "")
		_forAPI = forAPI
		If verb.Length > 0 Then
			_apiVerb = verb.ToUpper
		End If
	End Sub

#End Region

#Region "Region: Billing Schedule"

	''' <summary>
	''' Checks the billingeditinvoice right on the project, sets up the package only if it is not
	''' yet loaded, and then has Setup.getData load the project through a new request carrying the
	''' same company and user.
	''' </summary>
	Public Function loadBillingSchedule(request As ASObject) As ASObject
		' If the user doesn't have access, return that in the xml and exit sub
		If initRequest(request) = False Then
			Return response
		End If

		' The access check converts the raw projectKey parameter directly, before the blank-to-0
		' default below is applied.
		If checkAccess("tProject", CLng(parms("projectKey")), "billingeditinvoice", True) = False Then Return setResponseAccessDenied()

		If loaded("loaded") = False Then packageSetup(data, "", "billingeditinvoice", "", "", "")

		Dim projectKey As Long = 0

		projectKey = OverrideBlank(parms("projectKey"), 0)

		Dim setup As New Setup
		Dim request1 As New RemoteObjectRequest(companyKey, userKey)
		request1.addParam("projectKey", projectKey)
		setup.getData(request1)

		Return setResponse()

	End Function

	''' <summary>
	''' Links a schedule line to a billing or an invoice through sptBillingScheduleAssign, passing
	''' the acting user as well.
	''' </summary>
	Public Function assignToBillingSchedule(request As ASObject) As ASObject

		' If the user doesn't have access, return that in the xml and exit sub
		If initRequest(request) = False Then
			Return response
		End If


		Dim billingScheduleKey As Long = OverrideBlank(parms("BillingScheduleKey"), 0)
		Dim billingKey As Long = OverrideBlank(parms("BillingKey"), 0)
		Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0)

		d.RemoveParameters
        d.AddParameter("@BillingScheduleKey", billingScheduleKey)
        d.AddParameter("@UserKey", userKey)
		' BillingKey takes precedence. For example, BillingKey 0 and InvoiceKey 55 send @Entity
		' "tInvoice" with @EntityKey 55, while BillingKey 12 sends "tBilling" with 12 whatever
		' InvoiceKey holds. If both are 0, the invoice branch sends key 0.
		If billingKey > 0 Then
            d.AddParameter("@Entity", "tBilling", , )
            d.AddParameter("@EntityKey", billingKey, , )
		Else
            d.AddParameter("@Entity", "tInvoice", , )
            d.AddParameter("@EntityKey", invoiceKey, , )
		End If

		d.ExecNonQuery(CommandType.StoredProcedure, "sptBillingScheduleAssign", True)

		Return setResponse()

	End Function

	''' <summary>
	''' Returns one schedule line as a table named "table". A blank key is sent as 0.
	''' </summary>
	Public Function getBillingScheduleByKey(request As ASObject) As ASObject
		' If the user doesn't have access, return that in the xml and exit sub
		If initRequest(request) = False Then
			Return response
		End If

		Dim billingScheduleKey As Long = OverrideBlank(parms("BillingScheduleKey"), 0)

		d.RemoveParameters()
        d.AddParameter("@BillingScheduleKey", billingScheduleKey, , )
		Dim dt As DataTable = d.ExecuteDataTable("sptBillingScheduleGet")

		' When no table comes back, the method records error -101 with the key as the row id and
		' returns without calling setResponse.
		If dt Is Nothing Then
            appendError("-101", "row", CType(billingScheduleKey, String), "editproject")
			Return response
		End If

		addTable(dt, "table")

		Return setResponse()
	End Function
	''' <summary>
	''' Deletes one schedule line by key through sptBillingScheduleDelete.
	''' </summary>
	Public Function deleteBillingSchedule(request As ASObject) As ASObject

		If initRequest(request) = False Then
			Return response
		End If

		Dim billingScheduleKey As Long = OverrideBlank(parms("BillingScheduleKey"), 0)

		d.RemoveParameters()
        d.AddParameter("@BillingScheduleKey", billingScheduleKey, , )
		d.ExecNonQuery(CommandType.StoredProcedure, "sptBillingScheduleDelete", True)

		' A negative return value from the procedure is recorded as an error, using that value as
		' the error code.
		If d.ReturnValue < 0 Then
			appendError(d.ReturnValue.ToString, "row", CType(billingScheduleKey, String), "adminOffice")
		End If
	End Function

	''' <summary>
	''' Inserts, updates or deletes one schedule line from the nested billingSchedule object. A key
	''' of 0 means a new line. The procedure's return value is the saved key, and a negative value
	''' becomes error -102. The method then logs and collects readable change messages.
	''' </summary>
	Public Function updateBillingSchedule(request As ASObject) As ASObject

		' If the user doesn't have access, return that in the xml and exit sub
		If initRequest(request) = False Then
			Return response
		End If

		Dim keyMap As New ArrayList
		Dim billingScheduleKey As Long = OverrideBlank(parms("billingSchedule").Item("BillingScheduleKey"), 0)
		Dim projectKey As Long = OverrideBlank(parms("billingSchedule").Item("ProjectKey"), 0)
		' The project number is taken from the project row so that each log entry below can carry
		' it.
		Dim projectRow As DataRow = getProjectRow(projectKey)
		Dim projectNumber As String = projectRow("ProjectNumber")

		' The row before the change is read only for an existing line, because the change
		' comparisons below need the old values.
		Dim prevBillingSchedule As DataRow = Nothing
		Dim changeEvent As String = ""
		Dim changeValues As New ArrayList
		If billingScheduleKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@BillingScheduleKey", billingScheduleKey, , )
			prevBillingSchedule = d.ExecuteDataRow("sptBillingScheduleGet")
		End If

        d.RemoveParameters()
        d.AddParameter("@BillingScheduleKey", billingScheduleKey, , )
        d.AddParameter("@ProjectKey", projectKey, , )
        d.AddParameter("@NextBillDate", DBDateValue(OverrideBlank(parms("billingSchedule").Item("NextBillDate")), False))
        d.AddParameter("@TaskKey", OverrideBlank(parms("billingSchedule").Item("TaskKey"), 0))

        d.AddParameter("@Comments", OverrideBlank(parms("billingSchedule").Item("Comments"), ""))
        ' @Action defaults to "update". The value "delete" takes the removal branch below.
        d.AddParameter("@Action", OverrideBlank(parms("action"), "update"))
        ' Blank amounts are sent as 0, so an entry holding only one of PercentBudget or
        ' DollarAmount sends 0 for the other.
        d.AddParameter("@PercentBudget", OverrideBlank(parms("billingSchedule").Item("PercentBudget"), 0R, "", 2))
        d.AddParameter("@DollarAmount", OverrideBlank(parms("billingSchedule").Item("DollarAmount"), 0R, "", 2))
        d.AddParameter("@AdvanceBill", OverrideBlank(parms("billingSchedule").Item("AdvanceBill"), 0))


        d.ExecNonQuery("sptBillingScheduleUpdate")

		If d.ReturnValue < 0 Then
            appendError("-102", "row", CType(billingScheduleKey, String), "editproject")
		Else
            ' The saved key is returned to the caller under "key", which updateEDI reads back.
            response.Item("key") = d.ReturnValue

			Dim setup As New Setup
            ' Pairs the key the caller sent (0 for a new line) with the key the procedure
            ' returned, under "lines", so the caller can match its entry to the saved row.
            keyMap.Add(getKeyMapItem(OverrideBlank(parms("billingSchedule").Item("BillingScheduleKey"), 0), d.ReturnValue, "lines"))

			response.Item("keyMap") = keyMap

			If OverrideBlank(parms("action"), "update") = "delete" Then
				LogEvent(companyKey, userKey, "Project", projectKey, "Billing Schedule was removed", projectKey, "Billing Schedule was removed", projectNumber)
				setup.addChangeValue(changeValues, "Billing Schedule was removed", GetUserName(userKey), changeEvent)
			Else
				' An existing line is read again after the save so that each field can be compared
				' with prevBillingSchedule.
				If billingScheduleKey > 0 Then
					Dim billingSchedule As DataRow = Nothing
                    d.RemoveParameters()
                    d.AddParameter("@BillingScheduleKey", billingScheduleKey, , )
					billingSchedule = d.ExecuteDataRow("sptBillingScheduleGet")

					' Amount changes are split into two blocks by the old value. This block covers
					' an old amount above 0, which was either changed or removed, and the next
					' block covers an old amount of 0 that was set. For example, old 500 and new 0
					' logs "'500.00' was removed", while old 0 and new 500 skips this block and
					' the next one logs "updated to '500.00'".
					If (OverrideBlank(prevBillingSchedule("DollarAmount"), 0.0, "", 2) <> OverrideBlank(billingSchedule("DollarAmount"), 0.0, "", 2)) And OverrideNull(prevBillingSchedule("DollarAmount"), 0.0, 2) > 0 Then
						If OverrideNull(billingSchedule("DollarAmount"), 0.0, 2) > 0 Then
							changeEvent = "Billing Schedule Amount was changed from '" & FormatNumber(OverrideBlank(prevBillingSchedule("DollarAmount")), culture, 2) & "' to '" & FormatNumber(OverrideBlank(billingSchedule("DollarAmount")), culture, 2) & "'"
						Else
							changeEvent = "Billing Schedule Amount '" & FormatNumber(OverrideBlank(prevBillingSchedule("DollarAmount")), culture, 2) & "' was removed"
						End If
						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Billing Schedule Amount", GetUserName(userKey), changeEvent)
					End If

					If (OverrideBlank(prevBillingSchedule("DollarAmount"), 0.0, "", 2) <> OverrideBlank(billingSchedule("DollarAmount"), 0.0, "", 2)) And OverrideNull(prevBillingSchedule("DollarAmount"), 0.0, 2) = 0 Then
						changeEvent = "Billing Schedule Amount was updated to '" & FormatNumber(OverrideBlank(billingSchedule("DollarAmount")), culture, 2) & "'"
						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Billing Schedule Amount", GetUserName(userKey), changeEvent)
					End If

					' Follows the same pattern as the amount: an old percent above 0 was changed
					' or removed, and the next block handles an old percent of 0 that was set.
					If (OverrideBlank(prevBillingSchedule("PercentBudget"), 0.0, "", 2) <> OverrideBlank(billingSchedule("PercentBudget"), 0.0, "", 2)) And OverrideNull(prevBillingSchedule("PercentBudget"), 0.0, 2) > 0 Then
						If OverrideNull(billingSchedule("PercentBudget"), 0.0, 2) > 0 Then
							changeEvent = "Billing Schedule Percent Budget was changed from '" & FormatNumber(prevBillingSchedule("PercentBudget"), culture, 2) & "%' to '" & FormatNumber(billingSchedule("PercentBudget"), culture, 2) & "%'"
						Else
							changeEvent = "Billing Schedule Percent Budget '" & FormatNumber(prevBillingSchedule("PercentBudget"), culture, 2) & "%' was removed"
						End If
						
						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Billing Schedule Percent Budget", GetUserName(userKey), changeEvent)
					End If

					If (OverrideBlank(prevBillingSchedule("PercentBudget")) <> OverrideBlank(billingSchedule("PercentBudget"))) And OverrideNull(prevBillingSchedule("PercentBudget"), 0) = 0 Then
						changeEvent = "Billing Schedule Percent Budget was updated to '" & FormatNumber(billingSchedule("PercentBudget"), culture, 2) & "%'"
						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Billing Schedule Percent Budget", GetUserName(userKey), changeEvent)
					End If

					' A previous task name that is non-empty is reported as changed or removed,
					' and the next block reports a task set where none was before.
					If (OverrideBlank(prevBillingSchedule("TaskFullName"), "") <> OverrideBlank(billingSchedule("TaskFullName"))) And OverrideBlank(prevBillingSchedule("TaskFullName"), "").Length > 0 Then
						If OverrideBlank(billingSchedule("TaskFullName"), "").Length > 0 Then
							changeEvent = "Billing Schedule Task was changed from '" & OverrideBlank(prevBillingSchedule("TaskFullName")) & "' to '" & OverrideBlank(billingSchedule("TaskFullName")) & "'"
						Else
							changeEvent = "Billing Schedule Task '" & OverrideBlank(prevBillingSchedule("TaskFullName")) & "' was removed"
						End If

						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Billing Schedule Task", GetUserName(userKey), changeEvent)
					End If

					If (OverrideBlank(prevBillingSchedule("TaskFullName")) <> OverrideBlank(billingSchedule("TaskFullName"))) And OverrideBlank(prevBillingSchedule("TaskFullName"), "").Length = 0 Then
						changeEvent = "Billing Schedule Task was updated to '" & OverrideBlank(billingSchedule("TaskFullName")) & "'"
						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Billing Schedule Task", GetUserName(userKey), changeEvent)
					End If


					' Comments follow the same pattern: non-empty old comments are changed or
					' removed here, and empty old comments are reported as updated in the next
					' block.
					If (OverrideBlank(prevBillingSchedule("Comments"), "") <> OverrideBlank(billingSchedule("Comments"))) And OverrideBlank(prevBillingSchedule("Comments"), "").Length > 0 Then
						If OverrideBlank(billingSchedule("Comments"), "").Length > 0 Then
							changeEvent = "Billing Schedule Comment was changed from '" & OverrideBlank(prevBillingSchedule("Comments")) & "' to '" & OverrideBlank(billingSchedule("Comments")) & "'"
						Else
							changeEvent = "Billing Schedule Comments '" & OverrideBlank(prevBillingSchedule("Comments")) & "' was removed"
						End If
						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Billing Schedule Comments", GetUserName(userKey), changeEvent)
					End If

					If (OverrideBlank(prevBillingSchedule("Comments")) <> OverrideBlank(billingSchedule("Comments"))) And OverrideBlank(prevBillingSchedule("Comments"), "").Length = 0 Then
						changeEvent = "Billing Schedule Comment was updated to '" & OverrideBlank(billingSchedule("Comments")) & "'"
						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Billing Schedule Comments", GetUserName(userKey), changeEvent)
					End If

					' Next Bill Date has three cases, handled in turn: cleared (old set, new
					' empty), newly set (old empty, new set), and moved (both set with different
					' values).
					If (OverrideBlank(billingSchedule("NextBillDate")).Length = 0) And (OverrideBlank(prevBillingSchedule("NextBillDate")).Length > 0) Then
						changeEvent = "Next Bill Date '" & FormatDate(OverrideBlank(prevBillingSchedule("NextBillDate")), culture) & "' was removed"
						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Next Bill Date", GetUserName(userKey), changeEvent)
					End If

					If (OverrideBlank(prevBillingSchedule("NextBillDate")).Length = 0) And (OverrideBlank(billingSchedule("NextBillDate")).Length > 0) Then
						changeEvent = "Next Bill Date was updated to '" & FormatDate(OverrideBlank(billingSchedule("NextBillDate")), culture) & "'"
						LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
						setup.addChangeValue(changeValues, "Next Bill Date", GetUserName(userKey), changeEvent)
					End If

					' The moved case compares both values converted with CDate, so text that
					' differs but gives the same date logs nothing.
					If (Not IsDBNull(prevBillingSchedule("NextBillDate"))) And (OverrideBlank(billingSchedule("NextBillDate")).Length > 0) Then
                        If (Not Date.Equals(CDate(OverrideBlank(prevBillingSchedule("NextBillDate"))), CDate(OverrideBlank(billingSchedule("NextBillDate"))))) Then
                            If OverrideBlank(billingSchedule("NextBillDate")).Length > 0 Then
                                changeEvent = "Next Bill Date was changed from '" & FormatDate(OverrideBlank(prevBillingSchedule("NextBillDate")), culture) & "' to '" & FormatDate(OverrideBlank(billingSchedule("NextBillDate")), culture) & "'"
                                LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
                                setup.addChangeValue(changeValues, "Next Bill Date", GetUserName(userKey), changeEvent)
                            End If
                        End If
                    End If

                    ' AdvanceBill values are compared with blanks treated as 0. A new value of 1
                    ' reports "turned on", and any other value reports "turned off".
                    If OverrideBlank(prevBillingSchedule("AdvanceBill"), 0, "") <> OverrideBlank(billingSchedule("AdvanceBill"), 0, "") Then
                        If OverrideBlank(billingSchedule("AdvanceBill"), 0, "") = 1 Then
                            changeEvent = "Create Invoice as Advance Bill was turned on for the Billing Schedule"
                        Else
                            changeEvent = "Create Invoice as Advance Bill was turned off for the Billing Schedule"
                        End If
                        LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Schedule Changed", projectKey, changeEvent, projectNumber)
                        setup.addChangeValue(changeValues, "Create Invoice as Advance Bill", GetUserName(userKey), changeEvent)
                    End If
                Else
                    ' A line saved with key 0 is new, so a single "added" entry is logged instead
                    ' of field comparisons.
                    LogEvent(companyKey, userKey, "Project", projectKey, "Added Billing Schedule", projectKey, "Billing Schedule Added", projectNumber)
                    setup.addChangeValue(changeValues, "Added Billing Schedule", GetUserName(userKey), "Added Billing Schedule")
                End If

            End If

            ' Users are notified only for non-API instances. The collected changeValues list is
            ' sent even when no field change was recorded.
            If _forAPI = False Then
                Dim request5 As New RemoteObjectRequest(companyKey, userKey)
                request5.clearParams()
                request5.addParam("projectKey", projectKey)
                request5.addParam("notifyChangedVals", changeValues)
                setup.notifyUsersOfChanges(request5)
            End If

		End If
		Return response
	End Function

	''' <summary>
	''' Routes an API save by owner. A positive ProjectKey wins and reuses updateBillingSchedule.
	''' Otherwise a positive CampaignKey inserts a line through the campaign Setup. When neither key
	''' is positive, the response comes back unchanged.
	''' </summary>
	Function updateEDI(request As ASObject) As ASObject

		' If the user doesn't have access, return that in the xml and exit sub
		If initRequest(request) = False Then
			Return response
		End If

		Dim projectKey As Long = OverrideBlank(parms("billingSchedule").Item("ProjectKey"), 0)
		Dim campaignKey As Long = OverrideBlank(parms("billingSchedule").Item("CampaignKey"), 0)

		If projectKey > 0 Then
			' updateBillingSchedule runs initRequest again on the same request, and its "key"
			' result is copied into BillingScheduleKey for the API caller.
			response = updateBillingSchedule(request)
            response.Add("BillingScheduleKey", DirectCast(response, Hashtable)("key"))
		Else
			If campaignKey > 0 Then

				Dim setup As New Campaigns.Setup(True)
				' The campaign key is set on the campaign Setup before the nested billingSchedule
				' object is handed to insertBillingScheduleLine.
				setup.CampaignKeyForAPI = campaignKey

				Dim request4 As ASObject = CType(parms("billingSchedule"), ASObject)
				Dim billingScheduleKey As Long = setup.insertBillingScheduleLine(request4)

				' A returned key of 0 or less is reported as error -102.
				If billingScheduleKey > 0 Then
                    response.Add("BillingScheduleKey", billingScheduleKey)
                Else
                    appendError("-102", "row", CType(billingScheduleKey, String), "editproject")
                End If
            End If
        End If

        Return response
	End Function


	''' <summary>
	''' Resolves the project or campaign ID of an import row to a key and sets per-row rules for
	''' AdvanceBill. It then requires exactly one resolved owner, checks field formats, and returns
	''' true when the row has no errors.
	''' </summary>
	Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

		Dim projectKey As Long = 0
		Dim campaignKey As Long = 0
        With validation

            If .getFieldValue("ProjectKey").Length > 0 Then
                ' ValidProjectNumber is called with -1 as an argument. Below, a negative result
                ' blocks the task lookup with an error, and a positive result allows it.
                projectKey = ValidProjectNumber(.companyKey, .getFieldValue("ProjectKey"), -1, 0)
                .setEntityKey("ProjectKey", projectKey)
                If .columnExists("TaskKey") Then
                    If projectKey < 0 Then
                        .addRowError("You must specify a Project Number in order to validate the Task ID")
                    Else
                        If projectKey > 0 Then
                            ' The task is resolved only within the resolved project, and with
                            ' LookupOnly as the restriction.
                            .setEntityKey("TaskKey", ValidTask(projectKey, .getFieldValue("TaskKey"), TaskRestriction.LookupOnly))
                        End If
                    End If
                End If
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", projectKey, , )
                Dim projectRow As DataRow = d.ExecuteDataRow("sptProjectGet")
                If Not projectRow Is Nothing Then
                    ' Projects whose billingmethod is 2 require AdvanceBill to hold a valid
                    ' boolean.
                    If OverrideBlank(projectRow("billingmethod"), 0, "") = 2 Then
                        .validBoolean("AdvanceBill", False)
                    End If
                End If
            End If

            If .getFieldValue("CampaignKey").Length > 0 Then
                campaignKey = ValidCampaignByID(.companyKey, .getFieldValue("CampaignKey"), -1)
                .setEntityKey("CampaignKey", campaignKey)
                d.RemoveParameters()
                d.AddParameter("@CampaignKey", campaignKey, , )
                Dim campaignRow As DataRow = d.ExecuteDataRow("sptCampaignGet")
                If Not campaignRow Is Nothing Then
                    ' For campaigns, BillBy 1 forces AdvanceBill to 1. Otherwise,
                    ' UseCampaignBudget 1 requires AdvanceBill to be a valid boolean.
                    If OverrideBlank(campaignRow("BillBy"), 0, "") = 1 Then
                        .setFieldValue("AdvanceBill", 1)
                    Else
                        If OverrideBlank(campaignRow("UseCampaignBudget"), 0, "") = 1 Then .validBoolean("AdvanceBill", False)
                    End If
                End If

            End If

            ' For example, a row with both IDs blank leaves both keys at 0 and fails here, while a
            ' row whose project and campaign both resolve fails the next check.
            If projectKey <= 0 And campaignKey <= 0 Then
                .addRowError("A Project Number or Campaign ID is required.")
            End If

            If projectKey > 0 And campaignKey > 0 Then
                .addRowError("You cannot specify both a Project Number and a Campaign ID.")
            End If

            ' Format checks: NextBillDate must be a date, Comments can hold at most 4000
            ' characters, PercentBudget is capped at 100, and DollarAmount must be a number.
            .validDate("NextBillDate")
            .validLength("Comments", 4000)
            .validNumber("PercentBudget", false, true, 100)
			.validNumber("DollarAmount", false, true)
        End With

		Return Not validation.rowErrorsExist
	End Function

	''' <summary>
	''' Enforces the cross-field rules of a schedule row. It then requires the row's Next Bill Date
	''' to differ from the dates of the owner's existing lines, and returns true when no row errors
	''' exist.
	''' </summary>
	Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

        Dim ProjectKey As Long = 0
        Dim CampaignKey As Long = 0

        With validation
            ProjectKey = OverrideBlank(.getFieldValue("ProjectKey"), 0)
            CampaignKey = OverrideBlank(.getFieldValue("CampaignKey"), 0)

            ' A line needs a Next Bill Date or a task to trigger it. A blank date with task 0
            ' fails.
            If OverrideBlank(.getFieldValue("NextBillDate"), "") = "" And OverrideBlank(.getFieldValue("TaskKey"), 0) = 0 Then
                .addRowError("Either Next Bill Date or Task must be entered.")
            End If

            ' Percent and dollar amount are exclusive. For example, PercentBudget 10 with
            ' DollarAmount 500 fails, while 10 with 0 passes.
            If OverrideBlank(.getFieldValue("PercentBudget"), 0) > 0 And OverrideBlank(.getFieldValue("DollarAmount"), 0) > 0 Then
                .addRowError("You must enter a percentage or a fixed amount, not both")
            End If

            ' The uniqueness lookups run only when the row has no errors so far.
            If Not .rowErrorsExist Then
                If ProjectKey > 0 Then
                    Dim projBillingSchedDate As Date?
                    Dim billingSchedDate As Date?
                    ' The null-conditional call treats a missing field the same as an empty one,
                    ' which leaves billingSchedDate without a value and skips the comparison.
                    If Not String.IsNullOrEmpty(.getFIeldValue("NextBillDate")?.ToString()) Then
                        billingSchedDate = Date.Parse(.getFIeldValue("NextBillDate").ToString)
                    End If

                    d.RemoveParameters()
                    d.AddParameter("@ProjectKey", ProjectKey, , )
                    Dim projScheduleDT As DataTable = d.ExecuteDataTable("sptBillingScheduleGetList")
                    ' Each existing line's NextBillDate is parsed and compared by its date part
                    ' only, so time of day is ignored. The first match adds the error and ends the
                    ' loop.
                    For Each row As DataRow In projScheduleDT.Rows
                        If Not IsDBNull(row("NextBillDate")) Then
                            If Not String.IsNullOrEmpty(row("NextBillDate")?.ToString()) Then
                                projBillingSchedDate = Date.Parse(row("NextBillDate").ToString)
                            End If
                        End If
                        If billingSchedDate.HasValue And projBillingSchedDate.HasValue Then
                            If Date.Compare(billingSchedDate.Value.Date, projBillingSchedDate.Value.Date) = 0 Then
                                .addRowError("The date to bill must be unique.")
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Campaign lines get the same uniqueness check, using the list of schedule lines
                ' for the campaign key.
                If CampaignKey > 0 Then

                    Dim projBillingSchedDate As Date?
                    Dim billingSchedDate As Date?
                    If Not String.IsNullOrEmpty(.getFIeldValue("NextBillDate")?.ToString()) Then
                        billingSchedDate = Date.Parse(.getFIeldValue("NextBillDate").ToString)

                    End If

                    d.RemoveParameters()
                    d.AddParameter("@CampaignKey", CampaignKey, , )
                    Dim campaignScheduleDT As DataTable = d.ExecuteDataTable("sptBillingScheduleGetList")
                    For Each row As DataRow In campaignScheduleDT.Rows
                        If Not IsDBNull(row("NextBillDate")) Then
                            If Not String.IsNullOrEmpty(row("NextBillDate")?.ToString()) Then
                                projBillingSchedDate = Date.Parse(row("NextBillDate").ToString)
                            End If
                        End If
                        If billingSchedDate.HasValue And projBillingSchedDate.HasValue Then
                            If Date.Compare(billingSchedDate.Value.Date, projBillingSchedDate.Value.Date) = 0 Then
                                .addRowError("The date to bill must be unique.")
                                Exit For
                            End If
                        End If
                    Next
                End If

            End If

        End With

        Return Not validation.rowErrorsExist

	End Function

#End Region
End Class
End Namespace
