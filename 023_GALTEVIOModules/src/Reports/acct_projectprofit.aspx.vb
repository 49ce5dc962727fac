' Collects the filter, grouping and output options for the project profitability report from a
' posted form. When they pass validation and the Run Report button was pressed, it forwards each
' one with AddParam and runs LegacyProjectProfit through RunDORLEMEXReport. Page_Load drives the
' flow: InputValid copies the form values into the protected fields first, and only then do
' GetStatusCodes and the dropdown builders read those same fields, so a redisplayed form keeps the
' posted selections. On the first, non-postback request the fields keep their initializers, which
' pick the default choice in each list. GetStatusCodes fills two status lists, one with every
' status and one rebuilt from the pipe-separated keys posted in SelectedKeys.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Reports
Public Class acct_projectprofit
    Inherits GALTEVIO.Framework.ReportPage

    ''' <summary>
    ''' Grouping and break selections from the form, each sent unchanged to the report as the
    ''' GroupBy and Break parameters.
    ''' </summary>
    Protected miGroupBy1 As Short
    Protected miGroupBy2 As Short
    Protected miGroupBy3 As Short
    Protected miBreak1 As Short
    Protected miBreak2 As Short
    Protected miBreak3 As Short
    ''' <summary>
    ''' Starts at -3, the value of the All Projects option in StatusListDD, so that option is
    ''' selected before anything is posted; InputValid passes 0, not -3, as its fallback.
    ''' </summary>
    Protected mlProjectStatusKey As Long = -3
    ''' <summary>
    ''' Client ID as typed; mlClientKey is derived from it in InputValid and stays at its initial 0
    ''' when the ID is empty.
    ''' </summary>
    Protected msClientID As String
    Protected mlClientKey As Long = 0
    Protected mlClientDivisionKey As Long
    Protected mlClientProductKey As Long
    Protected mlOfficeKey As Long
    ''' <summary>
    ''' Dates are kept as the strings returned by u.ToSystemDate and are sent to the report as text.
    ''' </summary>
    Protected mdteStartDate As String
    Protected mdteEndDate As String
    ''' <summary>
    ''' 2 matches the PDF option in ExportTypeDD and 4 selects Excel.
    ''' </summary>
    Protected miExportType As Short = 2
    Protected msLabor As String
    Protected miExcludeNoActivity As Integer = 0
    Protected miIncludePrebilledCosts As Integer = 0
    ''' <summary>
    ''' 1 is the Transaction Date option and 0 is Date Billed in TransorBilledDD; 1 is also the
    ''' fallback InputValid passes.
    ''' </summary>
    Protected miOnTransOrBilled As Integer = 1
    Protected miShowBilledDifference As Integer = 0
    Protected miShowBilledToDate As Integer = 0
    ''' <summary>
    ''' Option markup for the two status lists, filled by GetStatusCodes; msSelectedDD stays Nothing
    ''' unless status keys were posted.
    ''' </summary>
    Protected msAvailableDD As String
    Protected msSelectedDD As String
    ''' <summary>
    ''' Pipe-separated status keys from the form, for example "3|7"; the empty initializer makes
    ''' GetStatusCodes skip the selected list on a first request.
    ''' </summary>
    Protected msSelectedKeys As String = ""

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
    ''' Runs on every request; the report is produced only on a postback where InputValid succeeds
    ''' and the pressed command is Run Report, and the tabs, status lists and buttons are set up
    ''' afterwards in every case.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UsingCalendar = True
        InitPage("legacy_acct_projectprofit")

        If IsPostBack Then
            ' Sets msCommandButton, which the check below compares, so it must run first.
            GetButton("Save", "CommandButton")
            ' InputValid runs on each postback, whatever the command, so the fields it fills are
            ' ready for the dropdowns when the page is shown again.
            If InputValid() Then
                If msCommandButton = "Run Report" Then
                    ' Parameter names must match what LegacyProjectProfit reads; numbers go as
                    ' their string form, so a GroupBy1 of 203 is sent as "203".
                    AddParam("ExportType", CStr(miExportType))
                    AddParam("GroupBy1", CStr(miGroupBy1))
                    AddParam("GroupBy2", CStr(miGroupBy2))
                    AddParam("GroupBy3", CStr(miGroupBy3))
                    AddParam("Break1", CStr(miBreak1))
                    AddParam("Break2", CStr(miBreak2))
                    AddParam("Break3", CStr(miBreak3))
                    AddParam("ClientKey", CStr(mlClientKey))
                    AddParam("ProjectStatusKey", CStr(mlProjectStatusKey))
                    AddParam("ClientDivisionKey", CStr(mlClientDivisionKey))
                    AddParam("ClientProductKey", CStr(mlClientProductKey))
                    AddParam("OfficeKey", CStr(mlOfficeKey))
                    AddParam("StartDate", mdteStartDate)
                    AddParam("EndDate", mdteEndDate)
                    AddParam("Labor", msLabor)
                    AddParam("ExcludeNoActivity", CStr(miExcludeNoActivity))
                    AddParam("IncludePrebilledCosts", CStr(miIncludePrebilledCosts))
                    AddParam("OnTransOrBilled", CStr(miOnTransOrBilled))
                    AddParam("ShowBilledDifference", CStr(miShowBilledDifference))
                    AddParam("ShowBilledToDate", CStr(miShowBilledToDate))
                    AddParam("SelectedKeys", msSelectedKeys)

                    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.LegacyProjectProfit)

                End If
            End If
        End If

        ' Runs after InputValid so msSelectedKeys already holds the posted keys; on a first
        ' request it is empty and only the full status list is built.
        GetStatusCodes()

        With ctlFormTabs
            .AddCrumb("Project Profitability")
            .CCSection = CCSection.Staff
            .Theme = CShort(mlTheme)
        End With

        AddSecondButton()

        With ctlFormButtons
            .AddButton("Run Report")
        End With

    End Sub

    ''' <summary>
    ''' Reads every field from Request.Form, resolves the client ID to a key and checks the dates,
    ''' returning True only when u.ErrorCount is 0 at the end; failed checks go through u.ErrorAdd
    ''' instead of leaving early, so every message is gathered in one pass.
    ''' </summary>
    Function InputValid() As Boolean
        ' The second argument is the fallback given for each field: 0 for most, 2 for ExportType
        ' and 1 for OnTransOrBilled, matching the field initializers; the No Grouping option posts
        ' an empty value.
        miGroupBy1 = CShort(u.OverrideBlank(Request.Form("GroupBy1"), CLng(0)))
        miGroupBy2 = CShort(u.OverrideBlank(Request.Form("GroupBy2"), CLng(0)))
        miGroupBy3 = CShort(u.OverrideBlank(Request.Form("GroupBy3"), CLng(0)))
        miBreak1 = CShort(u.OverrideBlank(Request.Form("Break1"), CLng(0)))
        miBreak2 = CShort(u.OverrideBlank(Request.Form("Break2"), CLng(0)))
        miBreak3 = CShort(u.OverrideBlank(Request.Form("Break3"), CLng(0)))
        ' The fallback here is 0, the Only Selected Status Codes option, rather than the -3
        ' initializer.
        mlProjectStatusKey = u.OverrideBlank(Request.Form("ProjectStatusKey"), CLng(0))
        msClientID = u.OverrideBlank(Request.Form("ClientID"))
        mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), CLng(0))
        mdteStartDate = u.ToSystemDate(Request.Form("StartDate"), "The start date is not a valid date", s.Culture)
        mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "The end date is not a valid date", s.Culture)
        miExportType = CShort(u.OverrideBlank(Request.Form("ExportType"), CLng(2)))
        msLabor = u.OverrideBlank(Request.Form("Labor"))
        mlClientDivisionKey = u.OverrideBlank(Request.Form("ClientDivisionKey"), CLng(0))
        mlClientProductKey = u.OverrideBlank(Request.Form("ClientProductKey"), CLng(0))
        miExcludeNoActivity = CInt(u.OverrideBlank(Request.Form("ExcludeNoActivity"), CLng(0)))
        miIncludePrebilledCosts = CInt(u.OverrideBlank(Request.Form("IncludePrebilledCosts"), CLng(0)))
        miOnTransOrBilled = CInt(u.OverrideBlank(Request.Form("OnTransOrBilled"), CLng(1)))
        miShowBilledDifference = CInt(u.OverrideBlank(Request.Form("ShowBilledDifference"), CLng(0)))
        miShowBilledToDate = CInt(u.OverrideBlank(Request.Form("ShowBilledToDate"), CLng(0)))
        msSelectedKeys = u.OverrideBlank(Request.Form("SelectedKeys"))

        ' An empty client ID means no client filter and leaves mlClientKey at 0; a non-empty ID
        ' that f.ValidClient turns into 0 is reported as an error.
        If msClientID.Length > 0 Then
            mlClientKey = f.ValidClient(s.CompanyKey, msClientID)
            If mlClientKey = 0 Then
                u.ErrorAdd("The " & s.LangS("Client") & " ID specified is not valid")
            End If
        End If

        ' Blank dates are accepted and skip validation; only supplied dates are checked.
        If Len(mdteStartDate) > 0 Then
            u.ValidateDate(mdteStartDate, "The Starting Date is not a valid date")
        End If
        If Len(mdteEndDate) > 0 Then
            u.ValidateDate(mdteEndDate, "The Through Date is not a valid date")
        End If


        If u.ErrorCount = 0 Then
            Return True
        End If

        Return False

    End Function


    ''' <summary>
    ''' The three grouping lists offer the same options, 201 to 208, and differ only in which field
    ''' marks the selection, so a change to the choices must be made in all three.
    ''' </summary>
    Function GroupByDD1() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" &
                               "<option value='201'>" & s.LangS("Client") & "</option>" &
                               "<option value='202'>Parent Company</option>" &
                               "<option value='203'>Project Type</option>" &
                               "<option value='204'>AE</option>" &
                               "<option value='205'>Campaign</option>" &
                               "<option value='206'>Division</option>" &
                               "<option value='207'>Product</option>" &
                               "<option value='208'>" & s.LangS("Client") & " Type</option>", CStr(miGroupBy1))
    End Function

    Function GroupByDD2() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" &
                               "<option value='201'>" & s.LangS("Client") & "</option>" &
                               "<option value='202'>Parent Company</option>" &
                               "<option value='203'>Project Type</option>" &
                               "<option value='204'>AE</option>" &
                               "<option value='205'>Campaign</option>" &
                               "<option value='206'>Division</option>" &
                               "<option value='207'>Product</option>" &
                               "<option value='208'>" & s.LangS("Client") & " Type</option>", CStr(miGroupBy2))
    End Function

    Function GroupByDD3() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" &
                               "<option value='201'>" & s.LangS("Client") & "</option>" &
                               "<option value='202'>Parent Company</option>" &
                               "<option value='203'>Project Type</option>" &
                               "<option value='204'>AE</option>" &
                               "<option value='205'>Campaign</option>" &
                               "<option value='206'>Division</option>" &
                               "<option value='207'>Product</option>" &
                               "<option value='208'>" & s.LangS("Client") & " Type</option>", CStr(miGroupBy3))
    End Function

    ''' <summary>
    ''' The option values are the 1 and 0 stored in miOnTransOrBilled.
    ''' </summary>
    Function TransorBilledDD() As String
        Return u.DDSetSelected("<option value='1'>Transaction Date</option>" &
                               "<option value='0'>Date Billed</option>", CStr(miOnTransOrBilled))
    End Function

    ''' <summary>
    ''' Lists the current company's offices with sptOfficeGetList and selects the entry matching
    ''' mlOfficeKey, which is 0 on a first request.
    ''' </summary>
    Function OfficeDD() As String
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        d.AddParameter("@OfficeKey", mlOfficeKey)
        Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptOfficeGetList"), "OfficeName", "OfficeKey"), CStr(mlOfficeKey))
    End Function

    ''' <summary>
    ''' Returns a fixed four-option list with keys -3, -1, -2 and 0, selecting the one equal to
    ''' mlProjectStatusKey; 0 is labelled Only Selected Status Codes.
    ''' </summary>
    Function StatusListDD() As String
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)

        Dim DropdownList As String = "<option value='-3'>All Projects</option>" &
                 "<option value='-1'>All Active Projects</option>" &
                 "<option value='-2'>All Inactive Projects</option>" &
                 "<option value='0'>Only Selected Status Codes</option>"

        Return u.DDSetSelected(DropdownList, CStr(mlProjectStatusKey))
    End Function

    Function ExportTypeDD() As String
        Return u.DDSetSelected("<option value='2'>PDF</option>" &
                                "<option value='4'>Excel</option>", CStr(miExportType))
    End Function

    Function LaborDD() As String
        Return u.DDSetSelected("<option value='Net'>Net</option>" &
                                "<option value='Gross'>Gross</option>", msLabor)
    End Function

    ''' <summary>
    ''' Divisions are listed for the client in mlClientKey, so with no client ID posted the key
    ''' passed is 0.
    ''' </summary>
    Protected Function ClientDivisionDD() As String
        d.RemoveParameters()
        d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
        d.AddParameter("@ClientDivisionKey", mlClientDivisionKey)
        Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientDivisionGetActiveList"), "DivisionName", "ClientDivisionKey"), CStr(mlClientDivisionKey))
    End Function

    ''' <summary>
    ''' Picks one of two procedures: with no division (mlClientDivisionKey = 0) it lists the
    ''' client's products through sptClientProductGetList; otherwise it adds the division key and
    ''' uses sptClientProductGetDivisonList.
    ''' </summary>
    Protected Function ClientProductDD() As String

        d.RemoveParameters()
        d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)

        ' Returns before the division parameter is added, so the client-only procedure receives
        ' just @ClientKey.
        If mlClientDivisionKey = 0 Then
            Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientProductGetList"), "ProductName", "ClientProductKey"), CStr(mlClientProductKey))
        End If

        d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(mlClientDivisionKey, 0))
        Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientProductGetDivisonList"), "ProductName", "ClientProductKey"), CStr(mlClientProductKey))

    End Function

    ''' <summary>
    ''' Builds msAvailableDD from all of the company's statuses and, when keys were posted, a second
    ''' list from those keys alone, so the chosen statuses are kept across a postback.
    ''' </summary>
    Private Sub GetStatusCodes()
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.CompanyKey)
        msAvailableDD = u.DDBuildDropDown(d.ExecuteDataView("sptProjectStatusGetList"), "ProjectStatus", "ProjectStatusKey", True)

        If msSelectedKeys.Length > 0 Then
            Dim lasKeyArray() As String
            Dim lsKey As Long
            ' An in-memory table with the same two column names as the full status list, so
            ' DDBuildDropDown is called the same way for both.
            Dim ldvProjectStatusKeys As New DataView
            Dim ldtProjectStatusKeys As New DataTable
            Dim lExistingRecord As DataRowView

            With ldtProjectStatusKeys
                .TableName = "SelectedKeys"
                .Columns.Add("ProjectStatusKey", GetType(System.Int64))
                .Columns.Add("ProjectStatus", GetType(System.String))
            End With

            ldvProjectStatusKeys.Table = ldtProjectStatusKeys
            ' Keys are split on '|' with no trimming or de-duplication: "3|7" gives two rows with
            ' keys 3 and 7, and "3|3" gives two identical rows.
            lasKeyArray = msSelectedKeys.Split("|"c)

            For Each lsKey In lasKeyArray
                ' Each key becomes a new row whose display name comes from f.GetStatusName.
                lExistingRecord = ldvProjectStatusKeys.AddNew
                lExistingRecord.BeginEdit()
                lExistingRecord("ProjectStatusKey") = lsKey
                lExistingRecord("ProjectStatus") = f.GetStatusName(lsKey)
                lExistingRecord.EndEdit()
            Next

            ' Rows keep the order of the posted keys.
            msSelectedDD = u.DDBuildDropDown(ldvProjectStatusKeys, "ProjectStatus", "ProjectStatusKey", True)
        End If

    End Sub

End Class
End Namespace
