' Serves contacts through a REST-style API by overriding APIBase's GET, POST, PUT and DELETE
' handlers. The write handlers read a batch from parms("array") and reject it outright when it is
' empty or holds more than 100 items. Otherwise they handle each item on its own and report its
' outcome through appendSuccess or appendError, so one failing item does not stop the rest. GET
' branches on the last path segment: "search" and "recent" call Contact.getList, and any other
' segment loads one contact by the contactKey in the query string. Keys are decrypted on the way
' in and encrypted on the way out; generateContactResponse shapes each returned contact, and
' addContactFields maps request fields to the columns the EDI import processor takes.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
''' <summary>
''' Works against request state reached through Me (parms, context, companyKey, userKey) and the
''' request, data and path members, and answers through the appendError, appendSuccess and
''' setupResponse calls used below.
''' </summary>
Public Class Contacts
    Inherits APIBase

    ''' <summary>
    ''' The stored path is what getHandler later splits on "/" to pick its branch.
    ''' </summary>
    Sub New(ByVal path As String)
        Me.path = path
    End Sub

#Region " DELETE "
    ''' <summary>
    ''' Deletes a batch of contacts. Each item's encrypted contactKey is decrypted and passed to
    ''' deleteContact, and each item gets its own success or error entry.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        Dim contac As New WJAPP.Modules.CM.Contact
        ' One request object is reused for the whole batch, so clearParams must run before each
        ' item's parameters are added.
        Dim robj As New RemoteObjectRequest(Me.companyKey, Me.userKey)
        Dim hData As New ASObject

        ' The batch size is checked before anything is deleted: 101 items fail as a whole with
        ' -900 and a 429 status, 0 items fail with -901 and a 400 status, and 1 to 100 items are
        ' processed.
        If Me.parms("array").Length > 100 Then
            'Too many objects in array
            hData.Clear()
            hData.Add("error", Me.responseErrors("-900", "contact"))
            appendError(hData)
            setupResponse(Me.context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf Me.parms("array").Length = 0 Then
            'empty array
            hData.Clear()
            hData.Add("error", Me.responseErrors("-901", "contact"))
            appendError(hData)
            setupResponse(Me.context, StatusCodes.BAD_REQUEST)
        Else
            'Loop through each object and process it
            For Each hp As Object In Me.parms("array")
                ' Clearing at the start of each pass keeps one item's contactKey or error from
                ' carrying into the next item's entry.
                hData.Clear()

                'reset delete params
                robj.clearParams()

                'add delete parameters 
                robj.addParam("userKey", Decrypt(u.OverrideBlank(hp("contactKey"))))

                'delete contact
                Dim obj As ASObject = contac.deleteContact(robj)

                'add any valid data
                If obj.ContainsKey("contactKey") Then hData.Add("contactKey", Encrypt(obj("contactKey")))

                'check for errors
                If obj.ContainsKey("error") Then
                    'This should never happen, as a contact can be deleted.

                    'generate 400 error
                    hData.Add("error", Me.responseErrors(obj, "contact", APIBase.StatusCodes.BAD_REQUEST))

                    'append data
                    appendError(hData)
                Else
                    'append data
                    appendSuccess(hData)
                End If
            Next
        End If
    End Sub
#End Region

#Region " GET "
    ''' <summary>
    ''' Reads contacts. The last segment of the path, lowercased, selects the branch: for
    ''' "api/contacts/Search" it is "search". A path that ends in "/" leaves an empty last segment
    ''' and falls to Case Else.
    ''' </summary>
    Public Overrides Sub getHandler()
        Dim tp As Array = u.OverrideBlank(path).Split("/")
        Dim contactKey As Long = 0
        Dim Contact As New WJAPP.Modules.CM.Contact(True)
        Dim robj As New RemoteObjectRequest(Me.companyKey, Me.userKey)
        Dim hData As New ASObject

        ' The module's userKey is set before any call to getList or getContact.
        Contact.userKey = Me.userKey

        ' The Case Else branch also covers every segment other than "search" and "recent", so a
        ' plain contacts path is treated as a single-contact lookup.
        Select Case tp(tp.Length - 1).ToLower
            Case "search"
                ' Url.Query is the raw query text, so these are substring tests: any key or value
                ' that contains one of the three words lets the search run.
                If request.Url.Query.Contains("name") Or _
                    request.Url.Query.Contains("companyKey") Or _
                    request.Url.Query.Contains("dateUpdated") Then

                    '//////////////////////////////////////////////////////////////////

                    'local vars
                    Dim criteriaOptions As New ASObject
                    Dim apiResponse As ASObject
                    Dim dt As DataTable
                    Dim results As New ArrayList

                    'setup parameters
                    criteriaOptions.Add("companyKey", Decrypt(u.OverrideBlank(request.QueryString("companyKey"))))
                    ' Only companyKey is decrypted here, so callers send the encrypted companyKey
                    ' they received in earlier responses.
                    criteriaOptions.Add("searchText", u.OverrideBlank(request.QueryString("name")))
                    ' The three-argument OverrideBlank form is used for the two flag options,
                    ' while the other options use the one-argument form.
                    criteriaOptions.Add("getFavorites", u.OverrideBlank(request.QueryString("getFavorites"), 0, ""))
                    criteriaOptions.Add("getRecents", u.OverrideBlank(request.QueryString("getRecents"), 0, ""))
                    criteriaOptions.Add("dateUpdated", u.OverrideBlank(request.QueryString("dateUpdated")))

                    'search contacts
                    robj.clearParams()
                    robj.addParam("criteriaOptions", criteriaOptions)
                    ' getList returns an ASObject whose "data" entry holds the search result table
                    ' under "searchResults".
                    apiResponse = Contact.getList(robj)

                    'get datatable (returned in data("searchResults"))
                    dt = apiResponse("data")("searchResults")

                    'check for access denied
                    If u.OverrideBlank(apiResponse("accessDenied"), False) Then
                        ' Access denied adds error -905 and returns before data.Add, so the
                        ' response has no "contact" key and no status is set here, unlike the 401
                        ' the single-contact branch sets.
                        hData.Clear()
                        hData.Add("error", Me.responseErrors("-905", "contact"))
                        appendError(hData)
                        Return 'exit   
                    End If

                    'check for errors or zero recursds
                    If Not dt Is Nothing Then
                        'process each row in the search results data table
                        For Each dr As Object In dt.Rows
                            'convert the row and build its contact response
                            results.Add(generateContactResponse(u.getASObjectFromDataRow(dr)))
                        Next
                    End If

                    ' When the table is Nothing, "contact" is an empty list rather than an error,
                    ' so a search with no matches still succeeds.
                    data.Add("contact", results)

                Else
                    'missing search params
                    hData.Clear()
                    ' Error -909 is raised when none of name, companyKey or dateUpdated appears in
                    ' the query.
                    hData.Add("error", Me.responseErrors("-909", "contact"))
                    appendError(hData)
                End If

            ' Lists recent contacts with fixed criteria: getRecents is 1 and the other options are
            ' zero or empty. Unlike search, the rows are read from data("recents"), not
            ' data("searchResults").
            Case "recent"
                '//////////////////////////////////////////////////////////////////////////////////////

                'local vars
                Dim criteriaOptions As New ASObject
                Dim apiResponse As ASObject
                Dim dt As DataTable
                Dim results As New ArrayList

                'setup parameters
                criteriaOptions.Add("companyKey", 0)
                criteriaOptions.Add("searchText", String.Empty)
                criteriaOptions.Add("getFavorites", 0)
                criteriaOptions.Add("getRecents", 1)
                criteriaOptions.Add("dateUpdated", String.Empty)

                'search contacts
                robj.clearParams()
                robj.addParam("criteriaOptions", criteriaOptions)
                apiResponse = Contact.getList(robj)

                'get datatable (returned in data("recents"))
                dt = apiResponse("data")("recents")

                'check for access denied
                If u.OverrideBlank(apiResponse("accessDenied"), False) Then
                    hData.Clear()
                    hData.Add("error", Me.responseErrors("-905", "contact"))
                    appendError(hData)
                    Return 'exit   
                End If

                'check for errors or zero recursds
                If Not dt Is Nothing Then
                    'process each row in the recents data table
                    For Each dr As Object In dt.Rows
                        'convert the row and build its contact response
                        results.Add(generateContactResponse(u.getASObjectFromDataRow(dr)))
                    Next
                End If

                ' As in search, rows go through generateContactResponse, so both branches return
                ' "contact" as a list of the same shape.
                data.Add("contact", results)

            ' Fetches one contact. A missing query string gives -907 and a blank contactKey gives
            ' -906. Decryption failures are caught below and mapped to -908.
            Case Else
                Try
                    If request.QueryString.HasKeys Then
                        If request.QueryString("contactKey") IsNot Nothing Then
                            If request.QueryString("contactKey").Length > 0 Then
                                ' The key is decrypted and then converted with CLng, so a value
                                ' that decrypts to text that is not numeric also throws and
                                ' reaches the Catch block.
                                contactKey = CLng(APIBase.Decrypt(request.QueryString("contactKey")))
                                'get contact from DB
                                robj.clearParams()
                                robj.addParam("contactKey", contactKey)
                                Dim cont As ASObject = Contact.getContact(robj)

                                ' Access denied sets a 401 status as well as error -905. The
                                ' search and recent branches add the error without setting a
                                ' status.
                                If CBool(cont("accessDenied")) Then
                                    'return 401
                                    hData.Clear()
                                    hData.Add("error", Me.responseErrors("-905", "contact"))
                                    appendError(hData)

                                    setupResponse(Me.context, StatusCodes.UNAUTHORIZED)
                                Else

                                    'now create the response object
                                    Dim contDT As ASObject = cont("data")("contact")
                                    ' Of the two variables, only emailArr is used: it collects the
                                    ' address entries, even though each entry holds an address and
                                    ' not an email.
                                    Dim contResp As New ASObject, emailArr As New ArrayList
                                    'Build out addresses array
                                    For Each dr As DataRow In cont("data")("address").Rows
                                        ' Each address row becomes an object nested under an
                                        ' "address" key, with camelCase names and the AddressKey
                                        ' encrypted, so the list has the form [{"address": {...}},
                                        ' ...].
                                        Dim eResp As New ASObject, email As New ASObject
                                        email.Add("addressKey", Encrypt(dr.Item("AddressKey")))
                                        email.Add("addressName", u.OverrideBlank(dr.Item("AddressName")))
                                        email.Add("address1", u.OverrideBlank(dr.Item("Address1")))
                                        email.Add("address2", u.OverrideBlank(dr.Item("Address2")))
                                        email.Add("address3", u.OverrideBlank(dr.Item("Address3")))
                                        email.Add("city", u.OverrideBlank(dr.Item("City")))
                                        email.Add("state", u.OverrideBlank(dr.Item("State")))
                                        email.Add("postalcode", u.OverrideBlank(dr.Item("PostalCode")))
                                        email.Add("country", u.OverrideBlank(dr.Item("Country")))
                                        eResp.Add("address", email)
                                        emailArr.Add(eResp)
                                    Next

                                    ' The address list is stored on the contact record itself,
                                    ' which is where generateContactResponse looks for
                                    ' "addresses".
                                    contDT.Add("addresses", emailArr)

                                    ' Groups are copied only when present. The GL access table is
                                    ' renamed to "glCompanies", the key generateContactResponse
                                    ' reads.
                                    If Not IsNothing(cont("data")("groups")) Then contDT.Add("groups", cont("data")("groups"))

                                    If Not IsNothing(cont("data")("tGLCompanyAccess")) Then contDT.Add("glCompanies", cont("data")("tGLCompanyAccess"))

                                    ' With isZap=1 the single contact is wrapped in a one-element
                                    ' list, matching the list shape of search and recent.
                                    ' Otherwise "contact" is a bare object.
                                    If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                                        Dim arr As New ArrayList
                                        arr.Add(generateContactResponse(contDT))
                                        data.Add("contact", arr)
                                    Else
                                        data.Add("contact", generateContactResponse(contDT))
                                    End If
                                End If
                            Else
                                'blank contact key
                                hData.Clear()
                                hData.Add("error", Me.responseErrors("-906", "contact"))
                                appendError(hData)
                            End If
                        End If
                    Else
                        'no query string
                        hData.Clear()
                        hData.Add("error", Me.responseErrors("-907", "contact"))
                        appendError(hData)
                    End If
                Catch ex As Exception
                    ' The exception message text decides the mapping: the two decrypt and Base-64
                    ' parse messages become error -908, and any other exception is reported as
                    ' "Unknown error:" followed by its message.
                    If ex.Message.Contains("Length of the data to decrypt is invalid.") Or ex.Message.Contains("Invalid character in a Base-64 string") Then
                        hData.Clear()
                        hData.Add("error", Me.responseErrors("-908", "contact"))
                        appendError(hData)
                    Else
                        Me.appendError("Unknown error: " + ex.Message)
                    End If
                Finally

                End Try
        End Select
    End Sub

    'takes an asobject of a built contact record and spits out an ASObject for response in JSON
    Private Function generateContactResponse(ByVal cont As ASObject) As ASObject
        ' Builds the JSON-facing contact from a row or from an assembled record. Column names
        ' become camelCase keys, the key columns (UserKey, CompanyKey, AddedByKey, UpdatedByKey)
        ' are encrypted, and date columns pass through isoDate. UserKey is emitted as
        ' "contactKey", the value the delete and PUT handlers later take back.
        Dim contResp As New ASObject
        contResp.Add("contactKey", Encrypt(cont("UserKey"))) 'userKey
        contResp.Add("contactFullName", u.OverrideBlank(cont("ContactFullName"))) 'contact full name
        contResp.Add("phone", u.OverrideBlank(cont("Phone1"))) 'phone
        contResp.Add("cell", u.OverrideBlank(cont("Cell")))
        contResp.Add("fax", u.OverrideBlank(cont("Fax"))) 'fax
        contResp.Add("email", u.OverrideBlank(cont("Email"))) 'work email
        contResp.Add("companyMainPhone", u.OverrideBlank(cont("CompanyMainPhone"))) 'company main phone
        contResp.Add("companyName", u.OverrideBlank(cont("CompanyName"))) 'company name
        contResp.Add("timeZoneIndex", u.OverrideBlank(cont("TimeZoneIndex"))) 'timezone index
        contResp.Add("userCompanyName", u.OverrideBlank(cont("UserCompanyName"))) 'userCompanyName
        contResp.Add("firstName", u.OverrideBlank(cont("FirstName"))) 'first name
        contResp.Add("lastName", u.OverrideBlank(cont("LastName"))) 'last name
        contResp.Add("title", u.OverrideBlank(cont("Title"))) 'title
        contResp.Add("companyKey", Encrypt(u.OverrideBlank(cont("CompanyKey")))) 'company key
        contResp.Add("linkedInURL", u.OverrideBlank(cont("LinkedInURL"))) 'LinkedInURL
        contResp.Add("twitterID", u.OverrideBlank(cont("TwitterID"))) 'TwitterID
        contResp.Add("addedByKey", Encrypt(u.OverrideBlank(cont("AddedByKey")))) 'AddedByKey
        contResp.Add("contractor", u.OverrideBlank(cont("Contractor"))) 'Contractor
        contResp.Add("divisionName", u.OverrideBlank(cont("DivisionName"))) 'DivisionName
        contResp.Add("doNotMail", u.OverrideBlank(cont("DoNotMail"))) 'DoNotMail
        contResp.Add("doNotFax", u.OverrideBlank(cont("DoNotFax"))) 'DoNotFax
        contResp.Add("doNotCall", u.OverrideBlank(cont("DoNotCall"))) 'DoNotCall
        contResp.Add("doNotEmail", u.OverrideBlank(cont("DoNotEmail"))) 'DoNotEmail
        ' DateAdded, DateUpdated and Birthday are the only fields formatted with isoDate; every
        ' other value is copied as it is.
        contResp.Add("dateAdded", isoDate(u.OverrideBlank(cont("DateAdded")))) 'date added
        contResp.Add("dateUpdated", isoDate(u.OverrideBlank(cont("DateUpdated")))) 'date updated
        contResp.Add("invoiceEmails", u.OverrideBlank(cont("InvoiceEmails"))) 'InvoiceEmails
        contResp.Add("productName", u.OverrideBlank(cont("ProductName"))) 'ProductName
        contResp.Add("updatedByKey", Encrypt(u.OverrideBlank(cont("UpdatedByKey")))) 'UpdatedByKey
        contResp.Add("active", u.OverrideBlank(cont("Active"))) 'Active
        contResp.Add("birthday", isoDate(u.OverrideBlank(cont("Birthday")))) 'Birthday
        ' SSOAuthenticationOff is emitted under two keys. "doNotUseSSO" is the name
        ' addContactFields reads back on write.
        contResp.Add("doNotUseSSO", u.OverrideBlank(cont("SSOAuthenticationOff"))) 'SSOAuthenticationOff
        contResp.Add("sSOAuthenticationOff", u.OverrideBlank(cont("SSOAuthenticationOff"))) 'SSOAuthenticationOff
        contResp.Add("contactOwnerName", u.OverrideBlank(cont("ContactOwnerName"))) 'contact owner name
        'addresses
        If u.OverrideBlank(cont("addresses")).Length > 0 Then contResp.Add("addresses", cont("addresses"))
        'glCompanies
        If u.OverrideBlank(cont("glCompanies")).Length > 0 Then contResp.Add("glCompanies", cont("glCompanies"))
        'groups
        If u.OverrideBlank(cont("groups")).Length > 0 Then contResp.Add("groups", cont("groups"))

        'process custom fields
        If Not cont("CF") Is Nothing Then
            ' Custom fields arrive as cont("CF") with a "fields" list and a "values" map keyed "f"
            ' plus FieldDefKey. For a field with FieldDefKey 12, the value is read from
            ' values("f12") and emitted under the field's QualifiedFieldName. Fields whose
            ' qualified name is blank are skipped.
            For Each fld In cont("CF")("fields")
                If u.OverrideBlank(fld("QualifiedFieldName")).Length() > 0 Then
                    contResp.Add(fld("QualifiedFieldName"), u.OverrideBlank(cont("CF")("values")("f" & fld("FieldDefKey"))))
                End If
            Next
        End If

        ' The result holds only these mapped keys, so a column not listed here never reaches the
        ' client.
        Return contResp
    End Function
