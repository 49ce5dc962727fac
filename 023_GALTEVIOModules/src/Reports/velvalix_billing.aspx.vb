' Gathers grouping, break, date-range and export options for the billing and costs report. On any
' postback whose input passes InputValid, it forwards them with AddParam and runs VelvaLixBilling
' through RunDORLEMEXReport. No command button is checked, so every valid postback produces the
' report. InputValid fills the fields that the grouping and export lists then read to keep the
' posted selections.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Reports
Public Class velvalix_billing
    Inherits GALTEVIO.Framework.ReportPage

    Protected miGroupBy1 As Short
    Protected miGroupBy2 As Short
    Protected miBreak1 As Short
    Protected miBreak2 As Short
    ''' <summary>
    ''' Both dates may be left blank; only non-empty ones are validated.
    ''' </summary>
    Protected mdteStartDate As String
    Protected mdteEndDate As String
    Protected miExportType As Short = 2

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UsingCalendar = True
        InitPage("velvalixBillingRpt")


        If IsPostBack Then
            If InputValid() Then
                ' GroupBy1 is sent as the first grouping list's selection.
                AddParam("GroupBy1", CStr(miGroupBy1))
                AddParam("GroupBy2", CStr(miGroupBy2))
                AddParam("Break1", CStr(miBreak1))
                AddParam("Break2", CStr(miBreak2))
                AddParam("StartDate", mdteStartDate)
                AddParam("EndDate", mdteEndDate)
                AddParam("ExportType", CStr(miExportType))


                RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.VelvaLixBilling)

            End If
        Else 'First time into page

        End If

        With ctlFormTabs
            .AddCrumb("Reports", "../reports/reports.aspx")
            .AddCrumb("Billing And Costs")
            .CCSection = CCSection.Staff
            .Theme = CShort(mlTheme)
        End With

        AddSecondButton()

        With ctlFormButtons
            .AddButton("Run Report")
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when u.ErrorCount is 0 after the two optional date checks; the
    ''' ToSystemDate calls get an empty string where the project profit page passes a message.
    ''' </summary>
    Function InputValid() As Boolean
        miGroupBy1 = CShort(u.OverrideBlank(Request.Form("GroupBy1"), CLng(0)))
        miGroupBy2 = CShort(u.OverrideBlank(Request.Form("GroupBy2"), CLng(0)))
        miBreak1 = CShort(u.OverrideBlank(Request.Form("Break1"), CLng(0)))
        miBreak2 = CShort(u.OverrideBlank(Request.Form("Break2"), CLng(0)))
        mdteStartDate = u.ToSystemDate(Request.Form("StartDate"), "", s.Culture)
        mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "", s.Culture)
        miExportType = CShort(u.OverrideBlank(Request.Form("ExportType"), CLng(2)))


        If Len(mdteStartDate) > 0 Then
            u.ValidateDate(mdteStartDate, "The start date is not a valid date")
        End If
        If Len(mdteEndDate) > 0 Then
            u.ValidateDate(mdteEndDate, "The end date is not a valid date")
        End If

        If u.ErrorCount = 0 Then
            Return True
        End If

        Return False

    End Function


    ''' <summary>
    ''' No Grouping posts '0' here rather than an empty value; the choices 4, 5 and 10 appear in
    ''' both lists, which differ only in the field that marks the selection.
    ''' </summary>
    Function GroupByDD1() As String
        Return u.DDSetSelected("<option value='0'>No Grouping</option>" &
                               "<option value='4'>" & s.LangS("Client") & "</option>" &
                               "<option value='5'>Account Manager</option>" &
                               "<option value='10'>Sales Account</option>", CStr(miGroupBy1))
    End Function

    Function GroupByDD2() As String
        Return u.DDSetSelected("<option value='0'>No Grouping</option>" &
                               "<option value='4'>" & s.LangS("Client") & "</option>" &
                               "<option value='5'>Account Manager</option>" &
                               "<option value='10'>Sales Account</option>", CStr(miGroupBy2))
    End Function

    ''' <summary>
    ''' 2 is PDF, the field's initial value, and 4 is Excel.
    ''' </summary>
    Function ExportTypeDD() As String
        Return u.DDSetSelected("<option value='2'>PDF</option>" &
                                "<option value='4'>Excel</option>", CStr(miExportType))
    End Function

End Class
End Namespace
