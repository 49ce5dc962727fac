' Lists a company's activities on a mobile page. On first request it only sets whether the user
' filter is shown; on postback it reads sort, search text and the completed checkbox, builds the
' query in GetSQL (narrowed by folders from GetFolders when the company preference is on) and
' binds the DataView to PageList. Users with the viewOtherActivities right can narrow rows by a
' chosen user through the row filter; others are limited in SQL to activities they are assigned or
' originated. The class-name fields let the markup show or hide the listing and filter.
Imports System.Text.RegularExpressions

Namespace Mobile
Partial Class activities
	Inherits GALTEVIO.Framework.Page

	Protected mdv As DataView
	Protected msListingClass As String = "mobListing_hide"
	Protected msFilterClass As String = "mobFilter_hide"
	Protected msFilter As String = ""
	Protected mlFilterKey As Long = 0
	Protected msActivitiesSearch As String
	Protected msSort As String = "[Activity Subject]"
	Protected miIncludeCompletedActivities as integer = 0


	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage()
		MobileHeader.s = s

		mlFilterKey = u.OverrideBlank(Request.Form("FilterKey"), s.UserKey)
		
		If IsPostBack Then
			GetButton("Save", "CommandButton")
			Select Case msCommandButton
				Case "New"
					mbAddMode = True
					' The "New" button leaves the page here, so nothing below runs for it.
					Response.Redirect("activities_detail.aspx")
			End Select


			msSort = u.OverrideBlank(Request.Form("_sort"))
			msActivitiesSearch = u.OverrideBlank(Request.Form("ActivitiesSearch"))
			miIncludeCompletedActivities = u.CheckBoxDBVal(Request.Form("IncludeCompletedActivities"))

			LoadData()
		Else
			If s.Right("viewOtherActivities") Then
				msFilterClass = "mobFilter"
			Else
				msFilterClass = "mobFilter_hide"
			End If
		End If
		
		' The current sort is written back to the page so the next postback sends it again.
		AddField("_sort", msSort)
	End Sub

	Private Sub LoadData()

		d.RemoveParameters()
		mdv = d.ExecuteDataView(CommandType.Text, GetSQL())
		If d.Populated Then
			If s.Right("viewOtherActivities") Then
				msFilterClass = "mobFilter"
				If mlFilterKey > 0 Then
					' The filter is applied to rows already fetched. For example, key 42 gives
					' "AssignedUserKey = 42 OR OriginatorUserKey = 42".
					msFilter = "AssignedUserKey = " & mlFilterKey.ToString & " OR OriginatorUserKey = " & mlFilterKey.ToString
					mdv.RowFilter = msFilter
				End If
			Else
				 msFilterClass = "mobFilter_hide"
			End If
			PageList.DataSource = mdv
			msListingClass = "mobListing"
		Else
			 ' With no rows, the listing stays hidden and PageList gets no data source.
			 msListingClass = "mobListing_hide"
		End If
	End Sub

	Private Function GetSQL() As String
		msActivitiesSearch = u.DBSafe(msActivitiesSearch)
		Dim lsSQL As String = "SELECT
  [ActivityKey],
  [AssignedUserKey],
  [OriginatorUserKey],
  [Assigned To],
  [CompanyKey],
  [ContactKey],
  [ProjectKey],
  [Contact Name],
  [Project Number],
  [Main Phone],
  [CMFolderKey],
  [Activity Subject],
  [Activity Priority],
  [Company Name],
  [Full Name],
  [Activity Date]
 FROM
  vListing_Activity (nolock)
 WHERE CompanyKey = " & s.CompanyKey & "
  AND(LOWER([Activity Subject]) Like '%" & msActivitiesSearch.ToLower & "%'
  OR LOWER(CAST([Activity Notes] AS varchar(5000))) Like '%" & msActivitiesSearch.ToLower & "%'
  OR LOWER([Project Name]) Like '%" & msActivitiesSearch.ToLower & "%'
  OR LOWER([Project Number]) Like '%" & msActivitiesSearch.ToLower & "%')
"


		If u.OverrideNull(f.GetPreference(s.CompanyKey, "UseActivityFolders"), 0) = 1 Then
			lsSQL &= "  AND CMFolderKey in (" & GetFolders() & ") 
"
		End If

		If Not s.Right("viewOtherActivities")
			lsSQL &= " AND (AssignedUserKey = " & s.UserKey & " OR OriginatorUserKey = " & s.UserKey & ")"
		End If
		
		' Unless the checkbox is ticked, only rows with Status 'Open' are returned.
		If miIncludeCompletedActivities = 0 then lsSQL &= " And Status = 'Open' 
"
		
		' Only comma separated column names, each optionally followed by ASC or DESC, may be used for sorting
		If msSort Is Nothing OrElse Not Regex.IsMatch(msSort, "^\s*(\[[\w\s]+\]|\w+)(\s+(ASC|DESC))?\s*(,\s*(\[[\w\s]+\]|\w+)(\s+(ASC|DESC))?\s*)*$", RegexOptions.IgnoreCase) Then msSort = "[Activity Subject]"

		' msSort was checked just above. A list such as "[Activity Date] DESC, [Company Name]"
		' passes, and any other text is replaced by "[Activity Subject]".
		lsSQL &= "ORDER BY
	" & msSort &  "
OPTION (MAXDOP 1)"
		Return lsSQL
	End Function

	Private Function GetFolders() As String
		Dim ldv As New DataView
		Dim lrv As DataRowView
		' The list starts with "0" so the IN clause is never empty. Viewable folders 3 and 7 give
		' "0,3,7".
		Dim lsFolders As String = "0"

		d.RemoveParameters()
		d.AddParameter("@List", LIST_tCMFolderActivity)
		d.AddParameter("@CheckTime", DBNull.Value)
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@UserKey", s.UserKey)

		ldv = d.ExecuteDataView("spInitLoad")

		ldv.RowFilter = "CanView = 1"
		For Each lrv In ldv
			lsFolders &= "," & lrv("CMFolderKey")
		Next

		Return lsFolders

	End Function

	Protected Function GetUserDD() As String
		' mlFilterKey sets which user is selected in the dropdown, so the filter stays set across
		' postbacks.
		GetUserDD = u.DDSetSelected(f.ActiveUserList(s.CompanyKey, "Show All"), mlFilterKey)
	End Function

  
End Class
End Namespace
