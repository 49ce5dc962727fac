' Handles remote requests for project setup: reading project notes, saving project edits from a
' grid, a dashboard or a single form, and sending users notice of changed values. Each public
' request method first calls initRequest and checkAccess on the project key, then works through
' the shared parms, dba, data and response members. The multi-row savers save each row in turn;
' when the column list names a custom field they merge that row's custom fields, log each changed
' field and send that row's notifications before moving on. validProjectDate caches one DayMgr per
' office key in blockoutDaysByOfficeKey, so later checks for the same office reuse it.
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework
Imports Microsoft.VisualBasic
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Setup
    Inherits RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "properties"

#End Region

#Region "realTimeNotification"

    ''' <summary>
    ''' Publishes the project key under the "projects.setup.notesUpdated" topic as a real-time
    ''' notification for the current company and user.
    ''' </summary>
    Private Sub notesUpdatedRTN(ByVal projectKey As Object)
        Dim data As ASObject = New ASObject
        data("projectKey") = projectKey
        realTimeNotification(companyKey, userKey, "projects.setup.notesUpdated", data)
    End Sub

#End Region

    Public Function getProjectNotes(ByVal request As ASObject) As ASObject

        ' When initRequest fails, the response it prepared is returned unchanged.
        If Not initRequest(request, , False) Then Return response

        ' A missing or blank projectKey becomes 0, which is then passed to checkAccess like any
        ' other key.
        Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0)

        If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

        ' dba is a member shared by every method here, so earlier parameters are cleared before
        ' this stored procedure's two are added.
        dba.RemoveParameters()
        dba.AddParameter("@CompanyKey", companyKey)
        dba.AddParameter("@ProjectKey", projectKey)
        data("notes") = dba.ExecuteASObject("sptProjectGetNotes")

        Return setResponse()

    End Function


    ''' <summary>
    ''' Request entry point; it hands parms("notifyChangedVals") to the private overload, so that
    ''' value must convert to an ArrayList of change entries.
    ''' </summary>
    Public Function notifyUsersOfChanges(ByVal request As ASObject) As ASObject

        If Not initRequest(request, , False) Then Return response

        Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0)
        If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
        notifyUsersOfChanges(projectKey, parms("notifyChangedVals"))
        Return setResponse()

    End Function

    ''' <summary>
    ''' Adds the current session's company, user and email to the call; used both by the request
    ''' handler and by the multi-row savers.
    ''' </summary>
    Private Sub notifyUsersOfChanges(ByVal projectKey As Long, ByVal notifyChangedVals As ArrayList)


        f.notifyUsersOfChanges(companyKey, userKey, userEmail, projectKey, notifyChangedVals)

    End Sub

    ''' <summary>
    ''' Appends one change entry with columnName, modifiedBy and message keys; the savers pass
    ''' "Project" and a message such as "Custom Field Color".
    ''' </summary>
    Public Sub addChangeValue(ByVal arr As ArrayList, ByVal columnName As String, ByVal modifiedBy As String, ByVal message As String)

        Dim val As ASObject = New ASObject

        val("columnName") = columnName
        val("modifiedBy") = modifiedBy
        val("message") = message

        arr.Add(val)

    End Sub

