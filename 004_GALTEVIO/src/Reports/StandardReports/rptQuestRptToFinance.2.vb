Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section

Imports WJArchiving
Imports System.Text.RegularExpressions
Imports GALTEVIO.Text.StringExt

Namespace Reports.StandardReports
Partial Public Class rptQuestRptToFinance
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase


    Private Sub rptQuestRptToFinance_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

        setLayout(Me, localize("|36063|Quest Vendor Invoice Data - For Transmission to Finance|"))

    End Sub
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format

        txtInvoiceNumber.Text = Me.Fields("InvoiceNumber").Value.ToString.Trim

        Dim VoucherDetailKey As Int64
        ' A null key becomes 0, so the filter below always gets a number. For key 1234 the filter
        ' reads "VoucherDetailKey = 1234".
        VoucherDetailKey = OverrideNull(Me.Fields("VoucherDetailKey").Value, 0)
        voucherKey = OverrideNull(Me.Fields("VoucherKey").Value, 0)

        'Get all the attachments that have been tagged to the given detail, up to a max of 10   (lesson to self -- next time, make better use of collections, as you might not need quite so many global variables)
        Dim sAttachment As String
        Dim sLink As String

        dvAttDetails.RowFilter = "VoucherDetailKey = " & VoucherDetailKey

        ' The ten detail text boxes are reused for every detail row. Without clearing them, a row
        ' with fewer attachments would still show the extra links of the row before it.
        ClearLinks()

        Dim counter As Int64 = 0
        ' Rows come in the view's current order, and the first row goes to slot 1. That is why
        ' counter starts at 0 and is raised before SetLinks is called.
        For Each drv In dvAttDetails
            counter += 1
            sLink = OverrideNull(drv.Item("URLLink"), "")
            sAttachment = OverrideNull(drv.Item("FileName"), "")
            SetLinks(sAttachment, sLink, counter)
        Next

    End Sub

    ''' <summary>
    ''' Maps attachment number 1 to 10 onto the matching detail text box. Numbers above 10 are
    ''' dropped without notice, and 0 or below match no case.
    ''' </summary>
    Private Sub SetLinks(ByVal fileName As String, ByVal url As String, ByVal iAttNumber As Int64)

        '@DESIGN, this is hardcoded to 10, but underlying data/DB functions for pulling this data do limit is to 10, so they match, 
        ' if that changes, this will become a bottleneck, so something smarter and more generic.
        If iAttNumber > 10 Then Exit Sub

        Select Case iAttNumber
            Case 1
                txtLinks.HyperLink = url
                txtLinks.Text = fileName
            Case 2
                txtLinks2.HyperLink = url
                txtLinks2.Text = fileName
            Case 3
                txtLinks3.HyperLink = url
                txtLinks3.Text = fileName
            Case 4
                txtLinks4.HyperLink = url
                txtLinks4.Text = fileName
            Case 5
                txtLinks5.HyperLink = url
                txtLinks5.Text = fileName
            Case 6
                txtLinks6.HyperLink = url
                txtLinks6.Text = fileName
            Case 7
                txtLinks7.HyperLink = url
                txtLinks7.Text = fileName
            Case 8
                txtLinks8.HyperLink = url
                txtLinks8.Text = fileName
            Case 9
                txtLinks9.HyperLink = url
                txtLinks9.Text = fileName
            Case 10
                txtLinks10.HyperLink = url
                txtLinks10.Text = fileName
        End Select

    End Sub

    ''' <summary>
    ''' Empties both the link target and the caption of every detail slot, so an unused slot shows
    ''' nothing.
    ''' </summary>
    Private Sub ClearLinks()

        txtLinks.HyperLink = ""
        txtLinks.Text = ""
        txtLinks2.HyperLink = ""
        txtLinks2.Text = ""
        txtLinks3.HyperLink = ""
        txtLinks3.Text = ""
        txtLinks4.HyperLink = ""
        txtLinks4.Text = ""
        txtLinks5.HyperLink = ""
        txtLinks5.Text = ""
        txtLinks6.HyperLink = ""
        txtLinks6.Text = ""
        txtLinks7.HyperLink = ""
        txtLinks7.Text = ""
        txtLinks8.HyperLink = ""
        txtLinks8.Text = ""
        txtLinks9.HyperLink = ""
        txtLinks9.Text = ""
        txtLinks10.HyperLink = ""
        txtLinks10.Text = ""

    End Sub

    ''' <summary>
    ''' Same slot mapping and limit as SetLinks, but for the group footer boxes.
    ''' </summary>
    Private Sub SetLinksGF(ByVal fileName As String, ByVal url As String, ByVal iAttNumber As Int64)

        '@DESIGN, this is hardcoded to 10, but underlying data/DB functions for pulling this data do limit is to 10, so they match, 
        ' if that changes, this will become a bottleneck, so something smarter and more generic.
        If iAttNumber > 10 Then Exit Sub

        Select Case iAttNumber
            Case 1
                txtLinksGF.HyperLink = url
                txtLinksGF.Text = fileName
            Case 2
                txtLinks2GF.HyperLink = url
                txtLinks2GF.Text = fileName
            Case 3
                txtLinks3GF.HyperLink = url
                txtLinks3GF.Text = fileName
            Case 4
                txtLinks4GF.HyperLink = url
                txtLinks4GF.Text = fileName
            Case 5
                txtLinks5GF.HyperLink = url
                txtLinks5GF.Text = fileName
            Case 6
                txtLinks6GF.HyperLink = url
                txtLinks6GF.Text = fileName
            Case 7
                txtLinks7GF.HyperLink = url
                txtLinks7GF.Text = fileName
            Case 8
                txtLinks8GF.HyperLink = url
                txtLinks8GF.Text = fileName
            Case 9
                txtLinks9GF.HyperLink = url
                txtLinks9GF.Text = fileName
            Case 10
                txtLinks10GF.HyperLink = url
                txtLinks10GF.Text = fileName
        End Select

    End Sub

    Private Sub ClearLinksGF()

        txtLinksGF.HyperLink = ""
        txtLinksGF.Text = ""
        txtLinks2GF.HyperLink = ""
        txtLinks2GF.Text = ""
        txtLinks3GF.HyperLink = ""
        txtLinks3GF.Text = ""
        txtLinks4GF.HyperLink = ""
        txtLinks4GF.Text = ""
        txtLinks5GF.HyperLink = ""
        txtLinks5GF.Text = ""
        txtLinks6GF.HyperLink = ""
        txtLinks6GF.Text = ""
        txtLinks7GF.HyperLink = ""
        txtLinks7GF.Text = ""
        txtLinks8GF.HyperLink = ""
        txtLinks8GF.Text = ""
        txtLinks9GF.HyperLink = ""
        txtLinks9GF.Text = ""
        txtLinks10GF.HyperLink = ""
        txtLinks10GF.Text = ""

    End Sub
    ''' <summary>
    ''' Depends on voucherKey having been left by the last detail of this group.
    ''' </summary>
    Private Sub GroupFooter1_Format(sender As Object, e As EventArgs) Handles GroupFooter1.Format


        'Get all the attachments that have been tagged to the given Voucher (where no detail is identified, or the attachment is tagged to all details), up to a max of 10
        Dim sAttachment As String
        Dim sLink As String


        dvAttHeaders.RowFilter = "VoucherKey = " & voucherKey

        ' The footer boxes are reused for each voucher, so they are cleared before refilling, as
        ' in Detail_Format.
        ClearLinksGF()

        Dim counter As Int64 = 0
        For Each drv In dvAttHeaders
            counter += 1
            sLink = OverrideNull(drv.Item("URLLink"), "")
            sAttachment = OverrideNull(drv.Item("FileName"), "")
            SetLinksGF(sAttachment, sLink, counter)
        Next

    End Sub

End Class

End Namespace
