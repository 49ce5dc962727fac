' Prepares an email announcing that a spec sheet was added to or revised on a project or campaign.
' Page_Load reads the entity type, its key, the sheet name and the revised flag from io, and takes
' the sheet key from the page key. It then loads the matching project or campaign row, chooses the
' heading, formats the start and due dates, and builds links to the sheet and the entity
' dashboard.
Namespace WJAPP.EmailDesigns
Public Class specsheet_notify
	Inherits EmailBase

#Region "Page Declarations"

	Protected entity As String = ""
	Protected entityKey As String
	Protected entityLink As String = ""
	Protected entityName As String = ""
	Protected specSheetName As String
	Protected specSheetKey As Long
	Protected projectStartDate As String
	Protected projectCompleteDate As String
	Protected specLink As String
	Protected revisedSpecSheet As Boolean

#End Region


#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		If Not initRequest() Then setResponseAccessDenied()

		entity = u.OverrideBlank(io("entity"))

		entityKey = u.OverrideBlank(io("entityKey"), 0)
		specSheetName = u.OverrideBlank(io("specSheetName"))
		' A blank revised flag falls back to False, which gives the "added" heading.
		revisedSpecSheet = u.OverrideBlank(io("revisedSpecSheet"), False)

		specSheetKey = key 'the spec sheet key

		' Any entity value other than "project", including blank, is treated as a campaign.
		If entity = "project" Then
			entityName = "|37110|Project|"
			row = u.getASObjectFromDataRow(f.GetProjectRow(entityKey))
		Else
			entityName = "|37490|Campaign|"
			row = u.getASObjectFromDataRow(f.GetCampaignRow(entityKey))
		End If

		If revisedSpecSheet Then
			emailHeading = "|42637|A Spec Sheet has been revised on the following |" & entityName
		Else
			emailHeading = "|37114|A Spec Sheet has been added to the following |" & entityName
		End If

		' Each date from the loaded row is passed through u.ToLocalDate with -1. When the result
		' is blank, the "No Start Date" or "No Due Date" text is used instead.
		projectStartDate = u.OverrideBlank(u.ToLocalDate(u.OverrideBlank(row("StartDate")), -1), "|37115|No Start Date|")
		projectCompleteDate = u.OverrideBlank(u.ToLocalDate(u.OverrideBlank(row("CompleteDate")), -1), "|37116|No Due Date|")

		' With a sheet key of 0 or less, specLink stays unset.
		If specSheetKey > 0 Then
			specLink = appLink("projects.specs.editSingle", specSheetKey, "", -1, 0, "", "")
		End If

		' No dashboard link is built when entityKey is 0 or less, so entityLink stays empty.
		If entityKey > 0 And entity = "project" Then
			entityLink = appLink("projects.dashboard.dash", entityKey, "", 0, 0, "", "")
		ElseIf entityKey > 0 And entity <> "project" Then
			entityLink = appLink("campaigns.dashboard.dash", entityKey, "", 0, 0, "", "")
		End If

	End Sub

#End Region

End Class
End Namespace
