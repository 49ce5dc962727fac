' Shows one purchasing voucher on a mobile page. Page_Load reads the VoucherKey parameter and,
' only for the "view" and "approve" methods, calls setData to fill the shared DataSet.
' renderDetail reads that DataSet, so setData must run first in the same request.
#Region "Imports"
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
#End Region

Public Class vouchers
    Inherits MobilePage

#Region "Class Variables"
    Protected key As Long
    Private ds As DataSet
#End Region

#Region "Page Events"
    ''' <summary>
    ''' Initializes the page and loads the data to be displayed
    ''' </summary>
    ''' <param name="sender">Object sending the event</param>
    ''' <param name="e">Event arguments</param>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not initRequest(True) Then Exit Sub
        s.Load("user", userKey, False)
        ' 0L is passed as the fallback value for the VoucherKey parameter.
        key = u.OverrideBlank(parms("VoucherKey"), 0L, "")
        Select Case methodName
            Case "view", "approve"
                setData()
        End Select
    End Sub
#End Region

#Region "Private Methods"
    Private Sub setData()
        Dim vch As New GALTEVIO.Modules.Purchasing.Voucher
        ds = New DataSet
        ro.clearParams()
        ro.addParam("VoucherKey", key)
        Dim rs As ASObject = vch.getData(ro)
        Dim dt As DataTable = rs("data")("header")
        If Not dt Is Nothing Then
            dt.TableName = "header"
            ' Copy gives a table with no owning DataSet, which Tables.Add requires; the header
            ' goes in first so it becomes Tables(0).
            ds.Tables.Add(dt.Copy())
        End If
        dt = rs("data")("details")
        If Not dt Is Nothing Then
            dt.TableName = "details"
            ds.Tables.Add(dt.Copy())
        End If
        ' row is set to the first row of the first table added.
        row = ds.Tables(0).Rows(0)
    End Sub

    Protected Function renderDetail() As String
        Dim html As String = ""
        ' Details are at index 1 because setData adds them after the header.
        Dim dt As DataTable = ds.Tables(1)
        For Each r As DataRow In dt.Rows
            ' Text fields go through encodeField; quantity and costs are formatted with s.Culture
            ' to two decimals.
            html = html & "<li class=""item white gradient""><h4>" & encodeField(r("ProjectNumber")) & "-" & encodeField(r("ProjectName")) & "</h4>" _
            & "<h4>" & encodeField(r("TaskID")) & "-" & encodeField(r("TaskName")) & "</h4>" _
            & "<h4>" & encodeField(r("ItemID")) & "-" & encodeField(r("ItemName")) & "</h4>" _
            & "<h4>" & encodeField(r("ShortDescription")) & "</h4><hr />" _
            & "<div class='sidelabel'>Quantity<span>" & u.FormatNumber(r("Quantity"), s.Culture, 2) & "</span></div>" _
            & "<div class='sidelabel'>Unit Cost<span>" & u.FormatCurrency(r("UnitCost"), s.Culture, 2) & "</span></div>" _
            & "<div class='sidelabel'>Net<span>" & u.FormatCurrency(r("BillableCost"), s.Culture, 2) & "</span></div>" _
            & "</li>"
        Next
        Return html
    End Function

    Private Function encodeField(ByVal value As Object) As String
        ' Nothing and DBNull both render as an empty string; any other value is converted to text
        ' and HTML-encoded.
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Server.HtmlEncode(Convert.ToString(value))
    End Function
#End Region
End Class
