Namespace Mobile.Time
Public Class addtimesheet
    Inherits GALTEVIO.Framework.Page

    Protected mlUserKey As Int64
    Protected miTimeSheetMode, miAllowOverlap, miAllowCustomDates As Int16
    Protected mdteStartDate, mdteEndDate, msSelectedOption As String
    Protected mlTimeSheetKey As Int64
    Dim miLinkSource As Int16
    Protected miDateOption As Int16 = 1
    Protected msPeriod As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents MobileHeader As Global.GALTEVIO.Modules.Mobile.header

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UsingCalendar = True
        InitPage()

        MobileHeader.s = s

        'Get code that determines whether multiple time sheets can be created
        'for a single user/month
        GetTimeSettings()

        miLinkSource = u.OverrideBlank(QS("LinkSource", False), 1, "")

        Select Case miLinkSource
            Case 1
                msListingPage = "mytimesheets.aspx"
            Case 2
                msListingPage = "alltimesheets.aspx"
        End Select

        If Not IsPostBack Then
            mlUserKey = s.UserKey
        Else
            mlUserKey = u.OverrideBlank(Request.Form("UserKey"), 0, "")
            If mlUserKey <> s.UserKey And Not s.Right("billingviewalltime") Then
                mlUserKey = s.UserKey
                u.ErrorAdd("The selected user is not available")
            End If
            ReadForm()
            If msCommandButton = "Create Time Sheet" Then CreateTimeSheet()
        End If

        ctlFormButtons.AddButton("Create Time Sheet")
        AddSecondButton()
        AddField("LinkSource", CStr(miLinkSource))

    End Sub
    Private Sub GetTimeSettings()

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        row = d.ExecuteDataRow("sptTimeOptionGet")

        'If a company hasn't edited their time settings, the default is to
        'create weekly time sheets and to allow multiple time sheets per month
        miTimeSheetMode = u.OverrideNull(row("TimeSheetPeriod"), 1)
        miAllowOverlap = u.OverrideNull(row("AllowOverlap"), 1)
        miAllowCustomDates = u.OverrideNull(row("AllowCustomDates"), 0)

    End Sub
    Private Sub ReadForm()


        GetButton("Save", "CommandButton")
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
        miDateOption = u.OverrideBlank(Request.Form("DateOption"), 1, "")
        msPeriod = u.OverrideBlank(Request.Form("TimePeriod"))
        mdteStartDate = u.ToSystemDate(Request.Form("StartDate"), "", -1)
        mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "", -1)

    End Sub
    Private Function ValidateForm() As Boolean
        Dim sEntries() As String

        'If the date option is based on a pre-defined time period (e.g. "weekly" or "monthly"),
        'then populate the start/end dates based on what has been selected in the time period dropdown
        If miDateOption = 1 Then
            If msPeriod.Length = 0 Then
                u.ErrorAdd("No Time Period was selected")
            Else
                sEntries = Split(msPeriod, "|")
                'If entries.length is not equal to 3, then something has gone wrong.
                If Not sEntries.Length = 3 Then
                    u.ErrorAdd("The system was not able to determine a time period")
                Else
                    'If someone selected an option that would create an overlap, reject it
                    If miAllowOverlap = 0 Then If Len(sEntries(2)) > 0 Then AppendError("Timesheet dates may not overlap")

                    'If there are no errors so far, then go ahead and load the start/end 
                    'dates so we can proceed with time sheet creation
                    If u.ErrorCount = 0 Then
                        mdteStartDate = sEntries(0)
                        mdteEndDate = sEntries(1)
                    End If
                End If
            End If
        Else
            'Do a check so if the date option is custom, the start and end
            'dates are no more than a month apart
            If mdteStartDate.Length > 0 Then
                If Not IsDate(mdteStartDate) Then
                    u.ErrorAdd("The start date is not a valid time format")
                End If
            Else
                u.ErrorAdd("A start date is required")
            End If

            If mdteEndDate.Length > 0 Then
                If Not IsDate(mdteEndDate) Then
                    u.ErrorAdd("The end date is not a valid time format")
                End If
            Else
                u.ErrorAdd("An end date is required")
            End If

            If u.ErrorCount = 0 Then
                If CDate(mdteStartDate) > CDate(mdteEndDate) Then
                    u.ErrorAdd("End date must be after Start date")
                Else
                    If DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(mdteStartDate), CDate(mdteEndDate)) > 31 Then
                        u.ErrorAdd("The date range is limited to a month")
                    End If
                End If

                If miAllowOverlap = 0 Then
                    If Not CheckNoOverlap() Then
                        AppendError("Timesheet dates may not overlap")
                    End If
                End If
            End If
        End If

        If u.ErrorCount > 0 Then : Return False
        Else : Return True
        End If

    End Function
    Private Sub CreateTimeSheet()
        If ValidateForm() Then
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
            d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, mdteStartDate)
            d.AddParameter("@EndDate", SqlDbType.SmallDateTime, mdteEndDate)
            d.AddParameter("@Status", SqlDbType.SmallInt, 1)
            d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
            d.AddParameter("@DateCreated", SqlDbType.SmallDateTime, Now.ToShortDateString)
            d.AddParameter("@DateSubmitted", SqlDbType.SmallDateTime, DBNull.Value)
            d.AddParameter("@DateApproved", SqlDbType.SmallDateTime, DBNull.Value)
            d.ExecNonQuery("sptTimeSheetInsert")

            Response.Redirect(u.BuildLink("singleentry.aspx", "LinkSource=" & miLinkSource & "&TimeSheetKey=" & d.ReturnValue, False))
        End If

    End Sub
    Private Function CheckNoOverlap() As Boolean

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, mdteStartDate)
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, mdteEndDate)
        d.ExecNonQuery("sptTimeSheetCheckNoOverlap")

        If d.ReturnValue = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    Protected Function NewTimeSheetsDD() As String
        Dim sbString As New System.Text.StringBuilder
        Dim sSQL As String
        Dim loView As DataView
        Dim loRowView As DataRowView
        Dim loStartDate, loEndDate As Date
        Dim sStartDate, sEndDate As String

        d.AutoCloseConnection = False
        'Populate a temp table with all time periods of concern
        sSQL = "IF EXISTS (SELECT * From sysobjects WHERE name = '#TimePeriods') DROP TABLE #TimePeriods"
        d.RemoveParameters(False)
        d.ExecNonQuery(Data.CommandType.Text, sSQL, True)

        sSQL = "CREATE TABLE #TimePeriods"
        sSQL = sSQL & " (BeginPeriod smalldatetime null,"
        sSQL = sSQL & " EndPeriod smalldatetime null,"
        sSQL = sSQL & " AlreadyCreated char(50) null)"
        d.ExecNonQuery(Data.CommandType.Text, sSQL, True)

        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
        loView = d.ExecuteDataView("spLoadTimePeriods")

        If d.Populated Then
            For Each loRowView In loView
                loStartDate = CDate(loRowView("BeginPeriod"))
                loEndDate = CDate(loRowView("EndPeriod"))
                sStartDate = u.ToLocalDate(loStartDate.ToShortDateString, -1)
                sEndDate = u.ToLocalDate(loEndDate.ToShortDateString, -1)

                sbString.Append("<option value='" & loStartDate & "|" & loEndDate & "|" & loRowView("AlreadyCreated") & "'")
                'If the current day falls within the time period dates, then mark it as the default selection.
                If (loStartDate <= CDate(Now().ToShortDateString)) And (loEndDate >= CDate(Now().ToShortDateString)) Then
                    sbString.Append(" Selected")
                End If
                sbString.Append(">" & sStartDate & " - " & sEndDate & " " & loRowView("AlreadyCreated") & "</option>")

            Next

            Return sbString.ToString
        Else
            Return "<option value=''></option>"
        End If


    End Function

    Public Function UserList() As String

        Return u.DDSetSelected(f.RegisteredUserList(s.CompanyKey), CStr(mlUserKey))

    End Function

End Class
End Namespace
