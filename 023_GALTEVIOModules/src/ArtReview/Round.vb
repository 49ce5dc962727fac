' Serves review-round requests for deliverables. It loads a round with its approval steps,
' approvers, notifiers and files, and saves rounds, steps, user lists and file lists. It also
' moves a round through its workflow: send, unpause, cancel, approve, reject, skip a user and
' reactivate. Request entry points call initRequest first, which supplies the shared parms,
' response, data, db, userKey and companyKey, and they finish with setResponse. During a save,
' response("key") carries the round key from updateRound or the copy procedure into insertLine,
' updateLine, updateFile and the final reload in getDataFromDB. The file also holds two validation
' routines for journal-entry import rows.
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Mail
Imports System.Data
Imports System.Data.SqlTypes
Imports com.TheSilentGroup.Fluorine
Imports System.ComponentModel
Imports GALTEVIO.Api
Imports GALTEVIO.Framework
Imports WebServices = System.Web.Services
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace ArtReview
    ''' <summary>
    ''' Request handler for review rounds. Its state comes from TransactionEntryBase, and the db
    ''' session is shared by all of its methods. Many methods set db parameters and then run a
    ''' procedure, so each sequence starts with db.RemoveParameters to avoid carrying over arguments
    ''' from the previous call.
    ''' </summary>
    Public Class Round
        Inherits TransactionEntryBase

        ''' <summary>
        ''' Entity name sent with approval-step procedures and with approval-process calls so that
        ''' steps attach to rounds. Some calls pass the literal "tReviewRound" instead, so this
        ''' value and those literals must stay identical.
        ''' </summary>
        Public Entity As String = "tReviewRound"

        ''' <summary>
        ''' Returns one of two shapes. A positive ReviewRoundKey loads the saved round through
        ''' getDataFromDB. Otherwise it reports deliverables that already hold the requested files,
        ''' together with either a named deliverable and its file copies or the deliverable table
        ''' from the check procedure. An exception becomes a row error, and a response is still
        ''' built.
        ''' </summary>
        Public Overrides Function getData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Try
                ' The three keys are read with a fallback of 0, so a missing parameter chooses the
                ' "not an existing round or deliverable" branches below.
                Dim reviewRoundKey As Long = OverrideBlank(parms("ReviewRoundKey"), 0, "")
                Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")
                Dim reviewDeliverableKey As Long = OverrideBlank(parms("ReviewDeliverableKey"), 0, "")

                Dim filePath As String = OverrideBlank(parms("filePath"))
                Dim fileName As String = OverrideBlank(parms("fileName"))
                Dim fileList = parms("fileList")

                ' SQL Server drops a local temp table such as #FileList when its session ends.
                ' Keeping the connection open lets the table built here survive until
                ' sptReviewRoundCheckForFiles reads it further down.
                db.AutoCloseConnection = False
                Dim sql As String = "CREATE TABLE #FileList (FilePath VARCHAR(255) NULL)"
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, sql, True)
                ' With no fileList, #FileList stays empty. It is still created, so the check
                ' procedure can always reference it.
                If Not (fileList Is Nothing) Then
                    For f As Object = 0 To fileList.Length - 1
                        Dim dict As ASObject = fileList(f)
                        Dim f2 As String = ""
                        ' When a folder is given, each name is prefixed with it and a slash. For
                        ' example, filePath "Jobs/Art" and Name "logo.png" store
                        ' "Jobs/Art/logo.png". Single quotes are doubled so that the value stays
                        ' inside the SQL literal.
                        If filePath <> "" Then
                            f2 = filePath + "/" + dict("Name")
                        Else
                            f2 = dict("Name")
                        End If
                        sql = "INSERT #FileList (FilePath) VALUES ('" + Replace(f2, "'", "''") + "')"
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, sql, True)
                    Next
                End If

                ' The saved-round path ignores the #FileList contents and fills data with round,
                ' steps and files.
                If reviewRoundKey > 0 Then
                    getDataFromDB(reviewRoundKey)
                Else
                    'this is an existing deliverable from within an open project or folder
                    db.RemoveParameters()
                    ' Here the folder and file name are joined with no separator, unlike the
                    ' #FileList rows above. Any separator must therefore already end filePath.
                    db.AddParameter("@FilePath", filePath + fileName)
                    db.AddParameter("@ProjectKey", projectKey)
                    Dim ds As DataSet = db.ExecuteDataset("sptReviewRoundCheckForFiles")
                    ' existingDeliverables is added only when the procedure returned data and the
                    ' session logged no errors.
                    If db.Populated Then
                        If db.ErrorCount = 0 Then
                            addTable(ds.Tables(0), "existingDeliverables")
                        End If
                    End If

                    ' A known deliverable is read from its own procedures, giving its details and
                    ' the file copies from its rounds. Without one, the second table of the check
                    ' result stands in as "deliverable". If that table is absent, the exception is
                    ' caught below and reported as a row error.
                    If reviewDeliverableKey > 0 Then
                        db.RemoveParameters()
                        db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
                        addTable(db.ExecuteDataTable("sptReviewDeliverableGet"), "deliverable")
                        db.RemoveParameters()
                        db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
                        addTable(db.ExecuteDataTable("sptReviewRoundFileGetCopies"), "files")
                    Else
                        addTable(ds.Tables(1), "deliverable")
                    End If
                End If

            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' sptReviewRoundGet returns five tables, used here as follows: 0 is the round header, 1
        ''' the steps, 2 the step approvers, 3 the step notifiers and 4 the round files. For each
        ''' step, the approver and notifier views are filtered to that step, their dates are moved
        ''' into the user's local time, and the step is sent back with its user arrays attached.
        ''' </summary>
        Private Sub getDataFromDB(reviewRoundKey As Object)
            Dim stepRows As New ArrayList
            Dim fn As New DBSession
            db.RemoveParameters()
            db.AddParameter("@ReviewRoundKey", reviewRoundKey)
            Dim ds As DataSet = db.ExecuteDataset("sptReviewRoundGet")

            Dim dv As DataView = ds.Tables(1).DefaultView
            Dim approvalUsersDV As DataView = ds.Tables(2).DefaultView
            Dim notifyUsersDV As DataView = ds.Tables(3).DefaultView
            ' The current user's session supplies the time zone for approver dates and the
            ' fallback zone for steps that have none.
            fn.Load("user", userKey)

            'Loop through each row and get the approvers and the notifiers
            For Each dr As DataRow In dv.Table.Rows
                Dim approvalStepKey As Integer = dr("ApprovalStepKey")
                ' Both views are refiltered for each step. ToTable below copies only the rows that
                ' pass the current filter, so each step receives just its own users.
                approvalUsersDV.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
                notifyUsersDV.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
                ' A step date is shifted by the step's own zone, which falls back to the user's
                ' zone. Approver dates use the user's zone. updateLine reverses the step
                ' conversion with the same TimeZoneIndex.
                dr("TimeZoneIndex") = OverrideNull(dr("TimeZoneIndex"), fn.TimeZoneIndex)
                If IsDate(OverrideNull(dr("DueDate"))) Then
                    dr("DueDate") = ToLocalTime(CDate(dr("DueDate")), CInt(dr("TimeZoneIndex")))
                End If

                ' Get list of all users in steps
                For Each drv As DataRowView In approvalUsersDV
                    ' Edits made through a DataRowView write into the underlying table, so the
                    ' converted values reach the arrays built from ToTable. The Original* copies
                    ' go back to the client, and updateLine compares against them to detect
                    ' changed dates.
                    If OverrideBlank(drv.Item("DueDate")).Length > 0 Then
                        'This conversion is from GMT to local
                        drv.Item("DueDate") = ToLocalTime(CDate(drv.Item("DueDate")), fn.TimeZoneIndex)
                        drv.Item("OriginalDueDate") = ToLocalTime(CDate(drv.Item("DueDate")), fn.TimeZoneIndex)
                    End If
                    If OverrideBlank(drv.Item("NextReminder")).Length > 0 Then
                        drv.Item("OriginalNextReminder") = ToLocalTime(CDate(drv.Item("NextReminder")), fn.TimeZoneIndex)
                        drv.Item("NextReminder") = ToLocalTime(CDate(drv.Item("NextReminder")), fn.TimeZoneIndex)
                    End If
                Next

                ' The row object created here is replaced at once by the converted step row, and
                ' the two user arrays are then attached to it.
                Dim row As New ASObject
                row = getASObjectFromDataRow(dr)
                row.Add("ApprovalUsers", getArrayFromDataTable(approvalUsersDV.ToTable()))
                row.Add("NotifyUsers", getArrayFromDataTable(notifyUsersDV.ToTable()))
                stepRows.Add(row)
            Next

            ' The header table goes to the client as a table, while the steps go as an array of
            ' objects.
            data.Add("round", ds.Tables(0))
            data.Add("steps", stepRows.ToArray())
            ' Files are returned only when a round header exists. Each file is stamped with the
            ' round's FolderID, and the list is wrapped in an object under "rows".
            If ds.Tables(0).Rows.Count > 0 Then
                Dim folderID As String = OverrideNull(ds.Tables(0).Rows(0).Item("FolderID"))
                Dim files As Array = getArrayFromDataTable(ds.Tables(4))
                For Each f As ASObject In files
                    f("RoundFolderID") = folderID
                Next
                Dim filesObj As New ASObject
                data.Add("files", filesObj)
                filesObj("rows") = files
            End If
        End Sub

        ''' <summary>
        ''' Saves a round and then reloads it into the response. There are three paths. A negative
        ''' deliverable key first creates the deliverable. A new round with WorkflowType 1 is
        ''' produced by copying the last round. Any other case goes through updateRound, after which
        ''' a new round receives steps built from company preferences and an existing round receives
        ''' the client's step edits.
        ''' </summary>
        Public Overloads Overrides Function updateData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim fn As New Functions
            Dim udb As New DBSession
            udb.Load("user", userKey)

            Dim roundItem As ASObject = parms("rounds")
            Dim stat As Object = New Object
            Dim line As New ASObject

            ' A negative deliverable key marks a deliverable not yet saved. After the insert, the
            ' procedure's return value replaces the key in roundItem, so every later call in this
            ' request uses the real key.
            If OverrideBlank(roundItem("ReviewDeliverableKey"), 0, "") < 0 Then
                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, 16, OverrideBlank(roundItem("ReviewDeliverableKey"), 0, ""))
                db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                db.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(roundItem("ProjectKey"), 0))
                db.AddParameter("@OwnerUserKey", SqlDbType.Int, 16, DBValue(roundItem("OwnerUserKey"), 0))
                db.AddParameter("@DeliverableName", SqlDbType.Text, 2147483647, DBValue(roundItem("DeliverableName")))
                db.AddParameter("@Description", SqlDbType.Text, 2147483647, DBValue(roundItem("Description")))
                db.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, DBValue(roundItem("DueDate")))
                db.AddParameter("@Approved", SqlDbType.TinyInt, 16, 0)
                db.AddParameter("@ApprovedDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
                db.ExecNonQuery("sptReviewDeliverableUpdate")
                roundItem("ReviewDeliverableKey") = db.ReturnValue

                fn.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(roundItem("ReviewDeliverableKey"), 0, ""), "Project Deliverable Added", OverrideBlank(roundItem("ProjectKey"), 0, ""), "Deliverable " & roundItem("DeliverableName") & " was added to the project", OverrideBlank(roundItem("ProjectNumber"), ""), "")
            End If

            Try
                db.RemoveParameters()
                ' The key falls back to -1 here, so a blank or missing key counts as a new round.
                ' Both conditions must hold for the copy path.
                If (OverrideBlank(roundItem("ReviewRoundKey"), -1, "") < 0) And (OverrideBlank(roundItem("WorkflowType"), 0, "") = 1) Then
                    db.RemoveParameters()
                    db.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, 16, OverrideBlank(roundItem("ReviewDeliverableKey"), 0, ""))
                    ' IncludeFileFromLastRound tells the copy procedure whether to bring over
                    ' files. Its return value becomes the new round key that the rest of the
                    ' request uses.
                    db.AddParameter("@CopyFiles", OverrideBlank(roundItem("IncludeFileFromLastRound"), 0, ""))
                    db.ExecNonQuery("sptReviewRoundCopy")
                    response("key") = db.ReturnValue
                    fn.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(roundItem("ReviewDeliverableKey"), 0, ""), "Deliverable Round Added", OverrideBlank(roundItem("ProjectKey"), 0, ""), "A new round was added on Deliverable " & roundItem("DeliverableName"), OverrideBlank(roundItem("ProjectNumber"), ""), "")

                    'CP-689: Save the files to the review round copy
                    'Need to save copied files to the copied round
                    If Not parms("files") Is Nothing Then
                        ' The client array is copied into an ArrayList, and updateFile then
                        ' replaces the copied round's file rows with this list.
                        Dim files As ArrayList = New ArrayList
                        Dim length As Integer = parms("files").length - 1

                        For f As Integer = 0 To length
                            files.Add(parms("files")(f))
                        Next

                        updateFile(files, OverrideBlank(response("key"), 0, ""))
                    End If
                Else
                    ' updateRound puts the saved round's key into response("key"). From here on,
                    ' that key is the EntityKey for inserted steps, the round for updateFile, and
                    ' the round reloaded at the end.
                    updateRound(roundItem)

                    If Not errorsExist() Then
                        ' This branch is taken again on the pre-save key. A blank or negative
                        ' value means the round was just created, so its steps come from company
                        ' preferences and not from parms("steps").
                        If OverrideBlank(roundItem("ReviewRoundKey"), -1, "") < 0 Then ' Entered via the Project Summary page. All step already routed
                            Dim preferenceRow As DataRow = fn.GetPreferenceRow(companyKey)
                            'Check to see if review modes are true. Adding a new round will add preferences as per settings
                            If OverrideBlank(roundItem("InternalReview"), 0, "") > 0 Then
                                If OverrideNull(preferenceRow("InternalReviewEnableRouting"), 0) = 1 Then
                                    ' The same line object is reused for the client step. That
                                    ' step overwrites all fourteen keys set here, so no
                                    ' internal-step value carries over. Neither step sets
                                    ' ApprovalUsers or NotifyUsers.
                                    line("ReviewRoundKey") = response("key")
                                    line("Subject") = "Internal Review"
                                    line("Instructions") = OverrideNull(preferenceRow("InternalReviewInstructions"))
                                    line("EnableRouting") = OverrideNull(preferenceRow("InternalReviewEnableRouting"), 0)
                                    line("AllApprove") = OverrideNull(preferenceRow("InternalReviewAllApprove"), 0)
                                    line("DaysToApprove") = OverrideNull(preferenceRow("InternalReviewDaysToApprove"), 3)
                                    line("LoginRequired") = OverrideNull(preferenceRow("InternalReviewLoginRequired"), 0)
                                    line("SendReminder") = OverrideNull(preferenceRow("InternalReviewSendReminder"), 0)
                                    line("Pause") = OverrideNull(preferenceRow("InternalReviewPause"), 0)
                                    line("Internal") = 1
                                    line("ReminderType") = OverrideNull(preferenceRow("InternalReviewReminderType"), 0)
                                    line("ReminderInterval") = OverrideNull(preferenceRow("InternalReviewReminderInterval"), 2)
                                    line("DueDate") = DBNull.Value
                                    line("TimeZoneIndex") = OverrideNull(preferenceRow("TimeZoneIndex"), udb.TimeZoneIndex)

                                Else
                                    ' The computed date is stored as text and passed unchanged by
                                    ' insertLine, which applies no time-zone conversion.
                                    Dim dueDate As DateTime = GALTEVIO.Framework.Common.ApprovalProcessV2.getReviewStepUserDueDate(0, companyKey, userKey, "", OverrideBlank(roundItem("ProjectKey"), 0, ""), 0, False, CInt(OverrideBlank(preferenceRow("InternalReviewDaysToApprove"), 0, "")), "tReviewRound")
                                    line("ReviewRoundKey") = response("key")
                                    line("Subject") = "Internal Review"
                                    line("Instructions") = OverrideNull(preferenceRow("InternalReviewInstructions"))
                                    line("EnableRouting") = OverrideNull(preferenceRow("InternalReviewEnableRouting"), 0)
                                    line("AllApprove") = OverrideNull(preferenceRow("InternalReviewAllApprove"), 0)
                                    line("DaysToApprove") = OverrideNull(preferenceRow("InternalReviewDaysToApprove"), 3)
                                    line("LoginRequired") = OverrideNull(preferenceRow("InternalReviewLoginRequired"), 0)
                                    line("SendReminder") = OverrideNull(preferenceRow("InternalReviewSendReminder"), 0)
                                    line("Pause") = OverrideNull(preferenceRow("InternalReviewPause"), 0)
                                    line("Internal") = 1
                                    line("ReminderType") = OverrideNull(preferenceRow("InternalReviewReminderType"), 0)
                                    line("ReminderInterval") = OverrideNull(preferenceRow("InternalReviewReminderInterval"), 2)
                                    line("DueDate") = dueDate.ToString()
                                    line("TimeZoneIndex") = OverrideNull(preferenceRow("TimeZoneIndex"), udb.TimeZoneIndex)
                                End If

                                insertLine(line)
                            End If
                            ' A client step always has Pause and Internal set to 0, whatever the
                            ' preferences say.
                            If OverrideNull(roundItem("ClientReview"), 0) > 0 Then
                                If OverrideNull(preferenceRow("ClientReviewEnableRouting"), 0) = 1 Then
                                    line("ReviewRoundKey") = response("key")
                                    line("Subject") = "Client Review"
                                    line("Instructions") = OverrideNull(preferenceRow("ClientReviewInstructions"))
                                    line("EnableRouting") = OverrideNull(preferenceRow("ClientReviewEnableRouting"), 0)
                                    line("AllApprove") = OverrideNull(preferenceRow("ClientReviewAllApprove"), 0)
                                    line("DaysToApprove") = OverrideNull(preferenceRow("ClientReviewDaysToApprove"), 3)
                                    line("LoginRequired") = OverrideNull(preferenceRow("ClientReviewLoginRequired"), 0)
                                    line("SendReminder") = OverrideNull(preferenceRow("ClientReviewSendReminder"), 0)
                                    line("Pause") = 0
                                    line("Internal") = 0
                                    line("ReminderType") = OverrideNull(preferenceRow("ClientReviewReminderType"), 0)
                                    line("ReminderInterval") = OverrideNull(preferenceRow("ClientReviewReminderInterval"), 2)
                                    line("DueDate") = DBNull.Value
                                    line("TimeZoneIndex") = OverrideNull(preferenceRow("TimeZoneIndex"), udb.TimeZoneIndex)
                                Else
                                    Dim dueDate As DateTime = GALTEVIO.Framework.Common.ApprovalProcessV2.getReviewStepUserDueDate(0, companyKey, userKey, "", OverrideBlank(roundItem("ProjectKey"), 0, ""), 0, False, CInt(OverrideBlank(preferenceRow("ClientReviewDaysToApprove"), 0, "")), "tReviewRound")
                                    line("ReviewRoundKey") = response("key")
                                    line("Subject") = "Client Review"
                                    line("Instructions") = OverrideNull(preferenceRow("ClientReviewInstructions"))
                                    line("EnableRouting") = OverrideNull(preferenceRow("ClientReviewEnableRouting"), 0)
                                    line("AllApprove") = OverrideNull(preferenceRow("ClientReviewAllApprove"), 0)
                                    line("DaysToApprove") = OverrideNull(preferenceRow("ClientReviewDaysToApprove"), 3)
                                    line("LoginRequired") = OverrideNull(preferenceRow("ClientReviewLoginRequired"), 0)
                                    line("SendReminder") = OverrideNull(preferenceRow("ClientReviewSendReminder"), 0)
                                    line("Pause") = 0
                                    line("Internal") = 0
                                    line("ReminderType") = OverrideNull(preferenceRow("ClientReviewReminderType"), 0)
                                    line("ReminderInterval") = OverrideNull(preferenceRow("ClientReviewReminderInterval"), 2)
                                    line("DueDate") = dueDate.ToString()
                                    line("TimeZoneIndex") = OverrideNull(preferenceRow("TimeZoneIndex"), udb.TimeZoneIndex)
                                End If
                                insertLine(line)
                            End If
                            ' After a new round is added, sptReviewRoundUpdateSequence runs for
                            ' its deliverable through updateLabel.
                            fn.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(roundItem("ReviewDeliverableKey"), 0, ""), "Deliverable Round Added", OverrideBlank(roundItem("ProjectKey"), 0, ""), "A new round was added to Deliverable " & roundItem("DeliverableName"), OverrideBlank(roundItem("ProjectNumber"), ""), "")
                            'If we add a round, ensure the label on the deliverable is updated
                            updateLabel(roundItem("ReviewDeliverableKey"))
                        Else
                            ' For a saved round, the client's step rows go through DataManager.
                            ' updateDM receives insertLine, updateLine and deleteLine as
                            ' delegates, and its key map is returned to the client. A key of 0
                            ' means updateRound just inserted the round, so new step rows are
                            ' first given that round key as their parent.
                            Dim dm As New DataManager(parms("steps"))
                            If OverrideBlank(roundItem("ReviewRoundKey"), 0, "") = 0 Then dm.setParentKey("ReviewRoundKey", 0, response("key"))
                            response("keyMap") = updateDM(dm, "steps", "ReviewRoundKey", AddressOf insertLine, AddressOf updateLine, AddressOf deleteLine)
                        End If
                        ' With Status 4, the value addStep rejects as a cancelled round, the file
                        ' list is left as stored.
                        If Not parms("files") Is Nothing Then
                            ' If the file data is present, then update the files. Entity key should be present if inserted
                            ' Don't copy the files again. If a copy is needed. Copy needs to be done from the copyRound Procedure
                            If roundItem("Status") <> 4 Then
                                updateFile(parms("files"), OverrideBlank(response("key"), 0, ""))
                            End If
                        End If
                    End If
                End If
                ' Every path that completes reloads the round, so the client receives the saved
                ' state, including the new keys and converted dates.
                getDataFromDB(response("key"))
            Catch ex As Exception
                appendError(ex.Message, "row")
                ' Only the concurrency error thrown in updateLine triggers a reload, so the client
                ' gets the current data along with the message. The match is on message text, so
                ' changing the wording in either place breaks it.
                If ex.Message.Contains("Review actions have occurred") Then getDataFromDB(response("key"))
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves one existing step and reconciles its approvers and notifiers with the client's
        ''' arrays. Users missing from the client are deleted, new ones are inserted, and the order
        ''' and dates of remaining approvers are updated. If a removed approver leaves an active,
        ''' unpaused step with nobody pending, the round is restarted through unPauseHandler.
        ''' </summary>
        Private Function updateLine(item As Object) As Long
            Dim approvalUsers As New ArrayList
            Dim notifyUsers As New ArrayList
            Dim approvalSQL As String = ""
            Dim dueDateSQL As String = ""
            Dim reminderSQL As String = ""
            Dim activeStepDeleted As Boolean = False
            ' The user keys are collected once, so the deletion pass below can test membership
            ' with Contains.
            Dim approvalArray As Array = CType(item("ApprovalUsers"), Array)
            For Each a As Object In approvalArray
                approvalUsers.Add(a("AssignedUserKey"))
            Next
            Dim notifyArray As Array = CType(item("NotifyUsers"), Array)
            For Each n As Object In notifyArray
                notifyUsers.Add(n("AssignedUserKey"))
            Next

            db.RemoveParameters()
            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")))
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            db.AddParameter("@Entity", SqlDbType.VarChar, 50, Entity)
            db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(response("key"), 0, ""))
            db.AddParameter("@Subject", SqlDbType.VarChar, 100, OverrideBlank(item("Subject")))
            db.AddParameter("@Action", SqlDbType.SmallInt, 16, 0)
            db.AddParameter("@Instructions", SqlDbType.VarChar, 4000, OverrideBlank(item("Instructions")))
            db.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(item("EnableRouting"), 0, ""))
            db.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(item("AllApprove"), 0, ""))
            db.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(item("DaysToApprove"), 0, ""))
            db.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank(item("Internal"), 0, ""))
            db.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(item("Pause"), 0, ""))
            db.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(item("LoginRequired"), 0, ""))
            db.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(item("SendReminder"), 0, ""))
            ' A missing DueDate is stored as null. Otherwise the date is converted from the step's
            ' zone to UTC, the reverse of the conversion getDataFromDB applies.
            If (IsNothing(item("DueDate"))) Then
                db.AddParameter("@DueDate", SqlDbType.DateTime, DBNull.Value)
            Else
                db.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(ToUTCTime(CDate(item("DueDate")), CInt(item("TimeZoneIndex")))))
            End If
            db.AddParameter("@ReminderType", SqlDbType.TinyInt, 16, DBValue(item("ReminderType")))
            db.AddParameter("@ReminderInterval", SqlDbType.Int, 16, DBValue(item("ReminderInterval")))
            db.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, DBValue(item("TimeZoneIndex")))
            db.ExecNonQuery("sptApprovalStepUpdate")
            ' Only a return of -1 is reported. Any other negative result from the step update
            ' passes silently.
            If db.ReturnValue < 0 Then
                If db.ReturnValue = -1 Then
                    appendError("This value could not be updated", "row")
                End If
            End If

            'GET A LIST OF THE USERS
            db.RemoveParameters()
            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")))
            Dim employeeDV As DataView = db.ExecuteDataView("sptApprovalStepUserGetList")
            If Not employeeDV Is Nothing Then
                ' A stored approver that the client dropped is deleted only when it is not the
                ' active user. If an active row exists for that user, the exception stops the
                ' whole save, and updateData then reloads the round so the client can retry on
                ' fresh data.
                For Each dr As DataRow In employeeDV.Table.Rows
                    If Not approvalUsers.Contains(dr("AssignedUserKey")) Then
                        approvalSQL = "SELECT * FROM tApprovalStepUser Where ApprovalStepKey = " & CLng(DBValue(item("ApprovalStepKey"))) & " And AssignedUserKey = " & CLng(dr("AssignedUserKey")) & " And ISNULL(ActiveUser,0) = 1"
                        Dim parentDR = db.ExecuteDataRow(CommandType.Text, approvalSQL)

                        If Not parentDR Is Nothing Then
                            If parentDR.Table.Rows.Count > 0 Then
                                Throw (New Exception("Review actions have occurred. The data needed to be refreshed before your action can be performed. Please try again."))
                            End If
                        End If

                        approvalSQL = "Delete tApprovalStepUser Where ApprovalStepKey = " & CLng(DBValue(item("ApprovalStepKey"))) & " And AssignedUserKey = " & CLng(dr("AssignedUserKey")) & " And ISNULL(ActiveUser,0) <> 1"
                        db.ExecNonQuery(CommandType.Text, approvalSQL, True)
                        ' The flag records that at least one approver was removed. It is checked
                        ' at the end to decide whether the step should be restarted.
                        activeStepDeleted = True
                    End If
                Next
            End If

            ' Without a stored list, every client approver is inserted as inactive, and a reminder
            ' is set after each successful insert.
            If employeeDV Is Nothing Then
                For Each approver In approvalArray
                    db.RemoveParameters()
                    db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")))
                    db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(approver("AssignedUserKey")))
                    db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(approver("DisplayOrder")))
                    db.AddParameter("@ActiveUser", SqlDbType.Int, 16, 0)
                    db.ExecNonQuery("sptApprovalStepUserInsert")
                    If db.ReturnValue < 0 Then
                        If db.ReturnValue = -1 Then
                            appendError("An error occurred adding the ApprovalStepUser User.", "row")
                        End If
                    Else
                        GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(item("ApprovalStepKey"), 0, "tReviewRound", 1)
                    End If
                Next
            Else
                'COMPARE ALL USERS OF STEPS AGAINST STEP USERS IN DB. IF USER EXISTS IN FLUORINE BUT NOT IN DB, ADD THE USER ELSE UPDATES THE USER
                For Each approver In approvalArray
                    Dim assignedUserKey As Long = CLng(approver("AssignedUserKey"))
                    ' The row filter narrows the stored list to this approver. A count of 0 means
                    ' the approver is new to the step, and a nonzero count means the approver is
                    ' an update.
                    employeeDV.RowFilter = "AssignedUserKey = " & assignedUserKey

                    If employeeDV.Count = 0 Then
                        db.RemoveParameters()
                        db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")))
                        db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(approver("AssignedUserKey")))
                        db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(approver("DisplayOrder")))
                        db.AddParameter("@ActiveUser", SqlDbType.Int, 16, 0)
                        db.ExecNonQuery("sptApprovalStepUserInsert")
                        If db.ReturnValue < 0 Then
                            If db.ReturnValue = -1 Then
                                appendError("An error occurred adding the ApprovalStepUser User.", "row")
                            End If
                        Else
                            GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(item("ApprovalStepKey"), 0, "tReviewRound", 1)
                        End If
                    Else

                        ' A date that differs from its Original* snapshot becomes an SQL fragment
                        ' with a leading comma. For example, a cleared due date gives
                        ' ",DueDate=NULL", and a changed one gives ",DueDate='<UTC date>'",
                        ' converted from the step's zone.
                        If OverrideBlank(approver("DueDate")) <> OverrideBlank(approver("OriginalDueDate")) Then
                            Dim sDueDate = ",DueDate="
                            Dim isNull = OverrideBlank(approver("DueDate")) = ""
                            Dim qClose = "NULL"
                            Dim start = "'"
                            Dim dueDateVal As Date
                            If Not isNull Then dueDateVal = ToUTCTime(CDate(approver("DueDate")), CInt(item("TimeZoneIndex")))
                            dueDateSQL = CType(sDueDate & IIf(isNull, qClose, start + dueDateVal.ToString() + "'"), String)
                        End If

                        ' NextReminder is converted with the server's local-to-UTC conversion, not
                        ' the step's TimeZoneIndex. Its fragment has the same comma-led shape as
                        ' the due-date fragment.
                        If OverrideBlank(approver("NextReminder")) <> OverrideBlank(approver("OriginalNextReminder")) Then
                            Dim sDueDate = ",NextReminder="
                            Dim isNull = OverrideBlank(approver("NextReminder")) = ""
                            Dim qClose = "NULL"
                            Dim start = "'"
                            Dim dueDateVal As Date
                            If Not isNull Then
                                dueDateVal = CDate(approver("NextReminder"))
                                dueDateVal = dueDateVal.ToUniversalTime()
                            End If
                            reminderSQL = CType(sDueDate & IIf(isNull, qClose, start + dueDateVal.ToString + "'"), String)
                        End If

                        Dim stepKey As Long = CLng(DBValue(item("ApprovalStepKey")))
                        ' When the display order changed, a single UPDATE sets it, and the
                        ' comma-led fragments follow naturally. Otherwise the first fragment's
                        ' commas are removed so that it can open the SET list. If both dates
                        ' changed, the reminder fragment keeps its comma as the separator.
                        If employeeDV(0)("DisplayOrder") <> approver("DisplayOrder") Then
                            Dim displayOrder As Long = CLng(approver("DisplayOrder"))
                            approvalSQL = "Update tApprovalStepUser Set DisplayOrder = " & displayOrder & dueDateSQL & reminderSQL & " Where ApprovalStepKey = " & stepKey & " And AssignedUserKey = " & assignedUserKey
                            db.ExecNonQuery(CommandType.Text, approvalSQL, True)
                        Else
                            If reminderSQL.Length > 0 And dueDateSQL.Length = 0 Then
                                approvalSQL = "Update tApprovalStepUser Set " & reminderSQL.Replace(",", "") & " Where ApprovalStepKey = " & stepKey & " And AssignedUserKey = " & assignedUserKey
                                db.ExecNonQuery(CommandType.Text, approvalSQL, True)
                            ElseIf reminderSQL.Length = 0 And dueDateSQL.Length > 0 Then
                                approvalSQL = "Update tApprovalStepUser Set " & dueDateSQL.Replace(",", "") & " Where ApprovalStepKey = " & stepKey & " And AssignedUserKey = " & assignedUserKey
                                db.ExecNonQuery(CommandType.Text, approvalSQL, True)
                            ElseIf reminderSQL.Length > 0 And dueDateSQL.Length > 0 Then
                                approvalSQL = "Update tApprovalStepUser Set " & dueDateSQL.Replace(",", "") & reminderSQL & " Where ApprovalStepKey = " & stepKey & " And AssignedUserKey = " & assignedUserKey
                                db.ExecNonQuery(CommandType.Text, approvalSQL, True)
                            End If

                        End If

                        ' A reminder is reset only when the due date was left alone. This call
                        ' takes the step key from the approver object rather than from the step.
                        If dueDateSQL.Length = 0 Then
                            GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(approver("ApprovalStepKey"), 0, "tReviewRound", 1)
                        End If
                        ' Both fragments are declared outside the loop. Clearing them here stops
                        ' one approver's date changes from being applied to the next approver.
                        dueDateSQL = ""
                        reminderSQL = ""
                    End If
                Next
            End If

            'Notify Users
            'CHECK TO SEE IF ANY OF THESE RECORDS NEED TO BE DELETED. NEXT CHECK TO SEE IF ANY NEED TO BE INSERTED INTO THE DB
            db.RemoveParameters()
            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")))
            ' Notifiers follow the same delete-then-insert reconciliation as approvers, but
            ' without the active-user guard. Any notifier the client dropped is deleted outright.
            Dim notifyDV As DataView = db.ExecuteDataView("sptApprovalStepNotifyUserGetList")
            If Not notifyDV Is Nothing Then
                For Each dr As DataRow In notifyDV.Table.Rows
                    If Not notifyUsers.Contains(dr("AssignedUserKey")) Then
                        approvalSQL = "Delete tApprovalStepNotify Where ApprovalStepKey = " & CLng(DBValue(item("ApprovalStepKey"))) & " And AssignedUserKey = " & CLng(dr("AssignedUserKey"))
                        db.ExecNonQuery(CommandType.Text, approvalSQL, True)
                    End If
                Next
            End If

            If notifyDV Is Nothing Then
                For Each notifier In notifyArray
                    db.RemoveParameters()
                    db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")))
                    db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(notifier("AssignedUserKey")))
                    db.ExecNonQuery("sptApprovalStepNotifyInsert")
                    If db.ReturnValue < 0 Then
                        If db.ReturnValue = -1 Then
                            appendError("An error occurred adding the ApprovalStepNotify User.", "row")
                        End If
                    End If
                Next
            Else
                For Each notifier In notifyArray
                    notifyDV.RowFilter = "AssignedUserKey = " & CLng(notifier("AssignedUserKey"))
                    If notifyDV.Count = 0 Then
                        db.RemoveParameters()
                        db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")))
                        db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(notifier("AssignedUserKey")))
                        db.ExecNonQuery("sptApprovalStepNotifyInsert")
                        If db.ReturnValue < 0 Then
                            If db.ReturnValue = -1 Then
                                appendError("An error occurred adding the ApprovalStepNotify User.", "row")
                            End If
                        End If
                    End If
                Next
            End If
            ' When an approver was removed from the active, unpaused step, the loop looks for
            ' anyone still pending. It exits early by pushing i past the end. For example,
            ' CompletedUser values 1 and 1 leave the flag False, and the round is restarted
            ' through unPauseHandler with ticket validation off.
            If item("ActiveStep") = 1 Then
                If item("Pause") = 0 Then
                    If activeStepDeleted Then
                        Dim completedIncomplete As Boolean = False
                        For i = 0 To approvalArray.Length - 1
                            If approvalArray(i)("CompletedUser") = 0 Then
                                completedIncomplete = True
                                i = approvalArray.Length
                            End If
                        Next
                        If Not completedIncomplete Then
                            Dim unPause = New ASObject()
                            Dim unPauseParameters = New ASObject()
                            unPauseParameters.Add("keys", item("EntityKey"))
                            unPause.Add("parameters", unPauseParameters)
                            unPauseHandler(unPause, False)
                        End If
                    End If
                End If
            End If

        End Function
        ''' <summary>
        ''' Runs sptReviewRoundUpdateSequence for the deliverable. rejectExec runs the same
        ''' procedure directly, and it is also called after rounds are added, sent or moved to
        ''' another step.
        ''' </summary>
        Private Sub updateLabel(deliverableKey As String)
            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", OverrideBlank(deliverableKey, 0, ""))
            db.ExecNonQuery("sptReviewRoundUpdateSequence")
        End Sub

        ''' <summary>
        ''' Reduces a flag to 0 or 1. For example, 1 gives 1, while 0, 2 or -1 give 0. insertLine
        ''' uses it for EnableRouting when asking for default users.
        ''' </summary>
        Public Function getActiveUserFlag(value As Integer) As Integer

            Select Case value
                Case 0
                    Return 0
                Case 1
                    Return 1
                Case Else
                    Return 0
            End Select
        End Function
        Private Function insertLine(item As Object) As Long
            Dim approvalStepKey As Long
            Dim approvalArray As Array = CType(item("ApprovalUsers"), Array)
            Dim notifyArray As Array = CType(item("NotifyUsers"), Array)

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            db.AddParameter("@Entity", SqlDbType.VarChar, 50, Entity)
            db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(response("key"), 0, ""))
            db.AddParameter("@Subject", SqlDbType.VarChar, 100, OverrideBlank(item("Subject")))
            db.AddParameter("@Action", SqlDbType.SmallInt, 16, 0)
            db.AddParameter("@Instructions", SqlDbType.VarChar, 4000, OverrideBlank(item("Instructions")))
            db.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(item("EnableRouting"), 0, ""))
            db.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(item("AllApprove"), 0, ""))
            db.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(item("DaysToApprove"), 0, ""))
            db.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank(item("Internal"), 0, ""))
            db.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(item("Pause"), 0, ""))
            db.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(item("LoginRequired"), 0, ""))
            db.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(item("SendReminder"), 0, ""))
            ' DueDate is stored exactly as received, with no UTC conversion, unlike updateLine.
            db.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(item("DueDate")))
            db.AddParameter("@ReminderType", SqlDbType.TinyInt, OverrideBlank(item("ReminderType"), 0, ""))
            db.AddParameter("@ReminderInterval", SqlDbType.Int, OverrideBlank(item("ReminderInterval"), 0, ""))
            db.AddParameter("@TimeZoneIndex", SqlDbType.Int, OverrideBlank(item("TimeZoneIndex"), 0, ""))
            db.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            db.ExecNonQuery("sptApprovalStepInsert")
            If db.ReturnValue < 0 Then
                If db.ReturnValue = -1 Then
                    appendError("This value could not be updated", "row")
                End If
            Else
                approvalStepKey = OverrideBlank(db.GetParameterValue("@oIdentity"), 0, "")
                If approvalStepKey > 0 Then
                    ' The defaults procedure runs only when both lists are absent. The
                    ' preference-built steps in updateData set neither list.
                    If approvalArray Is Nothing And notifyArray Is Nothing Then
                        db.RemoveParameters()
                        db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, approvalStepKey)
                        db.AddParameter("@Internal", SqlDbType.TinyInt, OverrideBlank(item("Internal"), 0, ""))
                        db.AddParameter("@EnableRouting", SqlDbType.Int, 16, getActiveUserFlag(OverrideBlank(item("EnableRouting"))))
                        db.ExecNonQuery("sptApprovalStepUserDefaultsInsert")
                        If db.ReturnValue < 0 Then
                            If db.ReturnValue = -1 Then
                                appendError("The default approvers and notifiers could not be added", "row")
                            End If
                        End If
                    Else
                        For Each approver In approvalArray
                            db.RemoveParameters()
                            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, approvalStepKey)
                            db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(approver("AssignedUserKey")))
                            db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(approver("DisplayOrder")))
                            db.AddParameter("@ActiveUser", SqlDbType.Int, 16, 0)
                            db.ExecNonQuery("sptApprovalStepUserInsert")
                            If db.ReturnValue < 0 Then
                                If db.ReturnValue = -1 Then
                                    appendError("An error occurred adding the ApprovalStepUser User.", "row")
                                End If
                            End If
                        Next
                        For Each notifier In notifyArray
                            db.RemoveParameters()
                            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, approvalStepKey)
                            db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(notifier("AssignedUserKey")))
                            db.ExecNonQuery("sptApprovalStepNotifyInsert")
                            If db.ReturnValue < 0 Then
                                If db.ReturnValue = -1 Then
                                    appendError("An error occurred adding the ApprovalStepNotify User.", "row")
                                End If
                            End If
                        Next
                    End If
                End If
            End If
            Return approvalStepKey
        End Function

        ''' <summary>
        ''' Replaces a round's file list. All file rows are deleted first and then each entry is
        ''' inserted, so an empty list leaves the round with no files. The path comes from Path plus
        ''' the safe file name, else from FilePath when File is blank, else from the safe file name
        ''' alone.
        ''' </summary>
        Private Sub updateFile(files As Object, reviewRoundKey As Long)

            Dim item As New Object
            Dim i As Integer = 0
            ' These company WebDAV options control how safeFileName cleans each file name.
            Dim webDAVOptions As WebDAVServerOptions = GetWebDAVServerOptions(companyKey, 0)

            db.RemoveParameters()
            db.AddParameter("@ReviewRoundKey", SqlDbType.Int, 16, OverrideBlank(reviewRoundKey, 0, ""))
            db.ExecNonQuery("sptReviewRoundFileDelete")
            For Each file In files
                i += 1
                Dim filePath As String
                If OverrideBlank(file("Path")) <> "" Then
                    filePath = OverrideBlank(file("Path")) & WebDAV.safeFileName(file("File"), webDAVOptions)
                Else
                    If OverrideBlank(file("File")) = "" Then
                        filePath = OverrideBlank(file("FilePath"))
                    Else
                        filePath = WebDAV.safeFileName(file("File"), webDAVOptions)
                    End If

                End If

                db.RemoveParameters()
                db.AddParameter("@ReviewRoundKey", SqlDbType.Int, 16, OverrideBlank(reviewRoundKey, 0, ""))

                db.AddParameter("@FilePath", SqlDbType.VarChar, 2000, OverrideBlank(filePath))

                db.AddParameter("@IsURL", SqlDbType.TinyInt, 16, OverrideBlank(file("IsURL"), 0, ""))
                ' Without a DisplayOrder, the file takes its 1-based position in the list. For
                ' example, the third entry gets 3.
                db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, OverrideBlank(file("DisplayOrder"), i, ""))
                db.ExecNonQuery("sptReviewRoundFileUpdate")
            Next

        End Sub

        ''' <summary>
        ''' Deletes a round. The deliverable key and the round details are read first, because the
        ''' round row is gone after sptReviewRoundDelete. A return of -1 is reported as an error. On
        ''' success, the round's review folder is cleared and the deletion is logged.
        ''' </summary>
        Public Overrides Function deleteData(request As ASObject) As ASObject
            Try
                If Not initRequest(request) Then Return response
                Dim fn As New Functions
                Dim udb As New DBSession
                udb.Load("user", userKey)
                db.RemoveParameters()
                'Get the deliverable key for the item to delete
                Dim row As DataRow = db.ExecuteDataRow(CommandType.Text, "Select ReviewDeliverableKey from tReviewRound (nolock) Where ReviewRoundKey = " & OverrideBlank(parms("ReviewRoundKey"), 0, ""))
                If db.Populated Then
                    Dim DelRow As DataRow = getReviewRound(parms("ReviewRoundKey"))
                    db.RemoveParameters()
                    db.AddParameter("@ReviewRoundKey", OverrideBlank(parms("ReviewRoundKey"), 0, ""))
                    db.ExecNonQuery("sptReviewRoundDelete")
                    If db.ReturnValue < 0 Then
                        Select Case db.ReturnValue
                            Case -1
                                appendError("You can not delete a sent round. If you cancel the round you may delete it", "row")
                        End Select
                    Else
                        ' WebDAV is built from HttpContext.Current.Server, so this path only works
                        ' inside a live web request.
                        Dim dav As New WebDAV(userKey, companyKey, HttpContext.Current.Server)
                        dav.clearReviewFolder(row("ReviewDeliverableKey"), OverrideBlank(parms("ReviewRoundKey"), 0, ""))
                        fn.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(row("ReviewDeliverableKey"), 0, ""), "Deliverable Round Deleted", OverrideBlank(DelRow("ProjectKey"), 0, ""), DelRow("RoundName") & " was Deleted on Deliverable " & DelRow("DeliverableName"), OverrideBlank(DelRow("ProjectNumber"), ""), "")
                    End If
                End If
                Return setResponse()
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try
        End Function

        ''' <summary>
        ''' updateDM calls this when a step row was removed by the client. Only the -2 and -3
        ''' results become errors, and any other result is accepted silently.
        ''' </summary>
        Public Overloads Sub deleteLine(item As ASObject)
            db.RemoveParameters()
            db.AddParameter("@ApprovalStepKey", OverrideBlank(item("ApprovalStepKey"), 0, ""))
            db.ExecNonQuery("sptReviewRoundStepDelete")
            Select Case db.ReturnValue
                Case -2
                    appendError("You can not delete the active step", "row")
                Case -3
                    appendError("You can not delete a completed step", "row")
            End Select

        End Sub

        ''' <summary>
        ''' Saves the round header and stores the procedure's return value as response("key"), which
        ''' it also returns. It adds parameters without clearing first, so callers must run
        ''' db.RemoveParameters beforehand, as updateData does. The name is sent only when
        ''' ChangeName is 1, and Status falls back to 1.
        ''' </summary>
        Private Function updateRound(item As Object) As Long
            Dim udb As New DBSession
            udb.Load("user", userKey)

            db.AddParameter("@ReviewRoundKey", SqlDbType.Int, 16, OverrideBlank(item("ReviewRoundKey"), 0, ""))
            db.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, 16, OverrideBlank(item("ReviewDeliverableKey"), 0, ""))
            If OverrideBlank(item("ChangeName"), 0, "") = 1 Then
                db.AddParameter("@RoundName", DBValue(item("RoundName")))
            Else
                db.AddParameter("@RoundName", DBNull.Value)
            End If
            db.AddParameter("@Status", SqlDbType.Int, 16, OverrideBlank(item("Status"), 1, ""))
            db.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(item("TaskKey")))
            db.AddParameter("@CompleteTaskWhenDone", SqlDbType.TinyInt, 4, DBValue(item("CompleteTaskWhenDone")))
            db.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, DBValue(item("DueDate")))
            db.AddParameter("@WorkflowType", SqlDbType.TinyInt, 4, DBValue(item("WorkflowType")))
            db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            db.ExecNonQuery("sptReviewRoundUpdate")
            response("key") = db.ReturnValue
            Return db.ReturnValue
        End Function
        ''' <summary>
        ''' Sends one or more rounds. keys is a comma-separated list, for example "12,15", and each
        ''' key starts its approval process. One statement then marks all of them with Status 2, the
        ''' Files value and today's date as DateSent, and the approvers are notified last.
        ''' </summary>
        Public Function initRound(request As ASObject) As ASObject
            Dim udb As New DBSession
            Try
                If Not initRequest(request) Then Return response
                udb.Load("user", userKey)
                Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2
                Dim keyList() As String = OverrideBlank(parms("keys")).Split(",")
                Dim keyValues As New List(Of String)
                For Each key As String In keyList
                    ap.initProcess(Entity, OverrideBlank(key, 0, ""), userKey)
                    keyValues.Add(CStr(OverrideBlank(key, 0, "")))
                Next
                db.RemoveParameters()
                'SET THE STATUS AND FILES FIRST
                db.ExecNonQuery(CommandType.Text, "Update tReviewRound Set Status = 2, Files = '" & Replace(CStr(parms("files")), "'", "''") & "', DateSent = '" & Today.ToShortDateString & "' Where ReviewRoundKey in (" & String.Join(",", keyValues) & ")", True)
                callNotifyApprovers(ap, Entity, parms("keys"), "send", udb, parms("message"), parms("subject"), True)
            Catch ex As Exception
                appendError(ex.Message & vbCrLf & ex.StackTrace, "row")
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' Public entry that keeps ticket validation on. updateLine instead calls unPauseHandler
        ''' directly with validation off.
        ''' </summary>
        Public Function unPause(request As ASObject) As ASObject
            Return unPauseHandler(request)
        End Function

        ''' <summary>
        ''' Restarts rounds after a pause. For each key it runs setEntityPosition, runs
        ''' sptReviewRoundUpdateSequence for the round's deliverable, and then notifies the
        ''' approvers with "send".
        ''' </summary>
        Public Function unPauseHandler(request As ASObject, Optional ByVal validateTicket As Boolean = True) As ASObject
            Dim udb As New DBSession
            Try
                ' CALLED TO START THE REVIEW PROCESS AFTER A PAUSE OR UNPAUSE OCCURS
                If Not initRequest(request, validateTicket) Then Return response
                udb.Load("user", userKey)
                Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2
                ap.setEntityPosition(parms("keys"), userKey, "tReviewRound")
                Dim sub_ As String
                ' getSubject has no case for "send", so the fallback subject has nothing appended.
                ' It reads "Round on <deliverable> for project <number> - <name>".
                If OverrideBlank(parms("subject")).ToString.Length > 0 Then
                    sub_ = parms("subject")
                Else
                    sub_ = getSubject(parms("ReviewRoundKey"), "send", ap)
                End If

                'CP-1000: in unpause case, summary.js 6175 only provide round key
                'So no need to check for deliverable key
                Dim keys As Array = parms("keys").Split(",")
                For X As Integer = 0 To keys.Length - 1
                    If Not Trim(keys(X)) > "" Then
                        appendError("Delieverables error.  Please check deliverables to make sure they have rounds and are valid.", "row")
                        Return setResponse()
                    End If
                Next

                ' Each key must convert with CLng and must match a saved round, whose deliverable
                ' then gets sptReviewRoundUpdateSequence.
                For X As Integer = 0 To keys.Length - 1
                    Dim dr As DataRow = getReviewRound(CLng(keys(X)))
                    updateLabel(CStr(dr("ReviewDeliverableKey")))
                Next

                callNotifyApprovers(ap, Entity, parms("keys"), "send", udb, parms("message"), sub_, True)
            Catch ex As Exception
                appendError(ex.Message & vbCrLf & ex.StackTrace, "row")
            End Try
            Return setResponse()
        End Function
        ' CANCEL THE ROUND
        Public Function cancelRound(request As ASObject) As ASObject
            Dim udb As New DBSession
            Try
                If Not initRequest(request) Then Return response
                Dim f As New Functions
                udb.Load("user", userKey)

                updateRound(parms("deliverable"))

                'Cancel the workflow process
                Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2

                'Notify the users in the notify list
                If OverrideBlank(parms("sendEmail"), False) Then
                    ap.LoadNotifyUsers(parms("deliverable")("ReviewRoundKey"), Entity)
                    ap.NotifyNotifyUsers(Entity, parms("deliverable")("ReviewRoundKey"), "cancel", udb, parms("description"), OverrideBlank(parms("subject")), True)
                    Call callNotifyApprovers(ap, Entity, CStr(parms("deliverable")("ReviewRoundKey")), "cancel", udb, parms("description"), OverrideBlank(parms("subject")), True)
                End If

                ap.Cancel(Entity, CLng(parms("deliverable")("ReviewRoundKey")))

                f.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(parms("deliverable")("ReviewDeliverableKey"), 0, ""), "Deliverable Round Canceled", OverrideBlank(parms("deliverable")("ProjectKey"), 0, ""), OverrideBlank(parms("deliverable")("RoundName")) & " was canceled on Deliverable " & parms("deliverable")("DeliverableName"), OverrideBlank(parms("deliverable")("ProjectNumber"), ""), "")

                Return setResponse()
            Catch ex As Exception
            End Try
        End Function

        'APPROVE THE ROUND
        Public Function approveRound(request As ASObject) As ASObject
            Dim udb As New DBSession
            If Not initRequest(request) Then Return response
            Dim f As New Functions
            udb.Load("user", userKey)
            Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2
            Dim status As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus
            ' The round row is read before Approve runs, so the log entries use the deliverable
            ' and project of the round as it was found.
            Dim roundRow As DataRow = getReviewRound(parms("ReviewRoundKey"))
            status = ap.Approve(parms("ReviewRoundKey"), 1, OverrideBlank(parms("Comments")), "", userKey, userKey, udb.UserName, OverrideBlank(parms("WithChanges"), 0, ""))

            If status = 3 Then ' COMPLETE
                Dim subject As String = getSubject(parms("ReviewRoundKey"), "complete", ap)
                ap.NotifyNotifyUsers(Entity, parms("ReviewRoundKey"), "complete", udb, "", subject, False)
                f.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(roundRow("ReviewDeliverableKey"), 0, ""), "Round Completed", OverrideBlank(roundRow("ProjectKey"), 0, ""), subject, OverrideBlank(roundRow("ProjectNumber"), ""), "")
                Dim sql As String = "Update tReviewRound Set Status = 5, CompletedDate = '" & Today.ToShortDateString & "' Where ReviewRoundKey = " & CLng(parms("ReviewRoundKey"))
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, sql, True)
                sql = "Update tReviewDeliverable Set LastCompletedRoundKey = " & CLng(parms("ReviewRoundKey")) & " Where ReviewDeliverableKey = " & OverrideBlank(roundRow("ReviewDeliverableKey"), 0, "")
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, sql, True)
            Else
                ' For example, status 2 skips the "approve" log and notice. It sends a "newStep"
                ' notice, then notifies the approvers of the current step, and
                ' sptReviewRoundUpdateSequence runs both inside that branch and again after it.
                If status <> 2 And status <> 6 Then
                    Dim subject As String = getSubject(parms("ReviewRoundKey"), "approve", ap)
                    ap.NotifyNotifyUsers(Entity, parms("ReviewRoundKey"), "approve", udb, "", subject, False, status)
                    If OverrideBlank(parms("WithChanges"), 0, "") = 1 Then
                        f.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(roundRow("ReviewDeliverableKey"), 0, ""), "Round Approved With Changes", OverrideBlank(roundRow("ProjectKey"), 0, ""), subject, OverrideBlank(roundRow("ProjectNumber"), ""), "")
                    Else
                        f.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(roundRow("ReviewDeliverableKey"), 0, ""), "Round Approved", OverrideBlank(roundRow("ProjectKey"), 0, ""), subject, OverrideBlank(roundRow("ProjectNumber"), ""), "")
                    End If
                End If
                If status = 2 Then ' MOVE TO NEXT STEP
                    Dim subject As String = getSubject(parms("ReviewRoundKey"), "newStep", ap)
                    ap.NotifyNotifyUsers(Entity, parms("ReviewRoundKey"), "newStep", udb, "", subject, False)
                    subject = getSubject(parms("ReviewRoundKey"), "send", ap)
                    ap.GetCurrentStep(parms("ReviewRoundKey"), Entity)
                    updateLabel(roundRow("ReviewDeliverableKey"))
                    callNotifyApprovers(ap, Entity, parms("ReviewRoundKey"), "send", udb, "", subject)
                End If
                If status = 1 Then ' SEND
                    Dim subject As String = getSubject(parms("ReviewRoundKey"), "send", ap)
                    ap.GetCurrentStep(parms("ReviewRoundKey"), Entity)
                    updateLabel(roundRow("ReviewDeliverableKey"))
                    callNotifyApprovers(ap, Entity, parms("ReviewRoundKey"), "send", udb, "", subject)
                End If
                If status = 7 Then ' ADD STEP
                    Dim subject As String = getSubject(parms("ReviewRoundKey"), "newStep", ap)
                    ap.NotifyNotifyUsers(Entity, parms("ReviewRoundKey"), "newStep", udb, "", subject, False)
                End If
                updateLabel(roundRow("ReviewDeliverableKey"))
                If status = 6 Then ' REJECT
                    ' On a status 6 rejection, a routed step that needs every approval is marked
                    ' completed before the round is set to rejected.
                    If ap.CurrentStep("EnableRouting") = 1 And ap.CurrentStep("AllApprove") = 1 Then
                        db.RemoveParameters()
                        db.AddParameter("@ApprovalStepKey", ap.GetApprovalStepKey(parms("ReviewRoundKey"), "tReviewRound"))
                        db.ExecNonQuery("sptApprovalStepMarkCompleted")
                    End If
                    rejectExec()
                    Dim subject As String = getSubject(parms("ReviewRoundKey"), "reject", ap)
                    ap.NotifyNotifyUsers(Entity, parms("ReviewRoundKey"), "reject", udb, "", subject, False)
                End If
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Records a rejection vote and always tells notifiers. When the current step is routed and
        ''' needs every approval, statuses 2, 1 and 7 are handled as in approveRound. The round
        ''' itself is marked rejected only once nobody on an all-approve step is pending, or at once
        ''' for other steps.
        ''' </summary>
        Public Function rejectRound(request As ASObject) As ASObject
            Dim udb As New DBSession
            If Not initRequest(request) Then Return response
            Dim f As New Functions
            udb.Load("user", userKey)

            Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2

            Dim status As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus
            ' The subject is computed before the vote and reused in the log, unless one of the
            ' status branches replaces it.
            Dim subject As String = getSubject(parms("ReviewRoundKey"), "reject", ap)
            Dim roundRow As DataRow = getReviewRound(parms("ReviewRoundKey"))
            status = ap.Approve(parms("ReviewRoundKey"), 2, OverrideBlank(parms("Comments")), subject, userKey, userKey, udb.UserName)
            ap.NotifyNotifyUsers(Entity, parms("ReviewRoundKey"), "reject", udb, "", subject, False)
            If ap.CurrentStep("EnableRouting") = 1 And ap.CurrentStep("AllApprove") = 1 Then
                If status = 2 Then ' MOVE TO NEXT STEP
                    subject = getSubject(parms("ReviewRoundKey"), "newStep", ap)
                    ap.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "newStep", udb, "", subject, False)
                    subject = getSubject(parms("ReviewRoundKey"), "send", ap)
                    ap.GetCurrentStep(parms("ReviewRoundKey"), "tReviewRound")
                    updateLabel(roundRow("ReviewDeliverableKey"))
                    callNotifyApprovers(ap, "tReviewRound", parms("ReviewRoundKey"), "send", udb, "", subject)
                End If
                If status = 1 Then ' SEND
                    subject = getSubject(parms("ReviewRoundKey"), "send", ap)
                    ap.GetCurrentStep(parms("ReviewRoundKey"), "tReviewRound")
                    updateLabel(roundRow("ReviewDeliverableKey"))
                    callNotifyApprovers(ap, "tReviewRound", parms("ReviewRoundKey"), "send", udb, "", subject)
                End If
                If status = 7 Then ' ADD STEP
                    subject = getSubject(parms("ReviewRoundKey"), "newStep", ap)
                    ap.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "newStep", udb, "", subject, False)
                End If
            End If
            f.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(roundRow("ReviewDeliverableKey"), 0, ""), "Round Rejected", OverrideBlank(roundRow("ProjectKey"), 0, ""), subject, OverrideBlank(roundRow("ProjectNumber"), ""), "")

            ' For example, on an all-approve step with two approvers where one still has
            ' CompletedUser 0, the filter leaves one row, so the round is not yet marked rejected.
            If ap.CurrentStep("AllApprove") = 1 Then 'check to see if all approvers have voted before moving to next step
                db.RemoveParameters()
                db.AddParameter("@ApprovalStepKey", ap.CurrentStep("ApprovalStepKey"))
                Dim dv As DataView = db.ExecuteDataView("sptApprovalStepUserGetList")
                If db.Populated Then
                    dv.RowFilter = "CompletedUser = 0"
                    If dv.Count = 0 Then
                        rejectExec()
                    End If
                End If
            Else
                rejectExec()
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Marks the round as Status 3 with today's RejectedDate, then runs
        ''' sptReviewRoundUpdateSequence for its deliverable. The key is read under either
        ''' capitalisation, because approveRound and rejectRound send "ReviewRoundKey" and skipUser
        ''' sends "reviewRoundKey".
        ''' </summary>
        Private Sub rejectExec()
            Dim reviewRoundKey As Long = OverrideBlank(OverrideBlank(parms("ReviewRoundKey"), OverrideBlank(parms("reviewRoundKey"))), 0, "")
            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, "Update tReviewRound Set Status = 3, RejectedDate = '" & Today.ToShortDateString & "'  Where ReviewRoundKey = " & reviewRoundKey, True)
            db.RemoveParameters()
            Dim row As DataRow = db.ExecuteDataRow(CommandType.Text, "SELECT ReviewDeliverableKey FROM tReviewRound (NOLOCK) WHERE ReviewRoundKey = " & reviewRoundKey)
            If db.Populated Then
                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", row("ReviewDeliverableKey"))
                db.ExecNonQuery("sptReviewRoundUpdateSequence")
            End If
        End Sub

        ' SKIP THE USER
        Public Function skipUser(request As ASObject) As ASObject
            Dim udb As New DBSession

            Try
                If Not initRequest(request) Then Return response
                Dim F As New Functions
                udb.Load("user", userKey)

                Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2
                ap.Approve(parms("reviewRoundKey"), 3, "", "", userKey, parms("assignedUserKey"), "")

                ' The status is read from ApprovalMoveStatus on the process object, because the
                ' return value of Approve is not kept.
                If ap.ApprovalMoveStatus <> 4 Then
                    Dim subject As String = ""
                    Dim skippingUser As String = F.GetUserName(parms("assignedUserKey"))
                    Dim dr As DataRow = getReviewRound(parms("reviewRoundKey"))

                    subject = skippingUser & " was skipped on " & dr("ProjectNumber") & " - " & dr("ProjectName") & " - " & dr("DeliverableName")

                    ' No message or subject is passed, so the notification uses the defaults of
                    ' callNotifyApprovers.
                    callNotifyApprovers(ap, Entity, parms("reviewRoundKey"), "send", udb, , , False)

                    F.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round User Skipped", OverrideBlank(dr("ProjectKey"), 0, ""), subject, OverrideBlank(dr("ProjectNumber"), ""), "")

                    db.RemoveParameters()
                    db.AddParameter("@ApprovalStepKey", ap.CurrentStep("ApprovalStepKey"))
                    Dim stepRow As DataRow = db.ExecuteDataRow("sptApprovalStepGet")
                    If db.Populated Then
                        response("completed") = OverrideBlank(stepRow("Completed"), 0, "")
                    End If

                    If ap.ApprovalMoveStatus = 6 Then
                        'check to see if all approvers have voted before moving to next step
                        If ap.CurrentStep("AllApprove") = 1 Then
                            db.RemoveParameters()
                            db.AddParameter("@ApprovalStepKey", ap.CurrentStep("ApprovalStepKey"))
                            Dim dv As DataView = db.ExecuteDataView("sptApprovalStepUserGetList")
                            If db.Populated Then
                                dv.RowFilter = "CompletedUser = 0"
                                If dv.Count = 0 Then
                                    rejectExec()
                                End If
                            End If
                        End If
                    End If
                Else
                    appendError(ap.Errors, "row")

                    'updated response if round ended in a rejection
                    db.RemoveParameters()
                    db.AddParameter("@ApprovalStepKey", ap.CurrentStep("ApprovalStepKey"))
                    Dim stepRow As DataRow = db.ExecuteDataRow("sptApprovalStepGet")
                    If db.Populated Then
                        response("completed") = OverrideBlank(stepRow("Completed"), 0, "")
                    End If

                End If

                Return setResponse()
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try

        End Function

        ' ADD STEP TO ROUND
        Public Function addStep(request As ASObject) As ASObject
            Try
                If Not initRequest(request) Then Return response
                Dim roundKey As Long = parms("reviewRoundKey")

                getDataFromDB(roundKey)
                Dim status As Long = OverrideBlank(data("round").Rows(0)("Status"), 0, "")

                Select Case status
                    Case 4
                        Throw (New Exception("Round is cancelled. Cannot add another step"))
                    Case 5
                        db.RemoveParameters()
                        db.AddParameter("@ReviewRoundKey", roundKey)
                        db.ExecNonQuery("sptReviewRoundReActivate")
                End Select

                Return setResponse()
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try

        End Function

        ' SEND THE EMAILS NOTIFICATIONS. PDF FILE ARE ALREADY SENT FROM THE APP
        Public Function sendNotifications(request As ASObject) As ASObject
            Dim udb As New DBSession
            Try
                If Not initRequest(request) Then Return response
                udb.Load("user", userKey)

                Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2
                ap.GetApprovalStepKey(parms("reviewRoundKey"), "tReviewRound")
                ap.NotifyListOfApprovers(parms("assignedUserKeys"), Entity, parms("reviewRoundKey"), "send", udb, "", parms("subject"), True)
                Return setResponse()
            Catch

            End Try

        End Function
        ''' <summary>
        ''' Wraps NotifyApprovers. A result of 1 becomes a warning that the next step has no
        ''' approvers, and other results are not reported.
        ''' </summary>
        Public Function callNotifyApprovers(ByRef approval As GALTEVIO.Framework.Common.ApprovalProcessV2, entity As String, entityKeys As String, messageType As String, s As GALTEVIO.Framework.DBSession, Optional message As String = "", Optional subject As String = "", Optional fromRoot As Boolean = False)
            Dim Errors As Integer
            Errors = approval.NotifyApprovers(entity, entityKeys, messageType, s, message, subject, fromRoot)
            Select Case Errors
                Case 1
                    appendWarning("There are no approvers on the next step.  Please add at least 1 approver before continuing", "")
            End Select
        End Function

        ''' <summary>
        ''' Builds a subject line from the round's deliverable and project. For example, "approve"
        ''' for deliverable "Poster" on project "1001 - Spring" gives "Round on Poster for project
        ''' 1001 - Spring was (APPROVED)". Actions without a case, such as "send", add no suffix.
        ''' When the round is not found, Nothing is returned.
        ''' </summary>
        Public Shared Function getSubject(reviewRoundKey As Long, action As String, approval As GALTEVIO.Framework.Common.ApprovalProcessV2) As String
            Dim dr As DataRow
            Dim rslt As String
            Dim status As String = ""
            Dim state As String = ""
            Dim db As New GALTEVIO.Framework.DAL
            db.RemoveParameters()
            db.AddParameter("@ReviewRoundKey", reviewRoundKey)
            dr = db.ExecuteDataRow("sptReviewRoundGet")
            If db.Populated Then
                Select Case action
                    Case "approve" : status = "(APPROVED)" : state = " was "
                    Case "complete" : status = "(COMPLETE)" : state = " was "
                    Case "reject" : status = "(CHANGES NEEDED)" : state = " was "
                    Case "cancel" : status = "(CANCELLED)" : state = " was "
                    Case "newStep" : status = "(STEP COMPLETED)" : state = " had a "
                    Case "comment" : status = "(COMMENT ADDED)" : state = " had a "
                End Select
                rslt = "Round on " & dr("DeliverableName") & " for project " & dr("ProjectNumber") & " - " & dr("ProjectName") & state & status
            End If
            Return rslt
        End Function
        ''' <summary>
        ''' Returns the round's row from sptReviewRoundGet. It is Shared and uses its own DAL, so it
        ''' leaves the parameter list of the instance db untouched.
        ''' </summary>
        Public Shared Function getReviewRound(reviewRoundKey As Long) As DataRow
            Dim db As New GALTEVIO.Framework.DAL
            db.RemoveParameters()
            db.AddParameter("@ReviewRoundKey", reviewRoundKey)
            Return db.ExecuteDataRow("sptReviewRoundGet")
        End Function
        ''' <summary>
        ''' Resolves and checks journal-entry import fields. On header rows it validates the date
        ''' and lengths, rejects a journal number already used, resolves the GL company and copies
        ''' it to every detail row. On detail rows it resolves the account, class, client,
        ''' department, office and project keys. It returns True when the row has no errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As Framework.Validation) As Boolean
            Dim fn As New GALTEVIO.Framework.Functions
            Dim journalKey As Long = 0
            Dim glKey As Long = 0
            Dim restrictToGLCompany = False
            Dim clientkey As Long = 0
            With validation
                restrictToGLCompany = .s.RestrictToGLCompany
                If .fieldScope = Framework.Validation.ValidationFieldScope.fsHeader Then
                    .validDate("PostingDate")
                    .validLength("JournalNumber", 50)
                    If .columnExists("JournalNumber") Then
                        journalKey = fn.validJournalEntry(.s.CompanyKey, .getFieldValue("JournalNumber"), -1)
                        If journalKey > 0 Then
                            .addRowError("This Journal Number has already been used")
                        End If
                    End If
                    If .columnExists("GLCompanyKey") Then
                        ' With RestrictToGLCompany on, the GL company is resolved through the
                        ' user-restricted lookup.
                        If restrictToGLCompany Then
                            glKey = fn.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey, -1)
                        Else
                            glKey = fn.ValidGLCompanyName(.companyKey, .getFieldValue("GLCompanyKey"), -1)
                        End If
                        .setEntityKey("GLCompanyKey", glKey)
                    End If
                    .validLength("Description", 1000)
                    .validBoolean("AutoReverse", False)
                    .validBoolean("ExcludeCashBasis", False)
                    .validBoolean("ExcludeAccrualBasis", False)
                    ' Detail rows read this copied key as glKey, so header validation must run
                    ' before detail validation.
                    .setValueOnEveryDetailRow("GLCompanyKey", .getFieldValue("GLCompanyKey", 0))
                Else
                    glKey = .getFieldValue("GLCompanyKey", 0)
                    .validLength("GLAccountKey", 100)
                    If .columnExists("GLAccountKey") Then
                        .setEntityKey("GLAccountKey", fn.ValidGLAccount(.s.CompanyKey, .getFieldValue("GLAccountKey"), 0, False, -1, 0, 0))
                    End If

                    If .columnExists("ClassKey") Then
                        .setEntityKey("ClassKey", fn.ValidClassID(.s.CompanyKey, .getFieldValue("ClassKey"), -1))
                    End If

                    ' A glKey of 0 means no GL company, so the client and office fall back to the
                    ' unrestricted lookups.
                    If restrictToGLCompany And glKey > 0 Then
                        clientkey = fn.ValidClientRestrict(.companyKey, .getFieldValue("ClientKey"), 0, -1, glKey, .userKey)
                    Else
                        clientkey = fn.ValidClient(.companyKey, .getFieldValue("ClientKey"), 0, -1)
                    End If
                    .setEntityKey("ClientKey", clientkey)

                    If .columnExists("DepartmentKey") Then
                        .setEntityKey("DepartmentKey", fn.ValidDepartment(.s.CompanyKey, .getFieldValue("DepartmentKey"), -1))
                    End If
                    If restrictToGLCompany And glKey > 0 Then
                        .setEntityKey("OfficeKey", fn.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, glKey, 0))
                    Else
                        .setEntityKey("OfficeKey", fn.ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1))
                    End If

                    If .columnExists("ProjectKey") Then
                        .setEntityKey("ProjectKey", fn.ValidProject(.s.CompanyKey, .getFieldValue("ProjectKey"), .s.UserKey, ProjectActiveStatus.All, -1, 1, 0))
                    End If
                End If
                Return Not .rowErrorsExist
            End With
        End Function
        ''' <summary>
        ''' Enforces the required fields for each scope. Company settings add GL company on headers,
        ''' and class, department and office on details. It returns True when the row has no errors.
        ''' </summary>
        Public Function validateData(ByRef validation As Framework.Validation) As Boolean

            With validation
                If .fieldScope = Framework.Validation.ValidationFieldScope.fsHeader Then
                    .required("PostingDate")
                    .required("JournalNumber")
                    If .s.RequireGLCompanies Then .required("GLCompanyKey")
                Else
                    .required("GLAccountKey")
                    If .s.RequireClasses Then .required("ClassKey")
                    If .s.RequireDepartments Then .required("DepartmentKey")
                    If .s.RequireOffices Then .required("OfficeKey")
                End If
                Return Not .rowErrorsExist
            End With
        End Function
    End Class
End Namespace
