' Lays out a media billing report at run time. Two public integer flags, which must be set before
' the report starts, decide whether some detail columns are hidden, with their space given to
' neighbouring columns, and whether the worksheet column appears. Each detail row then grows only
' when its InvoiceDetails field has text.
Imports GALTEVIO.Data.Core
Imports Milaria.Common.StringExtensions
Namespace Reports.StandardReports
Public Class rptMediaBilling
    ''' <summary>
    ''' A value of 1 hides the line number, name, account manager and order program columns.
    ''' </summary>
    Public miHideDetails As Integer
    Public miShowWorksheet As Integer = 0

    Private Sub rptMediaBilling_ReportStart(sender As Object, e As System.EventArgs) Handles Me.ReportStart
        Me.txtDatePrinted.Text = Me.datePrinted
        If miHideDetails = 1 Then
            Me.lblLineNumber.Visible = False
            Me.txtLineNumber.Visible = False
            Me.lblName.Visible = False
            Me.txtName.Visible = False

            Me.lblAcctMgr.Visible = False
            Me.txtAcctMgr.Visible = False
            Me.lblOrderProgram.Visible = False
            Me.txtOrderProgram.Visible = False


            ' Hidden controls keep their Width, so their space is folded in; widths of 1, 0.5 and
            ' 1.5 give 3.
            Me.lblOrderNumber.Width = Me.lblOrderNumber.Width + Me.lblLineNumber.Width + Me.lblName.Width
            Me.txtOrderNumber.Width = Me.txtOrderNumber.Width + Me.txtLineNumber.Width + Me.txtName.Width

            Me.lblEstimateName.Width = Me.lblEstimateName.Width + Me.lblAcctMgr.Width + Me.lblOrderProgram.Width
            Me.txtEstimateName.Width = Me.txtEstimateName.Width + Me.txtAcctMgr.Width + Me.txtOrderProgram.Width

            ' These run after the widening, so each column starts where the widened one before it
            ' ends.
            Me.lblEstimateName.Left = Me.lblOrderNumber.Left + Me.lblOrderNumber.Width
            Me.txtEstimateName.Left = Me.txtOrderNumber.Left + Me.txtOrderNumber.Width

            Me.lblStartDate.Left = Me.lblEstimateName.Left + Me.lblEstimateName.Width
            Me.txtStartDate.Left = Me.txtEstimateName.Left + Me.txtEstimateName.Width

            Me.lblEndDate.Left = Me.lblStartDate.Left + Me.lblStartDate.Width
            Me.txtEndDate.Left = Me.txtStartDate.Left + Me.txtStartDate.Width

        End If
        If miShowWorksheet = 1 Then
            Me.lblWorksheet.Visible = True
            Me.txtWorksheet.Visible = True
        End If
    End Sub

    Private Sub Detail1_Format(sender As Object, e As System.EventArgs) Handles Detail1.Format
        ' Rows with empty InvoiceDetails drop the second line and stay one text row high.
        If m.OverrideNull(Me.Fields("InvoiceDetails"), "").Length = 0 Then
            Me.txtInvoiceDetails.Height = 0
            Me.Detail1.Height = Me.txtOrderNumber.Height
        Else
            Me.txtInvoiceDetails.Height = 0.2!
            Me.Detail1.Height = Me.txtOrderNumber.Height + Me.txtInvoiceDetails.Height
        End If
    End Sub


End Class
End Namespace
