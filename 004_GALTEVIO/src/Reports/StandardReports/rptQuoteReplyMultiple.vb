' Builds a vendor quote reply report that compares up to six quotes side by side. At report start,
' GetQuoteOptions packs the non-empty Quote1–Quote6 fields into the label and option arrays,
' counted in miNumQuotes. SetVisibility and CalcWidths then read those arrays to show and place
' only the used quote columns, so they must run after it. While the report prints, the header and
' detail events fill addresses, attach custom-field subreports loaded through GetCF, and stack
' controls vertically. CalcHeights gives the column header labels a common height.
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptQuoteReplyMultiple
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected msQuote1 As String
    Protected msQuote2 As String
    Protected msQuote3 As String
    Protected msQuote4 As String
    Protected msQuote5 As String
    Protected msQuote6 As String

    ''' <summary>
    ''' Number of non-empty quote fields found by GetQuoteOptions, from 0 to 6; SetVisibility and
    ''' CalcWidths read this many entries from the arrays below.
    ''' </summary>
    Protected miNumQuotes As Integer

    ''' <summary>
    ''' Filled from index 0 upward by GetQuoteOptions, so used entries are always packed at the
    ''' front whichever quote fields are set.
    ''' </summary>
    Private msQuoteLabel(6) As String   ' Descriptive name for the quote fields (1-6, not 0-5)
    ''' <summary>
    ''' Holds the quote field number (1-6) for each packed entry; it is parallel to msQuoteLabel and
    ''' selects which set of controls each entry drives.
    ''' </summary>
    Private miQuoteOption(6) As Integer  'Option number for that field (0 if it's not assigned)

    ''' <summary>
    ''' Its OverrideNull turns missing field values into the given fallback before use.
    ''' </summary>
    Private u As GALTEVIO.Framework.Utilities = New GALTEVIO.Framework.Utilities


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Passes a JSON map of control names to per-language display texts to the base class;
        ' entries shown as {} carry no text.
        loadLanguage("{'txtQuote1':{},'Field3':{},'lblTopLabel':{'FR':'Citation du fournisseur','stringKey':34689,'text':'Vendor Quote','ES':'Cotización del proveedor','DE':'Kreditorenangebot'},'txtAddress':{},'txtQuoteT6':{},'lblQuote3':{'FR':'Citation3','stringKey':34690,'text':'Quote3','ES':'Cita3','DE':'Zitat3'},'lblQuote2':{'FR':'Citation2','stringKey':34691,'text':'Quote2','ES':'Cotización2','DE':'Zitat2'},'lblQuote1':{'FR':'Citez','stringKey':34692,'text':'Quote','ES':'Citar','DE':'Zitat'},'txtLineNumber':{},'lblQuote6':{'FR':'Citation6','stringKey':34693,'text':'Quote6','ES':'Cotización6','DE':'Zitat6'},'lblQuote5':{'FR':'Citation5','stringKey':34694,'text':'Quote5','ES':'Cita5','DE':'Zitat5'},'Field5':{},'Field4':{},'txtQuoteT5':{},'txtQuoteT4':{},'txtQuoteT3':{},'txtCompanyName':{},'txtQuoteT1':{},'lblQuote4':{'FR':'Citation4','stringKey':34695,'text':'Quote4','ES':'Cotización4','DE':'Zitat4'},'txtSpecialInstructions':{},'lblLineNumber':{'FR':'Ligne','stringKey':34696,'text':'Line','ES':'Línea','DE':'Linie'},'txtQuote3':{},'txtQuote2':{},'txtPOAddress':{},'txtQuote6':{},'txtQuote5':{},'txtDescription':{},'txtQuote4':{},'txtComments':{},'Field16':{},'Field2':{},'lblQuote':{'FR':'Description','stringKey':34697,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'txtQuoteT2':{}}")
    End Sub


    ''' <summary>
    ''' The order matters: both later calls depend on the arrays and count that GetQuoteOptions
    ''' fills.
    ''' </summary>
    Private Sub rptQuoteReplyMultiple_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        GetQuoteOptions()
        SetVisibility()
        CalcWidths()
    End Sub


    ''' <summary>
    ''' Scans Quote1 to Quote6 in order and keeps only non-empty values. For example, if only Quote2
    ''' and Quote5 are set, entry 0 gets option 2, entry 1 gets option 5, and miNumQuotes becomes 2.
    ''' </summary>
    Private Sub GetQuoteOptions()
        Dim sTemp As String
        Dim iCount As Integer = 0

        ' A missing value falls back to "" and so counts as an unused quote.
        sTemp = u.OverrideNull(Fields("Quote1").Value, "")
        If sTemp.Length > 0 Then
            msQuoteLabel(iCount) = sTemp
            miQuoteOption(iCount) = 1
            iCount += 1
        End If

        sTemp = u.OverrideNull(Fields("Quote2").Value, "")
        If sTemp.Length > 0 Then
            msQuoteLabel(iCount) = sTemp
            miQuoteOption(iCount) = 2
            iCount += 1
        End If

        sTemp = u.OverrideNull(Fields("Quote3").Value, "")
        If sTemp.Length > 0 Then
            msQuoteLabel(iCount) = sTemp
            miQuoteOption(iCount) = 3
            iCount += 1
        End If

        sTemp = u.OverrideNull(Fields("Quote4").Value, "")
        If sTemp.Length > 0 Then
            msQuoteLabel(iCount) = sTemp
            miQuoteOption(iCount) = 4
            iCount += 1
        End If

        sTemp = u.OverrideNull(Fields("Quote5").Value, "")
        If sTemp.Length > 0 Then
            msQuoteLabel(iCount) = sTemp
            miQuoteOption(iCount) = 5
            iCount += 1
        End If

        sTemp = u.OverrideNull(Fields("Quote6").Value, "")
        If sTemp.Length > 0 Then
            msQuoteLabel(iCount) = sTemp
            miQuoteOption(iCount) = 6
            iCount += 1
        End If

        ' Entries past this count are left as they were and are never read.
        miNumQuotes = iCount

    End Sub


    ''' <summary>
    ''' Every quote column starts hidden, so any column whose field was empty stays hidden whatever
    ''' the designer set.
    ''' </summary>
    Protected Sub SetVisibility()
        ' First, make everything non-visible
        lblQuote1.Visible = False
        lblQuote2.Visible = False
        lblQuote3.Visible = False
        lblQuote4.Visible = False
        lblQuote5.Visible = False
        lblQuote6.Visible = False

        txtQuote1.Visible = False
        txtQuote2.Visible = False
        txtQuote3.Visible = False
        txtQuote4.Visible = False
        txtQuote5.Visible = False
        txtQuote6.Visible = False

        txtQuoteT1.Visible = False
        txtQuoteT2.Visible = False
        txtQuoteT3.Visible = False
        txtQuoteT4.Visible = False
        txtQuoteT5.Visible = False
        txtQuoteT6.Visible = False

        ' Then build our selection and labels
        Dim iCount As Integer

        ' With no quotes the loop does not run, and every quote label and text box stays hidden.
        For iCount = 0 To miNumQuotes - 1
            Select Case miQuoteOption(iCount)
                Case 1
                    lblQuote1.Visible = True
                    ' The column header shows the quote field's own value in place of the designer
                    ' caption.
                    lblQuote1.Text = msQuoteLabel(iCount)
                    txtQuote1.Visible = True
                    txtQuoteT1.Visible = True
                Case 2
                    lblQuote2.Visible = True
                    lblQuote2.Text = msQuoteLabel(iCount)
                    txtQuote2.Visible = True
                    txtQuoteT2.Visible = True
                Case 3
                    lblQuote3.Visible = True
                    lblQuote3.Text = msQuoteLabel(iCount)
                    txtQuote3.Visible = True
                    txtQuoteT3.Visible = True
                Case 4
                    lblQuote4.Visible = True
                    lblQuote4.Text = msQuoteLabel(iCount)
                    txtQuote4.Visible = True
                    txtQuoteT4.Visible = True
                Case 5
                    lblQuote5.Visible = True
                    lblQuote5.Text = msQuoteLabel(iCount)
                    txtQuote5.Visible = True
                    txtQuoteT5.Visible = True
                Case 6
                    lblQuote6.Visible = True
                    lblQuote6.Text = msQuoteLabel(iCount)
                    txtQuote6.Visible = True
                    txtQuoteT6.Visible = True
            End Select
        Next   'iCount
    End Sub


    ''' <summary>
    ''' Lays quote columns out from the right edge leftward, each dNumFields wide, then gives the
    ''' leftover width to the description column.
    ''' </summary>
    Protected Sub CalcWidths()
        ' First, adjust the fields with quotes
        Const QuoteSpace As Double = 0.02

        ' The right edge of the layout; columns are placed leftward from here.
        Const TotalWidth As Double = 7.396

        Dim dNumFields As Double
        Dim dWidth As Double
        Dim dStart As Double
        Dim iCount As Integer

        ' dWidth stays 0 throughout, so every label width equals dNumFields.
        dWidth = 0.0
        dStart = TotalWidth

        ' Columns narrow as their count grows, so the total quote width is 1.25, 2.5, 3.3, 4.0,
        ' 3.75 or 4.5. With a count of 0 no case matches, dNumFields stays 0 and dStart stays at
        ' 7.396.
        Select Case miNumQuotes
            Case 1
                dNumFields = 1.25
            Case 2
                dNumFields = 1.25
            Case 3
                dNumFields = 1.1
            Case 4
                dNumFields = 1.0
            Case 5
                dNumFields = 0.75
            Case 6
                dNumFields = 0.75
        End Select

        ' Walks the packed entries backwards so the last quote takes the right edge and the quotes
        ' read left to right in field order. With three quotes (options 1, 3 and 5) at 1.1 each, 5
        ' sits at 6.296, 3 at 5.196 and 1 at 4.096.
        For iCount = miNumQuotes - 1 To 0 Step -1
            Select Case miQuoteOption(iCount)
                Case 1
                    ' The label first
                    lblQuote1.Left = dStart - dNumFields
                    lblQuote1.Width = dNumFields - dWidth

                    ' Then adjust the field
                    txtQuote1.Left = lblQuote1.Left + QuoteSpace
                    txtQuote1.Width = lblQuote1.Width - 2 * QuoteSpace

                    ' The totals-row box takes the same left and width as the detail box, so
                    ' totals line up under their column.
                    txtQuoteT1.Left = txtQuote1.Left
                    txtQuoteT1.Width = txtQuote1.Width

                    ' Moves the next column's right edge to this column's left edge, so columns
                    ' touch without gaps.
                    dStart -= dNumFields
                Case 2
                    ' The label first
                    lblQuote2.Left = dStart - dNumFields
                    lblQuote2.Width = dNumFields - dWidth

                    ' Then adjust the field
                    txtQuote2.Left = lblQuote2.Left + QuoteSpace
                    txtQuote2.Width = lblQuote2.Width - 2 * QuoteSpace

                    txtQuoteT2.Left = txtQuote2.Left
                    txtQuoteT2.Width = txtQuote2.Width

                    dStart -= dNumFields
                Case 3
                    ' The label first
                    lblQuote3.Left = dStart - dNumFields
                    lblQuote3.Width = dNumFields - dWidth

                    ' Then adjust the field
                    txtQuote3.Left = lblQuote3.Left + QuoteSpace
                    txtQuote3.Width = lblQuote3.Width - 2 * QuoteSpace

                    txtQuoteT3.Left = txtQuote3.Left
                    txtQuoteT3.Width = txtQuote3.Width

                    dStart -= dNumFields
                Case 4
                    ' The label first
                    lblQuote4.Left = dStart - dNumFields
                    lblQuote4.Width = dNumFields - dWidth

                    ' Then adjust the field
                    txtQuote4.Left = lblQuote4.Left + QuoteSpace
                    txtQuote4.Width = lblQuote4.Width - 2 * QuoteSpace

                    txtQuoteT4.Left = txtQuote4.Left
                    txtQuoteT4.Width = txtQuote4.Width

                    dStart -= dNumFields
                Case 5
                    ' The label first
                    lblQuote5.Left = dStart - dNumFields
                    lblQuote5.Width = dNumFields - dWidth

                    ' Then adjust the field
                    txtQuote5.Left = lblQuote5.Left + QuoteSpace
                    txtQuote5.Width = lblQuote5.Width - 2 * QuoteSpace

                    txtQuoteT5.Left = txtQuote5.Left
                    txtQuoteT5.Width = txtQuote5.Width

                    dStart -= dNumFields
                Case 6
                    ' The label first
                    lblQuote6.Left = dStart - dNumFields
                    lblQuote6.Width = dNumFields - dWidth

                    ' Then adjust the field
                    txtQuote6.Left = lblQuote6.Left + QuoteSpace
                    txtQuote6.Width = lblQuote6.Width - 2 * QuoteSpace

                    txtQuoteT6.Left = txtQuote6.Left
                    txtQuoteT6.Width = txtQuote6.Width

                    dStart -= dNumFields
            End Select
        Next   'iCount

        ' Then adjust the Line Number and Description

        lblQuote.Width = dStart - lblLineNumber.Width - 2 * dWidth
        lblQuote.Left = dStart - lblQuote.Width - dWidth
        txtDescription.Width = lblQuote.Width
        txtDescription.Left = lblQuote.Left
        ' Right-aligns the total caption with the description's right edge, just left of the first
        ' quote column.
        lblTotal.Left = lblQuote.Left + lblQuote.Width - lblTotal.Width
        ' Puts every totals box on the same row as the total caption.
        txtQuoteT1.Top = lblTotal.Top
        txtQuoteT2.Top = lblTotal.Top
        txtQuoteT3.Top = lblTotal.Top
        txtQuoteT4.Top = lblTotal.Top
        txtQuoteT5.Top = lblTotal.Top
        txtQuoteT6.Top = lblTotal.Top

        ' Keeps all column headers on the line-number header's row after the widths have changed.
        lblQuote.Top = lblLineNumber.Top
        lblQuote1.Top = lblLineNumber.Top
        lblQuote2.Top = lblLineNumber.Top
        lblQuote3.Top = lblLineNumber.Top
        lblQuote4.Top = lblLineNumber.Top
        lblQuote5.Top = lblLineNumber.Top
        lblQuote6.Top = lblLineNumber.Top

    End Sub


    ''' <summary>
    ''' Finds the tallest of the description and six quote header labels, then gives that height to
    ''' all of them and to the line-number label, so the header row has one height.
    ''' </summary>
    Protected Sub CalcHeights()
        ' Make sure everything on the line has the right height
        Dim dHeight As Single
        dHeight = 0

        If lblQuote.Height > dHeight Then dHeight = lblQuote.Height
        If lblQuote1.Height > dHeight Then dHeight = lblQuote1.Height
        If lblQuote2.Height > dHeight Then dHeight = lblQuote2.Height
        If lblQuote3.Height > dHeight Then dHeight = lblQuote3.Height
        If lblQuote4.Height > dHeight Then dHeight = lblQuote4.Height
        If lblQuote5.Height > dHeight Then dHeight = lblQuote5.Height
        If lblQuote6.Height > dHeight Then dHeight = lblQuote6.Height

        lblLineNumber.Height = dHeight
        lblQuote.Height = dHeight
        lblQuote1.Height = dHeight
        lblQuote2.Height = dHeight
        lblQuote3.Height = dHeight
        lblQuote4.Height = dHeight
        lblQuote5.Height = dHeight
        lblQuote6.Height = dHeight
        lblQuote.Height = dHeight

    End Sub


    ''' <summary>
    ''' Runs during BeforePrint, after the header's Format event, so heights are made equal on the
    ''' header as it is about to print.
    ''' </summary>
    Private Sub POHeader_BeforePrint(sender As Object, e As EventArgs) Handles POHeader.BeforePrint
        CalcHeights()
    End Sub


    ''' <summary>
    ''' For each detail record, loads that line's custom fields into the CFDetailReport subreport,
    ''' then stacks comments and the subreport below the long description.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' Show our custom fields for the Detail
        Dim lCustomFieldKey As Long
        Dim dvCustomFields As DataView
        Dim rpt As New rptDetailCF

        Try

            ' A missing key becomes 0, which hides the subreport.
            lCustomFieldKey = u.OverrideNull(Fields("DetailCustomFieldKey").Value, 0L)

            If lCustomFieldKey > 0 Then
                dvCustomFields = GetCF(lCustomFieldKey)
                rpt.DataSource = dvCustomFields
                CFDetailReport.Report = rpt
                CFDetailReport.Visible = True
            Else
                CFDetailReport.Visible = False
            End If

        Catch ex As Exception
            CFDetailReport.Visible = False
        End Try

        ' Then set positions
        txtComments.Top = txtLongDescription.Top + txtLongDescription.Height
        CFDetailReport.Top = txtComments.Top + txtComments.Height
    End Sub

    Private Sub PONumberHeader_Format(sender As Object, e As EventArgs) Handles PONumberHeader.Format
        ' Make the company address and the vendor address
        txtAddress.Text = formatAddress(Fields("Address1").Value, Fields("Address2").Value, Fields("Address3").Value, Fields("City").Value, Fields("State").Value, Fields("PostalCode").Value, "")
        txtPOAddress.Text = formatAddress(Fields("vAddress1").Value, Fields("vAddress2").Value, Fields("vAddress3").Value, Fields("vCity").Value, Fields("vState").Value, Fields("vPostalCode").Value, "")

    End Sub

    ''' <summary>
    ''' Same as the detail handling, but keyed by the header's CustomFieldKey and shown in
    ''' CFHeaderReport.
    ''' </summary>
    Private Sub POHeader_Format(sender As Object, e As EventArgs) Handles POHeader.Format
        ' Show our custom fields, if any
        Dim dvCustomFields As DataView
        Dim rpt As New rptDetailCF

        Try

            If Fields("CustomFieldKey").Value > 0 Then
                dvCustomFields = GetCF(Fields("CustomFieldKey").Value)
                rpt.DataSource = dvCustomFields
                CFHeaderReport.Report = rpt
                CFHeaderReport.Visible = True
            Else
                CFHeaderReport.Visible = False
            End If
        Catch ex As Exception
            CFHeaderReport.Visible = False
        End Try

    End Sub
    ''' <summary>
    ''' Creates a new DAL for each call and runs spCF_GetFieldData with the field-set key and print
    ''' mode 1. The resulting DataView becomes a subreport's data source.
    ''' </summary>
    Private Function GetCF(ByVal lCustomFieldKey As Long) As DataView
        Dim dal As New GALTEVIO.Framework.DAL

        dal.AddParameter("@ObjectFieldSetKey", lCustomFieldKey)
        dal.AddParameter("@PrintMode", 1) ' Print Mode
        GetCF = dal.ExecuteDataView("spCF_GetFieldData")

    End Function

End Class
End Namespace
