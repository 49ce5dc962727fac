' Serves review-round requests that arrive as ASObject maps and answers through the inherited
' response helpers, reading and writing rounds, their approval steps and their files in the
' database. Each public method first calls initRequest and returns the bare response when it
' fails, then reads its inputs from parms and fills data or response before setResponse.
' createRound and sameAsLastRound save a round through updateData and then clear approval on the
' linked deliverable. getData and getDataFromDB share the sptReviewRoundGet result sets and
' convert step and approver times to local time. loadStep, getExistingDeliverables and
' loadTimeZones feed the step editor, the file-conflict check and the time zone picker.
Imports System.IO
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework

Namespace WJAPP.Modules.Projects
    Partial Public Class Round
        Inherits TransactionEntryBase

        ''' <summary>
        ''' Round status codes; getData treats any status of 1 or less, including a missing status
        ''' which defaults to 1, as a round whose files still sit in the project folder.
        ''' </summary>
        Public Const ROUND_STATUS_NEW As Integer = 1
        Public Const ROUND_STATUS_SUBMITTED As Integer = 2
        Public Const ROUND_STATUS_RESUBMIT As Integer = 3
        Public Const ROUND_STATUS_CANCELLED As Integer = 4
        Public Const ROUND_STATUS_COMPLETE As Integer = 5

        ''' <summary>
        ''' Instance session; getDataFromDB declares its own local DBSession under the same name, so
        ''' that method uses the local one.
        ''' </summary>
        Private s As New DBSession
        ''' <summary>
        ''' Saves the request through updateData, then copies the returned key into the request
        ''' parameters as ReviewRoundKey, so later reads of those parameters see the new round; the
        ''' key itself is returned.
        ''' </summary>
        Private Function loadRoundDefaults(request As ASObject) As ASObject

            Dim updateResponse As ASObject = updateData(request)
            request("parameters").Add("ReviewRoundKey", updateResponse("key"))

            Return updateResponse("key")
        End Function



        ''' <summary>
        ''' Forwards to the shared Deliverables routine with this request's company and logged-in
        ''' user; isDeleted is False unless given.
        ''' </summary>
        Private Sub deliverableUpdatedRTN(ByVal reviewdeliverableKey As Long, Optional isDeleted As Boolean = False)
            Deliverables.deliverableUpdatedRTN(companyKey, loggedUserKey, reviewdeliverableKey, isDeleted)
        End Sub
        ''' <summary>
        ''' Saves a new round with defaulted review options, puts the new key in response as
        ''' ReviewRoundKey, and reopens approval on the linked deliverable when the save gave a key.
        ''' </summary>
        Public Function createRound(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If
            ' The request value wins, then the stored preference, then 0; for example a blank
            ' request value with a preference of 2 gives 2, and both blank gives 0.
            Dim reviewStepOptions As Object = OverrideBlank(request("parameters")("ReviewStepOptions"), OverrideBlank(getPreference("ReviewStepOptions"), 0))
            request("parameters")("InternalReview") = OverrideBlank(request("parameters")("InternalReview"), 1)
            request("parameters")("ClientReview") = OverrideBlank(request("parameters")("ClientReview"), 1)
            request("parameters")("ReviewStepOptions") = reviewStepOptions
            ' The parameter map is nested under its own "rounds" entry, the same shape
            ' sameAsLastRound builds, so the defaults set above travel with the data handed to
            ' updateData.
            request("parameters")("rounds") = request("parameters")
            Dim updateResponse As ASObject = updateData(request)
            response("ReviewRoundKey") = updateResponse("key")
            ' A key of 0 or less leaves tReviewDeliverable untouched; only a saved round clears
            ' the deliverable's approval so it must be approved again.
            If updateResponse("key") > 0 Then
                Dim reviewDeliverableKey As Long = OverrideBlank(parms("ReviewDeliverableKey"), 0)
                If reviewDeliverableKey > 0 Then
                    Dim strSql As String = ""
                    ' Clears all three approval fields together for one deliverable, so no
                    ' approval date remains on an unapproved row.
                    strSql = "Update tReviewDeliverable Set Approved = 0, ApprovedDate = null, ApprovedWithChanges = 0 where ReviewDeliverableKey = " + reviewDeliverableKey.ToString
                    db.ExecNonQuery(CommandType.Text, strSql)
                End If
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves a round with WorkflowType forced to 1 and none of createRound's defaults, then
        ''' refreshes the deliverable label and reopens approval the same way as createRound.
        ''' </summary>
        Public Function sameAsLastRound(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If
            request("parameters")("WorkflowType") = 1
            request("parameters")("rounds") = request("parameters")
            Dim updateResponse As ASObject = updateData(request)
            response("ReviewRoundKey") = updateResponse("key")
            ' Runs before the key check, so the label is refreshed even when updateData returned
            ' no key.
            updateLabel(parms("ReviewDeliverableKey"))
            If updateResponse("key") > 0 Then
                Dim reviewDeliverableKey As Long = OverrideBlank(parms("ReviewDeliverableKey"), 0)
                If reviewDeliverableKey > 0 Then
                    Dim strSql As String = ""
                    strSql = "Update tReviewDeliverable Set Approved = 0, ApprovedDate = null, ApprovedWithChanges = 0 where ReviewDeliverableKey = " + reviewDeliverableKey.ToString
                    db.ExecNonQuery(CommandType.Text, strSql)
                End If
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Loads one round with its steps, the approvers and notify users of each step, the project
        ''' folder and thumbnail URLs for its files, after an access check on the round key.
        ''' </summary>
        Public Overrides Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, True) Then
                Return response
            End If

            Dim reviewRoundKey As Long = OverrideBlank(parms("ReviewRoundKey"), 0)
            Dim steps As ArrayList = New ArrayList
            Dim res As ASObject = New ASObject

            ' Runs before any data is loaded, so a denied user gets no part of the round.
            If Not checkAccess("tReviewRound", reviewRoundKey) Then
                Return setResponseAccessDenied()
            End If

            packageSetup(data, "", "useActivities,editActivities,viewOtherActivities,editOtherActivities,fileAccess", "SendNotifyWhenSent,UseNewFileType,UseExistingFileType,UseUrlFileType,UseVimeoFileType,UseYouTubeFileType")

            WebDAVUtils.initWebdav(companyKey, userKey, data)

            db.RemoveParameters()
            db.AddParameter("@ReviewRoundKey", reviewRoundKey)
            ' The procedure's five tables are read by position: 0 round, 1 steps, 2 approvers, 3
            ' notify users, 4 files; the indexes below depend on that order.
            Dim ds As DataSet = db.ExecuteDataset("sptReviewRoundGet")

            Dim rv As DataView = ds.Tables(0).DefaultView
            Dim stepView As DataView = ds.Tables(1).DefaultView
            Dim approvalView As DataView = ds.Tables(2).DefaultView
            Dim notifyView As DataView = ds.Tables(3).DefaultView

            ' The two RowFilters are reset for every step, so the ToTable calls below hold only
            ' that step's approvers and notify users.
            For Each dr As DataRow In stepView.Table.Rows
                Dim approvalStepKey As Integer = dr("ApprovalStepKey")
                approvalView.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
                notifyView.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
                ' A step without its own zone takes the requesting user's zone; SameTimeZone is
                ' only ever cleared here, to 0 when the zones differ.
                dr("TimeZoneIndex") = OverrideNull(dr("TimeZoneIndex"), timeZoneIndex)
                If dr("TimeZoneIndex") <> timeZoneIndex Then
                    dr("SameTimeZone") = 0
                End If
                If IsDate(OverrideNull(dr("DueDate"))) Then
                    dr("DueDate") = ToLocalTime(dr("DueDate"), dr("TimeZoneIndex"))
                End If

                ' Edits through each DataRowView change the underlying rows, so the ToTable copies
                ' below carry the converted times; due dates and reminders use the step's zone,
                ' while DateCompleted uses the user's zone.
                For Each drv As DataRowView In approvalView
                    If OverrideBlank(drv("DateActivated")).Length > 0 Then
                        drv("DateActivated") = ToLocalTime(drv("DateActivated"), dr("TimeZoneIndex"))
                    End If
                    If OverrideBlank(drv("DueDate")).Length > 0 Then
                        ' OriginalDueDate and OriginalNextReminder receive the same converted
                        ' value as the fields they copy.
                        drv("OriginalDueDate") = ToLocalTime(drv("DueDate"), dr("TimeZoneIndex"))
                        drv("DueDate") = ToLocalTime(drv("DueDate"), dr("TimeZoneIndex"))
                    End If
                    If OverrideBlank(drv("DateCompleted")).Length > 0 Then
                        drv("DateCompleted") = ToLocalTime(drv("DateCompleted"), timeZoneIndex)
                    End If
                    If OverrideBlank(drv("NextReminder")).Length > 0 Then
                        drv("OriginalNextReminder") = ToLocalTime(drv("NextReminder"), dr("TimeZoneIndex"))
                        drv("NextReminder") = ToLocalTime(drv("NextReminder"), dr("TimeZoneIndex"))
                    End If
                Next

                Dim [step] As ASObject = New ASObject
                ' Step fields come from the row after the time conversions above.
                [step] = getASObjectFromDataRow(dr)
                [step].Add("ApprovalUsers", getArrayFromDataTable(approvalView.ToTable))
                [step].Add("NotifyUsers", getArrayFromDataTable(notifyView.ToTable))
                steps.Add([step])
            Next
            data.Add("round", ds.Tables(0))
            data.Add("steps", steps.ToArray)
            Try
                ' rv(0) needs the procedure to return a round row. A folder failure does not abort
                ' the call; it appends a -2 error, and res stays the empty ASObject created above.
                res = WebDAVUtils.getFolder(request, companyKey, userKey, OverrideNull(rv(0)("ProjectKey"), 0))
                data.Add("folder", res)
            Catch ex As Exception
                appendError("-2", "row", OverrideNull(rv(0)("ProjectKey"), 0), "deliverable")
            End Try
            Dim reviewDeliverableKey As Long = OverrideNull(rv(0)("ReviewDeliverableKey"), 0)
            Dim status As Integer = OverrideNull(rv(0)("Status"), 1)
            ds.Tables(4).Columns.Add("ThumbnailUrl")
            ds.Tables(4).Columns.Add("Ext")
            ' Splits each FilePath at its last slash, for example "art/v2/logo.png" gives path
            ' "art/v2" and name "logo.png", and "logo.png" gives an empty path.
            For x As Integer = 0 To ds.Tables(4).Rows.Count - 1
                Dim datarow As DataRow = ds.Tables(4).Rows.Item(x)
                Dim i As Integer = OverrideBlank(datarow("FilePath")).LastIndexOf("/")
                Dim path As String
                Dim fileName As String
                If i < 0 Then
                    path = ""
                    fileName = datarow("FilePath")
                Else
                    path = datarow("FilePath").substring(0, i)
                    fileName = datarow("FilePath").substring(i + 1)

                End If
                ' Rounds of status 1 or less take thumbnails from the project path in the folder
                ' settings. Later rounds take them from the review copy, "reviews" then
                ' deliverable key, round key and "source", for example deliverable 12 and round 40
                ' give a folder under 12/40/source/ followed by the file's own path.
                If status <= 1 Then

                    ' Any failure here, including a missing folder result, leaves ThumbnailUrl
                    ' empty for that file and moves on.
                    Try
                        datarow("ThumbnailUrl") = WebDAVUtils.getThumbnailURL(EndsWith(res("settings")("projectPath"), "/") + path, fileName, "96", userKey, companyKey, 0, "resource")
                    Catch e As Exception

                    End Try

                Else
                    datarow("ThumbnailUrl") = WebDAVUtils.getThumbnailURL(EndsWith("reviews", "/") & reviewDeliverableKey & "/" & reviewRoundKey & "/source/" & path, fileName, "96", userKey, companyKey, 0, "resource")
                End If

                ' Takes the text after the last dot, so "logo.final.png" gives "png" and "README"
                ' gives an empty Ext.
                datarow("Ext") = If(fileName.LastIndexOf(".") < 0, "", fileName.Substring(fileName.LastIndexOf(".") + 1))
            Next


            data.Add("files", ds.Tables(4))


            Return setResponse()
        End Function

        ''' <summary>
        ''' Fills data with the round, steps and files like getData, with no access check, folder or
        ''' thumbnails. The default zone comes from a session loaded for the current user, and
        ''' DateActivated, DateCompleted and SameTimeZone are left as stored.
        ''' </summary>
        Private Sub getDataFromDB(reviewRoundKey)
            Dim steps As ArrayList = New ArrayList
            Dim s As DBSession = New DBSession
            db.RemoveParameters()
            db.AddParameter("@ReviewRoundKey", reviewRoundKey)
            Dim ds As DataSet = db.ExecuteDataset("sptReviewRoundGet")
            Dim stepView As DataView = ds.Tables(1).DefaultView
            Dim approvalView As DataView = ds.Tables(2).DefaultView
            Dim notifyView As DataView = ds.Tables(3).DefaultView
            s.Load("user", userKey)
            For Each dr As DataRow In stepView.Table.Rows
                Dim approvalStepKey As Integer = dr("ApprovalStepKey")
                approvalView.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
                notifyView.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
                dr("TimeZoneIndex") = OverrideNull(dr("TimeZoneIndex"), s.TimeZoneIndex)
                If IsDate(OverrideNull(dr("DueDate"))) Then
                    dr("DueDate") = ToLocalTime(dr("DueDate"), dr("TimeZoneIndex"))
                End If

                For Each drv As DataRowView In approvalView
                    If OverrideBlank(drv("DueDate")).Length > 0 Then
                        drv("OriginalDueDate") = ToLocalTime(drv("DueDate"), dr("TimeZoneIndex"))
                        drv("DueDate") = ToLocalTime(drv("DueDate"), dr("TimeZoneIndex"))
                    End If
                    If OverrideBlank(drv("NextReminder")).Length > 0 Then
                        drv("OriginalNextReminder") = ToLocalTime(drv("NextReminder"), dr("TimeZoneIndex"))
                        drv("NextReminder") = ToLocalTime(drv("NextReminder"), dr("TimeZoneIndex"))
                    End If


                Next

                Dim [step] As ASObject = New ASObject
                [step] = getASObjectFromDataRow(dr)
                [step].Add("ApprovalUsers", getArrayFromDataTable(approvalView.ToTable))
                [step].Add("NotifyUsers", getArrayFromDataTable(notifyView.ToTable))
                steps.Add([step])
            Next
            data.Add("round", ds.Tables(0))
            data.Add("steps", steps.ToArray)
            data.Add("files", ds.Tables(4))
        End Sub

        ''' <summary>
        ''' Reports which of the given file names already exist as deliverables in a project by
        ''' loading the names into a temporary table that sptReviewRoundCheckForFiles then reads.
        ''' </summary>
        Public Function getExistingDeliverables(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If

            Try
                Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0)
                Dim fileList As Object = parms("FileList")
                Dim path As String = OverrideBlank(parms("Path"))

                ' The connection is kept open so the #FileList temporary table, which lives only
                ' as long as the connection's session, still exists when the procedure runs.
                db.AutoCloseConnection = False
                Dim sql As String = "CREATE TABLE #FileList (FilePath VARCHAR(255) NULL)"
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, sql)
                If fileList IsNot Nothing Then
                    ' Each name is prefixed with Path when one is given; Path "art" and Name
                    ' "logo.png" give "art/logo.png". A null FileList leaves the table empty.
                    For x = 0 To fileList.Length - 1
                        Dim item As ASObject
                        item = fileList(x)
                        Dim newPath As String
                        If path <> "" Then
                            newPath = path + "/" + item("Name")
                        Else
                            newPath = item("Name")
                        End If
                        sql = "INSERT #FileList (FilePath) VALUES (@FilePath)"
                        db.RemoveParameters()
                        db.AddParameter("@FilePath", newPath)
                        db.ExecNonQuery(CommandType.Text, sql)

                    Next
                End If

                db.RemoveParameters()
                ' @FilePath goes in empty; the file names reach the procedure through #FileList
                ' instead.
                db.AddParameter("@FilePath", "")
                db.AddParameter("@ProjectKey", projectKey)
                Dim ds As DataSet = db.ExecuteDataset("sptReviewRoundCheckForFiles")

                ' The table is added only when the call returned data without errors; otherwise
                ' the response has no existingDeliverables entry.
                If db.Populated Then
                    If db.ErrorCount = 0 Then
                        addTable(ds.Tables(0), "existingDeliverables")
                    End If
                End If
            Catch e As Exception
                ' Any exception becomes a row error, and the response is still returned.
                appendError(e.Message, "row")
            End Try

            Return setResponse()
        End Function
        ''' <summary>
        ''' A stepKey of 0 or blank builds an unsaved template step. Any other key loads that step
        ''' and its notify users. Both paths also return the round.
        ''' </summary>
        Public Function loadStep(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If

            Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0)

            If OverrideBlank(parms("stepKey"), 0) = 0 Then
                db.RemoveParameters()
                ' WHERE 1 = 2 returns no rows but still gives the columns of tApprovalStep plus
                ' the two description columns, so a blank row of the right shape can be added.
                Dim ds As DataSet = db.ExecuteDataset(CommandType.Text, "SELECT *, TimeZoneDescription = '', ReminderDescription = '' FROM tApprovalStep WHERE 1 = 2")
                ' Rows.Add(0) sets only the first column to 0; the defaults below fill in the
                ' rest.
                ds.Tables(0).Rows.Add(0)
                ds.Tables(0).Rows(0)("EnableRouting") = 0
                ds.Tables(0).Rows(0)("ReminderType") = 0
                ds.Tables(0).Rows(0)("ReminderDescription") = "Daily"
                ds.Tables(0).Rows(0)("TimeZoneIndex") = 35
                ds.Tables(0).Rows(0)("TimeZoneDescription") = "(GMT-05:00) Eastern Time (US & Canada)"
                ds.Tables(0).Rows(0)("EntityKey") = parms("reviewRoundKey")
                addTable(ds.Tables(0), "step")
                ' Default notifiers are looked up only when the project is known.
                If projectKey > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("ProjectKey", parms("projectKey"))
                    addTable(db.ExecuteDataTable("sptAssignmentGetDefaultNotifiers"), "notify")
                End If
            Else
                db.RemoveParameters()
                db.AddParameter("ApprovalStepKey", parms("stepKey"))
                Dim st As DataTable = db.ExecuteDataTable("sptApprovalStepGet")
                Dim oTZ As New TimeZoneUtil
                ' Rows(0) needs the procedure to return a row for the key; a missing zone falls
                ' back to the same index the template step uses.
                Dim tzi As Integer = OverrideNull(st.Rows(0)("TimeZoneIndex"), 35)
                st.Rows(0)("TimeZoneDescription") = oTZ.TimeZoneName(tzi)
                ' The step's due date is converted with the step's own zone, not the user's.
                TableToLocalTime(st, "DueDate", tzi)
                addTable(st, "step")
                db.RemoveParameters()
                db.AddParameter("ApprovalStepKey", parms("stepKey"))
                addTable(db.ExecuteDataTable("sptApprovalStepNotifyUserGetList"), "notify")
            End If
            db.RemoveParameters()
            db.AddParameter("ReviewRoundKey", parms("reviewRoundKey"))
            addTable(db.ExecuteDataTable("sptReviewRoundGet"), "round")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Gets the zone list from Desktop.loadTimeZones and turns its rows into a lookup list
        ''' built from the standardName and index fields, stored as data("TimeZones").
        ''' </summary>
        Public Function loadTimeZones(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If

            Dim res As ASObject
            Dim o As Desktop = New Desktop()
            res = o.loadTimeZones(request)
            Dim ds As Array = res("data")("TimeZones")("rows")

            data("TimeZones") = LookupUtils.packageLookupList(ds, "standardName", "index")

            Return setResponse()
        End Function
    End Class
End Namespace
