Imports GALTEVIO.Framework
Imports WJAPP.Core.Common
Imports WJAPP.Modules.CM
Imports WJAPP.Modules.ST
Imports WJAPP.Core
Imports com.TheSilentGroup.Fluorine
Imports System.Security.Cryptography
Imports WJAPI.Components
Imports WJAPI
Imports System.Web.HttpContext


Namespace WJAPP.Modules.Common
Partial Public Class Common
	Inherits RemoteObjectHandler

#Region "SC11 Merge"

	Private Function mergeLeads(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		If Not (hasRight("mergeLeads", True)) Then Return setResponseAccessDenied()

		' object initialization
		Dim obj As Object = New Leads
		Dim asMaster As ASObject
		Dim asl As ASObject
		Dim asUserLead As ASObject
		Dim asAssociatedContact As ASObject
		Dim columnName As String = String.Empty
		Dim leads As New Hashtable
		Dim rq As New RemoteObjectRequest(companyKey, userKey)

		'get Merge Datset
		Dim mergeDs As Array = CType(parms, Hashtable)("MergeDS")

		' initialize variables for looping through and hashing merged records
		Dim obj_error As ASObject = Nothing
		Dim errors As New ArrayList
		Dim currRowKeyid As Integer = -1
		Dim currRowKey_masterid As Integer
		Dim mergeLeadKey As Integer
		Dim errorOcured As Boolean = False

		For Each key As String In CType(parms, Hashtable)("HeaderKeys").ToString.Split(","c)

			' merges is reset for each group, but leads keeps names across all groups.
			Dim merges As New ArrayList
			'Loop through Keys Given
			For ikeys = 0 To mergeDs.Length - 1
				'Find record to merge into
				If mergeDs(ikeys)("RowKey") <> key Then
					Continue For
				End If
				' currRowKeyid starts at -1, so the first row matching each key becomes the master
				' and every later matching row is merged into it. Row order in MergeDS therefore
				' decides which lead is kept.
				If currRowKeyid <> key Then
					'Master record being initislised and then added to hashtable with value of merge
					currRowKey_masterid = mergeDs(ikeys)("UserLeadKey")
					currRowKeyid = key

					rq.clearParams()
					rq("parameters")("userLeadKey") = currRowKey_masterid
					asMaster = obj.getLeadbasic(rq) 'get data for Merge to Lead
					asl = Me.getASObjectFromFirstRow(asMaster, "tUserLead", False)
					columnName = (u.OverrideBlank(asl("FirstName")) & " " & u.OverrideBlank(asl("LastName"))).Trim 'get lead full name for masterlsit

					'templary fix for duplicate clash by adding a CF_Contact
					asAssociatedContact = New ASObject
					asAssociatedContact.Add("CF_Contact", asMaster("data")("lead")("CF_Contact"))
					asl.Add("CF_Contact", asAssociatedContact("CF_Contact"))
					asAssociatedContact.Add("CF_Company", asMaster("data")("lead")("CF_Company"))
					asl.Add("CF_Company", asAssociatedContact("CF_Company"))
					asAssociatedContact.Add("CF_Opportunity", asMaster("data")("lead")("CF_Opportunity"))
					asl.Add("CF_Opportunity", asAssociatedContact("CF_Opportunity"))

					If (u.OverrideNull(asl("UserLeadKey"), 0) = 0) Then
						'record could not be selected but most probably didn't have errors in the first place.
						mergeDs(ikeys)("Status") = "ERROR"
						obj_error = New ASObject
						obj_error.Add("message", "This Merge To Lead could not be found. Please refresh your list using the 'Find Duplicates' button")
						obj_error.Add("RowKey", key)
						obj_error.Add("RowOrder", 0)
						errors.Add(obj_error)
						errorOcured = True
						' Stops scanning this group. errorOcured then skips the update and the
						' stored procedure calls for the whole group.
						Exit For
					End If
				Else
					'This part loops through masterKey masterDS again so as to loop through it's matches and adds a list to the 'merges' hashtable again
					mergeLeadKey = mergeDs(ikeys)("UserLeadKey")
					rq.clearParams()
					rq("parameters")("userLeadKey") = mergeLeadKey
					asMaster = obj.getLeadbasic(rq) 'get data for the Lead being merged
					asUserLead = Me.getASObjectFromFirstRow(asMaster, "tUserLead", False)
					' A missing merged lead only fails its own row. errorOcured is not set, so the
					' master is still updated with the other leads.
					If (u.OverrideNull(asUserLead("UserLeadKey"), 0) = 0) Then
						mergeDs(ikeys)("Status") = "ERROR"
						obj_error = New ASObject
						obj_error.Add("message", "This Lead could not be found. Please refresh your list using the Find Duplicates button")
						' Errors on merged rows use RowKey 0 and their RowOrder. Master errors use
						' the key with RowOrder 0.
						obj_error.Add("RowKey", 0)
						obj_error.Add("RowOrder", mergeDs(ikeys)("RowOrder"))
						errors.Add(obj_error)
					Else
						merges.Add(mergeLeadKey & "|" & mergeDs(ikeys)("RowOrder")) 'add merge to lead and rownumber to merges hashtable
						leads(mergeLeadKey) = (u.OverrideBlank(asUserLead("FirstName")) & " " & u.OverrideBlank(asUserLead("LastName"))).Trim 'get lead full name for masterlsit

						'move data from Merged Lead to Merged To Lead
						obj.mergeLead(asUserLead, asl)
					End If
				End If
			Next
			If errorOcured Then
				errorOcured = False
				Continue For
			End If

			'update merged to lead with new data
			rq.clearParams()
			rq("parameters")("lead") = asl
			' response is replaced on every update, so only the last group's backend response
			' reaches the client, plus the combined errors.
			response = obj.updateLead(rq)

			If response.ContainsKey("errors") Then 'Handles any errors returned by the backend
				Dim errorListBook As ArrayList = response("errors")
				Dim errorsIndex As Integer
				Dim errorConcated As String = String.Empty
				obj_error = New ASObject
				For errorsIndex = 0 To errorListBook.Count - 1
					errorConcated += errorListBook(errorsIndex)("message") + " <br>"
				Next
				obj_error.Add("message", errorConcated)
				obj_error.Add("RowKey", key)
				obj_error.Add("RowOrder", 0)
				errors.Add(obj_error)
				' The backend's own errors entry is removed so the combined list added at the end
				' is the only errors entry.
				response.Remove("errors")
				Continue For
			End If

			'update MergedLeads
			Dim fullMerges As Integer
			For fullMerges = 0 To merges.Count - 1

				' Entries are built as "leadKey|rowOrder", for example "512|3".
				Dim srow = merges(fullMerges).Split("|")
				d.Parameters.Clear()
				d.AddParameter("@OldUserLeadKey", CInt(srow(0)), 0, 0)
				d.AddParameter("@NewUserLeadKey", currRowKey_masterid, 0, 0)
				d.ExecNonQuery("sptUserLeadMerge")
				' Only a return value of 1 counts as merged. Any other value skips the merge log
				' for that lead.
				If d.ReturnValue <> 1 Then
					obj_error = New ASObject
					obj_error.Add("RowKey", 0)
					obj_error.Add("RowOrder", CInt(srow(1)))
					Select Case d.ReturnValue
						Case -100
							obj_error.Add("message", "Could Not select this Leads data")
						Case -101
							obj_error.Add("message", "Could Not select the Merge To Leads data")
						Case Else
							obj_error.Add("message", "An unknown error occurred attempting to merge Leads")
					End Select

					errors.Add(obj_error)
					Continue For
				End If
				logMergeDelete("Lead", CInt(srow(0)), leads(CInt(srow(0))).ToString, currRowKey_masterid, columnName)
			Next
		Next
		If errors.Count > 0 Then response.Add("errors", errors)

		Return response
	End Function

#End Region

End Class
End Namespace
