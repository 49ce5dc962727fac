' Builds the header and footer behaviour of a report that lists invoices applied against a
' purchase order. At report start it applies the configured font size and decides whether the
' applied-amount header shows. It then styles the invoice-total header border from
' miHeaderBorderStyle and copies that border onto the invoice date, applied amount and invoice
' number headers. It also removes currency formats when mbRemoveCurrencyFormats is set. Each group
' footer shows the purchase order total less the applied total.
Imports System.Drawing
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Partial Public Class rptPurchaseOrderVoucherApplied
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' Runs after InitializeComponent so the controls exist; the string is a map keyed by four
		' text box names, each with an empty entry.
		loadLanguage("{'txtAppliedAmount':{},'txtInvoiceNumber':{},'txtAppliedVITotal':{},'txtInvoiceTotal':{}}")
	End Sub

	Private Sub rptPurchaseOrderVoucherApplied_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ApplyConfiguredFontSize()
        ' The applied-amount header is shown when either the invoice date or the invoice total
        ' header is visible, and hidden only when both are hidden.
        If lblInvoiceDate.Visible = True Or lblInvoiceTotal.Visible = True Then
            lblAppliedAmount.Visible = True ' Setting the visible property true
        Else
            lblAppliedAmount.Visible = False ' Setting the visible property false
        End If
        ' Only values 1, 2 and 3 change the border; any other value leaves lblInvoiceTotal with
        ' its designed border, which is still copied to the other headers below.
        Select Case Me.miHeaderBorderStyle
            Case 1
                'no border, with transparent background color
                With Me.lblInvoiceTotal.Border
                    .TopColor = Color.Transparent
                    .TopStyle = BorderLineStyle.None
                    .LeftColor = Color.Transparent
                    .LeftStyle = BorderLineStyle.None
                    .RightColor = Color.Transparent
                    .RightStyle = BorderLineStyle.None
                    .BottomColor = Color.Transparent
                    .BottomStyle = BorderLineStyle.None
                End With
            Case 2
                'no border, with underline
                With Me.lblInvoiceTotal.Border
                    .TopColor = Color.Transparent
                    .TopStyle = BorderLineStyle.None
                    .LeftColor = Color.Transparent
                    .LeftStyle = BorderLineStyle.None
                    .RightColor = Color.Transparent
                    .RightStyle = BorderLineStyle.None
                    .BottomColor = Color.Black
                    .BottomStyle = BorderLineStyle.Solid
                End With
            Case 3
                'box border
                With Me.lblInvoiceTotal.Border
                    .TopColor = Color.Black
                    .TopStyle = BorderLineStyle.Solid
                    .LeftColor = Color.Black
                    .LeftStyle = BorderLineStyle.Solid
                    .RightColor = Color.Black
                    .RightStyle = BorderLineStyle.Solid
                    .BottomColor = Color.Black
                    .BottomStyle = BorderLineStyle.Solid
                End With
        End Select

        ' This copy must come after the Select Case so that all four header labels end with the
        ' same border, whichever case ran.
        With Me.lblInvoiceDate.Border
            .TopColor = Me.lblInvoiceTotal.Border.TopColor
            .TopStyle = Me.lblInvoiceTotal.Border.TopStyle
            .LeftColor = Me.lblInvoiceTotal.Border.LeftColor
            .LeftStyle = Me.lblInvoiceTotal.Border.LeftStyle
            .RightColor = Me.lblInvoiceTotal.Border.RightColor
            .RightStyle = Me.lblInvoiceTotal.Border.RightStyle
            .BottomColor = Me.lblInvoiceTotal.Border.BottomColor
            .BottomStyle = Me.lblInvoiceTotal.Border.BottomStyle
        End With

        With Me.lblAppliedAmount.Border
            .TopColor = Me.lblInvoiceTotal.Border.TopColor
            .TopStyle = Me.lblInvoiceTotal.Border.TopStyle
            .LeftColor = Me.lblInvoiceTotal.Border.LeftColor
            .LeftStyle = Me.lblInvoiceTotal.Border.LeftStyle
            .RightColor = Me.lblInvoiceTotal.Border.RightColor
            .RightStyle = Me.lblInvoiceTotal.Border.RightStyle
            .BottomColor = Me.lblInvoiceTotal.Border.BottomColor
            .BottomStyle = Me.lblInvoiceTotal.Border.BottomStyle
        End With

        With Me.lblInvoiceNumber.Border
            .TopColor = Me.lblInvoiceTotal.Border.TopColor
            .TopStyle = Me.lblInvoiceTotal.Border.TopStyle
            .LeftColor = Me.lblInvoiceTotal.Border.LeftColor
            .LeftStyle = Me.lblInvoiceTotal.Border.LeftStyle
            .RightColor = Me.lblInvoiceTotal.Border.RightColor
            .RightStyle = Me.lblInvoiceTotal.Border.RightStyle
            .BottomColor = Me.lblInvoiceTotal.Border.BottomColor
            .BottomStyle = Me.lblInvoiceTotal.Border.BottomStyle
        End With

        ' Runs last in ReportStart, after all header styling, and is passed the whole report.
        If Me.mbRemoveCurrencyFormats Then
            removeCurrencyFormats(Me)
        End If
    End Sub

	Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

	End Sub

	Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
		' The net open amount is mlPurchaseOrderTotal minus whatever txtAppliedVITotal holds when
		' the footer formats. For example, a total of 1000 with 350 applied shows 650.
		Me.txtNetOpenAmount.Value = Me.mlPurchaseOrderTotal - Me.txtAppliedVITotal.Value
	End Sub
End Class
End Namespace
