' Serves company types through an API whose shared request state (request, parms, companyKey,
' userKey, errors, data) comes from APIBase. GET reads through the CompanyType module, returning
' either one record for a decrypted key or the whole list. DELETE is allowed only when an app
' setting permits it, and it sends the decrypted key to the same module as a one-item deleted
' batch. POST and PUT run identical batch logic: each line is mapped into an import object and
' passed to EDI.ProcessData. Keys arrive encrypted and are decrypted on the way in, and new keys
' are encrypted on the way out.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Framework.CommonObjects

Namespace WJAPP.API
Public Class CompanyTypes
    Inherits APIBase

    ''' <summary>
    ''' Stores the route path, which getHandler later splits through OverrideBlank.
    ''' </summary>
    Public Sub New(ByVal path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()
        ' convertBoolean falls back to False, so a missing or unparsable AllowAPIDeletes setting
        ' blocks every delete.
        If CBool(convertBoolean(GetAppSetting("AllowAPIDeletes"), False)) = False Then
            responseInvalid()
            Return
        End If

        Dim cm As New MELVOTRO.Modules.Admin.CM.CompanyType()

        Dim ro = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

        Dim tmpobj = New ASObject
        Dim tmpobj2 = New ASObject
        Try
            If request.QueryString.HasKeys() Then
                If request.QueryString("companyTypeKey") IsNot Nothing AndAlso request.QueryString("companyTypeKey").Length > 0 Then

                    ' Lets delete
                    Dim dm As New GALTEVIO.Framework.DataManager
                    Dim newLines As New ArrayList
                    Dim tmp As New ASObject
                    ' The client sends the key encrypted, so it is decrypted before it reaches the
                    ' module.
                    tmp("CompanyTypeKey") = Decrypt(request.QueryString("companyTypeKey"))
                    newLines.Add(tmp)
                    ' Only deletedItems is filled, so updateCompanyTypes receives a one-row batch
                    ' whose single action removes that record.
                    dm.deletedItems = newLines.ToArray
                    ro.clearParams()
                    ro.addParam("lines", dm.toASObject)
                    cm.updateCompanyTypes(ro)
                    tmpobj.Add("message", "Company Type Deleted.")
                    appendSuccess(tmpobj)
                Else
                    ' A key that is present but empty is reported as -504 instead of raising an
                    ' exception.
                    errors.Add("-504")
                End If
            Else
                errors.Add("-504")
            End If
        Catch ex As Exception
            ' Any exception from decryption or the module becomes a 500 error carrying the
            ' exception message, so nothing propagates to the caller.
            appendError("Unknown error: " & ex.Message, "", 500, Nothing)
        Finally

        End Try
    End Sub

    Public Overrides Sub getHandler()
        Dim ro = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim pathparts As Array = OverrideBlank(path).Split("/")
        Dim companyTypeKey As Long = 0

        Dim cm As New MELVOTRO.Modules.Admin.CM.CompanyType()
        Dim dt As New DataTable
        Try
            ' With no companyTypeKey, every company type is listed. With companyTypeKey, only that one
            ' record is returned.
            If request.QueryString("companyTypeKey") IsNot Nothing Then
                If request.QueryString("companyTypeKey") IsNot Nothing Then
                    ' An empty companyTypeKey value records -504 instead of falling back to the
                    ' full list, because only a fully absent key reaches the list branch.
                    If request.QueryString("companyTypeKey").Length > 0 Then
                        companyTypeKey = Decrypt(request.QueryString("companyTypeKey"))

                        ro.clearParams()
                        ro.addParam("companyTypeKey", companyTypeKey)
                        Dim result As ASObject = cm.getData(ro)
                        ' A single-record lookup returns its rows under data.table, while the full
                        ' list at the other branch comes back under data.list.
                        dt = result("data")("table")
                    Else
                        errors.Add("-504")
                    End If
                End If
            Else
                ro.clearParams()
                Dim result As ASObject = cm.loadCompanyTypes(ro)
                dt = result("data")("list")
            End If
            ' A missing isZap defaults to 0. When isZap is 1, the rows are wrapped in an outer
            ' list, so two rows come back as [[row1,row2]] rather than [row1,row2].
            If OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                Dim list As New ArrayList()
                list.Add(getArrayListFromDataTable(dt, Nothing, Nothing))
                data.Add("companyType", list)
            Else
                data.Add("companyType", getArrayListFromDataTable(dt, Nothing, Nothing))
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500, Nothing)
        Finally

        End Try
    End Sub

    Public Overrides Sub postHandler()
        Dim edipost = New EDI(EDI.ImportType.APICompanyTypes, companyKey, userKey)
        Dim resp = New ASObject
        Dim result = New ASObject
        Dim importobj = New ASObject
        ' The batch size is checked before any line is imported. With 101 lines the -500 error is
        ' returned and nothing is processed, and an empty array gives -501, both with status 400.
        If parms("array").Length > 100 Then
            resp.Clear()
            resp.Add("error", responseErrors("-500", "companytypes", Nothing))
            appendError(resp)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Return
        ElseIf parms("array").Length = 0 Then
            resp.Clear()
            resp.Add("error", responseErrors("-501", "companytypes", Nothing))
            appendError(resp)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Return
        Else
            ' Each line is imported independently, so a failure only skips that line and lines
            ' already processed stay imported.
            For Each line In parms("array")
                resp = New ASObject
                result = New ASObject
                importobj = New ASObject
                AddCompanyTypeFields(importobj, line)
                result = edipost.ProcessData(importobj, False)
                If result.ContainsKey("errors") Then
                    Dim tmpresp = New ASObject
                    If OverrideBlank(line("gridKey")).Length > 0 Then
                        ' gridKey is shared state and is overwritten only when the failing line
                        ' supplies a non-blank value.
                        gridKey = line("gridKey")
                    End If
                    tmpresp.Add("error", responseErrors(result, "companytypes", StatusCodes.BAD_REQUEST))
                    appendError(tmpresp)
                    Continue For
                End If
                If result.ContainsKey("CompanyTypeKey") Then
                    ' The generated key is returned encrypted, which matches what getHandler and
                    ' deleteHandler decrypt.
                    resp.Add("companyTypeKey", Encrypt(result("CompanyTypeKey")))
                End If
                resp.Add("data", line)
                appendSuccess(resp)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as postHandler line for line, so any change to validation or per-line
    ''' handling must be made in both.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim edipost = New EDI(EDI.ImportType.APICompanyTypes, companyKey, userKey)
        Dim resp = New ASObject
        Dim result = New ASObject
        Dim importobj = New ASObject
        If parms("array").Length > 100 Then
            resp.Clear()
            resp.Add("error", responseErrors("-500", "companytypes", Nothing))
            appendError(resp)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Return
        ElseIf parms("array").Length = 0 Then
            resp.Clear()
            resp.Add("error", responseErrors("-501", "companytypes", Nothing))
            appendError(resp)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Return
        Else
            For Each line In parms("array")
                resp = New ASObject
                result = New ASObject
                importobj = New ASObject
                AddCompanyTypeFields(importobj, line)
                result = edipost.ProcessData(importobj, False)
                If result.ContainsKey("errors") Then
                    Dim tmpresp = New ASObject
                    If OverrideBlank(line("gridKey")).Length > 0 Then
                        gridKey = line("gridKey")
                    End If
                    tmpresp.Add("error", responseErrors(result, "companytypes", StatusCodes.BAD_REQUEST))
                    appendError(tmpresp)
                    Continue For
                End If
                If result.ContainsKey("CompanyTypeKey") Then
                    resp.Add("companyTypeKey", Encrypt(result("CompanyTypeKey")))
                End If
                resp.Add("data", line)
                appendSuccess(resp)
            Next
        End If
    End Sub

    Private Sub AddCompanyTypeFields(dest As ASObject, src As Object)
        ' Each import object carries the handler's isImport flag alongside the single mapped
        ' field, the request's companyTypeName as CompanyTypeName.
        dest("isImport") = isImport
        addField(dest, src, "CompanyTypeName", "companyTypeName", False, Nothing)
    End Sub
End Class
End Namespace
