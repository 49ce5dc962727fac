' Loads a form record and its form definition to fill the fields of an email about that form.
' Page_Load picks a heading from the mode request value, ends the response when the user, company
' or form key is zero, builds an edit link, then reads the form by key through sptFormGet. The
' form's FormDefKey and the current user key drive a second lookup, sptFormDefGetDetails, whose
' WorkingLevel is kept; a missing definition ends the response.
Namespace WJAPP.EmailDesigns
Public Class email_form
    Inherits EmailBase

    Protected priorityLabel As String
    Protected priority As Integer
    Protected editLink As String
    Protected action As Short
    Protected workingLevel As Int32
	Protected rFormDef As DataRow
	Protected formDetails As DataTable
	Protected formDefKey As Long

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '  Required by the Web Form Designer.
        InitializeComponent()
    End Sub

    '	 Required method for Designer support - do not modify
    '	 the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.initRequest Then setResponseAccessDenied()

        ' Modes 1 to 3 select completed, updated or reopened wording; any other mode leaves
        ' emailHeading unchanged here.
        Select Case u.OverrideBlank(io.Item("mode"), 0, "")
            Case 1
                emailHeading = "|36997|This form has been completed|"
            Case 2
                emailHeading = "|36998|This form has been updated|"
            Case 3
                emailHeading = "|36999|This form has been reopened|"
        End Select

        If userKey = 0 Or companyKey = 0 Or key = 0 Then
            responseEnd()
        End If

		editLink = appLink("user.forms.edit", key, "", -1, 0, "", "")

		d.RemoveParameters(False)
		d.AddParameter("@FormKey", key, 0, 0)
		row = d.ExecuteASObject("sptFormGet")

		If Not row Is Nothing Then
			formDefKey = u.OverrideNull(row("FormDefKey"), 0)
			priority = u.OverrideNull(row("Priority"), 0)
			' Priority 1 is high, 2 medium and 3 low; any other value, including the 0 given as
			' the null fallback, leaves priorityLabel unset.
			Select Case priority
				Case 1
					priorityLabel = "|37000|High|"
				Case 2
					priorityLabel = "|37001|Medium|"
				Case 3
					priorityLabel = "|37002|Low|"
			End Select

			d.RemoveParameters(False)
			d.AddParameter("@FormDefKey", SqlDbType.Int, formDefKey)
			d.AddParameter("@UserKey", userKey, 0, 0)
			rFormDef = d.ExecuteDataRow("sptFormDefGetDetails")
			If rFormDef Is Nothing Then
				responseEnd()
			Else
				workingLevel = u.OverrideNull(rFormDef.Item("WorkingLevel"), 0)
			End If
		End If
	End Sub

End Class
End Namespace
