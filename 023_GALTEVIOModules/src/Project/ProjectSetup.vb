' Saves a project's setup sent as an ASObject: it reads the posted project, snapshots the stored
' project row, runs sptProjectUpdateSetup, and only when that succeeds logs activity events and
' renames WebDAV folders. The stored row must be read before the update, because each change event
' compares those earlier values with the posted ones. A negative procedure result is mapped to row
' errors, and the method returns at the errorsExist check before custom fields, assigned users,
' user services, billing schedule, split billing and billing items are processed. All database
' calls go through the shared DAL inside one With block, so each step clears the parameters left
' by the previous step before adding its own.
Imports GALTEVIO.Framework
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace Project
Partial Public Class ProjectSetup
    Inherits RemoteObjectHandler
    Implements IValidation

#Region "Project Setup"

    ''' <summary>
    ''' Returns Me.response in every path. data("ProjectKey"), ClosedChanged, ProjectCloseDate,
    ''' setClosed and notDeletedUsers are written onto the response along the way, and errors and
    ''' warnings are appended to it rather than thrown. The one exception that is rethrown is a
    ''' database error other than the row-size error.
    ''' </summary>
    Public Function update(ByVal request As ASObject) As ASObject
        ' If initRequest reports failure, the response it prepared is returned unchanged and
        ' nothing is read or saved.
        If Not initRequest(request, True, False) Then Return Me.response

        Dim errorMsg As String = ""

        ' The prior status and closed flag come from parms as sent by the caller, not from the
        ' stored row. They decide whether users are notified and whether a close or reopen event
        ' is logged.
        Dim currentStatusKey As Long = DBUtil.OverrideBlank(parms("currentStatusKey"), 0, "")
        Dim currentClosed As Short = DBUtil.OverrideBlank(parms("currentClosed"), 0, "")
        ' Every project field below is read from this posted object. Most keys are read with 0 as
        ' the override value, so a blank key behaves like 0 in later comparisons.
        Dim project As ASObject = parms("project")
        Dim projectKey As Long = DBUtil.OverrideBlank(project("ProjectKey"), 0, "")
        Dim projectNumber As String = DBUtil.OverrideBlank(project("ProjectNumber"))
        Dim projectName As String = DBUtil.OverrideBlank(project("ProjectName"))
        Dim projectStatusKey As Long = DBUtil.OverrideBlank(project("ProjectStatusKey"), 0, "")
        Dim clientKey As Long = DBUtil.OverrideBlank(project("ClientKey"), 0, "")
        Dim closed As Short = DBUtil.OverrideBlank(project("Closed"), 0, "")
        Dim officeKey As Long = DBUtil.OverrideBlank(project("OfficeKey"), 0, "")

        ' Set only when the posted closed flag differs from currentClosed on a successful save. It
        ' is returned as ClosedChanged even when the save failed.
        Dim closedChanged As Boolean = False
        Dim cf As New Framework.CustomFields
        Dim f As New Functions
        Dim currentUser As New DBSession
        currentUser.Load("user", userKey, False)
        Dim strSQL As String
        ' True only in the WebDAV branch, when number, name or client differ from the stored row.
        ' It gates the number and name change log entries as well as the folder rename.
        Dim companyChanged As Boolean = False
        Dim oldProjectNumber As String
        Dim oldProjectName As String
        Dim oldWebDavProjectNumber As String
        Dim oldWebDavProjectName As String
        Dim oldFilesArchived As Short
        Dim oldClientKey As Long
        Dim officeKey2 As Long
        Dim rowParent As System.Data.DataRow
        Dim oldAccountManager As Long
        Dim oldBillingStatusKey As Long
        Dim oldProjectStatusKey As Long
        Dim oldGetRateFrom As Long
        Dim oldTimeRateSheetKey As Long
        Dim oldTitleRateSheetKey As Long
        Dim oldGetMarkupFrom As Long
        Dim oldDetailedNotes As String
        Dim oldStatusNotes As String
        Dim startDateChanged As Boolean = False
        Dim completeDateChanged As Boolean = False

        'get the current values before the project is updated
        rowParent = f.GetProjectRow(projectKey)
        ' These earlier values are captured in locals before the update. Re-reading rowParent
        ' later, for the close date, does not disturb the comparisons made after the save.
        oldAccountManager = DBUtil.OverrideNull(rowParent("AccountManager"), 0)
        oldBillingStatusKey = DBUtil.OverrideNull(rowParent("ProjectBillingStatusKey"), 0)
        oldProjectStatusKey = DBUtil.OverrideNull(rowParent("ProjectStatusKey"), 0)
        oldGetRateFrom = DBUtil.OverrideNull(rowParent("GetRateFrom"), 0)
        oldGetMarkupFrom = DBUtil.OverrideNull(rowParent("GetMarkupFrom"), 0)
        oldDetailedNotes = DBUtil.OverrideBlank(rowParent("DetailedNotes"))
        oldStatusNotes = DBUtil.OverrideBlank(rowParent("StatusNotes"))
        ' The rate sheet keys are kept so a change of sheet can be detected when the rate source
        ' itself stays the same.
        oldTimeRateSheetKey = DBUtil.OverrideBlank(rowParent("TimeRateSheetKey"), 0, "")
        oldTitleRateSheetKey = DBUtil.OverrideBlank(rowParent("TitleRateSheetKey"), 0, "")

        'Start Date Changed
        Dim startDateEvent As String = ""
        ' Start date change detection has four cases. Stored and posted both present: changed only
        ' if the parsed values differ. Stored present and posted blank: logged as set to nothing.
        ' Stored null and posted present: logged as changed. Both empty: no event. The text is
        ' built now, but it is logged only after the update succeeds.
        If Not IsDBNull(rowParent("StartDate")) Then
            If DBUtil.OverrideBlank(project("StartDate")).Length > 0 Then
                ' Both sides go through CDate, so the stored value and the posted string are
                ' compared as Date values rather than as text. Different string formats of the
                ' same moment therefore do not count as a change.
                If Not Date.Equals(CDate(DBUtil.OverrideBlank(rowParent("StartDate"))), CDate(DBUtil.OverrideBlank(project("StartDate")))) Then
                    startDateChanged = True
                    ' The date in the event text is formatted with the current user's culture,
                    ' which is why the user record is loaded above.
                    startDateEvent = "Start Date was changed to " & DBUtil.FormatDate(DBUtil.OverrideBlank(project("StartDate")), currentUser.Culture, 0)
                End If
            Else
                startDateChanged = True
                startDateEvent = "Start Date was set to nothing on this project "
            End If
        Else
            If DBUtil.OverrideBlank(project("StartDate")).Length > 0 Then
                startDateChanged = True
                startDateEvent = "Start Date was changed to " & DBUtil.FormatDate(DBUtil.OverrideBlank(project("StartDate")), currentUser.Culture, 0)
            End If
        End If

        'Complete Date Changed
        Dim completeDateEvent As String = ""
        ' Same four-case comparison as the start date, applied to CompleteDate.
        If Not IsDBNull(rowParent("CompleteDate")) Then
            If DBUtil.OverrideBlank(project("CompleteDate")).Length > 0 Then
                If Not Date.Equals(CDate(DBUtil.OverrideBlank(rowParent("CompleteDate"))), CDate(DBUtil.OverrideBlank(project("CompleteDate")))) Then
                    completeDateChanged = True
                    ' Formatted in the user's culture, like the start date text.
                    completeDateEvent = "Complete Date was changed to " & DBUtil.FormatDate(DBUtil.OverrideBlank(project("CompleteDate")), currentUser.Culture, 0)
                End If
            Else
                completeDateChanged = True
                completeDateEvent = "Complete Date was set to nothing on this project "
            End If
        Else
            If DBUtil.OverrideBlank(project("CompleteDate")).Length > 0 Then
                completeDateChanged = True
                completeDateEvent = "Complete Date was changed to " & DBUtil.FormatDate(DBUtil.OverrideBlank(project("CompleteDate")), currentUser.Culture, 0)
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' WebDAV - check for projectNumber and projectName Changes
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        'First get the current values from Webdav
        If f.usingWebDAV(companyKey) Then

            ' The old number, name, WebDAV folder names, client, archive flag and office are read
            ' only here, inside the WebDAV branch. Without WebDAV they keep their defaults and
            ' companyChanged stays False.
            If Not IsNothing(rowParent) Then
                oldProjectNumber = DBUtil.OverrideNull(rowParent("ProjectNumber"))
                oldProjectName = DBUtil.OverrideNull(rowParent("ProjectName"))

                ' The WebDAV names are the folder names currently on the server. They are later
                ' handed to the WebDAV object as the identity of the folders to rename.
                oldWebDavProjectNumber = DBUtil.OverrideNull(rowParent("WebDavProjectNumber"))
                oldWebDavProjectName = DBUtil.OverrideNull(rowParent("WebDavProjectName"))
                oldClientKey = DBUtil.OverrideNull(rowParent("ClientKey"), 0)
                oldFilesArchived = DBUtil.OverrideNull(rowParent("FilesArchived"), 0)
                ' This is the stored office, compared below with the posted officeKey to detect an
                ' office move.
                officeKey2 = DBUtil.OverrideNull(rowParent("OfficeKey"), 0)

                ' Any difference in number, name or client triggers a folder rename after a
                ' successful save. Example: if only OfficeKey changes, this stays False and the
                ' folders keep their names, as the Else comment notes. The Or operators evaluate
                ' all three comparisons.
                If oldProjectNumber <> projectNumber Or oldProjectName <> projectName Or Not oldClientKey = clientKey Then
                    ' Project has changed. Track things and prepare to process webdav project update
                    companyChanged = True

                Else
                    ' Project has NOT changed. We won't rename the folder, even though it may have changed office/server

                End If
            End If

            'Begin processing setup in webdav
            Dim oldWebDavServerOptions As WebDAVServerOptions
            oldWebDavServerOptions = f.GetWebDAVServerOptions(companyKey, officeKey)
            If Not officeKey2 = officeKey Then


                'We need to know whether or not the old office used a different serverURL
                Dim oldServerURL As String
                Dim newServerURL As String
                ' Options for the stored office, to compare its server with the new one.
                oldServerURL = f.GetWebDAVServerOptions(companyKey, officeKey2).serverURL
                newServerURL = oldWebDavServerOptions.serverURL
                ' A different server only produces a warning. The save still proceeds, and the
                ' code does not move any files.
                If Not oldServerURL = newServerURL Then
                    appendWarning("Changing the Office is going to cause this project to use a different WebDAV server for its files. If you already have files on this project, you will need to move the files to your new WebDAV server.", "", 0, "")
                End If

            End If

            ' Any error already recorded at this point stops the method before the database
            ' update.
            If Me.errorsExist Then
                Return Me.setResponse
            End If
        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        With DAL
        ' The DAL is shared across the whole method. Clearing it first keeps parameters from
        ' earlier calls out of sptProjectUpdateSetup.
        .RemoveParameters(False)
        .AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
        .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        .AddParameter("@ProjectName", SqlDbType.VarChar, 100, projectName, 0, 0)
        .AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, projectNumber, 0, 0)
        ' Optional foreign keys are passed through DBValue with 0 as its second argument.
        ' ProjectStatusKey and CustomFieldKey are passed as read.
        .AddParameter("@ProjectTypeKey", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("ProjectTypeKey"), 0, ""), 0))
        .AddParameter("@ClientDivisionKey", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("ClientDivisionKey"), 0, ""), 0))
        .AddParameter("@ClientProductKey", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("ClientProductKey"), 0, ""), 0))
        .AddParameter("@ClientKey", SqlDbType.Int, DBUtil.DBValue(clientKey, 0))
        .AddParameter("@CampaignKey", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("CampaignKey"), 0, ""), 0))
        .AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, DBUtil.DBValue(DBUtil.OverrideBlank(project("ClientProjectNumber"))), 0, 0)
        .AddParameter("@RequestKey", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("RequestKey"), 0, ""), 0))
        .AddParameter("@BillingContact", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("BillingContact"), 0, ""), 0))
        .AddParameter("@CustomFieldKey", SqlDbType.Int, DBUtil.OverrideBlank(project("CustomFieldKey"), 0, ""))

        .AddParameter("@OfficeKey", SqlDbType.Int, DBUtil.DBValue(officeKey, 0))
        .AddParameter("@GLCompanyKey", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("GLCompanyKey"), 0, ""), 0))
        .AddParameter("@GLCompanySource", SqlDbType.Int, DBUtil.OverrideBlank(project("GLCompanySource"), 0, ""))
        .AddParameter("@ClassKey", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("ClassKey"), 0, ""), 0))
        .AddParameter("@AccountManager", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("AccountManager"), 0, ""), 0))
        ' The closed flag goes through an overload with no SqlDbType, unlike most of its
        ' neighbours.
        .AddParameter("@Closed", closed, 0, 0)
        .AddParameter("@ProjectStatusKey", SqlDbType.Int, projectStatusKey)
        ' Billing status uses the sized overload, and it is also compared against
        ' oldBillingStatusKey after the save.
        .AddParameter("@ProjectBillingStatusKey", SqlDbType.Int, 10, DBUtil.DBValue(DBUtil.OverrideBlank(project("ProjectBillingStatusKey"), 0, ""), 0), 0, 0)
        ' StatusNotes and DetailedNotes are also compared against the stored text after the save
        ' to log "notes updated" events. Their size limits are 100 and 4000.
        .AddParameter("@StatusNotes", SqlDbType.VarChar, 100, DBUtil.DBValue(DBUtil.OverrideBlank(project("StatusNotes"))), 0, 0)
        .AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, DBUtil.DBValue(DBUtil.OverrideBlank(project("DetailedNotes"))), 0, 0)
        .AddParameter("@ClientNotes", SqlDbType.VarChar, 4000, DBUtil.DBValue(DBUtil.OverrideBlank(project("ClientNotes"))), 0, 0)
        ' Description is sent as Text with Integer.MaxValue as its size, so it carries no length
        ' cap on this side.
        .AddParameter("@Description", SqlDbType.Text, Integer.MaxValue, DBUtil.DBValue(DBUtil.OverrideBlank(project("Description"))), 0, 0)
        .AddParameter("@ImageFolderKey", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("ImageFolderKey"), 0, ""), 0))

        .AddParameter("@KeyPeople1", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("KeyPeople1"), 0, ""), 0))
        .AddParameter("@KeyPeople2", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("KeyPeople2"), 0, ""), 0))
        .AddParameter("@KeyPeople3", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("KeyPeople3"), 0, ""), 0))
        .AddParameter("@KeyPeople4", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("KeyPeople4"), 0, ""), 0))
        .AddParameter("@KeyPeople5", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("KeyPeople5"), 0, ""), 0))
        .AddParameter("@KeyPeople6", SqlDbType.Int, DBUtil.DBValue(DBUtil.OverrideBlank(project("KeyPeople6"), 0, ""), 0))

        ' Both project dates go through DBDateValue as SmallDateTime. The blank-versus-set logic
        ' above only decides what gets logged, not what is saved.
        .AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, DBUtil.DBDateValue(DBUtil.OverrideBlank(project("StartDate")), False), 0, 0)
        .AddParameter("@CompleteDate", SqlDbType.SmallDateTime, 16, DBUtil.DBDateValue(DBUtil.OverrideBlank(project("CompleteDate")), False), 0, 0)
        ' Work day flags use 1 as the override value for Monday to Friday and 0 for Saturday and
        ' Sunday.
        .AddParameter("@WorkMon", SqlDbType.TinyInt, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("WorkMon"), 1, "")), 0, 0)
        .AddParameter("@WorkTue", SqlDbType.TinyInt, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("WorkTue"), 1, "")), 0, 0)
        .AddParameter("@WorkWed", SqlDbType.TinyInt, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("WorkWed"), 1, "")), 0, 0)
        .AddParameter("@WorkThur", SqlDbType.TinyInt, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("WorkThur"), 1, "")), 0, 0)
        .AddParameter("@WorkFri", SqlDbType.TinyInt, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("WorkFri"), 1, "")), 0, 0)
        .AddParameter("@WorkSat", SqlDbType.TinyInt, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("WorkSat"), 0, "")), 0, 0)
        .AddParameter("@WorkSun", SqlDbType.TinyInt, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("WorkSun"), 0, "")), 0, 0)

        ' ScheduleDirection uses 1 as its override value and is passed without DBValue.
        .AddParameter("@ScheduleDirection", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ScheduleDirection"), 1, ""), 0, 0)

        ' Flight dates are converted the same way as the project dates but have no change logging.
        .AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, DBUtil.DBDateValue(DBUtil.OverrideBlank(project("FlightStartDate")), False), 0, 0)
        .AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, DBUtil.DBDateValue(DBUtil.OverrideBlank(project("FlightEndDate")), False), 0, 0)
        .AddParameter("@FlightInterval", SqlDbType.TinyInt, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("FlightInterval"), 0, "")), 0, 0)

        .AddParameter("@ProjectColor", SqlDbType.VarChar, 10, DBUtil.OverrideBlank(project("ProjectColor")), 0, 0)
        .AddParameter("@CampaignBudgetKey", DBUtil.DBValue(DBUtil.OverrideBlank(project("CampaignBudgetKey"), 0, ""), 0), 0, 0)
        .AddParameter("@TeamKey", DBUtil.DBValue(DBUtil.OverrideBlank(project("TeamKey"), 0, ""), 0), 0, 0)
        .AddParameter("@LeadKey", DBUtil.DBValue(DBUtil.OverrideBlank(project("LeadKey"), 0, ""), 0), 0, 0)
        .AddParameter("@LayoutKey", DBUtil.DBValue(DBUtil.OverrideBlank(project("LayoutKey"), 0, ""), 0), 0, 0)
        .AddParameter("@CampaignSegmentKey", DBUtil.DBValue(DBUtil.OverrideBlank(project("CampaignSegmentKey"), 0, ""), 0), 0, 0)

        ' GetRateFrom is saved here and compared with oldGetRateFrom after the save to log labor
        ' rate changes.
        .AddParameter("@GetRateFrom", DBUtil.OverrideBlank(project("GetRateFrom"), 0, ""), 0, 0)
        ' HourlyRate is read with an extra argument of 2 and sent as Money.
        .AddParameter("@HourlyRate", SqlDbType.Money, DBUtil.OverrideBlank(project("HourlyRate"), 0, "", 2))
        .AddParameter("@TimeRateSheetKey", SqlDbType.Int, DBUtil.OverrideBlank(project("TimeRateSheetKey"), 0, ""))
        .AddParameter("@OverrideRate", DBUtil.OverrideBlank(project("OverrideRate"), 0, ""), 0, 0)
        .AddParameter("@NonBillable", DBUtil.OverrideBlank(project("NonBillable"), 0, ""), 0, 0)
        .AddParameter("@UtilizationType", DBUtil.OverrideBlank(project("UtilizationType")), 0, 0)

        ' GetMarkupFrom and ItemRateSheetKey drive the purchasing markup event logged after the
        ' save.
        .AddParameter("@GetMarkupFrom", SqlDbType.SmallInt, DBUtil.OverrideBlank(project("GetMarkupFrom"), 0, ""))
        .AddParameter("@ItemRateSheetKey", SqlDbType.Int, DBUtil.OverrideBlank(project("ItemRateSheetKey"), 0, ""))
        ' Markup and commission values go through AddParameterDec, the only decimal-specific
        ' overload used here.
        .AddParameterDec("@ItemMarkup", DBUtil.OverrideBlank(project("ItemMarkup"), 0, "", 2))
        .AddParameterDec("@IOCommission", DBUtil.OverrideBlank(project("IOCommission"), 0, "", 2))
        .AddParameterDec("@BCCommission", DBUtil.OverrideBlank(project("BCCommission"), 0, "", 2))

        .AddParameter("@Template", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("Template"), 0, ""), 0, 0)
        .AddParameter("@RetainerKey", SqlDbType.Int, 16, DBUtil.OverrideBlank(project("RetainerKey"), 0, ""), 0, 0)
        .AddParameter("@BillingMethod", SqlDbType.SmallInt, 16, DBUtil.OverrideBlank(project("BillingMethod"), 0, ""), 0, 0)
        .AddParameter("@ExpensesNotIncluded", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ExpensesNotIncluded"), 0, ""), 0, 0)
        .AddParameter("@AutoIDTask", DBUtil.OverrideBlank(project("AutoIDTask"), 0, ""), 0, 0)
        .AddParameter("@SimpleSchedule", DBUtil.OverrideBlank(project("SimpleSchedule"), 0, ""), 0, 0)

        ' The eight client budget and actual visibility flags use 1 as their override value, while
        ' the two invoice and WIP flags that follow use 0.
        .AddParameter("@ClientBHours", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ClientBHours"), 1, ""), 0, 0)
        .AddParameter("@ClientBLabor", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ClientBLabor"), 1, ""), 0, 0)
        .AddParameter("@ClientBCO", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ClientBCO"), 1, ""), 0, 0)
        .AddParameter("@ClientBExpenses", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ClientBExpenses"), 1, ""), 0, 0)
        .AddParameter("@ClientAHours", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ClientAHours"), 1, ""), 0, 0)
        .AddParameter("@ClientALabor", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ClientALabor"), 1, ""), 0, 0)
        .AddParameter("@ClientAPO", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ClientAPO"), 1, ""), 0, 0)
        .AddParameter("@ClientAExpenses", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ClientAExpenses"), 1, ""), 0, 0)
        .AddParameter("@ShowTransactionsOnInvoices", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("ShowTransactionsOnInvoices"), 0, ""), 0, 0)
        .AddParameter("@DoNotPostWIP", SqlDbType.TinyInt, 16, DBUtil.OverrideBlank(project("DoNotPostWIP"), 0, ""), 0, 0)
        .AddParameter("@BillingGroupKey", SqlDbType.Int, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("BillingGroupKey"), 0, ""), 0), 0, 0)


        .AddParameter("@ModelYear", SqlDbType.VarChar, 10, project("ModelYear"), 0, 0)
        .AddParameter("@BillingManagerKey", SqlDbType.Int, 16, DBUtil.DBValue(DBUtil.OverrideBlank(project("BillingManagerKey"), 0, ""), 0), 0, 0)
        .AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBUtil.DBValue(project("CurrencyID")), 0, 0)

        ' The title rate sheet is saved here, but the post-save logging only detects a sheet swap
        ' for rate source 5.
        .AddParameter("@TitleRateSheetKey", SqlDbType.Int, DBUtil.OverrideBlank(project("TitleRateSheetKey"), 0, ""))
        .AddParameter("@AnyoneChargeTime", DBUtil.OverrideBlank(project("AnyoneChargeTime"), 0, ""), 0, 0)
        ' Only the SQL "Cannot create a row of size" error is turned into a user message. Every
        ' other exception leaves the method.
        Try
            .ExecNonQuery("sptProjectUpdateSetup")
        Catch ex As Exception
            errorMsg = ex.Message
            ' Example: status text that pushes the row past the size limit arrives here and
            ' becomes a two-part message. That message names the caller-supplied ClientLabel and
            ' is appended as a row error below.
            If InStr(errorMsg, "Cannot create a row of size") > 0 Then
                errorMsg = "The information entered under the Status section is too large<br>"
                errorMsg = errorMsg & "Please reduce the text in Comments & Notes and or " & DBUtil.OverrideBlank(parms("ClientLabel")) & " Status"
            Else
                Throw ex
            End If
        End Try


        ' A negative return value or a captured row-size message selects the failure branch. In
        ' that branch none of the post-save logging, notification or WebDAV work runs.
        If .ReturnValue < 0 Or Len(errorMsg) > 0 Then
            ' Each known negative code becomes a specific row error. The close-related codes (-2,
            ' -9 and -301 to -305) also set setClosed to 0 on the response.
            Select Case .ReturnValue
                Case -1
                    appendError("This project number already exists", "row", "", "")
                Case -2
                    appendError("You can not close a project unless it is set to an inactive production status", "row", "", "")
                    ' setClosed is set to 0 only for refusals to close, so the caller can tell
                    ' that the closed flag was not applied.
                    response("setClosed") = 0
                Case -4
                    appendError("GL transactions exist for that project and another client ", "row", "", "")
                Case -5
                    appendError("The company does not match the company on the retainer", "row", "", "")
                Case -6
                    appendError("The status you have selected has been removed from the system", "row", "", "")

                Case -7
                    appendError("The selected campaign is not for the project client, and the campaign is not set to Bill By Project", "row", "", "")

                Case -8
                    appendError("You cannot change the campaign because this project is on an approved campaign estimate", "row", "", "")

                Case -9
                    appendError("You can not close a project with an inactive project status that still allows Time or Expenses", "row", "", "")
                    response("setClosed") = 0
                Case -10
                    appendError("The company does not match the company on the billing group", "row", "", "")
                Case -11
                    appendError("The currency does not match the currency on the retainer", "row", "", "")
                Case -12
                    appendError("The currency does not match the currency on the campaign", "row", "", "")
                Case -13
                    appendError("The currency cannot be changed when transactions have been entered for the project", "row", "", "")

                ' Codes -301 to -305 each name one kind of unbilled or open item that prevents
                ' closing.
                Case -301
                    appendError("You cannot close this project as it has unbilled time entries", "row", "", "")
                    response("setClosed") = 0
                Case -302
                    appendError("You cannot close this project as it has unbilled expense receipts", "row", "", "")
                    response("setClosed") = 0
                Case -303
                    appendError("You cannot close this project as it has unbilled miscellaneous costs", "row", "", "")
                    response("setClosed") = 0

                Case -304
                    appendError("You cannot close this project as it has unbilled vendor invoices", "row", "", "")
                    response("setClosed") = 0
                Case -305
                    appendError("You cannot close this project as it has open unbilled orders", "row", "", "")
                    response("setClosed") = 0
                Case -15
                    appendError("This project number already exists on a campaign id", "row", "", "")
            End Select
            ' The row-size message is appended after the code-based error, if any, so both can
            ' appear together.
            If Len(errorMsg) > 0 Then
                appendError(errorMsg, "row", "", "")
            End If
        Else
            data("ProjectKey") = projectKey

            Dim userName As String = DBUtil.OverrideBlank(parms("userName"))
            Dim userEmail As String = DBUtil.OverrideBlank(parms("userEmail"))
            ' Runs after every successful save, before any events are logged.
            f.RescheduleProject(projectKey, Nothing, False, False)

            ' Users are notified only when the posted status differs from the status the caller
            ' reported as current. The previous status key is passed along.
            If Not currentStatusKey = projectStatusKey Then
                notifyUsers(projectKey, currentStatusKey, userName, userEmail)
            End If

            'code to determine if project was closed or opened
            If Not currentClosed = closed Then
                Dim titleEvent As String = ""

                ' closed equal to 1 logs a close event. Any other value is treated as a reopen.
                If closed = 1 Then
                    titleEvent = "Project was closed by "
                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Closed", projectKey, titleEvent, projectNumber, "", 0)
                Else
                    titleEvent = "Project was reopened by "
                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Reopened", projectKey, titleEvent, projectNumber, "", 0)
                End If

                closedChanged = True
                ' The row is re-read after the update, so the response carries ProjectCloseDate as
                ' it is now stored. The earlier values were already copied into locals.
                rowParent = f.GetProjectRow(projectKey)
                If Not IsNothing(rowParent) Then
                    response("ProjectCloseDate") = rowParent("ProjectCloseDate")
                End If
            End If

            ' And does not short-circuit, so hasOpenPrebilledOrders runs on every successful save.
            ' The warning itself appears whenever the project is closed, not only when it was just
            ' closed.
            If closed = 1 And hasOpenPrebilledOrders(projectKey) Then
                appendWarning("Project is closed but prebilled open orders exist", "", 0, "")
            End If

            ' With UpdateCustomFieldKey equal to 1, the posted CustomFieldKey is written straight
            ' into tProject. CLng forces it to a number before it is placed in the SQL text.
            If DBUtil.OverrideBlank(project("UpdateCustomFieldKey"), 0, "") = 1 Then
                .RemoveParameters(False)
                .ExecNonQuery(CommandType.Text, "Update tProject Set CustomFieldKey = " & CLng(project("CustomFieldKey")) & " Where ProjectKey = " & data("ProjectKey"), True)
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' WebDAV - Process the changes
            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' If we make it to this point, then officeKey changes and companyChanges have been approved. 
            If companyChanged = True Then
                ' The number and name change entries are logged only after the update succeeded.
                If oldProjectNumber <> projectNumber Then
                    ' Reached only through companyChanged, so number and name change events are
                    ' logged only when the company uses WebDAV.
                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Number Changed", projectKey, "Old Project Number:" & oldProjectNumber & ". New Project Number: " & projectNumber, projectNumber, "", 0)
                End If

                If oldProjectName <> projectName Then
                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Name Changed", projectKey, "Old Project Name:" & oldProjectName & ". New Project Name: " & projectName, projectName, "", 0)
                End If

                ' If sptProjectWebDavSafeFolders returns no row, the raw posted number and name
                ' are used as the new folder names.
                Dim safeProjectNumber As String = projectNumber
                Dim safeProjectName As String = projectName
                ' Options are fetched for the posted office, so a rename targets the server of the
                ' office being saved.
                Dim webDavServerOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, DBUtil.OverrideBlank(project("OfficeKey"), 0, ""))
                .RemoveParameters(False)
                .AddParameter("@ProjectKey", projectKey, 0, 0)
                ' ReplaceProjectNameSpace is sent only for the draraLixClientFolder customization
                ' or the two Amazon server types. Without it, the procedure returns names built
                ' without that replacement.
                If hasCustomization("draraLixClientFolder") Or webDavServerOptions.isAmazon Or webDavServerOptions.isDORLEMEXAmazon Then
                    .AddParameter("@ReplaceProjectNameSpace", 1, 0, 0)
                End If
                ' The procedure returns the WebDavProjectNumber and WebDavProjectName columns read
                ' below. Whether spaces are replaced depends on the flag added above.
                Dim safeFolderRow As System.Data.DataRow = .ExecuteDataRow("sptProjectWebDavSafeFolders")
                If Not IsNothing(safeFolderRow) Then
                    safeProjectNumber = DBUtil.OverrideNull(safeFolderRow("WebDavProjectNumber"))
                    safeProjectName = DBUtil.OverrideNull(safeFolderRow("WebDavProjectName"))
                End If

                ' These fallbacks are used when no company row is found for the old client, for
                ' example when the project had no client (key 0).
                Dim oldClientID As String = "None"
                Dim oldClientName As String = "No Client"
                Dim companyRow As System.Data.DataRow = f.GetCompanyRow(oldClientKey)
                If Not IsNothing(companyRow) Then
                    ' A WebDAV-specific client ID or name is preferred, with CustomerID or
                    ' CompanyName used when it is null.
                    oldClientID = DBUtil.OverrideNull(companyRow("WebDavClientID"), DBUtil.OverrideNull(companyRow("CustomerID")))
                    oldClientName = DBUtil.OverrideNull(companyRow("WebDavCompanyName"), DBUtil.OverrideNull(companyRow("CompanyName")))
                End If

                Try
                    ' The WebDAV object is built with the old folder names, old client identity
                    ' and old archive flag. projectChanged then receives the new names, so it
                    ' works from old to new.
                    Dim webdav As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, projectKey, _
                        oldWebDavProjectNumber, oldWebDavProjectName, oldClientID, oldClientName, _
                        f.GetWebDAVServerOptions(companyKey, DBUtil.OverrideBlank(project("OfficeKey"), 0, "")).optionsString, oldFilesArchived, 0)

                    DBUtil.logDebug("About to call projectChanged. userKey = " & userKey & ". companyKey = " & companyKey & ". projectKey = " & projectKey _
                        & ". oldWebDavProjectNumber = " & oldWebDavProjectNumber & ". oldWebDavProjectName = " & oldWebDavProjectName _
                        & ". oldClientID = " & oldClientID & ". oldClientName = " & oldClientName & ". optionsString = " & f.GetWebDAVServerOptions(companyKey, DBUtil.OverrideBlank(project("OfficeKey"), 0, "")).optionsString _
                        & ". oldFilesArchived = " & oldFilesArchived & ". safeProjectNumber = " & safeProjectNumber & ". safeProjectName = " & safeProjectName _
                        & ". oldClientKey = " & oldClientKey & ". clientKey = " & clientKey)

                    ' A client argument of -1 means the client did not change. Example: old 12 and
                    ' new 12 pass -1, while old 12 and new 15 pass 15.
                    webdav.projectChanged(safeProjectNumber, safeProjectName, IIf(oldClientKey = clientKey, -1, clientKey))
                Catch ex As Exception
                    ' The project row is already saved at this point, so a rename failure is
                    ' reported as a warning and is not rolled back.
                    appendWarning("The project has been saved. However, its WebDAV folders could not be renamed: " & ex.Message, "", 0, "")
                End Try
            End If

            'check new field, has account mgr changed (AccountManager)
            If Not oldAccountManager = DBUtil.OverrideBlank(project("AccountManager"), 0, "") Then
                'activity        - Account Manager Changed
                Dim accountMgrEvent As String = ""

                ' A key greater than 0 is named through GetUserName. A key of 0 or less is logged
                ' as a removal.
                If DBUtil.OverrideBlank(project("AccountManager"), 0, "") > 0 Then
                    'get the username of the Account Manger
                    accountMgrEvent = "Account Manager was changed to " & f.GetUserName(DBUtil.OverrideBlank(project("AccountManager"), 0, ""))
                Else
                    accountMgrEvent = "Account Manager was removed from the project"
                End If
                f.LogEvent(companyKey, userKey, "Project", projectKey, "Account Manager Changed", projectKey, accountMgrEvent, projectNumber, "", 0)
            End If

            'BillingStatus Changed
            If Not oldBillingStatusKey = DBUtil.OverrideBlank(project("ProjectBillingStatusKey"), 0, "") Then
                'activity        - Billing Status Changed
                Dim billingStatusEvent As String = ""

                ' A positive billing status key is named through GetBillingStatusName. Otherwise
                ' it is logged as cleared.
                If DBUtil.OverrideBlank(project("ProjectBillingStatusKey"), 0, "") > 0 Then
                    'get the name of the Billing Status 
                    billingStatusEvent = "Billing Status was changed to " & f.GetBillingStatusName(DBUtil.OverrideBlank(project("ProjectBillingStatusKey"), 0, ""))
                Else
                    billingStatusEvent = "Billing Status was set to nothing on the project"
                End If
                f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Status Changed", projectKey, billingStatusEvent, projectNumber, "", 0)
            End If

            ' A change of rate source logs one event whose text depends on the new code. A code
            ' with no matching case, such as 7 or 8, logs an empty description.
            If Not oldGetRateFrom = DBUtil.OverrideBlank(project("GetRateFrom"), 0, "") Then
                'get rate from changed
                Dim getRateFromEvent As String = ""
                Select Case DBUtil.OverrideBlank(project("GetRateFrom"), 0, "")
                    Case 1 ' Client
                        getRateFromEvent = "Labor Rate changed to " & currentUser.LangS("Client")
                    Case 2 ' Project
                        getRateFromEvent = "Labor Rate changed to Project"
                    Case 3 ' Project/User
                        getRateFromEvent = "Labor Rate changed to Project/User"
                    Case 4 ' Service
                        getRateFromEvent = "Labor Rate changed to Service"
                    Case 5 ' Service Rate Sheet
                        ' For source 5, the chosen service rate sheet is named using the posted
                        ' TimeRateSheetKey.
                        getRateFromEvent = "Labor Rate changed to Service Rate Sheet: " & f.GetTimeRateSheetName(DBUtil.OverrideBlank(project("TimeRateSheetKey"), 0, ""))
                    Case 6 ' Task
                        getRateFromEvent = "Labor Rate changed to Task"
                    Case 9 ' Billing Title
                        getRateFromEvent = "Labor Rate changed to Billing Title"
                    Case 10 ' Billing Title Rate Sheet
                        getRateFromEvent = "Labor Rate changed to Biling Title Rate Sheet" & f.GetTitleRateSheetName(DBUtil.OverrideBlank(project("TitleRateSheetKey"), 0, ""))

                End Select
                f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, getRateFromEvent, projectNumber, "", 0)
            Else
                ' If the rate source is unchanged and still 5, swapping to a different service
                ' rate sheet is logged on its own.
                If oldGetRateFrom = 5 Then
                    If Not oldTimeRateSheetKey = DBUtil.OverrideBlank(project("TimeRateSheetKey"), 0, "") Then
                        'a different time rate sheet was selected
                        Dim getRateFromEvent As String = ""
                        getRateFromEvent = "Labor Rate Sheet changed to Service Rate Sheet: " & f.GetTimeRateSheetName(DBUtil.OverrideBlank(project("TimeRateSheetKey"), 0, ""))
                        f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, getRateFromEvent, projectNumber, "", 0)
                    End If
                End If
            End If

            'Getmarkup from has changed
            If Not oldGetMarkupFrom = DBUtil.OverrideBlank(project("GetMarkupFrom"), 0, "") Then

                Dim getMarkupFromEvent As String = ""
                ' Markup source codes 1 to 5 each produce their own text. Any other code logs an
                ' empty description.
                Select Case (DBUtil.OverrideBlank(project("GetMarkupFrom"), 0, ""))
                    Case 1 ' Client
                        getMarkupFromEvent = "Purchasing Markups changed to " & currentUser.LangS("Client")
                    Case 2 ' Project
                        getMarkupFromEvent = "Purchasing Markups changed to Project"
                    Case 3 ' Item
                        getMarkupFromEvent = "Purchasing Markups changed to Item"
                    Case 4 ' Item Rate Sheet
                        ' For source 4, the item rate sheet is named from the posted
                        ' ItemRateSheetKey.
                        getMarkupFromEvent = "Purchasing Markups changed to Item Rate Sheet: " & f.GetItemRateSheetName(DBUtil.OverrideBlank(project("ItemRateSheetKey"), 0, ""))
                    Case 5 ' Task
                        getMarkupFromEvent = "Purchasing Markups changed to Task "
                End Select
                f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Purchasing Markups Changed", projectKey, getMarkupFromEvent, projectNumber, "", 0)
            End If
            'Detailed notes has changed
            If Not oldDetailedNotes = DBUtil.OverrideBlank(project("DetailedNotes")) Then
                ' The event text contains the full new notes. Clearing the notes logs a fixed
                ' removal message instead.
                Dim detailedNotesEvent As String = DBUtil.OverrideBlank(project("DetailedNotes"))
                If detailedNotesEvent.Length > 0 Then
                    detailedNotesEvent = "Next Steps changed: " & detailedNotesEvent
                Else
                    detailedNotesEvent = "All Comments were removed from next step "
                End If


                f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Next Steps Updated", projectKey, detailedNotesEvent, projectNumber, "", 0)
            End If
            If Not oldStatusNotes = DBUtil.OverrideBlank(project("StatusNotes")) Then
                ' Same pattern as the detailed notes, applied to StatusNotes.
                Dim statusNotesEvent As String = DBUtil.OverrideBlank(project("StatusNotes"))
                If statusNotesEvent.Length > 0 Then
                    statusNotesEvent = "Status Notes changed: " & statusNotesEvent
                Else
                    statusNotesEvent = "All Comments were removed from status notes "
                End If


                f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Status Notes Updated", projectKey, statusNotesEvent, projectNumber, "", 0)
            End If

            'Start Date Changed
            If startDateChanged = True Then
                ' Uses the text built before the update, so the logged date is the posted value in
                ' the user's culture.
                f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Start Date Changed", projectKey, startDateEvent, projectNumber, "", 0)
            End If

            'Complete Date Changed
            If completeDateChanged = True Then
                ' The complete date event text was also built before the save, by the same
                ' four-case comparison.
                f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Project Complete Date Changed", projectKey, completeDateEvent, projectNumber, "", 0)
            End If
        End If

        ' Written on both the success and the failure path. It is False whenever the save failed
        ' or the closed flag did not change.
        response("ClosedChanged") = closedChanged

        ' Any error from the update stops processing here. Custom fields, users, services and
        ' billing sections run only after a successful save.
        If Me.errorsExist Then
            Return Me.response
        End If


        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Next Part. Process custom fields (if there are any)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''

        If parms("cfData") Is Nothing Then
        Else
            ' The three custom field calls run in order: init with the shared DAL and posted data,
            ' save, then complete. Completion is given tProject, ProjectKey, CustomFieldKey and
            ' the response.
            cf.saveDataInit(Me.DAL, parms("cfData"))
            cf.saveData()
            cf.saveDataComplete("Project", "tProject", "ProjectKey", response, "CustomFieldKey")
        End If


        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Next Part. Determine users that have been removed (or added) from the project, and update data appropriately
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        If parms("users") Is Nothing Then
        Else
            ' A missing users entry skips this whole section. An empty array reaches the removal
            ' loop and unassigns every current user who can be removed.
            Dim arr As System.Array = CType(parms("users"), System.Array)


            '1. Loop through arr (new array) and put each user in a hastable
            Dim newHT As New Hashtable
            Dim assignedUserKey As Long
            Dim i As Long
            If Not arr Is Nothing Then
                ' The hashtable removes duplicate UserKeys and gives fast membership tests for the
                ' removal pass.
                For i = 0 To arr.Length - 1
                    assignedUserKey = CType(arr(i)("UserKey"), Long)
                    If Not newHT.Contains(assignedUserKey) Then
                        newHT.Add(assignedUserKey, assignedUserKey)
                    End If
                Next
            End If


            '2. Next, loop through old arr (recordset) and see if any users need to be removed
            .RemoveParameters(False)
            .AddParameter("@ProjectKey", projectKey, 0, 0)
            ' The current assignments are loaded once. The same view is reused, filtered by user,
            ' in the insert-or-update pass.
            Dim oldDR As DataView = .ExecuteDataView("sptAssignmentGetProjectList")
            Dim nChanges As String = ""
            Dim changed As Boolean = False
            Dim nErrorChanges As New Hashtable
            For Each member As DataRowView In oldDR
                assignedUserKey = DBUtil.OverrideNull(member("UserKey"), 0)
                ' A current assignment whose user is not in the posted list is deleted through
                ' sptAssignmentDelete.
                If Not newHT.Contains(assignedUserKey) Then
                    'remove user
                    .RemoveParameters(False)
                    .AddParameter("@ProjectKey", projectKey, 0, 0)
                    .AddParameter("@UserKey", assignedUserKey, 0, 0)
                    .ExecNonQuery("sptAssignmentDelete")
                    ' A negative result keeps the assignment and records the user in
                    ' nErrorChanges. Codes -2 and -1 add explanatory row errors, and other
                    ' negative codes are recorded silently.
                    If .ReturnValue < 0 Then
                        ' There was some issue with being able to remove certain users from a project. We can at least report on what went wrong
                        nErrorChanges.Add(assignedUserKey, assignedUserKey)
                        Select Case .ReturnValue
                            Case -2
                                appendError("The project has been saved. However, " & f.GetUserName(assignedUserKey) & " is set up on their employee record as a person who can not be unassigned.", "row", "", "")
                            Case -1
                                appendError("The project has been saved. However, " & f.GetUserName(assignedUserKey) & " can not be unassigned because they are assigned to tasks on the project.", "row", "", "")
                            Case Else

                        End Select
                    Else
                        ' changed becomes True on the first successful removal and triggers a
                        ' single combined log entry after the loop.
                        If changed Then
                        Else
                            changed = True
                        End If
                        ' Removed user names are joined with ", " for that log entry, for example
                        ' "A, B".
                        If Len(nChanges) = 0 Then
                            nChanges = f.GetUserName(assignedUserKey)
                        Else
                            nChanges = nChanges & ", " & f.GetUserName(assignedUserKey)
                        End If
                    End If
                End If
            Next
            If changed Then
                f.LogEvent(companyKey, userKey, "Project", projectKey, "Users Removed From Project", projectKey, nChanges & " have been removed from project.", projectNumber, "", 0)
            End If
            ' Users who could not be unassigned are returned to the caller as a hashtable keyed by
            ' UserKey.
            response("notDeletedUsers") = nErrorChanges

            '3. Loop through arr (new array) and insert/update any users
            Dim changed2 As Boolean = False
            Dim nUserChanges As String = ""

            If Not arr Is Nothing Then
                For i = 0 To arr.Length - 1
                    assignedUserKey = CType(arr(i)("UserKey"), Long)
                    Dim subscribeDiary As Integer = DBUtil.OverrideBlank(arr(i)("SubscribeDiary"), 0, "")
                    Dim subscribeToDo As Integer = DBUtil.OverrideBlank(arr(i)("SubscribeToDo"), 0, "")
                    Dim deliverableNotify As Integer = DBUtil.OverrideBlank(arr(i)("DeliverableNotify"), 0, "")
                    Dim deliverableReviewer As Integer = DBUtil.OverrideBlank(arr(i)("DeliverableReviewer"), 0, "")
                    ' The filter is applied to the assignments loaded before removals. An empty
                    ' match means the user is new and is inserted. Otherwise the assignment is
                    ' updated using the AssignmentKey sent with that posted element.
                    oldDR.RowFilter = "UserKey = " & assignedUserKey
                    If oldDR.Count = 0 Then
                        .RemoveParameters(False)
                        .AddParameter("@ProjectKey", projectKey, 0, 0)
                        .AddParameter("@UserKey", assignedUserKey, 0, 0)
                        ' HourlyRate uses a decimal 0 as its override value and is sent as Money
                        ' for new assignments.
                        .AddParameter("@HourlyRate", SqlDbType.Money, DBUtil.OverrideBlank(arr(i)("HourlyRate"), 0D, "", 2))
                        .ExecNonQuery("sptAssignmentInsert")

                        If changed2 Then
                        Else
                            changed2 = True
                        End If

                        If Len(nUserChanges) = 0 Then
                            nUserChanges = f.GetUserName(assignedUserKey)
                        Else
                            nUserChanges = nUserChanges & ", " & f.GetUserName(assignedUserKey)
                        End If
                    Else
                        .RemoveParameters(False)
                        .AddParameter("@AssignmentKey", DBUtil.OverrideBlank(arr(i)("AssignmentKey"), 0, ""), 0, 0)
                        .AddParameter("@HourlyRate", SqlDbType.Money, DBUtil.OverrideBlank(arr(i)("HourlyRate"), 0D, "", 2))
                        .ExecNonQuery("sptAssignmentUpdate")
                    End If
                    ' The subscription and deliverable flags are written after both the insert and
                    ' the update, keyed by project and user, so new assignments get them too. The
                    ' values are Integers, so they are concatenated as numbers.
                    strSQL = "Update tAssignment "
                    strSQL = strSQL & "set SubscribeDiary = " & subscribeDiary
                    strSQL = strSQL & "    ,SubscribeToDo = " & subscribeToDo
                    strSQL = strSQL & "    ,DeliverableNotify = " & deliverableNotify
                    strSQL = strSQL & "    ,DeliverableReviewer = " & deliverableReviewer
                    strSQL = strSQL & " where ProjectKey = " & projectKey
                    strSQL = strSQL & " and UserKey = " & assignedUserKey
                    .RemoveParameters(False)
                    .ExecNonQuery(CommandType.Text, strSQL, True)
                Next

                ' One "added" event lists the names of all inserted users. Updated users are not
                ' logged.
                If changed2 Then
                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Users Added To Project", projectKey, nUserChanges & " have been added to project.", projectNumber, "", 0)
                End If

            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Next Part. User Services
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        If parms("userServices") Is Nothing Then
        Else
            ' User services are replaced wholesale: all rows for the project are deleted, then
            ' each posted pair is inserted. An empty array therefore clears them.
            Dim arr As System.Array = CType(parms("userServices"), System.Array)
            .RemoveParameters(False)
            .AddParameter("@ProjectKey", projectKey, 0, 0)
            .ExecNonQuery("sptProjectUserServicesDelete")
            If Not arr Is Nothing Then
                For i As Integer = 0 To arr.Length - 1
                    .RemoveParameters(False)
                    .AddParameter("@ProjectKey", projectKey, 0, 0)
                    .AddParameter("@UserKey", arr(i)("UserKey"), 0, 0)
                    .AddParameter("@ServiceKey", arr(i)("ServiceKey"), 0, 0)
                    .ExecNonQuery("sptProjectUserServicesInsertIndividual")
                Next
            End If
            ' The billing schedule is processed only inside this branch, so it is saved only when
            ' userServices is also posted.
            If Not parms("billingSchedule") Is Nothing Then
                updateBillingSchedule(parms("billingSchedule"), projectKey)
            End If
        End If

        'split biling
        If parms("splitBilling") Is Nothing Then

        Else
            Dim arr As System.Array = CType(parms("splitBilling"), System.Array)

            .AutoCloseConnection = False
            ' The drop runs only when sysobjects lists an object by that name.
            strSQL = "IF EXISTS (SELECT * FROM sysobjects WHERE name = '#tSetupSplitBilling') DROP TABLE #tSetupSplitBilling"
            .RemoveParameters(False)
            .ExecNonQuery(CommandType.Text, strSQL, True)

            ' The temp table mirrors one split billing row per posted client: key, project, client
            ' and percentage.
            strSQL = "CREATE TABLE #tSetupSplitBilling"
            strSQL = strSQL & "(ProjectSplitBillingKey int NULL, "
            strSQL = strSQL & "ProjectKey int NULL, "
            strSQL = strSQL & "ClientKey int NULL, "
            strSQL = strSQL & "PercentageSplit decimal(24, 4) NULL)"
            .RemoveParameters(False)
            .ExecNonQuery(CommandType.Text, strSQL, True)

            If Not arr Is Nothing Then
                For i As Integer = 0 To arr.Length - 1
                    strSQL = "INSERT #tSetupSplitBilling (ProjectSplitBillingKey, ProjectKey, ClientKey, PercentageSplit)"
                    ' The keys pass through CLng, and the percentage is formatted with
                    ' InvariantCulture so its decimal separator is always a period. Example: 33.5
                    ' stays "33.5" instead of "33,5", which would split the VALUES list into an
                    ' extra column.
                    strSQL = strSQL & " VALUES (" & CLng(DBUtil.OverrideBlank(arr(i)("ProjectSplitBillingKey"), 0, "")) & ", " & projectKey & ", " & CLng(DBUtil.OverrideBlank(arr(i)("ClientKey"), 0, "")) & ", " & CDec(DBUtil.OverrideBlank(arr(i)("PercentageSplit"), 0, "", 2)).ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
                    .ExecNonQuery(CommandType.Text, strSQL, True)
                Next
            End If

            .RemoveParameters(False)
            .AddParameter("@ProjectKey", projectKey, 0, 0)
            ' The procedure receives only ProjectKey and runs on the same open connection that
            ' holds the temp table filled above.
            .ExecNonQuery("sptProjectSplitBillingUpdateFromSetup")

            ' Restores automatic closing so later DAL calls behave as before this section.
            .AutoCloseConnection = True
        End If
        If parms("billingItems") Is Nothing Then

        Else
            ' Billing items are processed only when posted, after all other sections.
            updateBillingItems(projectKey, parms("billingItems"))
        End If

        ' setEndTime is called just before the successful response is returned.
        setEndTime()
        Return Me.response
        End With

    End Function

#End Region
End Class
End Namespace
