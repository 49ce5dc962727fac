' Serves title rate sheets over the API on top of APIBase. GET loads one sheet by an encrypted
' query-string key and reshapes its header and line tables into one response record. DELETE
' removes one sheet, but only when the AllowAPIDeletes setting allows it. POST and PUT run a batch
' of sheets through the EDI import pipeline, one entry at a time. Incoming keys are decrypted
' before they reach TitleRateSheet or EDI, and keys sent back are encrypted again. Outcomes are
' reported through appendSuccess, appendError and the inherited errors collection, not through
' return values.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WJAPP.Framework.Data
Imports WJAPP.Framework
Imports WJAPP.Framework.ExportImport
Imports WJAPP.Framework.WebAppUtil
Imports System.Collections
Imports WJAPP.Constants

Imports GALTEVIO.Framework
Imports WJAPP.Framework.CommonFunctions
Imports WJAPP.CommonFunctions
Imports com.TheSilentGroup.Fluorine

Imports MELVOTRO.Framework.WebUI
Imports MELVOTRO.Framework.Data
Imports MELVOTRO.Framework.CommonObjects

Imports MELVOTRO.Modules.Admin.Billing
Imports System.Tuple

Namespace WJAPP.API
Public Class TitleRateSheetsX
    Inherits APIBase

    Public Sub New(path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()
        ' The request is rejected through responseInvalid before any query parsing unless the
        ' setting converts to True.
        Dim allowDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"))
        If Not allowDelete Then
            responseInvalid()
            Return
        End If

        Dim oTitleRateSheet As New TitleRateSheet
        Dim remoteObjReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim results As New ASObject

        Try
            ' All three failing checks (no query keys, no titleRateSheetKey, empty value) record
            ' the same -504 code.
            If request.QueryString.HasKeys() Then
                If Not request.QueryString("titleRateSheetKey") Is Nothing Then
                    If request.QueryString("titleRateSheetKey").Length > 0 Then
                        remoteObjReq.clearParams()
                        remoteObjReq.addParam("TitleRateSheetKey", Decrypt(request.QueryString("titleRateSheetKey")))
                        oTitleRateSheet.deleteTitleRateSheetDetails(remoteObjReq)
                        ' Success is reported as soon as deleteTitleRateSheetDetails returns
                        ' without throwing, because nothing it returns is inspected.
                        results.Add("message", "Source Deleted.")
                        appendSuccess(results)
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
            ' Any exception from Decrypt or the delete is reported with its message instead of
            ' propagating.
            appendError("Unknown error: " + ex.Message)
        Finally
        End Try
        Return

    End Sub

    Public Overrides Sub getHandler()
        Dim titleRateSheetKey As Int64 = 0
        Dim oTitleRateSheet As New TitleRateSheet
        Dim remoteObjReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim results As New ASObject
        Try
            If request.QueryString.HasKeys() Then
                ' When the query has no keys or the key is blank, the handler adds nothing to data
                ' or errors.
                If u.OverrideBlank(request.QueryString("titleRateSheetKey")).Length > 0 Then
                    titleRateSheetKey = Decrypt(request.QueryString("titleRateSheetKey"))

                    remoteObjReq.clearParams()
                    remoteObjReq.addParam("TitleRateSheetKey", titleRateSheetKey)
                    results = oTitleRateSheet.loadTitleRateSheetDetails(remoteObjReq)
                    ' Access is checked only after the load. On denial the loaded results are
                    ' cleared and replaced by a -905 error, so no sheet data leaves the handler.
                    If oTitleRateSheet.accessDenied Then
                        results.Clear()
                        results.Add("error", responseErrors("-905", "titleRateSheet"))
                        appendError(results)
                        Return
                    End If
                    data.Add("titleRateSheet", generateTitleRateSheetResponse(results("data")))
                End If
            End If
        Catch ex As Exception
            appendError("Unknown error: " + ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Expects data to hold "header" and "lines" DataTables. Header fields are copied under
    ''' camelCase names, and the whole lines table is converted by getArrayListFromDataTable without
    ''' filtering by header row. An empty header table yields an empty record.
    ''' </summary>
    Private Function generateTitleRateSheetResponse(data) As Object

        Dim record As New ASObject
        Dim arrRows As New ArrayList
        Dim fields As ASObject = New ASObject

        Dim tblHead As DataTable = data("header")
        For Each r As DataRow In tblHead.Rows
            ' The database key is encrypted on the way out, mirroring the Decrypt applied to
            ' incoming keys.
            record.Add("titleRateSheetKey", Encrypt(r("TitleRateSheetKey")))
            record.Add("rateSheetName", u.OverrideBlank(r("RateSheetName")))
            record.Add("active", u.OverrideBlank(r("Active")))
            record.Add("lastModified", u.OverrideBlank(r("LastModified")))

            Dim tblLines As DataTable = data("lines")
            record.Add("lines", getArrayListFromDataTable(tblLines))
        Next

        Return record
    End Function


    Public Overrides Sub postHandler()
        Dim ediType As MELVOTRO.Framework.CommonObjects.EDI.ImportType = MELVOTRO.Framework.CommonObjects.EDI.ImportType.TitleRateSheets
        Dim oEdi As New MELVOTRO.Framework.CommonObjects.EDI(ediType, companyKey, userKey)
        Dim child As New ASObject
        Dim result As New ASObject
        Dim cleanParams As New ASObject

        ' Batch size is bounded before any work starts. More than 100 entries gives -500 with 429
        ' Too Many Requests, and an empty array gives -501 with 400 Bad Request. In both cases no
        ' entry is processed.
        If parms("array").Length > 100 Then
            child.Clear()
            child.Add("error", responseErrors("-500", "titleratesheets"))
            appendError(child)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Return

        ElseIf parms("array").Length = 0 Then
            child.Clear()
            child.Add("error", responseErrors("-501", "titleratesheets"))
            appendError(child)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return

        End If
        ' Each entry is processed on its own: a failure records its error and moves on, so one
        ' response can mix successes and errors.
        For Each p As Object In parms("array")
            child = New ASObject
            result = New ASObject
            cleanParams = New ASObject

            addEntityFields(cleanParams, p)
            oEdi.parentChildMode = True
            result = oEdi.ProcessData(cleanParams)

            If result.ContainsKey("errors") Then
                Dim error1 As New ASObject
                ' gridKey is a shared field assigned only when the entry supplies a non-blank
                ' value, so otherwise it keeps whatever an earlier entry set.
                If u.OverrideBlank(p("gridKey")).Length > 0 Then
                    gridKey = p("gridKey")
                End If
                error1.Add("error", responseErrors(result, "titleratesheets", StatusCodes.BAD_REQUEST))
                appendError(error1)
                Continue For
            Else
                ' The encrypted key is returned only if the EDI result data contains
                ' TitleRateSheetKey. The caller's own entry is echoed back under "data".
                If result("data").ContainsKey("TitleRateSheetKey") Then
                    child.Add("titleRateSheetKey", Encrypt(result("data")("TitleRateSheetKey")))
                End If

                child.Add("data", p)
                appendSuccess(child)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same flow as postHandler, with the same ImportType, batch limits and per-entry handling. Any
    ''' difference between creating and updating rests inside ProcessData.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim ediType As MELVOTRO.Framework.CommonObjects.EDI.ImportType = MELVOTRO.Framework.CommonObjects.EDI.ImportType.TitleRateSheets
        Dim oEdi As New MELVOTRO.Framework.CommonObjects.EDI(ediType, companyKey, userKey)
        Dim child As New ASObject
        Dim result As New ASObject
        Dim cleanParams As New ASObject

        If parms("array").Length > 100 Then
            child.Clear()
            child.Add("error", responseErrors("-500", "titleratesheets"))
            appendError(child)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Return

        ElseIf parms("array").Length = 0 Then
            child.Clear()
            child.Add("error", responseErrors("-501", "titleratesheets"))
            appendError(child)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return

        End If
        For Each p As Object In parms("array")
            child = New ASObject
            result = New ASObject
            cleanParams = New ASObject

            addEntityFields(cleanParams, p)
            oEdi.parentChildMode = True
            result = oEdi.ProcessData(cleanParams)

            If result.ContainsKey("errors") Then
                Dim error1 As New ASObject
                If u.OverrideBlank(p("gridKey")).Length > 0 Then
                    gridKey = p("gridKey")
                End If
                error1.Add("error", responseErrors(result, "titleratesheets", StatusCodes.BAD_REQUEST))
                appendError(error1)
                Continue For
            Else
                If result("data").ContainsKey("TitleRateSheetKey") Then
                    child.Add("titleRateSheetKey", Encrypt(result("data")("TitleRateSheetKey")))
                End If

                child.Add("data", p)
                appendSuccess(child)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps one camelCase request entry into the PascalCase field names handed to the EDI import,
    ''' including a "details" array of child rows.
    ''' </summary>
    Private Sub addEntityFields(dest As ASObject, src As Object)
        dest("isImport") = isImport
        Dim childs As New ArrayList
        Dim child As New ASObject

        addField(dest, src, "RateSheetName", "rateSheetName")
        addField(dest, src, "Active", "active")

        If src.ContainsKey("details") Then
            Dim i As Integer = 0
            For Each d As ASObject In src("details")
                ' Each detail receives the parent's importMap, so child fields are mapped with the
                ' same map as the header.
                If src.ContainsKey("importMap") Then
                    d("importMap") = src("importMap")
                End If

                child = New ASObject
                ' The counter is decremented before use, so details get -1, -2, -3 and so on.
                ' Three details pass -1, -2 and -3 as the last addField argument for
                ' TitleRateSheetDetailKey.
                i -= 1
                addField(child, d, "TitleRateSheetDetailKey", "titleRateSheetDetailKey", False, i)
                addField(child, d, "ChildGridKey", "childGridKey")
                ' TitleKey is filled from titleID and then again from titleKey with an extra True
                ' argument; which value ends up stored depends on addField.
                addField(child, d, "TitleKey", "titleID")
                addField(child, d, "TitleKey", "titleKey", True)
                addField(child, d, "HourlyRate", "hourlyRate")
                childs.Add(child)
            Next
            ' Details are stored as a plain array rather than the ArrayList.
            dest.Add("details", childs.ToArray())
        End If
    End Sub
End Class
End Namespace
