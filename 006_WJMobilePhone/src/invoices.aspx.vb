' Shows a client invoice as a report on a mobile page. After request checks, a "view" call loads
' the invoice header by key and runs a report. reportScript then wraps the report's file name in a
' script call.
Imports GALTEVIO.Modules
Imports com.TheSilentGroup.Fluorine

Public Class invoices
    Inherits GALTEVIO.Framework.MobilePage

    Protected key As Long
    Protected fileName As String
    Dim ds As DataSet
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Stops here when initRequest returns False, before any user or invoice data is loaded.
        If initRequest(True) = False Then Return
        s.Load("user", userKey, False)
        key = u.OverrideBlank(parms("key"), 0L, "")

        Select Case methodName
            Case "view"
                setData()
            Case Else

        End Select
    End Sub

    Private Sub setData()
        Dim wb As New Billing.ClientInvoice
        ds = New DataSet

        ro.clearParams()
        ro.addParam("InvoiceKey", key)
        Dim asob As ASObject = wb.getData(ro)

        Dim dt As DataTable

        ' The header table is expected under data/header in the object that getData returns.
        dt = asob("data")("header")
        If dt IsNot Nothing Then
            dt.TableName = "header"
            ds.Tables.Add(dt.Copy)
            ' This reads the first row, so the header table must not be empty.
            row = dt.Rows(0)

        End If

        'define the report 
        runReport()
    End Sub

    Protected Function reportScript() As String
        ' This relies on runReport having set fileName first; otherwise the quotes enclose
        ' nothing.
        Return "<script language=javascript>u.openReport('" & fileName & "');</script>"
    End Function

    Protected Sub runReport()

        ' The report receives the invoice key as its EstimateKey parameter.
        AddParam("EstimateKey", key)
        fileName = RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectEstimate, True, Nothing)

    End Sub
End Class
