' Serves the project type API: GET returns one project type or the company's full list, DELETE
' removes one, and POST and PUT take a batch of up to 100 objects. Incoming keys are decrypted
' before use, and the keys POST and PUT return are encrypted. POST and PUT both pass each element
' through addProjectTypeFields, which renames request fields into the column names the EDI
' ProjectTypes import expects. Each element then goes through EDI.ProcessData and gets its own
' success or error entry. Results are written into the inherited data, errors and response
' collections rather than returned.
Imports GALTEVIO.Framework
Imports System.Web
Imports WJAPP.Framework
Imports nsoftware.IPWorksSSL
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Modules.Admin
Imports System.Collections.Generic

Namespace WJAPP.API
Public Class ProjectTypes
    Inherits APIBase

#Region "Constructor"
    Sub New(path As String)
        MyBase.New()
        Me.path = path
    End Sub
#End Region

#Region "Request Handlers"
    ''' <summary>
    ''' Deletion is off unless the AllowAPIDeletes app setting converts to True; otherwise
    ''' convertBoolean falls back to the False passed here, and the request is rejected through
    ''' responseInvalid before any key is read.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        Dim deleteEnabled As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
        If (Not deleteEnabled) Then
            responseInvalid()
            Exit Sub
        End If

        ' The entire request runs against the admin ProjectTypes module, using the company and
        ' user keys the base class holds.
        Dim ProjTypes As New MELVOTRO.Modules.Admin.Project.ProjectTypes
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim o As New ASObject

        Try

            ' Error -504 covers each way the key can be missing: an empty query string, no
            ' projectTypeKey, or a projectTypeKey of length zero.
            If (request.QueryString.HasKeys()) Then
                If (Not request.QueryString("projectTypeKey") Is Nothing) Then
                    If (request.QueryString("projectTypeKey").Length > 0) Then


                        ' Deletion uses the same updateProjectType call that saves use: the
                        ' decrypted key goes into a one-row deletedItems list on a DataManager,
                        ' which is sent as the lines parameter.
                        Dim dm As New DataManager
                        Dim a As New ArrayList
                        Dim p As New ASObject
                        p("ProjectTypeKey") = Decrypt(request.QueryString("projectTypeKey"))
                        a.Add(p)
                        dm.deletedItems = a.ToArray

                        req.clearParams()

                        req.addParam("lines", dm.toASObject)

                        ProjTypes.updateProjectType(req)

                        o.Add("message", "Project Type Deleted.")

                        appendSuccess(o)
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Else
                errors.Add("-504")
            End If

        Catch ex As Exception
            ' Any exception inside the try becomes a 500 error carrying the exception message, so
            ' the handler does not throw to its caller.
            appendError("Unknown error: " + ex.Message, "", 500, 0)
        Finally
        End Try
    End Sub

    Public Overrides Sub getHandler()
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim params As Array = u.OverrideBlank(path).Split("/")

        Dim projectTypeKey As Long = 0

        Dim projTypes As New MELVOTRO.Modules.Admin.Project.ProjectTypes
        Dim dt As New DataTable

        Try
            ' Only a request that carries a projectTypeKey takes this branch. Other keys, such as
            ' isZap on its own, still reach the full list.
            If (Not request.QueryString("projectTypeKey") Is Nothing) Then
                ' projectTypeKey is present here, so dt is filled from the single record lookup.
                If (Not request.QueryString("projectTypeKey") Is Nothing) Then
                    If (request.QueryString("projectTypeKey").Length > 0) Then
                        ' The lookup is scoped by CompanyKey as well as by the decrypted key,
                        ' which is held as a Long.
                        projectTypeKey = Decrypt(request.QueryString("projectTypeKey"))

                        req.clearParams()
                        req.addParam("ProjectTypeKey", projectTypeKey)
                        req.addParam("CompanyKey", companyKey)

                        Dim o As ASObject = projTypes.getData(req)
                        dt = o.Item("data")("table")
                    Else
                        errors.Add("-504")
                    End If
                End If
            Else
                ' Without projectTypeKey the whole company list is loaded; it comes back under
                ' data.list, while the single lookup returns data.table.
                req.clearParams()
                req.addParam("CompanyKey", companyKey)


                Dim o As ASObject = projTypes.loadProjectTypes(req)
                dt = o.Item("data")("list")

            End If

            ' When isZap is 1, the row list is wrapped in a one-element list; for two rows the
            ' response gets projectType as [[row1, row2]] instead of [row1, row2].
            If (u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1) Then
                Dim reps As New ArrayList
                reps.Add(getArrayListFromDataTable(dt, Nothing, Nothing))
                data.Add("projectType", reps)
            Else
                data.Add("projectType", getArrayListFromDataTable(dt, Nothing, Nothing))
            End If

        Catch ex As Exception
            appendError("Unknown error: " + ex.Message, "", 500, 0)
        Finally
        End Try
    End Sub

    Public Overrides Sub postHandler()
        Dim ProjType As New EDI(WJAPP.Framework.EDI.ImportType.ProjectTypes, companyKey, userKey)
        Dim item As New ASObject
        Dim ret As New ASObject
        Dim post As New ASObject
        ' A batch over 100 elements is answered with -500 and TOO_MANY_REQUESTS, and an empty one
        ' with -501 and BAD_REQUEST; in both cases no element is processed.
        If (parms("array").Length > 100) Then
            item.Clear()
            item.Add("error", responseErrors(-500, "projectTypes", 0))
            appendError(item)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf (parms("array").Length = 0) Then
            item.Clear()
            item.Add("error", responseErrors(-501, "projectTypes", 0))
            appendError(item)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")

        Else
            ' Each pass builds fresh objects, so fields from one element never carry into the
            ' next.
            For Each obj In parms("array")
                item = New ASObject
                ret = New ASObject
                post = New ASObject
                addProjectTypeFields(post, obj)
                ' Passing False here is the only difference from putHandler, which passes True.
                ret = ProjType.ProcessData(post, False)
                ' The encrypted key is put on item before errors are checked, but item only
                ' reaches the response on success; a failing element is reported through e
                ' instead.
                If (ret.ContainsKey("ProjectTypeKey")) Then
                    item.Add("projectTypeKey", Encrypt(ret("ProjectTypeKey")))
                End If
                If (ret.ContainsKey("errors")) Then
                    Dim e As New ASObject
                    ' A gridKey sent with the element is copied into the shared gridKey field
                    ' before responseErrors builds the error from ret.
                    If (OverrideBlank(obj("gridKey")).Length > 0) Then
                        gridKey = obj("gridKey")
                    End If
                    e.Add("error", responseErrors(ret, "projectTypes", StatusCodes.BAD_REQUEST))
                    appendError(e)
                Else
                    ' The success entry echoes the caller's original obj, not the renamed fields
                    ' in post.
                    item.Add("data", obj)
                    appendSuccess(item)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same flow as postHandler, with True passed to ProcessData.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim ProjType As New EDI(WJAPP.Framework.EDI.ImportType.ProjectTypes, companyKey, userKey)
        Dim item As New ASObject
        Dim ret As New ASObject
        Dim post As New ASObject
        If (parms("array").Length > 100) Then
            item.Clear()
            item.Add("error", responseErrors(-500, "projectTypes", 0))
            appendError(item)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf (parms("array").Length = 0) Then
            item.Clear()
            item.Add("error", responseErrors(-501, "projectTypes", 0))
            appendError(item)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")

        Else
            For Each obj In parms("array")
                item = New ASObject
                ret = New ASObject
                post = New ASObject
                addProjectTypeFields(post, obj)
                ret = ProjType.ProcessData(post, True)
                If (ret.ContainsKey("ProjectTypeKey")) Then
                    item.Add("projectTypeKey", Encrypt(ret("ProjectTypeKey")))
                End If
                If (ret.ContainsKey("errors")) Then
                    Dim e As New ASObject
                    If (OverrideBlank(obj("gridKey")).Length > 0) Then
                        gridKey = obj("gridKey")
                    End If
                    e.Add("error", responseErrors(ret, "projectTypes", StatusCodes.BAD_REQUEST))
                    appendError(e)
                Else
                    item.Add("data", obj)
                    appendSuccess(item)
                End If
            Next
        End If
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Copies isImport first, then maps each camelCase request field onto its PascalCase column
    ''' through addField; a field missing from this list is not passed to the import.
    ''' </summary>
    Private Sub addProjectTypeFields(ByVal dest As ASObject, ByVal src As Object)
        dest("isImport") = Me.isImport

        Me.addField(dest, src, "ProjectTypeName", "projectTypeName", False, Nothing)
        Me.addField(dest, src, "Description", "description", False, Nothing)
        Me.addField(dest, src, "ProjectNumPrefix", "projectNumPrefix", False, Nothing)
        Me.addField(dest, src, "NextProjectNum", "nextProjectNum", False, Nothing)
        Me.addField(dest, src, "Active", "active", False, Nothing)
        Me.addField(dest, src, "Subject1", "subject1", False, Nothing)
        Me.addField(dest, src, "Subject2", "subject2", False, Nothing)
        Me.addField(dest, src, "Subject3", "subject3", False, Nothing)
        Me.addField(dest, src, "Subject4", "subject4", False, Nothing)
        Me.addField(dest, src, "Subject5", "subject5", False, Nothing)
        Me.addField(dest, src, "Subject6", "subject6", False, Nothing)
        Me.addField(dest, src, "Subject7", "subject7", False, Nothing)
        Me.addField(dest, src, "Subject8", "subject8", False, Nothing)
        Me.addField(dest, src, "Subject9", "subject9", False, Nothing)
        Me.addField(dest, src, "Subject10", "subject10", False, Nothing)
        Me.addField(dest, src, "Subject11", "subject11", False, Nothing)
        Me.addField(dest, src, "Subject12", "subject12", False, Nothing)


    End Sub
#End Region

End Class
End Namespace
