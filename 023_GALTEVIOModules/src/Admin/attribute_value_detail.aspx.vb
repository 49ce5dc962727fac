' Edits a single value of an attribute. It loads the attribute named in the query string, then
' either shows an empty form for a new value or loads an existing one. On postback it reads the
' posted fields and sends the pressed command to insert, update, delete or cancel. Page_Load
' drives every step and ends each request by writing the key fields back as hidden form fields, so
' ReadForm can recover them on the next post. Below the form a grid lists the entity's attributes
' and their values, with the cells built by FormatAttribute and FormatValue.
Imports GALTEVIO.Framework.Controls

Namespace Admin
Public Class attribute_value_detail
    Inherits GALTEVIO.Framework.Page

	''' <summary>
	''' Zero means no value is loaded, which puts the page into add mode on the first visit.
	''' </summary>
	Protected mlAttributeValueKey As Long
	Protected mlAttributeKey As Long
	Protected msAttributeValue As String
	Protected msEntity As String
	Protected mlEntityKey As Long
	Protected msEntityName As String
	Protected msAttributeName As String

	Protected WithEvents PageList As Global.GALTEVIO.Framework.Controls.DataGrid

	Private designerPlaceholderDeclaration As System.Object

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage()
		'
		' Load the entity and entity key into working variables
		' we don't want to have to pass these through the viewstate
		'
		' Get and save entity information
		'
		SetFocus("AttributeValue")
		msEntity = OverrideBlank(QS("Entity"), "")
		' With no EntityKey in the query string, the session company key is used.
		mlEntityKey = OverrideBlank(QS("EntityKey"), s.CompanyKey)
		mlAttributeKey = OverrideBlank(QS("AttributeKey"), 0)

		' When the attribute row is found, its Entity and EntityKey replace the query-string
		' values just read, so the listing link and the grid follow the attribute's own entity.
		GetAttributeData()
		'
		' Build a link for where we came from, when we click on cancel or after saving
		'
		msListingPage = BuildLink("attribute.aspx", "Entity=" & msEntity & "&EntityKey=" & mlEntityKey)

			'
			' Set the lit on the left of the form
			'
			Select Case msEntity
				' Only the File entity sets a display name; any other entity leaves msEntityName
				' unset.
				Case "File"
					msEntityName = "Digital Asset Attributes"
			End Select

			' On the first request, a missing or blank AttributeValueKey (as from the plus link
			' built in FormatAttribute) gives 0 and an empty add form, while a non-zero key loads
			' that value.
			If Not IsPostBack Then
				'
				' Get the Attribute key from the query string if this is a pop-up
				'
				mlAttributeValueKey = OverrideBlank(QS("AttributeValueKey"), 0)
				If mlAttributeValueKey = 0 Then
					ClearForm()
					mbAddMode = True
				Else
					GetData()
					mbAddMode = False
				End If
			Else
				' On postback the state comes from the hidden fields written at the end of the
				' previous request; for example, AttributeValueKey 0 with add mode sends Save to
				' Insert, and a non-zero key in edit mode sends it to Update.
				ReadForm()
				Select Case msCommandButton
					Case "Save"
						If mbAddMode Then
							Insert()
						Else
							Update()
						End If
					Case "New" : ClearForm() : mbAddMode = True
					Case "Cancel" : Cancel()
					Case "Delete" : Delete()
					' Any other command goes to Update, which still runs validation before
					' touching the database.
					Case Else : Update()
				End Select
			End If

		' The grid is rebound on every request after the command has run, so an insert or update
		' shows in the list in the same response.
		d.RemoveParameters()
		d.AddParameter("@Entity", msEntity)
		d.AddParameter("@EntityKey", mlEntityKey)
		PageList.Theme = mlTheme
		PageList.DataSource = d.ExecuteDataView("sptAttributeGetListForGrid")
		PageList.DataBind()

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = CCSection.Admin
		End With

		With ctlFormButtons
			.AddStandardButtons(mbAddMode)
			.StatusMsg = msStatus
		End With

		AddSecondButton()

		' These hidden fields are what ReadForm reads back on the next postback, and ReadForm
		' calls ToString on AttributeKey and AttributeValueKey, so both must be present in the
		' post.
		AddField("Entity", msEntity)
		AddField("EntityKey", CStr(mlEntityKey))
		AddField("AttributeKey", CStr(mlAttributeKey))
		AddField("AttributeValueKey", CStr(mlAttributeValueKey))
	End Sub


	Private Sub ClearForm()
		mlAttributeValueKey = 0
		msAttributeValue = Nothing
    End Sub

    Private Sub ReadForm()
		GetButton("Save")
		mlAttributeKey = OverrideBlank(Request.Form("AttributeKey").ToString, 0)
		mbAddMode = OverrideBlank(Request.Form("AddMode"), False)
		mlAttributeValueKey = OverrideBlank(Request.Form("AttributeValueKey").ToString, 0)
		msEntity = OverrideBlank(Request.Form("Entity"), "")
		mlEntityKey = OverrideBlank(Request.Form("EntityKey"), 0)
		' The value is read through Request rather than Request.Form, so it is looked up in the
		' query string and cookies as well as the posted form.
		msAttributeValue = OverrideBlank(Request("AttributeValue"), "")
	End Sub

    Private Function ValidateForm() As Boolean
		Const KF_REQ = "An Attribute Value is required"
		'
		' Edit the local form variables for validity
		'
		Required(msAttributeValue, KF_REQ)
		'
		' Return value tells calling sub whether or not to proceed
		' with, for example, update database
		'
		If ErrorCount > 0 Then
			Return False
		Else
			Return True
		End If
    End Function

    Private Sub Cancel()
        Response.Redirect(msListingPage)
    End Sub

    Private Sub GetData()

		d.RemoveParameters()
		d.AddParameter("@AttributeValueKey", SqlDbType.Int, 16, mlAttributeValueKey)
		row = d.ExecuteDataRow("sptAttributeValueGet")
		' When no row comes back, the form is cleared, which also resets the key to 0, and the
		' data layer's error HTML is shown.
		If d.Populated Then
			msEntity = OverrideNull(row("Entity"), "")
			mlEntityKey = OverrideNull(row("EntityKey"), CLng(0))
			msAttributeName = OverrideNull(row("AttributeName"), "")
			mlAttributeValueKey = OverrideNull(row("AttributeValueKey"), CLng(0))
			mlAttributeKey = OverrideNull(row("AttributeKey"), CLng(0))
			msAttributeValue = OverrideNull(row("AttributeValue"), "")
		Else
			ClearForm()
			msErrors = d.ErrorsHTML
		End If

	End Sub

    Private Sub Update()
        If ValidateForm = True Then

			d.RemoveParameters()
			d.AddParameter("@AttributeValueKey", SqlDbType.Int, 16, DBValue(mlAttributeValueKey))
			d.AddParameter("@AttributeValue", SqlDbType.VarChar, 200, DBValue(msAttributeValue))
			d.ExecNonQuery("sptAttributeValueUpdate")

			' A negative return value means the procedure refused the change, and only -1 adds a
			' message; on success the record is reloaded so the form shows what was stored.
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					ErrorAdd("This value could not be updated")
				End If
			Else
				mbAddMode = False
				msStatus = "(Updated)"
				GetData()
			End If
        End If
    End Sub


    Private Sub Insert()
		If ValidateForm() Then

			d.RemoveParameters()
			d.AddParameter("@AttributeKey", SqlDbType.Int, 16, DBValue(mlAttributeKey))
			d.AddParameter("@AttributeValue", SqlDbType.VarChar, 200, DBValue(msAttributeValue))
			' The new key comes back in this output parameter and is read only when the call
			' reported no errors and a non-negative return.
			d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptAttributeValueInsert")

			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						ErrorAdd("This value could not be added")
					End If
					mbAddMode = True
				Else
					mlAttributeValueKey = d.GetParameterValue("@oIdentity")
					' The key is also kept in view state, but the hidden AttributeValueKey field
					' written in Page_Load is what ReadForm uses on the next post.
					ViewState("AttributeValueKey") = mlAttributeValueKey
					mbAddMode = False
					msStatus = "(Added)"
					GetData()
				End If
			End If

		End If

	End Sub

    Private Sub Delete()

		d.RemoveParameters()
		d.AddParameter("@AttributeValueKey", SqlDbType.Int, 16, mlAttributeValueKey)
		d.ExecNonQuery("sptAttributeValueDelete")

		' A successful delete leaves the page for the attribute listing, while a refused one keeps
		' the user here in edit mode with the message, if any.
		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					ErrorAdd("This value could not be deleted")
				End If
				mbAddMode = False
			Else
				Response.Redirect(msListingPage)
			End If
		End If

	End Sub

	Private Sub GetAttributeData()
		d.RemoveParameters()
		d.AddParameter("@AttributeKey", SqlDbType.Int, 16, mlAttributeKey)
		row = d.ExecuteDataRow("sptAttributeGet")
		' If the attribute is not found, the entity values taken from the query string stay in
		' place.
		If d.Populated Then
			msEntity = OverrideNull(row("Entity"), "")
			mlEntityKey = OverrideNull(row("EntityKey"), CLng(0))
			msAttributeName = OverrideNull(row("AttributeName"), "")
		End If
	End Sub

	''' <summary>
	''' Builds the attribute cell of the grid from that row's keys: move-up and move-down links back
	''' to the attribute listing, an edit link, a plus link that opens this page without an
	''' AttributeValueKey and so in add mode, then the HTML-encoded attribute name.
	''' </summary>
	Protected Function FormatAttribute(row As DataRowView) As String
		Dim s As String
		'
		' Add the up and down arrow with the plus button
		'
		s = s & "<a href=""" & BuildLink("attribute.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey") & "&Action=Up") & """><img src=""../images/" & mlTheme & "/up.gif"" border=""0"" align=""absmiddle""></a>"
		s = s & "<a href=""" & BuildLink("attribute.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey") & "&Action=Down") & """><img src=""../images/" & mlTheme & "/dn.gif"" border=""0"" align=""absmiddle""></a>"

		s = s & "<a href=""" & BuildLink("attribute_detail.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey")) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=""0"" align=""absmiddle""></a>"


		s = s & "<a href=""" & BuildLink("attribute_value_detail.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey")) & """><img src=""../images/" & mlTheme & "/icon_plus.gif"" border=""0"" align=""absmiddle""></a>"

		s = s & "&nbsp;&nbsp;"
		s = s & Server.HtmlEncode(CStr(OverrideNull(row("AttributeName"), "")))

		Return s
	End Function

	Protected Function FormatValue(row As DataRowView) As String
		Dim s As String = ""

		' Rows with a null or empty value render as an empty cell; otherwise an edit link carrying
		' that row's four keys is followed by the HTML-encoded value.
		If OverrideNull(row("AttributeValue")).Length > 0 Then

			s = "<a href=""" & BuildLink("attribute_value_detail.aspx", "AttributeValueKey=" & row("AttributeValueKey") & "&Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey")) & """><img src=""../images/" & mlTheme & "/icon_edit.gif""  border=""0"" align=""absmiddle""></a>"

			s = s & "&nbsp;&nbsp;"
			s = s & Server.HtmlEncode(CStr(OverrideNull(row("AttributeValue"), "")))

		End If

		Return s

	End Function
End Class
End Namespace
