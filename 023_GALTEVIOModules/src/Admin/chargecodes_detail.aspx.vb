' Adds, edits and deletes a charge-back code for the session company. The key comes from the query
' string on the first visit and from the posted hidden field afterwards. In both cases
' CheckCodeCompany confirms that the code is in the session company's list before any load or
' command runs. Page_Load then sends the pressed command to Insert, Update, Delete or Cancel, and
' ends by writing AddMode and CBCodeKey as hidden fields for the next post.
Imports GALTEVIO.Framework.Controls

Namespace Admin
Public Class chargecodes_detail
    Inherits GALTEVIO.Framework.Page

    Protected mlCBCodeKey As Long
    Protected mlCompanyKey As Long
    Protected msCBCode As String
    Protected miActive As Integer
    Protected msProjectNumber As String
    Protected msTaskNumber As String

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

        SetFocus("ProjectNumber")

        ' Cancel, Delete, CheckCodeCompany and the breadcrumb all return to this listing.
        msListingPage = "chargecodes.aspx"

        mlCBCodeKey = OverrideBlank(QS("CBCodeKey"), 0)

        If Not IsPostBack Then
            ' A zero or missing key gives an empty add form; a non-zero key is checked against the
            ' company's codes and then loaded.
            If mlCBCodeKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                CheckCodeCompany()
                GetData()
                mbAddMode = False
            End If

        Else
            ReadForm()
            ' ReadForm has just replaced the query-string key with the posted one, so the company
            ' check applies to the key the command will act on.
            CheckCodeCompany()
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
                ' Any other command goes to Update, which still validates before saving.
                Case Else : Update()
            End Select
        End If

        With ctlFormTabs
			.Theme = mlTheme
            .CCSection = CCSection.Admin
            .AddCrumb("System Setup", "default.aspx")
            .AddCrumb("Charge Back Codes", msListingPage)
            .AddCrumb("Edit Code", "")
        End With

        With ctlFormButtons
            .AddStandardButtons(mbAddMode)
        End With

        AddSecondButton()

        ' ReadForm recovers add mode and the key from these fields on the next postback.
        AddField("AddMode", mbAddMode)
        AddField("CBCodeKey", mlCBCodeKey)
    End Sub


    Private Sub ClearForm()
        mlCBCodeKey = 0
        msCBCode = ""
        msProjectNumber = ""
        msTaskNumber = ""
        miActive = 0

    End Sub

    Private Sub ReadForm()
        GetButton("Save")
        mbAddMode = OverrideBlank(Request.Form("AddMode"), False)
        mlCBCodeKey = OverrideBlank(Request.Form("CBCodeKey"), 0)
        ' Text fields are trimmed here, so surrounding spaces are never validated or saved.
        msCBCode = Trim(OverrideBlank(Request.Form("CBCode"), ""))
        msProjectNumber = Trim(OverrideBlank(Request.Form("ProjectNumber"), ""))
        msTaskNumber = Trim(OverrideBlank(Request.Form("TaskNumber"), ""))
        ' A missing Active field reads as 0.
        miActive = CInt(OverrideBlank(Request.Form("Active"), 0))

    End Sub

    Private Function ValidateForm() As Boolean

		Required(msProjectNumber, "A Project Number is required")
		Required(msTaskNumber, "A Task  Number is required")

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

    ' A code that is not in the session company's list, as loadCBCodes reads it, sends the user
    ' back to the listing.
    Private Sub CheckCodeCompany()
        If mlCBCodeKey = 0 Then Exit Sub
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@Active", -1)
        Dim dtCodes As DataTable = d.ExecuteDataTable("sptCBCodeGetList")
        ' The key is a Long, so the filter is a plain numeric comparison; a missing table or no
        ' matching row redirects to the listing.
        If dtCodes Is Nothing OrElse dtCodes.Select("CBCodeKey = " & mlCBCodeKey).Length = 0 Then
            Response.Redirect(msListingPage)
        End If
    End Sub

    Private Sub GetData()

		d.RemoveParameters()
		d.AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey)
		row = d.ExecuteDataRow("sptCBCodeGet")

		' If the code is not found, the form is cleared, which also resets the key to 0.
		If d.Populated Then
			mlCBCodeKey = OverrideNull(row("CBCodeKey"), CLng(0))
			msProjectNumber = OverrideNull(row("ProjectNumber"), "")
			msTaskNumber = OverrideNull(row("TaskNumber"), "")
			msCBCode = OverrideNull(row("CBCode"), "")
			miActive = CInt(OverrideNull(row("Active"), CLng(0)))
		Else
			ClearForm()
		End If

	End Sub

    Private Sub Update()
		If ValidateForm() = True Then

			d.RemoveParameters()
			d.AddParameter("@CBCodeKey", SqlDbType.Int, 16, DBValue(mlCBCodeKey))
			' The company always comes from the session, never from the posted form.
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
			d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, msProjectNumber)
			d.AddParameter("@TaskNumber", SqlDbType.VarChar, 100, msTaskNumber)
			d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive)
			d.ExecNonQuery("sptCBCodeUpdate")

			' A negative return means the procedure refused the change, and only -1 adds a
			' message; on success the record is reloaded from the database.
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					ErrorAdd("This value could not be updated")
				End If
			Else
				mbAddMode = False
				ctlFormButtons.Updated()
				GetData()
			End If
		End If
	End Sub


    Private Sub Insert()
		If ValidateForm() Then

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
			d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, msProjectNumber)
			d.AddParameter("@TaskNumber", SqlDbType.VarChar, 100, msTaskNumber)
			d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive)
			' The new key is read back through this identity parameter only when the call reported
			' no errors and a non-negative return.
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptCBCodeInsert")

			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						ErrorAdd("This value could not be added")
					End If

					mbAddMode = True

				Else
					mlCBCodeKey = d.GetIdentity("@oIdentity")

					mbAddMode = False
					ctlFormButtons.Added()

					GetData()
				End If
			End If
		End If
	End Sub


    Private Sub Delete()

		d.RemoveParameters()
		d.AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey)
		d.ExecNonQuery("sptCBCodeDelete")

		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				' The two refusal codes tell use on a project apart from use on an export file;
				' other negative values add no message, and the page stays in edit mode either
				' way.
				Select Case d.ReturnValue
					Case -1 : ErrorAdd("The code could not be deleted because it has already been used on a project")
					Case -2 : ErrorAdd("The code could not be deleted because it has already been used on export file")
				End Select

				mbAddMode = False
			Else
				' A successful delete returns straight to the listing.
				Response.Redirect(msListingPage)
			End If
		End If

	End Sub

End Class
End Namespace
