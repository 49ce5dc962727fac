' Lists the signed-in user's timesheets and offers a button to start a new one. The list is bound
' only on first load. A "New Timesheet" postback redirects to addtimesheet.aspx with the user's
' key, so the list is not rebuilt on postback.
Namespace Mobile.Time
Public Class mytimesheets
    Inherits GALTEVIO.Framework.Page

	Protected WithEvents MobileHeader As Global.GALTEVIO.Modules.Mobile.header
	Protected trExpanded As Global.System.Web.UI.HtmlControls.HtmlTableRow

	Protected TimeList As GALTEVIO.Framework.Controls.DataGrid
	Protected mbShowTime As Boolean

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("", "")
		MobileHeader.s = s
		GetButton("Save", "CommandButton")
		If IsPostBack = True Then
			Select Case msCommandButton
				Case "New Timesheet"
					NewTimeSheet()
			End Select
		Else
			SetLayout()
			With ctlFormButtons
				.AddButton("New Timesheet")
				.StatusMsg = msStatus
			End With
			AddSecondButton()
		End If
	End Sub

	Private Sub NewTimeSheet()
		Response.Redirect(u.BuildLink("addtimesheet.aspx", "UserKey=" & s.UserKey, False))
	End Sub

	Private Sub SetLayout()
		d.RemoveParameters(False)
		' Only timesheets for the signed-in user's key are requested.
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		TimeList.s = s
		TimeList.Theme = mlTheme
		TimeList.DataSource = d.ExecuteDataView("sptTimeSheetGetList")
		TimeList.DataBind()
		TimeList.Dispose()
		' The expanded row is made visible only on first load, after the list is bound.
		trExpanded.Visible = True
	End Sub
End Class
End Namespace
