' Serves remote requests that read, create, update and delete publication records and their
' vendor, contact, conversation, invoice and order data, and checks rows for import. Each request
' method runs the same path: initRequest parses the request into parms, a key is read, checkAccess
' gates the record, and on the first load packageSetup adds feature rights and lookups to data.
' Results are added to data or response, and most methods end with setResponse. Every database
' call clears the shared parameter list first. prepImport and validateData form the import checks:
' prepImport sets field lengths and resolves keys, and validateData then requires the key fields.
Option Explicit On

Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports WJ = GALTEVIO.Framework
Imports WJAPP.Framework.Common
Imports ap = WJAPI.WJAPI.Classes.Outbound
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Media
Public Class Publication
    Inherits WJ.RemoteObjectHandler
    Implements WJ.IValidation

    ''' <summary>
    ''' Returns the vendor's default address in two steps: a scalar query reads DefaultAddressKey
    ''' for the vendor, with ISNULL mapping a missing key to 0, and sptAddressGet runs only when
    ''' that key is positive. A vendor with no default address gets no "vendorAddress" entry, not an
    ''' empty table. This method returns response directly rather than calling setResponse.
    ''' </summary>
    Public Function getVendorAddress(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If

        Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0)

        If Not checkAccess("tCompany", vendorKey) Then
            Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        Dim sql As String = "SELECT ISNULL(DefaultAddressKey,0)"
        sql &= " FROM tCompany c"
        sql &= " WHERE c.CompanyKey  = " & vendorKey
        Dim addressKey As Long = CLng(d.ExecScalar(CommandType.Text, sql))
        If addressKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@AddressKey", addressKey)
            Dim dt As DataTable = d.ExecuteDataTable("sptAddressGet")
            data.Add("vendorAddress", dt)
        End If

        Return response
    End Function

    ''' <summary>
    ''' Takes either a numeric vendorKey or a text vendorID. The key wins when both are sent, and
    ''' the ID is looked up only when the key is 0. For example, vendorKey 0 with vendorID "ABC"
    ''' resolves the ID for the current company; if that lookup also gives 0, the "not valid" error
    ''' is returned. Only a key sent directly or resolved from the ID reaches the access check.
    ''' </summary>
    Public Function getVendorDetails(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If

        Dim vendorID As String = u.OverrideBlank(parms("vendorID"))
        Dim vendorKey As Long = u.OverrideBlank(parms("vendorKey"), 0)

        If vendorKey = 0 And vendorID.Length = 0 Then
            appendError("A vendor id is required", "row")
            Return setResponse()
        End If

        If vendorKey = 0 Then
            vendorKey = f.ValidVendor(companyKey, vendorID, 1, -1)
        End If

        If vendorKey = 0 Then
            appendError("The vendor id is not valid", "row")
            Return setResponse()
        End If

        If Not checkAccess("tCompany", vendorKey) Then
            Return setResponseAccessDenied()
        End If

        response("companyRow") = f.GetCompanyRow(vendorKey)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Loads one publication for editing, together with the contacts it is sent to, and writes an
    ''' app history entry. The feature rights and media market lookup are added only when the client
    ''' has not already loaded them.
    ''' </summary>
    Public Function getCompanyMedia(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If

        Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)

        If Not checkAccess("tCompanyMedia", companyMediaKey, "adminsetup_media") Then
            Return setResponseAccessDenied()
        End If

        ' Package Setup -----------------------------------------------------------------
        If Not loaded("loaded") Then
            Dim templateName As String = ""
            Dim commaFeatureList As String = "adminsetup_media,purch_editvoucher,media_editio" ' Check more page specific rights here then check restricted parameter below.
            Dim restrictedList As String = ""
            Dim optionsList As String = ""
            Dim lookupList As String = "tMediaMarket"

            ' WebDAV settings go into data before packageSetup, so both travel in the same
            ' first-load payload.
            WJ.WebDAVUtils.initWebdav(companyKey, userKey, data)

            packageSetup(data, templateName, commaFeatureList, restrictedList, optionsList, lookupList)
        End If

        ' END Package Setup -------------------------------------------------------------

        Dim row As ASObject = New ASObject()
        d.RemoveParameters()
        d.AddParameter("@CompanyMediaKey", companyMediaKey)
        Dim dt As DataTable = d.ExecuteDataTable("sptCompanyMediaGet")
        Dim mediaRow As DataRow = Nothing

        ' If the key matches no row, mediaRow stays Nothing and that is what reaches
        ' getASObjectFromDataRow.
        If dt.Rows.Count > 0 Then mediaRow = dt.Rows(0)

        row = getASObjectFromDataRow(mediaRow)

        data.Add("publication", row)

        ' Send to Contacts - Workbench Contact Listing
        d.RemoveParameters()
        d.AddParameter("@CompanyMediaKey", companyMediaKey)
        Dim dv As DataView = d.ExecuteDataView("sptCompanyMediaContactGetList")
        ' The contact list is sent as a plain table under "sendToContacts", separate from the
        ' "publication" row.
        addTable(dv.ToTable, "sendToContacts")

        '--------------------------App History----------------------------------------------
        f.logAppHistory(companyKey, userKey, "Publications", "media.publications.edit", companyMediaKey, u.OverrideBlank(row("StationID"), "") & "-" & u.OverrideBlank(row("Name"), ""), "", "i-media")
        '-----------------------------------------------------------------------------------

        Return response
    End Function

    ''' <summary>
    ''' Lists the current company's publications for one vendor. MediaType 1 is passed to the list
    ''' procedure, and the connectionsPublications option is included on the first load.
    ''' </summary>
    Public Function getPublicationVendorList(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If

        Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0)

        If Not checkAccess("tCompany", vendorKey) Then
            Return setResponseAccessDenied()
        End If

        ' Package Setup -----------------------------------------------------------------
        If Not loaded("loaded") Then
            Dim templateName As String = ""
            Dim commaFeatureList As String = "adminUserSettings"
            Dim restrictedList As String = ""
            Dim optionsList As String = "connectionsPublications"

            packageSetup(data, templateName, commaFeatureList, restrictedList, optionsList)
        End If
        ' END Package Setup -------------------------------------------------------------

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@VendorKey", vendorKey)
        d.AddParameter("@MediaType", 1)

        ' dt is not declared in this method, so the result is assigned to a variable defined
        ' outside it.
        dt = d.ExecuteDataTable("sptCompanyMediaGetList")
        addTable(dt, "publications")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Gives the client a blank publication to fill in, with no database read. checkAccess gets an
    ''' empty table name and key 0, so only the adminsetup_media right is checked.
    ''' </summary>
    Function loadPublicationAdd(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If

        ' If you can't see the page and take any action according to your security level OR
        ' If you are judited and force the system to create you can't
        If Not checkAccess("", 0, "adminsetup_media") Then
            Return setResponseAccessDenied()
        End If

        ' Package Setup -----------------------------------------------------------------
        If Not loaded("loaded") Then
            Dim templateName As String = ""
            Dim commaFeatureList As String = ""
            Dim restrictedList As String = ""
            Dim optionsList As String = ""
            Dim lookupList As String = "tMediaMarket"

            packageSetup(data, templateName, commaFeatureList, restrictedList, optionsList, lookupList)
        End If

        'add for future json load
        Dim row As ASObject = New ASObject()
        ' New publications start active, with MediaKind 1. This matches the default used when
        ' saving and the value forced during import.
        row("Active") = 1
        row("MediaKind") = 1

        ' The six day offsets start at 0, and the save path falls back to 0 for the same fields
        ' when they are blank.
        row("Date1Days") = 0
        row("Date2Days") = 0
        row("Date3Days") = 0
        row("Date4Days") = 0
        row("Date5Days") = 0
        row("Date6Days") = 0

        row("SalesTaxKey") = 0
        row("SalesTax2Key") = 0

        ' Address text fields start as empty strings rather than being left out, so the client
        ' form has every key from the start.
        row("Address1") = ""
        row("Address1") = ""
        row("Address2") = ""
        row("Address3") = ""
        row("City") = ""
        row("State") = ""
        row("PostalCode") = ""
        row("Country") = ""

        data.Add("publication", row)
        ' END Package Setup -------------------------------------------------------------

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves a publication from the "publication" object in parms through one call to
    ''' sptCompanyMediaUpdate. The same path serves new and existing records, and access is checked
    ''' against the CompanyMediaKey inside that object.
    ''' </summary>
    Public Function updatePublication(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If

        'Build Parms--------------------------------------------------------------------------------------------
        Dim row As ASObject = CType(parms("publication"), ASObject)
        Dim companyMediaKey As Long = u.OverrideBlank(row("CompanyMediaKey"), 0)
        If Not checkAccess("tCompanyMedia", companyMediaKey, "adminsetup_media") Then
            Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        d.AddParameter("@CompanyMediaKey", u.DBValue(companyMediaKey))
        d.AddParameter("@VendorKey", u.DBValue(row("VendorKey")))
        d.AddParameter("@CompanyKey", companyKey)
        ' MediaKind falls back to 1, matching the default set by loadPublicationAdd.
        d.AddParameter("@MediaKind", u.OverrideBlank(row("MediaKind"), 1))
        d.AddParameter("@Name", u.DBValue(row("Name")))
        d.AddParameter("@StationID", u.DBValue(row("StationID")))
        d.AddParameter("@Date1Days", u.OverrideBlank(row("Date1Days"), 0))
        d.AddParameter("@Date2Days", u.OverrideBlank(row("Date2Days"), 0))
        d.AddParameter("@Date3Days", u.OverrideBlank(row("Date3Days"), 0))
        d.AddParameter("@Date4Days", u.OverrideBlank(row("Date4Days"), 0))
        d.AddParameter("@Date5Days", u.OverrideBlank(row("Date5Days"), 0))
        d.AddParameter("@Date6Days", u.OverrideBlank(row("Date6Days"), 0))

        d.AddParameter("@MediaMarketKey", u.DBValue(row("MediaMarketKey")))
        d.AddParameter("@ItemKey", u.DBValue(row("ItemKey"), 0))
        d.AddParameter("@Active", u.DBValue(row("Active")))

        d.AddParameter("@Contact", u.DBValue(row("Contact")))
        d.AddParameter("@Address1", u.DBValue(row("Address1")))
        d.AddParameter("@Address2", u.DBValue(row("Address2")))
        d.AddParameter("@Address3", u.DBValue(row("Address3")))
        d.AddParameter("@City", u.DBValue(row("City")))
        d.AddParameter("@State", u.DBValue(row("State")))
        d.AddParameter("@PostalCode", u.DBValue(row("PostalCode")))
        d.AddParameter("@Country", u.DBValue(row("Country")))
        d.AddParameter("@Phone", u.DBValue(row("Phone")))
        d.AddParameter("@Fax", u.DBValue(row("Fax")))

        ' The M-prefixed fields form a second address and contact block, sent separately from the
        ' main address above.
        d.AddParameter("@MAddress1", u.DBValue(row("MAddress1")))
        d.AddParameter("@MAddress2", u.DBValue(row("MAddress2")))
        d.AddParameter("@MAddress3", u.DBValue(row("MAddress3")))
        d.AddParameter("@MCity", u.DBValue(row("MCity")))
        d.AddParameter("@MState", u.DBValue(row("MState")))
        d.AddParameter("@MPostalCode", u.DBValue(row("MPostalCode")))
        d.AddParameter("@MCountry", u.DBValue(row("MCountry")))
        d.AddParameter("@MPhone", u.DBValue(row("MPhone")))
        d.AddParameter("@MFax", u.DBValue(row("MFax")))
        d.AddParameter("@MEmail", u.DBValue(row("MEmail")))
        d.AddParameter("@MMaterials", u.DBValue(row("MMaterials")))
        d.AddParameter("@PrintMaterialsInfo", u.DBValue(row("PrintMaterialsInfo")))

        d.AddParameter("@Frequency", u.DBValue(row("Frequency")))
        d.AddParameter("@MediaCategoryKey", u.DBValue(row("MediaCategoryKey"), 0))
        ' Commission is the only field given extra formatting arguments, with 0.0 as the blank
        ' value and 2 as the last argument.
        d.AddParameter("@Commission", u.OverrideBlank(row("Commission"), 0.0, "", 2))
        d.AddParameter("@Circulation", u.OverrideBlank(row("Circulation"), 0))
        d.AddParameter("@URL", u.OverrideBlank(row("URL")))
        d.AddParameter("@CallLetters", u.OverrideBlank(row("CallLetters")))
        d.AddParameter("@Channel", u.OverrideBlank(row("Channel")))
        d.AddParameter("@MediaAffiliateKey", u.DBValue(row("MediaAffiliateKey")))

        d.AddParameter("@SalesTaxKey", u.DBValue(row("SalesTaxKey")))
        d.AddParameter("@SalesTax2Key", u.DBValue(row("SalesTax2Key")))

        ' Comments is the only parameter with an explicit type and size, a varchar of length 1000.
        d.AddParameter("@Comments", SqlDbType.VarChar, 1000, u.DBValue(row("Comments")))
        d.AddParameter("@VendorContactKey", u.DBValue(row("VendorContactKey")))

        d.ExecNonQuery("sptCompanyMediaUpdate")

        ' A negative return value is reported as the error "-1" on the row. Any other return value
        ' is treated as the saved key.
        If d.ReturnValue() < 0 Then
            appendError("-1", "row")
            Return setResponse()
        End If

        ' The returned value is sent back, not the incoming key. A caller that sent 0 for a new
        ' publication gets whatever key the procedure returned, and UpdateEDI relies on this.
        data("CompanyMediaKey") = d.ReturnValue()
        ' END Update the company media -------------------------------------------------------

        Return setResponse()
    End Function

    ''' <summary>
    ''' Adds contacts to a publication. It only inserts and never deletes existing assignments;
    ''' removing them is left to deletePublicationUsers.
    ''' </summary>
    Function updatePublicationUsers(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If

        Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)
        ' A missing addedContacts entry leaves the array as Nothing, and the loop below is
        ' skipped.
        Dim addedContacts As Array = CType(parms("addedContacts"), Array)

        If Not checkAccess("tCompanyMedia", companyMediaKey) Then
            Return setResponseAccessDenied()
        End If

        ' Add the new user assignments first.
        If addedContacts IsNot Nothing Then
            ' Update assigned users if they are on the Add tab.
            Dim row As ASObject
            Dim addedUserKey As Long
            Dim n As Integer
            ' Runs one insert for each element of addedContacts, in array order, with its own
            ' parameter list.
            For n = 0 To addedContacts.Length - 1
                row = CType(addedContacts(n), ASObject)
                addedUserKey = u.OverrideBlank(row("UserKey"), 0)

                d.RemoveParameters()
                d.AddParameter("@CompanyMediaKey", SqlDbType.Int, companyMediaKey)
                d.AddParameter("@UserKey", SqlDbType.Int, addedUserKey)
                d.ExecNonQuery("sptCompanyMediaContactInsert")
            Next
        End If

        ' END Update Assigned Users ----------------------------------------------------------'

        data("CompanyMediaKey") = companyMediaKey

        Return setResponse()
    End Function

    Function deletePublicationUsers(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If
        Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)
        Dim contactKey As Long = u.OverrideBlank(parms("ContactKey"), 0)

        If Not checkAccess("tCompanyMedia", companyMediaKey) Then
            Return setResponseAccessDenied()
        End If
        ' Add the new user assignments first.
        d.RemoveParameters()
        d.AddParameter("@CompanyMediaKey", SqlDbType.Int, companyMediaKey)
        d.AddParameter("@UserKey", SqlDbType.Int, contactKey)
        d.ExecNonQuery("sptCompanyMediaContactDelete")
        ' END Update Assigned Users ----------------------------------------------------------'

        data("CompanyMediaKey") = companyMediaKey
        data("ContactKey") = contactKey

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds the activity conversation for a vendor. It loads the diary, applies the fixed filter
    ''' settings below, moves the attachments out of each activity into one shared table, and
    ''' reports paging and unread information.
    ''' </summary>
    Function loadConversations(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If
        ' With these zero limits and all three include flags set to 1, applyDiaryFilter is given
        ' no narrowing options of its own.
        Dim summaryMax As Integer = 0
        Dim dialMax As Integer = 0
        Dim activityMax As Integer = 0
        Dim includeOpen As Integer = 1
        Dim includeClosed As Integer = 1
        Dim includeAssigned As Integer = 1
        ' CByte only accepts 0 to 255, so a conversationMax above 255 raises an overflow error
        ' before any data is read.
        Dim conversationMax As Byte = CByte(u.OverrideBlank(parms("conversationMax"), 0))
        Dim conversationFiltered As Integer = 0
        Dim unreadCount As Integer = 0
        Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0)
        Dim firstLoad As Boolean = u.OverrideBlank(parms("firstLoad"), False)
        Dim search As Boolean = False
        ' isSearch reflects only the top-level searchText. The diary query below reads its search
        ' text from the options object instead.
        If u.OverrideBlank(parms("searchText")).Length > 0 Then
            search = True
        End If
        Dim assignedUserKey As Integer = CInt(u.OverrideBlank(parms("assignedUserKey"), 0))
        ' getDiary is passed unreadCount and conversationFiltered, and both are reported to the
        ' client afterwards.
        Dim conversation As ArrayList = ActivityCore.getDiary(companyKey, userKey, "tCompany", vendorKey, unreadCount, conversationMax, conversationFiltered, u.OverrideBlank(parms("options")("searchText")), u.OverrideBlank(parms("StartDate")), u.OverrideBlank(parms("EndDate")))
        conversation = ActivityCore.applyDiaryFilter(conversation, userKey, summaryMax, dialMax, activityMax, includeOpen, includeClosed, includeAssigned)
        Dim newTable As DataTable = Nothing
        ' grab the attachments and remove from each activity
        For Each row As Object In conversation
            If row("Attachments") IsNot Nothing Then
                Dim table As DataTable = row("Attachments")
                For Each r As Object In table.Rows
                    If newTable Is Nothing Then
                        newTable = table.Clone
                    End If
                    newTable.ImportRow(r)
                Next
                row.Remove("Attachments")
            End If
        Next
        data.Add("conversation", conversation.ToArray)
        ' More pages exist when the filtered count is over the page size, which is conversationMax
        ' or 10 when it is 0. For example, max 0 with 12 filtered gives True, and max 25 with 20
        ' filtered gives False.
        If conversationFiltered > 0 Then
            If conversationFiltered > If(conversationMax > 0, conversationMax, 10) Then
                data.Add("conversationHasMore", True)
            Else
                data.Add("conversationHasMore", False)
            End If
        Else
            data.Add("conversationHasMore", False)
        End If
        data.Add("unreadCount", unreadCount)
        data.Add("firstLoad", firstLoad)
        data.Add("isSearch", search)
        ' If no activity had attachment rows, newTable is still Nothing when it is passed here.
        addTable(newTable, "attachments")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the vendor contacts linked to a publication, as a table named "contactCopy".
    ''' </summary>
    Function getContactsListing(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If
        Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)

        'check the security level
        If Not checkAccess("tCompanyMedia", companyMediaKey) Then
            Return setResponseAccessDenied()
        End If
        d.RemoveParameters()
        d.AddParameter("@CompanyMediaKey", companyMediaKey)
        Dim dv As DataView = d.ExecuteDataView("spGetVendorContactsMedia")
        addTable(dv.ToTable, "contactCopy")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists the vendor invoices for a publication, or with countOnly returns only how many there
    ''' are. Both modes share the same WHERE clause, so the count and the list cover the same rows.
    ''' </summary>
    Function getVInvoicesListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If
        Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)

        'check the security level
        If Not checkAccess("tCompanyMedia", companyMediaKey) Then
            Return setResponseAccessDenied()
        End If

        'Get the source of information first
        Dim sql As String = ""

        'Get the information asked for, all or just the counts
        If countOnly = True Then
            sql = "SELECT COUNT(VoucherKey) AS VendorInvoiceCount FROM vListing_Voucher (nolock) "
        Else
            sql = "SELECT VoucherKey, [Invoice Number] as Invoice_Number, [Invoice Amount] as Invoice_Amount, [Invoice Amount Open] as Invoice_Amount_Open, [Invoice Status] as Invoice_Status FROM vListing_Voucher (nolock) "
        End If
        ' When the company preference RestrictToGLCompany is 1, invoices are limited to GL
        ' companies listed for this user in tUserGLCompanyAccess. ISNULL turns a missing GL
        ' company into 0, so such rows appear only if 0 is in that list.
        If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
            sql &= "WHERE CompanyMediaKey = " & companyMediaKey.ToString & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString & ") "
        Else
            sql &= "WHERE CompanyMediaKey = " & companyMediaKey.ToString
        End If

        d.RemoveParameters()

        'Get the count or the data tabe
        If countOnly = True Then
            ' Count mode returns a new ASObject with the single VendorInvoiceCount value instead
            ' of the shared response, so the caller gets no data or error fields.
            Dim t As ASObject = New ASObject()
            t("VendorInvoiceCount") = d.ExecuteDataRow(CommandType.Text, sql).Item("VendorInvoiceCount")

            'Return the value before the full data is returned.
            Return t
        Else
            ' ORDER BY is added only in list mode, after the WHERE clause, because the count query
            ' needs no ordering.
            sql &= " ORDER BY [Invoice Number]"
            dt = d.ExecuteDataTable(CommandType.Text, sql)

            addTable(dt, "vendorInvoice")
            Return setResponse()
        End If

    End Function

    ''' <summary>
    ''' Lists the insertion orders for a publication, or with countOnly returns only their number.
    ''' It builds its WHERE clause and handles RestrictToGLCompany the same way as
    ''' getVInvoicesListing.
    ''' </summary>
    Function getPOListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If
        Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)

        'check the security level
        If Not checkAccess("tCompanyMedia", companyMediaKey) Then
            Return setResponseAccessDenied()
        End If

        'Get the source of information first
        Dim sql As String = ""

        'Get the information asked for, all or just the counts
        If countOnly = True Then
            sql = "SELECT COUNT(PurchaseOrderKey) AS POCount FROM vListing_InsertionOrder (nolock) "
        Else
            sql = "SELECT PurchaseOrderKey, [Order Number] as Order_Number, [Order Date] as Order_Date, [Amount Gross] as Gross_Amount, Status FROM vListing_InsertionOrder (nolock) "
        End If
        If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
            sql &= "WHERE CompanyMediaKey = " & companyMediaKey.ToString & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString & ") "
        Else
            sql &= "WHERE CompanyMediaKey = " & companyMediaKey.ToString
        End If

        d.RemoveParameters()

        'Get the count or the data tabe
        If countOnly = True Then
            ' As with the invoice count, count mode returns a new object holding POCount and skips
            ' setResponse.
            Dim t As ASObject = New ASObject()
            t("POCount") = d.ExecuteDataRow(CommandType.Text, sql).Item("POCount")

            'Return the value before the full data is returned.
            Return t
        Else
            sql &= " ORDER BY [Order Number]"

            dt = d.ExecuteDataTable(CommandType.Text, sql)

            ' Order_Date is converted to the user's local time before the table is added to the
            ' response. This happens only in list mode.
            u.TableToLocalTime(dt, "Order_Date", 0, userKey)

            addTable(dt, "POs")

            Return setResponse()
        End If

    End Function

    ''' <summary>
    ''' Deletes a publication with sptCompanyMediaDelete. A negative return value is reported as the
    ''' error "-1", and otherwise the deleted key is echoed back.
    ''' </summary>
    Public Function deletePublication(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then
            Return response
        End If

        Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)

        If Not checkAccess("tCompanyMedia", companyMediaKey) Then
            Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        ' The key is passed as an Int parameter with size 16.
        d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, companyMediaKey)
        d.ExecNonQuery("sptCompanyMediaDelete")

        If d.ReturnValue() < 0 Then
            appendError("-1", "row")
            Return setResponse()
        End If

        data("CompanyMediaKey") = companyMediaKey

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves a publication through updatePublication and exposes the saved key as publicationKey.
    ''' The key is read from the "data" entry of the returned object, which holds the value that
    ''' updatePublication stored from the procedure's return.
    ''' </summary>
    Public Function UpdateEDI(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim responseUpdate As ASObject = updatePublication(request)

        response("publicationKey") = responseUpdate("data")("CompanyMediaKey")

        Return response
    End Function

    ''' <summary>
    ''' Gets an import row ready for validateData by checking text lengths and day-offset numbers,
    ''' forcing MediaKind to 1 and turning the vendor, media market and item IDs into keys. It
    ''' returns True only if no row errors were recorded.
    ''' </summary>
    Public Function prepImport(ByRef validation As WJ.Validation) As Boolean Implements WJ.IValidation.prepImport
        Dim fn As WJ.Functions = New WJ.Functions
        Dim v As WJ.Validation = validation

        v.validLength("Name", 250)
        v.validLength("StationID", 50)
        v.validNumber("Date1Days", , False)
        v.validNumber("Date2Days", , False)
        v.validNumber("Date3Days", , False)
        v.validNumber("Date4Days", , False)
        v.validNumber("Date5Days", , False)
        v.setFieldValue("MediaKind", 1)

        ' The vendor lookup here passes 0 as its third argument, where getVendorDetails passes 1.
        v.setEntityKey("VendorKey", f.ValidVendor(v.companyKey, v.getFieldValue("VendorKey"), 0, -1))
        v.setEntityKey("MediaMarketKey", f.ValidMediaMarket(v.companyKey, v.getFieldValue("MediaMarketKey")))
        v.setEntityKey("ItemKey", f.ValidItemID(v.companyKey, v.getFieldValue("ItemKey")))
        ' Date6Days gets no number check here, although Date1Days to Date5Days do.
        v.validBoolean("Active")

        Return Not v.rowErrorsExist
    End Function

    ''' <summary>
    ''' Runs after prepImport and requires Name, StationID and the resolved VendorKey. Errors
    ''' already on the row also make it return False, since it checks the same row error state.
    ''' </summary>
    Public Function validateData(ByRef validation As WJ.Validation) As Boolean Implements WJ.IValidation.validateData
        Dim v As WJ.Validation = validation
        v.required("Name")
        v.required("StationID")
        v.required("VendorKey")
        Return Not v.rowErrorsExist
    End Function
End Class
End Namespace
