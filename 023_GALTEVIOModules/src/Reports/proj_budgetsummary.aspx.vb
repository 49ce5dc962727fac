' Builds a request for the legacy project budget summary report. On a postback, the page first
' reads which button was pressed. InputValid then gathers two group-by levels, two break options,
' an as-of date, the client, division and product filters, and the hide-zeros option. Only when
' that passes and the button is Run Report are the values added as parameters and a new
' LegacyProjectBudgetSummary run through RunDORLEMEXReport. The division and product lists are
' queried with mlClientKey and mlClientDivisionKey, so they follow the last posted client.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Reports.StandardReports

Namespace Reports
Public Class proj_budgetsummary
    Inherits GALTEVIO.Framework.ReportPage

    Protected miGroupBy1 As Short
    Protected miGroupBy2 As Short
    Protected miBreak1 As Short
    Protected miBreak2 As Short
    Protected mdteEndDate As String
    Protected miExportType As Short = 2
    Protected miIncludeAdvBill As Short = 0
    Protected msClientID As String
    Protected mlClientKey As Long = 0
    Protected mlClientDivisionKey As Long
    Protected mlClientProductKey As Long
    ''' <summary>
    ''' This starts at 1 for the first render. On a postback with HideZeros blank, it becomes 0, the
    ''' default passed to OverrideBlank.
    ''' </summary>
    Protected miHideZeros As Short = 1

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

        InitPage("legacy_proj_projectsummary", "")

        If IsPostBack Then
            ' The check below compares msCommandButton with Run Report, which is the only button
            ' added to ctlFormButtons. Input is therefore checked on every postback, but the
            ' report runs only for that button.
            GetButton("Save", "CommandButton")

            If InputValid() Then
                If msCommandButton = "Run Report" Then

                    'Create our param list...
                    AddParam("ExportType", miExportType)
                    AddParam("GroupBy1", miGroupBy1)
                    AddParam("GroupBy2", miGroupBy2)
                    AddParam("Break1", miBreak1)
                    AddParam("Break2", miBreak2)
                    AddParam("EndDate", mdteEndDate)
                    AddParam("IncludeAdvBill", miIncludeAdvBill)
                    AddParam("ClientKey", mlClientKey)
                    AddParam("ClientDivisionKey", mlClientDivisionKey)
                    AddParam("ClientProductKey", mlClientProductKey)
                    AddParam("HideZeros", miHideZeros)

                    RunDORLEMEXReport(New LegacyProjectBudgetSummary, False, Nothing)

                End If
            End If 'Input Valid
        Else
            ' The first render proposes today as the As Of Date.
            mdteEndDate = Now.ToShortDateString

        End If

        With ctlFormTabs
            .AddCrumb("Project Budget Summary", "")
            .CCSection = CCSection.Staff
            .Theme = mlTheme
        End With

        AddSecondButton()
        With ctlFormButtons
            .AddButton("Run Report")
        End With

    End Sub

    Function InputValid() As Boolean
        miGroupBy1 = u.OverrideBlank(Request.Form("GroupBy1"), 0, "")
        miGroupBy2 = u.OverrideBlank(Request.Form("GroupBy2"), 0, "")
        miBreak1 = u.OverrideBlank(Request.Form("Break1"), 0, "")
        miBreak2 = u.OverrideBlank(Request.Form("Break2"), 0, "")
        ' The as-of date is converted with the session culture, and an empty result raises the
        ' required-date error below.
        mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "", s.Culture)
        miExportType = u.OverrideBlank(Request.Form("ExportType"), 2, "")
        miIncludeAdvBill = u.OverrideBlank(Request.Form("IncludeAdvBill"), 0, "")
        msClientID = u.OverrideBlank(Request.Form("ClientID"))
        mlClientDivisionKey = u.OverrideBlank(Request.Form("ClientDivisionKey"), 0, "")
        mlClientProductKey = u.OverrideBlank(Request.Form("ClientProductKey"), 0, "")
        miHideZeros = u.OverrideBlank(Request.Form("HideZeros"), 0, "")

        ' When no client ID is posted, mlClientKey keeps its initial 0, and the division and
        ' product lists are then queried with client key 0.
        If msClientID.Length > 0 Then
            mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 0, -1)
            If mlClientKey = 0 Then
                u.ErrorAdd("The " & s.LangS("Client") & " ID specified is not valid")
            End If
        End If

        'Need to validate As Of Date
        If Len(mdteEndDate) > 0 Then
            u.ValidateDate(mdteEndDate, "The As Of Date is not a valid date")
        Else
            u.ErrorAdd("An As Of Date is required")
        End If


        ' The report runs only when neither the client check nor the date check recorded an error.
        If u.ErrorCount = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Function ExportTypeDD() As String
        Return u.DDSetSelected("<option value='2'>PDF</option>" & _
                                "<option value='4'>Excel</option>", miExportType)
    End Function

    ''' <summary>
    ''' Both group-by lists offer the same codes: 1 Office, 4 Client, 5 Account Manager, 206
    ''' Division, 207 Product and 205 Campaign. The blank No Grouping entry reaches InputValid as
    ''' the default 0.
    ''' </summary>
    Function GroupByDD1() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" & _
                               "<option value='1'>Office</option>" & _
                               "<option value='4'>" & s.LangS("Client") & "</option>" & _
                               "<option value='5'>Account Manager</option>" & _
                               "<option value='206'>Division</option>" & _
                               "<option value='207'>Product</option>" & _
                               "<option value='205'>Campaign</option>" & _
                               "", miGroupBy1)
    End Function
    Function GroupByDD2() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" & _
                               "<option value='1'>Office</option>" & _
                               "<option value='4'>" & s.LangS("Client") & "</option>" & _
                               "<option value='5'>Account Manager</option>" & _
                               "<option value='206'>Division</option>" & _
                               "<option value='207'>Product</option>" & _
                               "<option value='205'>Campaign</option>" & _
                               "", miGroupBy2)
    End Function

    ''' <summary>
    ''' Lists the active divisions for the current client key. The current division key is also sent
    ''' to the procedure, and the same key is selected in the result.
    ''' </summary>
    Protected Function ClientDivisionDD() As String

        With d
            .RemoveParameters(False)
            .AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
            .AddParameter("@ClientDivisionKey", mlClientDivisionKey, 0, 0)
            Return u.DDSetSelected(u.DDBuildDropDown(.ExecuteDataView("sptClientDivisionGetActiveList"), "DivisionName", "ClientDivisionKey", ""), mlClientDivisionKey)
        End With

    End Function

    Protected Function ClientProductDD() As String

        With d
            .RemoveParameters(False)
            .AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
            If mlClientDivisionKey = 0 Then
                Return u.DDSetSelected(u.DDBuildDropDown(.ExecuteDataView("sptClientProductGetList"), "ProductName", "ClientProductKey", ""), mlClientProductKey)
            Else
                .AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(mlClientDivisionKey, 0))
                Return u.DDSetSelected(u.DDBuildDropDown(.ExecuteDataView("sptClientProductGetDivisonList"), "ProductName", "ClientProductKey", ""), mlClientProductKey)
            End If
        End With

    End Function


End Class

End Namespace
