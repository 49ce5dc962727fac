' Serves REST-style requests for project status codes on APIBase, with one handler per HTTP verb.
' Reads and deletes call the admin ProjectStatusCodes module with keys decrypted from the query
' string. Post and put feed each record through the WJAPP.Framework EDI importer of type
' ProjectStatus and hand back the saved key encrypted. Write batches are size-checked first, then
' mapped by addProjectStatusFields and reported record by record. Results and failures go out
' through the base-class members appendSuccess, appendError, errors and data.
Imports WJFramework
Imports WJAPI
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API

    Public Class ProjectStatusCodes
        Inherits APIBase

        ''' <summary>
        ''' Keeps the request path on the instance for use by the handlers and the base class.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()

            ' Deletes stay disabled unless the AllowAPIDeletes app setting converts to true, with
            ' False as the default; otherwise responseInvalid answers and nothing is deleted.
            Dim isDeletable As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
            If Not isDeletable Then
                responseInvalid()
                Exit Sub
            End If

            Dim rm As New MELVOTRO.Modules.Admin.Project.ProjectStatusCodes
            Dim parms As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)
            Dim response As New com.TheSilentGroup.Fluorine.ASObject
            Dim params As New com.TheSilentGroup.Fluorine.ASObject

            Try
                ' Three cases report the same code -504: no query string, no projectStatusKey, or
                ' an empty one. Only a present, non-empty key reaches the delete.
                If Me.request.QueryString.HasKeys() Then

                    If Not Me.request.QueryString("projectStatusKey") Is Nothing Then
                        If Me.request.QueryString("projectStatusKey").Length > 0 Then
                            ' The encrypted key is decrypted and handed to deleteProjectStatusLine
                            ' under ProjectStatusKey; on success a fixed message is returned.
                            Dim projectStatusKey = Decrypt(Me.request.QueryString("projectStatusKey"))
                            Dim infoStatus As New com.TheSilentGroup.Fluorine.ASObject

                            infoStatus("ProjectStatusKey") = projectStatusKey
                            rm.deleteProjectStatusLine(infoStatus)

                            response.Add("message", "Billing Item Deleted.")
                            Me.appendSuccess(response)

                        Else
                            Me.errors.Add("-504")
                        End If
                    Else
                        Me.errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If

            Catch ex As Exception
                ' Any exception from Decrypt or the module becomes a single "Unknown error" entry
                ' with its message instead of leaving the handler.
                Me.appendError("Unknown error: " & ex.Message)
            Finally
            End Try

        End Sub

        Public Overrides Sub getHandler()

            Dim infoReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, Me.userKey)
            Dim parts As Array = Me.u.OverrideBlank(path).Split("/"c)
            Dim projectStatusKey As Long = 0
            Dim rm As New MELVOTRO.Modules.Admin.Project.ProjectStatusCodes
            Dim dt As New DataTable
            Try

                ' Only a projectStatusKey picks the single-record branch. A request with only
                ' isZap=1 loads the full list.
                If Not Me.request.QueryString("projectStatusKey") Is Nothing Then

                    ' This test repeats the outer one, so only the Length check decides; after
                    ' -504, dt is still empty and an empty list is still added under
                    ' projectStatus.
                    If Not Me.request.QueryString("projectStatusKey") Is Nothing Then
                        If Me.request.QueryString("projectStatusKey").Length > 0 Then
                            projectStatusKey = Decrypt(Me.request.QueryString("projectStatusKey"))
                            infoReq.clearParams()
                            infoReq.addParam("ProjectStatusKey", projectStatusKey)
                            infoReq.addParam("CompanyKey", Me.companyKey)
                            ' The lookup is scoped by both the decrypted key and the caller's
                            ' CompanyKey, and its rows come back under data.table.
                            Dim infoRes As com.TheSilentGroup.Fluorine.ASObject = rm.getProjectStatusCodesData(infoReq)
                            dt = infoRes("data")("table")
                        Else
                            Me.errors.Add("-504")
                        End If
                    End If

                Else
                    ' With no projectStatusKey, the company's full status list is loaded from
                    ' data.list.
                    infoReq.clearParams()
                    infoReq.addParam("CompanyKey", Me.companyKey)
                    Dim infoRes As com.TheSilentGroup.Fluorine.ASObject = rm.loadProjectStatus(infoReq)
                    dt = infoRes("data")("list")
                End If

                ' isZap=1 wraps the rows as the only element of an outer ArrayList, so two rows
                ' give [[row1, row2]]; otherwise they are added as [row1, row2].
                If Me.u.OverrideBlank(Me.request.QueryString("isZap"), 0, "") = 1 Then

                    Dim zapItems As New ArrayList
                    zapItems.Add(Me.getArrayListFromDataTable(dt))
                    Me.data.Add("projectStatus", zapItems)

                Else
                    Me.data.Add("projectStatus", Me.getArrayListFromDataTable(dt))
                End If

            Catch ex As Exception
                Me.appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

        Public Overrides Sub postHandler()
            ' One importer is built per request and reused for every record.
            Dim rm As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.ProjectStatus, Me.companyKey, Me.userKey)

            Dim response As New com.TheSilentGroup.Fluorine.ASObject
            Dim result As New com.TheSilentGroup.Fluorine.ASObject
            Dim instance As New com.TheSilentGroup.Fluorine.ASObject

            ' Batches are capped at 100 records. Here both an oversize batch (-500) and an empty
            ' one (-501) answer BAD_REQUEST, and nothing is processed; these size errors use the
            ' name projectStatus, while per-record errors below use projectStatusCodes.
            If Me.parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", Me.responseErrors("-500", "projectStatus"))
                appendError(response)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            If Me.parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", Me.responseErrors("-501", "projectStatus"))
                appendError(response)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            ' Each record is processed on its own with fresh objects, so a failure adds an error
            ' entry and the loop continues, giving one entry per record.
            For Each obj As Object In parms("array")
                response = New com.TheSilentGroup.Fluorine.ASObject
                result = New com.TheSilentGroup.Fluorine.ASObject
                instance = New com.TheSilentGroup.Fluorine.ASObject
                addProjectStatusFields(instance, obj)
                ' Passing False here, against True in putHandler, is what separates the two write
                ' paths.
                result = rm.ProcessData(instance, False)
                ' A returned ProjectStatusKey is encrypted, the same form getHandler and
                ' deleteHandler decrypt from projectStatusKey.
                If result.ContainsKey("ProjectStatusKey") Then response.Add("projectStatusKey", Encrypt(result("ProjectStatusKey")))

                If result.ContainsKey("errors") Then
                    Dim itemResult As New com.TheSilentGroup.Fluorine.ASObject
                    ' gridKey is cleared for each record and set only for records with a
                    ' non-blank one.
                    gridKey = ""
                    If Me.u.OverrideBlank(obj("gridKey")).Length > 0 Then
                        gridKey = obj("gridKey")
                    End If
                    ' The error entry is built from the whole importer result with BAD_REQUEST;
                    ' the submitted record is not echoed.
                    itemResult.Add("error", responseErrors(result, "projectStatusCodes", StatusCodes.BAD_REQUEST))
                    appendError(itemResult)

                Else
                    ' A successful record echoes the submitted object next to its encrypted key.
                    response.Add("data", obj)
                    appendSuccess(response)
                End If
            Next

        End Sub

        Public Overrides Sub putHandler()
            ' Same flow as postHandler with True passed to ProcessData; all errors here, including
            ' the size errors, use the name projectStatusCodes.
            Dim rm As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.ProjectStatus, Me.companyKey, Me.userKey)

            Dim response As New com.TheSilentGroup.Fluorine.ASObject
            Dim result As New com.TheSilentGroup.Fluorine.ASObject
            Dim instance As New com.TheSilentGroup.Fluorine.ASObject

            If Me.parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", Me.responseErrors("-500", "projectStatusCodes"))
                appendError(response)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            If Me.parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", Me.responseErrors("-501", "projectStatusCodes"))
                appendError(response)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            For Each obj As Object In parms("array")
                response = New com.TheSilentGroup.Fluorine.ASObject
                result = New com.TheSilentGroup.Fluorine.ASObject
                instance = New com.TheSilentGroup.Fluorine.ASObject
                addProjectStatusFields(instance, obj)
                result = rm.ProcessData(instance, True)
                If result.ContainsKey("ProjectStatusKey") Then response.Add("projectStatusKey", Encrypt(result("ProjectStatusKey")))

                If result.ContainsKey("errors") Then
                    Dim itemResult As New com.TheSilentGroup.Fluorine.ASObject
                    ' As in postHandler, clearing first keeps an earlier failing record's gridKey
                    ' from carrying into this record's error.
                    gridKey = ""
                    If Me.u.OverrideBlank(obj("gridKey")).Length > 0 Then
                        gridKey = obj("gridKey")
                    End If
                    itemResult.Add("error", responseErrors(result, "projectStatusCodes", StatusCodes.BAD_REQUEST))
                    appendError(itemResult)

                Else
                    response.Add("data", obj)
                    appendSuccess(response)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Builds the importer input by pairing each PascalCase importer name with its camelCase
        ''' request key, so a request sending onHold fills OnHold; isImport comes from the handler.
        ''' </summary>
        Private Sub addProjectStatusFields(ByVal dest As com.TheSilentGroup.Fluorine.ASObject, ByVal src As Object)

            dest("isImport") = Me.isImport
            addField(dest, src, "ProjectStatusID", "projectStatusID")
            addField(dest, src, "ProjectStatus", "projectStatus")
            addField(dest, src, "DisplayOrder", "displayOrder")
            addField(dest, src, "Active", "active")
            addField(dest, src, "IncludeInForcast", "includeInForcast")
            addField(dest, src, "IsActive", "isActive")
            addField(dest, src, "TimeActive", "timeActive")
            addField(dest, src, "ExpenseActive", "expenseActive")
            addField(dest, src, "Locked", "locked")
            addField(dest, src, "OnHold", "onHold")
            addField(dest, src, "StatusCategory", "statusCategory")
            ' ProjectStatusKey is the only field mapped with the extra True argument to addField.
            addField(dest, src, "ProjectStatusKey", "projectStatusKey", True)
            ' CompanyKey comes from the handler's companyKey rather than from the submitted
            ' record.
            dest("CompanyKey") = Me.companyKey
            addField(dest, src, "LastModified", "lastModified")
            addField(dest, src, "DisplayName", "displayName")
        End Sub

    End Class
End Namespace
