' Serves the mobile expense report page, where Page_Load checks the request, loads the session,
' reads the envelope key and then dispatches on methodName. The view, approve and
' expenseReportView methods only fill the page-level DataSet through setData. That DataSet is what
' renderDetail and loadData read, so setData has to run first. getData builds the envelope with
' its edit and approve flags, plus its receipt and attachment tables. The other actions pass
' request parameters to the expense report, attachment or file browser modules and finish with
' sendResponse.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.Utilities.Utils
Imports GALTEVIO.Framework.Utilities.Strings
Imports com.TheSilentGroup.Fluorine
Imports System.Web.HttpContext
Imports System.Data.SqlClient
Imports GALTEVIO.Modules.FileBrowser
Imports GALTEVIO.Framework.FolderType
Imports GALTEVIO.Framework.Converters

Public Class expenseReports
	Inherits GALTEVIO.Framework.MobilePage

    ''' <summary>
    ''' Envelope key, set from the ExpenseEnvelopeKey parameter on every request before dispatch,
    ''' with 0 as the fallback argument.
    ''' </summary>
    Protected key As Long
    Protected listID As String = "ExpenseReport"
    ''' <summary>
    ''' Filled by setData in the order envelope, receipts, attachments; later readers depend on
    ''' those positions.
    ''' </summary>
    Dim ds As DataSet

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not initRequest(True) Then Exit Sub
        loadSession()

        ' Read before the Select so that setData, which uses this field, sees the key of the
        ' current request.
        key = u.OverrideBlank(parms("ExpenseEnvelopeKey"), 0, "")
        Select Case methodName
            Case "view"
                setData()
            Case "approve"
                setData()
            Case "expenseReportView"
                setData()
            Case "getData"
                ' Passes False, so loadReport returns the serialized response and it is written
                ' here rather than through sendResponse.
                Response.Write(loadReport(False))
            Case "save"
                save()
            Case "delete"
                delete()
            Case "changeStatus"
                changeStatus()
            Case "getAttachmentFolder"
                getAttachmentFolder()
            Case "upload"
                upload()
            Case "deleteAttachment"
                deleteAttachment()
            Case "deleteReceiptItem"
                deleteReceiptItem()
        End Select
    End Sub 'Page_Load

    ''' <summary>
    ''' Builds the initial filter list for listID "ExpenseReport" and the current user, and returns
    ''' it serialized.
    ''' </summary>
    Protected Function getSetup() As String
        Dim rf As New WJMobile.Common.reportFilter()
        Dim oSetup As ASObject = rf.getInitList(userKey, listID)
        Return SerializeASObject(oSetup)
    End Function 'getSetup

    Function loadReport(Optional ByVal sendJSON As Boolean = False) As String
        Dim envelopeKey As Long = u.OverrideBlank(parms("ExpenseEnvelopeKey"), 0, "")
        Dim o As New GALTEVIO.Modules.ExpenseReport.ExpenseReport

        ' Parameters are cleared once and only the envelope key is added, so the envelope, receipt
        ' and attachment procedures below all run with that same single parameter.
        de.RemoveParameters(False)
        de.AddParameter("@ExpenseEnvelopeKey", envelopeKey, 0, 0)
        dr = de.ExecuteDataRow("sptExpenseEnvelopeGet")
        Dim oEnvelope As ASObject = getASObjectFromDataRow(dr)
        oEnvelope("AllowEdit") = 0

        ' AllowEdit becomes 1 only when three tests all pass: the user owns the envelope or holds
        ' billingeditanyone; the status is 1 or 3, or the user holds accteditanytime; and Billed,
        ' WIPPost, BillingDetail and DetailPaid are all zero. For example, an owner viewing a
        ' status 2 envelope without accteditanytime gets 0.
        If dr("UserKey") = userKey Or sec.Right("billingeditanyone") Then
            If (dr("Status") = 1 Or dr("Status") = 3) Or sec.Right("accteditanytime") Then
                If u.OverrideNull(dr("Billed")) = 0 And _
                    u.OverrideNull(dr("WIPPost")) = 0 And _
                    u.OverrideNull(dr("BillingDetail")) = 0 And _
                    u.OverrideNull(dr("DetailPaid")) = 0 Then
                    oEnvelope("AllowEdit") = 1  ' can't edit after billing, receipt
                End If
            End If
        End If

        ' Applied after the ownership checks, so an unregistered user ends with AllowEdit 0 even
        ' when every test above passed.
        If u.OverrideNull(oEnvelope("RegisteredUser"), 0) = 0 Then oEnvelope("AllowEdit") = 0 ' unregistered users can approve expenses, but not edit.

        ' Approval is decided separately from editing: the current user must be the approver or
        ' the backup approver, so one user can hold either flag without the other.
        If u.OverrideNull(dr("ExpenseApprover"), 0) = userKey Or u.OverrideNull(dr("BackupExpenseApprover"), 0) = userKey Then
            oEnvelope("AllowApprove") = 1
        Else
            oEnvelope("AllowApprove") = 0
        End If

        oEnvelope("StatusName") = f.StatusName(dr("Status"))
        data("expenseEnvelope") = oEnvelope

        Dim dt As DataTable = de.ExecuteDataTable("sptExpenseReceiptsGet")
        addTable(dt, "receipts", "", True)

        Dim dt2 As DataTable = de.ExecuteDataTable("sptExpenseReportLoadAttachments")
        addTable(dt2, "attachments", "", True)

        ' With True the response goes out through sendResponse and the caller receives an empty
        ' string.
        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If
    End Function

    Private Sub setData()
        Dim mgr As New GALTEVIO.Modules.ExpenseReport.ExpenseReport
        Dim dt As New DataTable
        Dim ret As ASObject

        ' A fresh DataSet on every call, so tables from an earlier load are never mixed in.
        ds = New DataSet

        ro.clearParams()
        ro.addParam("ExpenseEnvelopeKey", key)

        ret = mgr.getData(ro)

        dt = DirectCast(ret("data")("tExpenseEnvelope"), DataTable)
        dt.TableName = "tExpenseEnvelope"
        ' Copies are added because a DataTable can belong to only one DataSet, and adding one that
        ' already has an owner throws.
        If Not dt Is Nothing Then ds.Tables.Add(dt.Copy)

        dt = DirectCast(ret("data")("tExpenseReceipt"), DataTable)
        If Not dt Is Nothing Then
            dt.TableName = "tExpenseReceipt"
            ds.Tables.Add(dt.Copy)
        End If
        dt = DirectCast(ret("data")("attachments"), DataTable)
        If Not dt Is Nothing Then
            dt.TableName = "attachments"
            ds.Tables.Add(dt.Copy)
        End If

        ' Exposes the first envelope row to the page; with no envelope row, Rows(0) throws.
        row = ds.Tables(0).Rows(0)
    End Sub

    ''' <summary>
    ''' Builds one list item per receipt from the second table in ds, which is the receipt table
    ''' only when setData also added the envelope table first.
    ''' </summary>
    Protected Function renderDetail() As String
        Dim html As String = ""
        Dim dt As DataTable

        dt = ds.Tables(1)

        ' The loop declares its own local row, so the page-level row set by setData is not
        ' changed.
        For Each row As DataRow In dt.Rows
            ' Text columns are HTML-encoded before being placed in markup. The date and the
            ' quantity, unit cost and net amounts are formatted with the session culture, using
            ' two decimals for the numbers.
            html = html & "<li class=""item white gradient""><h4 class='bold'>" & u.ToLocalDate(row("ExpenseDate"), s.Culture) & "</h4>" & _
                          "<h4>" & Server.HtmlEncode(row("ProjectNumber").ToString()) & "-" & Server.HtmlEncode(row("ProjectName").ToString()) & "</h4>" & _
                          "<h4>" & Server.HtmlEncode(row("TaskID").ToString()) & "-" & Server.HtmlEncode(row("TaskName").ToString()) & "</h4>" & _
                          "<h4>" & Server.HtmlEncode(row("ItemID").ToString()) & "-" & Server.HtmlEncode(row("ItemName").ToString()) & "</h4>" & _
                          "<h4>" & Server.HtmlEncode(row("Description").ToString()) & "</h4><hr />" & _
                          "<div class='sidelabel'>Quantity<span>" & u.FormatNumber(row("ActualQty"), s.Culture, 2) & "</span></div>" & _
                          "<div class='sidelabel'>Unit Cost<span>" & u.FormatCurrency(row("ActualUnitCost"), s.Culture, 2) & "</span></div>" & _
                          "<div class='sidelabel'>Net<span>" & u.FormatCurrency(row("BillableCost"), s.Culture, 2) & "</span></div>" & _
                          "</li>"
        Next

        Return html
    End Function

	Protected Function loadData() As String
        ' Serializes the envelope table, passing ExpenseEnvelopeKey and EnvelopeNumber as a
        ' pipe-separated column list.
        Return SerializeDataTable(ds.Tables(0), "ExpenseEnvelopeKey|EnvelopeNumber")
	End Function 'loadData

    Private Sub upload()
        Dim s As IO.Stream = Request.InputStream()
        Dim encode As System.Text.Encoding = Request.ContentEncoding()
        Dim sr As New System.IO.StreamReader(s, encode)
        Dim jsonString As String = sr.ReadToEnd()
        Dim serializer As New WJsonSerializer()

        Dim jsonData = serializer.DeserializeObject(jsonString)
        Dim tb = Request.TotalBytes
        Dim l As Integer = Request.InputStream.Length
        Dim content(l) As Byte
        System.IO.File.WriteAllBytes("c:\inetpub\wwwroot\log\test.jpg", content)
    End Sub

    Private Sub save()
        Dim mgr As New GALTEVIO.Modules.ExpenseReport.ExpenseReport
        Dim lines As New ArrayList

        ' When EndTime is earlier than StartTime, only the error is sent and the module update is
        ' never called.
        If u.OverrideBlank(parms("EndTime"), 0, "") < u.OverrideBlank(parms("StartTime"), 0, "") Then
            appendError("Start time cannot be less than end time", "", 0, "")
            sendResponse()
        Else
            ' The lines parameter is wrapped in a one-item list and read back as lines(0), so the
            ' same object goes to gridData.
            lines.Add(parms("lines"))

            ro.addParam("Comments", parms("Comments"))
            ro.addParam("DeleteKeys", parms("DeleteKeys"))
            ro.addParam("VendorKey", parms("VendorKey"))

            'for the VAT implementation we add two new columns to the invoice and receipt table.
            'Now SalesTax2Key field will be populated.
            ro.addParam("SalesTax2Key", parms("SalesTax2Key"))
            ro.addParam("SalesTax1Amount", parms("SalesTax1Amount"))

            'SalesTaxKey will contain the key of the first SalesTax (TAX1). Existing column should be used for processing
            ro.addParam("SalesTaxKey", parms("SalesTaxKey"))
            'EnvelopeNumber will be generated value, so for update it should be returned from UI and passed as a parameter
            ro.addParam("EnvelopeNumber", parms("EnvelopeNumber"))
            ro.addParam("SalesTaxAmount", parms("SalesTaxAmount"))
            ro.addParam("SalesTax2Amount", parms("SalesTax2Amount"))


            ro.addParam("ExpenseEnvelopeKey", parms("ExpenseEnvelopeKey"))
            ro.addParam("UserKey", userKey)
            ro.addParam("gridData", lines(0))

            ' The update result replaces oResponse as a whole, so sendResponse returns what the
            ' module produced.
            oResponse = mgr.update(ro)

            sendResponse()
        End If
    End Sub '_save

    Private Sub getAttachmentFolder()
        Dim opts As WebDAVServerOptions = f.GetWebDAVServerOptions(s.CompanyKey, 0)
        Dim serverURL As String
        Dim authString As String = ""
        Dim fileBrowserType As String = ""
        Dim forceAuth As Boolean = False
        Dim param As String = "formSubmit()"
        Dim p As String = ""
        Dim folderID As String = ""
        Dim folderType As String = "ExpenseReceipt"
        ' The attachment folder is keyed by receipt, not by envelope, and the key is converted to
        ' Long from the expenseReceiptKey parameter.
        Dim folderKey As Long = parms("expenseReceiptKey")
        Dim folderRelativePath As String
        Dim filepath = ""
        Dim bucket As String = ""
        Dim accessKey As String = ""
        Dim secretKey As String = ""
        Dim amzn As AmazonWebDAV


        ' The Amazon branch below uses amzn, so it relies on isAmazon being true whenever the
        ' server type is Amazon.
        If opts.isAmazon Then
            amzn = New AmazonWebDAV(s.UserKey, s.CompanyKey, Server, opts, Nothing)
        End If

        folderRelativePath = WebDAV.getAttachmentFolder(folderType, folderKey)

        Select Case opts.type
            Case WebDAV.ServerType.OnDemand, WebDAV.ServerType.SharePoint
                serverURL = u.EndsWith(opts.serverURL, "/") & _
           "attachments/" & folderRelativePath & "?a=" & _
           s.authentication & "&us=true"
                p = folderRelativePath
            ' On-premise folders are resolved through the file browser using the
            ' attachments-prefixed path. p is then set back to the relative path.
            Case WebDAV.ServerType.OnPremise
                param = ""
                p = "attachments/" & folderRelativePath
                Dim ro As New RemoteObjectRequest(s.CompanyKey, s.UserKey)
                Dim oBrowser As New GALTEVIO.Modules.FileBrowser()
                ro.clearParams()
                ro.addParam("webDAVServerOptions", opts.optionsString)
                ro.addParam("path", p)
                Dim ret As ASObject = oBrowser.getFolder(ro)
                folderID = u.OverrideBlank(ret("folderID"))
                p = folderRelativePath
            Case WebDAV.ServerType.Amazon
                serverURL = "https://" & amzn.URL & "/" & amzn.bucketName
                key = "attachments/" & folderRelativePath
                p = folderRelativePath
        End Select

        oResponse("URL") = serverURL
        oResponse("serverType") = opts.type
        ' filePosition is echoed unchanged so the client can tell which file slot this answer
        ' belongs to.
        oResponse("filePosition") = parms("filePosition")
        sendResponse()
    End Sub

    ''' <summary>
    ''' Deletes one attachment by its key; ro is cleared first so that no parameters from earlier
    ''' calls reach the module.
    ''' </summary>
    Protected Sub deleteAttachment()
        Dim att As New GALTEVIO.Modules.DA.Attachments

        ro.clearParams()
        ro.addParam("AttachmentKey", parms("AttachmentKey"))
        att.deleteAttachment(ro)
        sendResponse()
    End Sub

    Protected Sub delete()
        Dim expense As New GALTEVIO.Modules.ExpenseReport.ExpenseReport

        expense.delete(parms("ExpenseEnvelopeKey"))
        sendResponse()
    End Sub

    Protected Sub deleteReceiptItem()
        Dim expense As New GALTEVIO.Modules.ExpenseReport.ExpenseReport

        expense.deleteReceiptItem(parms("ExpenseReceiptKey"))
        sendResponse()
    End Sub

    Protected Sub changeStatus()
        Dim mgr As New GALTEVIO.Modules.ExpenseReport.ExpenseReport
        ' Key, number and comments come from the nested header object rather than from top-level
        ' parameters.
        Dim envelopeKey As Long = parms("header")("ExpenseEnvelopeKey")
        Dim envelopeNumber As Long = parms("header")("EnvelopeNumber")

        ro.clearParams()
        ro.addParam("ExpenseEnvelopeKey", envelopeKey)
        ro.addParam("EnvelopeNumber", envelopeNumber)
        ro.addParam("ApprovalComments", parms("header")("ApprovalComments"))
        ro.addParam("UserKey", userKey)

        ' Approve, reject, submit, unapprove and createvendorinvoice pass the whole request
        ' object. setaspaid and setasunpaid take only the key and number. Any other status changes
        ' nothing, but a response is still sent.
        Select Case parms("status")
            Case "approve"
                mgr.approve(ro)
            Case "reject"
                mgr.reject(ro)
            Case "submit"
                mgr.submitForApproval(ro)
            Case "unapprove"
                mgr.unapprove(ro)
            Case "setaspaid"
                mgr.setPaid(envelopeKey, envelopeNumber)
            Case "createvendorinvoice"
                mgr.createInvoice(ro)
            Case "setasunpaid"
                mgr.setUnpaid(envelopeKey, envelopeNumber)
        End Select
        sendResponse()
    End Sub
End Class
