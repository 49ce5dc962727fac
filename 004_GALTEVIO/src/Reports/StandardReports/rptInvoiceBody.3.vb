' Fills the invoice header of an ActiveReports report from the record fields in moFlds. The
' header's Format event does a full fill through FormatHeader only while mbChangeHeader is True,
' then clears the flag; later Format events call LayoutHeader instead. FormatHeader builds the
' billing address and sets the number, date and terms fields. It shows or hides the project,
' account manager, project manager, campaign, description and user-defined controls from the
' record values and the mi/ms settings. Two custom-field subreports are filled by GetCF, which
' runs a stored procedure through d and binds the rows to a new rptInvoiceCF.
Imports Microsoft.VisualBasic
Imports System
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
    Partial Public Class rptInvoiceBody
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        'Custom Fields
        'END of Custom Fields


        Private Sub InvoiceHeader_Format(sender As Object, e As EventArgs) Handles InvoiceHeader.Format
            ' The flag is cleared after one full fill, so each later Format of this section only
            ' calls LayoutHeader until mbChangeHeader is set True again.
            If mbChangeHeader Then
                FormatHeader()
                mbChangeHeader = False
            Else
                LayoutHeader()
            End If
        End Sub

        ''' <summary>
        ''' Any exception inside the Try goes to m.ErrorAdd and is not rethrown, so the report still
        ''' renders. Controls set before the failing step keep their new values, and the ones after
        ''' it keep their old ones.
        ''' </summary>
        Private Sub FormatHeader()
            ' CustomizeInvoice runs before any field is read and sits outside the Try, so an
            ' exception from it is not caught here.
            CustomizeInvoice()
            Dim sAddress As String = ""
            Try


                ' Address
                sAddress = ""
                ' The company name comes first only when it is non-empty and miHideClientName is
                ' 0. Example: company "C" and contact "P" give "C" & vbCrLf & "P" & vbCrLf,
                ' followed by the formatted street, city and country lines.
                If Len(m.OverrideNull(moFlds("BCompanyName"))) > 0 And miHideClientName = 0 Then
                    sAddress = moFlds("BCompanyName") & vbCrLf
                End If
                If Len(m.OverrideNull(moFlds("BillingContact"))) > 0 Then sAddress = sAddress & moFlds("BillingContact") & vbCrLf
                sAddress &= formatAddress(moFlds("BAddress1"), moFlds("BAddress2"), moFlds("BAddress3"), moFlds("BCity"), moFlds("BState"), moFlds("BPostalCode"), moFlds("BCountry"))

                ' Trim drops the trailing vbCrLf left when formatAddress adds nothing, so a
                ' contact-only address ends without a blank line.
                txtBillingAddress.Value = sAddress.ToString.Trim
                InvoiceNumber.Value = moFlds("InvoiceNumber")
                InvoiceDate.Value = m.FormatDate(moFlds("InvoiceDate"), culture, 0)
                DueDate.Value = m.FormatDate(moFlds("DueDate"), culture, 0)
                TermsDescription.Value = moFlds("TermsDescription")

                ' Company-level custom fields show only when the key is above 0 and
                ' ShowClientUserDefined is 1. A null value counts as 0. GetCF may hide the
                ' subreport again if the procedure returns nothing. In both branches the subreport
                ' is placed directly under the division name.
                If m.OverrideNull(moFlds("CompanyCustomFieldKey"), 0) > 0 And m.OverrideNull(moFlds("ShowClientUserDefined"), 0) = 1 Then
                    CFSubReportComp.Visible = True
                    GetCF(moFlds("CompanyCustomFieldKey"), False)
                    CFSubReportComp.Top = txtDivisionName.Top + txtDivisionName.Height
                Else
                    CFSubReportComp.Visible = False
                    CFSubReportComp.Top = txtDivisionName.Top + txtDivisionName.Height
                End If

                ' A null or zero ProjectKey takes the non-project branch, which hides every
                ' project-related control.
                If m.OverrideNull(moFlds("ProjectKey"), 0) > 0 Then

                    If miShowProjectNumber = 1 Then
                        txtProjectLabel.Visible = True
                        txtProject.Visible = True
                        txtProjectLabel.Value = localize("|35945|Project|")
                        txtProject.Value = moFlds("ProjectNumber") & " - " & moFlds("ProjectName")
                    Else
                        txtProjectLabel.Visible = False
                        txtProject.Visible = False
                    End If


                    ' Each optional line needs a non-empty value and its mi setting equal to 1;
                    ' otherwise both the label and the value are hidden.
                    If Len(m.OverrideNull(moFlds("AEName"))) > 0 And miShowAE = 1 Then
                        txtAELabel.Visible = True
                        txtAE.Visible = True
                        txtAELabel.Value = localize("|0|Account Manager|")
                        txtAE.Value = moFlds("AEName")
                    Else
                        txtAELabel.Visible = False
                        txtAE.Visible = False
                    End If

                    If Len(m.OverrideNull(moFlds("PMName"))) > 0 And miShowPM = 1 Then
                        txtPMLabel.Visible = True
                        txtPM.Visible = True
                        txtPMLabel.Value = localize("|0|Project Manager|")
                        txtPM.Value = moFlds("PMName")
                    Else
                        txtPMLabel.Visible = False
                        txtPM.Visible = False
                    End If

                    ' Only DBNull hides the client project number, so an empty string still shows
                    ' the label with a blank value. The label text falls back to "Client's Project
                    ' Num" when ClientProjectNumberLabel is null.
                    If IsDBNull(moFlds("ClientProjectNumber")) Or miShowClientProjectNumber = 0 Then
                        txtClientProjectLabel.Visible = False
                        txtClientProject.Visible = False
                    Else
                        txtClientProjectLabel.Visible = True
                        txtClientProject.Visible = True
                        txtClientProjectLabel.Value = m.OverrideNull(moFlds("ClientProjectNumberLabel"), "Client's Project Num")
                        txtClientProject.Value = moFlds("ClientProjectNumber")
                    End If

                    ' The same campaign block appears again in the non-project branch, so a change
                    ' here must be made there too. The client campaign number line appears only
                    ' when that field is non-empty, even if the campaign name shows.
                    If IsDBNull(moFlds("CampaignName")) Or miShowCampaign = 0 Then
                        txtCampaignNameLabel.Visible = False
                        txtCampaignName.Visible = False
                        txtClientCampaignNumberLabel.Visible = False
                        txtClientCampaignNumber.Visible = False
                    Else
                        txtCampaignNameLabel.Visible = True
                        txtCampaignName.Value = moFlds("CampaignName")
                        txtCampaignName.Visible = True
                        txtCampaignNameLabel.Value = localize("|35947|Campaign Name|")
                        If Len(m.OverrideNull(moFlds("ClientCampaignNumber"), "")) = 0 Then
                            txtClientCampaignNumberLabel.Visible = False
                            txtClientCampaignNumber.Visible = False
                        Else
                            txtClientCampaignNumberLabel.Visible = True
                            txtClientCampaignNumber.Visible = True
                            txtClientCampaignNumberLabel.Value = "Client Campaign Number"
                            txtClientCampaignNumber.Value = moFlds("ClientCampaignNumber")
                        End If
                    End If
                    ' CF SubReport 
                    If m.OverrideNull(moFlds("CustomFieldKey"), 0) > 0 And miShowProjectCustomFlds = 1 Then
                        ' The project custom-field subreport is placed under the client project
                        ' label. When hidden, its Top is reset to 0.
                        CFSubReport.Visible = True
                        GetCF(moFlds("CustomFieldKey"), True)
                        CFSubReport.Top = txtClientProjectLabel.Top + txtClientProjectLabel.Height
                    Else
                        CFSubReport.Visible = False
                        CFSubReport.Top = 0
                    End If

                    If IsDBNull(moFlds("ProjectDescription")) Or miShowProjectDescription = 0 Then
                        ' The value is cleared to DBNull as well as hidden, so no earlier
                        ' description stays in the control.
                        txtProjectDescription.Value = DBNull.Value
                        txtProjectDescription.Visible = False
                        lblProjectDescription.Visible = False
                    Else
                        txtProjectDescription.Value = moFlds("ProjectDescription")
                        lblProjectDescription.Value = localize("|0|Project Description|")
                        txtProjectDescription.Visible = True
                        lblProjectDescription.Visible = True
                    End If

                Else
                    ' No project means all project-specific controls are hidden, while the
                    ' campaign line below is still decided by CampaignName and miShowCampaign
                    ' alone.
                    txtProjectLabel.Visible = False
                    txtProject.Visible = False
                    txtAELabel.Visible = False
                    txtAE.Visible = False
                    txtPMLabel.Visible = False
                    txtPM.Visible = False
                    txtClientProjectLabel.Visible = False
                    txtClientProject.Visible = False

                    ' CF SubReport
                    CFSubReport.Visible = False
                    CFSubReport.Top = 0

                    ' Description
                    txtProjectDescription.Visible = False
                    lblProjectDescription.Visible = False
                    If IsDBNull(moFlds("CampaignName")) Or miShowCampaign = 0 Then
                        txtCampaignNameLabel.Visible = False
                        txtCampaignName.Visible = False
                        txtClientCampaignNumberLabel.Visible = False
                        txtClientCampaignNumber.Visible = False
                    Else
                        txtCampaignNameLabel.Visible = True
                        txtCampaignName.Value = moFlds("CampaignName")
                        txtCampaignName.Visible = True
                        txtCampaignNameLabel.Value = localize("|35947|Campaign Name|")
                        If Len(m.OverrideNull(moFlds("ClientCampaignNumber"), "")) = 0 Then
                            txtClientCampaignNumberLabel.Visible = False
                            txtClientCampaignNumber.Visible = False
                        Else
                            txtClientCampaignNumberLabel.Visible = True
                            txtClientCampaignNumber.Visible = True
                            txtClientCampaignNumberLabel.Value = "Client Campaign Number"
                            txtClientCampaignNumber.Value = moFlds("ClientCampaignNumber")
                        End If
                    End If
                End If
                '************ Custom Fields
                lblCustom1.Text = msLabelUserDefined1
                ' The Length of the label string acts as the condition: non-zero is True. The
                ' label is always assigned, but txtCustom1 is filled only when the label is
                ' non-empty; otherwise its text is left unchanged. Slots 2 to 10 follow the same
                ' pattern.
                If msLabelUserDefined1.Length Then
                    txtCustom1.Text = m.OverrideNull(moFlds("UserDefined1"))
                End If
                lblCustom2.Text = msLabelUserDefined2
                If msLabelUserDefined2.Length Then
                    txtCustom2.Text = m.OverrideNull(moFlds("UserDefined2"))
                End If
                lblCustom3.Text = msLabelUserDefined3
                If msLabelUserDefined3.Length Then
                    txtCustom3.Text = m.OverrideNull(moFlds("UserDefined3"))
                End If
                lblCustom4.Text = msLabelUserDefined4
                If msLabelUserDefined4.Length Then
                    txtCustom4.Text = m.OverrideNull(moFlds("UserDefined4"))
                End If
                lblCustom5.Text = msLabelUserDefined5
                If msLabelUserDefined5.Length Then
                    txtCustom5.Text = m.OverrideNull(moFlds("UserDefined5"))
                End If
                lblCustom6.Text = msLabelUserDefined6
                If msLabelUserDefined6.Length Then
                    txtCustom6.Text = m.OverrideNull(moFlds("UserDefined6"))
                End If
                lblCustom7.Text = msLabelUserDefined7
                If msLabelUserDefined7.Length Then
                    txtCustom7.Text = m.OverrideNull(moFlds("UserDefined7"))
                End If
                lblCustom8.Text = msLabelUserDefined8
                If msLabelUserDefined8.Length Then
                    txtCustom8.Text = m.OverrideNull(moFlds("UserDefined8"))
                End If
                lblCustom9.Text = msLabelUserDefined9
                If msLabelUserDefined9.Length Then
                    txtCustom9.Text = m.OverrideNull(moFlds("UserDefined9"))
                End If
                lblCustom10.Text = msLabelUserDefined10
                If msLabelUserDefined10.Length Then
                    txtCustom10.Text = m.OverrideNull(moFlds("UserDefined10"))
                End If

                ' These flags only turn the product and division controls on. Nothing here hides
                ' them, so with a value other than 1 they keep whatever visibility they already
                ' had.
                If m.OverrideNull(moFlds("ShowProduct"), 0) = 1 Then
                    txtProductNameLabel.Visible = True
                    txtProductNameLabel.Value = localize("|35948|Product Name|")
                    txtProductName.Visible = True
                End If
                If m.OverrideNull(moFlds("ShowDivision"), 0) = 1 Then
                    txtDivisionNameLabel.Visible = True
                    txtDivisionNameLabel.Value = localize("|35949|Division Name|")
                    txtDivisionName.Visible = True
                End If

            Catch ex As Exception
                m.ErrorAdd(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Each call runs spCF_GetFieldData and, when d reports rows, builds a fresh rptInvoiceCF
        ''' over the returned DataView. bProjectCF chooses the target: True for the project
        ''' subreport CFSubReport, False for the company subreport CFSubReportComp. The caller
        ''' passes a raw field value, which is converted to Long on the call.
        ''' </summary>
        Private Sub GetCF(ByVal lCustomFieldKey As Long, Optional ByVal bProjectCF As Boolean = True)
            ' Parameters left on d by any earlier command are removed first, so the procedure
            ' receives only the two added below.
            d.RemoveParameters(False)
            d.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
            d.AddParameter("@PrintMode", 1L, 0, 0)
            Dim dv As DataView = d.ExecuteDataView("spCF_GetFieldData")
            ' Whether the subreport is bound depends on d.Populated, not on anything checked on dv
            ' here.
            If d.Populated Then
                Dim rptCF As New rptInvoiceCF
                rptCF.DataSource = dv
                If bProjectCF Then
                    CFSubReport.Report = rptCF
                    CFSubReport.Visible = True
                Else
                    CFSubReportComp.Report = rptCF
                    CFSubReportComp.Visible = True
                End If
            Else
                ' With no data the chosen subreport is hidden, overriding the Visible = True that
                ' FormatHeader set before calling.
                If bProjectCF Then
                    CFSubReport.Visible = False
                Else
                    CFSubReportComp.Visible = False
                End If
            End If
        End Sub
    End Class ' rptInvoiceBody
End Namespace
