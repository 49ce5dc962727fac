' Fills the quote report's sections as ActiveReports formats them. The PO number header builds the
' customer and vendor address blocks and saves the current row so later sections can read it. The
' PO header and the detail section each attach a custom-field subreport when their row carries a
' positive key. The PO footer attaches a spec-sheet link subreport keyed by the saved quote key.
' ReportStart must run first to create the row holder, and a flag set in the footer and cleared
' after the PO number footer prints keeps the header from redoing its work in between.
Option Strict On
Option Explicit On

Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Modules.Reports.SourceFiles
    Partial Public Class rptQuote

        Private u As New GALTEVIO.Framework.Utilities
        ''' <summary>
        ''' Holds the row saved by the PO number header; the footer reads QuoteKey from here rather
        ''' than from the current fields.
        ''' </summary>
        Private moPrevFields As PrevReportFields
        ''' <summary>
        ''' True from the start of POFooter_Format until the PO number footer has printed.
        ''' </summary>
        Private mbFooterInProcess As Boolean

        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

            ' A new subreport instance is built on every format call, so rows never share one.
            Dim rptCF As New rptDetailCF

            ' populating the report can be used for Quote or Sales Order
            If u.OverrideNull(Me.Fields("DetailCustomFieldKey").Value, 0) > 0 Then
                ' Only keys above zero reach here; a null key falls back to 0 and hides the
                ' subreport.
                Dim dvCF As DataView = Me.GetCF(CType(Me.Fields("DetailCustomFieldKey").Value, Long))
                rptCF.DataSource = dvCF
                Me.CFDetailReport.Report = rptCF
                Me.CFDetailReport.Visible = True
            Else
                Me.CFDetailReport.Visible = False
            End If

        End Sub

        Private Sub PONumberHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberHeader.Format
            ' formatted again while the footer prints - avoid repeated processing
            If mbFooterInProcess Then Exit Sub

            ' Any failure in this block, including saving the row, leaves both address blocks
            ' blank instead of stopping the report.
            Try
                ' save current row info for following functions - common code in class
                moPrevFields.SaveRow(Me.Fields)

                Me.txtAddress.Text = Common.FormatAddress( _
                    Me.Fields("Address1").Value, Me.Fields("Address2").Value, _
                   Me.Fields("Address3").Value, Me.Fields("City").Value, _
                   Me.Fields("State").Value, Me.Fields("PostalCode").Value, "")
                ' Phone and fax lines go on the customer address only; the vendor block gets none.
                Me.txtAddress.Text = FormatPhoneFax(Me.txtAddress.Text, u.OverrideNull(Me.Fields("CPhone").Value), u.OverrideNull(Me.Fields("CFax").Value))

                Me.txtPOAddress.Text = Common.FormatAddress( _
                    Me.Fields("vAddress1").Value, Me.Fields("vAddress2").Value, _
                   Me.Fields("vAddress3").Value, Me.Fields("vCity").Value, _
                   Me.Fields("vState").Value, Me.Fields("vPostalCode").Value, "")

            Catch
                Me.txtAddress.Text = ""
                Me.txtPOAddress.Text = ""
            End Try

        End Sub

        ''' <summary>
        ''' Appends a phone line, then a fax line, each only when non-empty; for example, phone
        ''' "123" with no fax adds just a line break and "Ph: 123".
        ''' </summary>
        Private Function FormatPhoneFax(ByVal addrBlock As String, ByVal phone As String, ByVal fax As String) As String

            If phone.Length > 0 Then
                addrBlock &= vbCrLf & "Ph: " & phone
            End If
            If fax.Length > 0 Then
                addrBlock &= vbCrLf & "Fax: " & fax
            End If

            Return addrBlock

        End Function

        Private Sub POHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POHeader.Format

            Dim rptCF As New rptDetailCF
            ' populating the report can be used for Quote or Sales Order
            If u.OverrideNull(Me.Fields("CustomFieldKey").Value, 0) > 0 Then
                Dim dvCF As DataView = Me.GetCF(CType(Me.Fields("CustomFieldKey").Value, Long))
                rptCF.DataSource = dvCF
                Me.CFHeaderReport.Report = rptCF
                Me.CFHeaderReport.Visible = True
            Else
                Me.CFHeaderReport.Visible = False
            End If

        End Sub

        ''' <summary>
        ''' Each call opens its own DAL and runs spCF_GetFieldData with print mode 1 for the given
        ''' field set key.
        ''' </summary>
        Private Function GetCF(ByVal lCustomFieldKey As Long) As DataView

            Dim oDal As New DAL
            oDal.AddParameter("@ObjectFieldSetKey", lCustomFieldKey)
            oDal.AddParameter("@PrintMode", 1)
            Return oDal.ExecuteDataView("spCF_GetFieldData")

        End Function

        Private Sub rptQuote_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

            ' Must exist before the header and footer handlers run, since both use it without a
            ' null check.
            Me.moPrevFields = New PrevReportFields

        End Sub

        Private Sub POFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POFooter.Format

            Dim rptSub As New rptSpecSheetSub
            Dim oDal As New DAL

            ' set flag so PONumberHeader_Format section won't run
            mbFooterInProcess = True

            Try

                ' The DAL is new, so this only guarantees an empty parameter list.
                oDal.RemoveParameters()
                ' The key comes from the saved header row, falling back to 0 when it is null.
                oDal.AddParameter("@EntityKey", u.OverrideNull(moPrevFields("QuoteKey"), 0))
                oDal.AddParameter("@Entity", "Est")

                Dim dv As DataView = oDal.ExecuteDataView("spRptSpecSheetLinkList")

                If oDal.Populated Then
                    ' The old subreport is detached before the new one, with its data, is
                    ' attached.
                    Me.srSpec.Report = Nothing
                    rptSub.DataSource = dv
                    Me.srSpec.Report = rptSub
                    Me.srSpec.Visible = True
                Else
                    Me.srSpec.Visible = False
                End If

            Catch ex As Exception
                ' A failed lookup only hides the spec-sheet subreport.
                Me.srSpec.Visible = False
            End Try

        End Sub

        Private Sub PONumberFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberFooter.AfterPrint

            ' Clearing the flag lets the next group's PO number header format normally.
            mbFooterInProcess = False

        End Sub

    End Class
End Namespace
