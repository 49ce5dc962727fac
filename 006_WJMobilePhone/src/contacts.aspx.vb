' Serves the mobile contact screen: Page_Load first calls initRequest and loads the session user
' and the company's folder preferences, then uses methodName to pick one action (load, save, add,
' change company, list projects or delete). Each action called from Page_Load builds or extends
' oResponse and sends it itself. Load, save, change-company and delete first run a parameterised
' ownership query against the page's companyKey and stop with an error response when it finds no
' row. loadData and updateData share one flat set of field names (B, H, O and C address blocks,
' each with an update flag), so a change to either method must be matched in the other. The folder
' flags are filled before dispatch, and loadData copies useContactFolders into its reply.
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules
Imports System.Web.UI
Imports com.TheSilentGroup.Fluorine

''' <summary>
''' All request handling starts in Page_Load. Methods that take sendJSON either send the response
''' themselves (True) or return the serialized oResponse to their caller (False).
''' </summary>
Public Class contacts
    Inherits MobilePage

    Protected list As String
    Protected contactList As String
    Protected mf As New WJMobile.Framework.Functions
    ''' <summary>
    ''' Filled in Page_Load from the UserKey values of both the posted form and the query string.
    ''' </summary>
    Public mlUserKey As Long
    Protected address As String = ""
    Protected addressGoogle As String = ""
    ''' <summary>
    ''' Only getSetup reads this, passing it with userKey to getInitList.
    ''' </summary>
    Protected listID As String = "Contact"
    Protected reportKey As Long
    Protected defaultSearch As String
    ''' <summary>
    ''' The five folder flags are set only by loadPreferenceFolderFlags. Of these, only
    ''' useContactFolders is sent to the client, by loadData.
    ''' </summary>
    Protected useCompanyFolders As Boolean
    Protected useContactFolders As Boolean
    Protected useOppFolders As Boolean
    Protected useLeadFolders As Boolean
    Protected useActivityFolders As Boolean


    ''' <summary>
    ''' Order matters: initRequest runs before anything else, and the folder flags are loaded before
    ''' dispatch so loadData can report useContactFolders. Each handler reached from the Select
    ''' sends its own response.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim oContact As New sales.Contact
        If Not initRequest(True) Then returnFailure()
        mlUserKey = u.OverrideBlank(u.OverrideBlank(Request.Form("UserKey"), Request.QueryString("UserKey")), 0L, "")
        s.Load("user", userKey, False)
        ' Must run before the Select so the flags already hold the company's settings when a
        ' handler reads them.
        loadPreferenceFolderFlags()


        ' An action name not listed here, or the cases "new" and "searchPage", runs no code in
        ' this block.
        Select Case methodName
            Case "loadContact"
                ' True makes loadData send the reply itself instead of returning the serialized
                ' text.
                Call loadData(True)

            Case "save"
                Call updateData()

            Case "new"

            Case "add"
                addData()

            Case "changeCompany"
                changeCompany()

            Case "getProjects"
                Call getProjects(True)

            Case "delete"
                deleteData()

            Case "searchPage"

        End Select



    End Sub


    ''' <summary>
    ''' Unlike the handlers, this writes nothing to the response. It returns the serialized initial
    ''' list for the page's userKey and the "Contact" list id, so the caller must output the string.
    ''' </summary>
    Protected Function getSetup() As String
        Dim oReport As New WJMobile.Common.reportFilter
        Dim oResponse As ASObject
        oResponse = oReport.getInitList(userKey, listID)
        Return SerializeASObject(oResponse)
    End Function

    ''' <summary>
    ''' Joins the seven address columns through the library formatter, then turns each CR-LF pair
    ''' into &lt;br&gt; so the lines render in HTML. For example, a street line and a city line come
    ''' back as "street&lt;br&gt;city".
    ''' </summary>
    Protected Function formatAddress(ByVal r As DataRow) As String

        formatAddress = Replace(GALTEVIO.Framework.Reports.Common.FormatAddress(r("Address1"), r("Address2"), r("Address3"), r("City"), r("State"), r("PostalCode"), r("Country")), vbCrLf, "<br>")

    End Function

    ''' <summary>
    ''' Same result as the DataRow overload, for an address already copied into an ASObject with the
    ''' same seven keys.
    ''' </summary>
    Protected Function formatAddress(ByVal r As ASObject) As String

        formatAddress = Replace(GALTEVIO.Framework.Reports.Common.FormatAddress(r("Address1"), r("Address2"), r("Address3"), r("City"), r("State"), r("PostalCode"), r("Country")), vbCrLf, "<br>")

    End Function

    ''' <summary>
    ''' Reads the company's tPreference row and sets each of the five folder flags to True only when
    ''' its column equals 1. Any other number sets it to False. When the populated check fails, no
    ''' flag is touched, so they keep their current values (False on a new page).
    ''' </summary>
    Private Sub loadPreferenceFolderFlags()

        Dim r As DataRow
        Dim sSql As String

        d.RemoveParameters(False)
        sSql = "select * from tPreference (nolock) where CompanyKey =" & companyKey
        r = d.ExecuteDataRow(CommandType.Text, sSql)

        If d.Populated Then

            If u.OverrideNull(r("UseCompanyFolders"), 0L) = 1 Then
                useCompanyFolders = True
            Else
                useCompanyFolders = False
            End If

            If u.OverrideNull(r("UseContactFolders"), 0L) = 1 Then
                useContactFolders = True
            Else
                useContactFolders = False
            End If

            If u.OverrideNull(r("UseOppFolders"), 0L) = 1 Then
                useOppFolders = True
            Else
                useOppFolders = False
            End If

            If u.OverrideNull(r("UseActivityFolders"), 0L) = 1 Then
                useActivityFolders = True
            Else
                useActivityFolders = False
            End If

            If u.OverrideNull(r("UseLeadFolders"), 0L) = 1 Then
                useLeadFolders = True
            Else
                useLeadFolders = False
            End If

        End If

    End Sub



    ''' <summary>
    ''' Lists projects tied to the contact whose key is in parms("UserKey"): those where the contact
    ''' is the billing contact or is assigned. Without the prjAccessAny right, the list is further
    ''' narrowed to projects the page's userKey is also assigned to. With sendJSON True the reply is
    ''' sent and "" returned; otherwise the serialized oResponse is returned.
    ''' </summary>
    Protected Function getProjects(Optional sendJSON As Boolean = False) As String
        ' returns a list of user's active projects


        Dim sSql As String = ""


        Dim lUserKey As Long = u.OverrideNull(parms("UserKey"), 0L)

        ' Active is mapped from the text 'YES' to 1 and from any other value to 0. Ordering by
        ' Active desc then lists active projects first, each group sorted by ProjectNumber.
        sSql = "select v.ProjectKey, v.ProjectNumber, v.ProjectName, case when v.Active = 'YES' then 1 else 0 end as Active from vListing_Project v (nolock)"
        ' The join and the a.UserKey filter are added under the same test. The alias a therefore
        ' exists exactly when the WHERE clause refers to it.
        If Not s.Right("prjAccessAny") Then sSql += " inner join tAssignment a (nolock) on v.ProjectKey = a.ProjectKey"
        sSql += " Where "
        If Not s.Right("prjAccessAny") Then sSql += " a.UserKey = " & userKey & " AND "
        ' The parentheses keep the OR together after the optional AND. With the join, the filter
        ' reads a.UserKey = current AND (billing contact OR assigned).
        sSql += " ( v.BillingContact = " & lUserKey & " OR v.ProjectKey in (Select ProjectKey from tAssignment (nolock) Where UserKey =  " & lUserKey & ")  )"
        sSql += " order by v.Active desc, v.ProjectNumber "


        d.RemoveParameters(False)
        Dim t As DataTable = d.ExecuteDataTable(CommandType.Text, sSql)
        ' The rows are added to the response as the table named "projects", which both return
        ' paths below carry.
        addTable(t, "projects", "", True)


        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function


    ''' <summary>As on save, the contact must be this company's.</summary>
    Private Function isCompanyContact(ByVal contactUserKey As Long) As Boolean
        ' True only when a tUser row has this key and its OwnerCompanyKey equals the page's
        ' companyKey. A key of 0 or a contact owned by another company gives False. Both values
        ' are passed as parameters, not pasted into the SQL.
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", contactUserKey, 0, 0)
        d.AddParameter("@OwnerCompanyKey", companyKey, 0, 0)
        Return d.ExecuteDataRow(CommandType.Text, "select UserKey from tUser (nolock) where UserKey = @UserKey and OwnerCompanyKey = @OwnerCompanyKey") IsNot Nothing
    End Function

    ''' <summary>
    ''' Builds the flat record that the contact form edits. After the ownership check it fetches the
    ''' contact and its two address tables through getUser. It then presets every B, H, O and C
    ''' field, fills each block whose stored key matches a row, and derives the display name,
    ''' company name and display address. updateData reads these same names and update flags back.
    ''' </summary>
    Protected Function loadData(Optional sendJSON As Boolean = False) As String

        Dim lKey As Long = u.OverrideBlank(parms("UserKey"), 0L, "")

        ' A refused key still produces a reply carrying the error, either returned serialized or
        ' sent, and no contact data is read.
        If Not isCompanyContact(lKey) Then
            appendError("You do not have the right to view this contact", "", 0L, "")
            If Not sendJSON Then Return SerializeASObject(oResponse)
            sendResponse()
            Return ""
        End If

        Dim oContact As New sales.Contact
        Dim dataUser As ASObject = oContact.getUser(lKey)
        ' tableToASObject keeps only the first row of the "contact" table, so all later user(...)
        ' reads come from that row.
        Dim user As ASObject = tableToASObject(dataUser("data")("contact"))

        Dim data As ASObject = New ASObject
        data.Item("UserKey") = user("UserKey")
        data.Item("FirstName") = u.OverrideNull(user("FirstName"), "")
        data.Item("LastName") = u.OverrideNull(user("LastName"), "")
        data.Item("Email") = user("Email")
        data.Item("Phone1") = user("Phone1")
        data.Item("Cell") = user("Cell")
        data.Item("CMFolderKey") = user("CMFolderKey")
        data.Item("FolderName") = user("FolderName")
        data.Item("CompanyKey") = user("CompanyKey")
        data.Item("LinkedCompanyName") = u.OverrideNull(user("LinkedCompanyName"), "")
        data.Item("UserCompanyName") = u.OverrideNull(user("UserCompanyName"), "")

        ' Business, home and other addresses are matched in addressListUser; the company default
        ' address is matched only in addressListCompany.
        Dim dtBusinessAddress As DataTable = dataUser("data")("addressListUser")
        Dim dtOtherAddress As DataTable = dataUser("data")("addressListCompany")

        ' UserKey
        Dim userBusinessAddressKey As Long = u.OverrideNull(user("AddressKey"), 0L)
        Dim userHomeAddressKey As Long = u.OverrideNull(user("HomeAddressKey"), 0L)
        Dim userOtherAddressKey As Long = u.OverrideNull(user("OtherAddressKey"), 0L)
        Dim userDefaultAddressKey As Long = u.OverrideNull(user("DefaultAddressKey"), 0L)
        ' Every block starts with key 0, empty text and its update flag False. The client
        ' therefore always receives the full set of fields, even when the contact has no
        ' addresses, and updateData only rewrites a block whose flag the client turns on.
        data.Item("BAddressKey") = 0
        data.Item("BAddressName") = ""
        data.Item("BAddress1") = ""
        data.Item("BAddress2") = ""
        data.Item("BAddress3") = ""
        data.Item("BCity") = ""
        data.Item("BState") = ""
        data.Item("BPostalCode") = ""
        data.Item("BCountry") = ""
        data.Item("updateBusinessAddress") = False
        data.Item("HAddressKey") = 0
        data.Item("HAddressName") = ""
        data.Item("HAddress1") = ""
        data.Item("HAddress2") = ""
        data.Item("HAddress3") = ""
        data.Item("HCity") = ""
        data.Item("HState") = ""
        data.Item("HPostalCode") = ""
        data.Item("HCountry") = ""
        data.Item("updateHomeAddress") = False
        data.Item("OAddressKey") = 0
        data.Item("OAddressName") = ""
        data.Item("OAddress1") = ""
        data.Item("OAddress2") = ""
        data.Item("OAddress3") = ""
        data.Item("OCity") = ""
        data.Item("OState") = ""
        data.Item("OPostalCode") = ""
        data.Item("OCountry") = ""
        data.Item("updateOtherAddress") = False
        data.Item("CAddressKey") = 0
        data.Item("CAddressName") = ""
        data.Item("CAddress1") = ""
        data.Item("CAddress2") = ""
        data.Item("CAddress3") = ""
        data.Item("CCity") = ""
        data.Item("CState") = ""
        data.Item("CPostalCode") = ""
        data.Item("CCountry") = ""
        data.Item("updateCompanyAddress") = False


        Dim rAddr As DataRow
        Dim nAddressKey As Long
        ' One pass over the user's addresses can fill up to three blocks. The > 0 tests keep an
        ' unset key (0) from matching any row. A row whose key is stored for two kinds fills both
        ' blocks.
        For Each rAddr In dtBusinessAddress.Rows

            nAddressKey = rAddr("AddressKey")
            If userBusinessAddressKey > 0 Then

                If nAddressKey = userBusinessAddressKey Then
                    data.Item("BAddressKey") = nAddressKey
                    data.Item("BAddressName") = u.OverrideNull(rAddr("AddressName"), "")
                    data.Item("BAddress1") = u.OverrideNull(rAddr("Address1"), "")
                    data.Item("BAddress2") = u.OverrideNull(rAddr("Address2"), "")
                    data.Item("BAddress3") = u.OverrideNull(rAddr("Address3"), "")
                    data.Item("BCity") = u.OverrideNull(rAddr("City"), "")
                    data.Item("BState") = u.OverrideNull(rAddr("State"), "")
                    data.Item("BPostalCode") = u.OverrideNull(rAddr("PostalCode"), "")
                    data.Item("BCountry") = u.OverrideNull(rAddr("Country"), "")
                End If

            End If


            If userHomeAddressKey > 0 Then

                If nAddressKey = userHomeAddressKey Then
                    data.Item("HAddressKey") = nAddressKey
                    data.Item("HAddressName") = u.OverrideNull(rAddr("AddressName"), "")
                    data.Item("HAddress1") = u.OverrideNull(rAddr("Address1"), "")
                    data.Item("HAddress2") = u.OverrideNull(rAddr("Address2"), "")
                    data.Item("HAddress3") = u.OverrideNull(rAddr("Address3"), "")
                    data.Item("HCity") = u.OverrideNull(rAddr("City"), "")
                    data.Item("HState") = u.OverrideNull(rAddr("State"), "")
                    data.Item("HPostalCode") = u.OverrideNull(rAddr("PostalCode"), "")
                    data.Item("HCountry") = u.OverrideNull(rAddr("Country"), "")
                End If

            End If

            If userOtherAddressKey > 0 Then

                If nAddressKey = userOtherAddressKey Then
                    data.Item("OAddressKey") = nAddressKey
                    data.Item("OAddressName") = u.OverrideNull(rAddr("AddressName"), "")
                    data.Item("OAddress1") = u.OverrideNull(rAddr("Address1"), "")
                    data.Item("OAddress2") = u.OverrideNull(rAddr("Address2"), "")
                    data.Item("OAddress3") = u.OverrideNull(rAddr("Address3"), "")
                    data.Item("OCity") = u.OverrideNull(rAddr("City"), "")
                    data.Item("OState") = u.OverrideNull(rAddr("State"), "")
                    data.Item("OPostalCode") = u.OverrideNull(rAddr("PostalCode"), "")
                    data.Item("OCountry") = u.OverrideNull(rAddr("Country"), "")
                End If

            End If
        Next


        ' Only the company list is searched for the contact's DefaultAddressKey, and the loop
        ' stops at the first match.
        If userDefaultAddressKey > 0 Then

            For Each rAddr In dtOtherAddress.Rows

                nAddressKey = rAddr("AddressKey")

                If nAddressKey = userDefaultAddressKey Then

                    data.Item("CAddressKey") = nAddressKey
                    data.Item("CAddressName") = u.OverrideNull(rAddr("AddressName"), "")
                    data.Item("CAddress1") = u.OverrideNull(rAddr("Address1"), "")
                    data.Item("CAddress2") = u.OverrideNull(rAddr("Address2"), "")
                    data.Item("CAddress3") = u.OverrideNull(rAddr("Address3"), "")
                    data.Item("CCity") = u.OverrideNull(rAddr("City"), "")
                    data.Item("CState") = u.OverrideNull(rAddr("State"), "")
                    data.Item("CPostalCode") = u.OverrideNull(rAddr("PostalCode"), "")
                    data.Item("CCountry") = u.OverrideNull(rAddr("Country"), "")

                    Exit For
                End If

            Next

        End If

        ' Built from the raw row values, with a single space between them, e.g. "Ann" and "Lee"
        ' give "Ann Lee".
        data.Item("UserName") = user("FirstName") & " " & user("LastName")

        ' A contact's own company name wins over the linked company's. For example,
        ' UserCompanyName "" with LinkedCompanyName "North Ltd" yields CompanyName "North Ltd".
        If u.OverrideBlank(data("UserCompanyName"), "").Length > 0 Then
            data.Item("CompanyName") = data("UserCompanyName")
        Else
            data.Item("CompanyName") = data("LinkedCompanyName")

        End If


        ' The display address is the business block when a business key is stored, else the
        ' company block when a default key is stored, else blank. Example: AddressKey 0 and
        ' DefaultAddressKey 12 copy the C fields. A stored business key with no matching row
        ' copies the empty B fields.
        If userBusinessAddressKey > 0 Then
            data.Item("Address1") = data.Item("BAddress1")
            data.Item("Address2") = data.Item("BAddress2")
            data.Item("Address3") = data.Item("BAddress3")
            data.Item("City") = data.Item("BCity")
            data.Item("State") = data.Item("BState")
            data.Item("PostalCode") = data.Item("BPostalCode")
            data.Item("Country") = data.Item("BCountry")

        ElseIf userDefaultAddressKey > 0 Then
            data.Item("Address1") = data.Item("CAddress1")
            data.Item("Address2") = data.Item("CAddress2")
            data.Item("Address3") = data.Item("CAddress3")
            data.Item("City") = data.Item("CCity")
            data.Item("State") = data.Item("CState")
            data.Item("PostalCode") = data.Item("CPostalCode")
            data.Item("Country") = data.Item("CCountry")

        Else
            data.Item("Address1") = ""
            data.Item("Address2") = ""
            data.Item("Address3") = ""
            data.Item("City") = ""
            data.Item("State") = ""
            data.Item("PostalCode") = ""
            data.Item("Country") = ""

        End If

        ' Passed along so the client knows the company's contact-folder setting.
        data.Item("UseContactFolders") = useContactFolders


        ' oResponse is replaced here, so anything added to it earlier in this request is not sent.
        oResponse = New ASObject
        oResponse.Add("data", data)

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function


    ''' <summary>
    ''' Saves an edited contact from parms("data") in a fixed order. One ownership query comes
    ''' first. Then each of the three user addresses and the company address is written according to
    ''' its update flag, and the three resulting keys are stored on tUser. Next, the other contact
    ''' fields go through updateContact, and last the four final address keys are returned so the
    ''' client can keep any newly inserted ones.
    ''' </summary>
    Private Sub updateData()

        Dim data As ASObject
        Dim dataNew As ASObject
        data = DirectCast(parms.Item("data"), ASObject)

        ' Each flag decides whether its address block is written at all. With the flag off, the
        ' incoming key is kept unchanged.
        Dim updateBusinessAddress As Boolean = u.OverrideBlank(data("updateBusinessAddress"), False, "")
        Dim updateHomeAddress As Boolean = u.OverrideBlank(data("updateHomeAddress"), False, "")
        Dim updateOtherAddress As Boolean = u.OverrideBlank(data("updateOtherAddress"), False, "")
        Dim updateCompanyAddress As Boolean = u.OverrideBlank(data("updateCompanyAddress"), False, "")

        ' This local hides the page-level userKey for the rest of the method, so every later
        ' userKey here means the edited contact.
        Dim userKey As Long = u.OverrideBlank(data("UserKey"), 0L, "")
        Dim contactCompanyKey As Long = u.OverrideBlank(data("CompanyKey"), 0L, "")

        ' As the contact list shows them, the contact must be this company's; its company and the addresses named must be its own
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@OwnerCompanyKey", companyKey, 0, 0)
        d.AddParameter("@ContactCompanyKey", contactCompanyKey, 0, 0)
        d.AddParameter("@BAddressKey", CLng(u.OverrideBlank(data("BAddressKey"), 0L, "")), 0, 0)
        d.AddParameter("@HAddressKey", CLng(u.OverrideBlank(data("HAddressKey"), 0L, "")), 0, 0)
        d.AddParameter("@OAddressKey", CLng(u.OverrideBlank(data("OAddressKey"), 0L, "")), 0, 0)
        d.AddParameter("@CAddressKey", CLng(u.OverrideBlank(data("CAddressKey"), 0L, "")), 0, 0)
        ' Passes only when all of these hold: the contact is owned by this company; each incoming
        ' B, H and O key is 0 or equals the key already stored in that column of the contact's
        ' row; the contact company is 0 or owned by this company (a company with no owner counts
        ' as owning itself); and the C key is 0 or an address of that contact company. Example:
        ' BAddressKey 7 passes only if tUser.AddressKey is 7, while 0 stands for a new address.
        If d.ExecuteDataRow(CommandType.Text, "select UserKey from tUser (nolock) where UserKey = @UserKey and OwnerCompanyKey = @OwnerCompanyKey" & _
            " and @BAddressKey in (0, isnull(AddressKey, 0)) and @HAddressKey in (0, isnull(HomeAddressKey, 0)) and @OAddressKey in (0, isnull(OtherAddressKey, 0))" & _
            " and (@ContactCompanyKey = 0 or @ContactCompanyKey in (select CompanyKey from tCompany (nolock) where isnull(OwnerCompanyKey, CompanyKey) = @OwnerCompanyKey))" & _
            " and (@CAddressKey = 0 or @CAddressKey in (select AddressKey from tAddress (nolock) where CompanyKey = @ContactCompanyKey))") Is Nothing Then
            appendError("You do not have the right to update this contact", "", 0L, "")
            sendResponse()
            Exit Sub
        End If

        ' This instance is tied to tUser and the contact and is used for the business, home and
        ' other addresses. A separate instance without that link handles the company address.
        Dim oAddress As New sales.Address(companyKey, contactCompanyKey, "tUser", userKey)

        ' Addresses are stored in tCompany with a relationship to tUser

        Dim address As ASObject = New ASObject 'used to hold address info
        Dim addressNew As New ASObject  'used to pass 'new' address info back to client if necessary
        Dim userBusinessAddressKey As Long = 0
        Dim userHomeAddressKey As Long = 0
        Dim userOtherAddressKey As Long = 0
        Dim userDefaultAddressKey As Long = 0
        Dim companyDefaultAddressKey As Long = 0
        Dim saveAddressKey As Long = 0


        ' Business Address
        Dim addressKey As Long = 0
        Dim sql As String = ""
        addressKey = u.OverrideBlank(data("BAddressKey"), 0L, "")
        address.Item("AddressKey") = u.OverrideBlank(data("BAddressKey"), 0L, "")
        address.Item("AddressName") = u.OverrideBlank(data("BAddressName"), "")
        address.Item("Address1") = Trim(u.OverrideBlank(data("BAddress1"), ""))
        address.Item("Address2") = Trim(u.OverrideBlank(data("BAddress2"), ""))
        address.Item("Address3") = Trim(u.OverrideBlank(data("BAddress3"), ""))
        address.Item("City") = Trim(u.OverrideBlank(data("BCity"), ""))
        address.Item("State") = Trim(u.OverrideBlank(data("BState"), ""))
        address.Item("PostalCode") = Trim(u.OverrideBlank(data("BPostalCode"), ""))
        address.Item("Country") = Trim(u.OverrideBlank(data("BCountry"), ""))


        ' Starts as the incoming key, so an unflagged address keeps its link.
        userBusinessAddressKey = addressKey
        If updateBusinessAddress Then

            ' When hasAddress returns False, an existing address is deleted and the link is set to
            ' 0, which later writes NULL to tUser. Otherwise the row is updated when it has a key,
            ' or inserted, in which case the new key becomes the link.
            If oAddress.hasAddress(address, "") = False Then
                userBusinessAddressKey = 0
                If addressKey > 0 Then
                    oAddress.deleteAddress(addressKey)
                End If
            Else

                If addressKey > 0 Then
                    oAddress.updateAddress(address)
                Else
                    userBusinessAddressKey = oAddress.insertAddress(address)
                End If
            End If
        End If

        If userBusinessAddressKey > 0 Then
            addressNew = address
        End If


        ' Home Address
        addressKey = u.OverrideBlank(data("HAddressKey"), 0L, "")
        address.Item("AddressKey") = u.OverrideBlank(data("HAddressKey"), 0L, "")
        address.Item("AddressName") = u.OverrideBlank(data("HAddressName"), "")
        address.Item("Address1") = Trim(u.OverrideBlank(data("HAddress1"), ""))
        address.Item("Address2") = Trim(u.OverrideBlank(data("HAddress2"), ""))
        address.Item("Address3") = Trim(u.OverrideBlank(data("HAddress3"), ""))
        address.Item("City") = Trim(u.OverrideBlank(data("HCity"), ""))
        address.Item("State") = Trim(u.OverrideBlank(data("HState"), ""))
        address.Item("PostalCode") = Trim(u.OverrideBlank(data("HPostalCode"), ""))
        address.Item("Country") = Trim(u.OverrideBlank(data("HCountry"), ""))

        ' Same rules as the business address. For example, HAddressKey 0 with the flag on and
        ' filled fields inserts a row, and its new key becomes userHomeAddressKey.
        userHomeAddressKey = addressKey
        If updateHomeAddress Then
            If oAddress.hasAddress(address, "") = False Then
                userHomeAddressKey = 0
                If addressKey > 0 Then
                    oAddress.deleteAddress(addressKey)
                End If
            Else
                If addressKey > 0 Then
                    oAddress.updateAddress(address)
                Else
                    userHomeAddressKey = oAddress.insertAddress(address)
                End If
            End If
        End If

        ' Other Address
        addressKey = u.OverrideBlank(data("OAddressKey"), 0L, "")

        address.Item("AddressKey") = u.OverrideBlank(data("OAddressKey"), 0L, "")
        address.Item("AddressName") = u.OverrideBlank(data("OAddressName"), "")
        address.Item("Address1") = Trim(u.OverrideBlank(data("OAddress1"), ""))
        address.Item("Address2") = Trim(u.OverrideBlank(data("OAddress2"), ""))
        address.Item("Address3") = Trim(u.OverrideBlank(data("OAddress3"), ""))
        address.Item("City") = Trim(u.OverrideBlank(data("OCity"), ""))
        address.Item("State") = Trim(u.OverrideBlank(data("OState"), ""))
        address.Item("PostalCode") = Trim(u.OverrideBlank(data("OPostalCode"), ""))
        address.Item("Country") = Trim(u.OverrideBlank(data("OCountry"), ""))

        ' Same rules again for the other address, with the result stored in OtherAddressKey.
        userOtherAddressKey = addressKey
        If updateOtherAddress Then
            If oAddress.hasAddress(address, "") = False Then
                userOtherAddressKey = 0
                If addressKey > 0 Then
                    oAddress.deleteAddress(addressKey)
                End If
            Else
                If addressKey > 0 Then
                    oAddress.updateAddress(address)
                Else
                    userOtherAddressKey = oAddress.insertAddress(address)
                End If
            End If
        End If

        ' Company Address
        oAddress = New sales.Address(companyKey, contactCompanyKey, "", 0L)
        addressKey = u.OverrideBlank(data("CAddressKey"), 0L, "")
        address.Item("AddressKey") = u.OverrideBlank(data("CAddressKey"), 0L, "")
        address.Item("AddressName") = u.OverrideBlank(data("CAddressName"), "")
        address.Item("Address1") = Trim(u.OverrideBlank(data("CAddress1"), ""))
        address.Item("Address2") = Trim(u.OverrideBlank(data("CAddress2"), ""))
        address.Item("Address3") = Trim(u.OverrideBlank(data("CAddress3"), ""))
        address.Item("City") = Trim(u.OverrideBlank(data("CCity"), ""))
        address.Item("State") = Trim(u.OverrideBlank(data("CState"), ""))
        address.Item("PostalCode") = Trim(u.OverrideBlank(data("CPostalCode"), ""))
        address.Item("Country") = Trim(u.OverrideBlank(data("CCountry"), ""))

        ' Unlike the user addresses, a company address is never deleted, and the incoming key is
        ' kept when hasAddress returns False. Only a filled address is updated or inserted.
        companyDefaultAddressKey = addressKey
        If updateCompanyAddress Then
            If oAddress.hasAddress(address, "") = False Then
            Else
                If addressKey > 0 Then
                    oAddress.updateAddress(address)
                Else
                    companyDefaultAddressKey = oAddress.insertAddress(address)
                    'update company with new default address key
                    sql = "update tCompany" & _
                        " set DefaultAddressKey = " & companyDefaultAddressKey & _
                        " where CompanyKey = " & contactCompanyKey
                    d.RemoveParameters(False)
                    ' Points the contact's company at the address just inserted, as its
                    ' DefaultAddressKey.
                    d.ExecNonQuery(CommandType.Text, sql, False)

                End If
            End If
        End If

        ' The company address is taken for addressNew only when no business key remains.
        If userBusinessAddressKey = 0 And companyDefaultAddressKey > 0 Then
            addressNew = address
        End If

        ' Update User Record
        sql = "update tUser "

        ' All three links are written on every save, as the key or as NULL when it is 0, so a
        ' deleted address leaves no stale key. AddressKey opens the SET clause, and each later
        ' column starts with a comma.
        If userBusinessAddressKey > 0 Then
            sql += " Set AddressKey = " & userBusinessAddressKey
        Else
            sql += " Set AddressKey = NULL "
        End If

        If userHomeAddressKey > 0 Then
            sql += " ,HomeAddressKey = " & userHomeAddressKey
        Else
            sql += " ,HomeAddressKey = NULL "
        End If

        If userOtherAddressKey > 0 Then
            sql += " ,OtherAddressKey = " & userOtherAddressKey
        Else
            sql += " ,OtherAddressKey = NULL "
        End If

        sql += " where UserKey = " & userKey

        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, sql, False)


        'Update the user record

        Dim oContact As New sales.Contact
        ' The contact is read again after the address writes, so the record given to updateContact
        ' starts from stored values, and only the fields set below change.
        Dim dataUser As ASObject = oContact.getUser(userKey)
        Dim user As ASObject = tableToASObject(dataUser("data")("contact"))
        oContact.userKey = s.UserKey
        oContact.companyKey = s.CompanyKey
        oContact.data = New ASObject

        user.Item("UserKey") = userKey
        user.Item("FirstName") = u.OverrideBlank(data("FirstName"), "")
        user.Item("LastName") = u.OverrideBlank(data("LastName"), "")
        user.Item("CompanyKey") = u.OverrideBlank(data("CompanyKey"), 0L, "")
        user.Item("UserCompanyName") = u.OverrideBlank(data("UserCompanyName"), "")
        user.Item("Phone1") = u.OverrideBlank(data("Phone1"), "")
        user.Item("Cell") = u.OverrideBlank(data("Cell"), "")
        user.Item("Email") = u.OverrideBlank(data("Email"), "")
        user.Item("CMFolderKey") = u.OverrideBlank(data("CMFolderKey"), 0L, "")
        ' This is the incoming company address key, or the key of the address inserted above.
        user.Item("LinkedCompanyAddressKey") = companyDefaultAddressKey
        oContact.updateContact(user)

        ' Returns the final keys, where 0 means no address. For example, a cleared business
        ' address comes back with BAddressKey 0.
        oResponse = New ASObject
        oResponse.Item("BAddressKey") = userBusinessAddressKey
        oResponse.Item("HAddressKey") = userHomeAddressKey
        oResponse.Item("OAddressKey") = userOtherAddressKey
        oResponse.Item("CAddressKey") = companyDefaultAddressKey

        sendResponse()

    End Sub

    ''' <summary>
    ''' Copies the first row into an ASObject keyed by column name. An empty table gives an empty
    ''' object, and any further rows are ignored. The Int16 counter covers up to 32,767 columns.
    ''' </summary>
    Private Function tableToASObject(ByVal tbl As DataTable) As ASObject

        Dim returnASObject As New ASObject

        'Only first row
        If tbl.Rows.Count > 0 Then
            Dim row As DataRow = tbl.Rows(0)
            Dim intColumn As Int16
            For intColumn = 0 To tbl.Columns.Count - 1
                returnASObject(tbl.Columns.Item(intColumn).ColumnName) = row.Item(tbl.Columns.Item(intColumn).ColumnName)
            Next intColumn

        End If

        Return returnASObject

    End Function


    ''' <summary>
    ''' Fills defaults for the add form: only the contact part is switched on, keys and WWP flags
    ''' are 0, the lead status and stage come from the company's lists, the assignee is the logged
    ''' user, and the activity date is today.
    ''' </summary>
    Protected Function newData(Optional sendJSON As Boolean = False) As String

        data.Item("AddContact") = 1
        data.Item("AddCompany") = 0
        data.Item("AddOpportunity") = 0
        data.Item("AddActivity") = 0

        data.Item("UserKey") = 0

        data.Item("dataCMFolderKey") = 0

        data.Item("CompanyCMFolderKey") = 0

        data.Item("OpportunityCMFolderKey") = 0

        data.Item("ActivityCMFolderKey") = 0

        data.Item("LinkedCompanyKey") = 0
        data.Item("LinkedCompanyName") = ""

        data.Item("WWPNeedSupply") = 0
        data.Item("WWPTimeline") = 0
        data.Item("WWPBudget") = 0

        Dim dv As DataView

        d.RemoveParameters(False)
        ' Takes the first active status in DisplayOrder as the default. When the populated check
        ' fails, key 0 and an empty name are used instead.
        dv = d.ExecuteDataView(CommandType.Text, "SELECT * FROM tLeadStatus (nolock) WHERE Active=1 and CompanyKey = " & companyKey & " Order By DisplayOrder")
        If d.Populated <> 0 Then
            data.Item("LeadStatusKey") = u.OverrideNull(dv.Item(0).Item("LeadStatusKey"), 0L)
            data.Item("LeadStatusName") = u.OverrideNull(dv.Item(0).Item("LeadStatusName"), "")
        Else
            data.Item("LeadStatusKey") = 0
            data.Item("LeadStatusName") = ""

        End If

        d.RemoveParameters(False)
        ' Same rule for lead stages, except that no Active filter is applied.
        dv = d.ExecuteDataView(CommandType.Text, "SELECT * FROM tLeadStage (nolock) WHERE CompanyKey = " & companyKey & " Order By DisplayOrder")
        If d.Populated <> 0 Then
            data.Item("LeadStageKey") = u.OverrideNull(dv.Item(0).Item("LeadStageKey"), 0L)
            data.Item("LeadStageName") = u.OverrideNull(dv.Item(0).Item("LeadStageName"), "")
        Else
            data.Item("LeadStageKey") = 0
            data.Item("LeadStageName") = ""

        End If

        'default add forms 'assigned to' look for user
        data.Item("AssignedTo") = s.Session("LoggedUserKey")
        data.Item("AssignedToName") = s.Session("LoggedFirstName") & " " & s.Session("LoggedLastName")

        data.Item("ActivityDate") = Today()

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If
    End Function

    ''' <summary>
    ''' Validates the add request and derives the fields updateMultiAdd needs. All errors are
    ''' collected before the errorsExist check, so the client gets every message at once, and
    ''' nothing is saved when any error exists. On success the new contact's key is returned as
    ''' contactKey.
    ''' </summary>
    Private Sub addData()

        Dim data As ASObject

        data = DirectCast(parms.Item("data"), ASObject)

        Dim sEmail As String = u.OverrideBlank(data("Email"), "")

        ' An empty email is allowed; only a non-empty one must pass validation.
        If sEmail.Length > 0 Then
            If Not u.ValidateEMail(sEmail, "") Then
                appendError("The email address is invalid", "", 0L, "")
            End If

        End If


        'Validate Add Company Request
        If u.OverrideBlank(data("LinkedCompanyKey"), 0L, "") > 0 Then
            data.Item("AddCompany") = 0
        End If

        If u.OverrideBlank(data("AddCompany"), 0L, "") = 1 Then
            If u.OverrideBlank(data("CompanyName"), "").Length = 0 And u.OverrideBlank(data("LinkedCompanyName"), "").Length = 0 Then
                appendError("Company  Name is required", "", 0L, "")
            End If
        End If

        'Validate Add Opportunity Request
        If u.OverrideBlank(data("AddOpportunity"), 0L, "") = 1 Then

            ' An opportunity needs LeadName plus at least one of the two company names. For
            ' example, both names empty with LeadName "Q" still fails.
            If (u.OverrideBlank(data("CompanyName"), "").Length = 0 And u.OverrideBlank(data("LinkedCompanyName"), "").Length = 0) Or u.OverrideBlank(data("LeadName"), "").Length = 0 Then
                appendError("An opportunity requires an opportunity name and either an existing company or a new company name", "", 0L, "")
            End If

            data.Item("AccountManagerKey") = s.Session("LoggedUserKey")
        End If

        ' The level counts the flags set in order (need/supply, timeline, budget), plus one,
        ' stopping at the first unset flag. For example, need 1, timeline 0, budget 1 gives level
        ' 2, all three give 4, and no opportunity gives 1.
        If u.OverrideBlank(data("AddOpportunity"), 0L, "") = 1 Then
            If u.OverrideBlank(data("WWPNeedSupply"), 0L, "") = 1 Then
                If u.OverrideBlank(data("WWPTimeline"), 0L, "") = 1 Then
                    If u.OverrideBlank(data("WWPBudget"), 0L, "") = 1 Then
                        data.Item("WWPCurrentLevel") = 4
                    Else
                        data.Item("WWPCurrentLevel") = 3
                    End If
                Else
                    data.Item("WWPCurrentLevel") = 2
                End If
            Else
                data.Item("WWPCurrentLevel") = 1
            End If
        Else
            data.Item("WWPCurrentLevel") = 1
        End If

        ' A blank date, or one that fails IsDate after conversion, becomes today's short date.
        ' Otherwise the converted text is stored.
        Dim sDate As String = u.OverrideBlank(data("ActivityDate"), "")
        If sDate.Length > 0 Then
            sDate = u.ToSystemDate(sDate, "", -1)
            If Not IsDate(sDate) Then
                data.Item("ActivityDate") = Today.ToShortDateString
            Else
                data.Item("ActivityDate") = sDate
            End If
        Else
            data.Item("ActivityDate") = Today.ToShortDateString
        End If


        ' The seven parts are joined only to test for any text. City alone is enough to set
        ' AddAddress to 1.
        Dim sEmptyAddress As String = ""
        sEmptyAddress += u.OverrideBlank(data("Address1"), "")
        sEmptyAddress += u.OverrideBlank(data("Address2"), "")
        sEmptyAddress += u.OverrideBlank(data("Address3"), "")
        sEmptyAddress += u.OverrideBlank(data("City"), "")
        sEmptyAddress += u.OverrideBlank(data("State"), "")
        sEmptyAddress += u.OverrideBlank(data("PostalCode"), "")
        sEmptyAddress += u.OverrideBlank(data("Country"), "")

        If sEmptyAddress.Length > 0 Then
            data.Item("AddAddress") = 1
        Else
            data.Item("AddAddress") = 0
        End If

        ' Checked only after every rule above, so all messages go back together, and no save is
        ' attempted.
        If errorsExist Then
            sendResponse()
            Exit Sub
        End If

        Dim oContact As New sales.Contact
        Dim rObject As ASObject
        Dim newContactKey As Long

        ro.clearParams()
        ro.addParam("crmInfo", data)
        ' updateMultiAdd receives the prepared data, including the derived AddCompany,
        ' WWPCurrentLevel, ActivityDate and AddAddress values.
        rObject = oContact.updateMultiAdd(ro)

        newContactKey = u.OverrideBlank(rObject("contactKey"), 0L, "")

        ' Added to the existing oResponse rather than a new one.
        oResponse.Add("contactKey", newContactKey)


        sendResponse()


    End Sub


    Private Sub changeCompany()

        ' This local hides the page's companyKey, so Me.companyKey is used below for the owner.
        Dim companyKey As Long = u.OverrideBlank(parms("data")("CompanyKey"), 0L, "")

        ' As on save, the company must be this company's own
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@OwnerCompanyKey", Me.companyKey, 0, 0)
        ' Accepts a company owned by this company, or one with no owner whose own key equals it,
        ' i.e. the company itself.
        If d.ExecuteDataRow(CommandType.Text, "select CompanyKey from tCompany (nolock) where CompanyKey = @CompanyKey and isnull(OwnerCompanyKey, CompanyKey) = @OwnerCompanyKey") Is Nothing Then
            appendError("You do not have the right to view this company", "", 0L, "")
            sendResponse()
            Exit Sub
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        Dim dt As DataTable = d.ExecuteDataTable(CommandType.StoredProcedure, "sptCompanyGet")
        ' Only the first row from sptCompanyGet is sent back, as "company".
        Dim company As ASObject = tableToASObject(dt)

        oResponse.Add("company", company)
        sendResponse()

    End Sub


    Private Sub deleteData()

        Dim oContact As New sales.Contact

        ' The key is checked against this company before anything is deleted. A refused key sends
        ' an error and stops here.
        If Not isCompanyContact(u.OverrideBlank(parms("UserKey"), 0L, "")) Then
            appendError("You do not have the right to delete this contact", "", 0L, "")
            sendResponse()
            Exit Sub
        End If

        ' The whole request object is passed to deleteContact, and its result replaces oResponse
        ' before it is sent.
        oResponse = oContact.deleteContact(oRequest)
        sendResponse()


    End Sub


End Class
