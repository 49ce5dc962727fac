' Sends one invoice email and records the outcome. The method builds the recipients, the subject
' and a body produced by the email page processor, then sets the sender and the report attachment
' before sending. On success it marks the invoice or each listed contact with status 200, flags
' the invoice as emailed and logs an event for every invoice and recipient, using a temp table of
' invoice keys. On failure it sets status 2 and can reset the Emailed and Printed flags. The
' shared db connection is kept open during both outcomes so the temp table lasts across commands,
' and auto-close is restored at the end.
Imports System.Web
Imports System.Web.UI.WebControls
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.InEBank
Imports AuthorizeNet
Imports System.IO
Imports ChilkatDotNet45
Imports WJAPP.Modules.Membership


Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation
    
#Region " Methods"

#Region "Build Email"
    ''' <summary>
    ''' selectinvoiceKey drives the detail lookup, the email page and the emailed flag, while
    ''' invoiceKeys is a comma-separated list used for the request body, logging and the failure
    ''' reset. When multipleAddressList is given, its contacts replace sToEmail and sContactName as
    ''' recipients and receive the status updates.
    ''' </summary>
    Private Sub sendInvoices(ByVal sToEmail As String, ByVal sContactName As String, ByVal sBody As String, ByVal emailSubject As String, ByVal sInvoiceNumber As String, ByVal fileName As String, ByVal selectedInvoice As ASObject, ByVal selectinvoiceKey As Long, ByVal ExcludeAttachments As Long, onePerContact As Long, ByVal invoiceKeys As String, ByVal fromEmail As String, ByVal companyInfo As ASObject, Optional ByVal contactKey As String = "", Optional ByVal ccReceiptEmailOK As Boolean = True, Optional ByVal sFooter As String = "", Optional includeInvoiceAttachments As Integer = 0, Optional ByVal bccEmail As String = "", Optional ByVal multipleAddressList As Array = Nothing)
      ' An empty list falls back to the selected key, so the later split yields exactly one key.
      If invoiceKeys = "" Then
          invoiceKeys = selectinvoiceKey
      End If

      db.RemoveParameters()
      db.AddParameter("@CompanyKey", companyKey)
      Dim sqlCommand As String

      ' Only the first row is read, and its CompanyName feeds the default subject, so an empty
      ' result throws here before any email is built.
      Dim ds As DataSet = db.ExecuteDataset("sptOwnerCompanyGet")
      Dim dt As DataTable = ds.Tables(0)
      Dim row As DataRow = ds.Tables(0).Rows(0)
      Dim ownerCompanyName = row.Item("CompanyName")


      Dim email As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
      With email
        'Set order of addresses if blind copy has been used
        If bccEmail.Length > 0 Then
            If y_.ValidateEMail(bccEmail, "") Then
                .addBcc(bccEmail, "")
                .sendIndividual = False
            End If
        End If
        Dim emailSent As Long
        ' Each contact is added as a To address on the same message, and sendIndividual is turned
        ' off, as it is when a bcc is added.
        If Not multipleAddressList Is Nothing Then
            .sendIndividual = False
            For Each contact As ContactData In multipleAddressList
                .addTo(contact.toEmail, contact.contactName)
            Next
        Else
            .addTo(sToEmail, sContactName)
        End If

        ' A non-empty subject is used as given. Otherwise three localized pieces wrap the invoice
        ' number and a company name, e.g. number INV-7 gives "Your invoice INV-7 from <name> is
        ' ready".
        If emailSubject.Length > 0 Then
            .subject = emailSubject
        Else
            ' When this flag is set, the name comes from companyInfo instead of the owner company
            ' row.
            If companyInfo("useGLCompanyMessage") Then
                Dim useGLCompanyName As String = companyInfo("useGLCompanyName")
                .subject = .localizeSubject("|41771|Your invoice |", GALTEVIO.Framework.EmailV2.EmailType.InvoiceAuthorizeEmail) & sInvoiceNumber & .localizeSubject("|41772| from |", GALTEVIO.Framework.EmailV2.EmailType.InvoiceAuthorizeEmail) & useGLCompanyName & .localizeSubject("|42503| is ready|", GALTEVIO.Framework.EmailV2.EmailType.InvoiceAuthorizeEmail)
            Else
                .subject = .localizeSubject("|41771|Your invoice |", GALTEVIO.Framework.EmailV2.EmailType.InvoiceAuthorizeEmail) & sInvoiceNumber & .localizeSubject("|41772| from |", GALTEVIO.Framework.EmailV2.EmailType.InvoiceAuthorizeEmail) & ownerCompanyName & .localizeSubject("|42503| is ready|", GALTEVIO.Framework.EmailV2.EmailType.InvoiceAuthorizeEmail)
            End If
        End If

        'determine if receipt should be included.
        Dim CCReceipts As Boolean = False
        Dim ACHReceipts As Boolean = False
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", selectinvoiceKey)
        db.AddParameter("@AllDetails", 1)
        db.AddParameter("@Platinum", 1)
        ' The detail is fetched only for the selected invoice, and its first row supplies the card
        ' and ACH receipt flags for the whole email.
        Dim dsinvoice As DataSet = db.ExecuteDataset("sptInvoiceGetDetail")
        Dim row3 As DataRow = dsinvoice.Tables(0).Rows(0)

        If y_.OverrideBlank(row3.Item("CCReceipts"), 0, "") = 1 Then CCReceipts = True
        If y_.OverrideBlank(row3.Item("ACHReceipts"), 0, "") = 1 Then ACHReceipts = True
        Dim ProjectNumber As String = ""

        ' The body, footer, company info and all invoice keys go to processEmailPage, which
        ' returns the count that gates sending.
        Dim requestData As New ASObject()
        requestData("body") = sBody
        requestData("footer") = sFooter
        requestData("companyInfo") = companyInfo
        requestData("invoiceKeys") = invoiceKeys
        requestData("includeInvoiceAttachments") = includeInvoiceAttachments
        Dim requestUserData As New ASObject()
        requestUserData("loginUserKey") = contactKey

        ' The receipt template is chosen when a processor preference is above zero, its matching
        ' receipt flag is set and ccReceiptEmailOK is true, and that flag gates ACH as well as
        ' card. Example: CCProcessor 3, CCReceipts 1 and ccReceiptEmailOK True pick
        ' ReceiptProcessor, while ccReceiptEmailOK False falls back to InvoiceAuthorizeEmail.
        If (y_.OverrideBlank(f.GetPreference(companyKey, "CCProcessor"), 0, "") > 0 And CCReceipts And ccReceiptEmailOK) Or (y_.OverrideBlank(f.GetPreference(companyKey, "ACHProcessor"), 0, "") > 0 And ACHReceipts And ccReceiptEmailOK) Then
          emailSent = .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.ReceiptProcessor, selectinvoiceKey, requestUserData, False, requestData)
        Else
          emailSent = .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.InvoiceAuthorizeEmail, selectinvoiceKey, requestUserData, False, requestData)
        End If

        'Set email from override if it is there
        If fromEmail.Length > 0 Then
            ' The override address serves as the sender address, the display name and the reply-to
            ' address.
            .setFrom(fromEmail, fromEmail)
            .replyTo = fromEmail
        Else
            .from = userEmail
            .fromName = userName
        End If

        'check to see if there is a path for files other than the web app. If yes, then use that. If no, then user the ODF files from the web app.
        If ExcludeAttachments = 0 Then
            'Add the attachment
            If Len(y_.GetAppSetting("CommonFilePath")) > 0 Then
              ' A CommonFilePath plus SaveReportsLocal 0 reads the file from report_files under
              ' that shared path. Any other setting uses the application's own report_files
              ' folder.
              If y_.OverrideBlank(y_.GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
                  .addAttachment(y_.EndsWith((y_.EndsWith(y_.GetAppSetting("CommonFilePath"), "\")) & "report_files", "\") & fileName)
              Else
                  .addAttachment(y_.EndsWith(y_.MapPath("report_files"), "\") & fileName)
              End If
            Else
                .addAttachment(y_.EndsWith(y_.MapPath("report_files"), "\") & fileName)
            End If
        End If

        'Send the email
        If emailSent > 0 Then

            ' When emailSent is zero, nothing is sent, no status is set and AutoCloseConnection is
            ' never changed.
            If .sendMail("", "", 0, "", 0, True, True) Then
                If Not multipleAddressList Is Nothing Then
                    For Each contact As ContactData In multipleAddressList
                        contact.contact("CurrentStatus") = 200
                    Next
                Else
                    selectedInvoice("CurrentStatus") = 200
                End If
                data("status") = "Invoice sent"
                UpdateEmailedFlag(selectinvoiceKey)

                ' The temp table is session-scoped, so the connection must stay open across the
                ' create, the inserts and the select that follow.
                db.AutoCloseConnection = False
                db.RemoveParameters()

                Dim arrInvoiceKeys As Array = invoiceKeys.Split(",")
                sqlCommand = "CREATE TABLE #tInvoiceKeys (InvoiceKey int NULL)"
                db.ExecNonQuery( _
                    CommandType.Text, _
                    sqlCommand, True)

                ' Each split piece is inserted as its own parameterized row.
                For Each keyInvoiceKey In arrInvoiceKeys
                    db.RemoveParameters()
                    db.AddParameter("@invoiceKey", y_.OverrideBlank(keyInvoiceKey, 0, ""))
                    sqlCommand = " INSERT #tInvoiceKeys (InvoiceKey) VALUES (@invoiceKey)"
                    db.ExecNonQuery( _
                        CommandType.Text, _
                        sqlCommand, True)
                Next

                Dim projects As New ASObject()
                ' Grouping on project, number and key collapses repeated keys, so a key listed
                ' twice in invoiceKeys yields one row and one log entry.
                sqlCommand = "select ProjectKey,ISNULL(InvoiceNumber, '') AS InvoiceNumber, #tInvoiceKeys.InvoiceKey"
                sqlCommand += " from tInvoice i (NOLOCK)"
                sqlCommand += " INNER JOIN #tInvoiceKeys (nolock) ON i.InvoiceKey = #tInvoiceKeys.InvoiceKey"
                sqlCommand += " group by ProjectKey, InvoiceNumber, #tInvoiceKeys.InvoiceKey "
                sqlCommand += " order by ProjectKey"
                Dim ds2 As DataTable = db.ExecuteDataTable(CommandType.Text, sqlCommand)

                ' Builds ProjectKey to joined invoice numbers, e.g. invoices A1 and A2 in one
                ' project become "A1,A2".
                For Each dr In ds2.Rows
                    If projects.ContainsKey(dr("ProjectKey")) Then
                        projects(dr("ProjectKey")) = projects(dr("ProjectKey")) & "," & dr("InvoiceNumber")
                    Else
                        projects.Add(dr("ProjectKey"), dr("InvoiceNumber"))
                    End If
                Next

                'If a client list was used then log all projects that were emailed to
                For Each dr In ds2.Rows
                    If Not multipleAddressList Is Nothing Then

                        For Each contact As ContactData In multipleAddressList
                            f.LogEvent(userKey, "Client Invoice", CLng(dr("InvoiceKey")), "Email Sent", y_.OverrideBlank(dr("ProjectKey"), 0, ""), "Invoice " & dr("InvoiceNumber") & " was emailed by " & userName & " to " & contact.contactName & " (" & contact.toEmail & ")", "", "", 0)
                        Next
                    Else
                        f.LogEvent(userKey, "Client Invoice", CLng(dr("InvoiceKey")), "Email Sent", y_.OverrideBlank(dr("ProjectKey"), 0, ""), "Invoice " & dr("InvoiceNumber") & " was emailed by " & userName & " to " & sContactName & " (" & sToEmail & ")", "", "", 0)
                    End If
                Next
            Else
                ' A failed send marks the targets with status 2 instead of 200.
                If Not multipleAddressList Is Nothing Then
                    For Each contact As ContactData In multipleAddressList
                        contact.contact("CurrentStatus") = 2
                    Next
                Else
                    selectedInvoice("CurrentStatus") = 2
                End If

                ' Unemail invoices if onePerContact and emailing fails
                If onePerContact = 1 Then
                    ' Each piece is parsed as a Long and rebuilt, so only numeric keys reach the
                    ' IN list, e.g. "12, x,15" becomes "12,15". If no piece parses, no update
                    ' runs.
                    Dim safeInvoiceKeys As New List(Of String)
                    For Each keyPart As String In invoiceKeys.Split(","c)
                        Dim keyValue As Long
                        If Long.TryParse(keyPart.Trim(), keyValue) Then safeInvoiceKeys.Add(keyValue.ToString())
                    Next
                    If safeInvoiceKeys.Count > 0 Then
                        sqlCommand = "update tInvoice" & vbCrLf
                        sqlCommand += "set Emailed = 0, Printed = 0 " & vbCrLf
                        sqlCommand += "where InvoiceKey in (" & String.Join(",", safeInvoiceKeys) & ")"
                        db.ExecuteASObject(CommandType.Text, sqlCommand, "")
                    End If
                End If

            End If

            ' Auto-close is restored after either the success or the failure branch.
            db.AutoCloseConnection = True
        End If
      End With
    End Sub
#End Region

#End Region

#Region " Properties "

#End Region

End Class

End Namespace
