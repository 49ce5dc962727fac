' Shows the GL transaction lines for one entity and key, given in the query string, on an accrual
' or cash basis. All rows come from one call to sptTransactionGetPUList. For the WIP entity, the
' rows go to one of two WIP grids and the first row's memo is kept. For any other entity, the
' first row supplies the reference and company headers, the main grid is sorted by basis and
' trimmed of unused columns, and basis tabs appear only when cash-basis tracking is enabled.
Namespace GL
Partial Class transaction_pu
    Inherits GALTEVIO.Framework.Page

	Protected msEntity As String
	Protected mlEntityKey As Long
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected WIPPageList As GALTEVIO.Framework.Controls.DataGrid
	Protected WIPGLCompanyPageList As GALTEVIO.Framework.Controls.DataGrid
	Protected mdv As DataView
	Protected msReference As String = ""
	Protected msSourceCompanyName As String = ""
	Protected msGLCompanyName As String = ""
	Protected msMemo As String = ""
	''' <summary>
	''' The default is used when the Basis query value is blank. The checks below compare
	''' case-sensitively, so only the exact text ACCRUAL selects the accrual sort and hides
	''' references.
	''' </summary>
	Protected msBasis As String = "ACCRUAL"
	Protected miTrackCash As Integer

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
		DualModeQS = True
		InitPage()

		' Set before any grid is bound, because FormatMemo reads it and it decides whether the
		' basis tabs are shown.
		miTrackCash = GetTrackCash()
		msBasis = u.OverrideBlank(QS("Basis"), "ACCRUAL")

		msEntity = u.OverrideBlank(QS("Entity"))
		mlEntityKey = u.OverrideBlank(QS("EntityKey"), 0)

		d.RemoveParameters()
		d.AddParameter("@Entity", msEntity)
		d.AddParameter("@EntityKey", mlEntityKey)
		d.AddParameter("@Basis", msBasis)

		mdv = d.ExecuteDataView("sptTransactionGetPUList")

		' The entity is compared in upper case, so "wip" and "WIP" both take the WIP path.
		If msEntity.ToUpper = "WIP" Then

			If Not mdv Is Nothing Then
				If mdv.Count > 0 Then
					' Only the first row's memo is kept. A missing or empty view leaves the empty
					' default.
					msMemo = u.OverrideNull(mdv.Item(0).Item("Memo"), "")
				End If
			End If

			If s.UseGLCompanies Then
				WIPGLCompanyPageList.DataSource = mdv
				WIPGLCompanyPageList.s = s
				WIPGLCompanyPageList.Theme = mlTheme
				WIPGLCompanyPageList.Sort = "GLCompanyName, Reference, ClientCompanyName"

				If Not s.UseGLCompanies Then
					WIPGLCompanyPageList.RemoveItem("showGLCompanies")
				End If
				If Not s.UseOffices Then
					WIPGLCompanyPageList.RemoveItem("showOffices")
				End If
				If Not s.UseClasses Then
					WIPGLCompanyPageList.RemoveItem("showClasses")
				End If
				If Not s.UseDepartments Then
					WIPGLCompanyPageList.RemoveItem("showDepartments")
				End If

				WIPGLCompanyPageList.DataBind()
			Else

				WIPPageList.DataSource = mdv
				WIPPageList.s = s
				WIPPageList.Theme = mlTheme
				WIPPageList.Sort = "GLCompanyName, Reference, ClientCompanyName"

				If Not s.UseGLCompanies Then
					WIPPageList.RemoveItem("showGLCompanies")
				End If
				If Not s.UseOffices Then
					WIPPageList.RemoveItem("showOffices")
				End If
				If Not s.UseClasses Then
					WIPPageList.RemoveItem("showClasses")
				End If
				If Not s.UseDepartments Then
					WIPPageList.RemoveItem("showDepartments")
				End If

				WIPPageList.DataBind()

			End If

		Else

			If Not mdv Is Nothing Then
				If mdv.Count > 0 Then
					' The header values come from the first row only. A missing or empty view
					' leaves all three empty.
					msReference = u.OverrideNull(mdv.Item(0).Item("Reference"), "")
					msSourceCompanyName = u.OverrideNull(mdv.Item(0).Item("SourceCompanyName"), "")
					msGLCompanyName = u.OverrideNull(mdv.Item(0).Item("GLCompanyName"), "")
				End If
			End If

			PageList.DataSource = mdv
			PageList.s = s
			PageList.Theme = mlTheme
			' In cash mode, rows that share a section and transaction are also ordered by
			' AEntityKey and then AEntity2Key.
			If msBasis = "ACCRUAL" Then
				PageList.Sort = "SectionName, TransactionKey"
			Else
				PageList.Sort = "SectionName, TransactionKey, AEntityKey, AEntity2Key"
			End If

			If Not s.UseGLCompanies Then
				PageList.RemoveItem("showGLCompanies")
			End If
			If Not s.UseOffices Then
				PageList.RemoveItem("showOffices")
			End If
			If Not s.UseClasses Then
				PageList.RemoveItem("showClasses")
			End If
			If Not s.UseDepartments Then
				PageList.RemoveItem("showDepartments")
			End If
			If msBasis = "ACCRUAL" Then
				PageList.RemoveItem("showReferences")
			End If

			PageList.DataBind()

			' Each tab that is not selected links back to this page with the same entity and key
			' and the other Basis value. For example, on accrual the Cash Basis tab carries
			' Basis=CASH.
			If miTrackCash = 1 Then

				With ctlFormTabs
					If msBasis = "ACCRUAL" Then
						.AddSelectedTab("Accrual Basis", 80)
						.AddTab("Cash Basis", u.BuildLink("transaction_pu.aspx", "Entity=" & msEntity & "&EntityKey=" & CStr(mlEntityKey) & "&Basis=CASH"), 80, False)
					Else
						.AddTab("Accrual Basis", u.BuildLink("transaction_pu.aspx", "Entity=" & msEntity & "&EntityKey=" & CStr(mlEntityKey) & "&Basis=ACCRUAL"), 80, False)
						.AddSelectedTab("Cash Basis", 80)
					End If
				End With

			Else

				ctlFormTabs.Visible = False

			End If

		End If

	End Sub

	''' <summary>
	''' Runs sptCashEnableCashBasis for the current company with no customizations. The result is 1
	''' only when there are no errors and the return value is nonzero; an error or a zero return
	''' gives 0.
	''' </summary>
	Private Function GetTrackCash() As Integer

		d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
		d.AddParameter("@Customizations", SqlDbType.VarChar, 1000, DBNull.Value)
		d.ExecNonQuery("sptCashEnableCashBasis")

		If d.ErrorCount = 0 Then
			If d.ReturnValue = 0 Then
				Return 0
			Else
				Return 1
			End If
		Else
			Return 0
		End If

	End Function

	''' <summary>
	''' Adds a memo line only in cash mode with tracking on and a non-empty memo, indented by six
	''' non-breaking spaces. In every other case it returns Nothing.
	''' </summary>
	Protected Function FormatMemo(ByVal row As DataRowView) As String

		If miTrackCash = 0 Then

			Return Nothing

		End If

		If msBasis = "ACCRUAL" Then

			Return Nothing

		End If

		If Len(u.OverrideNull(row("Memo"), "")) = 0 Then

			Return Nothing

		End If

		Return "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & u.OverrideNull(row("Memo"), "")

	End Function

End Class
End Namespace
