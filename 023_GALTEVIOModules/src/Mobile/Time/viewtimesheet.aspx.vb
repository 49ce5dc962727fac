Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports GALTEVIO.Framework

Imports App_Code

Namespace Mobile.Time
Public Class viewtimesheet
    Inherits Framework.ReportPage

    Protected msTimeKey As String
    Protected mlTimeSheetKey As Long
    Protected mlUserKey As Long
    Protected mlProjectKey As Long
    Protected msProjectNumber As String
    Protected msProjectName As String
    Protected mlTaskKey As Long
    Protected msTaskID As String
    Protected msTaskName As String
    Protected mlServiceKey As Long
    Protected mlRateLevel As Long
    Protected mdteWorkDate As String
    Protected mdteStartTime As String
    Protected mdteEndTime As String
    Protected mdActualHours As Double
    Protected msComments As String
    Protected miLinkSource As Short
    Protected tblTime As HtmlTable  'HTML TABLE
    Protected PageList As Framework.Controls.DataGrid
    Protected ProjectList As Framework.Controls.DataGrid
    Protected DayList As Framework.Controls.DataGrid

    Protected mbReqProjectOnTime As Boolean
    Protected mbShowServicesOnGrid As Boolean      'TIMESHEET-LEVEL COLUMN AND ROW PREFERENCE
    Protected mbReqServiceOnTime As Boolean

    Protected mdteStartDate As Date
    Protected mdteEndDate As Date

    Protected miStatus As Integer               'TIME SHEET STATUS (from UL_TimeStatus Lookuplist: 1=Incomplete 2=Submitted 3=Rejected 4=Approved)
    Protected msApprovalComments As String      'APPROVAL COMMENTS
    Protected mdteDateCreated As String         'DATE CREATED
    Protected mdteDateSubmitted As String     'DATE SUBMITTED
    Protected mdteDateApproved As String       'DATE APPROVED
    Protected msApproverEmail As String           'APPROVER EMAIL ADDRESS
    Protected mlApproverKey As Long               'APPROVER KEY

    Protected msUserName As String                'USER NAME AND EMAIL ADDRESS
    Protected msUserEmail As String

    Protected mbLocked As Boolean                'IF BILLED OR WIP, TIME IS LOCKED

    Protected miBilled As Short                 'DETAILS OF TIME BEING LOCKED
    Protected miWip As Short

    Protected miUserRateLevel As Long           'TO SHOW ON APPROVAL GRID...
    Protected msServiceDD(5) As String          'TO POPULATE SERVICE DROP DOWNS
    Protected mbEditRateLevel As Boolean
    Protected mbAllowEdit As Boolean          'IF WE CAN EDIT THIS ROW in the grid.

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        DualModeQS = True
        InitPage()
        MobileHeader.s = s

        'GET URL PARAMETERS
        miLinkSource = CShort(u.OverrideBlank(QS("LinkSource", False), 1, ""))
        mlTimeSheetKey = u.OverrideBlank(QS("TimeSheetKey", False), 0, "")

        If mlTimeSheetKey = 0 Then Response.Redirect("mytimesheets.aspx")

        f.platinumRedirect(s.CompanyKey, Response, Framework.Functions.redirectEntity.Time, mlTimeSheetKey, True, "")

        If IsPostBack Then
            AddParam("TimeSheetKey", mlTimeSheetKey)
            GetButton("Save", "CommandButton")
            Dim row As DataRow
            Select Case msCommandButton
                Case "Copy Time Sheet" : CopyTimeSheet()
            End Select

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
            row = d.ExecuteDataRow("sptTimeOptionGet")
            If Not row Is Nothing Then
                If u.OverrideNull(row("TimeSheetPeriod"), 1) = 2 And u.OverrideNull(row("PrintAsGrid"), 0) = 1 Then
                    RunReport("rptTimeSheetWeek")
                Else
                    RunReport("rptTimeSheet")
                End If
            Else
                RunReport("rptTimeSheet")
            End If
        Else
            'IF POSTBACK, SKIP THIS, BUT OTHERWISE...
            ctlFormButtons.AddButton("Copy Time Sheet")
            AddSecondButton()
        End If
        'END POSTBACK

        'GET THE TIME SHEET HEADER INFORMATION
        GetTimeSheetData()
        GetList()

        AddField("TimeSheetKey", mlTimeSheetKey)
        AddField("LinkSource", CStr(miLinkSource))
    End Sub

    Private Sub CopyTimeSheet()
        Response.Redirect(u.BuildLink("copytimesheet.aspx", "ReturnPage=singleentry.aspx&LinkSource=" & miLinkSource & "&CopyTimeSheetKey=" & mlTimeSheetKey & "&LinkDetailSource=1", False))
    End Sub

    Private Sub GetTimeSettings()
        'GET TIME SHEET OPTIONS
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        row = d.ExecuteDataRow("sptTimeOptionGet")
        mbReqProjectOnTime = u.DBBool(row("ReqProjectOnTime"))
        mbShowServicesOnGrid = u.DBBool(row("ShowServicesOnGrid"))
        mbReqServiceOnTime = u.DBBool(row("ReqServiceOnTime"))
    End Sub

    Private Sub GetTimeSheetData()
        'GET THE TIME SHEET FROM THE RECORD
        d.RemoveParameters(False)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, 16, mlTimeSheetKey, 0, 0)
        row = d.ExecuteDataRow("sptTimeSheetGet")

        If d.Populated Then
            'ASSIGN DATA INTO VARIABLES
            mlUserKey = u.OverrideNull(row("UserKey"), 0)
            mdteStartDate = u.OverrideNull(row("StartDate"), "")
            mdteEndDate = u.OverrideNull(row("EndDate"), "")

            miStatus = u.OverrideNull(row("Status"), 0)                   'STATUS AND RIGHTS REQUIREMENTS (lock time, show label etc)
            msApprovalComments = u.OverrideNull(row("ApprovalComments"), "")
            mdteDateCreated = u.OverrideNull(row("DateCreated"), "")          'DETAILS TO DISPLAY
            mdteDateSubmitted = u.OverrideNull(row("DateSubmitted"), "")
            mdteDateApproved = u.OverrideNull(row("DateApproved"), "")
            msApproverEmail = CStr(u.OverrideNull(row("ApproverEmail")))     'APPROVER NAME AND EMAIL FOR EMAIL APPROVAL MESSAGES.
            msUserName = CStr(u.OverrideNull(row("UserName")))               'NAME AND EMAIL OF TIME SHEET OWNER.
            msUserEmail = CStr(u.OverrideNull(row("UserEmail")))
            mlApproverKey = u.OverrideNull(row("ApproverKey"), 0)
            mbEditRateLevel = f.GetUserRight(mlUserKey, "time_editratelevel")     'DOES CURRENT USER HAVE RIGHT TO EDIT RATE LEVEL OF USER BEING APPROVED.    
            miUserRateLevel = u.OverrideNull(row("RateLevel"), 1)                  'USER'S RATE LEVEL. IF USER IS NOT FOUND, ASSUME LOWEST RATE LEVEL...
            miBilled = CShort(u.OverrideNull(row("Billed"), 0))                          'DETERMINE IF TIME HAS BEEN BILLED - IF SO, LOCK THE DATA.
            miWip = CShort(u.OverrideNull(row("WipPost"), 0))               'SAME AS BILLED.
            If miBilled = 1 Or miWip = 1 Then
                mbLocked = True
            Else
                mbLocked = False
            End If
        Else
            Response.Redirect("mytimesheets.aspx")      'LETS NOT ALLOW TIME SHEET CREATION FROM HERE.  USE NEW METHOD!
        End If
    End Sub

    Private Sub GetList()

        d.RemoveParameters(False)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlTimeSheetKey)
        PageList.DataSource = d.ExecuteDataView("sptTimeGetList")
        PageList.s = s
        PageList.Theme = mlTheme
        PageList.PageVariables.Add("LinkSource", miLinkSource)

        DayList.DataSource = d.ExecuteDataView("sptTimeSheetDaySummary")
        DayList.s = s
        DayList.Theme = mlTheme

        ProjectList.DataSource = d.ExecuteDataView("sptTimeSheetProjectSummary")
        ProjectList.s = s
        ProjectList.Theme = mlTheme

        Me.DataBind()
    End Sub

    Protected Function StatusName() As String
        Select Case miStatus
            Case 1 : StatusName = "Unsubmitted"
            Case 2 : StatusName = "Submitted"
            Case 3 : StatusName = "Rejected"
            Case 4 : StatusName = "Approved"
        End Select
    End Function

End Class
End Namespace
