' Lists the retainers that are due for billing and, when "Generate Invoices" is posted, creates
' invoices for the retainers the user ticked. On each postback Page_Load reads and validates the
' filter and billing fields. It calls BillAll only when no error was recorded, then always
' rebuilds the grid through GetList. GetList writes the pipe-separated RetainerKeys field, which
' BillAll later splits to find each row's RETAINER checkbox. Bill and BillClient both run
' spMassBillingBillRetainer; they differ only in the client key, the retainer list and the
' InvoiceBy value they pass.
Option Strict Off

Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Billing
	Partial Public Class retainer_massbilling
		Inherits GALTEVIO.Framework.Page
	
		''' <summary>
		''' Set to True by GetList only when the list procedure returns rows; Page_Load reads it
		''' afterwards to decide whether to add the PostingDate and ClassID fields.
		''' </summary>
		Protected mbHasList As Boolean

		Protected msClientID As String
		''' <summary>
		''' 0 means no client filter; Page_Load also treats 0 from f.ValidClient as an invalid
		''' client ID.
		''' </summary>
		Protected mlClientKey As Integer = 0

		Protected msSort As String = "Title"

        Protected PageList As GALTEVIO.Framework.Controls.DataGrid
		
		''' <summary>
		''' These default to today on the first request; on postback they are replaced with the
		''' posted values converted by u.ToSystemDate.
		''' </summary>
		Protected msEndDate As String = Now().ToShortDateString()
		Protected msInvoiceDate As String = Now().ToShortDateString()
		Protected msPostingDate As String = Now().ToShortDateString()

		Protected msClassID As String
		Protected mlClassKey As Long

		''' <summary>
		''' -1 stands for "All": OfficeDD prepends an option with value -1, and a blank posted value
		''' falls back to -1.
		''' </summary>
		Protected mlGLCompanyKey As Long = -1
		Protected mlOfficeKey As Long = -1
		''' <summary>
		''' Holds the InvoiceByDD choice: 0 is blank, 1 is Retainer, 2 is Client and 3 is Client
		''' Parent; BillAll branches on it.
		''' </summary>
		Protected miInvoiceBy As Short = 0
		Protected miCreateAsApproved As Short = 0

		'Parent client
		Protected msParentClientID As String
		Protected mlParentClientKey As String = 0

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

			UsingCalendar = True
			InitPage("billingeditinvoice")
			
			' Allows the request up to 1200 seconds, the same limit GetList puts on its database
			' command.
			Server.ScriptTimeout = 1200
			
			If IsPostBack Then
				GetButton("Save","CommandButton")
				
				msClientID = u.OverrideBlank(Request.Form("ClientID"))
				
				'Parent client
				msParentClientID = u.OverrideBlank(Request.Form("ParentClientID"))

				msSort = u.OverrideBlank(Request.Form("_sort"))

                msEndDate = u.ToSystemDate(Request.Form("EndDate"))
                msInvoiceDate = u.ToSystemDate(Request.Form("InvoiceDate"))
                msPostingDate = u.ToSystemDate(Request.Form("PostingDate"))

				msClassID = u.OverrideBlank(Request.Form("ClassID"))
				mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), -1, "")
				mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), -1, "")
				miInvoiceBy = u.OverrideBlank(Request.Form("InvoiceBy"), 0, "")
				miCreateAsApproved = u.CheckBoxDBVal(Request.Form("CreateAsApproved"))
				
				
				'Validations
				If Len(msClientID) > 0 Then
					mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
					If mlClientKey = 0 Then
						u.ErrorAdd("The " & s.LangS("Client") & " ID you selected is invalid")
					End If
				End If
				
				'Parent client
				If Len(msParentClientID) > 0 Then
					mlParentClientKey = f.ValidClient(s.CompanyKey, msParentClientID, 1, -1)
					If mlParentClientKey = 0 Then
						u.ErrorAdd("The Parent " & s.LangS("Client") & " ID you selected is invalid")
					End If
				End If
		
				
				' The through and invoice dates are checked on every postback, including a Search,
				' because GetList passes both to the list procedure.
				If u.Required(msEndDate, "A Through Date is required") Then
					u.ValidateDate(msEndDate, "The Through Date is not a valid date")
				End If
				If u.Required(msInvoiceDate, "An Invoice Date is required") Then
					u.ValidateDate(msInvoiceDate, "The Invoice Date is not a valid date")
				End If
				
				' Posting date, invoice grouping and class are checked only when invoices are
				' being generated.
				If msCommandButton = "Generate Invoices" Then
					If u.Required(msPostingDate, "A Posting Date is required") Then
						u.ValidateDate(msPostingDate, "The Posting Date is not a valid date")
					End If

					If miInvoiceBy = 0 Then
						u.ErrorAdd("One Invoice Per is required")
					End If
					If Len(msClassID) > 0 Then
						' A blank class ID leaves the key at 0, which is an error only when the
						' company requires classes.
						mlClassKey = f.ValidClassID(s.Session("LoggedCompanyKey"), msClassID, -1)
						If mlClassKey = 0 Then
							u.ErrorAdd("You have selected an invalid class")
						End If
					Else
						mlClassKey = 0
						If s.RequireClasses Then
							u.ErrorAdd("A Class is required")
						End If
					End If
				End If

				' Invoices are created only if every validation above passed.
				If u.ErrorCount = 0 Then
					If msCommandButton = "Generate Invoices" Then
						BillAll()
					End If
				End If

				' Runs after any billing so that the grid is rebuilt from the database on every
				' postback.
				GetList()
			Else
				msClassID = s.Session("GL_DefaultClassID")
			End If

			' Set up the Form Tabs
            With ctlFormTabs
                .Theme = mlTheme
                .AddCrumb("Mass Billing / Retainer Billing")
                .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing

                .AddTab("Production Billing", "invoice_massbilling.aspx", 80)
                .AddTab("Media Billing", "media_massbilling.aspx", 80)
                .AddSelectedTab("Retainer Billing", 80)
            End With


            With ctlFormButtons
                .AddButton(" Search ")
            End With
			
			
			AddField("_sort", msSort)
			
			' When the list has rows, this block does not add PostingDate and ClassID as fields.
			If Not mbHasList Then
				AddField("PostingDate", u.ToLocalDate(msPostingDate))
				AddField("ClassID", msClassID)
			End If

		End Sub

		Private Sub BillAll()
			
			Const kDelim As String = "|"
			' RetainerKeys comes from GetList, for example "12|15|20". Splitting an empty string
			' gives one empty element, so an empty first element means there is nothing to bill.
			Dim asKeys() As String = Split(u.OverrideBlank(Request.Form("RetainerKeys")), kDelim)
            Dim sKeys As String = ""

			If asKeys(0).Length = 0 Then
				Exit Sub
            End If

			Dim sSQL As String
			Dim RS As DataView
			Dim RowView As DataRowView
			Dim i, iLast, lClientKey As Long
			Dim lRetainerKey As Long
				
			'Bill one by one
			If miInvoiceBy = 1 Then
				
				' With one invoice per retainer, each ticked key is passed to Bill on its own.
				iLast = asKeys.Length - 1 
					
				For i = 0 To iLast
					If u.CheckBoxBoolVal(Request.Form("RETAINER" & asKeys(i))) Then
						Bill(asKeys(i))
					End If
				Next i
				
			Else
				'Bill all at once
				'clients
				iLast = asKeys.Length - 1
				For i = 0 To iLast
					If u.CheckBoxBoolVal(Request.Form("RETAINER" & asKeys(i))) Then
						' Only ticked keys that parse as numbers go into the comma list; ticking
						' 12 and 20 gives "12,20", which is used inside the IN clause below.
						If Long.TryParse(asKeys(i), lRetainerKey) Then
							If Len(sKeys) > 0 Then
								sKeys = sKeys & "," & CStr(lRetainerKey)
							Else
								sKeys = CStr(lRetainerKey)
							End If
						End If
					End If
				Next
				
				If Len(sKeys) > 0 Then
					sKeys = sKeys
				
					' Option 2 groups by each retainer's client. Otherwise the client's
					' ParentCompanyKey is used when it is neither null nor 0, and the client
					' itself is used when it is. So retainers for two clients that share parent 7
					' yield a single row, 7.
					If miInvoiceBy = 2 Then
						sSQL = "SELECT DISTINCT ClientKey FROM tRetainer (NOLOCK)" & 	" WHERE CompanyKey = " & s.CompanyKey & 	" AND RetainerKey IN (" & sKeys & ")"
					Else
						sSQL = "  SELECT DISTINCT"
						sSQL += " CASE "
						sSQL += " WHEN  client.ParentCompanyKey IS NULL THEN client.CompanyKey "
						sSQL += " WHEN  client.ParentCompanyKey = 0     THEN client.CompanyKey "
						sSQL += " ELSE  client.ParentCompanyKey "
						sSQL += " END  AS ClientKey "
						sSQL += " FROM  tRetainer r (NOLOCK) "
						sSQL += " INNER JOIN tCompany client (NOLOCK) ON r.ClientKey = client.CompanyKey "
						sSQL += " WHERE r.CompanyKey = " & s.CompanyKey
						sSQL += " AND r.RetainerKey IN (" & sKeys & ")"
					End If
				
					d.RemoveParameters()

					RS = d.ExecuteDataView(CommandType.Text, sSQL)
									
					If d.Populated Then
						For Each RowView In RS
							lClientKey = u.OverrideNull(RowView("ClientKey"), 0)		
						
							' Each distinct client or parent key gets one call, and every call
							' receives the full list of ticked retainer keys.
							BillClient(lClientKey, sKeys, miInvoiceBy)
						Next
					End If			
				End If
			End If
			
			' Any individual procedure errors are replaced with one general message.
			If u.ErrorCount > 0 Then
				u.ErrorClearAll()
				u.ErrorAdd("There was a problem creating some of the invoices")
			End If
		End Sub

		''' <summary>
		''' Bills a single retainer by passing a null client key, that one key and InvoiceBy 0.
		''' </summary>
		Private Sub Bill(lRetainerKey As Long)
			
			d.RemoveParameters()
		
			d.AddParameter("@CompanyKey", s.CompanyKey)
			d.AddParameter("@ClientKey", DBNull.Value)
			d.AddParameter("@RetainerKeys", CStr(lRetainerKey))
			d.AddParameter("@InvoiceBy", CInt(0))
			d.AddParameter("@ThruDate", msEndDate)
			d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, msInvoiceDate)
			d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, msPostingDate)
			d.AddParameter("@DefaultClassKey", u.DBValue(mlClassKey,0))
			d.AddParameter("@CreateAsApproved", miCreateAsApproved)
			d.ExecNonQuery("spMassBillingBillRetainer")
				
			If d.ReturnValue < 0 Then
				u.ErrorAdd("An invoice could not be created, error: " & d.ReturnValue)
			End If
		
		End Sub
		
		Private Sub BillClient(lClientKey As Long, sRetainerKeys As String, iInvoiceBy As Integer)
			' Shifts the page's values down by one, so Client (2) is sent as 1 and Client Parent
			' (3) is sent as 2.
			Dim iBacklight As Integer = iInvoiceBy - 1
			
			d.RemoveParameters()
		
			d.AddParameter("@CompanyKey", s.CompanyKey)
			d.AddParameter("@ClientKey", lClientKey)
			d.AddParameter("@RetainerKeys", sRetainerKeys)
			d.AddParameter("@InvoiceBy", iBacklight)
			d.AddParameter("@ThruDate", msEndDate)
			d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, msInvoiceDate)
			d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, msPostingDate)
			d.AddParameter("@DefaultClassKey", u.DBValue(mlClassKey,0))
			d.AddParameter("@CreateAsApproved", miCreateAsApproved)
			d.ExecNonQuery("spMassBillingBillRetainer")
				
			If d.ReturnValue < 0 Then
				u.ErrorAdd("An invoice could not be created, error: " & d.ReturnValue)
			End If					
		End Sub

		Private Sub GetList()
			'Add timeout
			d.CommandTimeOut = 1200
			
			d.RemoveParameters()

			d.AddParameter("@CompanyKey", s.CompanyKey)
			d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey, 0))
			d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, mlGLCompanyKey)
			d.AddParameter("@OfficeKey", SqlDbType.Int, 16, mlOfficeKey)
			d.AddParameter("@ThruDate", msEndDate)
			d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, msInvoiceDate)
			d.AddParameter("@UserKey", s.UserKey)
			
			'Parent client
			d.AddParameter("@ParentClientKey", SqlDbType.Int, 16, u.DBValue(mlParentClientKey, 0))


			' The procedure's rows give both the grid data and the RetainerKeys list that BillAll
			' splits on the next post.
			Dim rsList As DataView = d.ExecuteDataView("spMassBillingGetRetainer")
			
			If d.Populated Then
				mbHasList = True
				
				'Create keylist for the template to use
				Dim sKeyList As String
				Dim RowView As DataRowView

				For Each RowView In rsList
					sKeyList = sKeyList & RowView("RetainerKey") & "|"
				Next
				
				' Removes the trailing delimiter, so "12|15|" becomes "12|15".
				If sKeyList.Length > 0 Then
					sKeyList = Left(sKeyList, sKeyList.Length - 1)
				End If
				
				AddField("RetainerKeys", sKeyList)
			End If
			
			PageList.Theme = mlTheme
			PageList.DataSource = rsList
			' Rows are always ordered by AE first, then by the posted _sort column, which defaults
			' to Title.
			PageList.Sort = "AE, " & msSort
			PageList.DataBind()
			
		End Sub

		Protected Function FormatFrequency(row As DataRowView) As String

			' Frequencies 1, 2 and 3 map to a label; any other value leaves the function's result
			' as Nothing.
			Dim lFrequency As Long = u.OverrideNull(row("Frequency"), 0)

			Select Case lFrequency
			
			 Case 1
			 	FormatFrequency = "Monthly"
			 
			 Case 2
			 	FormatFrequency = "Quarterly"
			 
			 Case 3
			 	FormatFrequency = "Yearly"
			 
			End Select 
		End Function		
		
		'---------------------------------------------------------------------------------------------------
		Protected Function OfficeDD() As String
		'---------------------------------------------------------------------------------------------------
			Dim sDD As String

			sDD = f.GetOfficeDD(s, 1, "No Offices", mlOfficeKey, 0, "reports")
				
			' Marks the prepended "All" option as selected when no office filter is set.
			If mlOfficeKey = -1 Then
				sDD = "<option value='-1' Selected>All</option>" & sDD
			Else
				sDD = "<option value='-1'>All</option>" & sDD
			End If
		
			Return sDD

		End Function

		'-----------------------------------------------------------------------------------------------
		Protected Function GLCompanyDD() As String
		'-----------------------------------------------------------------------------------------------
		
			Return f.GetGLCompanyDD(s, 1, "No Companies", mlGLCompanyKey, True)
			
		End Function

		'-----------------------------------------------------------------------------------------------
		Protected Function InvoiceByDD() As String
		'-----------------------------------------------------------------------------------------------
		
			Dim sDD As String
			' The option values match miInvoiceBy; value 0 is blank, and Page_Load rejects 0 when
			' generating invoices.
			sDD = "<option value='0'></option>" & "<option value='1'>Retainer</option>" & "<option value='2'>Client</option>" & "<option value='3'>Client Parent</option>"

			Return u.DDSetSelected(sDD, miInvoiceBy)
		
		End Function
		
	End Class

End Namespace