#Region "updateProjectMultiple"

    Public Function updateProjectMultiple(ByVal request As ASObject) As ASObject

        If Not initRequest(request, , False) Then Return response

        ' Each element is a row object keyed by column name and carrying its own ProjectKey.
        Dim updateItems As Array = parms("items")("updatedItems")
        Dim columns As String = OverrideBlank(parms("columns"))

        ' A plain substring test: a columns value of "ProjectName,CF_Color" gives True, while
        ' "ProjectName,Status" gives False.
        Dim updateCF As Boolean = columns.IndexOf("CF_") > -1

        Dim keyMapItems As ArrayList = New ArrayList
        Dim key As Long
        Dim newKey As Long
        Dim notifyChangedVals As ArrayList = New ArrayList

        For Each obj In updateItems

            key = obj("ProjectKey")

            ' Rows are checked one at a time, so a denial part way through returns at once and
            ' leaves the rows already saved in place.
            If Not checkAccess("tProject", key) Then Return setResponseAccessDenied()

            ' The code treats a positive result as the saved row's key and a negative one as an
            ' error code for appendError.
            newKey = updateProjectShared(obj, columns)

            ' Custom fields are merged only for rows that saved successfully and only when a CF_
            ' column was sent.
            If newKey > 0 And updateCF = True Then
                Dim cfmanager As New GALTEVIO.Framework.CFManager
                Dim desc As String = String.Empty
                'Log Event
                Dim projectRow As DataRow
                ' The row is read once so that every log entry below can carry its ProjectNumber.
                projectRow = f.GetProjectRow(newKey)
                '-----------------------------------------------------
                'Start of Custom Field Update
                '-----------------------------------------------------

                Dim fieldsetkey As Long = cfmanager.getFieldSetKey("Project", companyKey)
                Dim cfObj As ASObject
                ' loadCF uses this row's CustomFieldKey; data("CustomFieldKey") is rewritten for
                ' every such row, so it ends up holding the last row's value.
                cfObj = cfmanager.loadCF(fieldsetkey, OverrideNull(obj("CustomFieldKey")), False, userKey)
                Me.data("CustomFieldKey") = cfmanager.updateMergedCustomFields(cfObj, "Project", obj, userKey, columns, "Project")
                ' Each changed custom field is written to the event log and queued for one
                ' notification, which is sent against this row's key.
                For Each item As String In cfmanager.ChangedValues
                    desc = "Custom Field " & item
                    LogEvent(companyKey, userKey, "Project", newKey, "CF_Field Updated", newKey, desc, OverrideNull(projectRow("ProjectNumber")))
                    addChangeValue(notifyChangedVals, "Project", GetUserName(userKey), desc)
                Next
                ' Notifications go out per row, and the list is replaced afterwards so that the
                ' next row does not resend these entries.
                If notifyChangedVals.Count > 0 Then
                    notifyUsersOfChanges(newKey, notifyChangedVals)
                    notifyChangedVals = New ArrayList
                End If
                '-----------------------------------------------------
                'End of Custom Field Update
                '-----------------------------------------------------
                If newKey < 0 Then
                    appendError(newKey, "row", key, "updateProjectMulti")
                End If
            Else
                If newKey < 0 Then
                    appendError(newKey, "row", key, "updateProjectMulti")
                    ' Only failed rows that skipped the custom-field branch raise the hasRowErrors
                    ' flag.
                    response("hasRowErrors") = True
                End If
            End If

            keyMapItems.Add(createMapItem(key, key))

        Next

        ' The response is returned as built up by the earlier calls, without going through
        ' setResponse.
        setEndTime()

        Return response

    End Function

#End Region

#Region "updateProjectsDash"

    ''' <summary>
    ''' Follows the same per-row flow as updateProjectMultiple, but saves through updateProjectsGrid
    ''' and also reports the key of the row processed last.
    ''' </summary>
    Public Function updateProjectsDash(ByVal request As ASObject) As ASObject

        If Not initRequest(request, , False) Then Return response

        Dim updateItems As Array = parms("items")("updatedItems")
        Dim columns As String = OverrideBlank(parms("columns"))

        Dim updateCF As Boolean = columns.IndexOf("CF_") > -1

        Dim keyMapItems As ArrayList = New ArrayList
        Dim key As Long
        Dim newKey As Long
        Dim notifyChangedVals As ArrayList = New ArrayList

        For Each obj In updateItems

            key = obj("ProjectKey")

            If Not checkAccess("tProject", key) Then Return setResponseAccessDenied()

            ' Same result convention as updateProjectShared: a positive value is the saved key, a
            ' negative value is an error code.
            newKey = updateProjectsGrid(obj, columns)

            If newKey > 0 And updateCF = True Then
                Dim cfmanager As New GALTEVIO.Framework.CFManager
                Dim desc As String = String.Empty
                'Log Event
                Dim projectRow As DataRow
                projectRow = f.GetProjectRow(newKey)
                '-----------------------------------------------------
                'Start of Custom Field Update
                '-----------------------------------------------------

                Dim fieldsetkey As Long = cfmanager.getFieldSetKey("Project", companyKey)
                Dim cfObj As ASObject
                cfObj = cfmanager.loadCF(fieldsetkey, OverrideNull(obj("CustomFieldKey")), False, userKey)
                Me.data("CustomFieldKey") = cfmanager.updateMergedCustomFields(cfObj, "Project", obj, userKey, columns, "Project")
                For Each item As String In cfmanager.ChangedValues
                    desc = "Custom Field " & item
                    LogEvent(companyKey, userKey, "Project", newKey, "CF_Field Updated", newKey, desc, OverrideNull(projectRow("ProjectNumber")))
                    addChangeValue(notifyChangedVals, "Project", GetUserName(userKey), desc)
                Next
                If notifyChangedVals.Count > 0 Then
                    notifyUsersOfChanges(newKey, notifyChangedVals)
                    notifyChangedVals = New ArrayList
                End If
                '-----------------------------------------------------
                'End of Custom Field Update
                '-----------------------------------------------------
                If newKey < 0 Then
                    appendError(newKey, "row", key, "updateProjectMulti")
                End If
            Else
                If newKey < 0 Then
                    appendError(newKey, "row", key, "updateProjectMulti")
                    response("hasRowErrors") = True
                End If
            End If
            ' Overwritten on every pass, so after the loop it holds the key of the final row.
            data("currentProjectKey") = key
            keyMapItems.Add(createMapItem(key, key))

        Next

        setEndTime()

        Return response

    End Function

