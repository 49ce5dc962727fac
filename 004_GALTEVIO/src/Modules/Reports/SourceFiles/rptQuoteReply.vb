' Fills a quote reply report: at report start it builds the unit cost number format, each header
' pass formats two addresses, and each header or detail pass shows a custom field subreport only
' when its row carries a positive key. Both format handlers share GetCF, which loads the data that
' subreport binds to.
Namespace Modules.Reports.SourceFiles
Public Class rptQuoteReply

    Private miUnitCostDecimalPlaces As Integer = 2
    Private u As New Framework.Utilities

    ''' <summary>
    ''' Must be set before ReportStart runs, because the format string is built only there; CInt
    ''' throws on a value that does not convert.
    ''' </summary>
    Public WriteOnly Property UnitCostDecimalPlaces() As Object
        Set(ByVal Value As Object)
            miUnitCostDecimalPlaces = CInt(Value)
        End Set
    End Property

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        'Do we have CF to display in the detail section
        Dim rpt As New rptDetailCF
        Dim dv As DataView
        ' A null key counts as 0, so the subreport is hidden rather than bound.
        If u.OverrideNull(Fields("DetailCustomFieldKey").Value, 0L) > 0 Then
            dv = GetCF(u.OverrideNull(Fields("DetailCustomFieldKey").Value, 0L))
            rpt.DataSource = dv
            CFDetailReport.Report = rpt
            CFDetailReport.Visible = True
        Else
            CFDetailReport.Visible = False
        End If
    End Sub

    Private Sub POHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POHeader.Format
        'Do we have CF to display in the Report Header
        Dim rpt As New rptDetailCF
        Dim dv As Data.DataView
        'try to format the address.  If it does not work, no big deal
        Try
            txtAddress.Text = Common.FormatAddress(Fields("Address1").Value, Fields("Address2").Value, Fields("Address3").Value, Fields("City").Value, Fields("State").Value, Fields("PostalCode").Value, "")
            txtPOAddress.Text = Common.FormatAddress(Fields("vAddress1").Value, Fields("vAddress2").Value, Fields("vAddress3").Value, Fields("vCity").Value, Fields("vState").Value, Fields("vPostalCode").Value, "")
        Catch
            'do nothing
        End Try

        If u.OverrideNull(Fields("CustomFieldKey").Value, 0L) > 0 Then
            dv = GetCF(u.OverrideNull(Fields("CustomFieldKey").Value, 0L))
            rpt.DataSource = dv
            CFHeaderReport.Report = rpt
            CFHeaderReport.Visible = True
        Else
            CFHeaderReport.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Loads the field data for one field set key, with print mode 1, to serve as the subreport's
    ''' data source.
    ''' </summary>
    Private Function GetCF(ByVal lCustomFieldKey As Long) As DataView
        Dim sp As New Framework.DAL
        sp.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
        sp.AddParameter("@PrintMode", 1L, 0, 0)
        Return sp.ExecuteDataView("spCF_GetFieldData")
    End Function

    Private Sub rptQuoteReply_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        'Default is for currency unit cost
        Dim co As String = "#,##0."
        If miUnitCostDecimalPlaces > 0 Then
            ' With 3 places the loop appends three zeros, giving "#,##0.000"; with 0 or less the
            ' string stays "#,##0.".
            For i As Integer = 1 To miUnitCostDecimalPlaces
                co = co & "0"
            Next i
        End If
        Field28.OutputFormat = co
    End Sub
End Class
End Namespace
