' Serves requests from a remote client for media stations: loading one or a new blank one, saving,
' deleting, listing them per vendor, managing their contacts, and listing their conversations,
' vendor invoices and insertion orders, plus vendor lookups. Every request method first calls
' initRequest and returns the response as it stands if that fails, then runs checkAccess before
' any data work. Results are added to the shared data object or through addTable and are returned
' with setResponse or the response as it stands. The same class also takes part in imports through
' prepImport and validateData.
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Media

    ''' <summary>
    ''' Each public function takes the request object, reads its arguments from parms after
    ''' initRequest, and fills the shared data and response objects from the base handler.
    ''' </summary>
    Public Class Station
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        '2014.05.14 Custom function to get the invoice's verdor record
        Public Function getVendorAddress(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            ' Unlike the other methods, initRequest gets a second argument of True here.
            If Me.initRequest(request, True) = False Then Return Me.response

            ' A missing VendorKey yields 0, and the access check then runs against that 0.
            Dim vendorKey As Long = u.OverrideBlank(parms.Item("VendorKey"), 0)
            If Not checkAccess("tCompany", vendorKey) Then
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters(False)
            ' ISNULL makes a vendor with no default address read back as 0, so the branch below is
            ' skipped and no vendorAddress entry is added.
            Dim query As String = "SELECT ISNULL(DefaultAddressKey,0)"
            query += " FROM tCompany c"
            query += " WHERE c.CompanyKey  = " & vendorKey
            Dim vendorAddress As Long = d.ExecScalar(CommandType.Text, query)
            ' Only a positive key loads the address; for example, a DefaultAddressKey of 57 passes
            ' 57 as @AddressKey to sptAddressGet.
            If vendorAddress > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@AddressKey", vendorAddress)
                Dim dtVendorAddress As DataTable = d.ExecuteDataTable("sptAddressGet")
                Me.data.Add("vendorAddress", dtVendorAddress)
            End If

            ' Returns the response as it stands rather than going through setResponse.
            Return Me.response

        End Function

        ''' <summary>
        ''' Resolves a vendor from either its key or its id and returns its company row under
        ''' companyRow.
        ''' </summary>
        Public Function getVendorDetails(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Me.initRequest(request) = False Then Return Me.response

            Dim vendorId As String = u.OverrideBlank(parms.Item("vendorID"))
            Dim vendorKey As Long = u.OverrideBlank(parms.Item("vendorKey"), 0, "")
            ' Both inputs blank is an error; a nonzero vendorKey wins, and vendorID is only used
            ' when the key is 0.
            If vendorKey = 0 And vendorId.Length = 0 Then
                Me.appendError("A vendor id is required")
                Return Me.setResponse
            End If
            If vendorKey = 0 Then
                ' A result of 0 from ValidVendor means the id did not match a vendor of the
                ' current company.
                vendorKey = f.ValidVendor(Me.companyKey, vendorId, 1)
                If vendorKey = 0 Then
                    Me.appendError("The vendor id is not valid")
                    Return Me.setResponse
                End If
            End If

            ' Access is checked only after the key is resolved, so a lookup by id is checked
            ' against the key it resolved to.
            If Not checkAccess("tCompany", vendorKey) Then
                Return setResponseAccessDenied()
            End If

            Me.response.Item("companyRow") = f.GetCompanyRow(vendorKey)

            Return Me.setResponse

        End Function

        ''' <summary>
        ''' Loads one station, its send-to contacts and, on first load, the setup package, then
        ''' writes an entry to the app history.
        ''' </summary>
        Public Function getCompanyMedia(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            Dim companyMediaKey As Long = u.OverrideBlank(parms.Item("CompanyMediaKey"), 0, "")
            ' Beyond the record check, the caller must hold the adminsetup_media function.
            If Not checkAccess("tCompanyMedia", companyMediaKey, "adminsetup_media") Then
                Return setResponseAccessDenied()
            End If
            ' The package, WebDAV setup and the tMediaMarket popup table are only added when the
            ' client does not report them as already loaded.
            If Not loaded("loaded") Then
                Dim componentRequests As String = ""
                Dim functionList As String = "adminsetup_media,purch_editvoucher,media_editio,useActivities"
                Dim structures As String = ""
                Dim queries As String = ""
                Dim popTables As String = "tMediaMarket"
                WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(Me.companyKey, Me.userKey, data, 0)
                packageSetup(data, componentRequests, functionList, structures, queries, popTables)
            End If
            Dim station As New com.TheSilentGroup.Fluorine.ASObject
            Dim dtUsers As DataTable
            d.RemoveParameters(False)
            d.AddParameter("@CompanyMediaKey", companyMediaKey)
            Dim dt As DataTable = d.ExecuteDataTable("sptCompanyMediaGet")
            Dim dr As DataRow = Nothing
            ' When sptCompanyMediaGet returns no rows, dr stays Nothing and that Nothing is what
            ' goes to getASObjectFromDataRow.
            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
            End If
            station = getASObjectFromDataRow(dr)
            Me.data.Add("station", station)

            d.RemoveParameters(False)
            d.AddParameter("@CompanyMediaKey", companyMediaKey)
            ' The contact list comes back as a view and is turned into a table before it is added
            ' as sendToContacts.
            dtUsers = d.ExecuteDataView("sptCompanyMediaContactGetList").ToTable()
            Me.addTable(dtUsers, "sendToContacts")

            ' The history label joins StationID and Name with a dash, so StationID 120 and Name
            ' Main give "120-Main"; a blank part leaves just the dash side.
            f.logAppHistory(companyKey, userKey, "Stations", "media.stations.edit", companyMediaKey, u.OverrideBlank(station.Item("StationID"), "") & "-" & u.OverrideBlank(station.Item("Name"), ""), , "i-media")
            Return Me.response
        End Function

        ''' <summary>
        ''' Lists the stations that belong to one vendor within the current company.
        ''' </summary>
        Public Function getStationVendorList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            Dim vendorKey As Long = u.OverrideBlank(parms.Item("VendorKey"), 0, "")
            If Not checkAccess("tCompany", vendorKey) Then
                Return setResponseAccessDenied()
            End If
            ' On first load this also asks for the adminUserSettings function and the
            ' connectionsStations query.
            If Not loaded("loaded") Then
                Dim componentRequests As String = ""
                Dim functionList As String = "adminUserSettings"
                Dim structures As String = ""
                Dim queries As String = "connectionsStations"
                packageSetup(data, componentRequests, functionList, structures, queries)
            End If

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@VendorKey", vendorKey)
            ' Media type 2 is passed as a Long, the same kind value that loadStationAdd and
            ' prepImport use for stations.
            d.AddParameter("@MediaType", 2L)
            dt = d.ExecuteDataTable("sptCompanyMediaGetList")
            Me.addTable(dt, "stations")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Builds a blank station with defaults for the add form; nothing is stored.
        ''' </summary>
        Public Function loadStationAdd(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            ' No record key exists yet, so only the adminsetup_media function is checked.
            If Not checkAccess("", 0, "adminsetup_media") Then
                Return setResponseAccessDenied()
            End If
            If Not loaded("loaded") Then
                Dim structures As String = ""
                Dim queries As String = ""
                Dim componentRequests As String = ""
                Dim functionList As String = ""
                Dim popTables As String = "tMediaMarket"

                packageSetup(data, componentRequests, functionList, structures, queries, popTables)
            End If

            Dim station As New com.TheSilentGroup.Fluorine.ASObject

            With station
                ' New stations start active with MediaKind 2, all six day offsets and both tax
                ' keys at 0, and empty address fields.
                .Item("Active") = 1
                .Item("MediaKind") = 2
                .Item("Date1Days") = 0
                .Item("Date2Days") = 0
                .Item("Date3Days") = 0
                .Item("Date4Days") = 0
                .Item("Date5Days") = 0
                .Item("Date6Days") = 0
                .Item("SalesTaxKey") = 0
                .Item("SalesTax2Key") = 0
                .Item("Address1") = ""
                .Item("Address1") = ""
                .Item("Address2") = ""
                .Item("Address3") = ""
                .Item("City") = ""
                .Item("State") = ""
                .Item("PostalCode") = ""
                .Item("Country") = ""
            End With

            Me.data.Add("station", station)

            Return Me.setResponse

        End Function

        ''' <summary>
        ''' Saves the station object sent under the station parameter by passing every field to
        ''' sptCompanyMediaUpdate.
        ''' </summary>
        Public Function updateStation(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            ' The station object must be present in parms; its CompanyMediaKey is what the access
            ' check and the save use.
            Dim station As com.TheSilentGroup.Fluorine.ASObject = parms.Item("station")
            Dim companyMediaKey As Long = u.OverrideBlank(station.Item("CompanyMediaKey"), 0, "")
            If Not checkAccess("tCompanyMedia", companyMediaKey, "adminsetup_media") Then
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters(False)
            d.AddParameter("@CompanyMediaKey", u.DBValue(companyMediaKey))
            d.AddParameter("@VendorKey", u.DBValue(station.Item("VendorKey")))
            d.AddParameter("@CompanyKey", companyKey)
            ' A blank MediaKind is sent as 1 here, while loadStationAdd and prepImport use 2.
            d.AddParameter("@MediaKind", u.OverrideBlank(station.Item("MediaKind"), 1))
            d.AddParameter("@Name", u.DBValue(station.Item("Name")))
            d.AddParameter("@StationID", u.DBValue(station.Item("StationID")))
            ' The day offsets, Circulation and Commission fall back to 0 when blank instead of
            ' going through DBValue.
            d.AddParameter("@Date1Days", u.OverrideBlank(station.Item("Date1Days"), 0, ""))
            d.AddParameter("@Date2Days", u.OverrideBlank(station.Item("Date2Days"), 0, ""))
            d.AddParameter("@Date3Days", u.OverrideBlank(station.Item("Date3Days"), 0, ""))
            d.AddParameter("@Date4Days", u.OverrideBlank(station.Item("Date4Days"), 0, ""))
            d.AddParameter("@Date5Days", u.OverrideBlank(station.Item("Date5Days"), 0, ""))
            d.AddParameter("@Date6Days", u.OverrideBlank(station.Item("Date6Days"), 0, ""))
            d.AddParameter("@MediaMarketKey", u.DBValue(station.Item("MediaMarketKey")))
            d.AddParameter("@ItemKey", u.DBValue(station.Item("ItemKey"), 0))
            d.AddParameter("@Active", u.DBValue(station.Item("Active")))
            d.AddParameter("@Contact", u.DBValue(station.Item("Contact")))
            d.AddParameter("@Address1", u.DBValue(station.Item("Address1")))
            d.AddParameter("@Address2", u.DBValue(station.Item("Address2")))
            d.AddParameter("@Address3", u.DBValue(station.Item("Address3")))
            d.AddParameter("@City", u.DBValue(station.Item("City")))
            d.AddParameter("@State", u.DBValue(station.Item("State")))
            d.AddParameter("@PostalCode", u.DBValue(station.Item("PostalCode")))
            d.AddParameter("@Country", u.DBValue(station.Item("Country")))
            d.AddParameter("@Phone", u.DBValue(station.Item("Phone")))
            d.AddParameter("@Fax", u.DBValue(station.Item("Fax")))
            d.AddParameter("@MAddress1", u.DBValue(station.Item("MAddress1")))
            d.AddParameter("@MAddress2", u.DBValue(station.Item("MAddress2")))
            d.AddParameter("@MAddress3", u.DBValue(station.Item("MAddress3")))
            d.AddParameter("@MCity", u.DBValue(station.Item("MCity")))
            d.AddParameter("@MState", u.DBValue(station.Item("MState")))
            d.AddParameter("@MPostalCode", u.DBValue(station.Item("MPostalCode")))
            d.AddParameter("@MCountry", u.DBValue(station.Item("MCountry")))
            d.AddParameter("@MPhone", u.DBValue(station.Item("MPhone")))
            d.AddParameter("@MFax", u.DBValue(station.Item("MFax")))
            d.AddParameter("@MEmail", u.DBValue(station.Item("MEmail")))
            d.AddParameter("@MMaterials", u.DBValue(station.Item("MMaterials")))
            d.AddParameter("@PrintMaterialsInfo", u.DBValue(station.Item("PrintMaterialsInfo")))
            d.AddParameter("@Frequency", u.DBValue(station.Item("Frequency")))
            d.AddParameter("@MediaCategoryKey", u.DBValue(station.Item("MediaCategoryKey"), 0))
            ' Commission is read with an extra argument of 2.
            d.AddParameter("@Commission", u.OverrideBlank(station.Item("Commission"), 0.0, "", 2))
            d.AddParameter("@Circulation", u.OverrideBlank(station.Item("Circulation"), 0, ""))
            d.AddParameter("@URL", u.OverrideBlank(station.Item("URL")))
            d.AddParameter("@CallLetters", u.OverrideBlank(station.Item("CallLetters")))
            d.AddParameter("@Channel", u.OverrideBlank(station.Item("Channel")))
            d.AddParameter("@MediaAffiliateKey", u.DBValue(station.Item("MediaAffiliateKey")))
            d.AddParameter("@SalesTaxKey", u.DBValue(station.Item("SalesTaxKey")))
            d.AddParameter("@SalesTax2Key", u.DBValue(station.Item("SalesTax2Key")))
            d.AddParameter("@Comments", u.DBValue(station.Item("Comments")))
            d.AddParameter("@VendorContactKey", u.DBValue(station.Item("VendorContactKey")))
            d.ExecNonQuery("sptCompanyMediaUpdate")
            ' A negative return value from the procedure adds the error "-1"; otherwise the
            ' returned value is sent back as CompanyMediaKey.
            If d.ReturnValue < 0 Then
                'Negative return values are errors.
                Me.appendError("-1")
            Else
                Me.data.Item("CompanyMediaKey") = d.ReturnValue
            End If

            Return Me.setResponse()

        End Function

        ''' <summary>
        ''' Links each user in addedContacts to the station through sptCompanyMediaContactInsert,
        ''' one call per entry.
        ''' </summary>
        Public Function updateStationUsers(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            Dim companyMediaKey As Long = u.OverrideBlank(parms.Item("CompanyMediaKey"), 0, "")
            Dim addedContacts As Array = parms.Item("addedContacts")
            ' Unlike updateStation, this needs only record access, not the adminsetup_media
            ' function.
            If Not checkAccess("tCompanyMedia", companyMediaKey) Then
                Return setResponseAccessDenied()
            End If

            'add new user/contact
            If Not addedContacts Is Nothing Then

                Dim i As Integer
                Dim userKey As Long
                Dim contact As com.TheSilentGroup.Fluorine.ASObject
                For i = 0 To addedContacts.Length - 1
                    contact = addedContacts(i)
                    ' This local userKey holds each contact's key; an entry without UserKey is
                    ' sent as 0.
                    userKey = u.OverrideBlank(contact.Item("UserKey"), 0, "")
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyMediaKey", SqlDbType.Int, companyMediaKey)
                    d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                    d.ExecNonQuery("sptCompanyMediaContactInsert")
                Next i
            End If

            Me.data.Item("CompanyMediaKey") = companyMediaKey
            Return Me.setResponse()
        End Function

        ''' <summary>
        ''' Removes one contact from a station and echoes both keys back so the client can update
        ''' its list.
        ''' </summary>
        Public Function deleteStationUsers(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            Dim companyMediaKey As Long = u.OverrideBlank(parms.Item("CompanyMediaKey"), 0, "")
            Dim contactKey As Long = u.OverrideBlank(parms.Item("ContactKey"), 0, "")
            If Not checkAccess("tCompanyMedia", companyMediaKey) Then
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters(False)
            d.AddParameter("@CompanyMediaKey", SqlDbType.Int, companyMediaKey)
            ' The ContactKey parameter is passed to the procedure as @UserKey.
            d.AddParameter("@UserKey", SqlDbType.Int, contactKey)
            d.ExecNonQuery("sptCompanyMediaContactDelete")

            Me.data.Item("CompanyMediaKey") = companyMediaKey
            Me.data.Item("ContactKey") = contactKey
            Return Me.setResponse()
        End Function


        ''' <summary>
        ''' Returns Conversation Data
        ''' </summary>
        Public Function loadConversations(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            ' Loads the diary entries for one vendor company, filters them by type, and moves
            ' their attachments into one separate table.
            If Me.initRequest(request) = False Then Return Me.response

            ' A selected type count of 0, with the fixed flags below, is what goes to
            ' applyDiaryFilter: tasks and emails off, notes, employee performance and calendar on.
            Dim selectedTypeCount As Integer = 0

            'If no types exist in the request then we are loading all 
            Dim showTaskCount As Integer = 0
            Dim showEmailCount As Integer = 0
            Dim showNoteCount As Integer = 1
            Dim showEmployeePerformanceCount As Integer = 1
            Dim showCalendarCount As Integer = 1

            ' conversationMax is held in a Byte; 0 means no limit was given and is passed as it
            ' stands to getDiary.
            Dim conversationCount As Byte = u.OverrideBlank(parms.Item("conversationMax"), 0, "")
            Dim conversationTotalCount As Integer = 0
            Dim unreadCount As Integer = 0

            Dim vendorKey As Long = u.OverrideBlank(parms.Item("VendorKey"), 0, "")
            Dim firstLoad As Boolean = u.OverrideBlank(parms.Item("firstLoad"), False, "")
            Dim isSearch As Boolean = False
            ' isSearch comes from the top-level searchText parameter, while the diary search below
            ' reads searchText from the options object.
            If u.OverrideBlank(parms.Item("searchText")).Length > 0 Then
                isSearch = True
            End If

            Dim assignedUserKey As Integer = u.OverrideBlank(parms.Item("assignedUserKey"), 0, "")

            'load conversations
            Dim conversation As ArrayList = ActivityCore.getDiary(Me.companyKey, Me.userKey, "tCompany", vendorKey,
                                                                    unreadCount, conversationCount, conversationTotalCount,
                                                                  u.OverrideBlank(parms.Item("options")("searchText")),
                                                                  u.OverrideBlank(parms.Item("StartDate")), u.OverrideBlank(parms.Item("EndDate")))
            conversation = ActivityCore.applyDiaryFilter(conversation, Me.userKey, selectedTypeCount, showTaskCount, showEmailCount,
                                                         showNoteCount, showEmployeePerformanceCount, showCalendarCount, 0)

            'build attachments
            Dim attachmentDT As DataTable = Nothing
            ' Every attachment row from every item is copied into one table whose columns come
            ' from the first attachment table met, and each item's Attachments entry is then
            ' removed so the conversation array carries no tables.
            For Each item In conversation
                If item("Attachments") IsNot Nothing Then
                    Dim dt As DataTable = item("Attachments")
                    For Each dr In dt.Rows
                        If attachmentDT Is Nothing Then
                            attachmentDT = dt.Clone
                        End If
                        attachmentDT.ImportRow(dr)
                    Next
                    item.Remove("Attachments")
                End If
            Next
            Me.data.Add("conversation", conversation.ToArray)

            If conversationTotalCount > 0 Then
                ' With no max given the page size is taken as 10: a total of 25 and a max of 0
                ' gives 25 > 10, so more exists; a total of 8 and a max of 20 gives false.
                If conversationTotalCount > If(conversationCount > 0, conversationCount, 10) Then
                    Me.data.Add("conversationHasMore", True)
                Else
                    Me.data.Add("conversationHasMore", False)
                End If
            Else
                Me.data.Add("conversationHasMore", False)
            End If
            Me.data.Add("unreadCount", unreadCount)
            Me.data.Add("firstLoad", firstLoad)
            Me.data.Add("isSearch", isSearch)

            ' If no item had attachments, attachmentDT is still Nothing when it is added.
            Me.addTable(attachmentDT, "attachments")

            Return Me.setResponse()
        End Function


        ''' <summary>
        ''' Returns the vendor contacts for a station as contactCopy.
        ''' </summary>
        Public Function getContactsListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            Dim companyMediaKey As Long = u.OverrideBlank(parms.Item("CompanyMediaKey"), 0, "")
            If Not checkAccess("tCompanyMedia", companyMediaKey) Then
                Return setResponseAccessDenied()
            End If
            d.RemoveParameters(False)
            d.AddParameter("@CompanyMediaKey", companyMediaKey)
            Dim dv As DataView = d.ExecuteDataView("spGetVendorContactsMedia")
            Me.addTable(dv.ToTable, "contactCopy")
            Return Me.setResponse()
        End Function

        ''' <summary>
        ''' Lists the vendor invoices for a station, or with countOnly returns only their count.
        ''' </summary>
        Public Function getVInvoicesListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal countOnly As Boolean = False) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response

            Dim companyMediaKey As Long = u.OverrideBlank(parms.Item("CompanyMediaKey"), 0, "")
            If Not checkAccess("tCompanyMedia", companyMediaKey) Then
                Return setResponseAccessDenied()
            End If

            ' Both query forms end with a trailing space after FROM, so the WHERE clause can be
            ' appended directly.
            Dim sql As String = ""
            If countOnly Then
                sql = "SELECT COUNT(VoucherKey) AS VendorInvoiceCount FROM vListing_Voucher (nolock) "
            Else
                sql = "SELECT VoucherKey, [Invoice Number] as Invoice_Number"
                sql += ", [Invoice Amount] as Invoice_Amount"
                sql += ", [Invoice Amount Open] as Invoice_Amount_Open"
                sql += ", [Invoice Status] as Invoice_Status"
                sql += " FROM vListing_Voucher (nolock) "
            End If

            ' When the RestrictToGLCompany preference is 1, rows are limited to GL companies that
            ' the current user has rows for in tUserGLCompanyAccess; a null GLCompanyKey is
            ' compared as 0.
            If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
                sql += "WHERE CompanyMediaKey = " & companyMediaKey.ToString & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString & ") "
            Else
                ' For station key 42 this gives "WHERE CompanyMediaKey = 42".
                sql += "WHERE CompanyMediaKey = " & companyMediaKey.ToString
            End If

            d.RemoveParameters(False)
            ' The count path returns a new object holding only VendorInvoiceCount, not the usual
            ' response built by setResponse.
            If countOnly Then
                Dim response As New com.TheSilentGroup.Fluorine.ASObject
                response.Item("VendorInvoiceCount") = d.ExecuteDataRow(CommandType.Text, sql).Item("VendorInvoiceCount")
                Return response
            Else
                ' Ordering is appended only for the full listing, after the WHERE clause.
                sql += " ORDER BY [Invoice Number]"
                Me.dt = d.ExecuteDataTable(CommandType.Text, sql)
                Me.addTable(Me.dt, "vendorInvoice")

                Return Me.setResponse()
            End If

        End Function

        ''' <summary>
        ''' Lists the insertion orders for a station, or with countOnly returns only their count; it
        ''' follows the same query building as getVInvoicesListing.
        ''' </summary>
        Public Function getPOListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal countOnly As Boolean = False) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            Dim companyMediaKey As Long = u.OverrideBlank(parms.Item("CompanyMediaKey"), 0, "")
            If Not checkAccess("tCompanyMedia", companyMediaKey) Then
                Return setResponseAccessDenied()
            End If

            Dim sql As String = ""
            If countOnly Then
                sql = "SELECT COUNT(PurchaseOrderKey) AS POCount FROM vListing_InsertionOrder (nolock) "
            Else
                sql = "SELECT PurchaseOrderKey, [Order Number] as Order_Number"
                sql += ", [Order Date] as Order_Date"
                sql += ", [Amount Gross] as Gross_Amount"
                sql += ", Status"
                sql += " FROM vListing_InsertionOrder (nolock) "
            End If

            ' Uses the same GL company restriction as the invoice listing, driven by the
            ' RestrictToGLCompany preference.
            If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
                sql += "WHERE CompanyMediaKey = " & companyMediaKey.ToString & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString & ") "
            Else
                sql += "WHERE CompanyMediaKey = " & companyMediaKey.ToString
            End If

            d.RemoveParameters(False)
            ' The count path returns a new object holding only POCount.
            If countOnly Then
                Dim response As New com.TheSilentGroup.Fluorine.ASObject
                response.Item("POCount") = d.ExecuteDataRow(CommandType.Text, sql).Item("POCount")
                Return response
            Else
                sql += " ORDER BY [Order Number]"
                Me.dt = d.ExecuteDataTable(CommandType.Text, sql)
                ' Order_Date is converted to the user's local time before the table is added.
                u.TableToLocalTime(Me.dt, "Order_Date", 0, userKey, Nothing)
                Me.addTable(Me.dt, "POs")

                Return Me.setResponse()
            End If

        End Function

        ''' <summary>
        ''' Deletes a station through sptCompanyMediaDelete and echoes its key when the return value
        ''' is not negative.
        ''' </summary>
        Public Function deleteStation(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            Dim companyMediaKey As Long = u.OverrideBlank(parms.Item("CompanyMediaKey"), 0, "")
            If Not checkAccess("tCompanyMedia", companyMediaKey) Then
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters(False)
            ' The key is passed as an Int parameter with a size of 16.
            d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, companyMediaKey)
            d.ExecNonQuery("sptCompanyMediaDelete")
            ' A negative return value adds the error "-1" and the key is not echoed.
            If d.ReturnValue < 0 Then
                'Negative return values are errors.
                Me.appendError("-1")
            Else
                Me.data.Item("CompanyMediaKey") = companyMediaKey
            End If

            Return Me.setResponse()

        End Function

        ''' <summary>
        ''' Saves through updateStation with the same request, so initRequest and the access check
        ''' run again inside it, and returns the saved key as stationKey.
        ''' </summary>
        Public Function UpdateEDI(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Me.initRequest(request) = False Then Return Me.response
            Dim data As com.TheSilentGroup.Fluorine.ASObject = Me.updateStation(request)
            ' The key is read from the "data" entry of the object that updateStation returns.
            Me.response.Item("stationKey") = data.Item("data")("CompanyMediaKey")
            Return Me.response
        End Function


        ''' <summary>
        ''' Cleans an import row before validation: checks lengths and day offsets, forces the
        ''' station kind, turns vendor, market and item values into their keys, and reads Active as
        ''' a boolean.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            Dim functions As New Functions
            Dim v As GALTEVIO.Framework.Validation = validation
            'perform any data clean up
            v.validLength("Name", 250)
            v.validLength("StationID", 50)
            ' Date1Days through Date5Days are checked as numbers.
            v.validNumber("Date1Days", 0, False)
            v.validNumber("Date2Days", 0, False)
            v.validNumber("Date3Days", 0, False)
            v.validNumber("Date4Days", 0, False)
            v.validNumber("Date5Days", 0, False)

            ' Imported rows are always stored as MediaKind 2, matching the default in
            ' loadStationAdd.
            v.setFieldValue("MediaKind", 2)
            ' Each entity field is replaced by the key resolved for the importing company; the
            ' market and item lookups get an extra argument of -1, and the item lookup is limited
            ' to Broadcast items.
            v.setEntityKey("VendorKey", f.ValidVendor(v.companyKey, v.getFieldValue("VendorKey")))
            v.setEntityKey("MediaMarketKey", f.ValidMediaMarket(v.companyKey, v.getFieldValue("MediaMarketKey"), -1))
            v.setEntityKey("ItemKey", f.ValidItemID(v.companyKey, v.getFieldValue("ItemKey"), GALTEVIO.Framework.ItemType.Broadcast, -1))
            v.validBoolean("Active", True)

            ' The row counts as prepared only when no row errors were recorded by the checks
            ' above.
            Return Not v.rowErrorsExist
        End Function

        ''' <summary>
        ''' Requires Name, StationID and VendorKey on each imported row and passes only when no row
        ''' errors exist.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            Dim v As GALTEVIO.Framework.Validation = validation
            v.required("Name")
            v.required("StationID")
            v.required("VendorKey")
            Return Not v.rowErrorsExist
        End Function

    End Class
End Namespace
