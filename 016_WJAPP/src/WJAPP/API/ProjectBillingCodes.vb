' Serves REST-style requests for project billing codes on top of APIBase, with one handler per
' HTTP verb. Reads and deletes call the admin ProjectBillingCodes module with keys that arrive
' encrypted in the query string and are decrypted before use. Writes feed each record through the
' EDI importer of type ProjectBillCodes and return the saved key encrypted. Post and put share the
' same batch checks, field mapping and per-record reporting, and differ only in the flag passed to
' ProcessData. Results and failures go out through the base-class members appendSuccess,
' appendError, errors and data.
Imports WJFramework
Imports WJAPI
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API

    Public Class ProjectBillingCodes
        Inherits APIBase

        ''' <summary>
        ''' Keeps the request path on the instance for use by the handlers and the base class.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()

            ' Deletes stay disabled unless the AllowAPIDeletes app setting converts to true, with
            ' False given as the default; otherwise responseInvalid answers and nothing is
            ' deleted.
            Dim isDeletable As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
            If Not isDeletable Then
                responseInvalid()
                Exit Sub
            End If

            Dim rm As New MELVOTRO.Modules.Admin.Project.ProjectBillingCodes
            Dim parms As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)
            Dim response As New com.TheSilentGroup.Fluorine.ASObject
            Dim params As New com.TheSilentGroup.Fluorine.ASObject

            Try
                ' Three cases report the same code -504: no query string at all, no
                ' projectBillingStatusKey, or an empty one. Only a present, non-empty key reaches
                ' the delete.
                If Me.request.QueryString.HasKeys() Then

                    If Not Me.request.QueryString("projectBillingStatusKey") Is Nothing Then
                        If Me.request.QueryString("projectBillingStatusKey").Length > 0 Then
                            ' The key arrives encrypted in the query string and is decrypted
                            ' before the module receives it under ProjectBillingStatusKey.
                            Dim projectBillingStatusKey = Decrypt(Me.request.QueryString("projectBillingStatusKey"))
                            Dim infoStatus As New com.TheSilentGroup.Fluorine.ASObject

                            infoStatus("ProjectBillingStatusKey") = projectBillingStatusKey
                            rm.deleteProjectBillingStatusLine(infoStatus)

                            response.Add("message", "Project Billing Status Item Deleted.")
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
                ' carrying the exception message instead of leaving the handler.
                Me.appendError("Unknown error: " & ex.Message)
            Finally
            End Try

        End Sub

        Public Overrides Sub getHandler()

            Dim infoReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, Me.userKey)
            Dim parts As Array = Me.u.OverrideBlank(path).Split("/"c)
            ' Stays 0 unless a non-empty key is decrypted into it.
            Dim projectBillingKey As Long = 0
            Dim rm As New MELVOTRO.Modules.Admin.Project.ProjectBillingCodes
            Dim dt As New DataTable
            Try

                ' Only a projectBillingKey picks the single-record branch. A request with only
                ' isZap=1 loads the full list.
                If Not Me.request.QueryString("projectBillingKey") Is Nothing Then

                    ' This test repeats the outer one, so only the Length check chooses between
                    ' the lookup and -504; after -504, dt is still the empty DataTable created
                    ' above, and an empty list is still added to data.
                    If Not Me.request.QueryString("projectBillingKey") Is Nothing Then
                        If Me.request.QueryString("projectBillingKey").Length > 0 Then
                            projectBillingKey = Decrypt(Me.request.QueryString("projectBillingKey"))
                            infoReq.clearParams()
                            infoReq.addParam("ProjectBillingKey", projectBillingKey)
                            infoReq.addParam("CompanyKey", Me.companyKey)
                            ' The single-record lookup is scoped by both the decrypted key and the
                            ' caller's CompanyKey, and its rows come back under data.table.
                            Dim infoRes As com.TheSilentGroup.Fluorine.ASObject = rm.getData(infoReq)
                            dt = infoRes("data")("table")
                        Else
                            Me.errors.Add("-504")
                        End If
                    End If

                Else
                    ' With no projectBillingKey, the company's whole set is loaded, and its rows
                    ' come from data.list rather than data.table.
                    infoReq.clearParams()
                    infoReq.addParam("CompanyKey", Me.companyKey)
                    Dim infoRes As com.TheSilentGroup.Fluorine.ASObject = rm.loadProjectBillingStatus(infoReq)
                    dt = infoRes("data")("list")
                End If

                ' isZap=1 wraps the converted rows as the only element of an outer ArrayList, so
                ' two rows give [[row1, row2]]; any other value adds them directly as [row1,
                ' row2].
                If Me.u.OverrideBlank(Me.request.QueryString("isZap"), 0, "") = 1 Then

                    Dim zapItems As New ArrayList
                    zapItems.Add(Me.getArrayListFromDataTable(dt))
                    Me.data.Add("projectBillingCodes", zapItems)

                Else
                    Me.data.Add("projectBillingCodes", Me.getArrayListFromDataTable(dt))
                End If

            Catch ex As Exception
                Me.appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

        Public Overrides Sub postHandler()
            ' One importer is built per request and reused for every record in the batch.
            Dim rm As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.ProjectBillCodes, Me.companyKey, Me.userKey)

            Dim response As New com.TheSilentGroup.Fluorine.ASObject
            Dim result As New com.TheSilentGroup.Fluorine.ASObject
            Dim instance As New com.TheSilentGroup.Fluorine.ASObject

            ' Batches are capped at 100 records: 101 or more are refused whole with -500 and
            ' TOO_MANY_REQUESTS, and an empty array with -501 and BAD_REQUEST, before any record
            ' is processed. Exactly 100 passes.
            If Me.parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", Me.responseErrors("-500", "projectBillingCodes"))
                appendError(response)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Exit Sub
            End If

            If Me.parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", Me.responseErrors("-501", "projectBillingCodes"))
                appendError(response)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            ' Records are handled independently: a failing one adds an error entry and the loop
            ' goes on, so a batch can end with a mix of success and error entries, one per record.
            For Each obj As Object In parms("array")
                ' Fresh response, result and instance objects keep one record's fields and key out
                ' of the next record's entry.
                response = New com.TheSilentGroup.Fluorine.ASObject
                result = New com.TheSilentGroup.Fluorine.ASObject
                instance = New com.TheSilentGroup.Fluorine.ASObject
                addProjectBillingCodeFields(instance, obj)
                ' Passing False here, against True in putHandler, is the only difference between
                ' the two write paths.
                result = rm.ProcessData(instance, False)
                ' A returned ProjectBillingKey is encrypted before it goes out, the same form
                ' getHandler decrypts from projectBillingKey.
                If result.ContainsKey("ProjectBillingKey") Then response.Add("projectBillingKey", Encrypt(result("ProjectBillingKey")))

                If result.ContainsKey("errors") Then
                    Dim itemResult As New com.TheSilentGroup.Fluorine.ASObject
                    If Me.u.OverrideBlank(obj("gridKey")).Length > 0 Then
                        gridKey = obj("gridKey")
                    End If
                    ' The error entry is built from the whole importer result with BAD_REQUEST;
                    ' the submitted record is not echoed on this path.
                    itemResult.Add("error", responseErrors(result, "projectBillingCodes", StatusCodes.BAD_REQUEST))
                    appendError(itemResult)

                Else
                    ' A successful record echoes the submitted object as given, alongside its
                    ' encrypted key.
                    response.Add("data", obj)
                    appendSuccess(response)
                End If
            Next

        End Sub

        Public Overrides Sub putHandler()
            ' Same flow as postHandler, with the same limits and codes, but ProcessData gets True.
            Dim rm As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.ProjectBillCodes, Me.companyKey, Me.userKey)

            Dim response As New com.TheSilentGroup.Fluorine.ASObject
            Dim result As New com.TheSilentGroup.Fluorine.ASObject
            Dim instance As New com.TheSilentGroup.Fluorine.ASObject

            If Me.parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", Me.responseErrors("-500", "projectBillingCodes"))
                appendError(response)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Exit Sub
            End If

            If Me.parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", Me.responseErrors("-501", "projectBillingCodes"))
                appendError(response)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            For Each obj As Object In parms("array")
                response = New com.TheSilentGroup.Fluorine.ASObject
                result = New com.TheSilentGroup.Fluorine.ASObject
                instance = New com.TheSilentGroup.Fluorine.ASObject
                addProjectBillingCodeFields(instance, obj)
                result = rm.ProcessData(instance, True)
                If result.ContainsKey("ProjectBillingKey") Then response.Add("projectBillingKey", Encrypt(result("ProjectBillingKey")))

                If result.ContainsKey("errors") Then
                    Dim itemResult As New com.TheSilentGroup.Fluorine.ASObject
                    If Me.u.OverrideBlank(obj("gridKey")).Length > 0 Then
                        gridKey = obj("gridKey")
                    End If
                    itemResult.Add("error", responseErrors(result, "projectBillingCodes", StatusCodes.BAD_REQUEST))
                    appendError(itemResult)

                Else
                    response.Add("data", obj)
                    appendSuccess(response)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Builds the importer input: isImport comes from the handler, and each addField pairs a
        ''' PascalCase importer name with its camelCase request key, so a request sending
        ''' displayOrder fills DisplayOrder.
        ''' </summary>
        Private Sub addProjectBillingCodeFields(ByVal dest As com.TheSilentGroup.Fluorine.ASObject, ByVal src As Object)

            dest("isImport") = Me.isImport
            addField(dest, src, "ProjectBillingStatusID", "projectBillingStatusID")
            addField(dest, src, "ProjectBillingStatus", "projectBillingStatus")
            addField(dest, src, "DisplayOrder", "displayOrder")
            addField(dest, src, "Active", "active")
        End Sub

    End Class
End Namespace
