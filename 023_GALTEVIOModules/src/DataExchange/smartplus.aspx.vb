' Receives an XML packet posted in the form field xml, checks the client version on its root
' element, and dispatches on the root's Type attribute to a login, order, invoice or project
' rollup handler. Page_Load restores escaped characters, parses the packet and prepares the shared
' response document. Each handler appends its result or error elements to that document and writes
' it to the response stream before returning. The order handlers and the non-bottom-line invoice
' path send the first child element's fields as a header call, then each child of its Lines node
' as a detail call, inside one transaction that ends in a commit or a rollback. Negative return
' values from those calls become numbered error messages in the reply.
Imports GALTEVIO.Framework
Imports GALTEVIO.Components
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Xml.XPath
Imports System.Diagnostics
Imports com.TheSilentGroup.Fluorine


Namespace DataExchange
	Partial Class smartplus
		Inherits GALTEVIO.Framework.Page


#Region "Class Level Variables"
    ' Response data is stored in these objects and saved at the end of every method.  The XML looks like this:
    ' <Response><Error>Message</Error></Response>
    ' Errors is a guaranteed node.
    Private xResponseDoc As New XmlDocument
    ''' <summary>
    ''' Points at the root Response element of xResponseDoc, so handlers can append children without
    ''' looking it up. UpdateBCInvoices also counts this element's children to decide between commit
    ''' and rollback.
    ''' </summary>
    Private xResponse As XmlElement
    ''' <summary>
    ''' Set by Login from the validateLogin result, or by the Update handlers from the request's
    ''' UserKey attribute. ProccessBCBottomLineInvoice reads it without setting it, so it relies on
    ''' UpdateBCInvoices having filled it first.
    ''' </summary>
    Private mlUserKey As Long
    ''' <summary>
    ''' Set by Login from the user row, or by the Update handlers from the request's CompanyKey
    ''' attribute. Like mlUserKey, it carries a value from UpdateBCInvoices into
    ''' ProccessBCBottomLineInvoice.
    ''' </summary>
    Private mlCompanyKey As Long
    Private ds As DataSet
    Private sSQL As String
    Private designerPlaceholderDeclaration As System.Object

#End Region

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs on Init and calls InitializeComponent, whose body is empty, so the page does no setup
    ''' of its own before Page_Load.
    ''' </summary>
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Entry point for every request. Only POST requests are parsed. A packet that fails to parse,
    ''' a client version that fails the check, or an unknown Type each end the request before any
    ''' handler runs. The first two still write a response in one case (the version error) and not
    ''' in the other (the parse failure).
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Every incoming pushback will create an xTran object which will eventually be deliverd back to the 
        ' Vortex device. 
        Dim xTran As New XmlDocument
        ' With no resolver, LoadXml will not fetch external resources such as DTDs or entities
        ' that the packet refers to. Parsing then depends only on the posted text.
        xTran.XmlResolver = Nothing
        ' Only POST is handled. Any other request type leaves the response body empty, because
        ' nothing below writes to it.
        If Request.RequestType = "POST" Then
            Dim v As XmlElement
            Dim cv As String ' SmartPlus client version
            Dim cvd As String ' SmartPlus client version display
            ' The whole request, its payload and its attributes arrive as one string in the form
            ' field named xml.
            Dim sPacket As String = Request.Form("xml")  ' xml string up entailing the request and supporting data.
            Dim iV As Integer

            ' Each |hex| marker is replaced by the matching XML entity before parsing, so the
            ' character ends up as escaped text rather than markup. For example, A|26|B becomes
            ' A&amp;B, which the parser reads back as A&B. The five replacements do not overlap,
            ' so their order does not matter.
            sPacket = sPacket.Replace("|26|", "&amp;")
            sPacket = sPacket.Replace("|3C|", "&lt;")
            sPacket = sPacket.Replace("|3E|", "&gt;")
            sPacket = sPacket.Replace("|22|", "&quot;")
            sPacket = sPacket.Replace("|27|", "&apos;")
            Try
                ' If LoadXml throws, xTran stays an empty document. Its OuterXml is then an empty
                ' string, so the length test below skips all processing and no response is
                ' written.
                xTran.LoadXml(sPacket)
            Catch ex As Exception
                Dim sPost As String = ex.Message
            End Try

            ' Create the XML response object which will contain any status infomation including errors to
            ' cause a transaction to fail.  In the event of an error during an atomic update, the device will
            ' be told to re-try the same update.
            xResponseDoc.LoadXml("<Response></Response>")
            xResponse = xResponseDoc.DocumentElement ' This is a shortcut reference to the actual Response node

            ' The system does not exit with False if the XMl is incomplete or has other issues.  The 
            ' system does not perform a web service validation.  However, this is not necessary because
            ' we do end up looking for speicifc nodes below, and if they are not found, Nothing will be 
            ' returned.  A straight-forward approach is used whereby we pick up all the information we need, 
            ' then test the values we purported to receive.

            ' Incoming XML have two required nodes but more than one of the same node is possible.
            ' <Session></Session> - This node contains the incoming xml to be posted
            ' <Description>xml string</Description> - This is the description that will appear in the Nexus record
            If xTran.OuterXml.Length > 0 Then ' If the incoming transaction XML is not valid, just exit silently
                ' The root element carries the ClientVersion, ClientVersionDisplay and Type
                ' attributes. The payload itself sits under this element and is read by the
                ' handlers.
                v = xTran.DocumentElement
                ' A missing or blank ClientVersion becomes "0". That value is numeric and below
                ' the threshold, so a client that sends no version is rejected with error 70.
                cv = OverrideBlank(XMLGetAttrValue(v, "ClientVersion"), "0")
                cvd = OverrideBlank(XMLGetAttrValue(v, "ClientVersionDisplay"), "not specified")

                ' The version gate: a numeric value below 130 and any non-numeric value both get
                ' error 70. The response is saved and the method exits before dispatch. For
                ' example, "129" is rejected and "130" passes. cvd is used only to show the
                ' client's own version text in the message.
                If IsNumeric(cv) Then
                    iV = Convert.ToInt32(cv)
                    If iV < 130 Then
                        XMLAppendChild(xResponseDoc, xResponse, "Error", "70 - The version of the SmartPlus Link you are using is no longer compatible with Evrebex." + _
                        System.Environment.NewLine + "Please update your SmartPlus Link software by downloading the current version " + System.Environment.NewLine + "from: https://support.vendor.example/hc/en-us/articles/360022786092-System-Setup-Media.  The minimum SmartPlus Link version required " + _
                        System.Environment.NewLine + "is 1.3.0.  Your version is " + cvd + ".", False)
                        ' Exit Sub right after the save keeps the dispatch below from running and
                        ' from writing the response a second time.
                        xResponseDoc.Save(Response.OutputStream)
                        Exit Sub
                    End If
                Else
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "70 - The version of the SmartPlus Link you are using is no longer compatible with Evrebex." + _
                    System.Environment.NewLine + "Please update your SmartPlus Link software by downloading the current version " + System.Environment.NewLine + "from:  https://support.vendor.example/hc/en-us/articles/360022786092-System-Setup-Media.  The minimum SmartPlus Link version required " + _
                    System.Environment.NewLine + "is 1.3.0.  Your version is " + cvd + ".", False)
                    xResponseDoc.Save(Response.OutputStream)
                    Exit Sub
                End If

                ' A Type value that matches no case runs no handler. Nothing is saved, so the
                ' client receives an empty body rather than a Response document.
                Select Case v.Attributes("Type").Value
                    Case "Login"
                        Me.Login(v)
                    Case "UpdateBCOrders"
                        Me.UpdateBCOrders(v)
                    Case "UpdateBCInvoices"
                        Me.UpdateBCInvoices(v)
                    Case "UpdatePrintOrders"
                        Me.UpdatePrintOrders(v)
                    Case "ProjectRollup"
                        Me.ProjectRollup(v)
                End Select

            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks the user ID and decrypted password with validateLogin. On success it returns the user
    ''' key and the company key as child elements of Response. It sets mlUserKey and mlCompanyKey
    ''' only for this request, and the reply is the only output.
    ''' </summary>
    Private Sub Login(ByVal xRequest As XmlElement)

        Dim sUserID As String = XMLGetNodeValue(xRequest, "UserID", Nothing)
        ' The password arrives encrypted in the Password node and is passed through Decrypt before
        ' validation. The user ID is used as sent.
        Dim sPassword As String = Decrypt(XMLGetNodeValue(xRequest, "Password", Nothing), True, False)
        Dim aResults As ASObject
        Dim xNode As XmlNode

        aResults = f.validateLogin(sUserID, sPassword, About.getVersion(), "")
        ' A nonzero ErrorCode adds a single element named Errors and no key elements, so the reply
        ' holds only the failure text.
        If aResults("ErrorCode") <> 0 Then
            XMLAppendChild(xResponseDoc, xResponse, "Errors", "The system could not log in with the specified User ID and Password", False)
        Else
            mlUserKey = aResults("UserKey")
            ''get the users company key.
            row = f.GetUserRow(mlUserKey)
            ' The company key comes from the user row's OwnerCompanyKey, with CompanyKey given to
            ' OverrideNull as the alternative value.
            mlCompanyKey = OverrideNull(row("OwnerCompanyKey"), row("CompanyKey"))

            ' These two values match the CompanyKey and UserKey attributes that the Update
            ' handlers read from later requests.
            XMLAppendChild(xResponseDoc, xResponse, "UserKey", mlUserKey, False)
            XMLAppendChild(xResponseDoc, xResponse, "CompanyKey", mlCompanyKey, False)
        End If

        xResponseDoc.Save(Response.OutputStream)
    End Sub
    ''' <summary>
    ''' Returns the text of the named child of xNode after DBSafe. With AddQuotes it also wraps that
    ''' text in single quotes for use as a SQL literal. Every call in this page passes False, so
    ''' callers receive the bare text and most wrap it in DBValue themselves.
    ''' </summary>
    Private Function dbNode(ByVal xNode As XmlNode, ByVal NodeName As String, Optional ByVal AddQuotes As Boolean = True) As String
        If AddQuotes Then
            Return "'" & DBSafe(XMLGetNodeValue(xNode, NodeName, Nothing)) & "'"
        Else
            Return DBSafe(XMLGetNodeValue(xNode, NodeName, Nothing))
        End If
    End Function

    ''' <summary>
    ''' Passes the request's CompanyKey attribute as a string, with ProjectRollupTranType.All and
    ''' fixed numeric arguments, to f.ProjectRollup. It then saves the still-empty Response, so
    ''' success is signalled only by the absence of error elements.
    ''' </summary>
    Private Sub ProjectRollup(ByVal xRequest As XmlElement)

        f.ProjectRollup(xRequest.GetAttribute("CompanyKey"), "", ProjectRollupTranType.All, 0, 0, 0, 0, 0, 1)

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Imports one broadcast order. The order header from the first child of the request is saved,
    ''' and the header's return value gives the purchase order key. Each Lines child is then
    ''' expanded into one detail call per schedule period, using its UnitsPerPeriod string. The
    ''' whole order shares one transaction, which is rolled back when the header fails or a line
    ''' insert fails (return -5) and committed otherwise.
    ''' </summary>
    Private Sub UpdateBCOrders(ByVal xRequest As XmlElement)

        Dim sDate As Date
        Dim xNode, xDetailsNode, xDetail, xLine As XmlNode
        Dim xPOKeyNode As XmlNode
        Dim lPurchaseOrderKey, lPurchaseOrderDetailKey, lNewPODNKey As Long
        Dim iCount As Short
        Dim iResult As Integer
        Dim sWeeks As String
        Dim sWeek As String
        Dim iWeek As Integer
        Dim sSQL As String
        Dim sStartDate, sEndDate As Date
        Dim sSD, sED As Date
        Dim sFlightType As String
        Dim lVendorKey As Long
        Dim sVendorKey As String
        Dim sScheduleDate As Date
        Dim lPODRNKey As Long
        Dim sSmartPlusEstimateID As String
        Dim sSmartPlusWorksheetOrderNumber As String
        Dim sComments As String
        Dim sEstimateText As String = ""
        Dim sDeleteItem As String
        Dim bExit As Boolean = False
        Dim bDate As Boolean = True

        ' Both keys come from attributes on the request element, not from a login in this request.
        ' CLng requires them to be present and numeric.
        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        ' Only the first child of the request element is read, so one request carries one order.
        xNode = xRequest.FirstChild

        ' The transaction opens before the header call. Every path below ends it exactly once: in
        ' the exception handlers, or in the bExit test at the end.
        d.BeginTransaction()

        ' The parameter list is cleared before each call in this method and then rebuilt from
        ' scratch for that call.
        d.RemoveParameters(False)
        d.AddParameter("@OwnerCompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@LinkID", DBValue(dbNode(xNode, "LinkID", False)), 0, 0)
        d.AddParameter("@VendorID", dbNode(xNode, "VendorID", False), 0, 0)
        d.AddParameter("@EstimateID", DBValue(dbNode(xNode, "EstimateID", False)), 0, 0)
        d.AddParameter("@ItemID", DBValue(dbNode(xNode, "ItemID", False)), 0, 0)
        d.AddParameter("@PODate", DBValue(dbNode(xNode, "PODate", False)), 0, 0)
        d.AddParameter("@Contact", DBValue(dbNode(xNode, "Contact", False)), 0, 0)
        d.AddParameter("@OrderedBy", DBValue(dbNode(xNode, "OrderedBy", False)), 0, 0)
        d.AddParameter("@Revision", DBValue(dbNode(xNode, "Revision", False)), 0, 0)
        d.AddParameter("@DeletedFlightFlag", DBValue(dbNode(xNode, "DeletedFlightFlag", False)), 0, 0)
        d.AddParameter("@StationID", DBValue(dbNode(xNode, "StationID", False)), 0, 0)
        d.AddParameter("@ProjectID", DBValue(dbNode(xNode, "ProjectID", False)), 0, 0)
        d.AddParameter("@TaskID", DBValue(dbNode(xNode, "TaskID", False)), 0, 0)
        d.AddParameter("@FlightStartDate", DBValue(dbNode(xNode, "FlightStartDate", False)), 0, 0)
        d.AddParameter("@FlightEndDate", DBValue(dbNode(xNode, "FlightEndDate", False)), 0, 0)
        d.AddParameter("@FlightType", DBValue(dbNode(xNode, "FlightType", False)), 0, 0)
        ' The flight type and dates are kept outside the parameter list because the line loop
        ' below uses them to build each period's dates.
        sFlightType = dbNode(xNode, "FlightType", False)
        ' CType converts the raw node text to a Date, so FlightStartDate and FlightEndDate must
        ' hold text that VB can read as a date.
        sStartDate = CType(dbNode(xNode, "FlightStartDate", False), Date)
        sEndDate = CType(dbNode(xNode, "FlightEndDate", False), Date)
        sSmartPlusEstimateID = OverrideBlank(dbNode(xNode, "EstimateID", False))

        ' If the header call throws, the transaction is rolled back and an error naming the
        ' order's LinkID is returned. No line is processed.
        Try
            d.ExecNonQuery("sptSmartPlusBCOrderHeader")
        Catch ex As Exception
            d.RollbackTransaction()
            XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on Order " & _
            XMLGetNodeValue(xNode, "LinkID", Nothing) & " " & ex.Message, False)
            xResponseDoc.Save(Response.OutputStream)
            Exit Sub
        End Try

        ' A negative header result is an error code. Each case adds a message with its own
        ' client-facing number, and bExit makes the final step roll back. For example, -1 becomes
        ' "12 - The vendor ... could not be found", which names both the VendorID and the
        ' WorksheetOrderNumber.
        If d.ReturnValue < 0 Then
            bExit = True
            Select Case d.ReturnValue
                Case -1
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "12 - The vendor '" & dbNode(xNode, "VendorID", False) & "' could not be found for Worksheet '" & DBValue(dbNode(xNode, "WorksheetOrderNumber", False)) & "'", False)
                Case -2
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "13 - The estimate '" & DBValue(dbNode(xNode, "EstimateID", False)) & "' could not be found for Worksheet '" & DBValue(dbNode(xNode, "WorksheetOrderNumber", False)) & "'", False)
                Case -3
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "14 - The project '" & DBValue(dbNode(xNode, "ProjectID", False)) & "' could not be found for Worksheet '" & DBValue(dbNode(xNode, "WorksheetOrderNumber", False)) & "'", False)
                Case -4
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "15 - The task '" & DBValue(dbNode(xNode, "TaskID", False)) & "' could not be found for Worksheet '" & DBValue(dbNode(xNode, "WorksheetOrderNumber", False)) & "'", False)
                Case -5
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "16 - The item '" & DBValue(dbNode(xNode, "ItemID", False)) & "' could not be found for Worksheet '" & DBValue(dbNode(xNode, "WorksheetOrderNumber", False)) & "'", False)
                Case -6
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "17 - The project '" & DBValue(dbNode(xNode, "ProjectID", False)) & "' is set to a status that is closed to purchases for Worksheet '" & DBValue(dbNode(xNode, "WorksheetOrderNumber", False)) & "'", False)
                Case -7
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "18 - The client has been invoiced for this order, it cannot be deleted.", False)
                Case -8
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "19 - The specified order has vendor invoices associated with it and cannot be deleted.", False)
                Case -9
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "20 - The specified order could not be deleted.", False)
                Case -10
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "21 - The client could not be found.", False)
                Case -11
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "22 - The company on the project or media estimate is invalid.", False)
                Case -12
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "140 - The VendorID can not be updated because specified order has vendor invoices associated with it. LinkID = " & DBValue(dbNode(xNode, "LinkID", False)) & "'", False)
            End Select
        Else
            'lPurchaseOrderKey will have a value of 0 if the RTN_PO_IS_BILLED flag is returned.
            'A value of zero is checked when determining if a purchase order line item is to be added or updated.
            lPurchaseOrderKey = d.ReturnValue
            If lPurchaseOrderKey <> 0 Then
                Dim drMaxLineItemDate As DataRow
                Dim sMaxLineItemDate As Date

                'Find the next line item's start date
                drMaxLineItemDate = d.ExecuteDataRow(CommandType.Text, "SELECT ISNULL(min(PurchaseOrderDetailKey),0) As PurchaseOrderDetailKey " & _
                                                     "FROM tPurchaseOrderDetail (nolock) " & _
                                                     "Where PurchaseOrderKey = " & CStr(lPurchaseOrderKey) & " and  DetailOrderDate > " & _
                                                     "CONVERT(DATETIME,'" & DBValue(ShortDate(sEndDate, "MM/dd/yyyy")) & "') ")


                ' iResult is reused here only as a flag source. It is overwritten with each parsed
                ' quantity in the loop below.
                iResult = CInt(drMaxLineItemDate("PurchaseOrderDetailKey"))

                ' bDate is True only when the order already has lines dated after the new end
                ' date. In that case every period below is sent and the end-date cutoff is
                ' ignored.
                If iResult = 0 Then
                    bDate = False
                Else
                    bDate = True
                End If

                ' Without a Lines node only the header is saved, followed by the commit at the
                ' end.
                xDetailsNode = xNode.SelectSingleNode("Lines")
                If Not IsNothing(xDetailsNode) Then
                    ' Each child of Lines is one line item. Its schedule is rebuilt from the
                    ' flight start date, independently of the other line items.
                    For iCount = 0 To xDetailsNode.ChildNodes.Count - 1
                        xDetail = xDetailsNode.ChildNodes(iCount)
                        ' UnitsPerPeriod is a fixed-width string with three characters per period.
                        ' Each group holds the quantity for one day or one week, depending on the
                        ' flight type.
                        sWeeks = dbNode(xDetail, "UnitsPerPeriod", False)
                        sScheduleDate = sStartDate
                        ' Flight type "S" treats each period as a single day (end equals start).
                        ' Any other type treats it as a week ending six days after its start.
                        If sFlightType = "S" Then
                            sSD = sScheduleDate
                        Else
                            sSD = DateAdd(DateInterval.Day, 6, sScheduleDate)
                        End If

                        Dim sMaxResponseDate As Date
                        ' The cutoff is the flight end date plus seven days, read again from the
                        ' node. For example, with end date E, periods starting before E+7 are
                        ' sent.
                        sMaxResponseDate = CType(DBValue(dbNode(xNode, "FlightEndDate", False)), Date).AddDays(7)
                        'BC fix - BC will change the FlightEndDate and UnitsPerPeriod due to lead times.
                        'the flight end date for BC will sometimes be the date for the week that a vendor
                        'printing change is actived.  For example, a print content change may be made for the
                        'week starting on April 28, 2014.  However, the date that the content change will be
                        'active in BC will be May 3, 2014.  The FlightEndDate that is picked up from SmartPlus 
                        'will be the order end date.  FlightEndDate will be 7 days from May 3rd.  The last week
                        'charge in UnitsPerPeriod will be for the start date of April 28.  The orders have been
                        'adjust to either cancel or start an order based on BC changes.  We need to adjust for this
                        'so that the last UnitsPerPeriod charge does not get skipped, and it does not get posted to 
                        'Evrebex after it has been canceled.
                        For iWeek = 1 To sWeeks.Length Step 3
                            sWeek = sWeeks.Substring(iWeek - 1, 3)
                            ' A blank group trims to an empty string and is not numeric, so that
                            ' period is skipped, but the dates still advance below. A group of "
                            ' 0" is numeric and is sent with quantity 0.
                            If IsNumeric(sWeek.Trim) Then
                                iResult = Convert.ToInt32(sWeek.Trim)
                                ' A period is sent when its start is before the cutoff, or when
                                ' bDate is set. For example, a weekly flight starting at E-14 with
                                ' end E sends the periods starting at E-14, E-7 and E. A period
                                ' starting at E+7 is sent only when bDate is True.
                                If sMaxResponseDate > sScheduleDate Or bDate Then
                                    'The user cannot delete BC orders in SmartPlus and since these orders have vendor confirmations, BC is altering the SmartPlus orders
                                    'by cancelling a week by adding text to the comments line called cancelweeksCCYYMMDD.  SmartPlus has altered the Link from Excel macros
                                    'code to the PO detail stored procedure to cancel weeks/orders.  The BC orders are also being cancled in the SmartPlus database based
                                    'on their end dates being updated by BC.  We are having the line items that are affected by the cancelweeksCCYYMMDD by blanking them 
                                    'out.  The order totals are still searching out QTY * unit charge which is how BC would like it.

                                    d.RemoveParameters(False)
                                    d.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey, 0, 0)
                                    d.AddParameter("@UserKey", mlUserKey, 0, 0)
                                    d.AddParameter("@LinkID", DBValue(dbNode(xDetail, "LinkID", False)), 0, 0)
                                    ' The period's start and end are formatted as MM/dd/yyyy text
                                    ' and passed as SmallDateTime values.
                                    d.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBValue(ShortDate(sScheduleDate, "MM/dd/yyyy")))
                                    d.AddParameter("@EndDate", SqlDbType.SmallDateTime, DBValue(ShortDate(sSD, "MM/dd/yyyy")))
                                    d.AddParameter("@UnitCost", SqlDbType.Money, DBValue(dbNode(xDetail, "UnitCost", False)))
                                    d.AddParameter("@UnitRate", SqlDbType.Money, DBValue(dbNode(xDetail, "UnitRate", False)))
                                    ' A blank Commission goes through OverrideBlank with 0.0 and 2
                                    ' before being passed as a decimal.
                                    d.AddParameterDec("@Commission", DBValue(OverrideBlank(dbNode(xDetail, "Commission", False), 0.0, "", 2)))
                                    Dim testdiscount As String
                                    testdiscount = XMLGetNodeValue(xDetail, "ClientDiscountRate", Nothing)
                                    ' When ClientDiscountRate is blank, the line's Commission
                                    ' value is sent as the client discount rate instead.
                                    If testdiscount.Length = 0 Then
                                        d.AddParameterDec("@ClientDiscountRate", DBValue(OverrideBlank(dbNode(xDetail, "Commission", False), 0.0, "", 2)))
                                    Else
                                        d.AddParameterDec("@ClientDiscountRate", DBValue(OverrideBlank(dbNode(xDetail, "ClientDiscountRate", False), 0.0, "", 2)))
                                    End If
                                    ' The quantity sent for this period is the number parsed from
                                    ' its three-character group.
                                    d.AddParameterDec("@Quantity", DBValue(iResult))
                                    d.AddParameter("@Program", DBValue(dbNode(xDetail, "Program", False)), 0, 0)
                                    ' The estimate text is rebuilt for every period, so it is
                                    ' empty whenever the header's EstimateID was blank.
                                    sEstimateText = ""
                                    If sSmartPlusEstimateID.Length > 0 Then
                                        sEstimateText = "SmartPlus Estimate ID: " & sSmartPlusEstimateID & " "
                                    End If
                                    sSmartPlusWorksheetOrderNumber = CStr(DBValue(dbNode(xDetail, "WorksheetOrderNumber", False)))
                                    ' A numeric worksheet order number is converted to an integer
                                    ' before being put into the label, which drops leading zeros:
                                    ' "0042" is shown as 42. Any other value is labelled as not
                                    ' defined.
                                    If IsNumeric(sSmartPlusWorksheetOrderNumber) Then
                                        lPODRNKey = Convert.ToInt32(sSmartPlusWorksheetOrderNumber)
                                        sSmartPlusWorksheetOrderNumber = "SmartPlus Worksheet Number: " & lPODRNKey.ToString
                                    Else
                                        sSmartPlusWorksheetOrderNumber = "SmartPlus Worksheet Number: " & "not defined"
                                    End If
                                    ' When Comments is null after DBValue, only the estimate text
                                    ' and the worksheet label are stored. Otherwise the line's own
                                    ' comments follow them after a newline.
                                    If DBValue(dbNode(xDetail, "Comments", False)) Is System.DBNull.Value Then
                                        d.AddParameter("@Comments", sEstimateText & sSmartPlusWorksheetOrderNumber, 0, 0)
                                    Else
                                        d.AddParameter("@Comments", sEstimateText & sSmartPlusWorksheetOrderNumber & Environment.NewLine & DBValue(dbNode(xDetail, "Comments", False)), 0, 0)
                                    End If
                                    d.AddParameter("@OrderDays", DBValue(dbNode(xDetail, "OrderDays", False)), 0, 0)
                                    d.AddParameter("@OrderTime", DBValue(dbNode(xDetail, "OrderTime", False)), 0, 0)
                                    d.AddParameter("@OrderLength", DBValue(dbNode(xDetail, "OrderLength", False)), 0, 0)
                                    d.AddParameter("@ItemNumber", DBValue(dbNode(xDetail, "ItemNumber", False)), 0, 0)
                                    ' DeleteItem is sent as 1 only when the node text is "true".
                                    ' Any other value, including a missing node, sends 0.
                                    sDeleteItem = DBValue(dbNode(xDetail, "DeleteItem", False))
                                    If sDeleteItem = "true" Then
                                        d.AddParameter("@DeleteItem", 1, 0, 0)
                                    Else
                                        d.AddParameter("@DeleteItem", 0, 0, 0)
                                    End If

                                    Try
                                        d.ExecNonQuery("sptSmartPlusBCOrderDetail")

                                        ' Reusing iResult is safe here because the quantity was
                                        ' already added as a parameter before the call.
                                        iResult = CInt(d.ReturnValue)

                                        ' A negative detail result adds a message that includes
                                        ' the order's PurchaseOrderNumber, looked up only for that
                                        ' message. Only -5 (a failed insert) sets bExit. The other
                                        ' codes are reported while the rest of the order's lines
                                        ' still run and are committed.
                                        If iResult < 0 Then
                                            Dim drPONumber As DataRow
                                            Dim sysPONumber As String

                                            drPONumber = d.ExecuteDataRow(CommandType.Text, "SELECT ISNULL(PurchaseOrderNumber, '') As PurchaseOrderNumber " & _
                                                                          "FROM tPurchaseOrder (nolock) " & _
                                                                          "Where PurchaseOrderKey = " & CStr(lPurchaseOrderKey))

                                            sysPONumber = CStr(drPONumber("PurchaseOrderNumber"))

                                            Select Case iResult
                                                Case -1
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "22 - Purchase Order Number, " & sysPONumber & " line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", for VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be deleted because it has been billed.", False)
                                                Case -2
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "23 - Purchase Order Number, " & sysPONumber & "The line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", for  VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be deleted because there are vendor invoices applied.", False)
                                                Case -3
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "24 - Purchase Order Number, " & sysPONumber & "The line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", for  VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be deleted because it is currently on an open billing worksheet", False)
                                                Case -4
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "25 - Purchase Order Number, " & sysPONumber & "The line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", for VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be deleted.", False)
                                                Case -5
                                                    bExit = True
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "26 - Purchase Order Number, " & sysPONumber & "The new line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be inserted.", False)

                                                    ' Updates for existing POD and update flag = false
                                                Case -6
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "27 - Purchase Order Number, " & sysPONumber & "The line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be updated because it has been billed.", False)
                                                Case -7
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "28 - Purchase Order Number, " & sysPONumber & "The line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", for VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be updated because there are vendor invoices applied.", False)
                                                Case -8
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "29 - Purchase Order Number, " & sysPONumber & "The line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", for VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be updated because it is currently on an open billing worksheet", False)
                                                Case -9
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "71 - Purchase Order Number, " & sysPONumber & "The line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", for VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be deleted because it is on an order that is closed", False)
                                                Case -10
                                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "139 - Purchase Order Number, " & sysPONumber & "The line item, " & DBValue(dbNode(xDetail, "ItemNumber", False)) & ", for VendorID '" & DBValue(dbNode(xNode, "VendorID", False)) & "' could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.", False)

                                            End Select

                                        End If
                                    Catch ex As Exception
                                        ' An exception from a detail call rolls back the whole
                                        ' order, including the header and any earlier lines. It
                                        ' returns the exception text and stops processing.
                                        d.RollbackTransaction()
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                                        xResponseDoc.Save(Response.OutputStream)
                                        Exit Sub
                                    End Try
                                End If
                            End If
                            ' The dates advance after every group, including skipped ones, so
                            ' group n always maps to the start date plus n periods. For example,
                            ' in a weekly flight the third group starts fourteen days after the
                            ' flight start.
                            If sFlightType = "S" Then
                                sScheduleDate = DateAdd(DateInterval.Day, 1, sScheduleDate)
                                sSD = sScheduleDate
                            Else
                                sScheduleDate = DateAdd(DateInterval.Day, 7, sScheduleDate)
                                sSD = DateAdd(DateInterval.Day, 6, sScheduleDate)
                            End If
                        Next
                    Next
                    ' After all lines are posted, one approver update runs for the order key. Any
                    ' exception it raises is caught and discarded, so it does not change the
                    ' commit or rollback decision.
                    d.RemoveParameters(False)
                    d.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey, 0, 0)
                    Try
                        d.ExecNonQuery("sptPurchaseOrderDetailUpdateApprover")
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If

        ' bExit is set only by a negative header result or a -5 detail result. Every other
        ' reported error still ends in a commit.
        If bExit Then
            d.RollbackTransaction()
        Else
            d.CommitTransaction()
        End If

        xResponseDoc.Save(Response.OutputStream)

    End Sub
    ''' <summary>
    ''' Imports one invoice against orders. A bottom-line invoice is handed to
    ''' ProccessBCBottomLineInvoice. Otherwise the invoice header and then each line are saved in
    ''' one transaction. Here the commit happens only when no element at all has been added to the
    ''' response, so any reported error undoes the whole invoice.
    ''' </summary>
    Private Sub UpdateBCInvoices(ByVal xRequest As XmlElement)

        Dim xNode, xDetailsNode, xDetail As XmlNode
        Dim lVoucherKey As Long
        Dim iCount As Short

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        xNode = xRequest.FirstChild

        ' The keys are read before this test so the delegate can use mlCompanyKey and mlUserKey.
        ' The delegate saves the response itself, so Exit Sub prevents a second write.
        If dbNode(xNode, "BottomLineInvoice", False) = "true" Then
            ProccessBCBottomLineInvoice(xRequest)
            Exit Sub
        End If

        ' The transaction is opened only on the itemised path. The bottom-line path above opens
        ' none here.
        d.BeginTransaction()
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@LinkID", DBValue(dbNode(xNode, "LinkID", False)), 0, 0)
        d.AddParameter("@InvoiceNumber", DBValue(dbNode(xNode, "InvoiceNumber", False)), 0, 0)
        d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, DBValue(dbNode(xNode, "InvoiceDate", False)))
        d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, DBValue(dbNode(xNode, "PostingDate", False)))

        Try
            ' If the header call throws, the invoice's LinkID and the exception text are reported,
            ' and the transaction is rolled back before the response is saved.
            d.ExecNonQuery("sptSmartPlusBCInvoiceHeader")
        Catch ex As Exception
            Dim sMsg As String = ex.Message
            XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on Order " & _
            XMLGetNodeValue(xNode, "LinkID", Nothing) & " " & ex.Message, False)
            d.RollbackTransaction()
            xResponseDoc.Save(Response.OutputStream)
            Exit Sub
        End Try

        ' Negative header codes only add an error element. The child count test at the end turns
        ' any of them into a rollback. The codes map to client numbers; for example, -10 becomes
        ' "33 - ... already exists".
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "30 - The associated purchase order for the invoice '" & DBValue(dbNode(xNode, "InvoiceNumber", False)) & "' could not be found.", False)
                Case -2
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "31 - The invoice date for the invoice '" & DBValue(dbNode(xNode, "InvoiceNumber", False)) & "' was blank and is required.", False)
                Case -3
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "32 - The invoice number was blank and is required.", False)
                Case -4
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "86 - The vendor for the invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " is not active.  The invoice cannot be synced.", False)
                Case -10
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "33 - The invoice number '" & DBValue(dbNode(xNode, "InvoiceNumber", False)) & "' already exists in the system.", False)
                Case -11
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "42 - The project is not currently accepting costs.", False)
                Case -12
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "41 - The invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " has already been posted and could not be updated or added to.", False)
            End Select
        Else

            ' A non-negative header result is the voucher key that every line below is attached
            ' to.
            lVoucherKey = d.ReturnValue

            xDetailsNode = xNode.SelectSingleNode("Lines")
            If Not IsNothing(xDetailsNode) Then

                For iCount = 0 To xDetailsNode.ChildNodes.Count - 1
                    xDetail = xDetailsNode.ChildNodes(iCount)
                    d.RemoveParameters(False)
                    d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
                    d.AddParameter("@UserKey", mlUserKey, 0, 0)
                    ' The line's own link ID comes from InvoiceItemNumber, and the order line it
                    ' applies to from BuyItemNumber.
                    d.AddParameter("@LinkID", DBValue(dbNode(xDetail, "InvoiceItemNumber", False)), 0, 0)
                    d.AddParameter("@PODetailLinkID", DBValue(dbNode(xDetail, "BuyItemNumber", False)), 0, 0)
                    d.AddParameter("@PODetailLineDate", DBValue(dbNode(xDetail, "PODetailLineDate", False)), 0, 0)
                    d.AddParameter("@DollarsApprovedGross", SqlDbType.Decimal, 16, DBValue(dbNode(xDetail, "DollarsApprovedGross", False)), 24, 4)
                    d.AddParameter("@DollarsApprovedNet", SqlDbType.Decimal, 16, DBValue(dbNode(xDetail, "DollarsApprovedNet", False)), 24, 4)
                    ' Left keeps only the first 500 characters of the comments, so longer text is
                    ' cut rather than rejected.
                    d.AddParameter("@Comments", DBValue(Left(dbNode(xDetail, "Comments", False), 500)), 0, 0)
                    d.AddParameter("@TotalInvoiceLines", SqlDbType.Int, DBValue(dbNode(xDetail, "TotalInvoiceLines", False)))

                    Try
                        d.ExecNonQuery("sptSmartPlusBCInvoiceDetail")


                        ' A negative line result is reported, and the loop continues with the next
                        ' line. Because any error element prevents the final commit, one bad line
                        ' still undoes the whole invoice.
                        If d.ReturnValue < 0 Then
                            Select Case d.ReturnValue
                                Case -1
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "34 - The vendor for the invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " could not be found.", False)
                                Case -2
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "35 - The order tied to invoice detail line #" & DBValue(dbNode(xDetail, "InvoiceItemNumber", False)) & " on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " could not be found.", False)
                                Case -3
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "36 - The order tied to invoice detail line #" & DBValue(dbNode(xDetail, "InvoiceItemNumber", False)) & " on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " has not been approved.", False)
                                Case -4
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "37 - A project was not found on the order tied to invoice detail line #" & DBValue(dbNode(xDetail, "InvoiceItemNumber", False)) & " on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " and is required.", False)
                                Case -5
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "38 - A task was not found on the order associated with the invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " and is required.", False)
                                Case -6
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "39 - An item was not found on the order associated with the invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " and is required.", False)
                                Case -7
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "40 - An expense account was not found for invoice detail line #" & DBValue(dbNode(xDetail, "InvoiceItemNumber", False)) & " on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " and is required.", False)
                                Case -10
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "41 - The invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " has already been posted and could not be updated or added to.", False)
                                Case -11
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "42 - The project specified on an order line item " & DBValue(dbNode(xDetail, "BuyItemNumber", False)) & " is linked to a project that does not allow additional costs.", False)
                                Case -12
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "43 - The system could not insert invoice detail line #" & DBValue(dbNode(xDetail, "InvoiceItemNumber", False)) & " on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & ".", False)
                                Case -20
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "44 - The item on invoice detail line #" & DBValue(dbNode(xDetail, "InvoiceItemNumber", False)) & " on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " was not tied to an order.", False)
                                Case -21
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "45 - The invoice detail line #" & DBValue(dbNode(xDetail, "InvoiceItemNumber", False)) & " on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " has been billed and can not be updated.", False)
                                Case -22
                                    XMLAppendChild(xResponseDoc, xResponse, "Error", "139 - The line item could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.", False)
                            End Select
                        End If
                    Catch ex As Exception
                        ' An exception on a line reports the line and invoice numbers with the
                        ' exception text. It then rolls back and stops, without trying the
                        ' remaining lines.
                        XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on invoice detail line #" & DBValue(dbNode(xDetail, "InvoiceItemNumber", False)) & " for invoice " _
                                          & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " - " & ex.Message, False)
                        d.RollbackTransaction()
                        xResponseDoc.Save(Response.OutputStream)
                        Exit Sub
                    End Try
                Next
            End If

        End If

        ' Commit only when the response is still empty. Any Error element added above, from the
        ' header or from a line, means rollback.
        If xResponse.ChildNodes.Count = 0 Then
            d.CommitTransaction()
        Else
            d.RollbackTransaction()
        End If

        xResponseDoc.Save(Response.OutputStream)

    End Sub
    ''' <summary>
    ''' Saves a bottom-line invoice from the header node alone: monthly totals with no Lines. It
    ''' runs only from UpdateBCInvoices, which has already set mlCompanyKey and mlUserKey from the
    ''' request. It reports negative results as numbered errors and saves the response, after which
    ''' the caller exits.
    ''' </summary>
    Private Sub ProccessBCBottomLineInvoice(ByVal xRequest As XmlElement)
        Dim sMonth As String
        Dim xNode As XmlNode

        ' The invoice is read from the first child of the request element, the same node
        ' UpdateBCInvoices tested for BottomLineInvoice.
        xNode = xRequest.FirstChild

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@LinkID", DBValue(dbNode(xNode, "LinkID", False)), 0, 0)
        d.AddParameter("@InvoiceNumber", DBValue(dbNode(xNode, "InvoiceNumber", False)), 0, 0)
        d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, DBValue(dbNode(xNode, "InvoiceDate", False)))
        d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, DBValue(dbNode(xNode, "PostingDate", False)))

        ' The month arrives as a three-letter abbreviation and is matched after ToLower, so "Sep",
        ' "SEP" and "sep" all become "09".
        Select Case Convert.ToString(DBValue(dbNode(xNode, "InvoiceMonth", False))).ToLower()
            Case "jan"
                sMonth = "01"
            Case "feb"
                sMonth = "02"
            Case "mar"
                sMonth = "03"
            Case "apr"
                sMonth = "04"
            Case "may"
                sMonth = "05"
            Case "jun"
                sMonth = "06"
            Case "jul"
                sMonth = "07"
            Case "aug"
                sMonth = "08"
            Case "sep"
                sMonth = "09"
            Case "oct"
                sMonth = "10"
            Case "nov"
                sMonth = "11"
            Case "dec"
                sMonth = "12"
        End Select

        d.AddParameter("@InvoiceMonth", sMonth, 0, 0)
        ' The year arrives as two digits and is prefixed with "20", so yy is sent as 20yy.
        d.AddParameter("@InvoiceYear", "20" + DBValue(dbNode(xNode, "InvoiceYear", False)), 0, 0)
        ' The totals come from DollarsApprovedGross and DollarsApprovedNet on the header node,
        ' because a bottom-line invoice has no line amounts.
        d.AddParameter("@TotalInvoiceGross", SqlDbType.Decimal, 16, DBValue(dbNode(xNode, "DollarsApprovedGross", False)), 24, 4)
        d.AddParameter("@TotalInvoiceNet", SqlDbType.Decimal, 16, DBValue(dbNode(xNode, "DollarsApprovedNet", False)), 24, 4)

        Try
            ' If the call throws, the invoice's LinkID and the exception text are reported,
            ' RollbackTransaction is called, and the response is saved before returning.
            d.ExecNonQuery("sptSmartPlusBottomLineInvoice")
        Catch ex As Exception
            Dim sMsg As String = ex.Message
            XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on Bottom Line Invoice " & _
            XMLGetNodeValue(xNode, "LinkID", Nothing) & " " & ex.Message, False)
            d.RollbackTransaction()
            xResponseDoc.Save(Response.OutputStream)
            Exit Sub
        End Try

        ' Negative results map to client-facing numbers, some of them shared with the itemised
        ' path. For example, -4 becomes "41 - ... already been posted", and -19 reports an invoice
        ' amount above the order's total cost.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "30 - The associated purchase order for the invoice '" & DBValue(dbNode(xNode, "InvoiceNumber", False)) & "' could not be found.", False)
                Case -2
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "74 - The associated purchase order for the invoice '" & DBValue(dbNode(xNode, "InvoiceNumber", False)) & "' has not been approved.", False)
                Case -3
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "34 - The vendor for the invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " could not be found.", False)
                Case -4
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "41 - The invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " has already been posted and could not be updated or added to.", False)
                Case -5
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "75 - One or more invoice detail lines on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " that have been billed or written off, the invoice cannot be updated.", False)
                Case -6
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "76 - One or more invoice detail lines on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " that are currently on a billing worksheet, the invoice cannot be updated.", False)
                Case -7
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "31 - The invoice date for the invoice '" & DBValue(dbNode(xNode, "InvoiceNumber", False)) & "' was blank and is required.", False)
                Case -8
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "32 - The invoice number was blank and is required.", False)
                Case -9
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "33 - The invoice number '" & DBValue(dbNode(xNode, "InvoiceNumber", False)) & "' already exists in the system.", False)
                Case -10
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "42 - The project is not currently accepting costs.", False)
                Case -11
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "77 - One or more invoice detail lines on invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " could not be deleted.", False)
                Case -12
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "78 - The associated purchase order lines for invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " could not be updated.", False)
                Case -13
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "79 - A project was not found on an order line while trying to add bottom line invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " and is required.", False)
                Case -14
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "80 - A task was not found on an order line while trying to add bottom line invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " and is required.", False)
                Case -15
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "81 - An item was not found on an order line while trying to add bottom line invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " and is required.", False)
                Case -16
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "82 - An expense account was not found while trying to add bottom line invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " and is required.", False)
                Case -17
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "83 - While adding the bottom line invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & ", an order line was tied to a project that does not allow additional costs.", False)
                Case -18
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "84 - The system could not insert an invoice detail line while trying to add bottom line invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & ".", False)
                Case -19
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "85 - The bottom line invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " could not be added or updated.  The invoice amount is greater than the total cost of the order.", False)
                Case -20
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "86 - The vendor for the invoice " & DBValue(dbNode(xNode, "InvoiceNumber", False)) & " is not active.  The invoice cannot be synced.", False)
                Case -21
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "139 - The line item could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.", False)
            End Select
        End If

        ' This save is the only response write for a bottom-line invoice. UpdateBCInvoices exits
        ' right after the call.
        xResponseDoc.Save(Response.OutputStream)

    End Sub
    ''' <summary>
    ''' Imports one print order. The header comes from the first child of the request, and each
    ''' Lines child becomes a single detail call with its own start date, with no period expansion.
    ''' The transaction is rolled back when the header fails or a line insert fails (return -5), and
    ''' committed otherwise.
    ''' </summary>
    Private Sub UpdatePrintOrders(ByVal xRequest As XmlElement)
        Dim xNode, xDetailsNode, xDetail As XmlNode
        Dim lPurchaseOrderKey As Long
        Dim iCount As Short
        Dim sComments As String = ""
        Dim sAdNumber As String = ""
        Dim sCaption As String = ""
        Dim sCaptionFull As String = ""
        Dim bExit As Boolean = False

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        xNode = xRequest.FirstChild

        d.BeginTransaction()
        d.RemoveParameters(False)
        d.AddParameter("@OwnerCompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@LinkID", DBValue(dbNode(xNode, "LinkID", False)), 0, 0)
        d.AddParameter("@VendorID", dbNode(xNode, "VendorID", False), 0, 0)
        d.AddParameter("@EstimateID", DBValue(dbNode(xNode, "EstimateID", False)), 0, 0)
        d.AddParameter("@ItemID", DBValue(dbNode(xNode, "ItemID", False)), 0, 0)
        d.AddParameter("@PODate", DBValue(dbNode(xNode, "PODate", False)), 0, 0)
        d.AddParameter("@Contact", DBValue(dbNode(xNode, "Contact", False)), 0, 0)
        d.AddParameter("@OrderedBy", DBValue(dbNode(xNode, "OrderedBy", False)), 0, 0)
        ' A blank Revision goes through OverrideBlank with 0L, whereas the broadcast order header
        ' passes Revision through DBValue.
        d.AddParameter("@Revision", OverrideBlank(dbNode(xNode, "Revision", False), 0L, ""), 0, 0)
        d.AddParameter("@DeletedOrderFlag", DBValue(dbNode(xNode, "DeletedOrderFlag", False)), 0, 0)
        d.AddParameter("@BrandName", DBValue(dbNode(xNode, "BrandName", False)), 0, 0)
        d.AddParameter("@ProjectID", DBValue(dbNode(xNode, "ProjectID", False)), 0, 0)
        d.AddParameter("@TaskID", DBValue(dbNode(xNode, "TaskID", False)), 0, 0)

        Try
            d.ExecNonQuery("sptSmartPlusPrintOrderHeader")
        Catch ex As Exception
            d.RollbackTransaction()
            XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on Order " & _
            XMLGetNodeValue(xNode, "LinkID", Nothing) & " " & ex.Message, False)
            xResponseDoc.Save(Response.OutputStream)
            Exit Sub
        End Try

        ' Negative header codes map to client numbers 51-60, and each sets bExit so the order is
        ' rolled back at the end.
        If d.ReturnValue < 0 Then
            bExit = True
            Select Case d.ReturnValue
                Case -1
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "51 - The vendor '" & dbNode(xNode, "VendorID", False) & "' could not be found.", False)
                Case -2
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "52 - The estimate '" & DBValue(dbNode(xNode, "EstimateID", False)) & "' could not be found.", False)
                Case -3
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "53 - The project '" & DBValue(dbNode(xNode, "ProjectID", False)) & "' could not be found.", False)
                Case -4
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "54 - The task '" & DBValue(dbNode(xNode, "TaskID", False)) & "' could not be found.", False)
                Case -5
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "55 - The item '" & DBValue(dbNode(xNode, "ItemID", False)) & "' could not be found", False)
                Case -6
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "56 - The project '" & DBValue(dbNode(xNode, "ProjectID", False)) & "' is set to a status that is closed to purchases.", False)
                Case -7
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "57 - The client has been invoiced for this order, it cannot be deleted.", False)
                Case -8
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "58 - The specified order has vendor invoices associated with it and cannot be deleted.", False)
                Case -9
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "59 - The specified order could not be deleted.", False)
                Case -10
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "60 - The client could not be found.", False)
            End Select
        Else
            lPurchaseOrderKey = d.ReturnValue
            ' A zero key skips the lines but still reaches the commit below.
            If lPurchaseOrderKey <> 0 Then
                xDetailsNode = xNode.SelectSingleNode("Lines")
                If Not IsNothing(xDetailsNode) Then
                    For iCount = 0 To xDetailsNode.ChildNodes.Count - 1
                        xDetail = xDetailsNode.ChildNodes(iCount)
                        d.RemoveParameters(False)
                        d.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey, 0, 0)
                        d.AddParameter("@UserKey", mlUserKey, 0, 0)
                        d.AddParameter("@LinkID", DBValue(dbNode(xDetail, "LinkID", False)), 0, 0)
                        ' Each line carries its own StartDate, reformatted as MM/dd/yyyy text
                        ' before being passed as a SmallDateTime.
                        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBValue(ShortDate(dbNode(xDetail, "StartDate", False), "MM/dd/yyyy")))
                        d.AddParameter("@UnitCost", SqlDbType.Money, DBValue(dbNode(xDetail, "UnitCost", False)))
                        d.AddParameter("@UnitRate", SqlDbType.Money, DBValue(dbNode(xDetail, "UnitRate", False)))
                        d.AddParameterDec("@Commission", DBValue(OverrideBlank(dbNode(xDetail, "Commission", False), 0.0, "", 2)))

                        Dim testdiscount As String
                        testdiscount = XMLGetNodeValue(xDetail, "ClientDiscountRate", Nothing)
                        If testdiscount.Length = 0 Then
                            d.AddParameterDec("@ClientDiscountRate", DBValue(OverrideBlank(dbNode(xDetail, "Commission", False), 0.0, "", 2)))
                        Else
                            d.AddParameterDec("@ClientDiscountRate", DBValue(OverrideBlank(dbNode(xDetail, "ClientDiscountRate", False), 0.0, "", 2)))
                        End If

                        ' A blank Quantity goes through OverrideBlank with 0.0 and 2, so the
                        ' quantity comes from the node rather than from a schedule string.
                        d.AddParameterDec("@Quantity", DBValue(OverrideBlank(dbNode(xDetail, "Quantity", False), 0.0, "", 2)))

                        ' The stored comments consist of three labelled lines, each followed by a
                        ' blank line, then one more newline and the line's own comments. For
                        ' example, size, position and type come first, with any free text after
                        ' them.
                        sComments = "Ad Size/Type: " & DBValue(dbNode(xDetail, "AdSizeType", False)) & Environment.NewLine & Environment.NewLine
                        sComments = sComments & "Requested Position: " & DBValue(dbNode(xDetail, "PositionRequest", False)) & Environment.NewLine & Environment.NewLine
                        sComments = sComments & "Media Type: " & DBValue(dbNode(xDetail, "OrderMediaType", False)) & Environment.NewLine & Environment.NewLine
                        sComments = sComments & Environment.NewLine & DBValue(dbNode(xDetail, "Comments", False))
                        d.AddParameter("@Comments", sComments, 0, 0)
                        d.AddParameter("@InsertLineStatus", DBValue(dbNode(xDetail, "InsertLineStatus", False)), 0, 0)
                        Dim sSpace As String = String.Empty
                        ' The caption joins AdNumber and Caption with a slash only when both are
                        ' present. "A12" with "Spring" gives "A12/Spring". "Spring" alone stays
                        ' "Spring", and an AdNumber alone is used as it is.
                        sAdNumber = Trim(dbNode(xDetail, "AdNumber", False))
                        sCaption = Trim(dbNode(xDetail, "Caption", False))

                        If sCaption.Length > 0 Then
                            If sAdNumber.Length > 0 Then
                                sSpace = "/"
                            End If
                            sCaptionFull = sAdNumber & sSpace & sCaption
                        Else
                            sCaptionFull = sAdNumber
                        End If

                        d.AddParameter("@Caption", DBValue(sCaptionFull), 0, 0)

                        Try
                            d.ExecNonQuery("sptSmartPlusPrintOrderDetail")

                            ' Only -5 (a failed insert) sets bExit. The other negative codes are
                            ' reported while the remaining lines continue and the order is still
                            ' committed.
                            If d.ReturnValue < 0 Then
                                Select Case d.ReturnValue
                                    Case -1
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "61 - The line item could not be deleted because it has been billed.", False)
                                    Case -2
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "62 - The line item could not be deleted because there are vendor invoices applied.", False)
                                    Case -3
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "63 - The line item could not be deleted because it is currently on an open billing worksheet", False)
                                    Case -4
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "64 - The line item could not be deleted.", False)
                                    Case -5
                                        bExit = True
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "65 - The new line item could not be inserted.", False)
                                    Case -6
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "66 - The line item could not be updated because it has been billed.", False)
                                    Case -7
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "67 - The line item could not be updated because there are vendor invoices applied.", False)
                                    Case -8
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "68 - The line item could not be updated because it is currently on an open billing worksheet", False)
                                    Case -9
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "72 - The line item could not be deleted because it is on an order that is closed", False)
                                    Case -10
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "139 - The line item could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.", False)
                                End Select
                            End If
                        Catch ex As Exception
                            ' An exception on a line rolls back the header and every earlier line,
                            ' returns the exception text and stops processing.
                            d.RollbackTransaction()
                            XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                            xResponseDoc.Save(Response.OutputStream)
                            Exit Sub
                        End Try

                    Next

                End If
            End If
        End If

        ' bExit is set only by a negative header result or a -5 line result, so other reported
        ' line errors still end in a commit.
        If bExit Then
            d.RollbackTransaction()
        Else
            d.CommitTransaction()
        End If

        xResponseDoc.Save(Response.OutputStream)

    End Sub

End Class
End Namespace
