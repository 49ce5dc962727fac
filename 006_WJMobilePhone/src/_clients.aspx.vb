Imports com.TheSilentGroup.Fluorine

Public Class clients
    Inherits GALTEVIO.Framework.MobilePage
    Protected action As String, clientList As String = "", mlClientKey As Long, address As String = "", msReturnData As String = ""
    Private company As New GALTEVIO.Modules.sales.Company()
    Protected listID As String = "Company", mf As New WJMobile.Framework.Functions

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim co As New GALTEVIO.Modules.sales.Company

        If Not initRequest(True) Then Exit Sub

        loadSession()

        mlClientKey = u.OverrideBlank(parms("CompanyKey"), 0, "")
        Select Case methodName
            Case "search"
                searchClients()
            Case "loadCompany"
                loadData(True)
            Case "invoiceList"
                d.RemoveParameters(False)
                Dim dtr As Data.DataTable
                If u.OverrideBlank(parms("OpenOnly"), 0, "") = 1 Then
                    dtr = d.ExecuteDataTable(CommandType.Text, "SELECT InvoiceKey, InvoiceNumber, InvoiceDate, InvoiceTotalAmount, InvoiceTotalAmount - AmountReceived as OpenAmount, p.ProjectNumber, p.ProjectName  FROM tInvoice i (nolock) left outer join tProject p (nolock) on i.ProjectKey = p.ProjectKey WHERE ABS(InvoiceTotalAmount - AmountReceived) > 0 AND i.ClientKey = " & mlClientKey & " Order By InvoiceDate")
                Else
                    dtr = d.ExecuteDataTable(CommandType.Text, "SELECT InvoiceKey, InvoiceNumber, InvoiceDate, InvoiceTotalAmount, InvoiceTotalAmount - AmountReceived as OpenAmount, p.ProjectNumber, p.ProjectName  FROM tInvoice i (nolock) left outer join tProject p (nolock) on i.ProjectKey = p.ProjectKey WHERE i.ClientKey = " & mlClientKey & " Order By InvoiceDate")
                End If
                addTable(dtr, "list", "", True)
                sendResponse()
            Case "projectList"
                d.RemoveParameters(False)
                Dim dtr As Data.DataTable
                If u.OverrideBlank(parms("ActiveOnly"), 0, "") = 1 Then
                    dtr = d.ExecuteDataTable(CommandType.Text, "SELECT ProjectKey, ProjectNumber, ProjectName, StatusNotes FROM tProject (nolock) WHERE tProject.Active = 1 AND ClientKey = " & mlClientKey & " Order By ProjectNumber")
                Else
                    dtr = d.ExecuteDataTable(CommandType.Text, "SELECT ProjectKey, ProjectNumber, ProjectName, StatusNotes FROM tProject (nolock) WHERE ClientKey = " & mlClientKey & " Order By ProjectNumber")
                End If
                addTable(dtr, "list", "", True)
                sendResponse()
            Case "contactList"
                d.RemoveParameters(False)
                Dim dtr As Data.DataTable
                dtr = d.ExecuteDataTable(CommandType.Text, "SELECT UserKey, FirstName, LastName, Phone1 from tUser (nolock) WHERE CompanyKey = " & mlClientKey & " Order By FirstName")
                addTable(dtr, "list", "", True)
                sendResponse()
            Case "contactDetails"
                Dim dtr As Data.DataRow
                Dim searchKey As Long

                Long.TryParse(u.OverrideBlank(oRequest("parameters")("SearchKey")), searchKey)
                dtr = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM vUserName (nolock) WHERE UserKey = " & searchKey)
                If dtr IsNot Nothing Then
                    data("Phone1") = dtr("Phone1")
                    data("Cell") = dtr("Cell")
                    data("Email") = dtr("Email")
                End If
                sendResponse()
            Case "delete"
                deleteCompany()
            Case "save"
                saveData()
                sendResponse()
        End Select
    End Sub

    Protected Function getSetup() As String
        Dim rf As New WJMobile.Common.reportFilter()
        Dim asoInitList As ASObject

        asoInitList = rf.getInitList(userKey, listID)
        Return SerializeASObject(asoInitList)
    End Function

    Protected Function loadData(Optional sendJSON As Boolean = False) As String
        ro.clearParams()
        ro.addParam("getAll", False)
        ro.addParam("CompanyKey", mlClientKey)
        oResponse = company.getDataMobile(ro)

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function
    '     parms.data
    ' The company record
    ' parms.data.CompanyKey Pretty Self Explanatory?  0 when creating a new Lead
    ' parms.data.CustomerID THe CustomerID
    ' parms.data.DefaultAddressKey  Useful no doubt if we are editing the address (not implemented yet as we
    'do not have the ability to store/display multiple addresses)
    ' parms.data.CompanyName - Company Name
    ' parms.data.Address1 - Street 1
    ' parms.data.Address2 - Street 2
    ' parms.data.Address3 - Street 3
    ' parms.data.City - City
    ' parms.data.State - State
    ' parms.data.PostalCode - Surprise: posal code
    ' parms.data.Phone - Phone
    ' parms.data.Fax - Fax
    ' parms.data.WebSite - Web Site
    ' parms.data.PrimaryContact - UserKey of person to whom the emails go concerning this lead
    ' parms.data.CompanyTypeKey - Company type.  Important to this is that 0 is not allowed (I refetch a list of company types
    ' if I don't have a corresponding one here.  Otherwise, this value should come from the database and be valid. Not strictly necessary
    'that the CompanyTypeKey value be present.  If it isn't present, we choose the first one from the drop down on the client
    'and update that before saving.
    ' parms.data.ContactOwnerKey - Contact owner.
    ' parms.data.AccountManagerKey - UserKey of GALTEVIO staff contact associated with this Lead
    ' parms.data.SalesPersonKey - UserKey of the person who is selling to us
    ' parms.data.CMFolderKey - Key folder for contact manager.
    ' parms.data.BillableClient - on save operations this will always be 1
    Private Sub saveData()
        Dim aso As ASObject = parms("data"), asoNew As ASObject = New ASObject
        Dim co As New GALTEVIO.Modules.sales.Company
        Dim asoReturn, asoResponse, asoCompanyData As ASObject, dtrAddress As DataTable
        Dim asoSubmitData As ASObject = New ASObject, asoTableData As ASObject = New ASObject, alUpdates As ArrayList = New ArrayList, iAddress As Integer = -1, alAddressDeletes As ArrayList = New ArrayList, bAddressChange As Boolean = False
        ' Figure out which address to change: the address identified by DefaultAddressKey in data
        ro.clearParams()
        ro.addParam("getAll", False)
        ro.addParam("CompanyKey", u.OverrideBlank(aso("CompanyKey"), 0, ""))
        If u.OverrideBlank(aso("CompanyKey"), 0, "") <> 0 Then
            ' As searchClients lists them, a company that is not this company's own is not saved
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CLng(u.OverrideBlank(aso("CompanyKey"), 0, "")), 0, 0)
            r = d.ExecuteDataRow("sptCompanyGet")
            If r Is Nothing OrElse u.OverrideNull(r("OwnerCompanyKey"), 0L) <> companyKey Then
                appendError("You do not have the right to update this company", "", 0, "")
                Exit Sub
            End If
            asoReturn = co.getData(ro)
            ' No need for a lead: Get the company and address data for the record
            dtrAddress = asoReturn("data")("tAddress")
            asoCompanyData = getASObjectFromDataRow(asoReturn("data")("tCompany").Rows(0))
            asoTableData = asoCompanyData
            asoTableData("currentIsClient") = asoTableData("BillableClient")
            asoTableData("currentIsVendor") = asoTableData("Vendor")
            For ix As Integer = 0 To dtrAddress.Rows.Count - 1
                If dtrAddress.Rows(ix)("AddressKey") = aso("DefaultAddressKey") Then iAddress = ix
            Next
            If iAddress >= 0 Then
                asoNew = getASObjectFromDataRow(dtrAddress.Rows(iAddress))
            End If
        End If
        If u.OverrideBlank(aso("Address1")).Length > 0 Or
            u.OverrideBlank(aso("Address2")).Length > 0 Or
            u.OverrideBlank(aso("Address3")).Length > 0 Or
            u.OverrideBlank(aso("City")).Length > 0 Or
            u.OverrideBlank(aso("State")).Length > 0 Or
            u.OverrideBlank(aso("PostalCode")).Length > 0 Then
            asoNew("Address1") = u.OverrideBlank(aso("Address1"))
            asoNew("Address2") = u.OverrideBlank(aso("Address2"))
            asoNew("Address3") = u.OverrideBlank(aso("Address3"))
            asoNew("City") = u.OverrideBlank(aso("City"))
            asoNew("State") = u.OverrideBlank(aso("State"))
            asoNew("PostalCode") = u.OverrideBlank(aso("PostalCode"))
        End If
        ' Having processed the address, update the table values
        asoTableData("CompanyName") = u.OverrideBlank(aso("CompanyName"))
        asoTableData("Phone") = u.OverrideBlank(aso("Phone"))
        asoTableData("Fax") = u.OverrideBlank(aso("Fax"))
        asoTableData("WebSite") = u.OverrideBlank(aso("WebSite"))
        asoTableData("PrimaryContact") = u.OverrideBlank(aso("PrimaryContact"), 0, "")
        asoTableData("CompanyTypeKey") = u.OverrideBlank(aso("CompanyTypeKey"), 0, "")
        asoTableData("ContactOwnerKey") = u.OverrideBlank(aso("ContactOwnerKey"), 0, "")
        asoTableData("AccountManagerKey") = u.OverrideBlank(aso("AccountManagerKey"), 0, "")
        asoTableData("SalesPersonKey") = u.OverrideBlank(aso("SalesPersonKey"), 0, "")
        asoTableData("CMFolderKey") = u.OverrideBlank(aso("CMFolderKey"), 0, "")
        ' Process the address
        asoSubmitData = New ASObject
        asoSubmitData("deletedItems") = New ArrayList().ToArray()
        asoSubmitData("insertedItems") = New ArrayList().ToArray()
        alUpdates.Add(asoNew)
        If iAddress >= 0 Then
            asoSubmitData("updatedItems") = alUpdates.ToArray()
        Else
            asoSubmitData("updatedItems") = New ArrayList().ToArray()
            bAddressChange = True
        End If


        ' Now update the tAddress object
        ro.clearParams()
        ro.addParam("tAddress", asoSubmitData) ' Handle the address case: If there isn't an address we still need the structure
        ro.addParam("tCompany", asoTableData)
        ro.addParam("UserEmal", s.UserEmail)
        ro.addParam("UserName", s.UserName)
        ro.addParam("Culture", s.Culture)
        ro.addParam("updateCompany", bAddressChange)
        ro.addParam("companyAddress", asoNew)
        asoResponse = co.update(ro)
    End Sub

    Private Sub searchClients()
        Dim searchText As String = u.OverrideBlank(parms("searchText"))
        Dim savedSearch As Long = u.OverrideBlank(parms("savedSearch"), 0, "")
        Dim page As Long = u.OverrideBlank(parms("page"), 0, "")
        Dim pageSize As Long = u.OverrideBlank(u.GetAppSetting("mobilePageSize"), 20, "")
        Dim startRow As Long = page * pageSize, endRow As Long = startRow + pageSize - 1, sql As String
        Dim dtr As DataTable


        sql = "Select c.CompanyKey, c.CustomerID, c.CompanyName, u.UserKey, ISNULL(UserName, '( None )') as UserName from tCompany c (nolock) left outer join vUserName u (nolock) on c.AccountManagerKey = u.UserKey"

        sql = sql & " Where c.BillableClient = 1 and c.OwnerCompanyKey = " & companyKey
        If searchText.Length > 0 Then
            sql &= " and (UPPER(c.CustomerID) like '%" & searchText.ToUpper.Replace("'", "''") & "%' OR UPPER(c.CompanyName) like '%" & searchText.ToUpper.Replace("'", "''") & "%') "
        End If
        sql += " Order By u.UserName, c.CompanyName"
        Dim sErrorDescription As String = ""

        Try
            d.RemoveParameters(False)
            dtr = d.ExecuteDataTable(CommandType.Text, sql)

            If startRow >= dtr.Rows.Count Then
                sendResponse()
                Exit Sub
            End If
            If endRow >= dtr.Rows.Count Then endRow = dtr.Rows.Count - 1
            data("totalCount") = dtr.Rows.Count
            data("endCount") = endRow + 1
            Dim alTable As New ArrayList, aso As ASObject

            For l As Long = startRow To endRow
                aso = New ASObject
                For ix As Integer = 0 To dtr.Columns.Count - 1
                    aso(dtr.Columns(ix).ColumnName) = dtr.Rows(l)(ix)
                Next
                alTable.Add(aso)
            Next
            data("table") = alTable.ToArray()
        Catch ex As Exception
            appendError(ex.Message, "", 0, "")
        End Try
        sendResponse()
    End Sub
    Private Sub deleteCompany()
        Dim co As New GALTEVIO.Modules.sales.Company

        oResponse = co.deleteCompany(oRequest)
        sendResponse()
    End Sub
End Class