#End Region

#Region "updateProjectSingle"

    ''' <summary>
    ''' Saves one project from parms("project"), using the column list sent in parms("cols").
    ''' </summary>
    Public Function updateProjectSingle(ByVal request As ASObject) As ASObject

        If Not initRequest(request, , False) Then Return response

        Dim project As ASObject = parms("project")
        Dim keyMapItems As ArrayList = New ArrayList
        Dim projectKey As Long = project("ProjectKey")
        Dim columns As String = parms("cols")

        If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

        '***** The project workbook doesn't save down the original date columns
        If project("ProjectStartDate") Is Nothing Then
            ' Only a missing value triggers the copy; an empty value that is present is kept as
            ' sent.
            project("ProjectStartDate") = project("StartDate")
        End If

        If project("ProjectDueDate") Is Nothing Then
            project("ProjectDueDate") = project("CompleteDate")

        End If


        ' A failed save is reported as a row error; the key map always echoes the incoming
        ' project key.
        Dim newKey As Long = updateProjectShared(project, columns)
        If newKey < 0 Then
            appendError(newKey, "row", projectKey, "updateProjectSingle")
            response("hasRowErrors") = True
        End If

        keyMapItems.Add(createMapItem(projectKey, projectKey))

        response("keyMap") = keyMapItems.ToArray

        setEndTime()

        Return response

    End Function


#End Region

    ''' <summary>
    ''' Decides whether checkDate is a work day for the project's office, with a blank OfficeKey
    ''' treated as office 0.
    ''' </summary>
    Private Function validProjectDate(ByVal project As ASObject, ByVal checkDate As Date) As Boolean
        Dim officeKey As Long = OverrideBlank(project("OfficeKey"), 0)
        Dim officeDayMgr As DayMgr

        ' The first project checked for an office builds and caches that office's DayMgr, so its
        ' work-day flags govern later checks for the same office.
        If blockoutDaysByOfficeKey(officeKey.ToString) Is Nothing Then
            'Create the day mgr
            Dim isWorkDay(7) As Boolean
            ' The array has eight slots: slot 0 is always True, and slots 1 to 7 hold Sunday to
            ' Saturday.
            isWorkDay(0) = True
            isWorkDay(1) = DBBool(project("WorkSun"))
            isWorkDay(2) = DBBool(project("WorkMon"))
            isWorkDay(3) = DBBool(project("WorkTue"))
            isWorkDay(4) = DBBool(project("WorkWed"))
            isWorkDay(5) = DBBool(project("WorkThur"))
            isWorkDay(6) = DBBool(project("WorkFri"))
            isWorkDay(7) = DBBool(project("WorkSat"))

            'Check Monday through Friday if all workdays are unchecked
            If OverrideBlank(project("WorkSun"), 0) + OverrideBlank(project("WorkMon"), 0) + OverrideBlank(project("WorkTue"), 0) + OverrideBlank(project("WorkWed"), 0) + OverrideBlank(project("WorkThur"), 0) + OverrideBlank(project("WorkFri"), 0) + OverrideBlank(project("WorkSat"), 0) = 0 Then
                ' If all seven flags sum to 0, Monday to Friday (slots 2 to 6) become work days
                ' and the weekend stays off.
                isWorkDay(2) = True
                isWorkDay(3) = True
                isWorkDay(4) = True
                isWorkDay(5) = True
                isWorkDay(6) = True
            End If

            officeDayMgr = New DayMgr
            With officeDayMgr
                ' Idle days for the company and office are loaded first, then the weekly work-day
                ' pattern is applied.
                .LoadIdleDays(companyKey, True, officeKey)
                .LoadProjectWorkDays(isWorkDay)
            End With
            blockoutDaysByOfficeKey(officeKey.ToString) = officeDayMgr
        End If

        officeDayMgr = CType(blockoutDaysByOfficeKey(officeKey.ToString), DayMgr)

        ' A missing manager lets every date pass as valid.
        If (Not officeDayMgr Is Nothing) Then
            Return officeDayMgr.IsWorkDay(checkDate, True, True) 'We don't validate against the top and bottom offices here
        Else
            Return True
        End If
    End Function


End Class

End Namespace
