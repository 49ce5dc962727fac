' Shows a timesheet's time entries on a mobile page and deletes the timesheet when the user's
' rights and the sheet's state allow it. Page_Load reads the key and link sources from the query
' string on first load, or from hidden fields on postback. GetTimeSheetData fills the owner,
' status and lock fields that SetAllowDelete reads, so it must run before SetAllowDelete.
' GetTimeSheetData may redirect away when RegisteredUser is not 1, when the company differs, or
' when the user lacks view rights. Every load writes the state back as hidden fields so the next
' postback can restore it.
Namespace Mobile.Time
Public Class deletetimesheet
    Inherits GALTEVIO.Framework.Page

	Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
	Protected WithEvents MobileHeader As Global.GALTEVIO.Modules.Mobile.header
	Protected WithEvents tblTime As Global.System.Web.UI.HtmlControls.HtmlTable

	Protected mlTimeSheetKey As Long
	Protected miLinkSource As Integer
	Protected miLinkDetailSource As Integer

	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected mlUserKey As Long
	''' <summary>
	''' Set when the sheet is billed or posted to WIP; SetAllowDelete lets it override every right.
	''' </summary>
	Protected mbLocked As Boolean
	Protected mbAllowDelete As Boolean
	Protected miStatus As Integer

	Protected msLogReference As String
	Protected msLogComments As String

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		DualModeQS = True
		InitPage("", "")
		MobileHeader.s = s
		If IsPostBack = True Then
			GetButton("Cancel", "CommandButton")
			' A missing key becomes 0 and missing link sources default to 1.
			mlTimeSheetKey = u.OverrideBlank(Request.Form("TimeSheetKey"), 0, "")
			miLinkSource = u.OverrideBlank(Request.Form("LinkSource"), 1, "")
			miLinkDetailSource = u.OverrideBlank(Request.Form("LinkDetailSource"), 1, "")
			msLogReference = u.OverrideBlank(Request.Form("LogReference"), "")
			msLogComments = u.OverrideBlank(Request.Form("LogComments"), "")
			Select Case msCommandButton
				Case "Cancel"
					RedirectPage(True)
				Case "Delete Timesheet"
					' The data is reloaded and permission rechecked at click time, so the delete
					' is judged on the sheet's current state, not on the state when the button was
					' rendered.
					GetTimeSheetData()
					SetAllowDelete()
					If mbAllowDelete = True Then
						Delete()
						' A negative return value leaves the page in place, showing whatever error
						' Delete appended.
						If d.ReturnValue >= 0 Then RedirectPage(False)
					End If
			End Select
		Else
			mlTimeSheetKey = u.OverrideBlank(QS("TimeSheetKey", False), 0, "")
			miLinkSource = u.OverrideBlank(QS("LinkSource", False), 1, "")
			miLinkDetailSource = u.OverrideBlank(QS("LinkDetailSource", False), 1, "")
		End If
		' Runs on every load, including after a refused or failed delete, so the list and buttons
		' match the current state.
		GetList()
		GetTimeSheetData()
		SetAllowDelete()
		ctlFormButtons.AddButton("Cancel")
		If mbAllowDelete = True Then ctlFormButtons.AddButton("Delete Timesheet")
		AddSecondButton()
		' The page keeps its state only in protected fields, so these hidden fields carry it to
		' the next postback.
		AddField("TimeSheetKey", mlTimeSheetKey)
		AddField("LinkSource", miLinkSource)
		AddField("LinkDetailSource", miLinkDetailSource)
		AddField("LogReference", msLogReference)
		AddField("LogComments", msLogComments)
	End Sub

	''' <summary>
	''' Without accteditanytime, deletion needs status 1 or 3. For example, a user with
	''' accteditanytime but not billingeditanyone may delete their own sheet in status 2 but not
	''' someone else's.
	''' </summary>
	Private Sub SetAllowDelete()
		If s.Right("billingeditanyone") = True Then
			If s.Right("accteditanytime") = True Then
				mbAllowDelete = True
			Else
				If miStatus = 1 Or miStatus = 3 Then
					mbAllowDelete = True
				Else
					mbAllowDelete = False
				End If
			End If
		Else
			If s.Right("accteditanytime") = True Then
				If mlUserKey = s.UserKey Then
					mbAllowDelete = True
				Else
					mbAllowDelete = False
				End If
			Else
				If mlUserKey = s.UserKey And (miStatus = 1 Or miStatus = 3) Then
					mbAllowDelete = True
				Else
					mbAllowDelete = False
				End If
			End If
		End If
		' The lock is applied last so that no combination of rights can delete a billed or
		' WIP-posted sheet.
		If mbLocked = True Then mbAllowDelete = False
	End Sub

	Private Sub Delete()
		d.RemoveParameters(False)
		d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlTimeSheetKey)
		d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
		d.ExecNonQuery("sptTimeSheetDelete")
		' Only codes -3 to -5 get a message here; any other negative value fails silently.
		Select Case d.ReturnValue
			Case -5
				AppendError("Time Entries on this Time Sheet have been billed.")
			Case -4
				AppendError("Time Entries on this Time Sheet have been put on a pending billing worksheet.")
			Case -3
				AppendError("Time Entries on this Time Sheet have been posted to WIP.")
		End Select
	End Sub

	Private Sub GetList()
		d.RemoveParameters(False)
		d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlTimeSheetKey)
		' Newest work dates come first.
		PageList.Sort = "WorkDate DESC"
		PageList.DataSource = d.ExecuteDataView("sptTimeGetList")
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.PageVariables.Add("LinkSource", miLinkSource)
		Me.DataBind()
	End Sub

	Protected Sub RedirectPage(ByVal bCancel As Boolean)
		If bCancel = True Then
			' A LinkDetailSource of 1 returns to the single-entry page and 2 to the grid page; any
			' other value does not redirect, so the page renders again.
			Select Case miLinkDetailSource
				Case 1
					Response.Redirect(u.BuildLink("singleentry.aspx", "LinkSource=" & miLinkSource & "&TimeSheetKey=" & mlTimeSheetKey, False))
				Case 2
					Response.Redirect(u.BuildLink("gridentry.aspx", "LinkSource=" & miLinkSource & "&TimeSheetKey=" & mlTimeSheetKey, False))
			End Select
		Else
			' After a successful delete, LinkSource picks the list page; any other value leaves
			' the user on this page.
			Select Case miLinkSource
				Case 1
					Response.Redirect("mytimesheets.aspx")
				Case 2
					Response.Redirect("alltimesheets.aspx")
			End Select
		End If
	End Sub


	Private Sub GetTimeSheetData()
		msLogReference = ""
		msLogComments = ""
		d.RemoveParameters(False)
		d.AddParameter("@TimeSheetKey", SqlDbType.Int, 16, mlTimeSheetKey, 0, 0)
		row = d.ExecuteDataRow("sptTimeSheetGet")
		If d.Populated = True Then
			' A null RegisteredUser is read as 0, which also sends the user to the read-only view.
			If u.OverrideNull(row("RegisteredUser"), 0) <> 1 Then
				' they cannot edit the timesheet directly...
				Response.Redirect(u.BuildLink("viewtimesheet.aspx", "TimeSheetKey=" & mlTimeSheetKey, False))
			End If
			If row("CompanyKey") <> s.CompanyKey Then
				If miLinkSource = 2 Then
					Response.Redirect("alltimesheets.aspx")
				Else
					Response.Redirect("mytimesheets.aspx")
				End If
			End If
			mlUserKey = u.OverrideNull(row("UserKey"), 0)
			' A null status defaults to 1, one of the deletable statuses.
			miStatus = u.OverrideNull(row("Status"), 1)
			If mlUserKey <> s.UserKey And s.Right("billingviewalltime") = False Then
				Response.Redirect("mytimesheets.aspx")
			End If
			If u.OverrideNull(row("Billed"), 0) = 1 Or u.OverrideNull(row("WipPost"), 0) = 1 Then
				mbLocked = True
			Else
				mbLocked = False
			End If
			' A null StartDate falls back to today's date before being localised with the session
			' culture for the log fields.
			msLogReference = u.OverrideNull(row("StartDate"), Now.ToShortDateString)
			msLogReference = u.ToLocalDate(msLogReference, s.Culture)
			msLogComments = "Deleted timesheet " & mlTimeSheetKey & " starting " & msLogReference & " and created by " & u.OverrideNull(row("UserName"), "")
		End If
	End Sub
End Class
End Namespace
