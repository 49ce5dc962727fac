' Lets a user choose a cash account, optional GL company, check format and starting check number,
' then lists the payments waiting to be printed. Page_Load loads the check formats first, because
' the password lookup, the default-format logic and the format dropdown all read dvCheckFormat. On
' postback the posted form values are read back into the fields. "Print Checks" checks the format
' and the signature password, then transfers to the confirm page; any other command with an
' account chosen refreshes the data through GetData. The sort order, entered password and
' protection flag are written back as fields so the next post carries them.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls.CCSection
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Reports
Imports GALTEVIO.Reports.StandardReports

Namespace Purchasing
Partial Public Class check_selectprint
	Inherits ReportPage

	Protected mlCashAccountKey As Long
	Protected mlNextCheckNumber As Long
	Protected mlCheckStyle As Long
    ''' <summary>
    ''' Default order, replaced on every postback by the posted _sort value.
    ''' </summary>
    Protected msSort as String = "PaymentDate, VendorID"
    Protected mcBankBalance As Double
	Protected dvCheckFormat As DataView
    Protected msSelectedKeys as String = ""
    Protected msEnteredPassword As String = "" 
    Protected msStoredPassword As String = ""
    Protected miIsPasswordProtected As Integer = 0
    Protected mbUseMultiCompanyPayments As Boolean = False
	Protected mlGLCompanyKey As Long

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    InitPage("purch_editpayment", "")

    GetCheckFormats
		
    If IsPostBack Then
      GetButton("Save", "CommandButton")

      msSort = u.OverrideBlank(Request.Form("_sort"))

	  mlCashAccountKey = u.OverrideBlank(Request.Form("CashAccountKey"), 0, "")
	  mlCheckStyle = u.OverrideBlank(Request.Form("CheckStyle"), 0, "")
      mlNextCheckNumber = u.OverrideBlank(Request.Form("NextCheckNumber"), 0, "The next check number you entered is not a valid number")
      msEnteredPassword = u.OverrideBlank(Request.Form("EnteredPassword"), "")
	  mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")

      GetCheckFormatPassword
      
      If msCommandButton = "Print Checks" Then
        
        If mlCheckStyle = 0 Then
            u.ErrorAdd("You must select a valid check format")
        End if
        
        ' A password is needed only when the chosen format has one stored; the comparison
        ' uppercases both sides, so "abc" matches "ABC".
        If msStoredPassword.Length > 0 Then
            If msEnteredPassword.Length = 0 Then
                u.ErrorAdd("You must enter a password for this check style")
            Else 
                If UCase(msStoredPassword) <> UCase(msEnteredPassword) Then
                    u.ErrorAdd("The password for this check style is invalid")
                End if
            End if
        End if

        If u.ErrorCount = 0 Then
          ' preserveForm True passes the posted fields, including the Print_ checkboxes, on to the
          ' confirm page; on any error the list is rebuilt so the user can correct the form.
          Server.Transfer("check_confimprint.aspx", True)
        Else
          GetList
        End If

      Else

        If mlCashAccountKey > 0 Then
          ' With the preference set to 1, "Change Account" only works out the multi-company mode
          ' and hides the list until "Change Company" loads data; any other command in this branch
          ' loads nothing.
          If u.OverrideBlank(f.GetPreference(s.CompanyKey, "RestrictToGLCompany"), 0, "") = 1 Then
          	Select Case msCommandButton
            		Case "Change Account"
            			useMultiCompanyPayments()
            			DisplayList.Visible = False          			
            		Case "Change Company"
            			GetData()
              	End Select
          Else
            GetData()
          End If
        Else
          DisplayList.Visible = False
        End If

      End If
    Else
      DisplayList.Visible = False
    End If

	' The print button appears only when an account is chosen and the list has rows.
	If mlCashAccountKey > 0 And DisplayList.Visible Then
      ctlFormButtons.AddButton("Print Checks", "EnterPassword();")
      AddSecondButton
	End If

	With ctlFormTabs
		.Theme = mlTheme
		.CCSection = CCSection.Purchasing
		.AddCrumb("Print Checks", "")
		.AddAction("Print Check Run Proof", "Submit('RunReport')", "#")
	End With

    AddField("_sort", msSort)
    AddField("EnteredPassword", msEnteredPassword)
    AddField("IsPasswordProtected", miIsPasswordProtected)
  End Sub

  ''' <summary>
  ''' Order matters: GetNextCheckNumber may set mlCheckStyle from the multi-company row, so the
  ''' account default is applied only for single-company accounts. The password is looked up last,
  ''' for whichever style results.
  ''' </summary>
  Private Sub GetData
    GetNextCheckNumber
    GetList
	
	If msCommandButton = "Change Account" Then
        If Not mbUseMultiCompanyPayments Then SetDefaultCheckFormat
    End If
    GetCheckFormatPassword
    
    ' The proof report runs only when at least one Print_ box was ticked.
    If msCommandButton = "RunReport" Then
	  GetSelected
	  If Me.msSelectedKeys.Length > 0 Then
	    AddParam("SelectedKeys",msSelectedKeys)
        RunDORLEMEXReport(New PurchasingCheckRunProof(), True, Nothing)
      End If
    End If
  End Sub
	
	''' <summary>
	''' Resets the flag on each call, then sets it only when the account row's MultiCompanyPayments
	''' equals 1; both Page_Load and GetNextCheckNumber rely on this side effect.
	''' </summary>
	Private Function useMultiCompanyPayments() As Boolean
		mbUseMultiCompanyPayments = False
        d.RemoveParameters(False)
		Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tGLAccount (NOLOCK) WHERE GLAccountKey = " & mlCashAccountKey)
		If u.OverrideBlank(dr("MultiCompanyPayments"), 0, "") = 1 then mbUseMultiCompanyPayments = True
		Return mbUseMultiCompanyPayments
	End Function

  ''' <summary>
  ''' Rows come from sptPaymentGetPrintList for the company and cash account and are sorted by
  ''' msSort; the list is shown only when d.Populated is true after the query.
  ''' </summary>
  Private Sub GetList
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    d.AddParameter("@CashAccountKey", mlCashAccountKey, 0, 0)

    SelectList.DataSource = d.ExecuteDataView("sptPaymentGetPrintList")
    SelectList.Sort = msSort
    SelectList.s = s
    SelectList.Theme = mlTheme
    DataBind()

    DisplayList.Visible = d.Populated
  End Sub

  Private Sub GetNextCheckNumber
    ' Multi-company accounts take both the next number and the default format for the selected GL
    ' company; other accounts take only the number and keep the posted style.
    If useMultiCompanyPayments() Then

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        d.AddParameter("@GLAccountKey", mlCashAccountKey, 0, 0)
        d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)

        Dim dr As DataRow = d.ExecuteDataRow("sptGLAccountMultiCompanyPaymentsGet")
        mlNextCheckNumber = u.OverrideNull(dr("NextCheckNumber"), 0)
        mlCheckStyle = u.OverrideNull(dr("DefaultCheckFormatKey"), 0)

    Else

        d.RemoveParameters(False)
        d.AddParameter("@GLAccountKey", mlCashAccountKey, 0, 0)
        
        Dim dr As DataRow = d.ExecuteDataRow("sptGLAccountGet")
        mlNextCheckNumber = u.OverrideNull(dr("NextCheckNumber"), 0)

    End If
  End Sub

  ''' <summary>
  ''' Builds a comma list from the posted checkbox names, for example Print_12 and Print_40 give
  ''' "12,40"; the trailing comma is removed.
  ''' </summary>
  Private Sub GetSelected
    Dim sField As String
    For Each sField In Request.Form.AllKeys
      If Left(sField, 6) = "Print_" Then
        msSelectedKeys += Mid(sField, 7) & ","
      End If
    Next
    If Right(msSelectedKeys, 1) = "," Then msSelectedKeys = Left(msSelectedKeys, Len(msSelectedKeys) - 1)
  End Sub
  
  Private Sub GetCheckFormats
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey",s.CompanyKey, 0, 0)
    dvCheckFormat = d.ExecuteDataView("sptCheckFormatGetList")
  End Sub
  
  ''' <summary>
  ''' Uses the account's DefaultCheckFormatKey, falling back to the first listed format; for
  ''' example, with a blank default and 3 as the first key, the style becomes 3. If the account row
  ''' is not found, mlCheckStyle is left unchanged.
  ''' </summary>
  Private Sub SetDefaultCheckFormat
    Dim iFormatKey As Long = 0
    If dvCheckFormat.Count > 0 Then
      iFormatKey = u.OverrideBlank(dvCheckFormat.Item(0)("CheckFormatKey"), 0, "")
    End If
	  
    d.RemoveParameters(False)
    d.AddParameter("@GLAccountKey", mlCashAccountKey, 0, 0)
    Dim dr As DataRow = d.ExecuteDataRow("sptGLAccountGet")
    If d.Populated Then 
	  mlCheckStyle = u.OverrideBlank(dr("DefaultCheckFormatKey"), iFormatKey, "")
    End If
  End Sub
  
  ''' <summary>
  ''' Stops at the first format whose key matches mlCheckStyle; its password counts only when that
  ''' format also has a SignatureFile. miIsPasswordProtected becomes 1 only when a password was
  ''' found.
  ''' </summary>
  Private Sub GetCheckFormatPassword
    msStoredPassword=""
    miIsPasswordProtected=0
    Dim i As Integer = 0
    Dim x As Integer = dvCheckFormat.Count
    For i = 0 To x - 1
      If u.OverrideBlank(dvCheckFormat(i)("CheckFormatKey"), 0, "") = mlCheckStyle Then
        If u.OverrideBlank(dvCheckFormat(i)("SignatureFile"), "").Length > 0 Then
          msStoredPassword = u.OverrideBlank(dvCheckFormat(i)("SignaturePassword"), "")
        End If
        Exit For
      End If
    Next

    If msStoredPassword.Length > 0 then miIsPasswordProtected = 1
  End Sub

  Protected Function CheckStyleDD As String
    ' With no formats, the single option has value 0, which the print validation rejects.
    If dvCheckFormat.Count > 0 Then Return u.DDSetSelected(u.DDBuildDropDown(dvCheckFormat, "FormatName", "CheckFormatKey", True), mlCheckStyle)
    Return "<option value='0'>No Check Formats have been set up</option>"
  End Function

  Protected Function CashAccountDD As String
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    ' Min and max are both 10, so only accounts of that one type are listed.
    d.AddParameter("@MinAccountType", 10, 0, 0)
    d.AddParameter("@MaxAccountType", 10, 0, 0)
    d.AddParameter("@GLAccountKey", mlCashAccountKey, 0, 0)
    Dim dv As DataView = d.ExecuteDataView("sptGLAccountGetTypeDDList")

    Return u.DDSetSelected(u.DDBuildDropDown(dv, "AccountFullName", "GLAccountKey", "Select a Bank Account", "0"), mlCashAccountKey)
  End Function

  Protected Function GLCompanyDD As String
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    ' The user key is also passed, so the list of GL companies depends on the signed-in user.
    d.AddParameter("@UserKey", s.UserKey, 0, 0)
    Dim dv As DataView = d.ExecuteDataView("sptGLCompanyGetList")

    Return u.DDSetSelected(u.DDBuildDropDown(dv, "GLCompanyName", "GLCompanyKey", "Select a GL Company", "0"), mlGLCompanyKey)
  End Function
End Class
End Namespace
