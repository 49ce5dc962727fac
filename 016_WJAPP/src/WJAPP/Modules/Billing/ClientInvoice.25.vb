' Emails client invoices in one of three modes chosen by request flags: one message per contact
' sent through sendInvoices, one message per contact built inline with EmailV2, or one message per
' invoice for invoices in status 4. Each mode reads its settings from parms, renders report files
' with RunEmailReport, and writes each item's outcome into a "CurrentStatus" entry on the incoming
' contact or invoice ASObjects. Those same arrays go back to the caller through setResponse. The
' inline mode keeps one database connection open across calls because its #tInvoiceKeys temp table
' lives only on that connection. convertFromXHtml prepares the user's message before any mode
' runs.
#Region "Imports"
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Web
Imports System.Math

#End Region

Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements IValidation


    ''' <summary>
    ''' Builds the response with setResponse, holding the echoed counter plus the invoices and
    ''' contacts arrays with their updated CurrentStatus entries. If a report file comes back empty
    ''' in the first or third mode, it stops at once and returns an error status. If initRequest
    ''' fails, the unchanged response is returned.
    ''' </summary>
    Public Function emailInvoice(ByVal request As ASObject) As ASObject
        'Added ability to include attachments in email
        If initRequest(request, True, False) Then
            ' Used for the CCProcessor and ACHProcessor preference lookups and for every LogEvent
            ' call below.
            Dim theseFunctions As New GALTEVIO.Framework.Functions

            Dim result1 As String = ""
            ' "contacts" drives the two per-contact modes and "invoices" drives the per-invoice
            ' mode. Both are returned to the caller whatever mode runs, so status changes made on
            ' their items reach the client.
            Dim thisContacts As System.Array = parms("contacts")
            Dim invoices As System.Array = parms("invoices")
            ' The counter is not used here; it is echoed back so the caller can match the response
            ' to its request.
            Dim thisCounter As Integer = OverrideBlank(parms("counter"), 0, "")
            Dim fromEmail As String
            Dim emailMessage As String
            Dim subject As String
            Dim bccEmail As String
            Dim sendAsOne As Integer
            Dim onePerContact As Integer
            Dim onePerContactMulti As Integer
            Dim multipleAddresses As Integer
            Dim includeInvoiceAttachments As Integer
            emailMessage = convertFromXHtml(OverrideBlank(parms("emailMessage")))
            ' The "includeComment" flag is held as an Integer and tested as a Boolean. Any nonzero
            ' value makes the per-invoice mode append each invoice's own HeaderComment to the
            ' message.
            sendAsOne = OverrideBlank(parms("includeComment"), 0, "")
            onePerContact = OverrideBlank(parms("onePerContact"), 0, "")
            onePerContactMulti = OverrideBlank(parms("onePerContactMulti"), 0, "")
            multipleAddresses = OverrideBlank(parms("multipleAddresses"), 0, "")
            includeInvoiceAttachments = OverrideBlank(parms("includeInvoiceAttachments"), 0, "")
            fromEmail = OverrideBlank(parms("fromEmail"), "")
            subject = OverrideBlank(parms("emailSubject"), "")
            bccEmail = OverrideBlank(parms("bccEmail"), "")

            ' companyInfo supplies useGLCompanyMessage and useGLCompanyName for the default
            ' subject, and it is passed through unchanged to sendInvoices.
            Dim companyInfo As ASObject = parms("companyInfo")

            Dim isPartiallyAccepted As Boolean

            Dim tempInvoiceHeaderComment As String
            Dim invoiceSender As String
            Dim invoiceSenderEmail As String
            Dim invoiceKey As Long
            Dim erasEmailAddresses As String
            Dim multiTos As String = ""
            Dim footer As String
            Dim invoiceKeys As String
            Dim tosArray() As String
            Dim invoiceKeyList() As String
            Dim multiTo() As String
            Dim invoiceNumber As String
            Dim tos As String
            Dim InvoiceStatus As Int16
            Dim emailPageStatus As Int16

            Dim partCount As Long
            Dim secondNum As Long
            Dim sendSeparate As Boolean
            Dim contactKey As String
            Dim invoiceKeysArray As String()
            Dim companyName As Object
            Dim multiMark As Boolean
            ' When multipleAddresses is 1, every recipient is collected here as a ContactData
            ' instead of being sent at once. The sendInvoices modes then send them in one call
            ' after their loops.
            Dim cdArrayList As New ArrayList()

            ' validateAddress is a member rather than a local. It is True only when the chosen
            ' sender address equals the logged-in user's email.
            If userEmail = fromEmail Then
                validateAddress = True
            Else
                validateAddress = False
            End If

            ' One extraInfo object is reused for every processEmailPage call. Its body, footer and
            ' invoiceKeys entries are overwritten for each recipient, and
            ' includeInvoiceAttachments stays fixed.
            Dim extraInfo As New ASObject()
            extraInfo("includeInvoiceAttachments") = includeInvoiceAttachments

            ' First mode: one report per contact, covering all of that contact's invoices, handed
            ' to sendInvoices.
            If onePerContact = 1 Then

                For Each invoice As ASObject In thisContacts

                    ' Each contact carries comma-separated InvoiceKeys, a primary Email with its
                    ' UserName, and "|"-separated InvoiceEmails. In each InvoiceEmails item, part
                    ' 0 takes the UserName role, part 1 the Email role, and an optional part 2
                    ' holds a numeric flag.
                    invoiceKeys = OverrideBlank(invoice("InvoiceKeys"), "")
                    tos = OverrideNull(invoice("Email"))
                    invoiceSenderEmail = OverrideNull(invoice("UserName"))
                    invoiceNumber = OverrideBlank(invoice("InvoiceNumbers"), "")
                    invoiceSender = ""
                    InvoiceStatus = OverrideNull(invoice("InvoiceStatus"), 0)
                    tosArray = Split(OverrideNull(invoice("InvoiceEmails")), "|")
                    contactKey = OverrideBlank(invoice("ContactKey"), String.Empty)

                    tempInvoiceHeaderComment = emailMessage
                    footer = buildFooter(invoiceSenderEmail, tos, tosArray)

                    ' A contact with no primary Email gets status 5, and its extra InvoiceEmails
                    ' addresses are not processed either.
                    If tos.Length > 0 Then
                        ' The whole comma list goes to RunEmailReport as a single report. An empty
                        ' result marks this contact 2 and returns immediately, but contacts
                        ' already handled have already been sent.
                        result1 = RunEmailReport(request, invoiceKeys)

                        If OverrideBlank(result1, "").Length = 0 Then
                            invoice("CurrentStatus") = 2
                            data("status") = "Error sending email"
                            data.Add("counter", thisCounter)
                            data.Add("invoices", invoices)
                            data.Add("contacts", thisContacts)
                            Return setResponse()
                        End If

                        ' Only the first key becomes invoiceKey; for example "105,106" gives 105.
                        ' A key that is not numeric sets it to 0 through TryParse, and an empty
                        ' list leaves the previous contact's value in place.
                        If invoiceKeys.Length > 0 Then
                            invoiceKeysArray = invoiceKeys.Split(",")
                            If invoiceKeysArray.Length > 0 Then
                                Long.TryParse(invoiceKeysArray(0), invoiceKey)
                            End If
                        End If

                        If multipleAddresses = 1 Then
                            cdArrayList.Add(New ContactData(tos, invoiceSenderEmail, invoice))
                        Else
                            sendInvoices(tos, invoiceSenderEmail, tempInvoiceHeaderComment, subject, invoiceNumber, result1, invoice, invoiceKey, 0, 0,
                                invoiceKeys, fromEmail, companyInfo, contactKey, True, footer, includeInvoiceAttachments, bccEmail, Nothing)

                        End If

                        ' Splitting an empty string still yields one empty element, so testing
                        ' element 0 is how an empty InvoiceEmails is detected.
                        If tosArray(0) <> "" Then
                            For Each erasEmailAddresses In tosArray
                                ' For "Ann:ann@host:1", part 2 is 1, so sendSeparate becomes
                                ' False. Any other value, or a missing third part, leaves it True.
                                ' Part 2 is converted implicitly to Long, so it must be numeric.
                                multiTo = Split(erasEmailAddresses, ":")
                                partCount = multiTo.Length
                                secondNum = 0
                                sendSeparate = True
                                If partCount > 2 Then
                                    secondNum = multiTo(2)
                                End If

                                If secondNum = 1 Then
                                    sendSeparate = False
                                End If

                                If multipleAddresses = 1 Then
                                    cdArrayList.Add(New ContactData(multiTo(1), multiTo(0), invoice))
                                Else
                                    ' Extra addresses get an empty bcc, so the bcc address goes
                                    ' out only with the primary recipient's call.
                                    sendInvoices(multiTo(1), multiTo(0), tempInvoiceHeaderComment, subject, invoiceNumber, result1, invoice, invoiceKey, secondNum, 0,
                                     invoiceKeys, fromEmail, companyInfo, contactKey, sendSeparate, footer, includeInvoiceAttachments, "", Nothing)

                                End If
                            Next
                        End If
                    Else
                        invoice("CurrentStatus") = 5
                    End If
                Next

                ' The batched call runs after the loop. It reuses whatever message, footer,
                ' invoice number, report file, keys and contact key the last contact processed
                ' left behind.
                If multipleAddresses = 1 Then
                    If cdArrayList.Count > 0 Then
                        sendInvoices("", "", tempInvoiceHeaderComment, subject, invoiceNumber, result1, Nothing, invoiceKey, 0, 0,
                               invoiceKeys, fromEmail, companyInfo, contactKey, True, footer, includeInvoiceAttachments, bccEmail, cdArrayList.ToArray)
                    End If
                End If

                ' Called once, with the invoiceKey of the last contact that set one.
                clientInvoiceUpdatedRTN(invoiceKey)

            Else
                ' Loads the owner company's name. Rows(0) expects sptOwnerCompanyGet to return at
                ' least one row, and the name is used only in the default subjects of the inline
                ' mode.
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                Dim ownerComp As DataSet = d.ExecuteDataset("sptOwnerCompanyGet")
                Dim ownerCompanyData As DataTable = ownerComp.Tables(0)
                Dim ownerRow As DataRow = ownerComp.Tables(0).Rows(0)
                companyName = ownerRow("CompanyName")

                ' Second mode: each contact gets an EmailV2 message built here, with one
                ' attachment per invoice key.
                If onePerContactMulti = 1 Then
                    Dim tempSQL As String

                    ' Connection auto-close is turned off so the session-scoped #tInvoiceKeys
                    ' table survives between the commands below. It is turned back on after the
                    ' contact loop.
                    d.AutoCloseConnection = False

                    d.RemoveParameters(False)
                    tempSQL = "CREATE TABLE #tInvoiceKeys (InvoiceKey int NULL)"
                    d.ExecNonQuery(CommandType.Text, tempSQL, True)

                    For Each invoice As ASObject In thisContacts

                        invoiceKeys = OverrideBlank(invoice("InvoiceKeys"), "")
                        tos = OverrideNull(invoice("Email"))
                        invoiceSenderEmail = OverrideNull(invoice("UserName"))
                        invoiceNumber = OverrideBlank(invoice("InvoiceNumbers"), "")
                        invoiceSender = ""
                        InvoiceStatus = OverrideNull(invoice("InvoiceStatus"), 0)
                        tosArray = Split(OverrideNull(invoice("InvoiceEmails")), "|")
                        ' invoiceKeyList(0) selects the invoice whose details decide partial
                        ' acceptance. Every key in the list is rendered and attached separately.
                        invoiceKeyList = Split(invoiceKeys, ",")

                        tempInvoiceHeaderComment = emailMessage
                        footer = buildFooter(invoiceSenderEmail, tos, tosArray)

                        contactKey = OverrideBlank(invoice("ContactKey"), String.Empty)

                        Dim partialAccept As Boolean = False
                        Dim fullAccept As Boolean = False

                        d.RemoveParameters(False)
                        d.AddParameter("@InvoiceKey", invoiceKeyList(0), 0, 0)
                        d.AddParameter("@AllDetails", 1, 0, 0)
                        d.AddParameter("@Platinum", 1, 0, 0)
                        ' When sptInvoiceGetDetail returns nothing, the contact is skipped
                        ' entirely and no CurrentStatus is written for it.
                        Dim dsInvoice As DataSet = d.ExecuteDataset("sptInvoiceGetDetail")
                        If d.Populated Then
                            Dim drInvoice As DataRow = dsInvoice.Tables(0).Rows(0)
                            ' A CCReceipts value of 1 sets partialAccept and an ACHReceipts value
                            ' of 1 sets fullAccept. Each counts only when the matching company
                            ' processor preference is also set.
                            If OverrideBlank(drInvoice("CCReceipts"), 0, "") = 1 Then
                                partialAccept = True
                            End If
                            If OverrideBlank(drInvoice("ACHReceipts"), 0, "") = 1 Then
                                fullAccept = True
                            End If

                            ' Reset for each contact so an earlier contact's acceptance or send
                            ' result cannot carry over.
                            isPartiallyAccepted = False
                            multiMark = False
                            If tos.Length > 0 Then
                                Dim msgDTO As New EmailV2(companyKey, userKey)
                                Dim asData As New ASObject
                                asData("loginUserKey") = contactKey

                                With msgDTO
                                    ' A bcc is added only when it passes ValidateEMail, and then
                                    ' the message is no longer sent individually.
                                    If bccEmail.Length > 0 AndAlso ValidateEMail(bccEmail, "") Then
                                        .addBcc(bccEmail, "")
                                        .sendIndividual = False
                                    End If
                                    .addTo(tos, invoiceSenderEmail)

                                    ' With multipleAddresses set to 1, all extra addresses join
                                    ' this one message as To recipients. Otherwise they are mailed
                                    ' one by one in the block after this one.
                                    If multipleAddresses = 1 Then

                                        If tosArray(0) <> "" Then
                                            .sendIndividual = False
                                            For Each erasEmailAddresses In tosArray
                                                multiTo = Split(erasEmailAddresses, ":")

                                                .addTo(multiTo(1), multiTo(0))
                                            Next
                                        End If
                                    End If


                                    ' This label is used only in the log text for partial
                                    ' failures.
                                    multiTos = invoiceSenderEmail & " (" & tos & ")"

                                    ' An explicit subject wins. Otherwise three localized
                                    ' fragments are joined around the invoice number and a company
                                    ' name. The name is the GL company name when companyInfo asks
                                    ' for it, and the owner company name otherwise.
                                    If subject.Length > 0 Then
                                        .subject = subject
                                    Else 'CR1309 - Client Invoice Email
                                        If companyInfo.Item("useGLCompanyMessage") Then
                                            Dim thisGlCompanyName As String = companyInfo.Item("useGLCompanyName")
                                            .subject = .localizeSubject("|41771|Your invoice |", EmailV2.EmailType.ClientInvoice) & invoiceNumber & .localizeSubject("|41772| from |", EmailV2.EmailType.ClientInvoice) & thisGlCompanyName & .localizeSubject("|42503| is ready|", EmailV2.EmailType.ClientInvoice)
                                        Else
                                            .subject = .localizeSubject("|41771|Your invoice |", EmailV2.EmailType.ClientInvoice) & invoiceNumber & .localizeSubject("|41772| from |", EmailV2.EmailType.ClientInvoice) & companyName & .localizeSubject("|42503| is ready|", EmailV2.EmailType.ClientInvoice)
                                        End If
                                    End If


                                    Dim nonAttachmentList As String = ""

                                    extraInfo("body") = tempInvoiceHeaderComment
                                    extraInfo("footer") = footer
                                    extraInfo("invoiceKeys") = invoiceKeys
                                    extraInfo("companyInfo") = companyInfo

                                    ' VB And/Or do not short-circuit, so both preferences are read
                                    ' every time. For example, CCProcessor 3 with CCReceipts 1 and
                                    ' ACHProcessor 0 gives True, which selects the
                                    ' ClientInvoicePartial page.
                                    isPartiallyAccepted = (OverrideBlank(theseFunctions.GetPreference(companyKey, "CCProcessor"), 0, "") > 0 And
                                                        partialAccept) Or
                                                        (OverrideBlank(theseFunctions.GetPreference(companyKey, "ACHProcessor"), 0, "") > 0 And
                                                        fullAccept)

                                    ' Converts the first key string to Long. The extras block
                                    ' below reuses this value, both for its page and for its
                                    ' status updates.
                                    invoiceKey = invoiceKeyList(0)
                                    If isPartiallyAccepted Then
                                        emailPageStatus = .processEmailPage(EmailV2.EmailType.ClientInvoicePartial, invoiceKey, asData, False, extraInfo)
                                    Else
                                        emailPageStatus = .processEmailPage(EmailV2.EmailType.ClientInvoice, invoiceKey, asData, False, extraInfo)
                                    End If

                                    .setFrom(fromEmail, fromEmail)
                                    .replyTo = fromEmail
                                    ' Stays True only while every key's report produces a file. A
                                    ' single empty result turns it False and sends the contact to
                                    ' the status-8 path.
                                    Dim atLeastOneAttachment As Boolean = True

                                    ' The attachment path starts from the shared CommonFilePath's
                                    ' report_files folder when that setting exists and
                                    ' SaveReportsLocal is 0. Otherwise it starts from the site's
                                    ' mapped report_files folder.
                                    If invoiceKeyList(0) <> "" Then
                                        For Each invoiceKeyIndex In invoiceKeyList
                                            result1 = RunEmailReport(request, invoiceKeyIndex)
                                            If OverrideBlank(result1, "").Length > 0 Then
                                                If Len(GetAppSetting("CommonFilePath")) > 0 Then
                                                    If OverrideBlank(GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
                                                        .addAttachment(EndsWith(EndsWith(GetAppSetting("CommonFilePath"), "\") & "report_files", "\") & result1)
                                                    Else
                                                        .addAttachment(EndsWith(MapPath("report_files"), "\") & result1)
                                                    End If
                                                Else
                                                    .addAttachment(EndsWith(MapPath("report_files"), "\") & result1)
                                                End If
                                            Else
                                                If atLeastOneAttachment Then

                                                    atLeastOneAttachment = False
                                                End If
                                            End If
                                        Next
                                    End If

                                    ' When processEmailPage returns 0, nothing is sent and the
                                    ' contact's status stays unchanged.
                                    If emailPageStatus > 0 Then
                                        multiMark = .sendMail("", "", 0, "", 0, True, True)
                                        If multiMark Then
                                            ' On a full success the contact gets status 200 and
                                            ' the first key is marked emailed. Then one "Email
                                            ' Sent" event is logged per invoice in the key list.
                                            If atLeastOneAttachment Then
                                                invoice("CurrentStatus") = 200
                                                UpdateEmailedFlag(invoiceKey)

                                                d.RemoveParameters(False)
                                                ' Clears the keys left by the previous contact
                                                ' before inserting this contact's keys.
                                                d.ExecNonQuery(CommandType.Text, "DELETE #tInvoiceKeys", True)
                                                Dim keyArray As System.Array = invoiceKeys.Split(",")
                                                For Each keyValue In keyArray
                                                    d.RemoveParameters(False)
                                                    ' Each key is sent as a parameter; a blank entry
                                                    ' becomes 0 and matches no invoice in the join.
                                                    d.AddParameter("@invoiceKey", OverrideBlank(keyValue, 0, ""), 0, 0)
                                                    tempSQL = " INSERT #tInvoiceKeys (InvoiceKey) VALUES (@invoiceKey)"
                                                    d.ExecNonQuery(CommandType.Text, tempSQL, True)
                                                Next

                                                Dim data As New ASObject
                                                ' Joins the temp keys to tInvoice to get each
                                                ' invoice's project and number, ordered by project,
                                                ' for the per-invoice log messages.
                                                tempSQL = "SELECT ProjectKey, ISNULL(InvoiceNumber, '') as InvoiceNumber, #tInvoiceKeys.InvoiceKey"
                                                tempSQL += " FROM tInvoice i (NOLOCK)"
                                                tempSQL += " INNER JOIN #tInvoiceKeys (nolock) ON i.InvoiceKey = #tInvoiceKeys.InvoiceKey"
                                                tempSQL += " GROUP BY ProjectKey, InvoiceNumber, #tInvoiceKeys.InvoiceKey"
                                                tempSQL += " ORDER BY ProjectKey"

                                                Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, tempSQL)

                                                For Each row In dt.Rows
                                                    theseFunctions.LogEvent(userKey, "Client Invoice", row("InvoiceKey"), "Email Sent", OverrideBlank(row("ProjectKey"), 0, ""), "Invoice " & row("InvoiceNumber") & " was emailed by " & userName & " to " & invoiceSenderEmail & " (" & tos & ")", "", "", 0)

                                                Next
                                            Else
                                                ' The message went out but at least one report was
                                                ' missing. This writes a single log entry against
                                                ' the first key.
                                                invoice("CurrentStatus") = 8
                                                theseFunctions.LogEvent(userKey, "Client Invoice", invoiceKey, "Email Sent", OverrideBlank(drInvoice("ProjectKey"), 0, ""), "Invoice " & invoiceNumber.Trim & " was emailed by " & userName & " to " & multiTos & " but there were errors so not all were sent", "", "", 0)
                                            End If
                                        Else
                                            ' The send failed, so status 2 is set and the Emailed
                                            ' and Printed flags of every key are cleared.
                                            invoice("CurrentStatus") = 2
                                            tempSQL = "update tInvoice" & vbCrLf
                                            tempSQL &= "set Emailed = 0, Printed = 0 " & vbCrLf
                                            ' Each key goes through Val and CLng before entering
                                            ' the IN list, so only integers reach the SQL text.
                                            ' For example, "12, 13x" becomes "12,13".
                                            tempSQL &= "where InvoiceKey in (" & String.Join(",", invoiceKeys.Split(","c).Select(Function(keyText) CStr(CLng(Val(keyText))))) & ")"
                                            d.ExecuteASObject(CommandType.Text, tempSQL, "")
                                        End If
                                    End If
                                End With
                            End If

                            ' This block runs even when the contact has no primary Email. When
                            ' multipleAddresses is 1, nothing is built or sent here, yet the
                            ' status and logging steps still run once per extra address, using
                            ' multiMark from the primary send.
                            If tosArray(0) <> "" Then
                                Dim isSendIndividual As Boolean

                                ' One message object is reused for every extra address, and
                                ' clearAll resets it for each one. isSendIndividual is set only
                                ' once, so after one missing report every later extra for this
                                ' contact takes the status-8 path.
                                Dim multiMsgDTO As New EmailV2(companyKey, userKey)
                                isSendIndividual = True

                                For Each erasEmailAddresses In tosArray
                                    With multiMsgDTO

                                        If multipleAddresses <> 1 Then
                                            .clearAll(False)

                                            If subject.Length > 0 Then
                                                .subject = subject
                                            Else
                                                If companyInfo.Item("useGLCompanyMessage") Then
                                                    Dim thisGlCompanyName As String = companyInfo.Item("useGLCompanyName")
                                                    .subject = .localizeSubject("|41771|Your invoice |", EmailV2.EmailType.ClientInvoice) & invoiceNumber & .localizeSubject("|41772| from |", EmailV2.EmailType.ClientInvoice) & thisGlCompanyName & .localizeSubject("|42503| is ready|", EmailV2.EmailType.ClientInvoice)
                                                Else
                                                    .subject = .localizeSubject("|41771|Your invoice |", EmailV2.EmailType.ClientInvoice) & invoiceNumber & .localizeSubject("|41772| from |", EmailV2.EmailType.ClientInvoice) & companyName & .localizeSubject("|42503| is ready|", EmailV2.EmailType.ClientInvoice)
                                                End If
                                            End If

                                            multiTo = Split(erasEmailAddresses, ":")

                                            partCount = multiTo.Length
                                            secondNum = 0

                                            If partCount > 2 Then
                                                secondNum = multiTo(2)
                                            End If

                                            ' The flag's meaning differs from the first mode. Here
                                            ' only 0, or a missing flag, means a separate send
                                            ' with attachments. For example, "B:b@host:2" counts
                                            ' as separate in the first mode but not here.
                                            sendSeparate = False
                                            If secondNum = 0 Then
                                                sendSeparate = True
                                            End If

                                            extraInfo("body") = tempInvoiceHeaderComment
                                            extraInfo("footer") = footer
                                            extraInfo("invoiceKeys") = invoiceKeys

                                            ' The partial-acceptance page is used only for a
                                            ' separate send to a contact that qualified above.
                                            If isPartiallyAccepted And sendSeparate Then
                                                Dim asData As New ASObject
                                                asData("loginUserKey") = contactKey
                                                emailPageStatus = .processEmailPage(EmailV2.EmailType.ClientInvoicePartial, invoiceKey, asData, False, extraInfo)
                                            Else
                                                emailPageStatus = .processEmailPage(EmailV2.EmailType.ClientInvoice, invoiceKey, Nothing, False, extraInfo)
                                            End If

                                            .setFrom(fromEmail, fromEmail)
                                            .replyTo = fromEmail

                                            .addTo(multiTo(1), multiTo(0))

                                            multiTos = multiTo(0) & " (" & multiTo(1) & ")"

                                            ' Reports are still generated for every key, but they
                                            ' are attached, or counted as missing, only when
                                            ' sendSeparate is True.
                                            If invoiceKeyList(0) <> "" Then
                                                For Each invoiceKeyIndex In invoiceKeyList
                                                    result1 = RunEmailReport(request, invoiceKeyIndex)
                                                    If sendSeparate Then
                                                        If OverrideBlank(result1, "").Length > 0 Then
                                                            If Len(GetAppSetting("CommonFilePath")) > 0 Then
                                                                If OverrideBlank(GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
                                                                    .addAttachment(EndsWith(EndsWith(GetAppSetting("CommonFilePath"), "\") & "report_files", "\") & result1)
                                                                Else
                                                                    .addAttachment(EndsWith(MapPath("report_files"), "\") & result1)
                                                                End If
                                                            Else
                                                                .addAttachment(EndsWith(MapPath("report_files"), "\") & result1)
                                                            End If
                                                        Else
                                                            If isSendIndividual Then
                                                                isSendIndividual = False
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If

                                        If multipleAddresses <> 1 Then
                                            multiMark = .sendMail("", "", 0, "", 0, True, True)
                                        End If
                                        If multiMark Then
                                            If isSendIndividual Then
                                                invoice("CurrentStatus") = 200
                                                UpdateEmailedFlag(invoiceKey)

                                                ' Unlike the primary path, this looks up each key's
                                                ' project and number with its own query rather than
                                                ' through the temp table.
                                                For Each invoiceKeyIndex In invoiceKeyList
                                                    d.RemoveParameters(False)
                                                    d.AddParameter("invoiceKey", invoiceKeyIndex, 0, 0)
                                                    tempSQL = "Select projectKey, invoiceNumber from tInvoice(nolock) where InvoiceKey = @invoiceKey"
                                                    Dim dataInvoice As DataRow = d.ExecuteDataRow(CommandType.Text, tempSQL)
                                                    theseFunctions.LogEvent(userKey, "Client Invoice", Int(invoiceKeyIndex), "Email Sent", OverrideBlank(dataInvoice("projectKey"), 0, ""), "Invoice " & dataInvoice("invoiceNumber") & " was emailed by " & userName & " to " & multiTos, "", "", 0)
                                                Next
                                            Else
                                                invoice("CurrentStatus") = 8
                                                theseFunctions.LogEvent(userKey, "Client Invoice", invoiceKey, "Email Sent", OverrideBlank(drInvoice("ProjectKey"), 0, ""), "Invoice " & invoiceNumber.Trim & " was emailed by " & userName & " to " & multiTos & " but there were errors so not all were sent", "", "", 0)
                                            End If

                                        Else
                                            invoice("CurrentStatus") = 2
                                            tempSQL = "update tInvoice" & vbCrLf
                                            tempSQL &= "set Emailed = 0, Printed = 0 " & vbCrLf
                                            tempSQL &= "where InvoiceKey in (" & String.Join(",", invoiceKeys.Split(","c).Select(Function(keyText) CStr(CLng(Val(keyText))))) & ")"
                                            d.ExecuteASObject(CommandType.Text, tempSQL, "")
                                        End If
                                    End With

                                Next
                            End If
                        End If

                    Next
                    ' Restores auto-close so the connection is released after the next command.
                    d.AutoCloseConnection = True


                Else
                    ' Third mode: one message per invoice. separateFlag is declared outside the
                    ' loop, so its last value reaches the batched call after it.
                    Dim separateFlag As Integer = 0

                    For Each invoice As ASObject In invoices
                        ' CLng throws on a blank or non-numeric InvoiceKey, which ends the
                        ' request.
                        invoiceKey = CLng(OverrideBlank(invoice("InvoiceKey"), ""))
                        tos = OverrideNull(invoice("Email"))
                        invoiceSenderEmail = OverrideNull(invoice("UserName"))
                        invoiceNumber = OverrideBlank(invoice("InvoiceNumber"), "")
                        Dim headerComment As String = OverrideBlank(invoice("HeaderComment"), "")
                        InvoiceStatus = OverrideNull(invoice("InvoiceStatus"), 0)
                        tosArray = Split(OverrideNull(invoice("InvoiceEmails")), "|")
                        contactKey = OverrideBlank(invoice("ContactKey"), String.Empty)

                        ' Only invoices with status 4 are emailed. Every other invoice gets
                        ' CurrentStatus 7.
                        If InvoiceStatus = 4 Then
                            tempInvoiceHeaderComment = emailMessage
                            ' With includeComment on, a message of "Hello " and a HeaderComment of
                            ' "Net 30" produce "Hello Net 30".
                            If sendAsOne Then
                                tempInvoiceHeaderComment = tempInvoiceHeaderComment & headerComment
                            End If
                            footer = buildFooter(invoiceSenderEmail, tos, tosArray)

                            If tos.Length > 0 Then
                                ' Renders a report for this single invoice. An empty file name
                                ' aborts the whole request exactly as in the first mode.
                                result1 = RunEmailReport(request, CStr(invoiceKey))
                                If OverrideBlank(result1, "").Length = 0 Then
                                    invoice("CurrentStatus") = 2
                                    data("status") = "Error sending email"
                                    data.Add("counter", thisCounter)
                                    data.Add("invoices", invoices)
                                    data.Add("contacts", thisContacts)
                                    Return setResponse()
                                End If

                                If multipleAddresses = 1 Then
                                    cdArrayList.Add(New ContactData(tos, invoiceSenderEmail, invoice))
                                Else
                                    ' An empty key list is passed here, while invoiceKey carries
                                    ' the single invoice.
                                    sendInvoices(tos, invoiceSenderEmail, tempInvoiceHeaderComment, subject, invoiceNumber, result1, invoice, invoiceKey, 0, 0,
                                        "", fromEmail, companyInfo, contactKey, True, footer, includeInvoiceAttachments, bccEmail, Nothing)
                                End If

                                If tosArray(0) <> "" Then
                                    For Each erasEmailAddresses In tosArray

                                        multiTo = Split(erasEmailAddresses, ":")
                                        Dim addressPartCount As Integer = multiTo.Length
                                        Dim separateSend As Boolean = True
                                        separateFlag = 0
                                        If addressPartCount > 2 Then
                                            ' CInt converts the optional third address part. It is
                                            ' 0 when the part is absent, and a value of 1 turns
                                            ' off separate sending for that address.
                                            separateFlag = CInt(multiTo(2))
                                        End If

                                        If separateFlag = 1 Then
                                            separateSend = False
                                        End If

                                        If multipleAddresses = 1 Then
                                            cdArrayList.Add(New ContactData(multiTo(1), multiTo(0), invoice))
                                        Else
                                            sendInvoices(multiTo(1), multiTo(0), tempInvoiceHeaderComment, subject, invoiceNumber, result1, invoice, invoiceKey,
                                                        separateFlag, 0, "", fromEmail, companyInfo, contactKey, separateSend, footer, includeInvoiceAttachments, "", Nothing)
                                        End If
                                    Next
                                End If
                            Else
                                invoice("CurrentStatus") = 5
                            End If
                        Else
                            invoice("CurrentStatus") = 7
                        End If
                    Next
                    ' The batched call reuses the last invoice's message, number, report file, key
                    ' and contact, plus the last address's separateFlag.
                    If multipleAddresses = 1 Then
                        If cdArrayList.Count > 0 Then
                            sendInvoices("", "", tempInvoiceHeaderComment, subject, invoiceNumber, result1, Nothing, invoiceKey, separateFlag, 0,
                          "", fromEmail, companyInfo, contactKey, True, footer, includeInvoiceAttachments, bccEmail, cdArrayList.ToArray)
                        End If
                    End If
                    clientInvoiceUpdatedRTN(invoiceKey)
                End If
            End If

            ' The counter and both arrays are added here for the success path. The early-error
            ' returns add the same three keys before their own setResponse.
            data.Add("counter", thisCounter)
            data.Add("invoices", invoices)
            data.Add("contacts", thisContacts)
            Return setResponse()
        End If

        ' Reached only when initRequest rejects the request.
        Return response
    End Function

    ' The email message comes as XHTML; the invoice text it is joined to and mailed with is HTML, so
    ' self-closed tags lose their slash and &apos; (unknown to HTML 4) becomes a quote.
    Private Function convertFromXHtml(ByVal xhtml As String) As String
        ' For example, "<br />" becomes "<br>", and "it&apos;s" becomes "it's".
        Return Regex.Replace(xhtml, "\s*/>", ">").Replace("&apos;", "'")
    End Function
End Class
End Namespace
