' Builds a request for the retainer monthly hours-against-budget report. On the first visit it
' fills the starting month and year from the clock. On a postback, InputValid reads and checks the
' form, and the page then passes the same fields to RunReport under rptPNMonthlyHoursBudget.
' InputValid must run before the AddParam calls, because it fills every field those calls read.
' The functions ending in DD build option lists, each paired with the matching current field
' value, for the markup to render.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports System.Web.UI.HtmlControls
Imports WJ.Classes
Imports GALTEVIO.Reports

Namespace Reports
Public Class PN_MonthlyHoursBudget
    Inherits GALTEVIO.Framework.ReportPage

    ''' <summary>
    ''' Each request builds a new page object, so on a postback these fields start again at their
    ''' initial values. Export type starts at 2 and report option at 1, and InputValid then fills
    ''' them from the form.
    ''' </summary>
    Protected msClientID As String
    Protected miStartingYear As Integer
    Protected miStartingMonth As Short
    Protected miExportType As Short = 2
    Protected miReportOption As Short = 1
    Private mlClientKey As Long
    Private mlRetainerKey As Long
    Private msRetainerNumber As String

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UsingCalendar = True

        InitPage("partnersnapierMonthyActualHrsBudget", "")

        ' Nothing is sent to the report unless InputValid passes. On failure the page is still
        ' built below, so the form is shown again.
        If IsPostBack Then
            If InputValid() Then
                AddParam("ExportType", miExportType)
                ' RetainerNumber carries the Title column of the retainer row that InputValid
                ' looked up, not a separate number column.
                AddParam("RetainerNumber", msRetainerNumber)
                AddParam("RetainerKey", mlRetainerKey)
                AddParam("ClientID", msClientID)
                AddParam("ClientKey", mlClientKey)
                AddParam("StartingYear", miStartingYear)
                AddParam("StartingMonth", miStartingMonth)
                AddParam("ReportOption", miReportOption)

                RunReport("rptPNMonthlyHoursBudget")
            End If
        Else
            ' The first visit selects the current month in the month list, for example month 3 in
            ' March, which matches the option values 1 to 12 built in StartingMonthDD.
            miStartingYear = Now.Year
            miStartingMonth = Now.Month
        End If

        With ctlFormTabs
            .AddCrumb("Retainer Monthly Actual Hours with Budget", "")
            .CCSection = CCSection.Staff
            .Theme = mlTheme
        End With

        AddSecondButton()
        With ctlFormButtons
            .AddButton("Run Report")
        End With


    End Sub

    Function InputValid() As Boolean

        miExportType = u.OverrideBlank(Request.Form("ExportType"), 2, "")
        miReportOption = u.OverrideBlank(Request.Form("ReportOption"), 1, "")

        ' The posted key selects the row that sptRetainerGet returns. That row's Title is copied
        ' into msRetainerNumber only when the call comes back populated.
        mlRetainerKey = u.OverrideBlank(Request.Form("RetainerKey"), 0, "")
        With d
            ' Every stored-procedure call in this file is preceded by RemoveParameters, so each
            ' call starts from its own parameter set.
            .RemoveParameters(False)
            .AddParameter("@RetainerKey", mlRetainerKey, 0, 0)
            Dim e As DataRow = .ExecuteDataRow("sptRetainerGet")
            If .Populated Then
                msRetainerNumber = u.OverrideNull(e("Title"))
            End If
        End With

        msClientID = u.OverrideBlank(Request.Form("ClientID"))
        ' The client ID is optional. With none, mlClientKey keeps its default of 0. With one,
        ' ValidClient must return a key above zero, or an error is recorded.
        If msClientID.Length > 0 Then
            mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 0, -1)
            If mlClientKey <= 0 Then
                u.ErrorAdd("Please enter a valid Client ID")
            End If
        End If

        ' The year is assigned only after both the required check and the number check succeed.
        ' Otherwise it stays 0, and the recorded error stops the report.
        If u.Required(Request.Form("StartingYear"), "The Starting Year is required") Then
            If u.ValidateNumber(Request.Form("StartingYear"), "The Starting Year is not a valid number") Then
                miStartingYear = u.OverrideBlank(Request.Form("StartingYear"), 0, "")
            End If
        End If

        ' The month is not checked, and 0 is the default passed to OverrideBlank for it.
        miStartingMonth = u.OverrideBlank(Request.Form("StartingMonth"), 0, "")


        ' The input counts as valid only when none of the checks above recorded an error,
        ' including the client lookup.
        If u.ErrorCount = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Protected Function ExportTypeDD() As String
        Return u.DDSetSelected("<option value='2'>PDF</option>" & _
                                "<option value='4'>Excel</option>", miExportType)
    End Function

    Protected Function StartingMonthDD() As String
        Dim msOut As String = ""

        ' Builds one option per month. For example, value 1 is paired with MonthName(1, False),
        ' which gives the full name January in an English culture.
        For miCount As Short = 1 To 12
            msOut &= "<option value='" & miCount & "'>" & MonthName(miCount, False) & "</option>"
        Next

        Return u.DDSetSelected(msOut, miStartingMonth)
    End Function

    ''' <summary>
    ''' Lists the company's retainers with Title as the text and RetainerKey as the value, which is
    ''' the same key InputValid reads back from the form.
    ''' </summary>
    Protected Function RetainerDD() As String

        With d
            .RemoveParameters(False)
            .AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
            Return u.DDSetSelected(u.DDBuildDropDown(.ExecuteDataView("sptRetainerGetList"), "Title", "RetainerKey", ""), mlRetainerKey)
        End With

    End Function
    Protected Function ReportOptionDD() As String
        Return u.DDSetSelected("<option value='1'>Hours</option>" & _
                               "<option value='2'>Cost</option>", miReportOption)
    End Function

End Class

End Namespace
