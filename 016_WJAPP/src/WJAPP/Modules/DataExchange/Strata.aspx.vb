' Handles XML requests posted by a client program. Page_Load restores escaped characters in the
' posted form field, parses it, checks the client version, then dispatches on the request's Type
' attribute to one handler per operation. Handlers share page-level state: the response document
' and its root, the client version number, and company and user keys read from request attributes.
' Because the update handlers read the version number, the version check has to run first. Get
' handlers stream DataSet XML straight to the output, while Login and the Update handlers add
' elements to the shared response document and save it once at the end.
#Region "Imports"

Imports System.Xml
Imports System.Web.mail
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Imports WJAPI
Imports WJApp
Imports System.Web
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.DataExchange
Partial Class strata
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Update handlers add "was added" and "was updated" Message elements only when the numeric
    ''' client version is at least this value. A 1.x client at 160 passes the version check but gets
    ''' no messages, while every accepted 2.x client (at least 271) does.
    ''' </summary>
    Public Const MIN_POSITIVE_CLIENT_LOGGING_VERSION As Integer = 256

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Holds the SQL built for the current child node of an update request, and is overwritten on
    ''' every pass of the loop.
    ''' </summary>
    Private sSQL As String
    Private mbSuccessful As Boolean

    ''' <summary>
    ''' Entry point for every request; the response body depends on which branch is taken below.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        Dim xDoc As New XmlDocument

        ' Only POST is processed; any other request type returns an empty body.
        If Request.RequestType = "POST" Then
            Dim xRequest As XmlElement
            Dim sRequestXML As String
            sRequestXML = Request.Form("xml")
            ' The client sends reserved characters as these pipe-delimited markers. Each marker is
            ' turned into the matching XML entity reference before parsing, so the character is
            ' read as text rather than markup.
            sRequestXML = sRequestXML.Replace("|26|", "&amp;")
            sRequestXML = sRequestXML.Replace("|3C|", "&lt;")
            sRequestXML = sRequestXML.Replace("|3E|", "&gt;")
            sRequestXML = sRequestXML.Replace("|22|", "&quot;")
            sRequestXML = sRequestXML.Replace("|27|", "&apos;")
            Try
                xDoc.LoadXml(sRequestXML)
            Catch ex As Exception
                ' On a parse failure the exception text goes back inside Response/Error, and no
                ' version check or handler runs.
                Dim sError As String = ex.Message
                xResponseDoc.LoadXml("<Response></Response>")
                u.XMLAppendChild(xResponseDoc, xResponseDoc.DocumentElement, "Error", sError)
                xResponseDoc.Save(Response.OutputStream)
                Exit Sub
            End Try

            'set up a barebones response document
            xResponseDoc.LoadXml("<Response></Response>")
            ' Handlers append their Message and Error elements to this root and save the whole
            ' document themselves.
            xResponse = xResponseDoc.DocumentElement

            If xDoc.OuterXml.Length > 0 Then
                xRequest = xDoc.DocumentElement

                VerifyVersion(xRequest)
                ' VerifyVersion names its rejections Error, which is the name this test looks for.
                ' Once VerifyVersion has already saved the rejection, nothing else is written.
                If xResponse.SelectSingleNode("Error") IsNot Nothing Then Exit Sub

                ' A Type value that matches no case produces an empty body, because no branch
                ' saves anything.
                Select Case xRequest.Attributes("Type").Value
                    ' Lets the client test compatibility on its own; passing the check returns an
                    ' empty Response element.
                    Case "VerifyVersion" : xResponseDoc.Save(Response.OutputStream)
                    Case "Login" : Login(xRequest)
                    Case "GetBCMediaItems" : GetBCMediaItems(xRequest)
                    Case "UpdateBCMediaItems" : UpdateBCMediaItems(xRequest)
                    Case "GetPrintMediaItems" : GetPrintMediaItems(xRequest)
                    Case "UpdatePrintMediaItems" : UpdatePrintMediaItems(xRequest)
                    Case "GetMarkets" : GetMarkets(xRequest)
                    Case "UpdateMarkets" : UpdateMarkets(xRequest)
                    Case "GetClients" : GetClients(xRequest)
                    Case "UpdateClients" : UpdateClients(xRequest)
                    Case "GetDivisions" : GetDivisions(xRequest)
                    Case "UpdateDivisions" : UpdateDivisions(xRequest)
                    Case "GetProducts" : GetProducts(xRequest)
                    Case "UpdateProducts" : UpdateProducts(xRequest)
                    Case "GetVendors" : GetVendors(xRequest)
                    Case "UpdateVendors" : UpdateVendors(xRequest)
                    Case "GetStations" : GetStations(xRequest)
                    Case "UpdateStations" : UpdateStations(xRequest)
                    Case "GetPublications" : GetPublications(xRequest)
                    Case "UpdatePublications" : UpdatePublications(xRequest)
                    Case "GetBCOrderHeaders" : GetBCOrderHeaders(xRequest)
                    Case "GetBCEstimate" : GetBCEstimate(xRequest)
                    Case "UpdateBCOrders" : UpdateBCOrders(xRequest)
                    Case "GetBCInvoices" : GetBCInvoices(xRequest)
                    Case "GetBCBottomLineInvoices" : GetBCBottomLineInvoices(xRequest)
                    Case "UpdateBCInvoices" : UpdateBCInvoices(xRequest)
                    Case "UpdateBCBottomLineInvoices" : UpdateBCBottomLineInvoices(xRequest)
                    Case "GetPrintOrderHeaders" : GetPrintOrderHeaders(xRequest)
                    Case "UpdatePrintOrders" : UpdatePrintOrders(xRequest)
                    Case "GetPrintInvoices" : GetPrintInvoices(xRequest)
                    Case "UpdatePrintInvoices" : UpdatePrintInvoices(xRequest)
                    Case "UpdateInteractiveOrders" : UpdateInteractiveOrders(xRequest)
                    Case "UpdateInteractiveInvoices" : UpdateInteractiveInvoices(xRequest)
                    Case "ProjectRollup" : ProjectRollup(xRequest)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rejects old or unreadable client versions by comparing ClientVersion, a plain integer such
    ''' as 159, with the minimum for the major line named by ClientVersionDisplay. When it rejects a
    ''' version it saves the response itself.
    ''' </summary>
    Private Sub VerifyVersion(ByVal xRequest As XmlElement)
        Dim sClientVersion As String = u.OverrideBlank(u.XMLGetAttrValue(xRequest, "ClientVersion"), "0")
        Dim sCurClientVersion As String = u.OverrideBlank(u.XMLGetAttrValue(xRequest, "ClientVersionDisplay"), "not specified")

        ' The track is chosen by the display string alone. Any display value that does not start
        ' with "1.", including one that was never sent, is held to the 2.x minimum.
        If sCurClientVersion.StartsWith("1.") Then
            If IsNumeric(sClientVersion) Then
                'Strata 1.x
                miClientVersion = Convert.ToInt32(sClientVersion)

                ' For example, display "1.6.0" with ClientVersion "160" passes because 160 ≥ 159,
                ' while "158" is rejected. The message equates 159 with 1.5.9.
                If miClientVersion < 159 Then
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "114 - The version of the Strata Link you are using is no longer compatible with Evrebex." & Environment.NewLine &
                                     "Please update your Strata Link software by downloading the current version " & Environment.NewLine &
                                     " from: https://support.example/strata-link-tool.  The minimum Strata Link version required " & Environment.NewLine &
                                     "is 1.5.9.  Your version is " & sCurClientVersion & ".")
                    ' Exit Sub only leaves this method; Page_Load stops further work by finding
                    ' the Error element.
                    xResponseDoc.Save(Response.OutputStream)
                    Exit Sub
                End If
            Else
                'Strata 1.X
                u.XMLAppendChild(xResponseDoc, xResponse, "Error", "114 - The version of the Strata Link you are using is no longer compatible with Evrebex." & Environment.NewLine &
                                 "Please update your Strata Link software by downloading the current version " & Environment.NewLine &
                                 " from: https://support.example/strata-link-tool.  The minimum Strata Link version required " & Environment.NewLine &
                                 "is 1.5.9.  Your version is " & sCurClientVersion & ".")
                xResponseDoc.Save(Response.OutputStream)
                Exit Sub
            End If

        Else
            'Strata 2.X
            If IsNumeric(sClientVersion) Then
                miClientVersion = Convert.ToInt32(sClientVersion)

                ' For example, display "2.7.0" with ClientVersion "270" is rejected because 270 <
                ' 271; "271" or higher passes and is kept for the logging check.
                If miClientVersion < 271 Then
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "114 - The version of the Strata Link you are using is no longer compatible with Evrebex." & Environment.NewLine &
                                     "Please update your Strata Link software by downloading the current version " & Environment.NewLine &
                                     " from:https://support.example/strata-link-tool.  The minimum Strata Link version required " & Environment.NewLine &
                                     "is 2.7.1.  Your version is " & sCurClientVersion & ".")
                    xResponseDoc.Save(Response.OutputStream)
                    Exit Sub
                End If
            Else
                ' A ClientVersion that is not numeric cannot be compared, so it is rejected even
                ' when the display string looks current.
                u.XMLAppendChild(xResponseDoc, xResponse, "Error", "114 - The version of the Strata Link you are using is no longer compatible with Evrebex." & Environment.NewLine &
                     "Please update your Strata Link software by downloading the current version " & Environment.NewLine &
                     " from: https://support.example/strata-link-tool.  The minimum Strata Link version required " & Environment.NewLine &
                     "is 2.7.1.  Your version is " & sCurClientVersion & ".")
                xResponseDoc.Save(Response.OutputStream)
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the posted UserID and Password and returns the user and company keys. Later requests
    ''' send these keys back as CompanyKey and UserKey attributes.
    ''' </summary>
    Private Sub Login(ByVal xRequest As XmlElement)
        Dim sUserID, sPassword As String
        Dim result As ASObject
        Dim oData As DataRow
        Dim encryptPasswords As Boolean = True

        sUserID = u.XMLGetNodeValue(xRequest, "UserID")
        sPassword = u.XMLGetNodeValue(xRequest, "Password")

        result = f.validateLogin(sUserID, sPassword, u.getVersion(), "", encryptPasswords)
        ' Any nonzero ErrorCode counts as a failed login. The failure is recorded under the name
        ' Errors, and the response is still saved.
        If result.Item("ErrorCode") <> 0 Then
            u.XMLAppendChild(xResponseDoc, xResponse, "Errors", "The system could not log in with the specified User ID and Password")
        Else
            mlUserKey = result.Item("UserKey")
            oData = f.GetUserRow(mlUserKey)
            ' The company key is taken from OwnerCompanyKey, with CompanyKey also passed in.
            mlCompanyKey = u.OverrideNull(oData("OwnerCompanyKey"), oData("CompanyKey"))
            u.XMLAppendChild(xResponseDoc, xResponse, "UserKey", mlUserKey)
            u.XMLAppendChild(xResponseDoc, xResponse, "CompanyKey", mlCompanyKey)
        End If

        xResponseDoc.Save(Response.OutputStream)
    End Sub

    ''' <summary>
    ''' Builds a literal from a child node's value, passed through DBSafe, for SQL text and DataView
    ''' RowFilter expressions. For example, ItemID "ABC" gives 'ABC', so the filter becomes ItemID =
    ''' 'ABC'. ItemKey uses AddQuotes False so it compares as a number.
    ''' </summary>
    Private Function dbNode(ByVal xNode As XmlNode, ByVal NodeName As String, Optional ByVal AddQuotes As Boolean = True) As String
        If AddQuotes Then
            Return "'" & u.DBSafe(u.XMLGetNodeValue(xNode, NodeName)) & "'"
        Else
            Return u.DBSafe(u.XMLGetNodeValue(xNode, NodeName))
        End If
    End Function

    ''' <summary>
    ''' Recomputes summary values for the company named in the request, using the All transaction
    ''' type, and returns an empty Response element.
    ''' </summary>
    Private Sub ProjectRollup(ByVal xRequest As XmlElement)
        Dim lCompanyKey As Long = xRequest.GetAttribute("CompanyKey")

        'Call ProjectRollup to update all summary values for the company
        f.ProjectRollup(lCompanyKey, "", ProjectRollupTranType.All, 0, 0, 0, 0, 0, 1)

        xResponseDoc.Save(Response.OutputStream)

    End Sub

#Region " Media Items Sync "

    ''' <summary>
    ''' Returns the company's broadcast items, ItemType 2, as raw DataSet XML rather than inside the
    ''' Response envelope.
    ''' </summary>
    Private Sub GetBCMediaItems(ByVal xRequest As XmlElement)
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@ItemType", SqlDbType.SmallInt, 2)
        ds = d.ExecuteDataset("sptStrataGetItemList")
        ds.WriteXml(Response.OutputStream)
    End Sub

    ''' <summary>
    ''' Applies each child node of the request as an insert or update of a broadcast item. Each node
    ''' is checked against the existing ItemIDs so that no two items of this type in the company
    ''' share an ItemID.
    ''' </summary>
    Private Sub UpdateBCMediaItems(ByVal xRequest As XmlElement)
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        mlUserKey = xRequest.GetAttribute("UserKey")
        Dim oNode As XmlNode
        Dim dvCurrent As DataView
        Dim i As Int16

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@ItemType", SqlDbType.SmallInt, 2)
        ' The existing items are read once, before the loop. Rows inserted earlier in the same
        ' request are not in this view, so two Insert nodes with the same new ItemID both pass the
        ' check.
        dvCurrent = d.ExecuteDataView("sptStrataGetItemList")

        ' The index is an Int16, so a request with more than 32767 child nodes overflows it.
        For i = 0 To xRequest.ChildNodes.Count - 1
            oNode = xRequest.ChildNodes(i)

            d.RemoveParameters(False)

            ' Every child node needs an Action attribute. Any value other than "Insert" is treated
            ' as an update.
            If oNode.Attributes("Action").Value = "Insert" Then
                dvCurrent.RowFilter = "ItemID = " & dbNode(oNode, "ItemID")

                ' An empty view means no existing item of this type already uses the ItemID.
                If dvCurrent.Count = 0 Then
                    ' New items start active, with ItemType 2 and zero unit cost, rate and markup,
                    ' and belong to the request's company.
                    sSQL = "Insert Into tItem (ItemName, ItemID, Active, ItemType, UnitCost, UnitRate, Markup, CompanyKey, LinkID) Values ("
                    sSQL += dbNode(oNode, "ItemName") & ", "
                    sSQL += dbNode(oNode, "ItemID") & ", 1, 2, 0, 0, 0, " & mlCompanyKey & ", " & dbNode(oNode, "LinkID") & ")"

                    d.ExecNonQuery(CommandType.Text, sSQL, True)
                    If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then
                        u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The broadcast item " & u.XMLGetNodeValue(oNode, "ItemName") & " was added")
                    End If

                Else
                    ' Code 9 reports an insert refused because the ItemID is already taken. The
                    ' loop goes on with the remaining nodes.
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "9 - The broadcast item " & u.XMLGetNodeValue(oNode, "ItemName") & " could not be added")
                End If
            Else
                ' The item's own ItemKey is excluded, so keeping an unchanged ItemID does not
                ' count as a clash with itself.
                dvCurrent.RowFilter = "ItemID = " & dbNode(oNode, "ItemID") & " and ItemKey <> " & dbNode(oNode, "ItemKey", False)

                If dvCurrent.Count = 0 Then
                    sSQL = "Update tItem Set ItemName = " & dbNode(oNode, "ItemName") & ", ItemID = " & dbNode(oNode, "ItemID") & ", LinkID = " & dbNode(oNode, "LinkID")
                    ' The WHERE clause also matches CompanyKey, so a node cannot change another
                    ' company's item.
                    sSQL += " Where ItemKey = " & u.SQLKey(u.XMLGetNodeValue(oNode, "ItemKey")) & " and CompanyKey = " & mlCompanyKey

                    d.ExecNonQuery(CommandType.Text, sSQL, True)
                    If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then
                        u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The broadcast item " & u.XMLGetNodeValue(oNode, "ItemName") & " was updated")
                    End If

                Else
                    ' Code 10 reports an update refused because another item already has this
                    ' ItemID.
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "10 - The broadcast item " & u.XMLGetNodeValue(oNode, "ItemName") & " could not be updated")
                End If
            End If
        Next

        ' One save after the loop returns all messages and errors for the batch together.
        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Same as GetBCMediaItems, but for print items, ItemType 1.
    ''' </summary>
    Private Sub GetPrintMediaItems(ByVal xRequest As XmlElement)
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@ItemType", SqlDbType.SmallInt, 1)
        ds = d.ExecuteDataset("sptStrataGetItemList")
        ds.WriteXml(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Mirrors UpdateBCMediaItems for print items: it writes ItemType 1 and reports error codes 12
    ''' (add refused) and 13 (update refused).
    ''' </summary>
    Private Sub UpdatePrintMediaItems(ByVal xRequest As XmlElement)

        mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        mlUserKey = xRequest.GetAttribute("UserKey")
        Dim oNode As XmlNode
        Dim dvCurrent As DataView
        Dim i As Int16

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@ItemType", SqlDbType.SmallInt, 1)
        dvCurrent = d.ExecuteDataView("sptStrataGetItemList")

        For i = 0 To xRequest.ChildNodes.Count - 1
            oNode = xRequest.ChildNodes(i)

            d.RemoveParameters(False)

            ' The same Action rule applies here: only "Insert" adds a row, and any other value
            ' updates.
            If oNode.Attributes("Action").Value = "Insert" Then
                dvCurrent.RowFilter = "ItemID = " & dbNode(oNode, "ItemID")

                If dvCurrent.Count = 0 Then
                    sSQL = "Insert Into tItem (ItemName, ItemID, Active, ItemType, UnitCost, UnitRate, Markup, CompanyKey, LinkID) Values ("
                    sSQL += dbNode(oNode, "ItemName") & ", "
                    sSQL += dbNode(oNode, "ItemID") & ", 1, 1, 0, 0, 0, " & mlCompanyKey & ", " & dbNode(oNode, "LinkID") & ")"

                    d.ExecNonQuery(CommandType.Text, sSQL, True)

                    If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then
                        u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The print item " & u.XMLGetNodeValue(oNode, "ItemName") & " was added")
                    End If

                Else
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "12 - The print item " & u.XMLGetNodeValue(oNode, "ItemName") & " could not be added")
                End If
            Else
                ' The item's own ItemKey is excluded, so an unchanged ItemID passes.
                dvCurrent.RowFilter = "ItemID = " & dbNode(oNode, "ItemID") & " and ItemKey <> " & dbNode(oNode, "ItemKey", False)

                If dvCurrent.Count = 0 Then
                    sSQL = "Update tItem Set ItemName = " & dbNode(oNode, "ItemName") & ", ItemID = " & dbNode(oNode, "ItemID") & ", LinkID = " & dbNode(oNode, "LinkID")
                    sSQL += " Where ItemKey = " & u.SQLKey(u.XMLGetNodeValue(oNode, "ItemKey")) & " and CompanyKey = " & mlCompanyKey

                    d.ExecNonQuery(CommandType.Text, sSQL, True)

                    If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then
                        u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The print item " & u.XMLGetNodeValue(oNode, "ItemName") & " was updated")
                    End If

                Else
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "13 - The print item " & u.XMLGetNodeValue(oNode, "ItemName") & " could not be updated")
                End If
            End If
        Next

        xResponseDoc.Save(Response.OutputStream)

    End Sub

#End Region

#Region " Client/Vendor Sync "

    ''' <summary>
    ''' Returns the company's market list as raw DataSet XML, in the same form as the other Get
    ''' handlers.
    ''' </summary>
    Private Sub GetMarkets(ByVal xRequest As XmlElement)
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        ds = d.ExecuteDataset("sptStrataMediaMarketGetList")
        ds.WriteXml(Response.OutputStream)

    End Sub


#End Region

End Class
End Namespace
