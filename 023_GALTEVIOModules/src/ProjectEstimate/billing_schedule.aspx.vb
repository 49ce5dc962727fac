' Maintains the billing schedule entries of one project: a grid lists the project's entries, and a
' form adds, edits or deletes one entry. The add/edit mode, the entry key and the form values
' round-trip through hidden fields, and ReadForm restores them on each postback. The posted
' command button then chooses Insert, Update, Delete, New or Cancel. Insert and Update validate
' first and report a -1 stored-procedure return as an error, and a save without errors clears the
' form back to add mode. The list is rebound after every command, and saves and deletes ask the
' opener window to refresh.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Page

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Namespace ProjectEstimate
Public Class billing_schedule
    Inherits GALTEVIO.Framework.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Form state for the entry being edited. A BillingScheduleKey of 0 marks a new entry, and
    ''' ClearForm resets all of these values to that blank state.
    ''' </summary>
    Protected mlBillingScheduleKey As Long
    Protected mlProjectKey As Long
    Protected msProjectNumber As String
    Protected mdteNextBillDate As String
    Protected mlTaskKey As Long
    Protected msTaskFullName As String
    Protected msComments As String
    Protected mlBillingKey As Long
    Protected msBillingID As String
    ''' <summary>
    ''' GetBillingScheduleList binds this grid, and hides its surrounding table when the project has
    ''' no entries.
    ''' </summary>
    Protected BillingSchedule As GALTEVIO.Framework.Controls.DataGrid
    Protected tblBillingSchedule As System.Web.UI.HtmlControls.HtmlTable
    Protected miAdvanceBill As Integer
    Protected mdDollarAmount As Double
    Protected mdPercentBudget As Double

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DualModeQS = True
        UsingCalendar = True
        InitPage("", "")

        ' The project key is read from the query string on every request. msListingPage points
        ' back to this page for the same project, so Cancel simply reloads it.
        mlProjectKey = u.OverrideBlank(QS("ProjectKey", False), 0L, "")
        msProjectNumber = f.GetProjectNumber(mlProjectKey)
        msListingPage = u.BuildLink("billing_schedule.aspx", "ProjectKey=" & mlProjectKey.ToString, False)

        SetFocus("NextBillDate") 'set the focus to the passed control after page load

        If Not IsPostBack Then

            ' On first load a BillingScheduleKey of 0, or none at all, opens a blank form in add
            ' mode; any other key loads that entry for editing.
            mlBillingScheduleKey = u.OverrideBlank(QS("BillingScheduleKey", False), 0L, "")
            If mlBillingScheduleKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                GetData()
                mbAddMode = False
            End If

        Else

            ReadForm()

            Select Case msCommandButton
                Case "Save"
                    ' mbAddMode here is the posted hidden value, so the same Save button inserts
                    ' or updates depending on how the form was last rendered.
                    If mbAddMode Then
                        Insert()
                        AddScript("RefreshParent", "window.opener.Submit('RefreshSelected');")
                    Else
                        Update()
                        AddScript("RefreshParent", "window.opener.Submit('RefreshSelected');")
                    End If
                    ' A save without errors resets the page to a blank add form; with errors, the
                    ' typed values stay on the form for correction.
                    If u.ErrorCount = 0 Then
                        mbAddMode = True
                        ClearForm()
                    End If
                Case "New"
                    ClearForm()
                    mbAddMode = True
                Case "Cancel"
                    Cancel()
                Case "Delete"
                    Delete()
                    AddScript("RefreshParent", "window.opener.Submit('RefreshSelected');")
                ' Any other posted command is treated as an update, which still runs validation
                ' first.
                Case Else
                    Update()
                    AddScript("RefreshParent", "window.opener.Submit('RefreshSelected');")
            End Select

        End If

        ' Runs after the command so the grid reflects inserts, updates and deletes made on this
        ' request.
        GetBillingScheduleList()

        With ctlFormButtons
            .AddStandardButtons(mbAddMode, False)
        End With

        ' These hidden fields carry the mode and the form values back to ReadForm on the next
        ' postback.
        AddField("AddMode", mbAddMode)
        AddField("ProjectKey", mlProjectKey)
        AddField("ProjectNumber", msProjectNumber)
        AddField("BillingScheduleKey", mlBillingScheduleKey)
        AddField("TaskKey", mlTaskKey)
        AddField("AdvanceBill", miAdvanceBill)
        AddField("PercentBudget", mdPercentBudget)
        AddField("DollarAmount", mdDollarAmount)

    End Sub

    Private Sub ClearForm()
        mlBillingScheduleKey = 0
        mdteNextBillDate = ""
        mlTaskKey = 0
        msTaskFullName = ""
        msComments = ""
        miAdvanceBill = 0
        mdPercentBudget = 0
        mdDollarAmount = 0
    End Sub

    Private Sub ReadForm()
        GetButton("Save", "CommandButton")
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
        mlBillingScheduleKey = u.OverrideBlank(Request.Form("BillingScheduleKey"), 0L, "")
        mdteNextBillDate = u.ToSystemDate(Request.Form("NextBillDate"), "", -1)
        mlTaskKey = u.OverrideBlank(Request.Form("TaskKey"), 0L, "")
        msComments = u.OverrideBlank(Request.Form("Comments"))
        miAdvanceBill = CInt(u.OverrideBlank(Request.Form("AdvanceBill"), 0L, ""))
        mdPercentBudget = u.OverrideBlank(Request.Form("PercentBudget"), CDbl(0), "", 2)
        mdDollarAmount = u.OverrideBlank(Request.Form("DollarAmount"), CDbl(0), "", 2)
    End Sub

    ''' <summary>
    ''' An entry needs either a bill date or a task, so an empty date with task key 0 is rejected.
    ''' Any date that is given must also parse.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        u.ValidateDate(mdteNextBillDate, "The Next Billing Date is not a valid date format")
        If mdteNextBillDate.Length = 0 And mlTaskKey = 0 Then u.ErrorAdd("You must enter either a Next Billing Date or Task")

        If u.ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub Cancel()
        Response.Redirect(msListingPage)
    End Sub

    Private Sub GetData()

        d.RemoveParameters(False)
        d.AddParameter("@BillingScheduleKey", SqlDbType.Int, 16, mlBillingScheduleKey, 0S, 0S)
        row = d.ExecuteDataRow("sptBillingScheduleGet")

        ' When the key matches no row, the form is cleared instead of loaded.
        If d.Populated Then
            mlBillingScheduleKey = u.OverrideNull(row("BillingScheduleKey"), 0L)
            mdteNextBillDate = u.OverrideNull(row("NextBillDate"))
            mlTaskKey = u.OverrideNull(row("TaskKey"), 0L)
            msTaskFullName = u.OverrideNull(row("TaskFullName"))
            msComments = u.OverrideNull(row("Comments"))
            msBillingID = u.OverrideNull(row("BillingID"), 0L)
            miAdvanceBill = u.OverrideNull(row("AdvanceBill"), 0L)
            mdPercentBudget = u.OverrideNull(row("PercentBudget"), CDbl(0), 2)
            mdDollarAmount = u.OverrideNull(row("DollarAmount"), CDbl(0), 2)
        Else
            ClearForm()
        End If

    End Sub

    Private Sub GetBillingScheduleList()

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
        BillingSchedule.DataSource = d.ExecuteDataView("sptBillingScheduleGetList")
        BillingSchedule.s = s
        BillingSchedule.Theme = mlTheme
        BillingSchedule.DataBind()

        tblBillingSchedule.Visible = d.Populated

    End Sub

    Private Sub Update()
        If ValidateForm() = True Then
            d.RemoveParameters(False)
            d.AddParameter("@BillingScheduleKey", SqlDbType.Int, 16, u.DBValue(mlBillingScheduleKey), 0S, 0S)
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey), 0S, 0S)
            d.AddParameter("@NextBillDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteNextBillDate), 0S, 0S)
            d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey), 0S, 0S)
            ' Comments are cut to 4000 characters to fit the VarChar(4000) parameter.
            d.AddParameter("@Comments", SqlDbType.VarChar, 4000, u.DBValue(Left(msComments, 4000)), 0S, 0S)
            d.AddParameter("@AdvanceBill", miAdvanceBill, 0S, 0S)
            d.AddParameter("@PercentBudget", SqlDbType.Decimal, 16, u.DBValue(mdPercentBudget, 0L), 0S, 0S)
            d.AddParameter("@DollarAmount", SqlDbType.Decimal, 16, u.DBValue(mdDollarAmount, 0L), 0S, 0S)
            d.ExecNonQuery("sptBillingScheduleUpdate")
            ' Only a -1 return gets a message. Other negative returns leave the mode unchanged
            ' without an error, and a non-negative return switches the form to edit mode.
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then u.ErrorAdd("The billing schedule could not be updated")
            Else
                mbAddMode = False
            End If
        End If
    End Sub

    Private Sub Insert()
        If ValidateForm() = True Then
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey), 0S, 0S)
            d.AddParameter("@NextBillDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteNextBillDate), 0S, 0S)
            d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey), 0S, 0S)
            d.AddParameter("@Comments", SqlDbType.VarChar, 4000, u.DBValue(Left(msComments, 4000)), 0S, 0S)
            d.AddParameter("@AdvanceBill", miAdvanceBill, 0S, 0S)
            d.AddParameter("@PercentBudget", SqlDbType.Decimal, 16, u.DBValue(mdPercentBudget, 0L), 0S, 0S)
            d.AddParameter("@DollarAmount", SqlDbType.Decimal, 16, u.DBValue(mdDollarAmount, 0L), 0S, 0S)
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptBillingScheduleInsert")
            ' Return codes are examined only when the data layer reported no error; a -1 return
            ' keeps the form in add mode and records an error.
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then u.ErrorAdd("The billing schedule could not be added")
                    mbAddMode = True
                Else
                    mbAddMode = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current entry without validation. On success it clears the form back to add mode
    ''' and asks the opener to refresh its billing schedule; on a -1 return it records an error and
    ''' stays in edit mode.
    ''' </summary>
    Private Sub Delete()
        d.RemoveParameters(False)
        d.AddParameter("@BillingScheduleKey", SqlDbType.Int, 16, mlBillingScheduleKey, 0S, 0S)
        d.ExecNonQuery("sptBillingScheduleDelete")
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then u.ErrorAdd("The billing schedule could not be deleted")
                mbAddMode = False
            Else
                ClearForm()
                mbAddMode = True
                AddScript("RefreshParent", "window.opener.Submit('RefreshBillingSchedule');")
            End If
        End If
    End Sub

End Class
End Namespace
