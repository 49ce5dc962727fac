' Audits an edit to a project by comparing the incoming project values, received as an ASObject,
' with the DataRow that holds the stored values, field by field. For each field that differs,
' logChanges builds a readable sentence in the shared descipt string and passes it to LogEvent
' and, through addChangeValue, into one change list. An optional comma list of column names limits
' which field sections run. Once all sections have run, the change list goes to
' notifyUsersOfChanges in a single call, and any note edit triggers notesUpdatedRTN. The Boolean
' result tells the caller whether a field that affects scheduling changed, such as dates,
' scheduling direction, working days or schedule options.
Imports System.Web
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Cache
Imports Aspose.Pdf
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Setup
    Inherits RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Returns True only when a section that sets updateSchedulingValues found a difference;
    ''' otherwise it returns False, even if other fields were logged. oldProjectRow has to hold the
    ''' values from before the edit, because every test compares against it; if it already held the
    ''' new values, nothing would differ and nothing would be logged. When cols is left at its
    ''' default empty string, every field section runs; otherwise only the sections whose key
    ''' appears in cols run. Passing Nothing for cols would make cols.Length throw before any
    ''' comparison.
    ''' </summary>
    Public Function logChanges(ByVal project As ASObject, ByVal oldProjectRow As DataRow, Optional ByVal cols As String = "") As Boolean
        ' The project key, number and name are read once here and reused by every LogEvent call
        ' below, so the log entries for one edit all carry the same identity. The name is used
        ' only to build the campaign link text.
        Dim projectKey As Long = OverrideBlank(project("ProjectKey"), 0, "")
        Dim projectNumber As String = OverrideBlank(project("ProjectNumber"))
        Dim projectName As String = OverrideBlank(project("ProjectName"))

        Dim campaign As Boolean = False
        Dim BillingContactName As String = Nothing
        Dim ProjectRequestID As String = Nothing
        ' Collects one entry per reported change through addChangeValue. Each entry holds a label,
        ' the acting user's name and the sentence. After all sections have run, the whole list
        ' goes to notifyUsersOfChanges in one call, and only when at least one entry was added.
        Dim changeValue As New ArrayList
        ' The incoming campaign key is read once because the campaign section compares it with the
        ' stored key and then uses it both to fetch the campaign row and as the entity key for the
        ' campaign-side log entry.
        Dim projCampaignKey As Long = OverrideBlank(project("CampaignKey"), 0, "")
        Dim campaignRow As DataRow
        Dim colList() As String
        ' Used only as a lookup set. Each column named in cols becomes a key mapped to True, and
        ' each section tests whether its key is present with IsNot Nothing. The stored True value
        ' itself is never read.
        Dim changedCols As New ASObject
        ' Becomes the function's return value. Only the start date change branch, every complete
        ' date branch, scheduling direction, the seven working days, the override schedule options
        ' toggle and the three auto-schedule toggles set it.
        Dim updateSchedulingValues As Boolean = False
        ' Set by the Next Steps, Status Note and Client Notes sections. It makes notesUpdatedRTN
        ' run exactly once at the end, however many of those three note fields changed.
        Dim notesUpdated As Boolean = False
        ' Parses cols into changedCols. For example, "StartDate,WorkMon|1,productionNextSteps"
        ' yields the keys StartDate, WorkMon and productionNextSteps. A key that appears twice
        ' only sets True again, so duplicates are harmless.
        If cols.Length > 0 Then
            colList = cols.Split(",")
            For Each col As String In colList
                Dim col2 As String = col
                ' Anything after a pipe is dropped, so "WorkMon|1" registers only WorkMon. Callers
                ' can therefore append extra data to a column name without stopping the matching
                ' section from running.
                If col.IndexOf("|") > -1 Then
                    col2 = col.Split("|")(0)
                End If
                changedCols(col2) = True
            Next
        End If

        Dim changedDashInfo As Boolean = False
        ' Shared scratch text reused by every section. Each reporting branch assigns it before
        ' calling LogEvent, so text from an earlier section is replaced before it is logged again.
        Dim descipt As String = ""

        ' Snapshot of the stored values taken before any comparison. Keys, flags and enumerations
        ' are read through OverrideNull or OverrideBlank with a 0 argument, so an empty stored
        ' column compares as 0, and the sections below treat 0 as "no value". Each lookup is by
        ' column name, so the DataRow's table must contain every one of these columns, or the
        ' DataRow indexer throws an ArgumentException.
        Dim oldAccountManagerKey As Long = OverrideNull(oldProjectRow("AccountManager"), 0)
        Dim oldGLCompanyKey As Long = OverrideNull(oldProjectRow("GLCompanyKey"), 0)
        Dim oldProjectManagerKey As Long = OverrideNull(oldProjectRow("ProjectManager"), 0)
        Dim oldProjectBillingStatusKey As Long = OverrideNull(oldProjectRow("ProjectBillingStatusKey"), 0)
        Dim oldProjectStatusKey As Long = OverrideNull(oldProjectRow("ProjectStatusKey"), 0)
        Dim oldCampaignKey As Long = OverrideNull(oldProjectRow("CampaignKey"), 0)
        Dim oldGetLaborRateFrom As Long = OverrideNull(oldProjectRow("GetRateFrom"), 0)
        Dim oldGetMarkupFrom As Long = OverrideNull(oldProjectRow("GetMarkupFrom"), 0)
        ' Text fields are kept as strings so the note and description sections can test their
        ' Length to tell an added value from a changed or removed one.
        Dim oldNotes As String = OverrideBlank(oldProjectRow("DetailedNotes"))
        Dim oldStatusNotes As String = OverrideBlank(oldProjectRow("StatusNotes"))
        Dim oldTimeRateSheetKey As Long = OverrideBlank(oldProjectRow("TimeRateSheetKey"), 0, "")
        Dim oldTitleRateSheetKey As Long = OverrideBlank(oldProjectRow("TitleRateSheetKey"), 0, "")
        Dim oldItemRateSheetKey As Long = OverrideBlank(oldProjectRow("ItemRateSheetKey"), 0, "")
        Dim oldClosed As Int16 = OverrideNull(oldProjectRow("Closed"), 0)
        Dim oldclientProjectNumber As String = OverrideBlank(oldProjectRow("ClientProjectNumber"))
        Dim oldProjectColor As String = OverrideBlank(oldProjectRow("ProjectColor"))
        Dim oldScheduleDirection As Long = OverrideNull(oldProjectRow("ScheduleDirection"), 0)
        Dim oldDescription As String = OverrideBlank(oldProjectRow("Description"))
        Dim oldBillingMethod As Long = OverrideNull(oldProjectRow("BillingMethod"), 0)
        Dim oldBillingManagerKey As Long = OverrideNull(oldProjectRow("BillingManagerKey"), 0)
        Dim oldRetainerName As String = OverrideBlank(oldProjectRow("RetainerName"))
        Dim oldBillingGroupKey As Long = OverrideNull(oldProjectRow("BillingGroupKey"), 0)
        Dim oldLayoutKey As Long = OverrideNull(oldProjectRow("LayoutKey"), 0)
        ' Money and percentage values are read through OverrideNull with the extra argument 2. The
        ' matching sections read the incoming value the same way, so both sides of each comparison
        ' pass through the same conversion.
        Dim oldHourlyRate As Decimal = OverrideNull(oldProjectRow("HourlyRate"), 0, 2)

        Dim oldFlightInterval As Long = OverrideNull(oldProjectRow("FlightInterval"), 0)
        Dim oldAutoIDTask As Int64 = OverrideBlank(oldProjectRow("AutoIDTask"), 0, "")
        Dim oldForecastForceToFF As Int64 = OverrideBlank(oldProjectRow("ForecastForceToFF"), 0, "")
        Dim oldSetTaxableOnInvoice As Int64 = OverrideBlank(oldProjectRow("SetTaxableOnInvoice"), 0, "")
        Dim oldOverrideScheduleOptions As Integer = OverrideBlank(oldProjectRow("OverrideScheduleOptions"), 0, "")
        Dim oldAutoScheduleProjects As Integer = OverrideBlank(oldProjectRow("AutoScheduleProjects"), 0, "")
        Dim oldAutoScheduleTaskEndDate As Integer = OverrideBlank(oldProjectRow("AutoScheduleTaskEndDate"), 0, "")
        Dim oldActualDateUpdatesPlan As Integer = OverrideBlank(oldProjectRow("ActualDateUpdatesPlan"), 0, "")

        ' Working day flags get different fallbacks: a blank stored Monday to Friday counts as 1,
        ' a blank Saturday or Sunday as 0, and each result then passes through DBValue. The
        ' incoming side of the weekday sections uses 0 as its fallback. So, for example, a blank
        ' stored Monday compared with a blank incoming Monday is 1 against 0 and is reported as
        ' Monday becoming a non Working Day.
        Dim oldWorkMon As Int64 = DBValue(OverrideBlank(oldProjectRow("WorkMon"), 1, ""))
        Dim oldWorkTue As Int64 = DBValue(OverrideBlank(oldProjectRow("WorkTue"), 1, ""))
        Dim oldWorkWed As Int64 = DBValue(OverrideBlank(oldProjectRow("WorkWed"), 1, ""))
        Dim oldWorkThur As Int64 = DBValue(OverrideBlank(oldProjectRow("WorkThur"), 1, ""))
        Dim oldWorkFri As Int64 = DBValue(OverrideBlank(oldProjectRow("WorkFri"), 1, ""))
        Dim oldWorkSat As Int64 = DBValue(OverrideBlank(oldProjectRow("WorkSat"), 0, ""))
        Dim oldWorkSun As Int64 = DBValue(OverrideBlank(oldProjectRow("WorkSun"), 0, ""))
        Dim oldClientProductKey As Int64 = DBValue(OverrideBlank(oldProjectRow("ClientProductKey"), 0, ""))
        Dim oldPlanningProjectKey As Int64 = DBValue(OverrideBlank(oldProjectRow("PlanningProjectKey"), 0, ""))
        Dim oldItemMarkup As Decimal = OverrideNull(oldProjectRow("ItemMarkup"), 0, 2)
        Dim oldIOCommission As Decimal = OverrideNull(oldProjectRow("IOCommission"), 0, 2)
        Dim oldBCCommission As Decimal = OverrideNull(oldProjectRow("BCCommission"), 0, 2)
        ' Each field section below is gated the same way: it runs when no column list was given,
        ' or when its key is in changedCols. The keys are often the screen field names rather than
        ' the database column, for example productionDashProjectDueDate for CompleteDate. VB's Or
        ' evaluates both operands, so the changedCols lookup also runs when cols is empty.
        If cols.Length = 0 Or changedCols("GLCompanyKey") IsNot Nothing Then
            ' The two tests on the stored key are complementary. An old key above 0 leads to
            ' either "changed" or "removed", and an old key of 0 leads to "updated", so at most
            ' one entry is logged for this field. For example, old 3 and new 0 gives "GL Company
            ' '<name of 3>' was removed"; old 0 and new 5 gives "GL Company was updated to '<name
            ' of 5>'". A negative old key matches neither test.
            If oldGLCompanyKey <> OverrideBlank(project("GLCompanyKey"), 0, "") And oldGLCompanyKey > 0 Then
                If OverrideBlank(project("GLCompanyKey"), 0, "") > 0 Then
                    ' Both the old and the new key are resolved to names through GetGLCompanyName,
                    ' so the log shows readable company names and not numeric keys.
                    descipt = "GL Company was changed from '" & GetGLCompanyName(oldGLCompanyKey) & "' to '" & GetGLCompanyName(OverrideBlank(project("GLCompanyKey"), 0, "")) & "'"
                Else
                    descipt = "GL Company '" & OverrideBlank(GetGLCompanyName(oldGLCompanyKey), "None") & "' was removed"
                End If
                ' The project is both the logged entity and the related key, and the project
                ' number is passed along. The change list entry records the name of the current
                ' userKey as the person who made the change.
                LogEvent(companyKey, userKey, "Project", projectKey, "GL Company Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "GL Company", GetUserName(userKey), descipt)
            End If
            If oldGLCompanyKey <> OverrideBlank(project("GLCompanyKey"), 0, "") And oldGLCompanyKey = 0 Then
                descipt = "GL Company was updated to '" & GetGLCompanyName(OverrideBlank(project("GLCompanyKey"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "GL Company Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "GL Company", GetUserName(userKey), descipt)
            End If
        End If
        ' Start date uses three separate If blocks and not ElseIf. The stored and incoming values
        ' decide which applies: removed (new blank, old present), first set (old blank, new
        ' present) or changed (both present and different).
        If cols.Length = 0 Or changedCols("StartDate") IsNot Nothing Then
            ' Removal is logged, sent to addAutomationEvent with the formatted old date and the
            ' formatted blank new value, and added to the change list. Unlike the changed case
            ' below, it does not set updateSchedulingValues.
            If OverrideBlank(project("StartDate")).Length = 0 And OverrideBlank(oldProjectRow("StartDate")).Length > 0 Then
                '
                ' START DATE REMOVED 
                '
                descipt = "Start Date '" & FormatDate(OverrideBlank(oldProjectRow("StartDate")), Me.culture, 0) & "' was removed"
                LogEvent(companyKey, userKey, "Project", projectKey, "Start Date Changed", projectKey, descipt, projectNumber, "", 0)
                ' addAutomationEvent receives the entity type "project", the field "startDate",
                ' the project key and the old and new dates, both formatted with the handler's
                ' culture. The end date sections below make the same call with "endDate".
                addAutomationEvent("project", "startDate", projectKey, FormatDate(OverrideBlank(oldProjectRow("StartDate")), Me.culture, 0), FormatDate(OverrideBlank(project("StartDate")), Me.culture, 0), Nothing, False, Nothing)
                addChangeValue(changeValue, "Start Date", GetUserName(userKey), descipt)
            End If
            ' A first-time start date is logged, sent to automation and added to the change list.
            ' It marks changedDashInfo but does not set updateSchedulingValues.
            If OverrideBlank(oldProjectRow("StartDate")).Length = 0 And OverrideBlank(project("StartDate")).Length > 0 Then
                '
                ' START DATE UPDATED
                '
                changedDashInfo = True
                descipt = " Start Date was updated to '" & FormatDate(OverrideBlank(project("StartDate")), Me.culture, 0) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Start Date Changed", projectKey, descipt, projectNumber, "", 0)
                addAutomationEvent("project", "startDate", projectKey, FormatDate(OverrideBlank(oldProjectRow("StartDate")), Me.culture, 0), FormatDate(OverrideBlank(project("StartDate")), Me.culture, 0), Nothing, False, Nothing)
                addChangeValue(changeValue, "Start Date", GetUserName(userKey), descipt)
            End If
            ' Both values are parsed with CDate, which uses the current thread culture, so the
            ' stored and incoming strings must be in a form that culture can read. The IsDBNull
            ' test and the Length test are joined with And, so both are evaluated, but the CDate
            ' calls run only inside the inner If.
            If Not IsDBNull(oldProjectRow("StartDate")) And OverrideBlank(project("StartDate")).Length > 0 Then
                ' Date.Equals compares the full DateTime values, including the time of day, so two
                ' values on the same calendar day with different times still count as a change.
                If Not Date.Equals(CDate(OverrideBlank(oldProjectRow("StartDate"))), CDate(OverrideBlank(project("StartDate")))) Then
                    ' START DATE CHANGED
                    If OverrideBlank(project("StartDate")).Length > 0 Then
                        changedDashInfo = True
                        descipt = "Start Date was changed from '" & FormatDate(OverrideBlank(oldProjectRow("StartDate")), Me.culture, 0) & "' to '" & FormatDate(OverrideBlank(project("StartDate")), Me.culture, 0) & "'"
                        LogEvent(companyKey, userKey, "Project", projectKey, "Start Date Changed", projectKey, descipt, projectNumber, "", 0)
                        addAutomationEvent("project", "startDate", projectKey, FormatDate(OverrideBlank(oldProjectRow("StartDate")), Me.culture, 0), FormatDate(OverrideBlank(project("StartDate")), Me.culture, 0), Nothing, False, Nothing)
                        addChangeValue(changeValue, "Start Date", GetUserName(userKey), descipt)
                        ' Among the start date cases, only an actual change of an existing date
                        ' tells the caller that scheduling values need updating.
                        updateSchedulingValues = True
                    End If
                End If
            End If
        End If
        ' Complete date follows the same three-way split as the start date, but all three branches
        ' set updateSchedulingValues, so adding, removing or moving the due date all make the
        ' function return True.
        If cols.Length = 0 Or changedCols("productionDashProjectDueDate") IsNot Nothing Then
            If OverrideBlank(project("CompleteDate")).Length = 0 And OverrideBlank(oldProjectRow("CompleteDate")).Length > 0 Then
                '
                ' COMPLETE DATE REMOVED 
                '
                descipt = "Complete Date '" & OverrideBlank(oldProjectRow("CompleteDate"), "None") & "' was removed"
                changedDashInfo = True
                LogEvent(companyKey, userKey, "Project", projectKey, "Complete Date Changed", projectKey, descipt, projectNumber, "", 0)
                addAutomationEvent("project", "endDate", projectKey, FormatDate(OverrideBlank(oldProjectRow("CompleteDate")), Me.culture, 0), FormatDate(OverrideBlank(project("CompleteDate")), Me.culture, 0), Nothing, False, Nothing)
                addChangeValue(changeValue, "Complete Date", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
            If OverrideBlank(oldProjectRow("CompleteDate")).Length = 0 And OverrideBlank(project("CompleteDate")).Length > 0 Then
                '
                ' COMPLETE DATE UPDATED
                '
                changedDashInfo = True
                descipt = " Complete Date was updated to '" & FormatDate(OverrideBlank(project("CompleteDate")), Me.culture, 0) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Complete Date Changed", projectKey, descipt, projectNumber, "", 0)
                addAutomationEvent("project", "endDate", projectKey, FormatDate(OverrideBlank(oldProjectRow("CompleteDate")), Me.culture, 0), FormatDate(OverrideBlank(project("CompleteDate")), Me.culture, 0), Nothing, False, Nothing)
                addChangeValue(changeValue, "Complete Date", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
            If Not IsDBNull(oldProjectRow("CompleteDate")) And OverrideBlank(project("CompleteDate")).Length > 0 Then
                ' As with the start date, the parsed values are compared in full, including any
                ' time part. A move to another time on the same day is therefore logged as a
                ' change and sends an "endDate" automation event.
                If Not Date.Equals(CDate(OverrideBlank(oldProjectRow("CompleteDate"))), CDate(OverrideBlank(project("CompleteDate")))) Then
                    '
                    ' COMPLETE DATE CHANGED
                    '
                    If OverrideBlank(project("CompleteDate")).Length > 0 Then
                        changedDashInfo = True
                        descipt = "Complete Date was changed from '" & FormatDate(OverrideBlank(oldProjectRow("CompleteDate")), Me.culture, 0) & "' to '" & FormatDate(OverrideBlank(project("CompleteDate")), Me.culture, 0) & "'"
                        LogEvent(companyKey, userKey, "Project", projectKey, "Complete Date Changed", projectKey, descipt, projectNumber, "", 0)
                        addAutomationEvent("project", "endDate", projectKey, FormatDate(OverrideBlank(oldProjectRow("CompleteDate")), Me.culture, 0), FormatDate(OverrideBlank(project("CompleteDate")), Me.culture, 0), Nothing, False, Nothing)
                        addChangeValue(changeValue, "Complete Date", GetUserName(userKey), descipt)
                        updateSchedulingValues = True
                    End If
                End If
            End If
        End If
        ' Account manager keys are user keys, so both the old and the new values are turned into
        ' names with GetUserName, the same helper that names the acting user in the change list.
        If cols.Length = 0 Or changedCols("productionDashAccountManagerName") IsNot Nothing Then
            ' Old key above 0 leads to changed or removed; old key 0 leads to updated, as in the
            ' GL Company section. The removed text passes the old name through OverrideBlank with
            ' "None", so it reads "'None' was removed" when GetUserName returns nothing usable.
            If oldAccountManagerKey <> OverrideBlank(project("AccountManager"), 0, "") And oldAccountManagerKey > 0 Then
                If OverrideBlank(project("AccountManager"), 0, "") > 0 Then
                    ' CHANIGING ACCOUNT MANAGER
                    descipt = "Account Manager was changed from '" & GetUserName(oldAccountManagerKey) & "' to '" & GetUserName(OverrideBlank(project("AccountManager"), 0, "")) & "'"
                Else
                    '
                    ' REMOVED ACCOUNT MANAGER
                    '
                    descipt = "Account Manager '" & OverrideBlank(GetUserName(oldAccountManagerKey), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Account Manager Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Account Manager", GetUserName(userKey), descipt)
            End If
            If oldAccountManagerKey <> OverrideBlank(project("AccountManager"), 0, "") And oldAccountManagerKey = 0 Then
                '
                ' ADDED ACCOUNT MANAGER
                '
                descipt = "Account Manager was updated to '" & GetUserName(OverrideBlank(project("AccountManager"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Account Manager Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Account Manager", GetUserName(userKey), descipt)
            End If
        End If
        ' The project manager is compared by key and reported by name through GetUserName. The
        ' section is gated by the productionDashProjectFullName key and not by a column named
        ' after the manager.
        If cols.Length = 0 Or changedCols("productionDashProjectFullName") IsNot Nothing Then
            If oldProjectManagerKey <> OverrideBlank(project("ProjectManager"), 0, "") And oldProjectManagerKey > 0 Then
                If OverrideBlank(project("ProjectManager"), 0, "") > 0 Then
                    ' CHANIGING PROJECT MANAGER
                    descipt = "Project Manager was changed from '" & GetUserName(oldProjectManagerKey) & "' to '" & GetUserName(OverrideBlank(project("ProjectManager"), 0, "")) & "'"
                Else
                    ' REMOVING PROJECT MANAGER
                    descipt = "Project Manager '" & OverrideBlank(GetUserName(oldProjectManagerKey), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Manager Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Manager", GetUserName(userKey), descipt)
            End If
            If oldProjectManagerKey <> OverrideBlank(project("ProjectManager"), 0, "") And oldProjectManagerKey = 0 Then
                ' 
                ' ADDING PROJECT MANAGER
                '
                descipt = "Project Manager was updated to '" & GetUserName(OverrideBlank(project("ProjectManager"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Manager Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Manager", GetUserName(userKey), descipt)
            End If
        End If
        ' The labor rate source is an enumeration stored as a number, with 0 meaning none. A
        ' changed source is reported in two cases: the new value is 0 ("removed"), or both old and
        ' new are above 0 ("changed"). Going from 0 to a source matches neither test, so this
        ' section logs nothing for that case.
        If cols.Length = 0 Or changedCols("GetRateFrom") IsNot Nothing Then
            If oldGetLaborRateFrom <> OverrideBlank(project("GetRateFrom"), 0, "") Then
                If OverrideBlank(project("GetRateFrom"), 0, "") = 0 Then
                    '
                    ' GET LABOR RATE FROM REMOVED
                    '
                    descipt = "Get Labor Rate From '" & OverrideBlank(getLaborFrom(oldGetLaborRateFrom), "None") & "' was removed"
                    LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, descipt, projectNumber, "", 0)
                    addChangeValue(changeValue, "Get Labor Rate From", GetUserName(userKey), descipt)
                End If
                ' The old source is turned into text with getLaborFrom, while the new one is
                ' spelled out per Case. Only values 1 to 6, 9 and 10 have their own wording here;
                ' values 5 and 10 also append the name of the incoming time or title rate sheet.
                If oldGetLaborRateFrom > 0 And OverrideBlank(project("GetRateFrom"), 0, "") > 0 Then
                    '
                    ' GET LABOR RATE CHANGED
                    '
                    Select Case OverrideBlank(project("GetRateFrom"), 0, "")
                        Case 1
                            descipt = "Get Labor Rate From was changed from '" & getLaborFrom(oldGetLaborRateFrom) & "' to 'Client'"
                        Case 2
                            descipt = "Get Labor Rate From was changed from '" & getLaborFrom(oldGetLaborRateFrom) & "' to 'Project'"
                        Case 3
                            descipt = "Get Labor Rate From was changed from '" & getLaborFrom(oldGetLaborRateFrom) & "' to 'Project User'"
                        Case 4
                            descipt = "Get Labor Rate From was changed from '" & getLaborFrom(oldGetLaborRateFrom) & "' to 'Service'"
                        Case 5
                            ' For source 5 the description includes the incoming
                            ' TimeRateSheetKey's name. This is the only place a rate sheet switch
                            ' is reported together with a source change; the Else branch below
                            ' handles the case where the source stays the same.
                            descipt = "Get Labor Rate From was changed from '" & getLaborFrom(oldGetLaborRateFrom) & "' to 'Service Rate Sheet: " & GetTimeRateSheetName(OverrideBlank(project("TimeRateSheetKey"), 0, "")) & "'"
                        Case 6
                            descipt = "Get Labor Rate From was changed from '" & getLaborFrom(oldGetLaborRateFrom) & "' to Task'"
                        Case 9
                            descipt = "Get Labor Rate From was changed from '" & getLaborFrom(oldGetLaborRateFrom) & "' to Billing Title'"
                        Case 10
                            descipt = "Get Labor Rate From was changed from '" & getLaborFrom(oldGetLaborRateFrom) & "' to 'Billing Title Rate Sheet" & GetTitleRateSheetName(OverrideBlank(project("TitleRateSheetKey"), 0, "")) & "'"
                    End Select
                    LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, descipt, projectNumber, "", 0)
                    addChangeValue(changeValue, "Get Labor Rate From", GetUserName(userKey), descipt)
                End If
            Else
                ' When the labor rate source is unchanged and is 5, the sheet itself is compared.
                ' For example, source 5 with sheet 12 edited to source 5 with sheet 14 logs "Labor
                ' Rate Sheet was changed from '<12>' to '<14>'". For any other unchanged source, a
                ' different TimeRateSheetKey is not reported here.
                If oldGetLaborRateFrom = 5 Then
                    If oldTimeRateSheetKey <> OverrideBlank(project("TimeRateSheetKey"), 0, "") Then
                        '
                        ' CHANGE LABOR RATE SHEET
                        '
                        descipt = "Labor Rate Sheet was changed from '" & GetTimeRateSheetName(oldTimeRateSheetKey) & "' to '" & GetTimeRateSheetName(OverrideBlank(project("TimeRateSheetKey"), 0, "")) & "'"
                        LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, descipt, projectNumber, "", 0)
                        addChangeValue(changeValue, "Labor Rate Sheet", GetUserName(userKey), descipt)
                    End If
                End If
            End If
        End If
        ' The markup source mirrors the labor rate logic. A new value of 0 is "removed", old and
        ' new both above 0 is "changed", and going from 0 to a source is not logged. The old
        ' source is named with getMarkupFromName, and Case 4 adds the incoming item rate sheet's
        ' name.
        If cols.Length = 0 Or changedCols("GetMarkupFrom") IsNot Nothing Then
            If oldGetMarkupFrom <> OverrideBlank(project("GetMarkupFrom"), 0, "") Then
                If OverrideBlank(project("GetMarkupFrom"), 0, "") = 0 Then
                    '
                    ' GET MARKUP FROM REMOVED
                    '
                    descipt = "Get Markup From '" & OverrideBlank(getMarkupFromName(oldGetMarkupFrom), "None") & "' was removed"
                    LogEvent(companyKey, userKey, "Project", projectKey, "Get Markup From Changed", projectKey, descipt, projectNumber, "", 0)
                    addChangeValue(changeValue, "Get Markup From", GetUserName(userKey), descipt)
                End If
                If oldGetMarkupFrom > 0 And OverrideBlank(project("GetMarkupFrom"), 0, "") > 0 Then
                    '
                    ' GET MARKUP FROM CHANGED
                    '
                    Select Case OverrideBlank(project("GetMarkupFrom"), 0, "")
                        Case 1
                            descipt = "Get Markup From was changed from " & getMarkupFromName(oldGetMarkupFrom) & " to Client"
                        Case 2
                            descipt = "Get Markup From was changed from  " & getMarkupFromName(oldGetMarkupFrom) & " to Project"
                        Case 3
                            descipt = "Get Markup From was changed from " & getMarkupFromName(oldGetMarkupFrom) & " to Item"
                        Case 4
                            descipt = "Get Markup From was changed from " & getMarkupFromName(oldGetMarkupFrom) & " to Item Rate Sheet: " & GetItemRateSheetName(OverrideBlank(project("ItemRateSheetKey"), 0, ""))
                        Case 5
                            descipt = "Get Markup From was changed from " & getMarkupFromName(oldGetMarkupFrom) & "to Task "
                    End Select
                    LogEvent(companyKey, userKey, "Project", projectKey, "Get Markup From Changed", projectKey, descipt, projectNumber, "", 0)
                    addChangeValue(changeValue, "Get Markup From", GetUserName(userKey), descipt)
                End If
            Else
                ' With an unchanged markup source of 4, a different item rate sheet is logged only
                ' when the new sheet key is above 0. Clearing the sheet while keeping source 4
                ' produces no entry.
                If oldGetMarkupFrom = 4 Then
                    If oldItemRateSheetKey <> OverrideBlank(project("ItemRateSheetKey"), 0, "") And OverrideBlank(project("ItemRateSheetKey"), 0, "") > 0 Then
                        '
                        ' ITEM RATE SHEET CHANGED
                        '
                        descipt = "Item Rate Sheet was changed from '" & GetItemRateSheetName(oldItemRateSheetKey) & "' to '" & GetItemRateSheetName(OverrideBlank(project("ItemRateSheetKey"), 0, "")) & "'"
                        LogEvent(companyKey, userKey, "Project", projectKey, "Get Markup From Changed", projectKey, descipt, projectNumber, "", 0)
                        addChangeValue(changeValue, "Item Rate Sheet", GetUserName(userKey), descipt)
                    End If
                End If
            End If
        End If
        ' The markup is compared as a number read through the same OverrideNull call on both
        ' sides. Any new value that is not above 0 is worded as "removed". For example, old 10 and
        ' new 0 gives "Purchasing Markup '10' was removed", with each value shown as its ToString
        ' renders it.
        If cols.Length = 0 Or changedCols("ItemMarkup") IsNot Nothing Then
            If Not (oldItemMarkup = OverrideNull(project("ItemMarkup"), 0, 2)) Then
                If OverrideNull(project("ItemMarkup"), 0, 2) > 0 Then
                    '
                    ' MARKUP CHANGED 
                    '
                    descipt = "Purchasing Markup was changed from '" & OverrideNull(oldProjectRow("ItemMarkup"), 0, 2).ToString & "' to '" & OverrideNull(project("ItemMarkup"), 0, 2).ToString & "'"
                Else
                    '
                    ' MARKUP REMOVED
                    '
                    descipt = "Purchasing Markup '" & OverrideNull(oldProjectRow("ItemMarkup"), 0, 2).ToString & "' was removed"
                End If
                ' The event name is passed exactly as written and differs from the label used in
                ' the change list. Anything that later searches the log by event name has to use
                ' this exact text.
                LogEvent(companyKey, userKey, "Project", projectKey, "Purchsing Markup Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Purchasing Markup", GetUserName(userKey), descipt)
            End If
        End If
        ' The IO commission follows the markup pattern: numeric comparison, "changed" when the new
        ' value is above 0, otherwise "removed" with the old value in the text.
        If cols.Length = 0 Or changedCols("IOCommission") IsNot Nothing Then
            If Not (oldIOCommission = OverrideNull(project("IOCommission"), 0, 2)) Then
                If OverrideNull(project("IOCommission"), 0, 2) > 0 Then
                    '
                    ' COMMISION CHANGED
                    '
                    descipt = "IO % Commission was changed from '" & OverrideNull(oldProjectRow("IOCommission"), 0, 2).ToString & "' to '" & OverrideNull(project("IOCommission"), 0, 2).ToString & "'"
                Else
                    '
                    ' COMMISION REMOVED
                    '
                    descipt = "IO % Commission '" & OverrideNull(oldProjectRow("IOCommission"), 0, 2).ToString & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "IO % Commission Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "IO % Commission", GetUserName(userKey), descipt)
            End If
        End If
        ' The BC commission is compared like the IO commission but is labelled "BO % Commission"
        ' in both the event name and the change list, so those texts differ from the field name.
        If cols.Length = 0 Or changedCols("BCCommission") IsNot Nothing Then
            If Not (oldBCCommission = OverrideNull(project("BCCommission"), 0, 2)) Then
                If OverrideNull(project("BCCommission"), 0, 2) > 0 Then
                    '
                    ' BCCOMMISION CHANGED
                    '
                    descipt = "BO % Commission was changed from '" & OverrideNull(oldProjectRow("BCCommission"), 0, 2).ToString & "' to '" & OverrideNull(project("BCCommission"), 0, 2).ToString & "'"
                Else
                    '
                    ' BCCOMMISION REMOVED
                    '
                    descipt = "BO % Commission '" & OverrideNull(oldProjectRow("BCCommission"), 0, 2).ToString & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "BO % Commission Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "BO % Commission", GetUserName(userKey), descipt)
            End If
        End If
        ' DetailedNotes are reported as "Next Steps" and gated by productionNextSteps. Both sides
        ' go through OverrideNull with "" so an empty stored note and a missing incoming note
        ' compare equal. The full old and new text is embedded in the description, so a long note
        ' produces a long log entry.
        If cols.Length = 0 Or changedCols("productionNextSteps") IsNot Nothing Then
            If OverrideNull(oldProjectRow("DetailedNotes"), "") <> OverrideNull(project("DetailedNotes"), "") Then
                Dim npn As String = OverrideNull(project("DetailedNotes"), "")
                ' There are three wordings: "changed from ... to ..." when both notes have text,
                ' "updated to" when only the new one has text, and "removed" when the new note is
                ' empty.
                If npn.Length > 0 Then
                    '
                    ' NEXT STEPS CHANGED
                    '
                    If OverrideNull(oldProjectRow("DetailedNotes"), "").Length > 0 Then
                        descipt = "Next Steps was changed from '" & OverrideNull(oldProjectRow("DetailedNotes"), "") & "' to '" & npn & "'"
                    Else
                        descipt = "Next Steps was updated to '" & npn & "'"
                    End If
                Else
                    '
                    ' NEXT STEPS REMOVED
                    '
                    descipt = "Next Steps '" & OverrideNull(oldProjectRow("DetailedNotes"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Next Steps Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Next Steps", GetUserName(userKey), descipt)
                ' Marks that a note changed, so notesUpdatedRTN runs for this project after all
                ' sections have finished.
                notesUpdated = True
            End If
        End If
        ' Status notes use the snapshot taken through OverrideBlank and compare it with the
        ' incoming value read the same way. The same three wordings as Next Steps apply, and
        ' notesUpdated is set.
        If cols.Length = 0 Or changedCols("productionStatusNotes") IsNot Nothing Then
            If oldStatusNotes <> OverrideBlank(project("StatusNotes")) Then
                Dim npn As String = OverrideBlank(project("StatusNotes"))
                If npn.Length > 0 Then
                    '
                    ' STATUS NOTE CHANGED
                    '
                    If oldStatusNotes.Length > 0 Then
                        descipt = "Status Note was changed from '" & oldStatusNotes & "' to '" & npn & "'"
                    Else
                        descipt = "Status Note was updated to '" & npn & "'"
                    End If
                Else
                    '
                    ' STATUS NOTE REMOVED
                    '
                    descipt = "Status Note '" & OverrideBlank(oldStatusNotes, "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Status Note Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Status Note", GetUserName(userKey), descipt)
                notesUpdated = True
            End If
        End If
        ' The campaign link is compared by key. Each case writes one entry against the campaign,
        ' with the campaign key and its CampaignID, and one against the project, so the change
        ' appears in both histories. GetCampaignRow is called only for a key that is not 0.
        If cols.Length = 0 Or changedCols("CampaignID") IsNot Nothing Then
            If oldCampaignKey <> projCampaignKey Then ' campaign has changed from old campaign 
                ' Identifies the project in the campaign texts as number and name joined by " - ".
                ' For example, number "P100" and name "Launch" give "P100 - Launch".
                Dim projectID As String = projectNumber & " - " & projectName
                ' Old key 0 means the project is being linked for the first time, so only the new
                ' campaign row is fetched. Its CampaignID appears in the text and is passed as the
                ' campaign-side reference.
                If oldCampaignKey = 0 Then
                    '
                    ' CAMPAIGN WAS UPDATED
                    '
                    campaignRow = GetCampaignRow(projCampaignKey)
                    descipt = "Project " & projectID & " was linked to the campaign " & OverrideBlank(campaignRow("CampaignID"))
                    LogEvent(companyKey, userKey, "Campaign", projCampaignKey, "Campaign Updated", 0, descipt, OverrideBlank(campaignRow("CampaignID")), "", projCampaignKey)
                    addChangeValue(changeValue, "Campaign", GetUserName(userKey), descipt)
                    LogEvent(companyKey, userKey, "Project", projectKey, "Project Campaign Updated", projectKey, descipt, projectNumber, "", 0)
                Else
                    ' A new key of 0 means the link was removed, so only the old campaign row is
                    ' fetched. The unlink is logged on the old campaign and on the project.
                    If projCampaignKey = 0 Then
                        '
                        ' CAMPAIGN WAS REMOVED
                        '
                        Dim oldCampaignRow As DataRow = GetCampaignRow(oldCampaignKey)
                        descipt = "Project " & projectID & " was unlinked to the campaign " & OverrideBlank(oldCampaignRow("CampaignID"))
                        LogEvent(companyKey, userKey, "Campaign", oldCampaignKey, "Campaign Updated", 0, descipt, OverrideBlank(oldCampaignRow("CampaignID")), "", oldCampaignKey)
                        addChangeValue(changeValue, "Campaign", GetUserName(userKey), descipt)
                        LogEvent(companyKey, userKey, "Project", projectKey, "Project Campaign Updated", projectKey, descipt, projectNumber, "", 0)
                    Else
                        '
                        ' CAMPAIGN WAS CHANGED FROM PREVIOUS
                        '
                        campaignRow = GetCampaignRow(projCampaignKey)
                        Dim oldCampaignRow As DataRow = GetCampaignRow(oldCampaignKey)
                        descipt = "Project " & projectID & " was linked to the campaign " & OverrideBlank(campaignRow("CampaignID"))
                        LogEvent(companyKey, userKey, "Campaign", projCampaignKey, "Campaign Updated", 0, descipt, OverrideBlank(campaignRow("CampaignID")), "", projCampaignKey)
                        addChangeValue(changeValue, "Campaign", GetUserName(userKey), descipt)
                        LogEvent(companyKey, userKey, "Project", projectKey, "Project Campaign Updated", projectKey, "Project " & projectID & " was linked to the campaign " & OverrideBlank(campaignRow("CampaignID")), projectNumber, "", 0)

                        descipt = "Project " & projectID & " was unlinked to the campaign " & OverrideBlank(oldCampaignRow("CampaignID"))
                        LogEvent(companyKey, userKey, "Campaign", projCampaignKey, "Campaign Updated", 0, descipt, OverrideBlank(oldCampaignRow("CampaignID")), "", oldCampaignKey)
                        addChangeValue(changeValue, "Campaign", GetUserName(userKey), descipt)
                        LogEvent(companyKey, userKey, "Project", projectKey, "Project Campaign Updated", projectKey, descipt, projectNumber, "", 0)
                    End If
                End If
            End If
        End If
        ' Project type is compared by its name text, not by a key. A stored name that is not empty
        ' leads to changed or removed; an empty stored name leads to updated. The two tests
        ' exclude each other, so at most one entry is logged.
        If cols.Length = 0 Or changedCols("productionDashProjectTypeName") IsNot Nothing Then
            If OverrideNull(project("ProjectTypeName"), "") <> OverrideNull(oldProjectRow("ProjectTypeName"), "") And OverrideNull(OldProjectRow("ProjectTypeName"), "") <> "" Then
                If OverrideBlank(project("ProjectTypeName"), "").Length > 0 Then
                    '
                    ' PROJECT TYPE CHANGED
                    '
                    descipt = "Project Type was changed from '" & OverrideNull(oldProjectRow("ProjectTypeName"), "") & "' to '" & OverrideBlank(project("ProjectTypeName"), "") & "'"
                Else
                    '
                    ' PROJECT TYPE REMOVED
                    '
                    descipt = "Project Type '" & OverrideNull(oldProjectRow("ProjectTypeName"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Type Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Type", GetUserName(userKey), descipt)
            End If
            If OverrideNull(oldProjectRow("ProjectTypeName"), "") <> OverrideNull(project("ProjectTypeName"), "") And OverrideNull(OldProjectRow("ProjectTypeName"), "") = "" Then
                '
                ' PROJECT TYPE UPDATED
                '
                descipt = "Project Type was updated to '" & OverrideBlank(project("ProjectTypeName"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Type Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Type", GetUserName(userKey), descipt)
            End If
        End If
        ' The team follows the same name-based pattern as the project type. It is logged under
        ' "Project Team Changed" and labelled "Project Team" in the change list.
        If cols.Length = 0 Or changedCols("TeamName") IsNot Nothing Then
            If OverrideNull(project("TeamName"), "") <> OverrideNull(oldProjectRow("TeamName"), "") And OverrideNull(OldProjectRow("TeamName"), "") <> "" Then
                If OverrideBlank(project("TeamName"), "").Length > 0 Then
                    '
                    ' TEAM CHANGED
                    '
                    descipt = "Team was changed from '" & OverrideNull(oldProjectRow("TeamName"), "") & "' to '" & OverrideBlank(project("TeamName"), "") & "'"
                Else
                    '
                    ' TEAM REMOVED
                    '
                    descipt = "Team '" & OverrideNull(oldProjectRow("TeamName"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Team Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Team", GetUserName(userKey), descipt)
            End If
            If OverrideNull(oldProjectRow("TeamName"), "") <> OverrideNull(project("TeamName"), "") And OverrideNull(OldProjectRow("TeamName"), "") = "" Then
                '
                ' TEAM UPDATED
                '
                descipt = "Team was updated to '" & OverrideBlank(project("TeamName"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Team Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Team", GetUserName(userKey), descipt)
            End If
        End If
        ' The billing contact is reported as "Primary Contact". Whether the stored name is empty
        ' decides between changed/removed and updated.
        If cols.Length = 0 Or changedCols("BillingContactName") IsNot Nothing Then
            If OverrideNull(project("BillingContactName"), "") <> OverrideNull(oldProjectRow("BillingContactName"), "") And OverrideBlank(oldProjectRow("BillingContactName"), "").Length > 0 Then
                '
                ' Primary Contact CHANGED
                '
                If OverrideBlank(project("BillingContactName"), "").Length > 0 Then
                    descipt = "Primary Contact was changed from '" & OverrideNull(oldProjectRow("BillingContactName"), "") & "' to '" & OverrideBlank(project("BillingContactName"), "") & "'"
                Else
                    descipt = "Primary Contact '" & OverrideNull(oldProjectRow("BillingContactName"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Primary Contact Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Primary Contact", GetUserName(userKey), descipt)
            End If
            ' In this "updated" test the incoming name is trimmed before comparing, while the
            ' changed/removed test above compares it untrimmed.
            If OverrideNull(oldProjectRow("BillingContactName"), "") <> OverrideNull(project("BillingContactName"), "").Trim And OverrideBlank(oldProjectRow("BillingContactName"), "").Length = 0 Then
                '
                ' Primary Contact UPDATED
                '
                descipt = "Primary Contact was updated to '" & OverrideBlank(project("BillingContactName"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Primary Contact Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Primary Contact", GetUserName(userKey), descipt)
            End If
        End If
        ' The project request is compared by its RequestID text. The split between changed/removed
        ' and updated depends only on whether the stored RequestID is empty.
        If cols.Length = 0 Or changedCols("RequestID") IsNot Nothing Then
            If OverrideNull(project("RequestID"), "") <> OverrideNull(oldProjectRow("RequestID"), "") And OverrideBlank(oldProjectRow("RequestID"), "").Length > 0 Then
                '
                '  Project Request CHANGED
                '
                If OverrideBlank(project("RequestID"), "").Length > 0 Then
                    descipt = "Project Request was changed from '" & OverrideNull(oldProjectRow("RequestID"), "") & "' to '" & OverrideBlank(project("RequestID"), "") & "'"
                Else
                    '
                    '  Project Request REMOVED
                    '
                    descipt = "Project Request '" & OverrideNull(oldProjectRow("RequestID"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Request Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Request", GetUserName(userKey), descipt)
            End If
            If OverrideNull(project("RequestID"), "") <> OverrideNull(oldProjectRow("RequestID"), "") And OverrideBlank(oldProjectRow("RequestID"), "").Length = 0 Then
                '
                ' Project Request UPDATED
                '
                descipt = "Project Request was updated to '" & OverrideBlank(project("RequestID"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Request Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Request", GetUserName(userKey), descipt)
            End If
        End If
        ' LeadName is reported as "Opportunity". It uses the same split on the stored value being
        ' empty, with "None" shown when a removed old name is empty.
        If cols.Length = 0 Or changedCols("LeadName") IsNot Nothing Then
            If OverrideNull(project("LeadName"), "") <> OverrideNull(oldProjectRow("LeadName"), "") And OverrideBlank(oldProjectRow("LeadName"), "").Length > 0 Then
                '
                ' Opportunity CHANGED
                '
                If OverrideBlank(project("LeadName"), "").Length > 0 Then
                    descipt = "Opportunity was changed from '" & OverrideBlank(oldProjectRow("LeadName"), "") & "' to '" & OverrideBlank(project("LeadName"), "") & "'"
                Else
                    '
                    ' Opportunity REMOVED
                    '
                    descipt = "Opportunity '" & OverrideNull(oldProjectRow("LeadName"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Opportunity Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Opportunity", GetUserName(userKey), descipt)
            End If
            If OverrideNull(project("LeadName"), "") <> OverrideNull(oldProjectRow("LeadName"), "") And OverrideBlank(oldProjectRow("LeadName"), "").Length = 0 Then
                '
                ' Opportunity UPDATED
                '
                descipt = "Opportunity was updated to '" & OverrideBlank(project("LeadName"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Opportunity Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Opportunity", GetUserName(userKey), descipt)
            End If
        End If
        If cols.Length = 0 Or Not changedCols("OfficeKey") Or changedCols("productionDashOfficeName") IsNot Nothing Then
            ' The office is compared by OfficeKey, but OfficeName decides the wording. The stored
            ' name being non-empty leads to changed or removed, an empty stored name leads to
            ' updated, and the incoming name being empty means "removed". The texts show names, so
            ' they rely on the ASObject carrying OfficeName alongside OfficeKey.
            If OverrideNull(project("OfficeKey"), 0) <> OverrideNull(oldProjectRow("OfficeKey"), 0) And OverrideBlank(oldProjectRow("OfficeName"), "").Length > 0 Then
                '
                ' Office CHANGED
                '
                If OverrideBlank(project("OfficeName"), "").Length > 0 Then
                    descipt = "Office was changed from '" & OverrideBlank(oldProjectRow("OfficeName"), "") & "' to '" & OverrideBlank(project("OfficeName"), "") & "'"
                Else
                    '
                    ' Office REMOVED
                    '
                    descipt = "Office '" & OverrideNull(oldProjectRow("OfficeName"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Office Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Office", GetUserName(userKey), descipt)
            End If
            If OverrideNull(project("OfficeKey"), 0) <> OverrideNull(oldProjectRow("OfficeKey"), 0) And OverrideBlank(oldProjectRow("OfficeName"), "").Length = 0 Then
                '
                ' Office UPDATED
                '
                descipt = "Office was updated to '" & OverrideBlank(project("OfficeName"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Office Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Office", GetUserName(userKey), descipt)
            End If
        End If
        ' The class works like the office: ClassKey is compared, and ClassName is used both to
        ' choose between the branches and in the logged text.
        If cols.Length = 0 Or changedCols("ClassKey") IsNot Nothing Then
            If OverrideNull(project("ClassKey"), 0) <> OverrideNull(oldProjectRow("ClassKey"), 0) And OverrideBlank(oldProjectRow("ClassName"), "").Length > 0 Then
                '
                ' Class CHANGED
                '
                If OverrideBlank(project("ClassName"), "").Length > 0 Then
                    descipt = "Class was changed from '" & OverrideBlank(oldProjectRow("ClassName"), "") & "' to '" & OverrideBlank(project("ClassName"), "") & "'"
                Else
                    descipt = "Class '" & OverrideNull(oldProjectRow("ClassName"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Class Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Class", GetUserName(userKey), descipt)
            End If
            If OverrideNull(project("ClassKey"), 0) <> OverrideNull(oldProjectRow("ClassKey"), 0) And OverrideBlank(oldProjectRow("ClassName"), "").Length = 0 Then
                '
                ' Class UPDATED
                '
                descipt = "Class was updated to '" & OverrideBlank(project("ClassName"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Class Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Class", GetUserName(userKey), descipt)
            End If
        End If
        ' The currency is compared as text. A stored CurrencyID that is not empty leads to changed
        ' or removed; an empty stored value leads to updated.
        If cols.Length = 0 Or changedCols("CurrencyID") IsNot Nothing Then
            If OverrideNull(project("CurrencyID"), "") <> OverrideNull(oldProjectRow("CurrencyID"), "") And OverrideBlank(oldProjectRow("CurrencyID"), "").Length > 0 Then
                '
                ' Currency CHANGED
                '
                If OverrideBlank(project("CurrencyID"), "").Length > 0 Then
                    descipt = "Currency was changed from '" & OverrideBlank(oldProjectRow("CurrencyID"), "") & "' to '" & OverrideBlank(project("CurrencyID"), "") & "'"
                Else
                    descipt = "Currency '" & OverrideBlank(oldProjectRow("CurrencyID"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Currency Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Currency", GetUserName(userKey), descipt)
            End If
            If OverrideBlank(project("CurrencyID"), "") <> OverrideBlank(oldProjectRow("CurrencyID"), "") And OverrideBlank(oldProjectRow("CurrencyID"), "").Length = 0 Then
                '
                ' CURRENCY UPDATED
                '
                descipt = "Currency was updated to '" & OverrideNull(project("CurrencyID"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Currency Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Currency", GetUserName(userKey), descipt)
            End If
        End If
        ' NonBillable is compared as raw values read through OverrideNull with "". Only the
        ' wording uses a numeric test: above 0 means "Yes". For example, old 0 and new 1 gives
        ' "Non Billable was changed from 'No' to 'Yes'". The same sentence is built a second time
        ' for the change list.
        If cols.Length = 0 Or changedCols("NonBillable") IsNot Nothing Then
            If OverrideNull(project("NonBillable"), "") <> OverrideNull(oldProjectRow("NonBillable"), "") Then
                Dim changeFrom As String = IIf(OverrideNull(project("NonBillable"), 0) > 0, "Yes", "No")
                Dim changeFrom2 As String = IIf(OverrideNull(oldProjectRow("NonBillable"), 0) > 0, "Yes", "No")
                LogEvent(companyKey, userKey, "Project", projectKey, "Project NonBillable Changed", projectKey, "Non Billable was changed from '" & changeFrom2 & "' to '" & changeFrom & "'", projectNumber, "", 0)
                addChangeValue(changeValue, "Non Billable", GetUserName(userKey), "Non Billable was changed from '" & changeFrom2 & "' to '" & changeFrom & "'")
            End If
        End If
        ' This flag is compared numerically, with 0 as the null fallback, and rendered as Yes or
        ' No with the old value first.
        If cols.Length = 0 Or changedCols("AnyoneChargeTime") IsNot Nothing Then
            If Not (OverrideNull(project("AnyoneChargeTime"), 0) = OverrideNull(oldProjectRow("AnyoneChargeTime"), 0)) Then
                Dim changeFrom As String = IIf(OverrideNull(project("AnyoneChargeTime"), 0) > 0, "Yes", "No")
                Dim changeFrom2 As String = IIf(OverrideNull(oldProjectRow("AnyoneChargeTime"), 0) > 0, "Yes", "No")
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Anyone Allowed to Charge Time Changed", projectKey, "Anyone Allowed to Charge Time was changed from '" & changeFrom2 & "' to '" & changeFrom & "'", projectNumber, "", 0)
                addChangeValue(changeValue, "Anyone Allowed to Charge Time", GetUserName(userKey), "Anyone Allowed to Charge Time was changed from '" & changeFrom2 & "' to '" & changeFrom & "'")
            End If
        End If
        ' DoNotPostWIP is compared the same way as NonBillable, as raw values through OverrideNull
        ' with "", and reported as Yes or No.
        If cols.Length = 0 Or changedCols("DoNotPostWIP") IsNot Nothing Then
            If OverrideNull(project("DoNotPostWIP"), "") <> OverrideNull(oldProjectRow("DoNotPostWIP"), "") Then
                Dim changeFrom As String = IIf(OverrideNull(project("DoNotPostWIP"), 0) > 0, "Yes", "No")
                Dim changeFrom2 As String = IIf(OverrideNull(oldProjectRow("DoNotPostWIP"), 0) > 0, "Yes", "No")
                LogEvent(companyKey, userKey, "Project", projectKey, "Do Not Post to WIP Changed", projectKey, "Do Not Post to WIP was changed from '" & changeFrom2 & "' to '" & changeFrom & "'", projectNumber, "", 0)
                addChangeValue(changeValue, "Do Not Post to WIP", GetUserName(userKey), "Do Not Post to WIP was changed from '" & changeFrom2 & "' to '" & changeFrom & "'")
            End If
        End If
        ' Client notes behave like Next Steps: text comparison with "" for null, three wordings,
        ' the full text embedded in the description, and notesUpdated set.
        If cols.Length = 0 Or changedCols("productionClientNotes") IsNot Nothing Then
            If OverrideNull(oldProjectRow("ClientNotes"), "") <> OverrideNull(project("ClientNotes"), "") Then
                Dim cn As String = OverrideNull(project("ClientNotes"), "")
                If cn.Length > 0 Then
                    '
                    ' CLIENT NOTES CHANGED
                    '
                    If OverrideNull(oldProjectRow("ClientNotes"), "").Length > 0 Then
                        descipt = "Client Notes was changed from '" & OverrideNull(oldProjectRow("ClientNotes"), "") & "' to '" & cn & "'"
                    Else
                        descipt = "Client Notes was updated to '" & cn & "'"
                    End If
                Else
                    '
                    ' CLIENT NOTES REMOVED
                    '
                    descipt = "Client Notes '" & OverrideNull(oldProjectRow("ClientNotes"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Client Notes Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Client Notes", GetUserName(userKey), descipt)
                notesUpdated = True
            End If
        End If
        ' The client project number uses the snapshot taken through OverrideBlank. Whether the
        ' stored number is empty decides between changed/removed and updated.
        If cols.Length = 0 Or changedCols("productionDashClientProjectNumber") IsNot Nothing Then
            If oldclientProjectNumber <> OverrideBlank(project("ClientProjectNumber"), "") And OverrideBlank(oldProjectRow("ClientProjectNumber"), "").Length > 0 Then
                '
                ' CLIENT PROJECT NUMBER CHANGED
                '
                If OverrideBlank(project("ClientProjectNumber"), "").Length > 0 Then
                    descipt = "Client Project Number was changed from '" & oldclientProjectNumber & "' to '" & OverrideBlank(project("ClientProjectNumber") & "'", "")
                Else
                    '
                    ' CLIENT PROJECT NUMBER REMOVED
                    '
                    descipt = "Client Project Number '" & OverrideBlank(oldclientProjectNumber, "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Client Project Number Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Client Project Number", GetUserName(userKey), descipt)
            End If
            If oldclientProjectNumber <> OverrideBlank(project("ClientProjectNumber"), "") And OverrideBlank(oldProjectRow("ClientProjectNumber"), "").Length = 0 Then
                '
                ' CLIENT PROJECT NUMBER UPDATED
                '
                descipt = "Client Project Number was updated to '" & OverrideBlank(project("ClientProjectNumber"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Client Project Number Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Client Project Number", GetUserName(userKey), descipt)
            End If
        End If
        ' The description follows the note pattern. The stored snapshot is compared with the
        ' incoming value, an empty new value is reported as removed, and an empty old value as
        ' updated.
        If cols.Length = 0 Or changedCols("Description") IsNot Nothing Then
            If oldDescription <> OverrideNull(project("Description")) Then
                Dim d1 As String = OverrideNull(project("Description"), "")
                If d1.Length > 0 Then
                    '
                    ' DESCRIPTION CHANGED
                    '
                    If oldDescription.Length > 0 Then
                        descipt = "Description changed from '" & oldDescription & "' to '" & OverrideNull(project("Description")) & "'"
                    Else
                        descipt = "Description was updated to '" & OverrideNull(project("Description")) & "'"
                    End If
                Else
                    '
                    ' DESCRIPTION REMOVED
                    '
                    descipt = "Description '" & OverrideBlank(oldDescription, "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Description Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Description", GetUserName(userKey), descipt)
            End If
        End If
        ' An on/off toggle. Any difference is logged, and the text depends only on whether the new
        ' value is above 0, so it says "turned on" or "turned off" without showing the old or new
        ' numbers.
        If cols.Length = 0 Or changedCols("AutoIDTask") IsNot Nothing Then
            If Not (oldAutoIDTask = OverrideNull(project("AutoIDTask"), 0)) Then
                If OverrideNull(project("AutoIDTask"), 0) > 0 Then
                    '
                    ' Auto ID Task CHANGED ON
                    '
                    descipt = "Auto ID Tasks were turned on"
                Else
                    '
                    ' Auto ID Task CHANGED OFF
                    '
                    descipt = "Auto ID Tasks were turned off"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Auto ID Tasks Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Auto ID Tasks", GetUserName(userKey), descipt)
            End If
        End If
        ' Forecast as Fixed Fee uses the same toggle wording, and only the new value's sign
        ' chooses between "on" and "off".
        If cols.Length = 0 Or changedCols("ForecastForceToFF") IsNot Nothing Then
            If Not (oldForecastForceToFF = OverrideNull(project("ForecastForceToFF"), 0)) Then
                If OverrideNull(project("ForecastForceToFF"), 0) > 0 Then
                    '
                    ' Forecast as Fixed Fee CHANGED ON
                    '
                    descipt = "Forecast as Fixed Fee was turned on"
                Else
                    '
                    ' Forecast as Fixed Fee CHANGED OFF
                    '
                    descipt = "Forecast as Fixed Fee was turned off"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Forecast as Fixed Fee Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Forecast as Fixed Fee", GetUserName(userKey), descipt)
            End If
        End If
        ' The invoice tax toggle follows the same rule. The long label is used both as the event
        ' name suffix and as the change list label.
        If cols.Length = 0 Or changedCols("SetTaxableOnInvoice") IsNot Nothing Then
            If Not (oldSetTaxableOnInvoice = OverrideNull(project("SetTaxableOnInvoice"), 0)) Then
                If OverrideNull(project("SetTaxableOnInvoice"), 0) > 0 Then
                    '
                    ' Apply Tax CHANGED ON
                    '
                    descipt = "Apply Tax 1 and Tax 2 to all client invoice lines was turned on"
                Else
                    '
                    ' Apply Tax CHANGED OFF
                    '
                    descipt = "Apply Tax 1 and Tax 2 to all client invoice lines was turned off"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Apply Tax 1 and Tax 2 to all client invoice lines Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Apply Tax 1 and Tax 2 to all client invoice lines", GetUserName(userKey), descipt)
            End If
        End If
        ' The project color is compared as text. A stored color that is not empty leads to changed
        ' or removed; an empty stored color leads to updated.
        If cols.Length = 0 Or changedCols("productionProjectColor") IsNot Nothing Then
            If oldProjectColor <> OverrideBlank(project("ProjectColor"), "") And oldProjectColor.Length > 0 Then
                '
                ' PROJECT COLOR CHANGED
                '
                If OverrideBlank(project("ProjectColor"), "").Length > 0 Then
                    descipt = "Project Color was changed from '" & oldProjectColor & "' to '" & OverrideBlank(project("ProjectColor") & "'", "")
                Else
                    '
                    ' PROJECT COLOR REMOVED
                    '
                    descipt = "Project Color '" & OverrideBlank(oldProjectColor, "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Color Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Color", GetUserName(userKey), descipt)
            End If
            If oldProjectColor <> OverrideBlank(project("ProjectColor"), "") And oldProjectColor.Length = 0 Then
                '
                ' PROJECT COLOR UPDATED
                '
                descipt = "Project Color was updated to '" & OverrideBlank(project("ProjectColor"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Color Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Color", GetUserName(userKey), descipt)
            End If
        End If
        ' The scheduling direction is a numeric enumeration named through
        ' getScheduleDirectionName. Both the changed/removed branch and the updated branch set
        ' updateSchedulingValues, so any direction change makes the function return True.
        If cols.Length = 0 Or changedCols("ScheduleDirection") IsNot Nothing Then
            If oldScheduleDirection <> OverrideNull(project("ScheduleDirection"), 0) And oldScheduleDirection > 0 Then
                If OverrideNull(project("ScheduleDirection"), 0) > 0 Then
                    '
                    ' SCHEDULING DIRECTION CHANGED 
                    '
                    descipt = "Scheduling Direction was changed from '" & getScheduleDirectionName(oldScheduleDirection) & "' to '" & getScheduleDirectionName(OverrideNull(project("ScheduleDirection"), 0)) & "'"
                Else
                    '
                    ' SCHEDULING REMOVED
                    '
                    descipt = "Scheduling Direction '" & OverrideBlank(getScheduleDirectionName(oldScheduleDirection), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Scheduling Direction Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Scheduling Direction", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
            If oldScheduleDirection <> OverrideNull(project("ScheduleDirection"), 0) And oldScheduleDirection = 0 Then
                '
                ' SCHEDULING UPDATED 
                '
                descipt = "Scheduling Direction was updated to '" & getScheduleDirectionName(OverrideBlank(project("ScheduleDirection"), "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Scheduling Direction Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Scheduling Direction", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
        End If
        ' The billing method is logged only when the new value is above 0, with wording that names
        ' just the new method. Clearing it to 0 is not logged.
        If cols.Length = 0 Or changedCols("BillingMethod") IsNot Nothing Then
            If Not oldBillingMethod = OverrideNull(project("BillingMethod"), 0) Then
                If OverrideNull(project("BillingMethod"), 0) > 0 Then
                    '
                    ' BILLING METHOD UPDATED
                    '
                    descipt = "Billing Method was changed to " & getBillingMethodName(OverrideBlank(project("BillingMethod"), 0, ""))
                    LogEvent(companyKey, userKey, "Project", projectKey, "Billing Method Changed", projectKey, descipt, projectNumber, "", 0)
                    addChangeValue(changeValue, "Billing Method", GetUserName(userKey), descipt)
                End If
            End If
        End If
        ' The billing manager uses the user-key pattern, with names resolved through GetUserName.
        ' An old key above 0 leads to changed or removed; 0 leads to updated.
        If cols.Length = 0 Or changedCols("productionDashBillingManagerName") IsNot Nothing Then
            If oldBillingManagerKey <> OverrideBlank(project("BillingManagerKey"), 0, "") And oldBillingManagerKey > 0 Then
                If OverrideBlank(project("BillingManagerKey"), 0, "") > 0 Then
                    ' CHANIGING Billing Manager
                    descipt = "Billing Manager was changed from '" & GetUserName(oldBillingManagerKey) & "' to '" & GetUserName(OverrideBlank(project("BillingManagerKey"), 0, "")) & "'"
                Else
                    '
                    ' REMOVED Billing Manager
                    '
                    descipt = "Billing Manager '" & OverrideBlank(GetUserName(oldBillingManagerKey), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Billing Manager Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Billing Manager", GetUserName(userKey), descipt)
            End If
            If oldBillingManagerKey <> OverrideBlank(project("BillingManagerKey"), 0, "") And oldBillingManagerKey = 0 Then
                '
                ' ADDED Billing Manager
                '
                descipt = "Billing Manager was updated to '" & GetUserName(OverrideBlank(project("BillingManagerKey"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Billing Manager Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Billing Manager", GetUserName(userKey), descipt)
            End If
        End If
        ' The retainer is compared by name, with the same split on whether the stored name is
        ' empty as project type and team.
        If cols.Length = 0 Or changedCols("RetainerName") IsNot Nothing Then
            If OverrideNull(project("RetainerName"), "") <> OverrideNull(oldProjectRow("RetainerName"), "") And OverrideNull(OldProjectRow("RetainerName"), "") <> "" Then
                If OverrideBlank(project("RetainerName"), "").Length > 0 Then
                    '
                    ' RETAINER CHANGED
                    '
                    descipt = "Retainer was changed from '" & OverrideNull(oldProjectRow("RetainerName"), "") & "' to '" & OverrideBlank(project("RetainerName"), "") & "'"
                Else
                    '
                    ' RETAINER REMOVED
                    '
                    descipt = "Retainer '" & OverrideNull(oldProjectRow("RetainerName"), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Retainer Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Retainer", GetUserName(userKey), descipt)
            End If

            If OverrideNull(oldProjectRow("RetainerName"), "") <> OverrideNull(project("RetainerName"), "") And OverrideNull(OldProjectRow("RetainerName"), "") = "" Then
                '
                ' RETAINER UPDATED
                '
                descipt = "Retainer was updated to '" & OverrideBlank(project("RetainerName"), "") & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Retainer Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Project Retainer", GetUserName(userKey), descipt)
            End If
        End If
        ' The billing group is compared by key and reported with the codes from
        ' GetBillingGroupCode. An old key above 0 leads to changed or removed; 0 leads to updated.
        If cols.Length = 0 Or changedCols("BillingGroupKey") IsNot Nothing Then
            If oldBillingGroupKey <> OverrideBlank(project("BillingGroupKey"), 0, "") And oldBillingGroupKey > 0 Then
                If OverrideBlank(project("BillingGroupKey"), 0, "") > 0 Then
                    ' CHANIGING BillingGroupKey
                    descipt = "Billing Group was changed from '" & GetBillingGroupCode(oldBillingGroupKey) & "' to '" & GetBillingGroupCode(OverrideBlank(project("BillingGroupKey"), 0, "")) & "'"
                Else
                    '
                    ' REMOVED BillingGroupKey 
                    '
                    descipt = "Billing Group '" & OverrideBlank(GetBillingGroupCode(oldBillingGroupKey), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Billing Group Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Billing Group", GetUserName(userKey), descipt)
            End If
            If oldBillingGroupKey <> OverrideBlank(project("BillingGroupKey"), 0, "") And oldBillingGroupKey = 0 Then
                '
                ' ADDED BILLING GROUP
                '
                descipt = "Billing Group was updated to '" & GetBillingGroupCode(OverrideBlank(project("BillingGroupKey"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Billing Group Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Billing Group", GetUserName(userKey), descipt)
            End If
        End If
        ' The layout is compared by key and reported by the names from GetLayoutName, with the
        ' same old-key split into changed/removed and updated.
        If cols.Length = 0 Or changedCols("LayoutKey") IsNot Nothing Then
            If oldLayoutKey <> OverrideBlank(project("LayoutKey"), 0, "") And oldLayoutKey > 0 Then
                If OverrideBlank(project("LayoutKey"), 0, "") > 0 Then
                    ' CHANIGING LayoutKey
                    descipt = "Layout was changed from '" & GetLayoutName(oldLayoutKey) & "' to '" & GetLayoutName(OverrideBlank(project("LayoutKey"), 0, "")) & "'"
                Else
                    '
                    ' REMOVED LayoutKey 
                    '
                    descipt = "Layout '" & OverrideBlank(GetLayoutName(oldLayoutKey), "None") & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Layout Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Billing Group", GetUserName(userKey), descipt)
            End If
            If oldLayoutKey <> OverrideBlank(project("LayoutKey"), 0, "") And oldLayoutKey = 0 Then
                '
                ' ADDED LayoutKey
                '
                descipt = "Layout was updated to '" & GetLayoutName(OverrideBlank(project("LayoutKey"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Layout Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Billing Group", GetUserName(userKey), descipt)
            End If
        End If
        ' The hourly rate is compared as a number read through OverrideNull with the extra
        ' argument 2 on both sides. A new value that is not above 0 is worded as "removed".
        If cols.Length = 0 Or changedCols("HourlyRate") IsNot Nothing Then
            If Not (oldHourlyRate = OverrideNull(project("HourlyRate"), 0, 2)) Then
                If OverrideNull(project("HourlyRate"), 0, 2) > 0 Then
                    descipt = "Project Hourly Rate was changed from '" & OverrideNull(oldProjectRow("HourlyRate"), 0, 2).ToString & "' to '" & OverrideNull(project("HourlyRate"), 0, 2).ToString & "'"
                Else
                    descipt = "Project Hourly Rate '" & OverrideNull(oldProjectRow("HourlyRate"), 0, 2).ToString & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Hourly Rate Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Billing Group", GetUserName(userKey), descipt)
            End If
        End If
        ' The title rate sheet is compared by key and named through GetTitleRateSheetName. An old
        ' key above 0 leads to changed or removed; 0 leads to updated.
        If cols.Length = 0 Or changedCols("TitleRateSheetKey") IsNot Nothing Then
            If oldTitleRateSheetKey <> OverrideBlank(project("TitleRateSheetKey"), 0, "") And oldTitleRateSheetKey > 0 Then
                If OverrideBlank(project("TitleRateSheetKey"), 0, "") > 0 Then
                    ' CHANIGING TitleRateSheetKey 
                    descipt = "Title Rate Sheet was changed from '" & GetTitleRateSheetName(oldTitleRateSheetKey) & "' to '" & GetTitleRateSheetName(OverrideBlank(project("TitleRateSheetKey"), 0, "")) & "'"

                Else
                    '
                    ' REMOVED TitleRateSheetKey
                    '
                    descipt = "Title Rate Sheet '" & GetTitleRateSheetName(oldTitleRateSheetKey) & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Title Rate Sheet Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Title Rate Sheet", GetUserName(userKey), descipt)
            End If
            If oldTitleRateSheetKey <> OverrideBlank(project("TitleRateSheetKey"), 0, "") And oldTitleRateSheetKey = 0 Then
                ' 
                ' ADDING TitleRateSheetKey
                '
                descipt = "Title Rate Sheet was updated to '" & GetTitleRateSheetName(OverrideBlank(project("TitleRateSheetKey"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Title Rate Sheet Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Title Rate Sheet", GetUserName(userKey), descipt)
            End If
        End If
        ' Flight start follows the three start date cases, but none of them sends an automation
        ' event or sets updateSchedulingValues. Flight dates are only logged and added to the
        ' change list.
        If cols.Length = 0 Or changedCols("productionFlightStartDate") IsNot Nothing Then
            If OverrideBlank(project("FlightStartDate")).Length = 0 And OverrideBlank(oldProjectRow("FlightStartDate")).Length > 0 Then
                '
                ' FLIGHT START DATE REMOVED 
                '
                descipt = "Flight Start Date '" & FormatDate(OverrideBlank(oldProjectRow("FlightStartDate")), Me.culture, 0) & "' was removed"
                LogEvent(companyKey, userKey, "Project", projectKey, "Flight Start Date Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Flight Start Date", GetUserName(userKey), descipt)
            End If
            If OverrideBlank(oldProjectRow("FlightStartDate")).Length = 0 And OverrideBlank(project("FlightStartDate")).Length > 0 Then
                '
                ' FLILGHT START DATE UPDATED
                '
                descipt = " Flight Start Date was updated to '" & FormatDate(OverrideBlank(project("FlightStartDate")), Me.culture, 0) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Flight Start Date Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Flight Start Date", GetUserName(userKey), descipt)
            End If
            ' The dates are parsed with CDate in the current culture and compared in full,
            ' including any time part, as in the start and complete date sections.
            If Not IsDBNull(oldProjectRow("FlightStartDate")) And OverrideBlank(project("FlightStartDate")).Length > 0 Then
                If Not Date.Equals(CDate(OverrideBlank(oldProjectRow("FlightStartDate"))), CDate(OverrideBlank(project("FlightStartDate")))) Then
                    '
                    ' FLIGHT START DATE CHANGED
                    '
                    If OverrideBlank(project("FlightStartDate")).Length > 0 Then
                        descipt = " Flight Start Date was changed from '" & FormatDate(OverrideBlank(oldProjectRow("FlightStartDate")), Me.culture, 0) & "' to '" & FormatDate(OverrideBlank(project("FlightStartDate")), Me.culture, 0) & "'"
                        LogEvent(companyKey, userKey, "Project", projectKey, "Flight Start Date Changed", projectKey, descipt, projectNumber, "", 0)
                        addChangeValue(changeValue, "Flight Start Date", GetUserName(userKey), descipt)
                    End If
                End If
            End If
        End If
        ' Flight end mirrors flight start: removed, first set or changed, each logged without an
        ' automation event or a scheduling flag.
        If cols.Length = 0 Or changedCols("productionFlightEndDate") IsNot Nothing Then
            If OverrideBlank(project("FlightEndDate")).Length = 0 And OverrideBlank(oldProjectRow("FlightEndDate")).Length > 0 Then
                '
                ' FLIGHT END DATE REMOVED 
                '
                descipt = "Flight End Date '" & FormatDate(OverrideBlank(oldProjectRow("FlightEndDate")), Me.culture, 0) & "' was removed"
                LogEvent(companyKey, userKey, "Project", projectKey, "Flight End Date Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Flight End Date", GetUserName(userKey), descipt)
            End If
            If OverrideBlank(oldProjectRow("FlightEndDate")).Length = 0 And OverrideBlank(project("FlightEndDate")).Length > 0 Then
                '
                ' FLIGT END DATE UPDATED
                '
                descipt = " Flight End Date was updated to '" & FormatDate(OverrideBlank(project("FlightEndDate")), Me.culture, 0) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Flight End Date Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Flight End Date", GetUserName(userKey), descipt)
            End If
            If Not IsDBNull(oldProjectRow("FlightEndDate")) And OverrideBlank(project("FlightEndDate")).Length > 0 Then
                If Not Date.Equals(CDate(OverrideBlank(oldProjectRow("FlightEndDate"))), CDate(OverrideBlank(project("FlightEndDate")))) Then
                    '
                    ' FLIGHT END DATE CHANGED
                    '
                    If OverrideBlank(project("FlightEndDate")).Length > 0 Then
                        descipt = " Flight End Date was changed from '" & FormatDate(OverrideBlank(oldProjectRow("FlightEndDate")), Me.culture, 0) & "' to '" & FormatDate(OverrideBlank(project("FlightEndDate")), Me.culture, 0) & "'"
                        LogEvent(companyKey, userKey, "Project", projectKey, "Flight End Date Changed", projectKey, descipt, projectNumber, "", 0)
                        addChangeValue(changeValue, "Flight End Date", GetUserName(userKey), descipt)
                    End If
                End If
            End If
        End If
        ' The flight interval is a numeric enumeration named through getFlightIntervalName. An old
        ' value above 0 leads to changed or removed; 0 leads to updated. The change list label is
        ' "Flight Interval Date".
        If cols.Length = 0 Or changedCols("FlightInterval") IsNot Nothing Then
            If oldFlightInterval <> OverrideBlank(project("FlightInterval"), 0, "") And oldFlightInterval > 0 Then
                If OverrideBlank(project("FlightInterval"), 0, "") > 0 Then
                    '
                    ' FLIGHT INTERVAL UPDATED 
                    '
                    descipt = "Flight Interval was changed from '" & getFlightIntervalName(OverrideNull(oldProjectRow("FlightInterval"), 0)) & "' to '" & getFlightIntervalName(OverrideNull(project("FlightInterval"), 0)) & "'"
                Else
                    '
                    ' FLIGHT INTERVAL REMOVED 
                    '
                    descipt = "Flight Interval '" & getFlightIntervalName(OverrideNull(oldProjectRow("FlightInterval"), 0)) & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Flight Interval Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Flight Interval Date", GetUserName(userKey), descipt)
            End If
            If oldFlightInterval <> OverrideBlank(project("FlightInterval"), 0, "") And oldFlightInterval = 0 Then
                '
                ' FLIGHT INTERVAL UPDATED
                '
                descipt = "Flight Interval was updated to '" & getFlightIntervalName(OverrideBlank(project("FlightInterval"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Flight Interval Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Flight Interval Date", GetUserName(userKey), descipt)
            End If
        End If
        ' Each weekday has its own section and key, so one edit that changes several days adds
        ' several "Working Days" entries. Any difference sets updateSchedulingValues. The wording
        ' depends only on whether the new flag is above 0.
        If cols.Length = 0 Or changedCols("WorkMon") IsNot Nothing Then
            If oldWorkMon <> OverrideBlank(project("WorkMon"), 0, "") Then
                If OverrideBlank(project("WorkMon"), 0, "") > 0 Then
                    '
                    ' SET MONDAY WORK DAY CHANGED 
                    '
                    descipt = "Monday has been changed to a Working Day"
                Else
                    '
                    ' SET MONDAY REMOVED WORK DAY 
                    '
                    descipt = "Monday has been changed to a non Working Day"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Working Days Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Working Days", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
        End If
        ' Tuesday is handled like Monday. The stored value falls back to 1 when blank, and the
        ' incoming value falls back to 0.
        If cols.Length = 0 Or changedCols("WorkTue") IsNot Nothing Then
            If oldWorkTue <> OverrideBlank(project("WorkTue"), 0, "") Then
                If OverrideBlank(project("WorkTue"), 0, "") > 0 Then
                    '
                    ' SET TUESDAY WORK DAY CHANGED 
                    '
                    descipt = "Tuesday has been changed to a Working Day"
                Else
                    '
                    ' SET TUESDAY REMOVED WORK DAY 
                    '
                    descipt = "Tuesday has been changed to a non Working Day"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Working Days Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Working Days", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
        End If
        If cols.Length = 0 Or changedCols("WorkWed") IsNot Nothing Then
            If oldWorkWed <> OverrideBlank(project("WorkWed"), 0, "") Then
                If OverrideBlank(project("WorkWed"), 0, "") > 0 Then
                    '
                    ' SET WEDNESDAY WORK DAY CHANGED 
                    '
                    descipt = "Wednesday has been changed to a Working Day"
                Else
                    '
                    ' SET WEDNESDAY REMOVED WORK DAY 
                    '
                    descipt = "Wednesday has been changed to a non Working Day"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Working Days Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Working Days", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
        End If
        If cols.Length = 0 Or changedCols("WorkThur") IsNot Nothing Then
            If oldWorkThur <> OverrideBlank(project("WorkThur"), 0, "") Then
                If OverrideBlank(project("WorkThur"), 0, "") > 0 Then
                    '
                    ' SET THURSDAY WORK DAY CHANGED 
                    '
                    descipt = "Thursday has been changed to a Working Day"
                Else
                    '
                    ' SET THURSDAY REMOVED WORK DAY 
                    '
                    descipt = "Thursday has been changed to a non Working Day"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Working Days Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Working Days", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
        End If
        If cols.Length = 0 Or changedCols("WorkFri") IsNot Nothing Then
            If oldWorkFri <> OverrideBlank(project("WorkFri"), 0, "") Then
                If OverrideBlank(project("WorkFri"), 0, "") > 0 Then
                    '
                    ' SET FRIDAY WORK DAY CHANGED 
                    '
                    descipt = "Friday has been changed to a Working Day"
                Else
                    '
                    ' SET FRIDAY REMOVED WORK DAY 
                    '
                    descipt = "Friday has been changed to a non Working Day"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Working Days Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Working Days", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
        End If
        ' For Saturday, the stored value falls back to 0 when blank, so a blank stored value and a
        ' blank incoming value compare equal and nothing is logged.
        If cols.Length = 0 Or changedCols("WorkSat") IsNot Nothing Then
            If oldWorkSat <> OverrideBlank(project("WorkSat"), 0, "") Then
                If OverrideBlank(project("WorkSat"), 0, "") > 0 Then
                    '
                    ' SET SATURDAY WORK DAY CHANGED 
                    '
                    descipt = "Saturday has been changed to a Working Day"
                Else
                    '
                    ' SET SATURDAY REMOVED WORK DAY 
                    '
                    descipt = "Saturday has been changed to a non Working Day"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Working Days Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Working Days", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
        End If
        If cols.Length = 0 Or changedCols("WorkSun") IsNot Nothing Then
            If oldWorkSun <> OverrideBlank(project("WorkSun"), 0, "") Then
                If OverrideBlank(project("WorkSun"), 0, "") > 0 Then
                    '
                    ' SET SUNDAY WORK DAY CHANGED 
                    '
                    descipt = "Sunday has been changed to a Working Day"
                Else
                    '
                    ' SET SUNDAY REMOVED WORK DAY 
                    '
                    descipt = "Sunday has been changed to a non Working Day"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Working Days Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Working Days", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
        End If
        ' The override rate flag is compared numerically, and the text just names the new state,
        ' Yes when above 0 and No otherwise.
        If cols.Length = 0 Or changedCols("OverrideRate") IsNot Nothing Then
            If Not (OverrideNull(project("OverrideRate"), 0) = OverrideNull(oldProjectRow("OverrideRate"), 0)) Then
                descipt = IIf(OverrideNull(project("OverrideRate"), 0) > 0, "Override Rate For Non Billable Services was changed to Yes", "Override Rate For Non Billable Services was changed to No")
                LogEvent(companyKey, userKey, "Project", projectKey, "Override Rate For Non Billable Services Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Override Rate For Non Billable Services", GetUserName(userKey), descipt)
            End If
        End If
        ' The product is compared by ClientProductKey; the stored key being above 0 or equal to 0
        ' selects between changed/removed and updated. The names come from GetClientProductName
        ' for both sides.
        If cols.Length = 0 Or changedCols("ClientProductKey") IsNot Nothing Then
            If OverrideNull(project("ClientProductKey"), 0) <> OverrideNull(oldProjectRow("ClientProductKey"), 0) And OverrideBlank(oldProjectRow("ClientProductKey"), 0, "") > 0 Then
                '
                ' Product CHANGED
                '
                If OverrideBlank(project("ClientProductKey"), 0, "") > 0 Then
                    descipt = "Product was changed from '" & GetClientProductName(OverrideBlank(oldProjectRow("ClientProductKey"), 0, "")) & "' to '" & GetClientProductName(OverrideBlank(project("ClientProductKey"), 0, "")) & "'"
                Else
                    '
                    ' Product REMOVED
                    '
                    descipt = "Product '" & GetClientProductName(OverrideBlank(oldProjectRow("ClientProductKey"), 0, "")) & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Product Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Product", GetUserName(userKey), descipt)
            End If
            If OverrideNull(project("ClientProductKey"), 0) <> OverrideNull(oldProjectRow("ClientProductKey"), 0) And OverrideBlank(oldProjectRow("ClientProductKey"), 0, "") = 0 Then
                '
                ' Product UPDATED
                '
                descipt = "Product was updated to '" & GetClientProductName(OverrideBlank(project("ClientProductKey"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Product Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Product", GetUserName(userKey), descipt)
            End If
        End If
        ' The client division uses the same key pattern as the product, with names resolved
        ' through GetClientDivisionName.
        If cols.Length = 0 Or changedCols("ClientDivisionKey") IsNot Nothing Then
            If OverrideNull(project("ClientDivisionKey"), 0) <> OverrideNull(oldProjectRow("ClientDivisionKey"), 0) And OverrideBlank(oldProjectRow("ClientDivisionKey"), 0, "") > 0 Then
                '
                ' Client Division CHANGED
                '
                If OverrideBlank(project("ClientDivisionKey"), 0, "") > 0 Then
                    descipt = "Division was changed from '" & GetClientDivisionName(OverrideBlank(oldProjectRow("ClientDivisionKey"), 0, "")) & "' to '" & GetClientDivisionName(OverrideBlank(project("ClientDivisionKey"), 0, "")) & "'"
                Else
                    '
                    ' Client Division REMOVED
                    '
                    descipt = "Division '" & GetClientDivisionName(OverrideBlank(oldProjectRow("ClientDivisionKey"), 0, "")) & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Division Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Division", GetUserName(userKey), descipt)
            End If
            If OverrideNull(project("ClientDivisionKey"), 0) <> OverrideNull(oldProjectRow("ClientDivisionKey"), 0) And OverrideBlank(oldProjectRow("ClientDivisionKey"), 0, "") = 0 Then
                '
                ' Client Division UPDATED
                '
                descipt = "Division was updated to '" & GetClientDivisionName(OverrideBlank(project("ClientDivisionKey"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Project Division Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Division", GetUserName(userKey), descipt)
            End If
        End If
        ' The planning project key points to another project, so both sides are named with
        ' GetProjectName. An old key above 0 leads to changed or removed; 0 leads to updated.
        If cols.Length = 0 Or changedCols("PlanningProjectKey") IsNot Nothing Then
            If OverrideNull(project("PlanningProjectKey"), 0) <> OverrideNull(oldProjectRow("PlanningProjectKey"), 0) And OverrideBlank(oldProjectRow("PlanningProjectKey"), 0, "") > 0 Then
                '
                ' Planning Project CHANGED
                '
                If OverrideBlank(project("PlanningProjectKey"), 0, "") > 0 Then
                    descipt = "Planning Project was changed from '" & GetProjectName(OverrideBlank(oldProjectRow("PlanningProjectKey"), 0, "")) & "' to '" & GetProjectName(OverrideBlank(project("PlanningProjectKey"), 0, "")) & "'"
                Else
                    '
                    ' Planning Project REMOVED
                    '
                    descipt = "Planning Project '" & GetProjectName(OverrideBlank(oldProjectRow("PlanningProjectKey"), 0, "")) & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Planning Project Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Planning Project", GetUserName(userKey), descipt)
            End If
            If OverrideNull(project("PlanningProjectKey"), 0) <> OverrideNull(oldProjectRow("PlanningProjectKey"), 0) And OverrideBlank(oldProjectRow("PlanningProjectKey"), 0, "") = 0 Then
                '
                ' Planning Project UPDATED
                '
                descipt = "Planning Project was updated to '" & GetProjectName(OverrideBlank(project("PlanningProjectKey"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Planning Project Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Planning Project", GetUserName(userKey), descipt)
            End If
        End If
        ' This toggle and the three schedule option toggles below all set updateSchedulingValues
        ' when they differ. This one is checked whatever its new value is.
        If cols.Length = 0 Or changedCols("OverrideScheduleOptions") IsNot Nothing Then
            If oldOverrideScheduleOptions <> OverrideBlank(project("OverrideScheduleOptions"), 0, "") Then
                If OverrideBlank(project("OverrideScheduleOptions"), 0, "") > 0 Then
                    '
                    ' Override Company Schedule Options CHANGED
                    '
                    descipt = "Override Company Schedule Options has been turned on"
                Else
                    '
                    ' Override Company Schedule Options CHANGED
                    '
                    descipt = "Override Company Schedule Options has been turned off"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Override Company Schedule Options Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Override Company Schedule Options", GetUserName(userKey), descipt)
                updateSchedulingValues = True
            End If
        End If
        ' The three auto-schedule toggles are compared only when the incoming
        ' OverrideScheduleOptions is exactly 1. When the override is off, changes to them are
        ' neither logged nor allowed to set updateSchedulingValues.
        If OverrideBlank(project("OverrideScheduleOptions"), 0, "") = 1 Then
            If cols.Length = 0 Or changedCols("AutoScheduleProjects") IsNot Nothing Then
                If Not (oldAutoScheduleProjects = OverrideBlank(project("AutoScheduleProjects"), 0, "")) Then
                    If OverrideBlank(project("AutoScheduleProjects"), 0, "") > 0 Then
                        '
                        ' Push Dates on Tasks CHANGED
                        '
                        descipt = "Push Dates on Tasks has been turned on"
                    Else
                        '
                        ' Push Dates on Tasks CHANGED
                        '
                        descipt = "Push Dates on Tasks has been turned off"
                    End If
                    LogEvent(companyKey, userKey, "Project", projectKey, "Push Dates on Tasks Changed", projectKey, descipt, projectNumber, "", 0)
                    addChangeValue(changeValue, "Push Dates on Tasks", GetUserName(userKey), descipt)
                    updateSchedulingValues = True
                End If
            End If
        End If
        ' This test repeats the override check so that the push end dates toggle follows the same
        ' rule: it is compared only while the incoming override equals 1.
        If OverrideBlank(project("OverrideScheduleOptions"), 0, "") = 1 Then
            If cols.Length = 0 Or changedCols("AutoScheduleTaskEndDate") IsNot Nothing Then
                If Not (oldAutoScheduleTaskEndDate = OverrideBlank(project("AutoScheduleTaskEndDate"), 0, "")) Then
                    If OverrideBlank(project("AutoScheduleTaskEndDate"), 0, "") > 0 Then
                        '
                        ' Push End Dates on Started Tasks CHANGED
                        '
                        descipt = "Push End Dates on Started Tasks has been turned on"
                    Else
                        '
                        ' Push End Dates on Started Tasks CHANGED
                        '
                        descipt = "Push End Dates on Started Tasks has been turned off"
                    End If
                    LogEvent(companyKey, userKey, "Project", projectKey, "Push End Dates on Started Tasks Changed", projectKey, descipt, projectNumber, "", 0)
                    addChangeValue(changeValue, "Push End Dates on Started Tasks", GetUserName(userKey), descipt)
                    updateSchedulingValues = True
                End If
            End If
        End If
        ' Actual dates updating the plan is also compared only under the override. When it
        ' differs, it is logged as on or off and sets the scheduling flag.
        If OverrideBlank(project("OverrideScheduleOptions"), 0, "") = 1 Then
            If cols.Length = 0 Or changedCols("ActualDateUpdatesPlan") IsNot Nothing Then
                If Not (oldActualDateUpdatesPlan = OverrideBlank(project("ActualDateUpdatesPlan"), 0, "")) Then
                    If OverrideBlank(project("ActualDateUpdatesPlan"), 0, "") > 0 Then
                        '
                        ' Actual Dates Change the Plan Date CHANGED
                        '
                        descipt = "Actual Dates Change the Plan Date has been turned on"
                    Else
                        '
                        ' Actual Dates Change the Plan Date CHANGED
                        '
                        descipt = "Actual Dates Change the Plan Date has been turned off"
                    End If
                    LogEvent(companyKey, userKey, "Project", projectKey, "Actual Dates Change the Plan Date Changed", projectKey, descipt, projectNumber, "", 0)
                    addChangeValue(changeValue, "Actual Date Updates Plan", GetUserName(userKey), descipt)
                    updateSchedulingValues = True
                End If
            End If
        End If
        ' The Avalara tax code is compared by key, with codes resolved through GetAvalaraTaxCode.
        ' A stored key above 0 leads to changed or removed; 0 leads to updated.
        If cols.Length = 0 Or changedCols("AvalaraTaxCodeKey") IsNot Nothing Then
            If OverrideNull(project("AvalaraTaxCodeKey"), 0) <> OverrideNull(oldProjectRow("AvalaraTaxCodeKey"), 0) And OverrideBlank(oldProjectRow("AvalaraTaxCodeKey"), 0, "") > 0 Then
                If OverrideBlank(project("AvalaraTaxCodeKey"), 0, "") > 0 Then
                    descipt = "Avalara Tax Code was changed from '" & GetAvalaraTaxCode(OverrideBlank(oldProjectRow("AvalaraTaxCodeKey"), 0, "")) & "' to '" & GetAvalaraTaxCode(OverrideBlank(project("AvalaraTaxCodeKey"), 0, "")) & "'"
                Else
                    '
                    ' Avalara Tax Code REMOVED
                    '
                    descipt = "Avalara Tax Code '" & GetAvalaraTaxCode(OverrideBlank(oldProjectRow("AvalaraTaxCodeKey"), 0, "")) & "' was removed"
                End If
                LogEvent(companyKey, userKey, "Project", projectKey, "Avalara Tax Code Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Product", GetUserName(userKey), descipt)
            End If
            If OverrideNull(project("AvalaraTaxCodeKey"), 0) <> OverrideNull(oldProjectRow("AvalaraTaxCodeKey"), 0) And OverrideBlank(oldProjectRow("AvalaraTaxCodeKey"), 0, "") = 0 Then
                descipt = "Avalara Tax Code was updated to '" & GetAvalaraTaxCode(OverrideBlank(project("AvalaraTaxCodeKey"), 0, "")) & "'"
                LogEvent(companyKey, userKey, "Project", projectKey, "Avalara Tax Code Changed", projectKey, descipt, projectNumber, "", 0)
                addChangeValue(changeValue, "Product", GetUserName(userKey), descipt)
            End If
        End If
        ' Notification happens once per call, with every entry collected above. An edit with no
        ' differences in the selected sections sends nothing.
        If changeValue.Count > 0 Then
            notifyUsersOfChanges(projectKey, changeValue)
        End If
        If notesUpdated Then
            ' The note hook runs at most once, after all comparisons, and only when Next Steps,
            ' Status Note or Client Notes changed.
            notesUpdatedRTN(projectKey)
        End If
        ' Tells the caller whether the edit touched dates, direction, working days or schedule
        ' options, so it can decide whether scheduling needs to be recalculated.
        Return updateSchedulingValues
    End Function


End Class
End Namespace
