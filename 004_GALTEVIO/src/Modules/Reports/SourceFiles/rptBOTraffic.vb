' Fills the report's header fields when the report starts, reading each value from the
' purchase-order row in mrPO with nulls replaced by empty text. It builds two address blocks, the
' station one with the contact as its first line, and ends each with optional phone and fax lines.
' It then looks up the client name through a stored procedure keyed on the purchase order key.
' mrPO must be assigned before the report runs, since ReportStart reads it straight away.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Namespace Modules.Reports.SourceFiles
Public Class rptBOTraffic

    ' Init our objects
    Dim d As New Framework.DAL
    Dim u As New Framework.Utilities

    ' Declare our passed variables
    Public mrPO As DataRowView

    Private row As DataRow


    Private Sub rptBOTraffic_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart


        'purchase order address
        txtPOAddress.Text = Common.FormatAddress(u.OverrideNull(mrPO("Address1"), ""), u.OverrideNull(mrPO("Address2"), ""), u.OverrideNull(mrPO("Address3"), ""), u.OverrideNull(mrPO("City"), ""), u.OverrideNull(mrPO("State"), ""), u.OverrideNull(mrPO("PostalCode"), ""), u.OverrideNull(mrPO("Country"), ""))

        'contact
        If u.OverrideNull(mrPO("Contact"), "").Length > 0 Then
            ' The contact is prepended after the address is formatted, so it becomes the block's
            ' first line.
            txtPOAddress.Text = u.OverrideNull(mrPO("Contact"), "") & vbNewLine & txtPOAddress.Text
        End If


        ' Phone and fax are appended after the contact step, so they always follow the address
        ' lines.
        txtPOAddress.Text = FormatPhoneFax(txtPOAddress.Text, u.OverrideNull(mrPO("StationPhone"), "").Trim, _
                    u.OverrideNull(mrPO("StationFax"), "").Trim)


        'company address
        txtAddress.Text = Common.FormatAddress(u.OverrideNull(mrPO("CAddress1"), ""), u.OverrideNull(mrPO("CAddress2"), ""), u.OverrideNull(mrPO("CAddress3"), ""), u.OverrideNull(mrPO("CCity"), ""), u.OverrideNull(mrPO("CState"), ""), u.OverrideNull(mrPO("CPostalCode"), ""), u.OverrideNull(mrPO("CCountry"), ""))
        txtAddress.Text = FormatPhoneFax(txtAddress.Text, u.OverrideNull(mrPO("CPhone"), "").Trim, _
                                         u.OverrideNull(mrPO("CFax"), "").Trim)
        txtCompanyName.Text = u.OverrideNull(mrPO("CompanyName"), "")

        txtVendorName.Text = u.OverrideNull(mrPO("VendorName"), "")

        txtPurchaseOrderNumber.Text = u.OverrideNull(mrPO("PurchaseOrderNumber"), "")
        txtHeaderProjectNumber.Text = u.OverrideNull(mrPO("HeaderProjectNumber"), "")

        txtPODate.Value = u.OverrideNull(mrPO("PODate"), "")
        txtOrderedBy.Text = u.OverrideNull(mrPO("OrderedBy"), "")
        txtStationName.Text = u.OverrideNull(mrPO("StationName"), "")
        txtRevision.Text = u.OverrideNull(mrPO("Revision"), "")


        d.RemoveParameters(False)
        ' A null purchase order key is sent as 0.
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideNull(mrPO("PurchaseOrderKey"), 0L), 0, 0)
        row = d.ExecuteDataRow("sptPurchaseOrderGetClient")
        txtClientName.Text = u.OverrideNull(row("CompanyName"))


    End Sub


    ''' <summary>
    ''' Adds a "Ph:" or "Fax:" line only when that value is non-empty, so phone "123" with an empty
    ''' fax adds just the line "Ph: 123".
    ''' </summary>
    Private Function FormatPhoneFax(ByVal addrBlock As String, ByVal phone As String, ByVal fax As String) As String

        If phone.Length > 0 Then addrBlock = addrBlock & vbNewLine & "Ph: " & phone
        If fax.Length > 0 Then addrBlock = addrBlock & vbNewLine & "Fax: " & fax

        Return addrBlock

    End Function


End Class
End Namespace
