' Event handlers that tailor an admin invoice layout to each record. At report start they compose
' the remittance note, the prepayment savings line, the quote or invoice headings and picture, the
' paid or declined stamps, and a multi-line address block from the bound fields. During detail
' formatting the word invoice in TextBox4 becomes quote for quotes. The group footer replaces the
' tax text with Tax Exempt or $0.00.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports.Document

Namespace Reports.StandardReports
Partial Public Class rptAdminInvoice
    Inherits GrapeCity.ActiveReports.SectionReport

    Private Sub invoice_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Dim note1 As String = "Please remit payment in US Dollars to:" & vbCrLf
        note1 &= "Example Billing Co., 100 Sample Street, Springfield, ST 00000" & vbCrLf & vbCrLf
        Dim addressBlock As String = ""
        ' Quote equal to 1 marks a quote; a null Quote reads as 0 and is treated as an invoice
        ' here and in the later checks.
        If u.OverrideNull(Me.Fields("Quote").Value, 0) = 1 Then
            note1 &= "If you have any questions regarding this quote, please call 555.010.0100 ext 6." & vbCrLf & vbCrLf
        Else
            note1 &= "If you have any questions regarding this invoice, please call 555.010.0100 ext 6." & vbCrLf & vbCrLf
        End If
        note1 &= "Any terms and conditions contained in a PO issued by client will not apply, and will be superseded by client’s Evrebex contract."

        lblAddress.Text = note1
        ' The savings line appears only when there is no PrepayKey and the discount exceeds 9.99,
        ' so an amount of 9.99 shows nothing. Otherwise both prepay labels are blanked.
        If u.OverrideNull(Me.Fields("PrepayKey").Value, 0) = 0 And u.OverrideNull(Me.Fields("PrepayDiscountAmount").Value, 0, 2) > 9.99 Then
            Me.lblPrepay1.Text = "You could have saved up to $" & CStr(u.OverrideNull(Me.Fields("PrepayDiscountAmount").Value, 0, 2)) & " on this invoice with an annual prepayment."
        Else
            Me.lblPrepay1.Text = ""
            Me.lblPrepay2.Text = ""
        End If
        If u.OverrideNull(Me.Fields("Quote").Value, 0) = 1 Then
            Picture3.Visible = True
            Picture2.Visible = False
            Label2.Text = "Quote Number"
            Label8.Text = "Quote Date"
        Else
            Picture2.Visible = True
            Picture3.Visible = False
        End If

        ' A null PaidReference means unpaid. The paid labels then appear, reading DECLINED in red,
        ' only when DeclinedCount is exactly 1, and the reference is hidden. Any reference value
        ' shows both paid labels with their designed text plus the reference.
        If IsDBNull(Me.Fields("PaidReference").Value) Then
            If u.OverrideNull(Me.Fields("DeclinedCount").Value, 0) = 1 Then
                lblPaid.Visible = True
                lblPaid2.Visible = True
                lblPaid.Text = "DECLINED"
                lblPaid2.Text = "DECLINED"
                lblPaid.ForeColor = Color.Red
                lblPaid2.ForeColor = Color.Red
            Else
                lblPaid.Visible = False
                lblPaid2.Visible = False
            End If
            lblPaidReference.Visible = False
            txtPaidReference.Visible = False
        Else
            lblPaid.Visible = True
            lblPaid2.Visible = True
            lblPaidReference.Visible = True
            txtPaidReference.Visible = True
            txtPaidReference.Text = Me.Fields("PaidReference").Value
        End If
        ' Each non-blank part starts a new line after earlier text, so Address1 'A', City 'C',
        ' State 'S' and PostalCode 'P' give 'A' then 'C, S  P'.
        If u.OverrideBlank(Me.Fields("Address1").Value).Length > 0 Then
            If addressBlock.Length > 0 Then
                addressBlock &= vbCrLf
            End If
            addressBlock &= Me.Fields("Address1").Value
        End If
        If u.OverrideBlank(Me.Fields("Address2").Value).Length > 0 Then
            If addressBlock.Length > 0 Then
                addressBlock &= vbCrLf
            End If
            addressBlock &= Me.Fields("Address2").Value
        End If
        If u.OverrideBlank(Me.Fields("Address3").Value).Length > 0 Then
            If addressBlock.Length > 0 Then
                addressBlock &= vbCrLf
            End If
            addressBlock &= Me.Fields("Address3").Value
        End If
        If u.OverrideBlank(Me.Fields("City").Value).Length > 0 Then
            If addressBlock.Length > 0 Then
                addressBlock &= vbCrLf
            End If
            addressBlock &= Me.Fields("City").Value
        End If
        ' State joins City after a comma; without a City it starts its own line.
        If u.OverrideBlank(Me.Fields("State").Value).Length > 0 Then
            If u.OverrideBlank(Me.Fields("City").Value).Length > 0 Then
                addressBlock &= ", "
            ElseIf addressBlock.Length > 0 Then
                addressBlock &= vbCrLf
            End If
            addressBlock &= Me.Fields("State").Value
        End If
        ' The postal code always stays on the current line, separated by two spaces.
        If u.OverrideBlank(Me.Fields("PostalCode").Value).Length > 0 Then
            If addressBlock.Length > 0 Then
                addressBlock &= "  "
            End If
            addressBlock &= Me.Fields("PostalCode").Value
        End If
        txtAddress.Value = addressBlock
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        If u.OverrideNull(Me.Fields("Quote").Value, 0) = 1 Then
            ' String.Replace is case-sensitive, so only the lowercase word invoice is changed.
            TextBox4.Text = TextBox4.Text.Replace("invoice", "quote")
        End If
    End Sub

    Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
        ' TaxExempt takes priority over a negative tax amount; a zero or positive amount leaves
        ' TextBox10 as bound.
        If u.OverrideNull(Me.Fields("TaxExempt").Value, 0) = 1 Then
            TextBox10.Text = "Tax Exempt"
        ElseIf u.OverrideNull(Me.Fields("SalesTaxAmount").Value, 0) < 0 Then
            TextBox10.Text = "$0.00"
        End If
    End Sub
End Class
End Namespace
