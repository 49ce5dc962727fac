' Runs the retainer monthly hours or cost report. On the first request the year and month default
' to today. On a postback, InputValid reads and checks the form and fills the fields, and
' Page_Load passes each field to rptPNMonthlyHours as a named parameter. The dropdown builders
' read the same fields, so they show the posted choices after a postback and the defaults
' otherwise.
Imports GALTEVIO.Framework.Utility
Imports GALTEVIO.Framework.Controls
Imports System.Web.HttpContext

Namespace Reports

    Public Class PN_MonthlyHours
        Inherits GALTEVIO.Framework.ReportPage

        Protected msClientID As String
        Protected miStartingYear As Integer
        Protected miStartingMonth As Short
        ''' <summary>
        ''' The defaults 2 and 1 match the PDF and Hours option values in ExportTypeDD and
        ''' ReportOptionDD. InputValid also uses them as fallbacks for blank posts.
        ''' </summary>
        Protected miExportType As Short = 2
        Protected miReportOption As Short = 1

        Private mlClientKey As Long
        Private mlRetainerKey As Long
        Private msRetainerNumber As String

#Region "Windows Form Designer generated code"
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
            'Put user code to initialize the page here

            UsingCalendar = True
            InitPage("brivirexMonthyActualHours")

            If IsPostBack Then
                ' InputValid has to run before the AddParam calls, because it loads every value
                ' they send. If it records any error, the report is skipped and the page is shown
                ' again.
                If InputValid() Then
                    'process the report
                    AddParam("ExportType", miExportType)
                    ' The retainer "number" sent here is the Title column of the retainer row. It
                    ' stays unset when the lookup finds no row.
                    AddParam("RetainerNumber", msRetainerNumber)
                    AddParam("RetainerKey", mlRetainerKey)
                    AddParam("ClientID", msClientID)
                    AddParam("ClientKey", mlClientKey)
                    AddParam("StartingYear", miStartingYear)
                    AddParam("StartingMonth", miStartingMonth)
                    AddParam("ReportOption", miReportOption)

                    RunReport("rptPNMonthlyHours")
                End If
            Else
                ' These defaults apply only on the first request. On a postback the fields start
                ' at 0 and are loaded from the form.
                miStartingYear = Now.Year
                miStartingMonth = Now.Month
            End If

            With ctlFormTabs
                .AddCrumb("Retainer Monthly Actual Hours", "")
                .CCSection = CCSection.Staff
                .Theme = mlTheme
            End With
            AddSecondButton()

            With ctlFormButtons
                .AddButton("Run Report")
            End With

        End Sub

        Public Function InputValid() As Boolean

            Dim oRow As DataRow

            miExportType = OverrideBlank(Request.Form("ExportType"), 2)
            miReportOption = OverrideBlank(Request.Form("ReportOption"), 1)
            ' A blank RetainerKey becomes 0, and the lookup below still runs with that key.
            mlRetainerKey = OverrideBlank(Request.Form("RetainerKey"), 0)

            With d
                .RemoveParameters()
                .AddParameter("@RetainerKey", mlRetainerKey)
                oRow = .ExecuteDataRow("sptRetainerGet")
                ' Populated guards the row read, so a key of 0 or an unknown key leaves
                ' msRetainerNumber unset instead of failing.
                If .Populated Then
                    msRetainerNumber = OverrideNull(oRow.Item("Title"))
                End If
            End With

            msClientID = OverrideBlank(Request.Form("ClientID"))
            ' The Client ID is optional. An empty value keeps mlClientKey at 0 with no error, and
            ' only a non-empty ID that resolves to 0 or less is rejected.
            If msClientID.Length > 0 Then
                mlClientKey = f.ValidClient(s.CompanyKey, msClientID)
                If mlClientKey <= 0 Then
                    ErrorAdd("Please enter a valid Client ID")
                End If
            End If
            ' The year is checked for presence, then for a numeric form, and each failure records
            ' its own message. On failure miStartingYear stays 0.
            If Required(Request.Form("StartingYear"), "The Starting Year is required") Then
                If ValidateNumber(Request.Form("StartingYear"), "The Starting Year is not a valid number") Then
                    miStartingYear = OverrideBlank(Request.Form("StartingYear"), 0)
                End If
            End If
            ' The month is not validated. A blank value gives 0, which matches none of
            ' StartingMonthDD's values 1 to 12.
            miStartingMonth = OverrideBlank(Request.Form("StartingMonth"), 0)

            ' ErrorCount counts every error added above, so one bad client ID or year is enough to
            ' block the report.
            If ErrorCount = 0 Then
                InputValid = True
            Else
                InputValid = False
            End If

        End Function

        Protected Function ExportTypeDD() As String
            Return DDSetSelected("<option value='2'>PDF</option><option value='4'>Excel</option>", miExportType)
        End Function

        Protected Function StartingMonthDD() As String
            Dim i As Short
            Dim sRet As String = ""
            For i = 1 To 12
                ' Each option's value is the month number and its text is the full month name. For
                ' example, i = 3 gives value '3' with "March" under an English culture.
                sRet = sRet & "<option value='" & i & "'>" & MonthName(i, False) & "</option>"
            Next
            Return DDSetSelected(sRet, miStartingMonth)
        End Function

        Protected Function RetainerDD() As String
            With d
                .RemoveParameters()
                .AddParameter("@CompanyKey", s.CompanyKey)
                ' The retainers are listed for the CompanyKey, with Title as the text and
                ' RetainerKey as the value. The posted RetainerKey is what InputValid looks up.
                Return DDSetSelected(DDBuildDropDown(.ExecuteDataView("sptRetainerGetList"), "Title", "RetainerKey"), mlRetainerKey)
            End With
        End Function

        Protected Function ReportOptionDD() As String
            Return DDSetSelected("<option value='1'>Hours</option><option value='2'>Cost</option>", miReportOption)
        End Function


    End Class

End Namespace
