' Collects print options for billing worksheets and runs the BillingWorksheets report for a set of
' billing keys. The first request reads the keys from the query string. On postback, InputValid
' reads every option from the form and Page_Load passes each one to the report as a named
' parameter. The keys are passed to the form with AddField, so they come back with the post. Those
' two dropdowns show the current export type and display mode as selected.
Imports GALTEVIO.Reports.StandardReports
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework
Imports u = GALTEVIO.Framework.Utilities

Namespace Billing

  Partial Public Class worksheet_print_popup
    Inherits ReportPage

    Protected msBillingKeys As String
    Protected miDisplayMode As Integer
    ''' <summary>
    ''' The 1 defaults for Bill and MarkAsBilled only apply before the first post. On postback,
    ''' InputValid reads each of these from the form with 0 as the fallback.
    ''' </summary>
    Protected miBill As Integer = 1
    Protected miMarkAsBilled As Integer = 1
    Protected miWriteOff As Integer
    Protected miTransfers As Integer
    Protected miMarkOnHold As Integer
    Protected miMarkAsBillable As Integer
    Protected miDoNotBill As Integer
    Protected miChangesOnly As Integer
    ''' <summary>
    ''' A value of 2 matches the PDF option in ExportTypeDD.
    ''' </summary>
    Protected miExportType As Int16 = 2
    Protected mbUseBillingTitles As Boolean = False

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      InitPage()
      DualModeQS = True

      ' Controls whether DisplayModeDD offers the By Title choice.
      mbUseBillingTitles = s.Session("UseBillingTitles", False)

      If IsPostBack Then
        If InputValid() Then
          AddParam("ExportType", miExportType)
          AddParam("BillingKeys", msBillingKeys)
          AddParam("DisplayMode", miDisplayMode)
          AddParam("Bill", miBill)
          AddParam("MarkAsBilled", miMarkAsBilled)
          AddParam("WriteOff", miWriteOff)
          AddParam("Transfers", miTransfers)
          AddParam("MarkOnHold", miMarkOnHold)
          AddParam("MarkAsBillable", miMarkAsBillable)
          AddParam("DoNotBill", miDoNotBill)
          AddParam("ChangesOnly", miChangesOnly)
          ' The report only runs when InputValid reports no errors. Otherwise the form is shown
          ' again with the posted values.
          RunDORLEMEXReport(New BillingWorksheets, True, Nothing)
        End If
      Else
        msBillingKeys = u.OverrideBlank(QS("BillingKeys", False), "")
      End If

      AddSecondButton()
      With ctlFormButtons
        .AddButton("Print")
      End With

      AddField("BillingKeys", msBillingKeys)

    End Sub

    Public Function InputValid() As Boolean
      ' The posted value is converted to Int16 with CShort, with 2 (PDF) as the fallback.
      miExportType = CShort(u.OverrideBlank(Request.Form("ExportType"), 2, ""))
      msBillingKeys = u.OverrideBlank(Request.Form("BillingKeys"), "")
      ' Falls back to 1, which is the By Task option.
      miDisplayMode = u.OverrideBlank(Request.Form("DisplayMode"), 1, "")
      miBill = u.OverrideBlank(Request.Form("Bill"), 0, "")
      miMarkAsBilled = u.OverrideBlank(Request.Form("MarkAsBilled"), 0, "")
      miWriteOff = u.OverrideBlank(Request.Form("WriteOff"), 0, "")
      miTransfers = u.OverrideBlank(Request.Form("Transfers"), 0, "")
      miMarkOnHold = u.OverrideBlank(Request.Form("MarkOnHold"), 0, "")
      miMarkAsBillable = u.OverrideBlank(Request.Form("MarkAsBillable"), 0, "")
      miDoNotBill = u.OverrideBlank(Request.Form("DoNotBill"), 0, "")
      miChangesOnly = u.OverrideBlank(Request.Form("ChangesOnly"), 0, "")
      If u.ErrorCount = 0 Then
        Return True
      Else
        Return False
      End If
    End Function

    Protected Function DisplayModeDD() As String
      Dim sd As String = "<option value='1'>By Task</option><option value='2'>By Service</option>"
      ' Value 3 is added only when the session flag is on. A posted 3 without the flag has no
      ' matching option to mark as selected.
      If mbUseBillingTitles Then sd &= "<option value='3'>By Title</option>"
      Return u.DDSetSelected(sd, miDisplayMode)
    End Function

    Public Function ExportTypeDD() As String
      ' Export codes are 2 for PDF and 4 for Excel.
      Return u.DDSetSelected("<option value='2'>PDF</option><option value='4'>Excel</option>", miExportType)
    End Function

  End Class

End Namespace
