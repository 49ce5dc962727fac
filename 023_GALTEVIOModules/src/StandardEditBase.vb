' Serves one editable entity to ActionScript clients through Fluorine ASObject requests. Each
' public entry point runs initRequest first and returns the existing response if it fails.
' Otherwise it reads its key from parms using the field names a subclass sets, calls the matching
' abstract method and finishes with setResponse. Subclasses supply the data access by overriding
' getDataTable, getDataSet, updateData and deleteData. setLogEntry turns a LogAction into action
' text and a default comment, then writes one event through Functions.LogEvent.
Imports com.TheSilentGroup.Fluorine
Public MustInherit Class StandardEditBase : Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Name of the parms entry that holds the nested data for update; when empty, the whole parms
    ''' object goes to updateData.
    ''' </summary>
    Protected dataItemParm As String = ""
    ''' <summary>
    ''' The parms key from which getData, getDataFull and delete read the numeric entity key.
    ''' </summary>
    Protected primaryKeyField As String = ""
    ''' <summary>
    ''' The parms key for the entity's text id, read by getData and used as the EntityID in
    ''' setLogEntry.
    ''' </summary>
    Protected idField As String = ""

    MustOverride Function getDataTable(Optional ByVal key As Int64 = Nothing, Optional ByVal id As String = "") As DataTable
    'Returns all related data tables for given entity key

    MustOverride Function getDataSet(ByVal key As Int64, ByRef tables As Array) As DataSet
    'Returns all related data tables for list of named tables (arg "tables")

    MustOverride Function updateData(ByVal dataItem As ASObject) As Int64
    'If top level data is a single ActionScript value object, set key = updateData(parms).
    'If top level data is nested, i.e. Line Items, pass in only that portion of the data.
    'key = updateData(parms.dataItem)


    MustOverride Function deleteData(ByVal key As Int64) As Boolean

    'Step 1: Get the scalar values
    Public Overridable Function getData(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the response built so far goes back and the subclass is never
        ' called.
        If Not initRequest(request, True, False) Then Return response

        Dim key As Int64 = u.OverrideBlank(parms.Item(primaryKeyField), 0L, "")
        Dim id As String = u.OverrideBlank(parms.Item(idField))

        ' The one table from the subclass reaches the client under the name "table".
        addTable(getDataTable(key, id), "table", "")

        Return setResponse()
    End Function

    'Step 2: Get data from Child Lists
    Public Overridable Function getDataFull(ByVal request As ASObject) As ASObject
        Dim tables As Array
        If Not initRequest(request, True, False) Then Return response

        Dim key As Int64 = u.OverrideBlank(parms.Item(primaryKeyField), 0L, "")

        ' getDataSet fills tables by reference with the names to use. The loop pairs names and
        ' tables by index, so the override must return its tables in the same order as the names;
        ' for example, names {"Header", "Lines"} label ds.Tables(0) and ds.Tables(1).
        Dim ds As DataSet = getDataSet(key, tables)
        For t As Integer = 0 To tables.Length - 1
            addTable(ds.Tables(t), tables(t), "")
        Next

        Return setResponse()
    End Function

    Public Overridable Function update(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        ' Whichever form of the data is passed, the key returned by updateData goes back to the
        ' client as response item "key".
        If dataItemParm.Length > 0 Then
            response.Item("key") = updateData(parms(dataItemParm))
        Else
            response.Item("key") = updateData(parms)
        End If
        Return setResponse()
    End Function

    Public Overridable Function delete(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        ' The Boolean from deleteData is not used, so the response is built the same way whatever
        ' it returns.
        deleteData(u.OverrideBlank(parms.Item(primaryKeyField), 0L, ""))

        Return setResponse()

    End Function
    ''' <summary>
    ''' Each action has a fixed number from 1 to 30, and setLogEntry gives every member its own
    ''' text. Several actions share a short verb: Updated, FileRightsUpdated, FileUpdated and
    ''' UpdateProjectStatus all read "updated".
    ''' </summary>
    Public Enum LogAction
        Deleted = 1
        Updated = 2
        Inserted = 3
        Unapprove = 4
        Unapply = 5
        LockProject = 6
        ProjectClosed = 7
        Unpost = 8
        EstimateUnapproval = 9
        DeleteProject = 10
        FileViewed = 11
        ProjectReopened = 12
        FileCheckedIn = 13
        [Void] = 14
        FileCheckedOut = 15
        FileMoved = 16
        UnlockProject = 17
        FileRightsUpdated = 18
        FileUpdated = 19
        FolderDelete = 20
        Review = 21
        FileDetailsChanged = 22
        FileDelete = 23
        FileAdded = 24
        EstimateApproval = 25
        UpdateProjectStatus = 26
        Unapproved = 27
        FileDownloaded = 28
        EstimateRejection = 29
        ProjectAdded = 30
    End Enum
    ''' <summary>
    ''' Must run after initRequest has filled parms, because the entity id is read from parms under
    ''' idField. A ProjectKey that is left out arrives as 0.
    ''' </summary>
    Protected Overridable Sub setLogEntry(ByVal Entity As String, ByVal EntityKey As Long, ByVal Action As LogAction, Optional ByVal ProjectKey As Long = Nothing, Optional ByVal Comments As String = "", Optional ByVal SourceCompanyID As String = "")
        Dim Functions As New GALTEVIO.Framework.Functions
        Dim Session As New GALTEVIO.Framework.DBSession
        Dim EntityID As String = u.OverrideBlank(parms.Item(idField), "")
        
        Dim ActionString As String = ""
        Dim ShortActionString As String = ""


        ' ActionString names the action in the log, while ShortActionString is used only to build
        ' the default comment. A value cast from a number outside the enum leaves both strings
        ' empty.
        Select Case Action
            Case LogAction.Deleted
                ActionString = "Delete"
                ShortActionString = "deleted"
            Case LogAction.Updated
                ActionString = "Update"
                ShortActionString = "updated"
            Case LogAction.Inserted
                ActionString = "Insert"
                ShortActionString = "inserted"
            Case LogAction.Unapprove
                ActionString = "Unapprove"
                ShortActionString = "unapproved"
            Case LogAction.Unapply
                ActionString = "Unapply"
                ShortActionString = "unapplied"
            Case LogAction.LockProject
                ActionString = "Lock Project"
                ShortActionString = "locked"
            Case LogAction.ProjectClosed
                ActionString = "Project Closed"
                ShortActionString = "closed"
            Case LogAction.Unpost
                ActionString = "Unpost"
                ShortActionString = "unposted"
            Case LogAction.EstimateUnapproval
                ActionString = "Estimate Unapproval"
                ShortActionString = "unapproved"
            Case LogAction.DeleteProject
                ActionString = "Delete Project"
                ShortActionString = "deleted"
            Case LogAction.FileViewed
                ActionString = "File Viewed"
                ShortActionString = "viewed"
            Case LogAction.ProjectReopened
                ActionString = "Project Reopened"
                ShortActionString = "reopened"

            Case LogAction.FileCheckedIn
                ActionString = "File Checked In"
                ShortActionString = "checked in"
            Case LogAction.Void
                ActionString = "Void"
                ShortActionString = "voided"

            Case LogAction.FileCheckedOut
                ActionString = "File Checked Out"
                ShortActionString = "checked out"

            Case LogAction.FileMoved
                ActionString = "File Moved"
                ShortActionString = "moved"

            Case LogAction.UnlockProject
                ActionString = "Unlock Project"
                ShortActionString = "unlocked"
            Case LogAction.FileRightsUpdated
                ActionString = "File Rights Updated"
                ShortActionString = "updated"
            Case LogAction.FileUpdated
                ActionString = "File Updated"
                ShortActionString = "updated"

            Case LogAction.FolderDelete
                ActionString = "Folder Delete"
                ShortActionString = "deleted"

            Case LogAction.Review
                ActionString = "Review"
                ShortActionString = "reviewed"

            Case LogAction.FileDetailsChanged
                ActionString = "File Details Changed"
                ShortActionString = "changed"

            Case LogAction.FileDelete
                ActionString = "File Delete"
                ShortActionString = "deleted"

            Case LogAction.FileAdded
                ActionString = "File Added"
                ShortActionString = "added"
            Case LogAction.EstimateApproval
                ActionString = "Estimate Approval"
                ShortActionString = "approved"

            Case LogAction.UpdateProjectStatus
                ActionString = "Update Project Status"
                ShortActionString = "updated"


            Case LogAction.Unapproved
                ActionString = "Unapproved"
                ShortActionString = "unapproved"

            Case LogAction.FileDownloaded
                ActionString = "File Downloaded"
                ShortActionString = "downloaded"

            Case LogAction.EstimateRejection
                ActionString = "Estimate Rejection"
                ShortActionString = "rejected"
            Case LogAction.ProjectAdded
                ActionString = "Project Added"
                ShortActionString = "added"

        End Select

        'Some records may have default comments built in
        'If these are provided here, leave as is

        If Comments = "" And EntityID <> "" Then
            ' For example, Entity "Task" with id "T-7" and LogAction.Void gives "Task T-7 was
            ' voided"; with no entity id and no comments, the comment stays empty.
            Comments = Entity & " " & EntityID & " was " & ShortActionString
        End If

        ' Each call writes one log event, passing zero as the final argument, and creates its own
        ' Functions and DBSession objects.
        Functions.LogEvent(Session, Entity, EntityKey, ActionString, ProjectKey, Comments, EntityID, SourceCompanyID, 0L)
    End Sub

End Class
