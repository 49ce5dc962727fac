' Serves an HTTP API resource for report groups, with one handler per verb that the APIBase base
' class dispatches to. GET reads one group by an encrypted key or reads the company's full list.
' DELETE is gated by an app setting and passes an encrypted key to the report group module. POST
' and PUT feed each row of a JSON array through an EDI importer, and every handler reports through
' the base class's appendSuccess and appendError instead of returning values.
Imports System.Web
Imports MELVOTRO
Imports MELVOTRO.Common
Imports MELVOTRO.Framework
Imports MELVOTRO.Framework.CommonObjects
Imports MELVOTRO.Framework.ModuleObjects
Imports MELVOTRO.Modules


Imports WJAPP.Master
Imports System.Web.Configuration
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WJFramework.DBAccess
Imports Chilkat
Imports WJFramework


Imports WJAPP.API
Imports com.TheSilentGroup.Fluorine
Imports System.Collections

Namespace WJAPP.API
Public Class ReportGroups : Inherits APIBase

    ''' <summary>
    ''' Keeps the remainder of the request path for the base class; getHandler splits it on slashes.
    ''' </summary>
    Public Sub New(path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()
        ' Deletes stay off unless the AllowAPIDeletes setting converts to True; a missing or
        ' unparsable value falls back to False, and the request is then answered as invalid with
        ' nothing else run.
        Dim canDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
        If (canDelete = False) Then
            responseInvalid()
            Exit Sub
        End If

        Dim rg As MELVOTRO.Modules.Admin.Company.ReportGroup = New MELVOTRO.Modules.Admin.Company.ReportGroup()
        Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim result As New ASObject

        Try
            ' Each of the three nested checks records the same -504 code on the base error list,
            ' so a caller cannot tell whether the query string, the key or its value was missing.
            If (request.QueryString.HasKeys() = True) Then
                If (request.QueryString("reportGroupKey") IsNot Nothing) Then
                    If (request.QueryString("reportGroupKey").Length > 0) Then
                        Dim keys As New ASObject
                        Dim parms As New ASObject

                        ' The decrypted key is nested as lines, then parms, then ReportGroupKey,
                        ' and this whole object is handed to updateReportGroup.
                        parms("ReportGroupKey") = Decrypt(request.QueryString("reportGroupKey"))
                        keys.Add("parms", parms)

                        ro.clearParams()
                        ro.addParam("lines", keys)
                        rg.updateReportGroup(ro)
                        result.Add("message", "Purchase Item Deleted.")
                        appendSuccess(result)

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
            ' Any exception, including a failed decrypt, becomes a single error entry instead of
            ' escaping the handler.
            appendError("Unknown error: " & ex.Message, "")

        Finally
            ro = Nothing
            rg = Nothing

        End Try
    End Sub

    Public Overrides Sub getHandler()
        Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim patharr() = u.OverrideBlank(path).Split("/")
        Dim reportGroupKey As Long = 0
        Dim result As ASObject
        Dim reportGroup As MELVOTRO.Modules.Admin.Company.ReportGroup = New MELVOTRO.Modules.Admin.Company.ReportGroup()
        Dim dt As New DataTable

        Try
            ' A query string without reportGroupKey, such as isZap alone, loads the full list.
            If (request.QueryString("reportGroupKey") IsNot Nothing) Then
                If (request.QueryString("reportGroupKey") IsNot Nothing) Then
                    If (request.QueryString("reportGroupKey").Length > 0) Then
                        reportGroupKey = Decrypt(request.QueryString("reportGroupKey"))
                        ro.clearParams()
                        ro.addParam("ReportGroupKey", reportGroupKey)
                        result = reportGroup.getData(ro)
                        ' A single group comes back under data.table, while the list branch reads
                        ' data.list; both end up as a DataTable for the shared output code below.
                        dt = result("data")("table")

                    Else
                        errors.Add("-504")
                    End If

                End If
            Else
                ro.clearParams()
                ro.addParam("CompanyKey", companyKey)
                result = reportGroup.loadReportGroups(ro)
                dt = result("data")("list")

            End If


            ' With isZap=1 the rows are wrapped once more, so reportGroup becomes a one-element
            ' array holding the row list, e.g. [[row1,row2]] instead of [row1,row2]. A missing
            ' isZap defaults to 0.
            If (u.OverrideBlank(request.QueryString("isZap"), 0) = 1) Then
                Dim al As New ArrayList()
                al.Add(getArrayListFromDataTable(dt))
                data.Add("reportGroup", al)
            Else
                data.Add("reportGroup", getArrayListFromDataTable(dt))
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "")

        Finally
            reportGroup = Nothing
        End Try
    End Sub

    Public Overrides Sub postHandler()
        Dim imp As New melvotro.Framework.CommonObjects.EDI(melvotro.Framework.CommonObjects.EDI.ImportType.ReportGroup, companyKey, userKey)
        Dim errors As New ASObject
        Dim result As New ASObject
        Dim temp As New ASObject

        ' Batches are capped at 100 rows: 101 rows yields -500 with status 429, and 0 rows yields
        ' -501 with status 400; in both cases no row is processed.
        If (parms("array").Length > 100) Then
            errors.Clear()
            errors.Add("error", responseErrors("-500", "reportGroups"))
            appendError(errors)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")

        ElseIf (parms("array").Length = 0) Then
            errors.Clear()
            errors.Add("error", responseErrors("-501", "reportGroups"))
            appendError(errors)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")

        Else
            ' Rows are imported one at a time and each gets its own success or error entry, so a
            ' failing row does not stop later rows.
            For Each ln In parms("array")
                errors = New ASObject
                result = New ASObject
                temp = New ASObject

                addReportGroupFields(temp, ln)
                ' Passing False here is the only difference from putHandler, which passes True.
                result = imp.ProcessData(temp, False)

                If (result.ContainsKey("ReportGroupKey")) Then
                    ' This local errors object serves as the success payload: it carries the
                    ' encrypted key and, when the row succeeds, the submitted row echoed back.
                    errors.Add("reportGroupKey", Encrypt(result("ReportGroupKey")))
                End If

                If (result.ContainsKey("errors")) Then
                    Dim error2 As New ASObject
                    ' gridKey is set before responseErrors runs. It is cleared for a failing row
                    ' without gridKey, so no value is carried over from an earlier row.
                    If (u.OverrideBlank(ln("gridKey")).Length > 0) Then
                        gridKey = ln("gridKey")
                    Else
                        gridKey = String.Empty
                    End If
                    error2.Add("error", responseErrors(result, "reportGroups", StatusCodes.BAD_REQUEST))
                    appendError(error2)
                Else
                    errors.Add("data", ln)
                    appendSuccess(errors)
                End If
            Next

        End If

    End Sub

    Public Overrides Sub putHandler()
        Dim imp As New melvotro.Framework.CommonObjects.EDI(melvotro.Framework.CommonObjects.EDI.ImportType.ReportGroup, companyKey, userKey)
        Dim errors As New ASObject
        Dim result As New ASObject
        Dim temp As New ASObject

        If (parms("array").Length > 100) Then
            errors.Clear()
            errors.Add("error", responseErrors("-500", "reportGroups"))
            appendError(errors)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")

        ElseIf (parms("array").Length = 0) Then
            errors.Clear()
            errors.Add("error", responseErrors("-501", "reportGroups"))
            appendError(errors)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")

        Else
            For Each ln In parms("array")
                errors = New ASObject
                result = New ASObject
                temp = New ASObject

                addReportGroupFields(temp, ln)
                ' Same flow as postHandler apart from the True argument; batch limits and per-row
                ' results work the same way.
                result = imp.ProcessData(temp, True)

                If (result.ContainsKey("ReportGroupKey")) Then
                    errors.Add("reportGroupKey", Encrypt(result("ReportGroupKey")))
                End If

                If (result.ContainsKey("errors")) Then
                    Dim error2 As New ASObject

                    ' gridKey is reset for rows without one, so an error is not tagged with an
                    ' earlier row's gridKey.
                    If (u.OverrideBlank(ln("gridKey")).Length > 0) Then
                        gridKey = ln("gridKey")
                    Else
                        gridKey = String.Empty
                    End If
                    error2.Add("error", responseErrors(result, "reportGroups", StatusCodes.BAD_REQUEST))
                    appendError(error2)

                Else
                    errors.Add("data", ln)
                    appendSuccess(errors)
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Builds the importer input for one row: the base class isImport flag plus groupName and
    ''' displayOrder copied into GroupName and DisplayOrder.
    ''' </summary>
    Private Sub addReportGroupFields(dest As ASObject, src As Object)
        dest("isImport") = isImport

        addField(dest, src, "GroupName", "groupName")
        addField(dest, src, "DisplayOrder", "displayOrder")

    End Sub
End Class
End Namespace
