' Collects what an email about a lead converted to a contact shows. Page_Load takes activity,
' contact and opportunity keys from the request and treats key as the contact's company; each key
' above zero triggers one lookup, for the contact's name and conversion date, the company name,
' the activity's subject and assignee, and the lead's subject. The heading is built only when the
' contact was found, from the subject text and the formatted conversion date.
Imports MELVOTRO

Namespace WJAPP.EmailDesigns
Public Class lead_conversion
	Inherits EmailBase

	Protected subject As String = ""
	Protected convertedLeadUserName As String = ""
	Protected contactKey As Long = 0
	Protected contactCreatedDate As String = ""
	Protected companyName As String = ""
	Protected opportunitySubject As String = ""
	Protected activitySubject As String = ""
	Protected activityAssignTo As String = ""
	Protected contactCompanyKey As String = ""
	Protected opportunityKey As Long = 0
	Protected activityKey As Long = 0

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not Me.initRequest Then setResponseAccessDenied()

		activityKey = u.OverrideBlank(io("activityKey"), 0, "")
		contactKey = u.OverrideBlank(io("contactKey"), 0, "")
		opportunityKey = u.OverrideBlank(io("opportunityKey"), 0, "")
		contactCompanyKey = key


		Dim email = New GALTEVIO.Framework.EmailV2(companyKey, userKey)
		With email
			Dim contactRow As DataRow

			' The subject, and so the heading, names the current userName, not the converted
			' contact.
			If contactKey > 0 Then
				contactRow = f.GetUserRow(contactKey)
				If Not contactRow Is Nothing Then
					convertedLeadUserName = u.OverrideBlank(contactRow("FirstName"), "") & " " & u.OverrideBlank(contactRow("LastName"), "")
					contactCreatedDate = Me.formatDate(contactRow("DateConverted"), EmailBase.DateFormat.ShortFormat)
					subject = "|37069|A lead was converted to a contact by |" & userName
				End If
			End If

			If contactCompanyKey > 0 Then
				companyName = f.GetCompanyName(contactCompanyKey)
			End If

			If activityKey > 0 Then
				d.RemoveParameters(False)
				d.AddParameter("@ActivityKey", activityKey, 0, 0)
				' contactRow is reused here and below for the activity and lead rows; each lookup
				' overwrites the previous row.
				contactRow = d.ExecuteDataRow("sptActivityGet")
				If Not contactRow Is Nothing Then
					activitySubject = u.OverrideBlank(contactRow("Subject"))
					activityAssignTo = u.OverrideBlank(contactRow("AssignedUserName"))
				End If
			End If

			If opportunityKey > 0 Then
				d.RemoveParameters(False)
				d.AddParameter("@LeadKey", opportunityKey, 0, 0)
				contactRow = d.ExecuteDataRow("sptLeadGet")
				If Not contactRow Is Nothing Then
					opportunitySubject = u.OverrideBlank(contactRow("Subject"))
				End If
			End If

			If subject.Length > 0 Then
				emailHeading = subject & "|37073| on |" & contactCreatedDate
			End If
		End With
	End Sub
End Class
End Namespace
