' Collects grouping, as-of date, advance billing and client filters for the project
' work-in-progress report. On a valid postback where Run Report was pressed, it passes them with
' AddParam to LegacyProjectWIPAnalysis through RunDORLEMEXReport. InputValid fills the protected
' fields from the form first; the dropdown builders then read the same fields, so the redisplayed
' form keeps the posted choices. The as-of date is required and starts as today's date on the
' first request.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Reports
Public Class acct_projectwip
    Inherits GALTEVIO.Framework.ReportPage

    Protected miGroupBy1 As Short
    Protected miGroupBy2 As Short
    Protected miBreak1 As Short
    Protected miBreak2 As Short
    ''' <summary>
    ''' As-of date as a string: today's short date on the first request, the posted value on
    ''' postback.
    ''' </summary>
    Protected mdteEndDate As String
    Protected miExportType As Short = 2
    ''' <summary>
    ''' Sent as IncludeAdvBill; 0 is the fallback InputValid passes.
    ''' </summary>
    Protected miIncludeAdvBill As Short = 0
    Protected msClientID As String
    ''' <summary>
    ''' Stays 0 when no client ID is posted, and that 0 is what gets sent as ClientKey.
    ''' </summary>
    Protected mlClientKey As Long = 0
    Protected mlClientDivisionKey As Long
    Protected mlClientProductKey As Long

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

    ''' <summary>
    ''' The report runs only on a postback where InputValid succeeds and the command is Run Report;
    ''' tabs and buttons are added on every request.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UsingCalendar = True
        InitPage("legacy_acct_projectwip")

        If IsPostBack Then
            GetButton("Save", "CommandButton")
            If InputValid() Then
                If msCommandButton = "Run Report" Then
                    AddParam("ExportType", CStr(miExportType))
                    AddParam("GroupBy1", CStr(miGroupBy1))
                    AddParam("GroupBy2", CStr(miGroupBy2))
                    AddParam("Break1", CStr(miBreak1))
                    AddParam("Break2", CStr(miBreak2))
                    AddParam("EndDate", mdteEndDate)
                    AddParam("IncludeAdvBill", CStr(miIncludeAdvBill))
                    AddParam("ClientKey", CStr(mlClientKey))
                    AddParam("ClientDivisionKey", CStr(mlClientDivisionKey))
                    AddParam("ClientProductKey", CStr(mlClientProductKey))

                    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.LegacyProjectWIPAnalysis)

                End If
            End If
        Else 'First time into page
            ' Gives the as-of date a starting value in the server's short date format; later
            ' requests take it from the form instead.
            mdteEndDate = Now.ToShortDateString
        End If

        With ctlFormTabs
            .AddCrumb("Project Work In Progress")
            .CCSection = CCSection.Staff
            .Theme = CShort(mlTheme)
        End With

        AddSecondButton()

        With ctlFormButtons
            .AddButton("Run Report")
        End With

    End Sub

    ''' <summary>
    ''' Returns True only if u.ErrorCount is 0 after the client and date checks; unlike the other
    ''' two report pages, a blank date is an error here.
    ''' </summary>
    Function InputValid() As Boolean
        miGroupBy1 = CShort(u.OverrideBlank(Request.Form("GroupBy1"), CLng(0)))
        miGroupBy2 = CShort(u.OverrideBlank(Request.Form("GroupBy2"), CLng(0)))
        miBreak1 = CShort(u.OverrideBlank(Request.Form("Break1"), CLng(0)))
        miBreak2 = CShort(u.OverrideBlank(Request.Form("Break2"), CLng(0)))
        ' The argument order differs from the other ToSystemDate calls: the culture goes second as
        ' a string and -1 third.
        mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), CStr(s.Culture), -1)
        miExportType = CShort(u.OverrideBlank(Request.Form("ExportType"), CLng(2)))
        miIncludeAdvBill = CShort(u.OverrideBlank(Request.Form("IncludeAdvBill"), CLng(0)))
        msClientID = u.OverrideBlank(Request.Form("ClientID"))
        mlClientDivisionKey = u.OverrideBlank(Request.Form("ClientDivisionKey"), CLng(0))
        mlClientProductKey = u.OverrideBlank(Request.Form("ClientProductKey"), CLng(0))

        If msClientID.Length > 0 Then
            mlClientKey = f.ValidClient(s.CompanyKey, msClientID)
            If mlClientKey = 0 Then
                u.ErrorAdd("The " & s.LangS("Client") & " ID specified is not valid")
            End If
        End If

        ' An empty date adds "An As Of Date is required", so InputValid returns False and no
        ' report runs.
        If Len(mdteEndDate) > 0 Then
            u.ValidateDate(mdteEndDate, "The As Of Date is not a valid date")
        Else
            u.ErrorAdd("An As Of Date is required")
        End If

        If u.ErrorCount = 0 Then
            Return True
        End If

        Return False

    End Function

    Function ExportTypeDD() As String
        Return u.DDSetSelected("<option value='2'>PDF</option>" &
                                "<option value='4'>Excel</option>", CStr(miExportType))
    End Function

    ''' <summary>
    ''' Uses grouping codes 1, 4 and 5 alongside 206 and 207; the two grouping lists must stay
    ''' identical apart from the field that marks the selection.
    ''' </summary>
    Function GroupByDD1() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" &
                            "<option value='1'>Office</option>" &
                            "<option value='4'>" & s.LangS("Client") & "</option>" &
                            "<option value='5'>Account Manager</option>" &
                            "<option value='206'>Division</option>" &
                            "<option value='207'>Product</option>", CStr(miGroupBy1))
    End Function

    Function GroupByDD2() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" &
                               "<option value='1'>Office</option>" &
                               "<option value='4'>" & s.LangS("Client") & "</option>" &
                               "<option value='5'>Account Manager</option>" &
                               "<option value='206'>Division</option>" &
                               "<option value='207'>Product</option>", CStr(miGroupBy2))
    End Function
    Protected Function ClientDivisionDD() As String
        d.RemoveParameters()
        d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
        d.AddParameter("@ClientDivisionKey", mlClientDivisionKey)
        Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientDivisionGetActiveList"), "DivisionName", "ClientDivisionKey"), CStr(mlClientDivisionKey))
    End Function

    ''' <summary>
    ''' With mlClientDivisionKey at 0 the client's products come from sptClientProductGetList;
    ''' otherwise the division key is added and sptClientProductGetDivisonList is used.
    ''' </summary>
    Protected Function ClientProductDD() As String

        d.RemoveParameters()
        d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)

        If mlClientDivisionKey = 0 Then
            Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientProductGetList"), "ProductName", "ClientProductKey"), CStr(mlClientProductKey))
        End If

        d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(mlClientDivisionKey, 0))
        Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientProductGetDivisonList"), "ProductName", "ClientProductKey"), CStr(mlClientProductKey))

    End Function

End Class
End Namespace
