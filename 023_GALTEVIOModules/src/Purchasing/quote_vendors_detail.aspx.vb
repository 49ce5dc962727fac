' Edits one vendor reply on a quote and lists all replies for that quote in a grid. Page_Load
' reads the quote and reply keys from the query string and loads the quote's number and status. On
' a first request it fills or clears the form; on a postback ReadForm rebuilds state from the
' posted fields and the command name picks the action. Insert and Update both run ValidateForm,
' which also resolves the vendor ID to a key, then reload the row through GetData. The quote
' status kept in miQuoteStatus decides which tab actions and buttons render, and the keys are
' written to hidden fields so the next postback can restore them.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework.eMail
Imports WJRpt.cReportExecMD

Namespace Purchasing
    Public Class quote_vendors_detail
        Inherits ReportPage

        Dim msSort As String = ""
        ''' <summary>
        ''' Bound near the end of Page_Load to every reply on the current quote, with the row for
        ''' mlQuoteReplyKey marked as selected.
        ''' </summary>
        Protected WithEvents PageList As GALTEVIO.Framework.Controls.DataGrid

        ''' <summary>
        ''' Set from the query string first, then overwritten by the posted hidden field on
        ''' postback, so both sources must agree for a request to stay on one quote.
        ''' </summary>
        Protected mlQuoteKey As Long
        Protected mlQuoteNumber As Long
        ''' <summary>
        ''' Status of the parent quote, not of the reply: 1, 2 and 3 each give a different action
        ''' menu. UpdateStatus also sets it in memory, so the menu built later in the same request
        ''' matches the new status.
        ''' </summary>
        Protected miQuoteStatus As Integer

        ''' <summary>
        ''' Zero means no reply is selected, so the first request opens in add mode; Insert sets it
        ''' from the identity output.
        ''' </summary>
        Protected mlQuoteReplyKey As Long
        Protected mlQuoteReplyNumber As Long
        ''' <summary>
        ''' Filled by f.ValidVendor from msVendorID, where zero means no match, or by GetData from
        ''' the stored row.
        ''' </summary>
        Protected mlVendorKey As Long
        Protected msVendorID As String
        Protected mlContactKey As Long
        ''' <summary>
        ''' Status of this reply row, separate from miQuoteStatus; ClearForm starts it at 1.
        ''' </summary>
        Protected miStatus As Integer
        Protected msSpecialComments As String
        ''' <summary>
        ''' Read only from the posted PrintVendorKey field, which Page_Load always writes back
        ''' blank, so it holds a value only when the client fills it before submitting.
        ''' </summary>
        Protected mlPrintVendorKey As Long
        ''' <summary>
        ''' Only GetData sets this; ReadForm does not restore it on postback.
        ''' </summary>
        Protected msEmail As String

        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As System.Object

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub


        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            InitPage("quote_edit", "")
            SetFocus("VendorID")
            ' Put user code to initialize the page here
            mlQuoteReplyKey = u.OverrideBlank(QS("QuoteReplyKey", False), 0L, "")
            mlQuoteKey = u.OverrideBlank(QS("QuoteKey", False), 0L, "")
            mlPrintVendorKey = u.OverrideBlank(Request.Form("PrintVendorKey"), 0L, "")
            ' Runs before ReadForm, so it looks up the quote from the query-string key, and it
            ' must run before the tabs are built because miQuoteStatus chooses the actions.
            GetQuoteInfo()

            ' The listing link points back to this same page with the same keys, so Cancel and a
            ' successful Delete reload this page.
            msListingPage = u.BuildLink("quote_vendors_detail.aspx", "QuoteKey=" & mlQuoteKey & "&QuoteReplyKey=" & mlQuoteReplyKey, False)
            If Not IsPostBack Then
                ' On the first request a zero reply key starts a blank add form; any other key
                ' loads that reply.
                If mlQuoteReplyKey = 0 Then
                    Call ClearForm()
                    mbAddMode = True
                Else
                    Call GetData()
                    mbAddMode = False
                End If
            Else
                'Refill all variables with the data from the form
                Call ReadForm()
                'Now determine what to do

                Select Case msCommandButton
                    ' mbAddMode comes from the AddMode hidden field restored in ReadForm, which
                    ' picks Insert or Update.
                    Case "Save"
                        If mbAddMode Then
                            Call Insert()
                        Else
                            Call Update()
                        End If
                        ' ErrorCount includes validation errors and the messages Insert or Update
                        ' add for a -1 return, so a failed save keeps the form on screen.
                        If u.ErrorCount = 0 Then
                            'If we just saved (and had no errors)  we should cancel out rather than sit in 'edit' mode
                            Call Cancel()
                        End If
                    Case "New"
                        Call ClearForm()
                        mbAddMode = True
                    Case "Cancel"
                        Call Cancel()
                    Case "Delete"
                        Call Delete()
                    ' Only resolves the vendor key so ContactDD can list that vendor's contacts;
                    ' nothing is saved. ReadForm does not restore mlVendorKey, so this lookup is
                    ' what supplies it on this postback. An empty ID skips the lookup entirely.
                    Case "ChangeVendor"
                        If msVendorID.Length > 0 Then
                            mlVendorKey = f.ValidVendor(s.CompanyKey, msVendorID, 1, -1)
                            If mlVendorKey = 0 Then
                                Call u.ErrorAdd("Please enter a Valid Vendor")
                                AddScript("vendor", "VendorLookup();")
                            End If
                        End If
                    ' Saves the reply first, then moves the quote to status 2 and mails every
                    ' vendor on the reply list. It leaves for the replies page only if neither the
                    ' save nor any email added an error.
                    Case "SendQuote"
                        If mbAddMode Then
                            Call Insert()
                        Else
                            Call Update()
                        End If
                        If u.ErrorCount = 0 Then
                            Call UpdateStatus(2)
                            Call SendEmail()
                            If u.ErrorCount = 0 Then
                                Response.Redirect(u.BuildLink("quote_replies.aspx", "QuoteKey=" & mlQuoteKey, False))
                            End If
                        End If
                    ' Saves the reply if one is loaded, returns the quote to status 1 and mails
                    ' every listed vendor a recall notice.
                    Case "Recall"
                        If Not mbAddMode Then
                            Call Update()
                        End If
                        Call UpdateStatus(1)
                        Call SendRecallEmail()
                    ' Close moves the quote to status 3; Reopen, below, moves it back to 1.
                    Case "Close"
                        If Not mbAddMode Then
                            Call Update()
                        End If
                        Call UpdateStatus(3)
                    Case "Reopen"
                        If Not mbAddMode Then
                            Call Update()
                        End If
                        Call UpdateStatus(1)
                    ' Each print case passes CompanyKey and QuoteKey to the report;
                    ' PrintVendorQuote also adds VendorKey from mlPrintVendorKey.
                    Case "Print"
                        Call AddParam("CompanyKey", s.CompanyKey)
                        Call AddParam("QuoteKey", mlQuoteKey)
                        Call RunReport("rptQuote")
                    Case "PrintReplies"
                        Call AddParam("CompanyKey", s.CompanyKey)
                        Call AddParam("QuoteKey", mlQuoteKey)
                        Call RunReport("rptQuoteReply")
                    Case "PrintVendorQuote"
                        Call AddParam("CompanyKey", s.CompanyKey)
                        Call AddParam("QuoteKey", mlQuoteKey)
                        Call AddParam("VendorKey", mlPrintVendorKey)
                        Call RunReport("rptQuote")
                End Select
            End If
            ' Built after the command runs, so a status changed this request already shows. For
            ' example, after Close miQuoteStatus is 3, so Reopen and Print Replies appear instead
            ' of Recall.
            With ctlFormTabs
                .Theme = mlTheme
                .CCSection = GALTEVIO.Framework.Controls.CCSection.Purchasing
                .AddCrumb("Edit Quote: " & mlQuoteNumber, "")
                .AddTab("Quote Info", u.BuildLink("quote_detail.aspx", "QuoteKey=" & mlQuoteKey, False), 80, False)
                .AddTab("Line Items", u.BuildLink("quote_lineitems_detail.aspx", "QuoteKey=" & mlQuoteKey, False), 80, False)
                .AddSelectedTab("Vendors", 80)
                .AddAction("Print Quote", "Submit('Print');", "#")
                ' A status outside 1 to 3, including the 0 left when the quote is not found, adds
                ' no status action, leaving only Print Quote.
                Select Case miQuoteStatus
                    Case 1
                        .AddAction("Send for Quote", "Submit('SendQuote');", "#")

                    Case 2
                        .AddAction("Recall", "Submit('Recall');", "#")
                        .AddAction("Close", "Submit('Close');", "#")
                        .AddAction("Print Replies", "Submit('PrintReplies');", "#")
                    Case 3
                        .AddAction("Reopen", "Submit('Reopen');", "#")
                        .AddAction("Print Replies", "Submit('PrintReplies');", "#")
                End Select
            End With
            With ctlFormButtons
                ' Standard buttons are added only while the quote is in status 1; in any other
                ' status none are added here.
                If miQuoteStatus = 1 Then
                    Call .AddStandardButtons(mbAddMode, False)
                End If
                .StatusMsg = msStatus
            End With

            ' Uses mlQuoteKey as it stands after ReadForm or GetData, and the selected row follows
            ' mlQuoteReplyKey as updated by Insert or ClearForm.
            d.RemoveParameters(False)
            d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
            PageList.s = s
            PageList.Theme = mlTheme
            PageList.SelectedField = "QuoteReplyKey"
            PageList.SelectedValue = mlQuoteReplyKey
            PageList.DataSource = d.ExecuteDataView("sptQuoteReplyGetList")
            PageList.DataBind()
            mlRecordCount = PageList.RecordCount

            AddSecondButton()

            'Now save the form variables into hidden fields to persist
            AddField("AddMode", mbAddMode)
            ' ReadForm reads back AddMode, QuoteReplyKey, QuoteKey and QuoteReplyNumber from these
            ' fields on the next postback.
            AddField("QuoteReplyKey", mlQuoteReplyKey)
            AddField("QuoteKey", mlQuoteKey)
            AddField("QuoteReplyNumber", mlQuoteReplyNumber)
            AddField("VendorKey", mlVendorKey)
            ' Written blank each time, so a vendor chosen for one print is not carried into a
            ' later postback.
            AddField("PrintVendorKey", "")

        End Sub

        ''' <summary>
        ''' Resets the reply fields for a new entry while keeping the current quote key, and starts
        ''' the reply status at 1.
        ''' </summary>
        Private Sub ClearForm()
            mlQuoteReplyKey = 0
            mlQuoteKey = mlQuoteKey
            mlVendorKey = 0
            msVendorID = ""
            mlContactKey = 0
            miStatus = 1 'Active
            msSpecialComments = Nothing
        End Sub

        ''' <summary>
        ''' Rebuilds page state from the posted form; blank fields become 0, an empty string or
        ''' False through OverrideBlank. The vendor key and email address are not among the fields
        ''' it reads.
        ''' </summary>
        Private Sub ReadForm()
            GetButton("Save", "CommandButton")

            mlQuoteReplyKey = u.OverrideBlank(Request.Form("QuoteReplyKey"), 0L, "")
            mlQuoteKey = u.OverrideBlank(Request.Form("QuoteKey"), 0L, "")
            mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
            mlQuoteReplyNumber = u.OverrideBlank(Request.Form("QuoteReplyNumber"), 0L, "")
            msVendorID = u.OverrideBlank(Request.Form("VendorID"), "")
            mlContactKey = u.OverrideBlank(Request.Form("ContactKey"), 0L, "")
            miStatus = u.OverrideBlank(Request.Form("Status"), 0L, "")
            msSpecialComments = u.OverrideBlank(Request.Form("SpecialComments"), "")

        End Sub

        ''' <summary>
        ''' An empty vendor ID records two errors: the required message and the invalid vendor
        ''' message. The result depends on the request's total ErrorCount, so an error added earlier
        ''' in the same request also makes validation fail.
        ''' </summary>
        Private Function ValidateForm() As Boolean

            Call u.Required(msVendorID, "A vendor is required")
            mlVendorKey = f.ValidVendor(s.CompanyKey, msVendorID, 1, -1)
            If mlVendorKey = 0 Then
                Call u.ErrorAdd("Please enter a Valid Vendor")
            End If

            If u.ErrorCount > 0 Then
                ValidateForm = False
            Else
                ValidateForm = True
            End If
        End Function

        ''' <summary>
        ''' Redirects to this same page with the current keys, so it is the last step in any branch
        ''' that calls it.
        ''' </summary>
        Private Sub Cancel()
            Response.Redirect(msListingPage)
        End Sub

        ''' <summary>
        ''' Loads the reply by mlQuoteReplyKey. When no row comes back, the form is cleared and the
        ''' data layer's errors are copied into msErrors for display.
        ''' </summary>
        Private Sub GetData()
            d.RemoveParameters(False)
            d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, mlQuoteReplyKey, 0, 0)
            row = d.ExecuteDataRow("sptQuoteReplyGet")
            If d.Populated Then
                mlQuoteReplyKey = u.OverrideNull(row("QuoteReplyKey"), 0L)
                mlQuoteKey = u.OverrideNull(row("QuoteKey"), 0L)
                mlQuoteReplyNumber = u.OverrideNull(row("QuoteReplyNumber"), 0L)
                msVendorID = u.OverrideNull(row("VendorID"), "")
                mlVendorKey = u.OverrideNull(row("VendorKey"), 0L)
                mlContactKey = u.OverrideNull(row("ContactKey"), 0L)
                miStatus = u.OverrideNull(row("Status"), 0L)
                msSpecialComments = u.OverrideNull(row("SpecialComments"), "")
                msEmail = u.OverrideNull(row("Email"), "")
            Else
                Call ClearForm()
                msErrors = d.ErrorsHTML()
            End If

        End Sub

        ''' <summary>
        ''' Only runs after ValidateForm, which also sets mlVendorKey. A return of -1 adds an error;
        ''' other negative returns add none but still skip the reload. On success GetData re-reads
        ''' the row so the fields show stored values.
        ''' </summary>
        Private Sub Update()

            If ValidateForm() Then


                d.RemoveParameters(False)
                d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, u.DBValue(mlQuoteReplyKey), 0, 0)
                d.AddParameter("@QuoteKey", SqlDbType.Int, 16, u.DBValue(mlQuoteKey), 0, 0)
                d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(mlVendorKey), 0, 0)
                d.AddParameter("@ContactKey", SqlDbType.Int, 16, u.DBValue(mlContactKey), 0, 0)
                d.AddParameter("@Status", SqlDbType.SmallInt, 16, u.DBValue(miStatus), 0, 0)
                d.AddParameter("@SpecialComments", SqlDbType.VarChar, 4000, u.DBValue(msSpecialComments), 0, 0)

                d.ExecNonQuery("sptQuoteReplyUpdate")

                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        Call u.ErrorAdd("This value could not be updated")
                    End If
                Else
                    'successful update, so reGet the data to make sure the field values are right
                    mbAddMode = False
                    msStatus = "(Updated)"
                    Call GetData()
                End If
            End If
        End Sub


        Private Sub Insert()

            If ValidateForm() Then

                d.RemoveParameters(False)
                d.AddParameter("@QuoteKey", SqlDbType.Int, 16, u.DBValue(mlQuoteKey), 0, 0)
                d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(mlVendorKey), 0, 0)
                d.AddParameter("@ContactKey", SqlDbType.Int, 16, u.DBValue(mlContactKey), 0, 0)
                d.AddParameter("@Status", SqlDbType.SmallInt, 16, u.DBValue(miStatus), 0, 0)
                d.AddParameter("@SpecialComments", SqlDbType.VarChar, 4000, u.DBValue(msSpecialComments), 0, 0)

                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptQuoteReplyInsert")

                ' When the data layer itself reports errors, none of the branches below run, so
                ' mbAddMode and the key stay as they were.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            Call u.ErrorAdd("This value could not be added")
                        End If
                        mbAddMode = True
                    Else
                        'row added, populate the form
                        mlQuoteReplyKey = d.GetIdentity("@oIdentity")
                        mbAddMode = False
                        msStatus = "(Added)"
                        Call GetData()
                    End If
                End If
            End If
        End Sub


        ''' <summary>
        ''' Deletes without validation. Success redirects back to the page with the same keys; a -1
        ''' return adds an error and keeps the form.
        ''' </summary>
        Private Sub Delete()
            d.RemoveParameters(False)
            d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, mlQuoteReplyKey, 0, 0)
            d.ExecNonQuery("sptQuoteReplyDelete")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        Call u.ErrorAdd("This value could not be deleted")
                    End If
                    mbAddMode = False
                Else
                    Response.Redirect(msListingPage)
                End If
            End If
        End Sub

        ''' <summary>
        ''' If the quote is not found, the number and status keep their defaults of 0, so the crumb
        ''' shows 0 and no status actions or standard buttons appear.
        ''' </summary>
        Private Sub GetQuoteInfo()
            d.RemoveParameters(False)
            d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
            row = d.ExecuteDataRow("sptQuoteGet")
            If d.Populated Then
                mlQuoteNumber = u.OverrideNull(row("QuoteNumber"), 0L)
                miQuoteStatus = u.OverrideNull(row("Status"), 0L)
            End If
        End Sub
        ''' <summary>
        ''' Sets miQuoteStatus before the database call so the action menu built later reflects the
        ''' new status; the stored procedure's return is not checked.
        ''' </summary>
        Private Sub UpdateStatus(ByVal NewStatus As Long)
            miQuoteStatus = NewStatus
            d.RemoveParameters(False)
            d.AddParameter("@QuoteKey", SqlDbType.Int, 16, mlQuoteKey, 0, 0)
            d.AddParameter("@NewStatus", SqlDbType.Int, 16, NewStatus, 0, 0)
            d.ExecNonQuery("sptQuoteUpdateStatus")
        End Sub

        'Return true if the email was able to be sent
        Private Function SendEmail() As Boolean
            ' Sends one mail per reply row and reuses a single SMTP object, clearing Recipients
            ' each time so each message goes only to that row's address. The body is fetched from
            ' email_quote.aspx with Action=1 and the row's keys. It returns True only if at least
            ' one mail went out and the request has no errors, so an empty reply list yields
            ' False.
            Dim oSmtp As New GALTEVIO.Framework.SMTP(s, Nothing)
            Dim dv As System.Data.DataView
            Dim dr As DataRowView
            Dim bRet As Boolean = False
            d.RemoveParameters(False)
            d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
            dv = d.ExecuteDataView("sptQuoteReplyGetList")

            For Each dr In dv

                With oSmtp
                    If .GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_quote.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=1&QuoteKey=" & mlQuoteKey & "&QuoteReplyKey=" & dr("QuoteReplyKey") & "&VendorKey=" & dr("VendorKey") & "&ContactKey=" & dr("ContactKey"), False), False, True) Then
                        .Subject = "A quote has been requested"
                        .Recipients.Clear()
                        .AddTo(u.OverrideNull(dr("Email")), "")
                        ' Sends from the signed-in user's address when one exists, otherwise from
                        ' the system address.
                        If s.UserEmail.Length > 0 Then
                            .From = s.UserEmail
                        Else
                            .From = s.SystemEmail("Quotes@vendorapp.example")
                        End If
                        Call .SendMail("", "", 0L)
                        bRet = True
                    Else
                        Call u.ErrorAdd("There was an error sending the email notification")
                    End If
                End With

            Next
            If u.ErrorCount > 0 Then
                Return False
            Else
                Return bRet
            End If
        End Function
        ''' <summary>
        ''' Same loop as SendEmail but fetches the body with Action=2, uses a recall subject and
        ''' returns nothing; a failed body fetch only adds an error.
        ''' </summary>
        Private Sub SendRecallEmail()
            Dim oSmtp As New GALTEVIO.Framework.SMTP(s, Nothing)
            Dim dv As System.Data.DataView
            Dim dr As DataRowView
            d.RemoveParameters(False)
            d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
            dv = d.ExecuteDataView("sptQuoteReplyGetList")

            For Each dr In dv

                With oSmtp
                    If .GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_quote.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&QuoteKey=" & mlQuoteKey & "&QuoteReplyKey=" & dr("QuoteReplyKey") & "&VendorKey=" & dr("VendorKey") & "&ContactKey=" & dr("ContactKey"), False), False, True) Then
                        .Subject = "This Quote has been recalled"
                        .Recipients.Clear()
                        .AddTo(u.OverrideNull(dr("Email")), "")
                        If s.UserEmail.Length > 0 Then
                            .From = s.UserEmail
                        Else
                            .From = s.SystemEmail("Quotes@vendorapp.example")
                        End If
                        Call .SendMail("", "", 0L)
                    Else
                        Call u.ErrorAdd("There was an error sending the email notification")
                    End If
                End With

            Next
        End Sub

        Protected Function ContactDD() As String

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlVendorKey, 0, 0)
            d.AddParameter("@UserKey", mlContactKey, 0, 0)
            ContactDD = u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spUserGetForCompany"), "UserNameEmail", "UserKey", "", ""), mlContactKey)

        End Function

        ''' <summary>
        ''' Builds a Print link that calls the client function PrintQuote with the row's vendor key,
        ''' so VendorKey 42 gives javascript:PrintQuote(42);. A Nothing row returns Nothing.
        ''' </summary>
        Protected Function FormatPrint(ByVal row As System.Data.DataRowView) As String
            If Not IsNothing(row) Then
                FormatPrint = "<a href=""javascript:PrintQuote(" & u.OverrideNull(row("VendorKey")) & ");"">Print</a>"
            End If
        End Function

    End Class
End Namespace
