' Receives accounting records posted as XML in the form field "xml" and writes them to the
' database through stored procedures, answering each POST with an XML Response document. Page_Load
' parses the request, reads the root element's Type attribute and passes the root to one handler.
' Login checks credentials and returns the user and company keys; the Add and Update handlers read
' those two keys back from root attributes before inserting GL accounts, vendors, customers,
' employees, items, services, sales taxes, bills or invoices. Every handler appends Error elements
' to the shared page-level response document and ends by saving it to the output stream. Bills and
' invoices insert a header and then its lines inside one database transaction, which is committed
' only when the response still has no child elements.
Imports System.Xml
Imports WJFramework
Imports GALTEVIO.Framework
Imports GALTEVIO.GridCtl
Imports System.Text



Namespace DataExchange

''' <summary>
''' One instance serves one request, so the fields below carry state only from Page_Load to the
''' handler it calls.
''' </summary>
Public Class quickbooks
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Response document for the current request. Page_Load loads it with an empty Response root
    ''' before dispatch, so each handler starts with no child elements.
    ''' </summary>
    Dim xResponseDoc As New XmlDocument
    ''' <summary>
    ''' Root of xResponseDoc. Handlers append Error elements here, and AddBill and AddInvoice treat
    ''' a child count of zero as the sign that every step so far succeeded.
    ''' </summary>
    Dim xResponse As XmlElement
    ''' <summary>
    ''' Set by Login from the validated session, or by the other handlers from the UserKey attribute
    ''' on the request root.
    ''' </summary>
    Dim mlUserKey As Long
    ''' <summary>
    ''' Set by Login from the user row, or by the other handlers from the CompanyKey attribute on
    ''' the request root.
    ''' </summary>
    Dim mlCompanyKey As Long
    Dim ds As DataSet
    Dim sSQL As String

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: The Web Form Designer requires this method call
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Only POST requests are processed; a GET produces no XML from this method.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim xReq As New XmlDocument
        Dim xRoot As XmlElement
        Dim sReqType As String

        If Request.RequestType = "POST" Then

            Dim strMessage As String = Request.Form("xml")
            ' With XmlResolver set to Nothing, LoadXml does not fetch external DTDs or entities
            ' referenced by the posted document.
            xReq.XmlResolver = Nothing
            ' A parse failure is swallowed and xReq stays empty, so the length test below skips
            ' dispatch and no response document is saved.
            Try
                xReq.LoadXml(Request.Form("xml"))
            Catch ex As Exception
                Dim dummy As String = ex.Message
            End Try

            ' Loaded before dispatch so that xResponse is ready for whichever handler runs.
            xResponseDoc.LoadXml("<Response></Response>")

            xResponse = xResponseDoc.DocumentElement

            ' OuterXml is an empty string when LoadXml failed, which is how a malformed post is
            ' filtered out.
            If xReq.OuterXml.Length > 0 Then
                ' Root node
                xRoot = xReq.DocumentElement
                ' The root element must carry a Type attribute; without it Attributes returns
                ' Nothing and reading Value throws.
                sReqType = xRoot.Attributes("Type").Value
                ' Type values are matched exactly and case-sensitively. A value not listed here
                ' runs no handler and writes no response document.
                Select Case sReqType
                    ' Sync Functions
                    Case "Login"
                        ' Login is the only handler that does not read CompanyKey and UserKey from
                        ' root attributes; it produces them.
                        Login(xRoot)
                    Case "AddGLAcct"
                        AddGLAcct(xRoot)
                    Case "UpdateGLAcctParent"
                        UpdateGLAcctParent(xRoot)
                    Case "AddVendor"
                        AddVendor(xRoot)
                    Case "AddCustomer"
                        AddCustomer(xRoot)
                    Case "AddEmployee"
                        AddEmployee(xRoot)
                    Case "AddItem"
                        AddItem(xRoot)
                    Case "AddService"
                        AddService(xRoot)
                    Case "AddSalesTax"
                        AddSalesTax(xRoot)
                    Case "AddBill"
                        AddBill(xRoot)
                    Case "AddInvoice"
                        AddInvoice(xRoot)
                End Select

            End If

        Else
            ' GET
        End If

    End Sub


    ''' <summary>
    ''' Validates the UserID and Password child values with f.validateLogin, passing the version
    ''' from About.getVersion. It writes either an Errors element or the UserKey and CompanyKey
    ''' elements.
    ''' </summary>
    Private Sub Login(ByVal xRequest As XmlElement)
        Dim sUser As String = xmlGetNodeValue(xRequest, "UserID", Nothing)
        Dim sPass As String = xmlGetNodeValue(xRequest, "Password", Nothing)

        Dim oSession As ASObject = f.validateLogin(sUser, sPass, About.getVersion(), "")

        ' A nonzero ErrorCode on the returned session object is treated as a failed login.
        If oSession("ErrorCode") <> 0 Then
            ' Login failure
            XMLAppendChild(xResponseDoc, xResponse, "Errors", "The system could not log in with the specified User ID and Password", False)
        Else
            ' login succeeded
            mlUserKey = oSession("UserKey")
            Dim oUser As DataRow = f.GetUserRow(mlUserKey)
            ' The company key sent back comes from the user row through OverrideNull over
            ' OwnerCompanyKey and CompanyKey. The other handlers later read this value from the
            ' CompanyKey root attribute.
            mlCompanyKey = OverrideNull(oUser.Item("OwnerCompanyKey"), oUser.Item("CompanyKey"))

            XMLAppendChild(xResponseDoc, xResponse, "UserKey", mlUserKey, False)
            XMLAppendChild(xResponseDoc, xResponse, "CompanyKey", mlCompanyKey, False)
        End If

        ' Saved on both the success and the failure path, so a login request always gets a
        ' Response document.
        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Reads the named child value with xmlGetNodeValue and passes it through DBSafe; with
    ''' AddQuotes the result is also wrapped in single quotes. Every call in this page passes False,
    ''' so values reach the parameters unquoted.
    ''' </summary>
    Private Function dbNode(ByVal xNode As XmlNode, ByVal NodeName As String, Optional ByVal AddQuotes As Boolean = True) As String
        If AddQuotes Then
            Return "'" & DBSafe(xmlGetNodeValue(xNode, NodeName, Nothing)) & "'"
        Else
            Return DBSafe(xmlGetNodeValue(xNode, NodeName, Nothing))
        End If
    End Function

    ''' <summary>
    ''' Inserts one GL account from the first child of the request root through sptQBGLAcctInsert;
    ''' any further children are ignored.
    ''' </summary>
    Private Sub AddGLAcct(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim dValue As Double

        ' CLng throws when the attribute is missing, because GetAttribute then returns an empty
        ' string; every handler except Login has this precondition.
        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        ' Only the first child node is read, so the account fields must sit in the root's first
        ' child.
        oChild = xRequest.ChildNodes(0)

        ' Parameters are cleared before each procedure's list is built, here and in every handler,
        ' so that only the names added below are sent with this call.
        moDBHelper.RemoveParameters(False)
        moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
        moDBHelper.AddParameter("@AccountNumber", DBValue(dbNode(oChild, "AccountNumber", False)), 0, 0)
        moDBHelper.AddParameter("@AccountName", DBValue(dbNode(oChild, "AccountName", False)), 0, 0)
        ' The parent is left blank here. UpdateGLAcctParent sets parents afterwards by matching
        ' LinkIDs, so accounts can be posted in any order.
        moDBHelper.AddParameter("@ParentAccountKey", DBValue(""), 0, 0)
        moDBHelper.AddParameter("@AccountType", DBValue(dbNode(oChild, "AccountType", False)), 0, 0)
        moDBHelper.AddParameter("@Rollup", 0, 0, 0)
        moDBHelper.AddParameter("@Description", DBValue(dbNode(oChild, "Description", False)), 0, 0)
        moDBHelper.AddParameter("@BankAccountNumber", DBValue(dbNode(oChild, "BankAccountNumber", False)), 0, 0)
        ' Balance text goes through OverrideBlank and DBValue and then ConvertToDec, which divides
        ' positive values by 100 and rounds to two places: a string of 250075 becomes 2500.75.
        dValue = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild, "CurrentBalance", False), 0, "", 2)), String), 2)
        moDBHelper.AddParameterDec("@CurrentBalance", dValue)
        moDBHelper.AddParameter("@NextCheckNumber", DBValue(dbNode(oChild, "NextCheckNumber", False)), 0, 0)
        moDBHelper.AddParameter("@StatementDate", DBValue(dbNode(oChild, "StatementDate", False)), 0, 0)
        dValue = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild, "StatementBalance", False), 0, "", 2)), String), 2)
        moDBHelper.AddParameterDec("@StatementBalance", dValue)
        moDBHelper.AddParameter("@Active", DBValue(dbNode(oChild, "Active", False)), 0, 0)
        moDBHelper.AddParameter("@LinkID", DBValue(dbNode(oChild, "LinkID", False)), 0, 0)

        ' An exception becomes an Error element carrying its message instead of ending the
        ' request, so the response is still saved below.
        Try
            moDBHelper.ExecNonQuery("sptQBGLAcctInsert")
        Catch ex As Exception
            Dim dummy As String = ex.Message
            XMLAppendChild(xResponseDoc, xResponse, "Error", "The GL Account " + xmlGetNodeValue(oChild, "AccountNumber", Nothing) + " - " + xmlGetNodeValue(oChild, "AccountName", Nothing) + " could not be added.  Details= " + dummy, False)
        End Try

        ' A return of -1 marks an account number that already exists; other negative values add
        ' nothing to the response.
        Select Case moDBHelper.ReturnValue
            Case Is < 0
                Select Case moDBHelper.ReturnValue
                    Case -1
                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The GL Account " + xmlGetNodeValue(oChild, "AccountNumber", Nothing) + " - " + xmlGetNodeValue(oChild, "AccountName", Nothing) + " could not be added, an account with this number already exists", False)
                End Select
        End Select

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Links child accounts to their parents for each child of the request root, where each row
    ''' carries a ChildLinkID and a ParentLinkID. No transaction is opened, so a failed row adds an
    ''' Error while earlier rows stay applied and the loop moves on to the next row.
    ''' </summary>
    Private Sub UpdateGLAcctParent(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim x As Integer

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))

        For x = 0 To xRequest.ChildNodes.Count - 1
            oChild = xRequest.ChildNodes(x)

            moDBHelper.RemoveParameters(False)
            moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
            moDBHelper.AddParameter("@ChildLinkID", DBValue(dbNode(oChild, "ChildLinkID", False)), 0, 0)
            moDBHelper.AddParameter("@ParentLinkID", DBValue(dbNode(oChild, "ParentLinkID", False)), 0, 0)

            Try
                moDBHelper.ExecNonQuery("sptQBGLAcctParentUpdate")
            Catch ex As Exception
                Dim dummy As String = ex.Message
                XMLAppendChild(xResponseDoc, xResponse, "Error", "The child account with LinkID '" & DBValue(dbNode(oChild, "ChildLinkID", False)) & "' could not be added.  Details= " & dummy, False)
            End Try

            ' -2 means the parent LinkID was not found and -1 means the child LinkID was not
            ' found; each is reported by its LinkID.
            Select Case moDBHelper.ReturnValue
                Case Is < 0
                    Select Case moDBHelper.ReturnValue
                        Case -2
                            XMLAppendChild(xResponseDoc, xResponse, "Error", "The parent account with LinkID '" & DBValue(dbNode(oChild, "ParentLinkID", False)) & "' could not be found", False)
                        Case -1
                            XMLAppendChild(xResponseDoc, xResponse, "Error", "The child account with LinkID '" & DBValue(dbNode(oChild, "ChildLinkID", False)) & "' could not be found", False)
                    End Select
            End Select
        Next

        xResponseDoc.Save(Response.OutputStream)

    End Sub


    ''' <summary>
    ''' Inserts a vendor from the first child through sptQBVendorInsert. It splits the two contact
    ''' names into first and last parts and folds several optional fields into a Comments block.
    ''' </summary>
    Private Sub AddVendor(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim sFirstName As String
        Dim sLastName As String

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        oChild = xRequest.ChildNodes(0)

        moDBHelper.RemoveParameters(False)
        moDBHelper.AddParameter("@OwnerCompanyKey", DBValue(mlCompanyKey), 0, 0)
        moDBHelper.AddParameter("@CompanyName", DBValue(dbNode(oChild, "CompanyName", False)), 0, 0)
        moDBHelper.AddParameter("@VendorID", DBValue(dbNode(oChild, "VendorID", False)), 0, 0)
        moDBHelper.AddParameter("@Address1", DBValue(dbNode(oChild, "Address1", False)), 0, 0)
        moDBHelper.AddParameter("@Address2", DBValue(dbNode(oChild, "Address2", False)), 0, 0)
        moDBHelper.AddParameter("@Address3", DBValue(dbNode(oChild, "Address3", False)), 0, 0)
        moDBHelper.AddParameter("@City", DBValue(dbNode(oChild, "City", False)), 0, 0)
        moDBHelper.AddParameter("@State", DBValue(dbNode(oChild, "State", False)), 0, 0)
        moDBHelper.AddParameter("@PostalCode", DBValue(dbNode(oChild, "PostalCode", False)), 0, 0)
        moDBHelper.AddParameter("@Country", DBValue(dbNode(oChild, "Country", False)), 0, 0)
        ' ProcessName resets both outputs before filling them, so reusing sFirstName and sLastName
        ' for the alternate contact below can't carry over parts of the primary contact.
        ProcessName(dbNode(oChild, "PrimaryContact", False), sFirstName, sLastName)
        moDBHelper.AddParameter("@PrimaryContactFirstName", DBValue(sFirstName), 0, 0)
        moDBHelper.AddParameter("@PrimaryContactLastName", DBValue(sLastName), 0, 0)
        moDBHelper.AddParameter("@Phone", DBValue(dbNode(oChild, "Phone", False)), 0, 0)
        moDBHelper.AddParameter("@Fax", DBValue(dbNode(oChild, "Fax", False)), 0, 0)
        moDBHelper.AddParameter("@EINNumber", DBValue(dbNode(oChild, "EINNumber", False)), 0, 0)
        ProcessName(dbNode(oChild, "AltContactName", False), sFirstName, sLastName)
        moDBHelper.AddParameter("@AltContactFirstName", DBValue(sFirstName), 0, 0)
        moDBHelper.AddParameter("@AltContactLastName", DBValue(sLastName), 0, 0)
        moDBHelper.AddParameter("@Ind1099", DBValue(dbNode(oChild, "Ind1099", False)), 0, 0)
        moDBHelper.AddParameter("@FATCAFilingRequirement", DBValue(dbNode(oChild, "FATCAFilingRequirement", False)), 0, 0)
        ' Each optional field adds a labelled line only when it is non-blank after trimming, in a
        ' fixed order. With TermsName set to Net 30 and the others blank, Comments is "Terms: Net
        ' 30" followed by a newline; with none of them set it is an empty string.
        Dim sComments As New StringBuilder
        If Len(Trim(dbNode(oChild, "VendorType", False))) > 0 Then
            sComments.Append("Vendor Type: " + Trim(dbNode(oChild, "VendorType", False)) + Environment.NewLine)
        End If
        If Len(Trim(dbNode(oChild, "NameOnCheck", False))) > 0 Then
            sComments.Append("Name On Check: " + Trim(dbNode(oChild, "NameOnCheck", False)) + Environment.NewLine)
        End If
        If Len(Trim(dbNode(oChild, "Email", False))) > 0 Then
            sComments.Append("Email: " + Trim(dbNode(oChild, "Email", False)) + Environment.NewLine)
        End If
        If Len(Trim(dbNode(oChild, "TermsName", False))) > 0 Then
            sComments.Append("Terms: " + Trim(dbNode(oChild, "TermsName", False)) + Environment.NewLine)
        End If
        If Len(Trim(dbNode(oChild, "AltPhone", False))) > 0 Then
            sComments.Append("Alt Phone: " + Trim(dbNode(oChild, "AltPhone", False)) + Environment.NewLine)
        End If
        moDBHelper.AddParameter("@Comments", sComments.ToString, 0, 0)
        ' Email and AltPhone are sent as their own parameters as well as appearing in Comments.
        moDBHelper.AddParameter("@AltPhone", DBValue(dbNode(oChild, "AltPhone", False)), 0, 0)
        moDBHelper.AddParameter("@Email", DBValue(dbNode(oChild, "Email", False)), 0, 0)
        moDBHelper.AddParameter("@LinkID", DBValue(dbNode(oChild, "LinkID", False)), 0, 0)

        Try
            moDBHelper.ExecNonQuery("sptQBVendorInsert")
        Catch ex As Exception
            Dim dummy As String = ex.Message
            XMLAppendChild(xResponseDoc, xResponse, "Error", "The Vendor " + xmlGetNodeValue(oChild, "VendorID", Nothing) + " could not be added.  Details= " + dummy, False)
        End Try

        ' -1 means a vendor with this VendorID already exists.
        Select Case moDBHelper.ReturnValue
            Case Is < 0
                Select Case moDBHelper.ReturnValue
                    Case -1
                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The Vendor " + xmlGetNodeValue(oChild, "VendorID", Nothing) + " could not be added, a vendor with this ID already exists", False)
                End Select
        End Select

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Inserts a customer from the first child through sptQBCustomerInsert. The B-prefixed fields
    ''' form a second address set, sent alongside the main address.
    ''' </summary>
    Private Sub AddCustomer(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim sFirstName As String
        Dim sLastName As String

        Dim sComments As New StringBuilder

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        oChild = xRequest.ChildNodes(0)

        moDBHelper.RemoveParameters(False)
        moDBHelper.AddParameter("@OwnerCompanyKey", DBValue(mlCompanyKey), 0, 0)
        moDBHelper.AddParameter("@CompanyName", DBValue(dbNode(oChild, "CompanyName", False)), 0, 0)
        moDBHelper.AddParameter("@CustomerID", DBValue(dbNode(oChild, "CustomerID", False)), 0, 0)
        moDBHelper.AddParameter("@Address1", DBValue(dbNode(oChild, "Address1", False)), 0, 0)
        moDBHelper.AddParameter("@Address2", DBValue(dbNode(oChild, "Address2", False)), 0, 0)
        moDBHelper.AddParameter("@Address3", DBValue(dbNode(oChild, "Address3", False)), 0, 0)
        moDBHelper.AddParameter("@City", DBValue(dbNode(oChild, "City", False)), 0, 0)
        moDBHelper.AddParameter("@State", DBValue(dbNode(oChild, "State", False)), 0, 0)
        moDBHelper.AddParameter("@PostalCode", DBValue(dbNode(oChild, "PostalCode", False)), 0, 0)
        moDBHelper.AddParameter("@Country", DBValue(dbNode(oChild, "Country", False)), 0, 0)
        moDBHelper.AddParameter("@BAddress1", DBValue(dbNode(oChild, "BAddress1", False)), 0, 0)
        moDBHelper.AddParameter("@BAddress2", DBValue(dbNode(oChild, "BAddress2", False)), 0, 0)
        moDBHelper.AddParameter("@BAddress3", DBValue(dbNode(oChild, "BAddress3", False)), 0, 0)
        moDBHelper.AddParameter("@BCity", DBValue(dbNode(oChild, "BCity", False)), 0, 0)
        moDBHelper.AddParameter("@BState", DBValue(dbNode(oChild, "BState", False)), 0, 0)
        moDBHelper.AddParameter("@BPostalCode", DBValue(dbNode(oChild, "BPostalCode", False)), 0, 0)
        moDBHelper.AddParameter("@BCountry", DBValue(dbNode(oChild, "BCountry", False)), 0, 0)
        ProcessName(dbNode(oChild, "PrimaryContact", False), sFirstName, sLastName)
        moDBHelper.AddParameter("@PrimaryContactFirstName", DBValue(sFirstName), 0, 0)
        moDBHelper.AddParameter("@PrimaryContactLastName", DBValue(sLastName), 0, 0)
        moDBHelper.AddParameter("@Phone", DBValue(dbNode(oChild, "Phone", False)), 0, 0)
        moDBHelper.AddParameter("@Fax", DBValue(dbNode(oChild, "Fax", False)), 0, 0)
        moDBHelper.AddParameter("@Email", DBValue(dbNode(oChild, "Email", False)), 0, 0)
        ProcessName(dbNode(oChild, "AltContact", False), sFirstName, sLastName)
        moDBHelper.AddParameter("@AltContactFirstName", DBValue(sFirstName), 0, 0)
        moDBHelper.AddParameter("@AltContactLastName", DBValue(sLastName), 0, 0)
        moDBHelper.AddParameter("@AltPhone", DBValue(dbNode(oChild, "AltPhone", False)), 0, 0)
        ' Account manager names are sent blank; the AccountManager value is kept only as initials
        ' inside Comments.
        moDBHelper.AddParameter("@AccountManagerFirstName", DBValue(""), 0, 0)
        moDBHelper.AddParameter("@AccountManagerLastName", DBValue(""), 0, 0)
        ' This line is added even when AccountManager is blank, so Comments always holds at least
        ' the label and a newline.
        sComments.Append("Account Manager Initials: " + Trim(dbNode(oChild, "AccountManager", False)) + Environment.NewLine)
        moDBHelper.AddParameter("@Comments", sComments.ToString, 0, 0)
        moDBHelper.AddParameter("@LinkID", DBValue(dbNode(oChild, "LinkID", False)), 0, 0)

        Try
            moDBHelper.ExecNonQuery("sptQBCustomerInsert")
        Catch ex As Exception
            Dim dummy As String = ex.Message
            XMLAppendChild(xResponseDoc, xResponse, "Error", "The Customer " + xmlGetNodeValue(oChild, "CustomerID", Nothing) + " could not be added.  Details= " + dummy, False)
        End Try

        ' -1 means a customer with this CustomerID already exists.
        Select Case moDBHelper.ReturnValue
            Case Is < 0
                Select Case moDBHelper.ReturnValue
                    Case -1
                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The Customer " + xmlGetNodeValue(oChild, "CustomerID", Nothing) + " could not be added, a customer with this ID already exists", False)
                End Select
        End Select

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Inserts an employee from the first child through sptQBEmployeeInsert, splitting EmployeeName
    ''' into the first and last name parameters.
    ''' </summary>
    Private Sub AddEmployee(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim sFirstName As String
        Dim sLastName As String

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        oChild = xRequest.ChildNodes(0)

        moDBHelper.RemoveParameters(False)
        moDBHelper.AddParameter("@OwnerCompanyKey", DBValue(mlCompanyKey), 0, 0)
        moDBHelper.AddParameter("@SystemID", DBValue(dbNode(oChild, "SystemID", False)), 0, 0)
        moDBHelper.AddParameter("@Phone1", DBValue(dbNode(oChild, "Phone1", False)), 0, 0)
        moDBHelper.AddParameter("@Phone2", DBValue(dbNode(oChild, "Phone2", False)), 0, 0)
        moDBHelper.AddParameter("@Email", DBValue(dbNode(oChild, "Email", False)), 0, 0)
        ' The first space-separated word becomes the first name and the rest becomes the last
        ' name, so First Middle Last gives First and Middle Last.
        ProcessName(dbNode(oChild, "EmployeeName", False), sFirstName, sLastName)
        moDBHelper.AddParameter("@FirstName", DBValue(sFirstName), 0, 0)
        moDBHelper.AddParameter("@LastName", DBValue(sLastName), 0, 0)
        moDBHelper.AddParameter("@LinkID", DBValue(dbNode(oChild, "LinkID", False)), 0, 0)

        Try
            moDBHelper.ExecNonQuery("sptQBEmployeeInsert")
        Catch ex As Exception
            Dim dummy As String = ex.Message
            XMLAppendChild(xResponseDoc, xResponse, "Error", "The Customer " + xmlGetNodeValue(oChild, "CustomerID", Nothing) + " could not be added.  Details= " + dummy, False)
        End Try

        Select Case moDBHelper.ReturnValue
            Case Is < 0
                Select Case moDBHelper.ReturnValue
                    Case -1
                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The Customer " + xmlGetNodeValue(oChild, "CustomerID", Nothing) + " could not be added, a customer with this ID already exists", False)
                End Select
        End Select

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Inserts an item through sptQBItemInsert. UnitCost and UnitRate are scaled by ConvertToDec,
    ''' and the expense and sales accounts are passed as LinkID text rather than as keys.
    ''' </summary>
    Private Sub AddItem(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim dValue As Double
        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        oChild = xRequest.ChildNodes(0)

        moDBHelper.RemoveParameters(False)
        moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
        moDBHelper.AddParameter("@ItemID", DBValue(dbNode(oChild, "ItemID", False)), 0, 0)
        moDBHelper.AddParameter("@ItemName", DBValue(dbNode(oChild, "ItemName", False)), 0, 0)
        moDBHelper.AddParameter("@StandardDescription", DBValue(dbNode(oChild, "Description", False)), 0, 0)
        ' A UnitCost string of 1999 reaching ConvertToDec is sent as 19.99.
        dValue = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild, "UnitCost", False), 0, "", 2)), String), 2)
        moDBHelper.AddParameterDec("@UnitCost", dValue)
        dValue = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild, "UnitRate", False), 0, "", 2)), String), 2)
        moDBHelper.AddParameterDec("@UnitRate", dValue)
        moDBHelper.AddParameter("@ExpenseAccountLinkID", DBValue(dbNode(oChild, "ExpenseAccountLinkID", False)), 0, 0)
        moDBHelper.AddParameter("@SalesAccountLinkID", DBValue(dbNode(oChild, "SalesAccountLinkID", False)), 0, 0)
        moDBHelper.AddParameter("@LinkID", DBValue(dbNode(oChild, "LinkID", False)), 0, 0)


        Try
            moDBHelper.ExecNonQuery("sptQBItemInsert")
        Catch ex As Exception
            Dim dummy As String = ex.Message
            XMLAppendChild(xResponseDoc, xResponse, "Error", "The Item " + xmlGetNodeValue(oChild, "ItemID", Nothing) + " could not be added.  Details= " + dummy, False)
        End Try

        ' -1 means an item with this ItemID already exists.
        Select Case moDBHelper.ReturnValue
            Case Is < 0
                Select Case moDBHelper.ReturnValue
                    Case -1
                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The Item " + xmlGetNodeValue(oChild, "ItemID", Nothing) + " could not be added, an item with this ID already exists", False)
                End Select
        End Select

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Inserts a service code through sptQBServiceInsert, with one hourly rate and the LinkID of
    ''' its GL account.
    ''' </summary>
    Private Sub AddService(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim dValue As Double

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        oChild = xRequest.ChildNodes(0)

        moDBHelper.RemoveParameters(False)
        moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
        moDBHelper.AddParameter("@ServiceCode", DBValue(dbNode(oChild, "ServiceCode", False)), 0, 0)
        moDBHelper.AddParameter("@Description", DBValue(dbNode(oChild, "Description", False)), 0, 0)
        ' HourlyRate1 is scaled like the other money fields, so 7500 reaching ConvertToDec is sent
        ' as 75.
        dValue = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild, "HourlyRate1", False), 0, "", 2)), String), 2)
        moDBHelper.AddParameterDec("@HourlyRate1", dValue)
        moDBHelper.AddParameter("@GLAccountLinkID", DBValue(dbNode(oChild, "GLAccountLinkID", False)), 0, 0)
        moDBHelper.AddParameter("@LinkID", DBValue(dbNode(oChild, "LinkID", False)), 0, 0)


        Try
            moDBHelper.ExecNonQuery("sptQBServiceInsert")
        Catch ex As Exception
            Dim dummy As String = ex.Message
            XMLAppendChild(xResponseDoc, xResponse, "Error", "The Service " + xmlGetNodeValue(oChild, "ServiceCode", Nothing) + " could not be added.  Details= " + dummy, False)
        End Try

        ' -1 means the service code already exists.
        Select Case moDBHelper.ReturnValue
            Case Is < 0
                Select Case moDBHelper.ReturnValue
                    Case -1
                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The Service " + xmlGetNodeValue(oChild, "ServiceCode", Nothing) + " could not be added, a service with this code already exists", False)
                End Select
        End Select

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Inserts a sales tax from the first child through sptQBSalesTaxInsert.
    ''' </summary>
    Private Sub AddSalesTax(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim dValue As Double

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        oChild = xRequest.ChildNodes(0)

        moDBHelper.RemoveParameters(False)
        moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
        moDBHelper.AddParameter("@SalesTaxID", DBValue(dbNode(oChild, "SalesTaxID", False)), 0, 0)
        moDBHelper.AddParameter("@Description", DBValue(dbNode(oChild, "Description", False)), 0, 0)
        ' TaxRate goes through ConvertPercDbl, which does not divide by 100, so text of 7.25 is
        ' sent as 7.25; blank or non-numeric text is sent as 0.
        dValue = ConvertPercDbl(dbNode(oChild, "TaxRate", False))
        moDBHelper.AddParameter("@TaxRate", dValue, 0, 0)
        moDBHelper.AddParameter("@LinkID", DBValue(dbNode(oChild, "LinkID", False)), 0, 0)

        Try
            moDBHelper.ExecNonQuery("sptQBSalesTaxInsert")
        Catch ex As Exception
            Dim dummy As String = ex.Message
            XMLAppendChild(xResponseDoc, xResponse, "Error", "The Sales Tax " + xmlGetNodeValue(oChild, "SalesTaxID", Nothing) + " could not be added.  Details= " + dummy, False)
        End Try

        Select Case moDBHelper.ReturnValue
            Case Is < 0
                Select Case moDBHelper.ReturnValue
                    Case -1
                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The Sales Tax " + xmlGetNodeValue(oChild, "SalesTaxID", Nothing) + " could not be added, a sales tax with this id already exists", False)
                End Select
        End Select

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Inserts a bill header through sptQBVoucherInsert, then its expense lines, then its item
    ''' lines, all in one transaction begun here. Each stage runs only while the response has no
    ''' child elements, and the same test decides between commit and rollback.
    ''' </summary>
    Private Sub AddBill(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim lVoucherKey As Integer
        Dim dCost As Double
        Dim x As Integer
        Dim oLines As XmlNode
        Dim oChild2 As XmlNode
        Dim sTranType As String
        Dim sDescription As String
        Dim sTerms As String

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))

        'will always be only one header
        oChild = xRequest.ChildNodes(0)
        ' Begun before the header insert so that the header and every line are committed or rolled
        ' back together.
        moDBHelper.BeginTransaction()

        moDBHelper.RemoveParameters(False)
        ' TranType is used in messages and to set the sign of amounts; only the exact value Credit
        ' negates costs.
        sTranType = dbNode(oChild, "TranType", False)

        moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
        moDBHelper.AddParameter("@UserKey", DBValue(mlUserKey), 0, 0)
        moDBHelper.AddParameter("@InvoiceNumber", DBValue(dbNode(oChild, "InvoiceNumber", False)), 0, 0)
        moDBHelper.AddParameter("@TransactionDate", DBValue(dbNode(oChild, "TransactionDate", False)), 0, 0)
        moDBHelper.AddParameter("@DueDate", DBValue(dbNode(oChild, "DueDate", False)), 0, 0)
        moDBHelper.AddParameter("@VendorID", DBValue(dbNode(oChild, "VendorID", False)), 0, 0)
        ' A non-empty TermsName is placed before the description on its own line: TermsName Net 30
        ' with Description Office supplies gives "Terms: Net 30", a newline, then "Office
        ' supplies".
        sTerms = dbNode(oChild, "TermsName", False)
        If sTerms.Length > 0 Then sDescription = "Terms: " + sTerms + Environment.NewLine
        sDescription = sDescription + dbNode(oChild, "Description", False)
        moDBHelper.AddParameter("@Description", sDescription, 0, 0)
        moDBHelper.AddParameter("@LinkID", DBValue(dbNode(oChild, "LinkID", False)), 0, 0)
        moDBHelper.AddParameter("@APAccountID", DBValue(dbNode(oChild, "APAccountID", False)), 0, 0)

        Try

            moDBHelper.ExecNonQuery("sptQBVoucherInsert")
            ' The header procedure signals failure with negative values: -10 for an unknown vendor
            ' and -1 for a duplicate bill number. Any other value is the new voucher key, which
            ' every line below uses.
            Select Case moDBHelper.ReturnValue
                Case Is < 0
                    Select Case moDBHelper.ReturnValue
                        Case -10
                            XMLAppendChild(xResponseDoc, xResponse, "Error", "The vendor for " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + " could not be found.  The " + sTranType + " could not be added", False)
                        Case -1
                            XMLAppendChild(xResponseDoc, xResponse, "Error", "A bill with the number " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + " already exists.  The " + sTranType + " could not be added", False)
                    End Select

                Case Else
                    lVoucherKey = moDBHelper.ReturnValue()

            End Select

        Catch ex As Exception
            ' An exception here also adds an Error, which skips both line loops and leads to
            ' rollback.
            XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + " " + ex.Message.ToString, False)
        End Try

        'if the bill insert is successful, loop through all the expense lines and insert them
        If xResponse.ChildNodes.Count = 0 Then
            ' Only the ExpenseLineItems element under the header is read; if it is absent, no
            ' expense lines are inserted and the item stage still runs.
            oLines = oChild.SelectSingleNode("ExpenseLineItems")
            'there has to be a header, or the lineitems couldn't exist, so it shouldn't be necessary
            'to check for an xml element with the Nothing function, but just in case
            If IsNothing(oLines) = False Then
                ' The loop ends at the first line whose procedure returns a negative value or
                ' throws, so later lines are not tried.
                For x = 0 To oLines.ChildNodes.Count - 1
                    oChild2 = oLines.ChildNodes(x)

                    moDBHelper.RemoveParameters(False)
                    moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
                    ' lVoucherKey is the value the header insert returned; lines reach this point
                    ' only when the header added no Error.
                    moDBHelper.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
                    moDBHelper.AddParameter("@ClientID", DBValue(dbNode(oChild2, "ClientID", False)), 0, 0)
                    moDBHelper.AddParameter("@ExpenseAccountID", DBValue(dbNode(oChild2, "ExpenseAccountID", False)), 0, 0)
                    dCost = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild2, "TotalCost", False), 0, "", 2)), String), 2)
                    ' A TotalCost that ConvertToDec turns into 45.5 is sent as -45.5 when TranType
                    ' is Credit.
                    If sTranType = "Credit" Then dCost = dCost * -1
                    moDBHelper.AddParameterDec("@TotalCost", dCost)
                    moDBHelper.AddParameter("@ShortDescription", DBValue(dbNode(oChild2, "ShortDescription", False)), 0, 0)

                    Try
                        moDBHelper.ExecNonQuery("sptQBVoucherExpenseInsert")
                        Select Case moDBHelper.ReturnValue
                            Case Is < 0
                                ' -11 is an unknown expense account, -10 an unknown client, and -3
                                ' to -1 share a generic message.
                                Select Case moDBHelper.ReturnValue
                                    Case -11
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The expense line could not be added for " + sTranType + " '" + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + "', the expense account could not be found", False)
                                    Case -10
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The expense line could not be added for " + sTranType + " '" + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + "', the client does not exist", False)
                                    Case -3 To -1
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The expense line could not be added for " + sTranType + " '" + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + "'", False)
                                End Select
                                Exit For

                        End Select

                    Catch ex As Exception
                        ' The exception message is recorded as it stands, without the bill number.
                        XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                        Exit For
                    End Try

                Next x
            End If

        End If

        'if the bill insert is successful, loop through all the item lines and insert them
        If xResponse.ChildNodes.Count = 0 Then
            ' Item lines are tried only when the header and every expense line succeeded, because
            ' any Error added above leaves the child count above zero.
            oLines = oChild.SelectSingleNode("ItemLineItems")
            'there has to be a header, or the lineitems couldn't exist, so it shouldn't be necessary
            'to check for an xml element with the Nothing function, but just in case
            If IsNothing(oLines) = False Then
                For x = 0 To oLines.ChildNodes.Count - 1
                    oChild2 = oLines.ChildNodes(x)

                    moDBHelper.RemoveParameters(False)
                    moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
                    moDBHelper.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
                    moDBHelper.AddParameter("@ClientID", DBValue(dbNode(oChild2, "ClientID", False)), 0, 0)
                    moDBHelper.AddParameter("@ItemID", DBValue(dbNode(oChild2, "ItemID", False)), 0, 0)
                    dCost = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild2, "UnitCost", False), 0, "", 2)), String), 2)
                    If sTranType = "Credit" Then dCost = dCost * -1
                    moDBHelper.AddParameterDec("@UnitCost", dCost)
                    ' Quantity is rounded to three places instead of two and is never negated;
                    ' only the unit and total costs change sign for a Credit.
                    dCost = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild2, "Quantity", False), 0, "", 2)), String), 3)
                    moDBHelper.AddParameterDec("@Quantity", dCost)
                    dCost = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild2, "TotalCost", False), 0, "", 2)), String), 2)
                    If sTranType = "Credit" Then dCost = dCost * -1
                    moDBHelper.AddParameterDec("@TotalCost", dCost)
                    moDBHelper.AddParameter("@ShortDescription", DBValue(dbNode(oChild2, "ShortDescription", False)), 0, 0)

                    Try
                        moDBHelper.ExecNonQuery("sptQBVoucherItemInsert")
                        Select Case moDBHelper.ReturnValue
                            Case Is < 0
                                ' -11 is an unknown item, -10 an unknown client, and -3 to -1
                                ' share a generic message.
                                Select Case moDBHelper.ReturnValue
                                    Case -11
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The item line could not be added for " + sTranType + " '" + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + "', the item could not be found", False)
                                    Case -10
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The item line could not be added for " + sTranType + " '" + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + "', the client does not exist", False)
                                    Case -3 To -1
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The item line could not be added for " + sTranType + " '" + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + "'", False)
                                End Select
                                Exit For

                        End Select

                    Catch ex As Exception
                        XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                        Exit For
                    End Try

                Next x
            End If

        End If

        'if nothing failed commit the transaction
        If xResponse.ChildNodes.Count = 0 Then
            ' Committed only when no stage appended an Error; otherwise every insert made for this
            ' bill is rolled back.
            moDBHelper.CommitTransaction()
        Else
            moDBHelper.RollbackTransaction()
        End If

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Inserts an invoice header through sptQBInvoiceInsert, then its item lines through
    ''' sptQBInvoiceLineInsert, then recalculates the invoice with sptInvoiceRecalcAmounts. All of
    ''' this runs in one transaction, committed only when no Error element was added.
    ''' </summary>
    Private Sub AddInvoice(ByVal xRequest As XmlElement)
        Dim oChild As XmlNode
        Dim lInvoiceKey As Integer
        Dim dAmount As Double
        Dim x As Integer
        Dim oLines As XmlNode
        Dim oChild2 As XmlNode
        Dim sTranType As String

        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))

        'will always be only one header
        oChild = xRequest.ChildNodes(0)
        moDBHelper.BeginTransaction()

        moDBHelper.RemoveParameters(False)
        sTranType = dbNode(oChild, "TranType", False)

        moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
        moDBHelper.AddParameter("@UserKey", DBValue(mlUserKey), 0, 0)
        moDBHelper.AddParameter("@InvoiceNumber", DBValue(dbNode(oChild, "InvoiceNumber", False)), 0, 0)
        moDBHelper.AddParameter("@TransactionDate", DBValue(dbNode(oChild, "TransactionDate", False)), 0, 0)
        moDBHelper.AddParameter("@DueDate", DBValue(dbNode(oChild, "DueDate", False)), 0, 0)
        moDBHelper.AddParameter("@ClientID", DBValue(dbNode(oChild, "ClientID", False)), 0, 0)
        moDBHelper.AddParameter("@HeaderComment", DBValue(dbNode(oChild, "HeaderComment", False)), 0, 0)
        moDBHelper.AddParameter("@ARAccountID", DBValue(dbNode(oChild, "ARAccountID", False)), 0, 0)
        moDBHelper.AddParameter("@LinkID", DBValue(dbNode(oChild, "LinkID", False)), 0, 0)

        Try

            moDBHelper.ExecNonQuery("sptQBInvoiceInsert")
            ' -1 is a duplicate invoice number, -10 an unknown customer and -11 an unknown AR
            ' account; any other value is the new invoice key.
            Select Case moDBHelper.ReturnValue
                Case Is < 0
                    Select Case moDBHelper.ReturnValue
                        Case -1
                            XMLAppendChild(xResponseDoc, xResponse, "Error", "An invoice with the number " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + " already exists.  The " + sTranType + " could not be added", False)
                        Case -10
                            XMLAppendChild(xResponseDoc, xResponse, "Error", "The customer for " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + " could not be found.  The " + sTranType + " could not be added", False)
                        Case -11
                            XMLAppendChild(xResponseDoc, xResponse, "Error", "The Accounts Receivable account for " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + " could not be found.  The " + sTranType + " could not be added", False)
                    End Select
                Case Else
                    lInvoiceKey = moDBHelper.ReturnValue()
            End Select

        Catch ex As Exception
            XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + " " + ex.Message.ToString, False)
        End Try

        'if invoice insert is successful, loop through all the invoice lines and insert them
        If xResponse.ChildNodes.Count = 0 Then
            ' Invoices read only ItemLineItems; there is no separate expense section.
            oLines = oChild.SelectSingleNode("ItemLineItems")
            'there has to be a header, or the lineitems couldn't exist, so it shouldn't be necessary
            'to check for an xml element with the Nothing function, but just in case
            If IsNothing(oLines) = False Then
                For x = 0 To oLines.ChildNodes.Count - 1
                    oChild2 = oLines.ChildNodes(x)

                    moDBHelper.RemoveParameters(False)
                    moDBHelper.AddParameter("@CompanyKey", DBValue(mlCompanyKey), 0, 0)
                    ' lInvoiceKey is the value the header insert returned; lines reach this point
                    ' only when the header added no Error.
                    moDBHelper.AddParameter("@InvoiceKey", lInvoiceKey, 0, 0)
                    moDBHelper.AddParameter("@LineSubject", DBValue(dbNode(oChild2, "LineSubject", False)), 0, 0)
                    moDBHelper.AddParameter("@LineDescription", DBValue(dbNode(oChild2, "LineDescription", False)), 0, 0)
                    dAmount = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild2, "UnitAmount", False), 0, "", 2)), String), 2)
                    ' For a Credit the unit amount is negated, so 120 from ConvertToDec is sent as
                    ' -120.
                    If sTranType = "Credit" Then dAmount = dAmount * -1
                    moDBHelper.AddParameterDec("@UnitAmount", dAmount)
                    dAmount = ConvertToDec(CType(DBValue(OverrideBlank(dbNode(oChild2, "Quantity", False), 0, "", 2)), String), 3)
                    moDBHelper.AddParameterDec("@Quantity", DBValue(OverrideBlank(dbNode(oChild2, "Quantity", False), 0, "", 2)))
                    moDBHelper.AddParameter("@ItemID", DBValue(dbNode(oChild2, "ItemID", False)), 0, 0)

                    Try
                        moDBHelper.ExecNonQuery("sptQBInvoiceLineInsert")
                        Select Case moDBHelper.ReturnValue
                            Case Is < 0
                                ' -10 is an unknown item. -100, -101, -201 and -301 reject a line
                                ' that would overapply a credit, make a credit positive, overapply
                                ' an advance billing or overpay the invoice.
                                Select Case moDBHelper.ReturnValue
                                    Case -10
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The line could not be added for " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + ", the item does not exist", False)
                                    Case -100
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The line could not be added for " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + ", it will cause an overapplied credit", False)
                                    Case -101
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The line could not be added for " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + ", it will make this a positive invoice when the invoices is applied as a credit", False)
                                    Case -201
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The line could not be added for " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + ", it will will cause an overapplied Advance Billing", False)
                                    Case -301
                                        XMLAppendChild(xResponseDoc, xResponse, "Error", "The line could not be added for " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + ", it will will cause the invoice to be overpaid", False)
                                End Select
                                Exit For
                        End Select

                    Catch ex As Exception
                        XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                        Exit For
                    End Try

                Next x
                ' The recalculation runs once after the loop whenever ItemLineItems exists, even
                ' if the loop ended early on an error. Its own failure also adds an Error and so
                ' forces rollback.
                Try
                    moDBHelper.RemoveParameters(False)
                    moDBHelper.AddParameter("@InvoiceKey", lInvoiceKey, 0, 0)

                    moDBHelper.ExecNonQuery("sptInvoiceRecalcAmounts")
                Catch ex As Exception
                    XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on " + sTranType + " " + xmlGetNodeValue(oChild, "InvoiceNumber", Nothing) + " " + ex.Message.ToString, False)
                End Try

            End If

        End If

        'if nothing failed commit the transaction
        If xResponse.ChildNodes.Count = 0 Then
            ' Committed only when the header, every line and the recalculation added no Error;
            ' otherwise all of the invoice's inserts are rolled back.
            moDBHelper.CommitTransaction()
        Else
            moDBHelper.RollbackTransaction()
        End If

        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Splits a full name at single spaces: the first piece becomes firstName, and the remaining
    ''' pieces joined with spaces become lastName. Both outputs are reset to empty first, and an
    ''' empty or all-space input leaves them empty.
    ''' </summary>
    Private Sub ProcessName(ByVal fullName As String, ByRef firstName As String, ByRef lastName As String)

        fullName = Trim(fullName)
        firstName = ""
        lastName = ""
        If fullName.Length > 0 Then
            ' Runs of spaces produce empty pieces, which add extra spaces to lastName; the Trim
            ' below removes them only at the ends, so First  Last gives Last.
            Dim nameParts() As String = Split(fullName, " ")
            Dim x As Integer
            For x = 0 To UBound(nameParts)
                If x = 0 Then
                    firstName = nameParts(x)
                Else
                    lastName = lastName + " " + nameParts(x)
                End If
            Next
            ' A single-word name leaves lastName empty.
            lastName = Trim(lastName)
        Else
            firstName = ""
            lastName = ""
        End If

    End Sub

    ' Converts detail percent to decimal
    Private Function ConvertToDec(ByVal input As String, ByVal decPlaces As Integer) As Double

        ' Returns 0 for empty text or text that can't convert to Double. A positive value is
        ' divided by 100 and rounded to decPlaces, so 1999 with two places gives 19.99 and 1500
        ' with three gives 15; zero and negative values are returned unscaled.
        Dim decInput As Double = 0
        If input.Length = 0 Then
            Return 0
        End If

        ' Make sure the input is a number.
        Try
            ' The implicit String-to-Double conversion throws on non-numeric text, and the Catch
            ' turns that into 0.
            decInput = input
        Catch ex As Exception
            Return 0
        End Try

        If decInput > 0 Then
            ' Math.Round uses its default round-half-to-even rule at a midpoint.
            decInput = Math.Round(decInput / 100, decPlaces)

        End If

        Return decInput

    End Function

    Private Function ConvertPercDbl(ByVal input As String) As Double

        ' Handles blank and non-numeric input the same way as ConvertToDec, but returns the number
        ' as parsed, with no scaling or rounding.
        Dim decInput As Double = 0

        If input.Length = 0 Then
            Return 0
        End If

        ' Make sure the input is a number.
        Try
            ' The implicit conversion throws on non-numeric text, and the Catch turns that into 0.
            decInput = input
        Catch ex As Exception
            Return 0
        End Try

        Return decInput

    End Function


End Class
End Namespace
