' Serves a contact listing page. On postback it reads the sort and search fields from the posted
' form, builds a SELECT over vListing_Contact and binds the resulting view to PageList. That query
' is narrowed by company, owner, folder and search text. LoadData calls GetSQL, which uses msSort
' after SortOrder has checked it and calls GetFolders when folder filtering is on. A posted "New"
' command redirects to the contact edit page before any data is loaded.
#Region " Namespaces "
	Imports System
	Imports System.Web
	Imports System.Web.UI
	Imports System.Web.UI.WebControls
	Imports System.Web.UI.HtmlControls
	Imports System.Data
	Imports System.Data.SqlClient
	Imports System.Text.RegularExpressions
	Imports GALTEVIO.Framework
	Imports System.ComponentModel
#End Region

Namespace Mobile
	
	Public Class contacts
		Inherits GALTEVIO.Framework.Page
		
		'' <summary>
		'' Form1 control.
		'' </summary>
		Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
		
		'' <summary>
		'' MobileHeader control.
		'' </summary>
		Protected WithEvents MobileHeader As Global.GALTEVIO.Modules.Mobile.header
		
		'' <summary>
		'' PageList control.
		'' </summary>
		Protected WithEvents PageList As Global.GALTEVIO.Framework.Controls.DataGrid
		Protected mdv As DataView
		''' <summary>
		''' This stays hidden on a first visit because LoadData only runs on postback.
		''' </summary>
		Protected msListingClass As String = "mobListing_hide"
		Protected msContactSearch As String
		''' <summary>
		''' This is the default sort, and also the value SortOrder falls back to for a missing or
		''' rejected sort.
		''' </summary>
		Protected msSort As String = "[Contact Full Name]"
		
		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			InitPage()
			
			MobileHeader.s = s ' don't forget to pass the session object (s) to the header control
			
			If isPostBack Then
				GetButton("Save", "CommandButton")
				
				Select msCommandButton
					Case "New"
						mbAddMode = True
						Response.Redirect("contact_edit.aspx")
				End Select
				
				' Both values must be set before LoadData, since GetSQL reads msSort and
				' msContactSearch.
				msSort = SortOrder(u.DBSafe(request.form("_sort")))
				msContactSearch = u.DBSafe(request.form("ContactSearch"))
				
				LoadData()
			End If
			
			AddField("_sort",msSort)
			
		End Sub
		
		' <summary>
		' don't forget to manually add all bound fields for a this page
		' </summary>
		' <remarks></remarks>
		Private Sub LoadData()
			d.RemoveParameters(false)
			mdv = d.ExecuteDataView(CommandType.Text, GetSQL())
			' DataSource is set only when rows came back; otherwise the listing keeps the hidden
			' class.
			If d.populated Then
				PageList.DataSource = mdv
				msListingClass = "mobListing"
			Else
				msListingClass = "mobListing_hide"
			End If
			
		End Sub
		
		Private Function GetSQL() As String
			Dim szSQL As String
			
			szSQL = "SELECT" & vbCrLf & _
"	[OwnerCompanyKey]," & vbCrLf & _
"	[CompanyKey]," & vbCrLf & _
"	[UserKey]," & vbCrLf & _
"	vListing_Contact.CustomFieldKey AS [CustomFieldKey]," & vbCrLf & _
"	[CMFolderKey]," & vbCrLf & _
"	[FolderUserKey]," & vbCrLf & _
"	[ContactOwnerKey]," & vbCrLf & _
"	[Company Name]," & vbCrLf & _
"	[Contact Full Name]," & vbCrLf & _
"	[Contact Email]," & vbCrLf & _
"	[Contact Phone 1]," & vbCrLf & _
"	[Contact Phone 2 ]," & vbCrLf & _
"	[Contact Cell]" & vbCrLf & _
"FROM" & vbCrLf & _
"	vListing_Contact (nolock)" & vbCrLf & _
"WHERE" & vbCrLf & _
"	OwnerCompanyKey = " & s.CompanyKey.ToString
			
			' Users without the viewOtherContacts right see only contacts whose owner matches
			' their own user name.
			If Not s.Right("viewOtherContacts") Then szSQL &= "	AND [Contact Owner] = '" & u.DBSafe(s.UserName) & "'" & vbCrLf
			
			' Folder filtering applies only when the company's UseContactFolders preference comes
			' back as 1.
			If u.OverrideBlank(f.getPreference(s.CompanyKey, "UseContactFolders"), 0, "") = 1 Then
				szSQL &= "   AND CMFolderKey in (" & GetFolders() & ")" & vbCrLf
			End If
			
			' Lowercasing both sides makes the match case-insensitive, anywhere within the name,
			' email or company name.
			If msContactSearch.Length > 0 Then
				szSQL &= "	AND (" & vbCrLf & "LOWER([Contact Full Name]) LIKE '%" & msContactSearch.ToLower & "%' OR" & vbCrLf & "LOWER([Contact Email]) LIKE '%" & msContactSearch.ToLower & "%' OR" & vbCrLf & "LOWER([Company Name]) LIKE '%" & msContactSearch.ToLower & "%' )"
			End If
			
			szSQL &= "ORDER BY" & vbCrLf & _
"	" & msSort & vbCrLf & _
"OPTION (MAXDOP 1)"
			
			Return szSQL
		End Function
		
		
		Private Function SortOrder(ByVal sSort As String) As String
			' Each item is a bracketed or plain name with optional dotted parts and an optional
			' ASC or DESC. For example, "[Company Name] DESC, [Contact Full Name]" matches, while
			' "x; y" fails and yields the default.
			Dim sItem As String = "\s*(?:\[[^\]]+\]|\w+)(?:\.(?:\[[^\]]+\]|\w+))*(?:\s+(?:ASC|DESC))?\s*"
			If sSort IsNot Nothing AndAlso Regex.IsMatch(sSort, "^" & sItem & "(?:," & sItem & ")*$", RegexOptions.IgnoreCase) Then Return sSort
			Return "[Contact Full Name]"
		End Function
		
		Private Function GetFolders() As String
			Dim dvFolder As New DataView
			Dim drv As DataRowView
			' Starting at "0" keeps the IN list from ever being empty; with viewable folders 3 and
			' 7 the result is "0,3,7".
			Dim sFolders As String = "0"
			
			'Request the data view and return it to the dvFolder object
			'put it in the proper order so it flows from active to inactive
			d.RemoveParameters(False)
			d.AddParameter("@List", LIST_tCMFolderContact, 0, 0)
			d.AddParameter("@CheckTime", DBnull.Value, 0, 0)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			dvFolder = d.executeDataView("spInitLoad")
			' Only folders with CanView = 1 contribute their keys to the list.
			dvFolder.rowFilter = "CanView = 1"
			For Each drv In dvFolder
				'just step through and build a comma seperated list for an IN statement
				sFolders &= "," & drv("CMFolderKey")
			Next
			
			Return sFolders
		End Function
		
	End Class
End Namespace
