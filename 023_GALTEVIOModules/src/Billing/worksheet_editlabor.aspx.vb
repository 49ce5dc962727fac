' Lets a user edit one labor entry on a billing worksheet: hours, rate, total, service, rate level
' and comments. Every request first loads the company's time options. The first request then loads
' the entry through spBillingEditTimeGet. A postback instead reads the posted fields and takes one
' of three paths: a "ChangeServices" command only re-renders, a non-empty _mode recalculates the
' rate through sptTimeGetRate without saving, and otherwise the values are validated and saved
' through spBillingEditTimeUpdate before the window closes. ServiceDD and RateLevelDD build the
' option markup for the service and rate level lists from the current fields.
Namespace Billing

Partial Class worksheet_editlabor
	Inherits GALTEVIO.Framework.Page

	Protected mbShowServicesOnGrid As Boolean
	Protected mbReqProjectOnTime As Boolean
	Protected mbReqServiceOnTime As Boolean

	Protected msTimeKey As String
	Protected mlUserKey As Long
	Protected msUserName As String
	Protected mlProjectKey As Long
	Protected mlTaskKey As Long
	Protected msProjectName As String
	Protected msTaskName As String
	Protected mlServiceKey As Long
	Protected mlRateLevel As Long
	Protected mdHours As Double
	Protected mdRate As Double
	Protected mdTotal As Double
	Protected msComments As String
	Protected msEditComments As String

	Protected mlBillingKey As Long
	Protected mlWIPPostingInKey As Long
	Protected miShowUserServicesOnly As Integer = 1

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

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me.DualModeQS = True
		InitPage("billingeditinvoice|billingedittran", "")
		' Must run before the postback branch, because mbReqServiceOnTime drives save validation
		' and mbShowServicesOnGrid decides which hidden fields are written.
		GetTimeOptions()
		If IsPostBack Then
			GetButton("Save", "CommandButton")
			ReadForm()
			' Nothing is saved on this command; the re-render lets ServiceDD rebuild its list
			' using the ShowUserServicesOnly value just read by ReadForm.
			If msCommandButton = "ChangeServices" Then
				' do nothing
			Else
				' A non-empty _mode asks only for a rate recalculation. The field is written back
				' empty below, so the next plain submit saves.
				If u.OverrideBlank(Request.Form("_mode")).Length > 0 Then
					GetNewRate()
				Else
					' The required-service rule is checked only on save, not on a rate
					' recalculation.
					If mbReqServiceOnTime And mlServiceKey = 0 Then
						u.ErrorAdd("A Service is required on a time entry")
					End If
					If u.ErrorCount = 0 Then
						UpdateTime()
						RegisterClientScriptBlock("close", f.CloseScript("Form1"))
					End If
				End If
			End If
		Else
			' The key is kept as a string and later sent to the update as @EntityGuid.
			msTimeKey = u.OverrideBlank(QS("Key", False))
			mlBillingKey = u.OverrideBlank(QS("BillingKey", False), 0, "")
			GetData()
		End If

		ctlFormButtons.AddButton("  Save  ")

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
			.AddSelectedTab("Edit Labor Entry", 80)
			' The partial write-off tab appears only for users holding the billingwriteofftran
			' right, and its link carries the same entry and billing keys.
			If s.Right("billingwriteofftran") Then
				.AddTab("Partial Write Off", u.BuildLink("worksheet_pw_labor.aspx", "Key=" & msTimeKey & "&BillingKey=" & mlBillingKey, False), 80, False)
			End If
		End With

		SetFocus("Rate")

		AddField("TimeKey", msTimeKey)
		AddField("UserKey", mlUserKey)
		AddField("UserName", msUserName)
		AddField("ProjectName", msProjectName)
		AddField("ProjectKey", mlProjectKey)
		AddField("TaskKey", mlTaskKey)
		AddField("TaskName", msTaskName)
		AddField("_mode", "")
		AddField("OrigHours", mdHours)
		AddField("OrigRate", mdRate)
		AddField("OrigTotal", mdTotal)
		AddField("BillingKey", mlBillingKey)
		' ServiceKey and RateLevel are written as hidden fields only when mbShowServicesOnGrid is
		' false; otherwise ReadForm must find them among the other posted inputs.
		If Not mbShowServicesOnGrid Then
			AddField("ServiceKey", mlServiceKey)
			AddField("RateLevel", mlRateLevel)
		End If
		AddField("WIPPostingInKey", mlWIPPostingInKey)

	End Sub

	Private Sub GetData()

		d.RemoveParameters(False)
		d.AddParameter("@TimeKey", msTimeKey, 0, 0)
		d.AddParameter("@BillingKey", mlBillingKey, 0, 0)

		Dim r As DataRow = d.ExecuteDataRow("spBillingEditTimeGet")
		If d.Populated Then
			msProjectName = u.OverrideNull(r("ProjectNumber")) & " - " & u.OverrideNull(r("ProjectName"))
			mlUserKey = u.OverrideNull(r("UserKey"), 0)
			msUserName = u.OverrideNull(r("UserName"))
			msTaskName = u.OverrideNull(r("TaskFullName"))
			mlProjectKey = u.OverrideNull(r("ProjectKey"), 0)
			mlTaskKey = u.OverrideNull(r("TaskKey"), 0)
			mlServiceKey = u.OverrideNull(r("BillingServiceKey"), 0)
			mlWIPPostingInKey = u.OverrideNull(r("WIPPostingInKey"), 0)
			' A null rate level defaults to 1, matching the default ReadForm uses for a blank
			' post.
			mlRateLevel = u.OverrideNull(r("BillingRateLevel"), 1)
			mdHours = u.OverrideNull(r("BillingHours"), 0, 3)
			mdRate = u.OverrideNull(r("BillingRate"), 0, 3)
			mdTotal = u.OverrideNull(r("BillingTotal"), 0, 2)
			msComments = u.OverrideNull(r("BillingComments"))
			msEditComments = u.OverrideNull(r("EditComments"))
		End If

	End Sub

	Private Sub ReadForm()

		msTimeKey = u.OverrideBlank(Request.Form("TimeKey"))
		mlBillingKey = u.OverrideBlank(Request.Form("BillingKey"), 0, "")
		mlUserKey = u.OverrideBlank(Request.Form("UserKey"), 0, "")
		msUserName = u.OverrideBlank(Request.Form("UserName"))
		msProjectName = u.OverrideBlank(Request.Form("ProjectName"))
		msTaskName = u.OverrideBlank(Request.Form("TaskName"))

		mlProjectKey = u.OverrideBlank(Request.Form("ProjectKey"), 0, "")
		mlTaskKey = u.OverrideBlank(Request.Form("TaskKey"), 0, "")
		mlServiceKey = u.OverrideBlank(Request.Form("ServiceKey"), 0, "")
		mlWIPPostingInKey = u.OverrideBlank(Request.Form("WIPPostingInKey"), 0, "")
		mlRateLevel = u.OverrideBlank(Request.Form("RateLevel"), 1, "")
		msComments = u.OverrideBlank(Request.Form("Comments"))
		msEditComments = u.OverrideBlank(Request.Form("EditComments"))
		miShowUserServicesOnly = u.CheckBoxDBVal(Request.Form("ShowUserServicesOnly"))

		' An over-long comment records an error instead of being truncated, which blocks the save.
		u.ValidLength(msComments, 2000, "The Comments must be less than 2000 characters")

		If u.ValidateNumber(Request.Form("Rate"), "The rate entered is not numeric") Then
			mdRate = u.OverrideBlank(Request.Form("Rate"), 0, "", 3)
			If mdRate < 0 Then
				u.ErrorAdd("The rate must be non negative")
			End If
		End If

		If u.ValidateNumber(Request.Form("Hours"), "The hours entered are not numeric") Then
			mdHours = u.OverrideBlank(Request.Form("Hours"), 0, "", 3)
		End If

		' Recomputed on every postback from the posted values; for example, 2.25 hours at 80.125
		' gives 180.28125, which rounds to 180.28. Non-numeric hours leave mdHours at 0, so the
		' total becomes 0, but the recorded error prevents saving.
		mdTotal = System.Math.Round(mdHours * mdRate, 2)

	End Sub

	''' <summary>
	''' Looks up the hourly rate for the current user, project, task, service and rate level through
	''' the procedure's output parameter, then recomputes the total with the posted hours. Nothing
	''' is saved here; the new rate appears on the re-rendered form.
	''' </summary>
	Private Sub GetNewRate()

		d.RemoveParameters(False)
		d.AddParameter("@UserKey", mlUserKey, 0, 0)
		d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
		d.AddParameter("@TaskKey", u.DBValue(mlTaskKey, 0), 0, 0)
		d.AddParameter("@ServiceKey", u.DBValue(mlServiceKey, 0), 0, 0)
		d.AddParameter("@RateLevel", mlRateLevel, 0, 0)
		d.AddParameter("@oHourlyRate", SqlDbType.Money, ParameterDirection.Output)

		d.ExecNonQuery("sptTimeGetRate")

		' The output parameter can only be read after ExecNonQuery; a null result becomes a rate
		' of 0.
		mdRate = u.OverrideNull(d.GetParameterValue("@oHourlyRate"), 0, 3)
		mdTotal = System.Math.Round(mdHours * mdRate, 2)

	End Sub

	Private Sub UpdateTime()

		' Repeats the error check, so calling this method directly still never saves invalid
		' input.
		If u.ErrorCount = 0 Then
			d.RemoveParameters(False)
			d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
			d.AddParameter("@EntityGuid", msTimeKey, 0, 0)
			d.AddParameter("@Quantity", mdHours, 0, 0)
			d.AddParameter("@Rate", SqlDbType.Money, mdRate)
			d.AddParameter("@Total", SqlDbType.Money, mdTotal)
			d.AddParameter("@Comments", msComments, 0, 0)

			d.AddParameter("@ServiceKey", u.DBValue(mlServiceKey), 0, 0)
			d.AddParameter("@RateLevel", u.DBValue(mlRateLevel), 0, 0)
			d.AddParameter("@UserKey", u.DBValue(s.UserKey), 0, 0)
			' Edit comments are cut to 2000 characters, while Comments were checked by length in
			' ReadForm.
			d.AddParameter("@EditComments", Left(msEditComments, 2000), 0, 0)

			d.ExecNonQuery("spBillingEditTimeUpdate")
		End If

	End Sub

	Private Sub GetTimeOptions()

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey", 0), 0, 0)
		Dim r As DataRow = d.ExecuteDataRow("sptTimeOptionGet")
		If d.Populated Then
			' Each option is true only when its column equals 1; when no row is returned, all stay
			' False, so no service is required.
			mbShowServicesOnGrid = (r("ShowServicesOnGrid") = 1)
			mbReqProjectOnTime = (r("ReqProjectOnTime") = 1)
			mbReqServiceOnTime = (r("ReqServiceOnTime") = 1)
		End If

	End Sub

	Protected Function ServiceDD() As String
		Dim dvServices As DataView

		d.RemoveParameters(False)
		' The company-wide service list is used only when the user has the timeallservices right
		' and the ShowUserServicesOnly box is unchecked (0); otherwise the user's own services are
		' listed. Both queries also receive the current ServiceKey.
		If s.Right("timeallservices") And miShowUserServicesOnly = 0 Then
			d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey", 0), 0, 0)
			d.AddParameter("@ServiceKey", mlServiceKey, 0, 0)
			dvServices = d.ExecuteDataView("spGetServiceForCompany")
		Else
			d.AddParameter("@UserKey", mlUserKey, 0, 0)
			d.AddParameter("@ServiceKey", mlServiceKey, 0, 0)
			dvServices = d.ExecuteDataView("spGetServiceForUser")
		End If

		Dim msDD As String
		' A rate level of 0 becomes 1 so that the column name below exists; level 3, for example,
		' reads the Description3 column. The change sticks in mlRateLevel for the rest of the
		' request.
		If mlRateLevel = 0 Then
			mlRateLevel = 1
		End If
		msDD = u.DDBuildDropDown(dvServices, "Description" & mlRateLevel, "ServiceKey", "")
		Return u.DDSetSelected(msDD, mlServiceKey)

	End Function

	Protected Function RateLevelDD() As String

		Dim sLevel As String
		sLevel = "<option value='1'>1</option>" & _
			"<option value='2'>2</option>" & _
			"<option value='3'>3</option>" & _
			"<option value='4'>4</option>" & _
			"<option value='5'>5</option>"
		' Rate levels are fixed at 1 through 5, with the current level marked as selected.
		Return u.DDSetSelected(sLevel, mlRateLevel)

	End Function

End Class

End Namespace