#End Region

#Region " POST "
    ''' <summary>
    ''' Creates contacts from a batch. One EDI processor of ImportType.Contacts is built once and
    ''' reused for every item, with the same 0 and 100 batch limits as delete.
    ''' </summary>
    Public Overrides Sub postHandler()
        Dim FH As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Contacts, Me.companyKey, Me.userKey)
        Dim params As New ASObject
        Dim results As New ASObject
        Dim adata As New ASObject

        If Me.parms("array").Length > 100 Then
            'Too many objects in array
            adata.Clear()
            adata.Add("error", Me.responseErrors("-900", "contact"))
            appendError(adata)
            setupResponse(Me.context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf Me.parms("array").Length = 0 Then
            'empty array
            adata.Clear()
            adata.Add("error", Me.responseErrors("-901", "contact"))
            appendError(adata)
            setupResponse(Me.context, StatusCodes.BAD_REQUEST)
        Else
            'Loop through each object and process it
            For Each obj As Object In Me.parms("array")
                ' Fresh objects for each item keep fields from one item out of the next item's
                ' import parameters and response.
                adata = New ASObject
                results = New ASObject
                params = New ASObject

                'contact from a user
                addContactFields(params, obj)

                ' POST calls ProcessData with params alone, while PUT passes True as a second
                ' argument. That argument is the only difference between the two handlers'
                ' processing.
                results = FH.ProcessData(params)

                'Set contactKey
                Dim appData As New ASObject

                ' The contactKey is encrypted into appData when present, but appData is appended
                ' only on success. A failed item's entry carries just the error.
                If results("contactKey") IsNot Nothing Then appData.Add("contactKey", APIBase.Encrypt(results("contactKey")))

                'check for errors
                If results("errors") IsNot Nothing Then
                    Dim subObj As New ASObject
                    ' The whole results object goes to responseErrors, which builds the 400-class
                    ' error from its "errors" content.
                    subObj.Add("error", Me.responseErrors(results, "contact", APIBase.StatusCodes.BAD_REQUEST))
                    appendError(subObj)
                Else
                    ' A success echoes the caller's original item under "data" next to the
                    ' encrypted key.
                    appData.Add("data", obj)

                    'send response
                    appendSuccess(appData)
                End If
            Next
        End If
    End Sub
#End Region

#Region " PUT "
    ''' <summary>
    ''' Updates contacts from a batch. It follows POST's flow, but calls ProcessData with True and
    ''' tests results with ContainsKey rather than IsNot Nothing.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim FH As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Contacts, Me.companyKey, Me.userKey)
        Dim params As New ASObject
        Dim results As New ASObject
        Dim adata As New ASObject

        If Me.parms("array").Length > 100 Then
            'Too many objects in array
            adata.Clear()
            adata.Add("error", Me.responseErrors("-900", "contact"))
            appendError(adata)
            setupResponse(Me.context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf Me.parms("array").Length = 0 Then
            'empty array
            adata.Clear()
            adata.Add("error", Me.responseErrors("-901", "contact"))
            appendError(adata)
            setupResponse(Me.context, StatusCodes.BAD_REQUEST)
        Else
            'Loop through each object and process it
            For Each obj As Object In Me.parms("array")
                adata = New ASObject
                results = New ASObject
                params = New ASObject

                addContactFields(params, obj)

                results = FH.ProcessData(params, True)

                'Set contactKey
                Dim appData As New ASObject

                ' ContainsKey is true even when the stored value is Nothing, where POST's IsNot
                ' Nothing test would skip it.
                If results.ContainsKey("contactKey") Then appData.Add("contactKey", APIBase.Encrypt(results("contactKey")))

                'check for errors
                If results.ContainsKey("errors") Then
                    ' Before the error is built, gridKey is taken from the failing item when that
                    ' item supplies a non-blank one.
                    Dim subObj As New ASObject

                    'set the gridKey if it was passed
                    If u.OverrideBlank(obj("gridKey")).Length > 0 Then gridKey = obj("gridKey")

                    subObj.Add("error", Me.responseErrors(results, "contact", APIBase.StatusCodes.BAD_REQUEST))
                    appendError(subObj)
                Else
                    appData.Add("data", obj)

                    'send response
                    appendSuccess(appData)
                End If
            Next
        End If
    End Sub
#End Region

#Region " Utility "
    ''' <summary>
    ''' Copies API fields from the request item into the import columns ProcessData expects, as
    ''' addField(dest, src, column, requestField). The True flag appears only on key-valued fields:
    ''' contactKey, linkedCompanyKey and ownerKey.
    ''' </summary>
    Private Sub addContactFields(ByVal dest As ASObject, ByVal src As ASObject)
        'contact info
        dest.Item("isImport") = isImport
        ' addContact is the only field given a fourth argument (1) along with False.
        addField(dest, src, "AddContact", "addContact", False, 1)
        addField(dest, src, "UserKey", "contactKey", True)
        ' Two request fields feed the CompanyKey column, the name first and then the key, and
        ' OwnerKey likewise takes contactOwner and then ownerKey.
        addField(dest, src, "CompanyKey", "linkedCompanyName")
        addField(dest, src, "CompanyKey", "linkedCompanyKey", True)
        addField(dest, src, "ClientDivisionKey", "clientDivision")
        addField(dest, src, "ClientProductKey", "clientProduct")
        addField(dest, src, "PrimaryContact", "primaryContact")
        addField(dest, src, "OwnerKey", "contactOwner")
        addField(dest, src, "OwnerKey", "ownerKey", True)
        addField(dest, src, "FirstName", "firstName")
        addField(dest, src, "MiddleName", "middleName")
        addField(dest, src, "LastName", "lastName")
        addField(dest, src, "Salutation", "salutation")
        addField(dest, src, "UserCompanyName", "userCompanyName")
        addField(dest, src, "Phone1", "phone1")
        addField(dest, src, "Phone2", "phone2")
        addField(dest, src, "Fax", "fax")
        addField(dest, src, "Pager", "pager")
        addField(dest, src, "Cell", "cell")
        addField(dest, src, "Title", "title")
        addField(dest, src, "Email", "email")
        addField(dest, src, "Assistant", "assistant")
        addField(dest, src, "AssistantPhone", "assistantPhone")
        addField(dest, src, "AssistantEmail", "assistantEmail")
        addField(dest, src, "Birthday", "birthday")
        addField(dest, src, "SpouseName", "spouseName")
        addField(dest, src, "Children", "children")
        addField(dest, src, "Anniversary", "anniversary")
        addField(dest, src, "Hobbies", "hobbies")
        addField(dest, src, "Comments", "comments")
        addField(dest, src, "TwitterID", "twitterID")
        addField(dest, src, "LinkedInURL", "linkedInUrl")
        addField(dest, src, "ContactMethod", "contactMethod")
        addField(dest, src, "DoNotMail", "doNotMail")
        addField(dest, src, "DoNotFax", "doNotFax")
        addField(dest, src, "DoNotCall", "doNotCall")
        addField(dest, src, "DoNotEmail", "doNotEmail")
        ' The request's doNotUseSSO maps to SSOAuthenticationOff, the reverse of the key
        ' generateContactResponse emits.
        addField(dest, src, "SSOAuthenticationOff", "doNotUseSSO")
        addField(dest, src, "ReportsToKey", "reportsToName")
        addField(dest, src, "Department", "department")
        addField(dest, src, "DateHired", "dateHired")

        addField(dest, src, "PersonalWorkAddress1", "workAddress1")
        addField(dest, src, "PersonalWorkAddress2", "workAddress2")
        addField(dest, src, "PersonalWorkAddress3", "workAddress3")
        addField(dest, src, "PersonalWorkCity", "workCity")
        addField(dest, src, "PersonalWorkState", "workState")
        addField(dest, src, "PersonalWorkPostalCode", "workPostalCode")
        addField(dest, src, "PersonalWorkCountry", "workCountry")
        addField(dest, src, "HomeAddress1", "homeAddress1")
        addField(dest, src, "HomeAddress2", "homeAddress2")
        addField(dest, src, "HomeAddress3", "homeAddress3")
        addField(dest, src, "HomeCity", "homeCity")
        addField(dest, src, "HomeState", "homeState")
        addField(dest, src, "HomePostalCode", "homePostalCode")
        addField(dest, src, "HomeCountry", "homeCountry")
        addField(dest, src, "OtherAddress1", "otherAddress1")
        addField(dest, src, "OtherAddress2", "otherAddress2")
        addField(dest, src, "OtherAddress3", "otherAddress3")

        addField(dest, src, "OtherCity", "otherCity")
        addField(dest, src, "OtherState", "otherState")
        addField(dest, src, "OtherPostalCode", "otherPostalCode")
        addField(dest, src, "OtherCountry", "otherCountry")

        addField(dest, src, "Active", "active")
        addField(dest, src, "ClientVendorLogin", "clientVendorLogin")
        addField(dest, src, "CMFolderKey", "folder")
        addField(dest, src, "DateConverted", "dateConverted")
        addField(dest, src, "GLCompanies", "glCompanies")
        addField(dest, src, "GLCompanyKey", "glCompany")
        addField(dest, src, "MarketingLists", "marketingLists")
        addField(dest, src, "NewPassword", "newPassword")
        addField(dest, src, "SecurityGroupKey", "securityGroup")
        addField(dest, src, "Services", "services")
        addField(dest, src, "TitleKey", "titleID")
        addField(dest, src, "Skills", "skills")
        addField(dest, src, "SystemID", "systemID")
        addField(dest, src, "TimeZoneIndex", "timeZoneIndex")
        ' userID fills the UserID column apart from the email field above.
        addField(dest, src, "UserID", "userID") 'email
        addField(dest, src, "UserRole", "userRole")
        addField(dest, src, "InvoiceEmailName", "invoiceEmailName")
        addField(dest, src, "InvoiceEmailAddress", "invoiceEmailAddress")
        addField(dest, src, "InvoiceExcludeAttachment", "invoiceExcludeAttachment")
        ' Custom fields run last, for the "Contact" entity with the "CF_General_" prefix, after
        ' all the fixed columns are in dest.
        addCustomFields("Contact", "CF_General_", dest, src)
    End Sub
#End Region

End Class
End Namespace
