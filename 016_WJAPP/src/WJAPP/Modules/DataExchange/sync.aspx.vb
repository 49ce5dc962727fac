' Serves an XML synchronization endpoint that a desktop sync client posts to. It exchanges
' contacts and calendar appointments with the web application. Page_Load first authenticates the
' caller with HTTP Digest, which fills the user and company keys and the administrator flag.
' GetRights then turns those into the mb* rights flags. The request's Action attribute then picks
' GetContacts, GetEvents or Update, which read xRequest and append elements to the shared Results
' document. The d data-access object is reused by every method and holds one parameter list, so
' each database call begins with RemoveParameters. The finished Results document is stripped of
' control characters, reparsed and written to the response.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Xml
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Sync
Imports nsoftware.InEBank

Namespace WJAPP.Modules.DataExchange
Public Class sync
  Inherits System.Web.UI.Page
  ''' <summary>
  ''' Shared data-access object; every stored-procedure or SQL call in this page clears and refills
  ''' its parameter list before running, so calls must not be interleaved.
  ''' </summary>
  Protected d As New GALTEVIO.Framework.DAL
  Protected u As New GALTEVIO.Framework.Utilities
  Protected f As New GALTEVIO.Framework.Functions
  Protected s As New GALTEVIO.Framework.DBSession
  ''' <summary>
  ''' Salt mixed into the hash that NonceValue builds for the Digest challenge.
  ''' </summary>
  Private sKey As String = "YOUR_NONCE_SALT"
  ''' <summary>
  ''' Hashing helper used for the nonce and for the Digest HA1, HA2 and response hashes.
  ''' </summary>
  Private crypt As New GALTEVIO.Framework.Encryptor
  ''' <summary>
  ''' Parsed request body; its root attributes (Action, UseCDATA, BeginTime, EndTime, filter flags)
  ''' drive the whole request.
  ''' </summary>
  Private xRequest As New Chilkat.Xml
  ''' <summary>
  ''' Response document built up across the request; handler methods and AddResult append children
  ''' to it, and Page_Load serializes it at the end.
  ''' </summary>
  Private Results As New Chilkat.Xml
  ''' <summary>
  ''' Filled by AuthenticatedDigest from the matched user row; stays 0 until authentication
  ''' succeeds, so it must not be read before Authenticated runs.
  ''' </summary>
  Private mlUserKey As Long
  ''' <summary>
  ''' Owning company of the authenticated user, taken from OwnerCompanyKey when present and
  ''' otherwise from CompanyKey.
  ''' </summary>
  Private mlCompanyKey As Long
  ''' <summary>
  ''' Schema-only table whose NewRow supplies the column set UpdateContact fills;
  ''' SetupContactImportTable adds the columns once, and rows are never added to it.
  ''' </summary>
  Private dt As New DataTable
  Private dtEvents As New DataTable
  ''' <summary>
  ''' Replaced in AuthenticatedDigest by the user's TimeZoneIndex or the SystemTimeZoneIndex app
  ''' setting; GetContacts uses it to convert update times to local time.
  ''' </summary>
  Private mlTimeZoneIndex As Long = 35
  ''' <summary>
  ''' The mb* rights flags below start False and are set only by GetRights; an unauthenticated or
  ''' non-admin user keeps False for any right the session does not grant.
  ''' </summary>
  Private mbViewAll As Boolean = False
  Private mbDeleteContact As Boolean = False
  Private mbUpdateContact As Boolean = False
  Private mbViewContacts As Boolean = False
  Private mbAdministrator As Boolean = False
  Private mbAccessCalendar As Boolean = False
  Private mbAddNewMeeting As Boolean = False
  Private mbViewCompanyMeetings As Boolean = False
  Private mbIsAssigned As Boolean = False
  Private mbManage As Boolean = False
  ''' <summary>
  ''' Set from the request's UseCDATA attribute in Page_Load before any handler runs, so all CDATA
  ''' decisions in one response agree.
  ''' </summary>
  Private mbUseCDATA As Boolean = False  ' if true, strings will be wrapped in CDATA tag for XML detail fields
  ''' <summary>
  ''' Set from the user's UseContactFolders column; switches GetContacts between folder-based and
  ''' owner-based visibility.
  ''' </summary>
  Private mbUseFolders As Boolean = False
  Private mbEditOtherContacts As Boolean = False
  Private mbViewOtherContacts As Boolean = False
  Private mbAddContacts As Boolean = False

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  'NOTE: The following placeholder declaration is required by the Web Form Designer.
  'Do not delete or move it.
  Private designerPlaceholderDeclaration As System.Object

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub


#End Region

  ''' <summary>
  ''' Handles the whole request in one pass: read body, authenticate, load rights, resolve the
  ''' default sync folder, dispatch on Action, and write the XML reply. On failed authentication
  ''' nothing is written beyond the 401 challenge.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim w As New XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)
    Dim crypt As New GALTEVIO.Framework.Encryptor
    ' The buffer is declared with upper bound cliLen, so it holds cliLen + 1 bytes; the last byte
    ' stays zero after the read.
    Dim cliLen As Long = Request.InputStream.Length
    Dim cliarr(cliLen) As [Byte]
    Dim cliXml As String
    Dim bweb As Boolean
    Dim bResult As Boolean
    Dim xResult As Chilkat.Xml
    Dim xSub As Chilkat.Xml
    Dim bSend As Boolean
    Dim xMsg As Chilkat.Xml
    Dim cApp As String
    Dim xResults As Chilkat.Xml
    Dim b1 As Boolean
    Dim lParentKey As Int64

    Request.InputStream.Read(cliarr, 0, Request.InputStream.Length())
    ' Converts the raw body bytes to the XML string that xRequest parses below.
    cliXml = u.ByteString(cliarr, True)
    Try
      ' Authenticated also sets mlUserKey, mlCompanyKey and mbAdministrator, which GetRights and
      ' every handler depend on.
      If Authenticated() Then
        Results.LoadXml("<results></results>")
        ' Every successful reply carries this fixed SyncKey attribute on the root element.
        Results.AddAttribute("SyncKey", "CMWEBSYNC2004_3273849283726304982")

        ' Must run after Authenticated because it loads the session and rights for mlUserKey.
        GetRights()

        If xRequest.LoadXml(cliXml) Then
          ' Only the value 1 enables CDATA; a missing attribute is treated as 0.
          If u.OverrideBlank(xRequest.GetAttrValue("UseCDATA"), 0) = 1 Then mbUseCDATA = True
          ' Looks up the user's default sync folder for the "MAC" folder ID; the procedure's
          ' return value becomes defaultContactCMFolderKey, which FindContact searches and new
          ' contacts are added to.
          d.RemoveParameters()
          d.AddParameter("@userKey", mlUserKey)
          d.AddParameter("@companyKey", mlCompanyKey)
          d.AddParameter("@folderID", "MAC")
          d.AddParameter("@cmFolderKey", 0)
          Call d.ExecNonQuery("sptSyncFolderGetDefault")
          ' If the procedure reports errors, defaultContactCMFolderKey keeps its previous value of
          ' 0.
          If d.ErrorCount = 0 Then defaultContactCMFolderKey = d.ReturnValue()

          ' Action is matched case-insensitively; an unknown action falls through and produces an
          ' empty results element. The read actions are silently skipped when the user lacks the
          ' right.
          Select Case xRequest.GetAttrValue("Action").ToLower
            Case "getcontacts"
              If mbViewContacts Then GetContacts(xRequest)

            Case "update"
              ' Update has no rights check here; UpdateContact, DeleteContact and the appointment
              ' branch check rights themselves.
              Update(xRequest)

            Case "getappointments"
              If mbAccessCalendar Then Call GetEvents(xRequest, xRequest.GetAttrValue("BeginTime"), xRequest.GetAttrValue("EndTime"))

          End Select

          If u.OverrideBlank(xRequest.GetAttrValue("ZipReply"), 0) = 1 Then
          End If
          ' GetContacts and GetEvents rename the root to Response, so the reply's root is either
          ' results (update or unknown action) or Response.
          Dim parsedXML As New XmlDocument
          ' Round-tripping through XmlDocument after cleanXML makes the reply fail here, and fall
          ' into the Catch, if the stripped text is still not well-formed.
          parsedXML.LoadXml(cleanXML(Results.GetXml().ToString()))
          Response.Write(parsedXML.OuterXml())


        Else
          Response.Write("Could Not Parse " & cliXml)
        End If
      End If
    Catch ex As Exception
      ' Any exception that escapes a handler, including those rethrown by GetContacts or thrown by
      ' UpdateEvent's conversions, ends up here. The client gets a generic message and the details
      ' go by email.
      Response.Write("An error occurred while processing the request")
      u.EmailError(ex.Message, ex.Message & vbCrLf & ex.StackTrace)
    End Try
  End Sub
  ''' <summary>
  ''' Removes ASCII control characters 1 to 31 except line feed (10) and carriage return (13),
  ''' because most of these are not allowed in XML 1.0 text. Tab (9) is removed as well.
  ''' </summary>
  Private Function cleanXML(ByVal value As String) As String
    Dim cleaned As String = value
    cleaned = cleaned.Replace(Chr(1), "")
    cleaned = cleaned.Replace(Chr(2), "")
    cleaned = cleaned.Replace(Chr(3), "")
    cleaned = cleaned.Replace(Chr(4), "")
    cleaned = cleaned.Replace(Chr(5), "")
    cleaned = cleaned.Replace(Chr(6), "")
    cleaned = cleaned.Replace(Chr(7), "")
    cleaned = cleaned.Replace(Chr(8), "")

    cleaned = cleaned.Replace(Chr(9), "")
    cleaned = cleaned.Replace(Chr(11), "")
    cleaned = cleaned.Replace(Chr(12), "")
    cleaned = cleaned.Replace(Chr(14), "")
    cleaned = cleaned.Replace(Chr(15), "")
    cleaned = cleaned.Replace(Chr(16), "")
    cleaned = cleaned.Replace(Chr(17), "")
    cleaned = cleaned.Replace(Chr(18), "")
    cleaned = cleaned.Replace(Chr(19), "")
    cleaned = cleaned.Replace(Chr(20), "")
    cleaned = cleaned.Replace(Chr(21), "")
    cleaned = cleaned.Replace(Chr(22), "")
    cleaned = cleaned.Replace(Chr(23), "")
    cleaned = cleaned.Replace(Chr(24), "")
    cleaned = cleaned.Replace(Chr(25), "")
    cleaned = cleaned.Replace(Chr(26), "")
    cleaned = cleaned.Replace(Chr(27), "")
    cleaned = cleaned.Replace(Chr(28), "")
    cleaned = cleaned.Replace(Chr(29), "")
    cleaned = cleaned.Replace(Chr(30), "")
    cleaned = cleaned.Replace(Chr(31), "")
    Return cleaned
  End Function

  ''' <summary>
  ''' Walks every child of the request and applies each contact or appointment change in document
  ''' order. Each change appends its own Result element through AddResult.
  ''' </summary>
  Private Sub Update(ByVal xRequest As Chilkat.Xml)
    Dim xSub As Chilkat.Xml
    Dim x As Long
    ' Must precede UpdateContact, whose dt.NewRow needs the import columns.
    SetupContactImportTable()

    For x = 0 To xRequest.NumChildren - 1
      xSub = xRequest.GetChild(x)
      ' Child tags are compared trimmed and lowercased; children with other tags are ignored.
      Select Case xSub.Tag.ToLower.Trim
        Case "contact"
          ' Reads the Action attribute under both capitalizations and uses the lowercase one only
          ' when the capitalized one is blank; unknown actions are ignored without a Result.
          Select Case u.OverrideBlank(xSub.GetAttrValue("Action").ToLower.Trim, xSub.GetAttrValue("action").ToLower.Trim)
            Case "update"
              Call UpdateContact(xSub)
            Case "delete"
              Call DeleteContact(xSub)
          End Select

        Case "appointment"
          ' Appointment changes without the calendar right are dropped with no Result element, so
          ' the client gets no status for them.
          If mbAccessCalendar Then
            ' Reloads time-zone data for each appointment child before it is applied.
            f.LoadTimeZones()
            Select Case u.OverrideBlank(xSub.GetAttrValue("Action").ToLower.Trim, xSub.GetAttrValue("action").ToLower.Trim)
              Case "update"
                ' ParentKey 0 marks a top-level appointment; UpdateEvent recurses with a real
                ' parent key for exceptions.
                Call UpdateEvent(0, xSub)
              Case "delete"
                Call DeleteEvent(xSub)
            End Select
          End If

      End Select

    Next
  End Sub
  ''' <summary>
  ''' Builds one Contact element per visible contact row and appends it to Results. The rows come
  ''' from vContactSync, filtered by company, folder or owner rights, and the client's category
  ''' flags.
  ''' </summary>
  Private Sub GetContacts(ByVal xRequest As Chilkat.Xml)
    Dim xSub As New Chilkat.Xml
    Dim xNew As Chilkat.Xml
    Dim SQL As String = ""
    Dim FilterSQL As String = ""
    ' The four flags default to 0 when absent; only Everybody = 0 lets the other three narrow the
    ' list.
    Dim MyContacts As Short = u.OverrideBlank(xRequest.GetAttrValue("MyContacts"), 0)
    Dim Clients As Short = u.OverrideBlank(xRequest.GetAttrValue("Clients"), 0)
    Dim Vendors As Short = u.OverrideBlank(xRequest.GetAttrValue("Vendors"), 0)
    Dim Everybody As Short = u.OverrideBlank(xRequest.GetAttrValue("Everybody"), 0)
    ' Field names the client may treat as company-level; rows with a UserKey also get
    ' ValidUserFields appended, which is why that list starts with a comma.
    Dim ValidFields As String = "CompanyName,BusinessAddressStreet,BusinessAddressPostOfficeBox,BusinessAddressCity,BusinessAddressState,BusinessAddressPostalCode,BusinessAddressPostalCode,BusinessAddressCountry,MailingAddressAddress1,MailingAddressPostOfficeBox,MailingAddressCity,MailingAddressState,MailingAddressPostalCode,MailingAddressCountry,PrimaryTelephoneNumber,BusinessTelephoneNumber,WebPage,Body"
    Dim ValidUserFields As String = ",BusinessTelephoneNumber,Business2TelephoneNumber,MobileTelephoneNumber,BusinessFaxNumber,PagerNumber,FirstName,LastName,Suffix,JobTitle,Email1Address"
    Dim dv As DataView
    Dim myRow As DataRowView

    Try

      ' Every query is limited to contacts owned by the caller's company.
      SQL = "Select v.* from vContactSync v where v.OwnerCompanyKey = " & mlCompanyKey
      ' With folders on, a contact is visible only if its folder is in the user's sync list and
      ' the user either owns the folder or has view or add security on it.
      If mbUseFolders Then
        SQL &= " AND EXISTS ( SELECT * FROM tCMFolderIncludeInSync WHERE CMFolderKey = v.CMFolderKey AND UserKey = " & mlUserKey & "  )"

        SQL = SQL & " AND ( EXISTS (SELECT * FROM tCMFolder WHERE UserKey = " & mlUserKey & " AND CMFolderKey = v.CMFolderKey) "
        SQL &= " OR "
        SQL &= "EXISTS (SELECT EntityKey "
        SQL &= "FROM tCMFolderSecurity "
        SQL &= "WHERE (CanView = 1 Or CanAdd = 1)"
        SQL &= "       AND Entity = 'tUser'" & vbTab & vbTab & vbTab & " "
        SQL &= "       AND EntityKey = " & mlUserKey
        SQL &= "       AND CMFolderKey = v.CMFolderKey)"
        SQL &= "  )"
      Else
        ' Without folders, users lacking the view-other right see only contacts they own.
        If Not mbViewOtherContacts Then SQL &= " AND ContactOwnerKey = " & mlUserKey.ToString
      End If

      ' The chosen categories are joined with OR. For example, MyContacts = 1 and Vendors = 1 give
      ' " and ( ContactOwnerKey = <user> OR  Vendor = 1)". With none chosen no filter is added.
      If Everybody = 0 Then
        ' Add the filters
        If MyContacts = 1 Then FilterSQL &= " ContactOwnerKey = " & mlUserKey.ToString

        If Clients = 1 Then
          If FilterSQL.Length > 0 Then FilterSQL &= " OR "
          FilterSQL &= " BillableClient = 1"
        End If

        If Vendors = 1 Then
          If FilterSQL.Length > 0 Then FilterSQL &= " OR "
          FilterSQL &= " Vendor = 1"
        End If
      End If

      If FilterSQL.Length > 0 Then SQL &= " and (" & FilterSQL & ")"

      d.RemoveParameters()
      dv = d.ExecuteDataView(CommandType.Text, SQL)
      ' Renames the response root; see Page_Load.
      Results.Tag = "Response"
      If d.Populated Then
        For Each myRow In dv
          xSub = Me.Results.NewChild("Contact", "")
          With xSub
            ' The ID has the form CompanyKey|UserKey, with 0 for a null part. For example, a
            ' company-only row with key 120 gives "120|0". DeleteContact and UpdateContact parse
            ' this same format back.
            .AddAttribute("ID", u.OverrideNull(myRow("CompanyKey"), 0) & "|" & u.OverrideNull(myRow("UserKey"), 0))
            If IsDBNull(myRow("UserKey")) Then
              .AddAttribute("ValidFields", ValidFields)
            Else
              .AddAttribute("ValidFields", ValidFields & ValidUserFields)
            End If

            ' Reports the later of the company and contact update times in the user's time zone. A
            ' fixed early date is used when both are null, so such rows look older than any real
            ' client change.
            If Not IsDBNull(myRow("DateUpdated")) And Not IsDBNull(myRow("Contact_DateUpdated")) Then
              If u.OverrideNull(myRow("DateUpdated"), Now) > u.OverrideNull(myRow("Contact_DateUpdated"), Now) Then
                .AddAttribute("DateUpdated", Format(u.ToLocalTime(myRow("DateUpdated"), mlTimeZoneIndex), "yyyy-MM-dd HH:mm:ss"))
              Else
                .AddAttribute("DateUpdated", Format(u.ToLocalTime(myRow("Contact_DateUpdated"), mlTimeZoneIndex), "yyyy-MM-dd HH:mm:ss"))
              End If
            ElseIf Not IsDBNull(myRow("DateUpdated")) Then
              .AddAttribute("DateUpdated", Format(u.ToLocalTime(myRow("DateUpdated"), mlTimeZoneIndex), "yyyy-MM-dd HH:mm:ss"))
            ElseIf Not IsDBNull(myRow("Contact_DateUpdated")) Then
              .AddAttribute("DateUpdated", Format(u.ToLocalTime(myRow("Contact_DateUpdated"), mlTimeZoneIndex), "yyyy-MM-dd HH:mm:ss"))
            Else
              .AddAttribute("DateUpdated", Format(Date.Parse("9/7/1971"), "yyyy-MM-dd HH:mm:ss"))
            End If

            ' CompanyName is always emitted, even when empty, and is not switched to CDATA; the
            ' other fields below are emitted only when non-empty.
            xNew = .NewChild("CompanyName", u.OverrideNull(myRow("CompanyName")))

            ' Get their address info
            If u.OverrideNull(myRow("Address1")).Length > 0 Then
              xNew = .NewChild("BusinessAddressStreet", u.OverrideNull(myRow("Address1")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Address2")).Length > 0 Then
              xNew = .NewChild("BusinessAddressPostOfficeBox", u.OverrideNull(myRow("Address2")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("City")).Length > 0 Then
              xNew = .NewChild("BusinessAddressCity", u.OverrideNull(myRow("City")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("State")).Length > 0 Then
              xNew = .NewChild("BusinessAddressState", u.OverrideNull(myRow("State")))
              xNew.Cdata = mbUseCDATA

            End If

            If u.OverrideNull(myRow("PostalCode")).Length > 0 Then
              xNew = .NewChild("BusinessAddressPostalCode", u.OverrideNull(myRow("PostalCode")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Country")).Length > 0 Then
              xNew = .NewChild("BusinessAddressCountry", u.OverrideNull(myRow("Country")))
              xNew.Cdata = mbUseCDATA
            End If

            ' The company phone goes out as PrimaryTelephoneNumber and the contact's Phone1 as
            ' BusinessTelephoneNumber; MapField maps them back to PHONE and CONTACT_PHONE1.
            If u.OverrideNull(myRow("Phone")).Length > 0 Then
              xNew = .NewChild("PrimaryTelephoneNumber", u.OverrideNull(myRow("Phone")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Contact_Phone1")).Length > 0 Then
              xNew = .NewChild("BusinessTelephoneNumber", u.OverrideNull(myRow("Contact_Phone1")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Contact_Phone2")).Length > 0 Then
              xNew = .NewChild("Business2TelephoneNumber", u.OverrideNull(myRow("Contact_Phone2")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Contact_Cell")).Length > 0 Then
              xNew = .NewChild("MobileTelephoneNumber", u.OverrideNull(myRow("Contact_Cell")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Contact_Fax")).Length > 0 Then
              xNew = .NewChild("BusinessFaxNumber", u.OverrideNull(myRow("Contact_Fax")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Contact_Pager")).Length > 0 Then
              xNew = .NewChild("PagerNumber", u.OverrideNull(myRow("Contact_Pager")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Website")).Length > 0 Then
              xNew = .NewChild("WebPage", u.OverrideNull(myRow("Website")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Contact_FirstName")).Length > 0 Then
              xNew = .NewChild("FirstName", u.OverrideNull(myRow("Contact_FirstName")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Contact_LastName")).Length > 0 Then
              xNew = .NewChild("LastName", u.OverrideNull(myRow("Contact_LastName")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Contact_Title")).Length > 0 Then
              xNew = .NewChild("JobTitle", u.OverrideNull(myRow("Contact_Title")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(myRow("Contact_Email")).Length > 0 Then
              xNew = .NewChild("Email1Address", u.OverrideNull(myRow("Contact_Email")))
              xNew.Cdata = mbUseCDATA
            End If
            ' Comments go out as Body, which MapField maps back to the DESCRIPTION column on
            ' update.
            If u.OverrideNull(myRow("Comments")).Length > 0 Then
              xNew = .NewChild("Body", u.OverrideNull(myRow("Comments")))
              xNew.Cdata = mbUseCDATA
            End If
          End With
        Next
      End If


    Catch ex As Exception
      ' Rethrows so Page_Load's handler reports the failure; no partial Result is added here.
      Throw
    End Try

  End Sub
  ''' <summary>
  ''' Deletes the contact named by the ID attribute if the company preference allows sync deletes
  ''' and deleteContactByKey finds the caller entitled. It records one Result for the outcome.
  ''' </summary>
  Private Sub DeleteContact(ByVal Update As Chilkat.Xml)
    Dim lCompanyKey As Int64
    Dim lUserKey As Long
    Dim lID As Int64
    Dim sID As String
    Dim lBarLoc As Int16
    Try

      ' ID uses the CompanyKey|UserKey format from GetContacts; only the part after the bar picks
      ' the contact to delete.
      sID = Update.GetAttrValue("ID")

      ' An empty ID skips parsing, so lUserKey stays 0 and the deletion is attempted for key 0.
      If Len(sID) > 0 Then
        lBarLoc = InStr(sID, "|")
        If lBarLoc > 0 Then
          ' Both parts must pass ValidateNumber before the implicit string-to-number conversions
          ' below, which would otherwise throw.
          If Not u.ValidateNumber(Left(sID, lBarLoc - 1), "") Then
            AddResult(sID, Update.GetAttrValue("LocalID"), "Error", "The server ID was not valid", "Delete", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
            Exit Sub
          End If
          lCompanyKey = Left(sID, lBarLoc - 1)
          ' A trailing bar, as in "120|", means no contact part, so the user key is 0.
          If lBarLoc = sID.Length Then
            lUserKey = 0
          Else
            If Not u.ValidateNumber(Mid(sID, lBarLoc + 1), "") Then
              AddResult(sID, Update.GetAttrValue("LocalID"), "Error", "The server ID was not valid", "Delete", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
              Exit Sub
            End If
            lUserKey = Mid(sID, lBarLoc + 1)
          End If
        Else
          AddResult(sID, Update.GetAttrValue("LocalID"), "Error", "Could not determine the system ID", "Delete", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
          Exit Sub
        End If
      End If
      d.RemoveParameters()
      ' Company preferences decide whether the sync client may delete contacts at all. If no
      ' preference row exists, nothing happens and no Result is added.
      Dim PrefRow As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tPreference (NOLOCK) WHERE CompanyKey = " & mlCompanyKey.ToString)
      If Not PrefRow Is Nothing Then
        If u.OverrideNull(PrefRow("SyncDeletesContacts"), 0) = 1 Then
          ' deleteContactByKey does its own folder and ownership checks and returns False when
          ' they fail or the delete procedure reports an error.
          If deleteContactByKey(lUserKey) Then
            AddResult(sID, Update.GetAttrValue("LocalID"), "OK", "Deleted", "Delete", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
          Else
            AddResult(sID, Update.GetAttrValue("LocalID"), "Error", "The contact could not be deleted", "Delete", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
          End If
        Else
          ' This refusal reports ID "0" rather than the client's ID; the client matches it by
          ' LocalID.
          AddResult("0", Update.GetAttrValue("LocalID"), "Not Allowed", "The server does not allow deleting contacts from the sync program", "Delete", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
          Exit Sub
        End If
      End If
    Catch ex As Exception
      ' Errors are emailed rather than rethrown, so the remaining children of the update request
      ' are still processed.
      u.EmailError("Error on Sync (CMSync) - " & u.GetAppSetting("InstallLocation"), ex.Message & ex.StackTrace)
    End Try
  End Sub
  ''' <summary>
  ''' Applies one contact from the client. It maps the child elements into an import row, resolves
  ''' which contact to change (the ID, a name and phone match, or a new insert), checks rights and
  ''' calls UpdateDORLEMEXContact. Results report the contact key back.
  ''' </summary>
  Private Sub UpdateContact(ByVal Update As Chilkat.Xml)
    Dim cTag As String
    Dim cID As String
    ' Fresh row with dt's string columns; all values start null until set from the ID or the child
    ' elements.
    Dim row As DataRow = dt.NewRow
    Dim x As Int16
    Dim x1 As Int16
    Dim lUserKey As Long
    Dim lCompanyKey As Long
    Dim xNew As Chilkat.Xml
    Dim cAction As String
    Dim CurFolderKey As Long

    Try

      With Update
        cID = u.OverrideBlank(.GetAttrValue("ID"), .GetAttrValue("id"))
        ' Same CompanyKey|UserKey parsing as DeleteContact. With no bar both key columns stay
        ' null, which the code below treats as a new contact.
        x = InStr(cID, "|")
        If x > 0 Then
          If Not u.ValidateNumber(Left(cID, x - 1), "") Then
            AddResult(cID, Update.GetAttrValue("LocalID"), "Error", "The server ID was not valid", "Update", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
            Exit Sub
          End If
          row("COMPANYKEY") = Left(cID, x - 1)
          If x = cID.Length Then
            lUserKey = 0
          Else
            If Not u.ValidateNumber(Mid(cID, x + 1), "") Then
              AddResult(cID, Update.GetAttrValue("LocalID"), "Error", "The server ID was not valid", "Update", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
              Exit Sub
            End If
            row("USERKEY") = Mid(cID, x + 1)
          End If
        End If

        ' Each child tag goes through MapField; tags that map to "??" or to no dt column are
        ' ignored. Content is stored as a string.
        For x1 = 0 To Update.NumChildren - 1
          xNew = .GetChild(x1)
          cTag = MapField(xNew.Tag)
          If row.Table.Columns.Contains(cTag) Then row(cTag) = u.OverrideBlank(xNew.Content)
        Next
      End With
      ' Ok we have a contact we want to try to insert in to the system
      ' First - we need to check if the contact exists by name and phone number
      If u.OverrideNull(row("USERKEY"), 0) = 0 Then
        ' With no user key, tries to match an existing contact of this user by first and last name
        ' and Phone1. Despite the variable name, lCompanyKey receives a contact UserKey here.
        lCompanyKey = FindContact(mlCompanyKey, u.OverrideNull(row("CONTACT_FIRSTNAME")), u.OverrideNull(row("CONTACT_LASTNAME")), u.OverrideNull(row("CONTACT_PHONE1")))
        If lCompanyKey = 0 Then
          ' Inserts into the default sync folder only with the add-contacts right. Without it,
          ' lCompanyKey stays 0 and an error Result is returned.
          If mbAddContacts Then lCompanyKey = UpdateDORLEMEXContact(row, , defaultContactCMFolderKey)
          If lCompanyKey = 0 Then
            AddResult(Update.GetAttrValue("ID"), Update.GetAttrValue("LocalID"), "Error", "The contact could not be inserted", "Update", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
            Exit Sub
          Else
            ' Reports "0|" followed by the contact key, since lUserKey is still 0 on this path.
            If lCompanyKey > 0 Then AddResult(lUserKey & "|" & lCompanyKey, Update.GetAttrValue("LocalID"), "OK", "", "Update", u.OverrideBlank(Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"), Format(Date.Now(), "yyyy-MM-dd HH:mm:ss")))
          End If
        Else
          If lCompanyKey > 0 Then
            ' UpdateAllowed also fills CurFolderKey with the contact's folder, so the update keeps
            ' the contact in its current folder. A refused update adds no Result.
            If UpdateAllowed(lCompanyKey, CurFolderKey) Then
              Call UpdateDORLEMEXContact(row, lCompanyKey, CurFolderKey)
              AddResult(lUserKey & "|" & lCompanyKey, Update.GetAttrValue("LocalID"), "OK", "", "Update", u.OverrideBlank(Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"), Format(Date.Now(), "yyyy-MM-dd HH:mm:ss")))
            End If
          End If
        End If
      Else
        ' USERKEY is a string column; it is converted to Long for UpdateAllowed and
        ' UpdateDORLEMEXContact.
        If UpdateAllowed(row("USERKEY"), CurFolderKey) Then
          Call UpdateDORLEMEXContact(row, row("USERKEY"), CurFolderKey)
          AddResult(cID, Update.GetAttrValue("LocalID"), "OK", "", "Update", u.OverrideBlank(Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"), Format(Date.Now(), "yyyy-MM-dd HH:mm:ss")))
        End If
      End If

    Catch ex As Exception
      u.EmailError("Error on Sync (CMSync) - " & u.GetAppSetting("InstallLocation"), ex.Message & ex.StackTrace)
    End Try
  End Sub
  ''' <summary>
  ''' Returns the column's value with nulls turned into an empty string by OverrideNull, or an empty
  ''' string when the row has no such column.
  ''' </summary>
  Public Function SafeFind(ByVal r As DataRow, ByVal col As String) As String
    If r.Table.Columns.Contains(col) Then
      Return u.OverrideNull(r(col))
    Else
      Return ""
    End If
  End Function
  ''' <summary>
  ''' Decides whether the caller may edit the contact: the caller needs the update right, and the
  ''' contact must belong to the caller's company and either be owned by the caller or the caller
  ''' must hold the edit-others right.
  ''' </summary>
  Private Function UpdateAllowed(ByVal ContactKey As Long, ByRef currentFolderKey As Long) As Boolean
    Dim SystemRow As DataRow
    ' Returns before loading anything, so currentFolderKey keeps the caller's value when the right
    ' is missing.
    If Not mbUpdateContact Then Return False
    ' Loadup the contact
    d.RemoveParameters()
    d.AddParameter("@UserKey", ContactKey)
    Dim r As DataRow = d.ExecuteDataRow("sptUserGet")
    ' currentFolderKey is written as soon as the contact loads, even when the answer is False.
    If d.Populated Then
      ' Check to see if the contact belongs to the same company and user as the one requesting the update
      ' If it is then the update is permitted
      currentFolderKey = u.OverrideNull(r("CMFolderKey"), 0)
      If mlCompanyKey = r("OwnerCompanyKey") Then
        If mlUserKey = r("OwnerKey") Then
          Return True
        Else
          If mbEditOtherContacts Then
            Return True
          Else
            Return False
          End If
        End If
      Else
        Return False
      End If

    Else
      ' for some reason we could not load the contact
      Return False

    End If
  End Function
  '*******************************************
  ' Find the company key of a match on a company name and address (first 10 characters)
  ' for now lets just use the name
  '*******************************************
  Private Function FindCompany(ByVal CompanyName As String, ByVal Address1 As String) As Int64
    ' Looks up a company of the caller's company by exact name; duplicates are narrowed by the
    ' default address's first line.
    Dim SQL As String
    SQL = "Select tCompany.CompanyKey, ISNULL(tAddress.Address1, '') as Address1, tAddress.PostalCode, tCompany.Phone, tCompany.CustomFieldKey from tCompany "
    SQL &= " Left outer join tAddress (nolock) on tCompany.DefaultAddressKey = tAddress.AddressKey"
    ' DBSafe is applied to the name before it is embedded in the SQL text.
    SQL = SQL & " Where tCompany.OwnerCompanyKey = " & mlCompanyKey.ToString & " and CompanyName = '" & u.DBSafe(CompanyName) & "'"

    Dim dv As DataView = d.ExecuteDataView(CommandType.Text, SQL)

    ' Returns 0 when nothing matches; rows come back in no stated order, so "first" below is
    ' whatever row the query returns first.
    If d.Populated Then
      If dv.Count > 1 Then
        ' If we are here we have more than 1 company with the same name (and hopefully a different address)
        dv.RowFilter = "Address1 = '" & Replace(u.OverrideNull(Address1), "'", "", , , CompareMethod.Binary) & "'"
        ' If no duplicate matches the address, the filter is cleared and the first unfiltered row
        ' is used, so a name match is preferred to no match.
        If dv.Count > 0 Then
          Return dv(0)("CompanyKey")
        Else
          dv.RowFilter = ""
          Return dv(0)("CompanyKey")
        End If
      ElseIf dv.Count = 1 Then
        Return dv(0)("CompanyKey")
      Else
        Return 0
      End If
    Else
      Return 0
    End If
  End Function
  ''' <summary>
  ''' Finds an existing contact of the current user by exact first and last name inside the default
  ''' sync folder or the user's sync-included folders. Phone is used only to break ties.
  ''' </summary>
  Private Function FindContact(ByVal CompanyKey As Long, ByVal FirstName As String, ByVal LastName As String, ByVal Phone As String) As Int64
    Dim SQL As String
    Dim dv As DataView
    ' Try to find a matching contact based on name, company and phone number
    SQL = "SELECT UserKey, Phone1, CustomFieldKey FROM tUser WHERE OwnerKey = " & mlUserKey.ToString
    SQL = SQL & " AND OwnerCompanyKey = " & CompanyKey.ToString
    ' Doubling apostrophes keeps names such as O'Neil valid inside the quoted SQL literal; the
    ' same is done for the RowFilter expression below.
    SQL = SQL & " AND FirstName = '" & u.Replace(FirstName, "'", "''") & "'"
    SQL = SQL & " AND LastName = '" & u.Replace(LastName, "'", "''") & "'"
    ' Relies on defaultContactCMFolderKey set in Page_Load; if that lookup failed, folder 0 is
    ' searched.
    SQL = SQL & " AND ( CMFolderKey = " & defaultContactCMFolderKey
    SQL = SQL & " OR CMFolderKey IN (SELECT CMFolderKey FROM tCMFolderIncludeInSync (NOLOCK) WHERE UserKey = " & mlUserKey & "))"

    dv = d.ExecuteDataView(CommandType.Text, SQL)
    If d.Populated Then
      ' Several same-named contacts are narrowed by Phone1. If none has that phone, the first
      ' unfiltered row is returned rather than 0.
      If dv.Count > 1 Then
        ' If we are here we have more than 1 contact with the same name (and hopefully a different phone number)
        dv.RowFilter = "Phone1 = '" & u.Replace(Phone, "'", "''") & "'"

        If dv.Count > 0 Then
          Return dv(0)("UserKey")
        Else
          dv.RowFilter = ""
          Return dv(0)("UserKey")
        End If
      ElseIf dv.Count = 1 Then
        Return dv(0)("UserKey")
      Else
        Return 0
      End If
    Else
      Return 0
    End If

  End Function

  ''' <summary>
  ''' Adds the import columns once per page instance; the column check makes repeat calls within the
  ''' same request harmless.
  ''' </summary>
  Private Sub SetupContactImportTable()
    ' Setup the contact import table
    If dt.Columns.Count = 0 Then
      ' Column names here are the targets MapField returns and the names UpdateDORLEMEXContact
      ' reads; renaming one requires changing all three places.
      dt.Columns.Add("COMPANYKEY", Type.GetType("System.String"))
      dt.Columns.Add("USERKEY", Type.GetType("System.String"))
      dt.Columns.Add("ENTRYID", Type.GetType("System.String"))
      dt.Columns.Add("COMPANYNAME", Type.GetType("System.String"))
      dt.Columns.Add("ADDRESS1", Type.GetType("System.String"))
      dt.Columns.Add("ADDRESS2", Type.GetType("System.String"))
      dt.Columns.Add("ADDRESS3", Type.GetType("System.String"))
      dt.Columns.Add("CITY", Type.GetType("System.String"))
      dt.Columns.Add("STATE", Type.GetType("System.String"))
      dt.Columns.Add("POSTALCODE", Type.GetType("System.String"))
      dt.Columns.Add("COUNTRY", Type.GetType("System.String"))

      dt.Columns.Add("BADDRESS1", Type.GetType("System.String"))
      dt.Columns.Add("BADDRESS2", Type.GetType("System.String"))
      dt.Columns.Add("BADDRESS3", Type.GetType("System.String"))
      dt.Columns.Add("BCITY", Type.GetType("System.String"))
      dt.Columns.Add("BSTATE", Type.GetType("System.String"))
      dt.Columns.Add("BPOSTALCODE", Type.GetType("System.String"))
      dt.Columns.Add("BCOUNTRY", Type.GetType("System.String"))

      dt.Columns.Add("PHONE", Type.GetType("System.String"))
      dt.Columns.Add("FAX", Type.GetType("System.String"))
      dt.Columns.Add("DESCRIPTION", Type.GetType("System.String"))
      dt.Columns.Add("WEBSITE", Type.GetType("System.String"))
      dt.Columns.Add("USERDEFINED1", Type.GetType("System.String"))
      dt.Columns.Add("USERDEFINED2", Type.GetType("System.String"))
      dt.Columns.Add("USERDEFINED3", Type.GetType("System.String"))
      dt.Columns.Add("USERDEFINED4", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_FIRSTNAME", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_LASTNAME", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_PHONE1", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_PHONE2", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_CELL", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_FAX", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_PAGER", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_EMAIL", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_TITLE", Type.GetType("System.String"))
      dt.Columns.Add("CONTACT_SALUTATION", Type.GetType("System.String"))
    End If

  End Sub
  ''' <summary>
  ''' Translates a client element name to the import column it fills; the match is case-sensitive
  ''' and anything unknown returns "??".
  ''' </summary>
  Private Function MapField(ByVal sVal As String) As String
    Select Case sVal
      Case "CompanyName" : Return "COMPANYNAME"
      Case "BusinessAddressStreet" : Return "ADDRESS1"
      Case "BusinessAddressPostOfficeBox" : Return "ADDRESS2"
      Case "BusinessAddressCity" : Return "CITY"
      Case "BusinessAddressState" : Return "STATE"
      Case "BusinessAddressPostalCode" : Return "POSTALCODE"
      Case "BusinessAddressCountry" : Return "COUNTRY"
      Case "MailingAddressAddress1" : Return "BADDRESS1"
      Case "MailingAddressPostOfficeBox" : Return "BADDRESS2"
      Case "MailingAddressCity" : Return "BCITY"
      Case "MailingAddressState" : Return "BSTATE"
      Case "MailingAddressPostalCode" : Return "BPOSTALCODE"
      Case "MailingAddressCountry" : Return "BCOUNTRY"
      Case "PrimaryTelephoneNumber" : Return "PHONE"
      Case "WebPage" : Return "WEBSITE"
      ' No client tag maps to FAX through this case, so the FAX column is not filled from the
      ' request.
      Case "??" : Return "FAX"
      Case "FirstName" : Return "CONTACT_FIRSTNAME"
      Case "LastName" : Return "CONTACT_LASTNAME"
      Case "BusinessTelephoneNumber" : Return "CONTACT_PHONE1"
      Case "Business2TelephoneNumber" : Return "CONTACT_PHONE2"
      Case "MobileTelephoneNumber" : Return "CONTACT_CELL"
      Case "BusinessFaxNumber" : Return "CONTACT_FAX"
      Case "PagerNumber" : Return "CONTACT_PAGER"
      Case "Email1Address" : Return "CONTACT_EMAIL"
      Case "JobTitle" : Return "CONTACT_TITLE"
      ' The client's Suffix is stored as the salutation.
      Case "Suffix" : Return "CONTACT_SALUTATION"
      Case "Body" : Return "DESCRIPTION"
      Case Else : Return "??"
    End Select
  End Function
  ''' <summary>
  ''' Copies an import row into a sync Contact and hands it to the sync core, adding when userKey is
  ''' 0 and updating otherwise. It returns the Contact's item key after the call, which callers
  ''' treat as failure when 0.
  ''' </summary>
  Private Function UpdateDORLEMEXContact(ByVal row As DataRow, Optional ByVal userKey As Long = 0, Optional ByVal cmFolderKey As Long = 0) As Long
    Dim CMFolder As New GALTEVIO.Framework.Sync.Folder
    Dim Contact As New GALTEVIO.Framework.Sync.Contact
    Dim Core As New GALTEVIO.Framework.Sync.Core
    ' A userKey of 0 selects the add path below; a positive key selects update.
    Contact.applicationItemKey = userKey

    ' Personal fields are assigned only when non-empty, so blanks from the client do not overwrite
    ' stored values. GetStrippedField is used only for its length test.
    If Len(GetStrippedField(row, "Contact_FirstName")) > 0 Then
      Contact.firstName = u.OverrideNull(row("CONTACT_FIRSTNAME"))
    End If
    If Len(GetStrippedField(row, "Contact_LastName")) > 0 Then
      Contact.lastName = u.OverrideNull(row("CONTACT_LASTNAME"))
    End If
    If Len(GetStrippedField(row, "Contact_Salutation")) > 0 Then
      Contact.salutation = u.OverrideNull(row("CONTACT_SALUTATION"))
    End If

    If Len(GetStrippedField(row, "Contact_Phone1")) > 0 Then
      Contact.businessPhone = u.OverrideNull(row("CONTACT_PHONE1"))
    End If
    If Len(GetStrippedField(row, "Contact_Phone2")) > 0 Then
      Contact.homePhone = u.OverrideNull(row("CONTACT_PHONE2"))
    End If
    If Len(GetStrippedField(row, "Contact_Cell")) > 0 Then
      Contact.mobilePhone = u.OverrideNull(row("CONTACT_CELL"))
    End If
    If Len(GetStrippedField(row, "Contact_Fax")) > 0 Then
      Contact.businessFax = u.OverrideNull(row("CONTACT_FAX"))
    End If
    If Len(GetStrippedField(row, "Contact_Pager")) > 0 Then
      Contact.pager = u.OverrideNull(row("CONTACT_PAGER"))
    End If

    If Len(GetStrippedField(row, "Contact_Title")) > 0 Then
      Contact.title = u.OverrideNull(row("CONTACT_TITLE"))
    End If

    If Len(GetStrippedField(row, "Contact_Email")) > 0 Then
      Contact.email = u.OverrideNull(row("CONTACT_EMAIL"))
    End If


    ' Company and address fields are assigned unconditionally, with null columns becoming empty
    ' strings.
    Contact.company = u.OverrideNull(row("COMPANYNAME"))
    Contact.businessAddressStreet = u.OverrideNull(row("ADDRESS1"))
    Contact.businessAddressStreet2 = u.OverrideNull(row("ADDRESS2"))
    Contact.businessAddressCity = u.OverrideNull(row("CITY"))
    Contact.businessAddressState = u.OverrideNull(row("STATE"))
    Contact.businessAddressPostalCode = u.OverrideNull(row("POSTALCODE"))
    Contact.businessAddressCountry = u.OverrideNull(row("COUNTRY"))

    Contact.otherAddressStreet = u.OverrideNull(row("BADDRESS1"))
    Contact.otherAddressStreet2 = u.OverrideNull(row("BADDRESS2"))
    Contact.otherAddressCity = u.OverrideNull(row("BCITY"))
    Contact.otherAddressState = u.OverrideNull(row("BSTATE"))
    Contact.otherAddressPostalCode = u.OverrideNull(row("BPOSTALCODE"))
    Contact.otherAddressCountry = u.OverrideNull(row("BCOUNTRY"))

    ' Target folder: the default sync folder for inserts, or the contact's current folder for
    ' updates, as passed by UpdateContact.
    CMFolder.applicationCMFolderKey = cmFolderKey

    ' Core must be initialized with the caller's user and company before any add or update call.
    Call Core.init(mlUserKey, mlCompanyKey, 0, "MACSync", New WJAPP.Modules.CM.Contact(mlCompanyKey, mlUserKey))

    If Contact.applicationItemKey > 0 Then
      Call Core.dorlemexUpdateContact(Contact, CMFolder)
    Else
      Call Core.dorlemexAddContact(Contact, CMFolder)
    End If
    Return u.OverrideNull(Contact.applicationItemKey, 0)
  End Function

  ''' <summary>
  ''' Writes one Appointment element per visible top-level calendar event in the requested window,
  ''' converting stored recurrence settings into the client's recurrence fields. Each event's
  ''' exceptions are nested beneath it.
  ''' </summary>
  Private Sub GetEvents(ByVal xRequest As Chilkat.Xml, ByVal StartTime As String, ByVal EndTime As String)
    Dim dv As DataView
    Dim drv As DataRowView
    Dim xSub As New Chilkat.Xml
    Dim f As New GALTEVIO.Framework.Functions
    Dim bSend As Boolean
    Dim dStart As Date
    Dim dEnd As Date
    Dim xNew As Chilkat.Xml
    Dim lCalendarKey As Long
    Dim xExceptions As Chilkat.Xml = Nothing
    Dim dvExceptions As DataView
    Dim drvException As DataRowView
    Dim iNoRecurr As Integer = 0
    Dim iPattern As Integer
    Dim iDeleted As Integer = 0

    ' A blank bound uses the default; a non-blank value that is not a date leaves the variable at
    ' its default Date value (1 January of year 1).
    If StartTime.Length > 0 Then
      If IsDate(StartTime) Then
        dStart = CDate(StartTime)
        ' Both bounds are capped at 1/1/2079 before being passed to the procedure.
        If dStart > CDate("1/1/2079") Then dStart = CDate("1/1/2079")
      End If
    Else
      ' Defaults cover 14 days back and 30 years ahead.
      dStart = Now.AddDays(-14)
    End If
    If EndTime.Length > 0 Then
      If IsDate(EndTime) Then
        dEnd = CDate(EndTime)
        If dEnd > CDate("1/1/2079") Then dEnd = CDate("1/1/2079")
      End If
    Else
      dEnd = Now.AddYears(30)
    End If
    d.RemoveParameters()
    d.AddParameter("@UserKey", mlUserKey)
    d.AddParameter("@CompanyKey", mlCompanyKey)
    d.AddParameter("@ProjectKey", 0)
    d.AddParameter("@StartDate", dStart)
    d.AddParameter("@EndDate", dEnd)
    d.AddParameter("@LoggedUserKey", s.UserKey)

    dv = d.ExecuteDataView("sptCalendarGetEvents")
    ' The copy gives exceptions their own view, so filtering it per master does not disturb the
    ' loop over dv.
    dvExceptions = dv.Table.Copy.DefaultView

    Results.Tag = "Response"
    ' Rows with a ParentKey are exceptions and are emitted only inside their master event.
    dv.RowFilter = "ParentKey = 0 or ParentKey is null"
    If d.Populated Then
      For Each drv In dv
        ' Visibility rule: IsAttendee decides from level, visibility and assignment; deleted
        ' master rows are skipped entirely.
        bSend = f.IsAttendee(drv("EventLevel"), drv("Visibility"), drv("IsAssigned"), drv("IsAttendee"), True)
        If drv("Deleted") = 1 Then bSend = False
        If bSend Then
          lCalendarKey = u.OverrideNull(drv("CalendarKey"), 0)
          iPattern = u.OverrideNull(drv("EventLevel"), 0)
          iNoRecurr = u.OverrideNull(drv("Recurring"), 0)
          iDeleted = u.OverrideNull(drv("Deleted"), 0)

          ' The scheduler fields are page-level and shared with the recurrence branches, so they
          ' are cleared for each event to avoid leaking the previous event's values.
          MonthOfYear = ""
          DayOfMonth = ""
          DayOfWeekMask = ""
          Instance = ""
          Interval = ""
          xSub = Me.Results.NewChild("Appointment", "")

          With xSub
            .AddAttribute("ID", u.OverrideNull(drv("CalendarKey"), 0))
            ' A null DateUpdated reports the current UTC time.
            .AddAttribute("DateUpdated", Format(u.OverrideNull(drv("DateUpdated"), Date.Now.ToUniversalTime()), "yyyy-MM-dd HH:mm:ss"))
            .AddAttribute("ValidFields", "ObjectName,Body,Subject,Location,OriginalDate,Duration,Occurrences,BusyStatus,Regenerate,Description,ReminderMinutesBeforeStart,Start,End,StartTime,EndTime,AllDayEvent,RecurrenceType,DayOfWeekMask,MonthOfYear,DayOfMonth,Instance,Interval,PatternEndDate,NoEndDate,PatternStartDate,Deleted,RecurrenceState")
            If u.OverrideNull(drv("Subject")).Length > 0 Then
              xNew = .NewChild("ObjectName", u.OverrideNull(drv("Subject")))
              xNew.Cdata = mbUseCDATA
              xNew = .NewChild("Subject", u.OverrideNull(drv("Subject"), " "))
              xNew.Cdata = mbUseCDATA
            End If

            If u.OverrideNull(drv("Location")).Length > 0 Then
              xNew = .NewChild("Location", u.OverrideNull(drv("Location")))
              xNew.Cdata = mbUseCDATA
            End If
            If u.OverrideNull(drv("Description")).Length > 0 Then
              xNew = .NewChild("Body", u.OverrideNull(drv("Description")))
              xNew.Cdata = mbUseCDATA
            End If
            ' Missing reminder times are sent as 0 minutes.
            xNew = .NewChild("ReminderMinutesBeforeStart", u.OverrideNull(drv("ReminderTime"), 0))

            xNew = .NewChild("Regenerate", 1)
            ' OriginalDate uses OriginalStart when present, else EventStart, as a short date.
            .NewChild2("OriginalDate", CDate(u.OverrideNull(drv("OriginalStart"), drv("EventStart"))).ToShortDateString)

            If iDeleted = 1 Then
              xNew = .NewChild("Deleted", "True")
              xNew = .NewChild("RecurrenceState", 3)
            Else
              xNew = .NewChild("Deleted", "False")
              ' RecurrenceState is 1 for a recurring master and 0 for a single appointment.
              If iNoRecurr = 1 Then
                xNew = .NewChild("RecurrenceState", 1)
              Else
                xNew = .NewChild("RecurrenceState", 0)
              End If
            End If
            ' Duration in minutes; for example, 09:00 to 10:30 gives 90.
            xNew = .NewChild("Duration", DateDiff(DateInterval.Minute, drv("EventStart"), drv("EventEnd")))
            ' Stored ShowTimeAs is one higher than BusyStatus; UpdateEvent adds the 1 back. A null
            ' value gives BusyStatus 0.
            xNew = .NewChild("BusyStatus", u.OverrideNull(drv("ShowTimeAs"), 1) - 1)

            If iNoRecurr = 0 Then
              If u.OverrideNull(drv("AllDayEvent"), 0) = 1 Then
                xNew = .NewChild("Start", drv("EventStart"))
                ' All-day ends are sent one minute later, and UpdateEvent subtracts that minute
                ' again. A stored end of 23:59 becomes 00:00 of the next day.
                xNew = .NewChild("End", CDate(drv("EventEnd")).AddMinutes(1))

                ' For all-day events, StartTime and EndTime carry these fixed placeholder dates
                ' instead of clock times.
                xNew = .NewChild("StartTime", "1/1/1601")
                xNew = .NewChild("EndTime", "1/2/1601")
                xNew = .NewChild("AllDayEvent", "True")
              Else
                xNew = .NewChild("Start", drv("EventStart"))
                xNew = .NewChild("End", drv("EventEnd"))
                xNew = .NewChild("StartTime", DateTime.Parse(drv("EventStart")).ToShortTimeString)
                xNew = .NewChild("EndTime", DateTime.Parse(drv("EventEnd")).ToShortTimeString)
                xNew = .NewChild("AllDayEvent", "False")
              End If
            Else
              If u.OverrideNull(drv("AllDayEvent"), 0) = 1 Then
                xNew = .NewChild("StartTime", "1/1/1601")
                xNew = .NewChild("EndTime", "1/2/1601")
                xNew = .NewChild("AllDayEvent", "True")
              Else
                xNew = .NewChild("StartTime", DateTime.Parse(drv("EventStart")).ToShortTimeString)
                xNew = .NewChild("EndTime", DateTime.Parse(drv("EventEnd")).ToShortTimeString)
                xNew = .NewChild("AllDayEvent", "False")
              End If

              ' RecurringSettings holds a settings element whose attributes depend on the pattern.
              ' GetSettings writes the same attributes when the client sends a recurrence.
              Settings.LoadXml(drv("RecurringSettings"))
              us = Settings.DocumentElement
              Interval = 1
              ' Stored Pattern values: 1 daily, 2 weekly, 3 monthly, 4 yearly, the reverse of
              ' GetPattern.
              Select Case u.OverrideNull(drv("Pattern"), 0)
                Case 1
                  ' DayNumber means every N days (RecurrenceType 0, Interval = Day); WeekDay means
                  ' every weekday (RecurrenceType 1 with mask 62, Monday to Friday: 2+4+8+16+32).
                  Dim sPattern As String = u.OverrideBlank(us.GetAttribute("DayPattern"), "")
                  Select Case sPattern
                    Case "DayNumber"
                      xNew = .NewChild("RecurrenceType", 0)
                      xNew = .NewChild("DayOfWeekMask", DayOfWeekMask)
                      xNew = .NewChild("MonthOfYear", "0")
                      xNew = .NewChild("DayOfMonth", "0")
                      xNew = .NewChild("Instance", "0")
                      xNew = .NewChild("Interval", u.OverrideBlank(us.GetAttribute("Day"), 1))
                    Case "WeekDay"
                      xNew = .NewChild("RecurrenceType", 1)
                      xNew = .NewChild("DayOfWeekMask", 62)
                      xNew = .NewChild("MonthOfYear", "0")
                      xNew = .NewChild("DayOfMonth", "0")
                      xNew = .NewChild("Instance", "0")
                      xNew = .NewChild("Interval", Interval)
                  End Select


                ' Weekly: the day names in WeekDays are summed into a bit mask. For example,
                ' "Monday,Wednesday," gives 2 + 8 = 10. InStr returns a non-zero position when the
                ' name occurs, which counts as True.
                Case 2
                  Dim sDays As String
                  ' Sunday 1
                  ' Monday 2
                  ' Tusday 4
                  ' WED 8
                  ' Thurs 16
                  ' FRI 32
                  ' SAT 64
                  Dim iDayChk As Integer = 0
                  Dim Days As String

                  sDays = u.OverrideBlank(us.GetAttribute("WeekDays"), "")
                  If InStr(sDays, "Sunday") Then iDayChk += 1
                  If InStr(sDays, "Monday") Then iDayChk += 2
                  If InStr(sDays, "Tuesday") Then iDayChk += 4
                  If InStr(sDays, "Wednesday") Then iDayChk += 8
                  If InStr(sDays, "Thursday") Then iDayChk += 16
                  If InStr(sDays, "Friday") Then iDayChk += 32
                  If InStr(sDays, "Saturday") Then iDayChk += 64
                  DayOfWeekMask = CStr(iDayChk)
                  xNew = .NewChild("RecurrenceType", 1)
                  xNew = .NewChild("DayOfWeekMask", DayOfWeekMask)
                  xNew = .NewChild("MonthOfYear", "0")
                  xNew = .NewChild("DayOfMonth", "0")
                  xNew = .NewChild("Instance", "0")
                  ' Interval is the week interval from Weeks, defaulting to 1.
                  xNew = .NewChild("Interval", u.OverrideBlank(us.GetAttribute("Weeks"), 1))

                ' Monthly: "Day" repeats on a day number (type 2); "Week" repeats on the nth
                ' day-kind of the month (type 3). In both, the month interval comes from Months.
                Case 3
                  Dim widp As Integer
                  Dim mopp As Integer
                  Dim sPattern As String = u.OverrideBlank(us.GetAttribute("MonthPattern"), "")
                  Dim mP As Integer = CInt(u.OverrideBlank(us.GetAttribute("Months"), 1))
                  ' Interval first holds WeekRange, the week instance; the Week branch writes it
                  ' out as Instance.
                  Interval = CStr(u.OverrideBlank(us.GetAttribute("WeekRange"), 1))
                  Select Case sPattern
                    Case "Day"
                      DayOfMonth = CStr(u.OverrideBlank(us.GetAttribute("Days"), 1))
                      xNew = .NewChild("RecurrenceType", 2)
                      xNew = .NewChild("DayOfMonth", DayOfMonth)
                      xNew = .NewChild("MonthOfYear", "0")
                      xNew = .NewChild("DayOfWeekMask", DayOfWeekMask)
                      xNew = .NewChild("Instance", "0")
                      xNew = .NewChild("Interval", mP)

                    Case "Week"
                      MonthOfYear = CStr(u.OverrideBlank(us.GetAttribute("MonthRange"), 0))
                      Dim dayO As Integer = u.OverrideBlank(us.GetAttribute("WeekRange"), "")

                      ' DayRange 1 resets the instance to 1 and leaves the mask blank. Other
                      ' DayRange codes become a mask through GetMask; for example, 4 gives 1
                      ' (Sunday) and 3 gives 65 (Sunday + Saturday).
                      If u.OverrideBlank(us.GetAttribute("DayRange"), "") = 1 Then
                        Interval = 1
                      Else
                        DayOfWeekMask = GetMask(u.OverrideBlank(us.GetAttribute("DayRange"), 0))
                      End If
                      xNew = .NewChild("RecurrenceType", 3)
                      xNew = .NewChild("DayOfWeekMask", DayOfWeekMask)
                      xNew = .NewChild("Instance", Interval)
                      xNew = .NewChild("MonthOfYear", MonthOfYear)
                      xNew = .NewChild("DayOfMonth", DayOfMonth)
                      xNew = .NewChild("Interval", mP)


                  End Select

                ' Yearly: "Date" is a fixed month and day (type 5); "Week" is the nth day-kind of
                ' a month (type 6).
                Case 4
                  ' Yearly
                  ' MonthRange = month of year
                  ' Days and Day Range = Day of mask for patterns
                  Dim sPattern As String = u.OverrideBlank(us.GetAttribute("YearPattern"), "")
                  MonthOfYear = CStr(u.OverrideBlank(us.GetAttribute("MonthRange"), 1))
                  Interval = 12
                  Select Case sPattern
                    Case "Date"
                      DayOfMonth = CStr(u.OverrideBlank(us.GetAttribute("Day"), 1))
                      xNew = .NewChild("RecurrenceType", 5)
                      xNew = .NewChild("DayOfMonth", DayOfMonth)
                      xNew = .NewChild("MonthOfYear", MonthOfYear)
                      xNew = .NewChild("DayOfWeekMask", "0")
                      xNew = .NewChild("Instance", DayOfMonth)
                      xNew = .NewChild("Interval", 1)

                    Case "Week"
                      MonthOfYear = CStr(u.OverrideBlank(us.GetAttribute("MonthRange"), 1))
                      Dim dayO As String = u.OverrideBlank(us.GetAttribute("WeekRange"), "")

                      DayOfMonth = dayO

                      ' As in the monthly Week branch, DayRange 1 leaves DayOfWeekMask empty;
                      ' other codes go through GetMask.
                      If Not u.OverrideBlank(us.GetAttribute("DayRange"), "") = 1 Then
                        DayOfWeekMask = GetMask(Integer.Parse(u.OverrideBlank(us.GetAttribute("DayRange"), 0)))
                      End If

                      xNew = .NewChild("RecurrenceType", 6)
                      xNew = .NewChild("DayOfWeekMask", DayOfWeekMask)
                      xNew = .NewChild("MonthOfYear", MonthOfYear)
                      xNew = .NewChild("Instance", DayOfMonth)
                      xNew = .NewChild("Interval", 12)

                  End Select

              End Select
              ' The three stored end types are compared literally, including the "Occurence"
              ' spelling. No-end patterns get a far-future end date and a nominal count of 10.
              If u.OverrideNull(drv("RecurringEndType"), "") = "NoEndDate" Then
                xNew = .NewChild("PatternEndDate", "1/1/4501 4:59 AM")
                xNew = .NewChild("NoEndDate", "True")
                xNew = .NewChild("Occurrences", "10")
              End If
              If u.OverrideNull(drv("RecurringEndType"), "") = "Occurence" Then
                xNew = .NewChild("NoEndDate", "False")
                xNew = .NewChild("Occurrences", drv("RecurringCount"))
              End If
              If u.OverrideNull(drv("RecurringEndType"), "") = "Date" Then
                xNew = .NewChild("PatternEndDate", drv("RecurringEndDate"))
                xNew = .NewChild("NoEndDate", "False")
                xNew = .NewChild("Occurrences", drv("RecurringCount"))
              End If
              ' PatternStartDate is the master's start date as a short date string.
              xNew = .NewChild("PatternStartDate", CDate(drv("EventStart")).ToShortDateString)
            End If
          End With
          '
          ' carry through the exceptions
          dvExceptions.RowFilter = "ParentKey = " & lCalendarKey
          ' Exceptions are emitted only under a master that passed the visibility checks; they are
          ' not checked on their own, and deleted ones are included with Deleted True.
          If dvExceptions.Count > 0 Then
            xExceptions = xSub.NewChild("Exceptions", "")
            For Each drvException In dvExceptions
              ' xSub is reused for each exception element; the master element is finished by this
              ' point.
              xSub = xExceptions.NewChild("Appointment", "")
              With xSub
                .AddAttribute("ID", u.OverrideNull(drvException("CalendarKey"), 0))
                ' Unlike the master, a null DateUpdated is not replaced here.
                .AddAttribute("DateUpdated", Format(drvException("DateUpdated"), "yyyy-MM-dd HH:mm:ss"))
                .AddAttribute("ValidFields", "ObjectName,Body,Duration,Subject,Location,OriginalDate,BusyStatus,Occurrences,Regenerate,Description,ReminderMinutesBeforeStart,Start,End,StartTime,EndTime,AllDayEvent,RecurrenceType,DayOfWeekMask,MonthOfYear,DayOfMonth,Instance,Interval,PatternEndDate,NoEndDate,PatternStartDate,Deleted,RecurrenceState")


                xNew = .NewChild("ObjectName", u.OverrideNull(drvException("Subject")))
                xNew.Cdata = mbUseCDATA
                xNew = .NewChild("Subject", u.OverrideNull(drvException("Subject")))
                xNew.Cdata = mbUseCDATA
                xNew = .NewChild("Location", u.OverrideNull(drvException("Location")))
                xNew.Cdata = mbUseCDATA
                xNew = .NewChild("Body", u.OverrideNull(drvException("Description"), ""))
                xNew.Cdata = mbUseCDATA
                xNew = .NewChild("ReminderMinutesBeforeStart", u.OverrideNull(drvException("ReminderTime"), 0))
                xNew = .NewChild("Occurrences", u.OverrideNull(drvException("RecurringCount"), 1))

                xNew = .NewChild("Regenerate", 1)
                .NewChild2("OriginalDate", CDate(u.OverrideNull(drvException("OriginalStart"), drvException("EventStart"))).ToShortDateString)
                ' Exceptions are marked with RecurrenceState 3.
                xNew = .NewChild("RecurrenceState", 3)
                xNew = .NewChild("BusyStatus", u.OverrideNull(drvException("ShowTimeAs"), 1) - 1)

                If u.OverrideNull(drvException("Deleted"), 0) = 1 Then
                  xNew = .NewChild("Deleted", "True")
                Else
                  xNew = .NewChild("Deleted", "False")
                End If
                xNew = .NewChild("Duration", DateDiff(DateInterval.Minute, drvException("EventStart"), drvException("EventEnd")))
                xNew = .NewChild("Start", drvException("EventStart"))
                xNew = .NewChild("End", drvException("EventEnd"))
              End With
            Next
          End If
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' Maps a stored DayRange code to a day-of-week bit mask (Sunday 1 through Saturday 64). Code 1
  ''' is 127 (all days), 2 is 62 (weekdays), 3 is 65 (weekend days), and 4 to 10 are single days
  ''' Sunday to Saturday; unknown codes give 1.
  ''' </summary>
  Private Function MonthDayPatternToOutlook(ByVal DayRange As Short) As Long
    Select Case DayRange
      Case 1 : Return 127
      Case 2 : Return 62
      Case 3 : Return 65
      Case 4 : Return 1
      Case 5 : Return 2
      Case 6 : Return 4
      Case 7 : Return 8
      Case 8 : Return 16
      Case 9 : Return 32
      Case 10 : Return 64
      Case Else : Return 1
    End Select
    'Sunday 1
    ' Monday 2
    ' Tusday 4
    'WEd 8
    'Thurs 16
    'FRI 32
    'SAT 64
  End Function
  ''' <summary>
  ''' Same mapping as MonthDayPatternToOutlook except that code 1 and unknown codes give 0. The
  ''' result is returned as a string for the DayOfWeekMask element.
  ''' </summary>
  Private Function GetMask(ByVal iDayRange As Long) As String
    Select Case iDayRange
      Case 1 : Return 0
      Case 2 : Return 62
      Case 3 : Return 65
      Case 4 : Return 1
      Case 5 : Return 2
      Case 6 : Return 4
      Case 7 : Return 8
      Case 8 : Return 16
      Case 9 : Return 32
      Case 10 : Return 64
      Case Else : Return 0
    End Select
    '' Sunday 1
    '' Monday 2
    '' Tusday 4
    '' WEd 8
    '' Thurs 16
    'FRI 32
    '' SAT 64
  End Function
  ''' <summary>
  ''' Creates or updates one appointment from a client element through sptCalendarSyncUpdate. For a
  ''' recurring master it then recurses into its Exceptions children, passing the saved key as their
  ''' ParentKey.
  ''' </summary>
  Private Sub UpdateEvent(ByVal ParentKey As Long, ByVal Update As Chilkat.Xml)
    Dim lCalendarKey As Long
    Dim cTag As String
    Dim cID As String
    Dim i As Short
    Dim x As Long
    Dim i1 As Short
    Dim lUserKey As Long
    Dim lCompanyKey As Long
    Dim xNew As Chilkat.Xml
    Dim xSub As Chilkat.Xml
    Dim xExceptions As Chilkat.Xml
    Dim cAction As String

    ' An empty ID means a new appointment (key 0); a non-numeric ID throws during conversion.
    If Update.GetAttrValue("ID").Length = 0 Then
      lCalendarKey = 0
    Else
      lCalendarKey = Update.GetAttrValue("ID")
    End If

    ' Missing child elements give empty strings, which go to the database through DBValue.
    Dim cName As String = Update.GetChildContent("Subject")
    Dim cLoc As String = Update.GetChildContent("Location")
    Dim cDesc As String
    cDesc = Update.GetChildContent("Body")
    Dim dStart As DateTime
    Dim dEnd As DateTime
    Dim lReminder As Int64
    ' The reminder is kept only when ReminderSet is true; otherwise 0 is stored.
    If u.OverrideBlank(Update.GetChildContent("ReminderSet"), False, "") Then
      lReminder = u.OverrideBlank(Update.GetChildContent("ReminderMinutesBeforeStart"), 0, "")
    Else
      lReminder = 0
    End If

    ' BoolToInt throws on text that is not a Boolean or a number; UpdateEvent has no handler, so
    ' the exception ends the whole request in Page_Load.
    Dim AllDay As Short = BoolToInt(Update.GetChildContent("AllDayEvent"))
    Dim Deleted As Short = BoolToInt(Update.GetChildContent("Deleted"))
    Dim Recur As Short
    ' Exceptions, which have a non-zero ParentKey, are stored as non-recurring regardless of their
    ' _Recurring element.
    If ParentKey = 0 Then
      Recur = BoolToInt(Update.GetChildContent("_Recurring"))
    Else
      Recur = 0
    End If
    ' BusyStatus defaults to 2, and the stored ShowTimeAs is one higher; for example, BusyStatus 2
    ' is stored as 3. GetEvents subtracts the 1 again.
    Dim ShowTime As Short = u.OverrideBlank(Update.GetChildContent("BusyStatus"), 2, "") + 1

    Dim Settings As String
    Dim Pattern As Short
    Dim RemEndType As String
    Dim RemEndDate As String
    Dim RemCount As Short
    If Recur = 1 Then
      ' The settings XML and the pattern number are derived from the same RecurrenceType, so they
      ' stay consistent with what GetEvents expects.
      Settings = GetSettings(Update)
      Pattern = GetPattern(Update)
      ' Recurring masters take their first occurrence from _StartDate and _StartTime. The end is
      ' start plus Duration minutes; for example, 09:00 with Duration 45 ends at 09:45.
      dStart = CDate(Update.GetChildContent("_StartDate") & " " & Update.GetChildContent("_StartTime"))
      Dim lDuration As Long = Update.GetChildContent("Duration")
      dEnd = dStart.AddMinutes(lDuration)
      ' CBool throws if NoEndDate is missing or not a Boolean string; that exception also
      ' propagates to Page_Load.
      If CBool(Update.GetChildContent("NoEndDate")) Then
        RemEndType = "NoEndDate"
        RemEndDate = "12/25/2050"
        RemCount = 0

      Else
        RemEndType = "Date"
        RemEndDate = Update.GetChildContent("PatternEndDate")
        RemCount = 0

      End If
    Else
      If AllDay = 1 Then
        dStart = CDate(Update.GetChildContent("Start"))
        ' Reverses the extra minute GetEvents adds to all-day ends.
        dEnd = CDate(Update.GetChildContent("End")).AddMinutes(-1)
      Else
        dStart = CDate(Update.GetChildContent("Start"))
        dEnd = CDate(Update.GetChildContent("End"))
      End If

      Settings = ""
      RemEndType = ""
      RemEndDate = ""
      RemCount = 0
      Pattern = 0
    End If

    ' The database call parameters; empty strings are passed through DBValue.
    d.RemoveParameters()
    d.AddParameter("@CalendarKey", SqlDbType.Int, 16, lCalendarKey)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, mlUserKey)
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
    d.AddParameter("@ParentKey", SqlDbType.Int, 16, ParentKey)
    d.AddParameter("@Subject", SqlDbType.VarChar, 100, u.DBValue(cName))
    d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(cDesc))
    d.AddParameter("@Location", SqlDbType.VarChar, 100, u.DBValue(cLoc))
    d.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, u.DBValue(dStart))
    d.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, u.DBValue(dEnd))
    d.AddParameter("@AllDayEvent", SqlDbType.TinyInt, 16, AllDay)
    d.AddParameter("@Deleted", SqlDbType.TinyInt, 16, Deleted)
    d.AddParameter("@ShowTimeAs", SqlDbType.SmallInt, 16, ShowTime)
    d.AddParameter("@Recurring", SqlDbType.TinyInt, 16, Recur)
    d.AddParameter("@ReminderTime", SqlDbType.Int, 16, lReminder)
    d.AddParameter("@RecurringSettings", SqlDbType.Text, u.DBValue(Settings))
    d.AddParameter("@RecurringEndType", SqlDbType.VarChar, 50, u.DBValue(RemEndType))
    d.AddParameter("@Pattern", SqlDbType.Int, 16, Pattern)
    d.AddParameter("@RecurringCount", SqlDbType.Int, 16, RemCount)
    d.AddParameter("@RecurringEndDate", SqlDbType.DateTime, 16, u.DBValue(RemEndDate))
    d.AddParameter("@Application", "DORLEMEXSync")
    ' The procedure's return value is the appointment key, or negative on failure.
    Call d.ExecNonQuery("sptCalendarSyncUpdate")

    If d.ReturnValue < 0 Then
      AddResult(lCalendarKey, Update.GetAttrValue("LocalID"), "Error", "The Appointment could not be updated", "Update", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
    Else
      ' A new appointment receives its key here, and that key becomes the parent for the
      ' exceptions below.
      lCalendarKey = d.ReturnValue
      AddResult(lCalendarKey, Update.GetAttrValue("LocalID"), "OK", "The appointment was updated", "Update", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
    End If
    ' Exceptions are processed only for recurring masters with a positive key, and each exception
    ' adds its own Result.
    If lCalendarKey > 0 Then
      If Recur = 1 Then
        xExceptions = Update.GetChildWithTag("Exceptions")
        If Not IsNothing(xExceptions) Then
          For i = 0 To xExceptions.NumChildren - 1
            xSub = xExceptions.GetChild(i)
            UpdateEvent(lCalendarKey, xSub)
          Next
        End If
      End If
    End If

  End Sub
  ''' <summary>
  ''' Builds the settings XML stored with a recurring appointment from the client's recurrence
  ''' fields; it mirrors the attributes GetEvents reads back. For example, type 1 with Interval 2
  ''' and mask 10 gives &lt;settings Weeks="2" WeekDays="Wednesday,Monday,"&gt;&lt;/settings&gt;.
  ''' </summary>
  Private Function GetSettings(ByVal Update As Chilkat.Xml) As String
    Dim StrRem As String = " "
    Dim nodeRecurrence As XmlElement
    Dim nodePattern As XmlElement
    Dim sSplit As String
    Dim iDay As Int16


    With Update
      ' A missing RecurrenceType becomes -1 and falls to Case Else; types 4 and other unknown
      ' values also return an empty string.
      Select Case u.OverrideBlank(.GetChildContent("RecurrenceType"), -1)
        Case 0
          ' Mask 62 (Monday to Friday) is stored as the WeekDay pattern; any other daily mask is
          ' stored as every-N-days.
          If Not u.OverrideBlank(.GetChildContent("DayOfWeekMask"), 0) = 62 Then
            sSplit = "DayPattern"
            Return ("<settings DayPattern=" & Chr(34) & "DayNumber" & Chr(34) & " Day=" & Chr(34) & .GetChildContent("Interval") & Chr(34) & "></settings>")
          Else
            sSplit = "DayPatternWeekday"
            Return "<settings DayPattern=" & Chr(34) & "WeekDay" & Chr(34) & " Day=" & Chr(34) & "1" & Chr(34) & "></settings>"
          End If
        Case 1
          sSplit = "WeekPattern"
          Return "<settings Weeks=" & Chr(34) & .GetChildContent("Interval") & Chr(34) & " WeekDays=" & Chr(34) & ReturnDayMask(Update) & Chr(34) & "></settings>"
        Case 2
          sSplit = "MonthDayPattern"
          Return "<settings MonthPattern=" & Chr(34) & "Day" & Chr(34) & " Months=" & Chr(34) & .GetChildContent("Interval") & Chr(34) & "  Days=" & Chr(34) & .GetChildContent("DayOfMonth") & Chr(34) & "></settings>"
        Case 3
          sSplit = "MonthWeekPattern"
          ' DayRange is the code that MonthDayPatternToWeb derives from the mask; GetMask reverses
          ' it when the event is read.
          Return "<settings MonthPattern=" & Chr(34) & "Week" & Chr(34) & " Months=" & Chr(34) & .GetChildContent("Interval") & Chr(34) & "  WeekRange=" & Chr(34) & .GetChildContent("Instance") & Chr(34) & " DayRange=" & Chr(34) & MonthDayPatternToWeb(Update) & Chr(34) & "></settings>"
        Case 5 'monthday 
          sSplit = "YearDatePattern"
          Return "<settings YearPattern=" & Chr(34) & "Date" & Chr(34) & " Day=" & Chr(34) & .GetChildContent("DayOfMonth") & Chr(34) & "  MonthRange=" & Chr(34) & .GetChildContent("MonthOfYear") & Chr(34) & "></settings>"
        Case 6
          sSplit = "YearWeekPattern"
          Return "<settings YearPattern=" & Chr(34) & "Week" & Chr(34) & " WeekRange=" & Chr(34) & .GetChildContent("Instance") & Chr(34) & " DayRange=" & Chr(34) & MonthDayPatternToWeb(Update) & Chr(34) & "  MonthRange=" & Chr(34) & .GetChildContent("MonthOfYear") & Chr(34) & "></settings>"
        Case Else
          Return ""
      End Select
    End With
  End Function
  ''' <summary>
  ''' Reverses MonthDayPatternToOutlook: maps a day-of-week mask to a DayRange code. For example, 62
  ''' gives 2 and 64 gives 10, and unknown masks give 1.
  ''' </summary>
  Private Function MonthDayPatternToWeb(ByVal Update As Chilkat.Xml) As Int32
    Dim iDay As Int32
    Select Case Update.GetChildContent("DayOfWeekMask")
      Case 127 : iDay = 1
      Case 62 : iDay = 2
      Case 65 : iDay = 3
      Case 1 : iDay = 4
      Case 2 : iDay = 5
      Case 4 : iDay = 6
      Case 8 : iDay = 7
      Case 16 : iDay = 8
      Case 32 : iDay = 9
      Case 64 : iDay = 10
      Case Else : iDay = 1
    End Select

    '    'SUN 1
    ' MON 2
    ' TUE 4
    'WE 8
    'Thur 16
    'Fri 32
    'Sat 64
    Return iDay
  End Function
  ''' <summary>
  ''' Maps the client's RecurrenceType to the stored Pattern: 0 daily (1), 1 weekly (2), 2 and 3
  ''' monthly (3), 5 and 6 yearly (4). Other types leave the function without a Return, so the
  ''' result is 0.
  ''' </summary>
  Private Function GetPattern(ByVal Update As Chilkat.Xml) As Integer
    Select Case u.OverrideBlank(Update.GetChildContent("RecurrenceType"), 0)
      Case 0 : Return 1
      Case 1 : Return 2
      Case 2 : Return 3
      Case 3 : Return 3
      Case 5 : Return 4
      Case 6 : Return 4
      Case Else
    End Select
  End Function
  ''' <summary>
  ''' Turns a day-of-week bit mask into a comma-terminated list of day names, which GetEvents reads
  ''' back with InStr. It tests bits from Saturday (64) down to Sunday (1), so the names come out in
  ''' that order.
  ''' </summary>
  Private Function ReturnDayMask(ByVal Update As Chilkat.Xml) As String
    Dim n As Int16
    Dim VM As Int16
    Dim cdays2(6) As Boolean
    Dim sb As New System.Text.StringBuilder
    ' Takes the value of the Outlook day mask and lists the days of the week it contains
    VM = u.OverrideBlank(Update.GetChildContent("DayOfWeekMask"), 0)
    ' Greedy subtraction from 64 down through the powers of two. For example, a mask of 62 yields
    ' "Friday,Thursday,Wednesday,Tuesday,Monday,".
    n = 64

    For z As Integer = 0 To 6
      If VM >= n Then
        cdays2(z) = True
        VM -= n
      Else
        cdays2(z) = False
      End If

      If cdays2(z) Then
        Select Case z
          Case 6 : sb.Append("Sunday,")
          Case 5 : sb.Append("Monday,")
          Case 4 : sb.Append("Tuesday,")
          Case 3 : sb.Append("Wednesday,")
          Case 2 : sb.Append("Thursday,")
          Case 1 : sb.Append("Friday,")
          Case 0 : sb.Append("Saturday,")
        End Select
      End If
      ' Halves the bit value for the next weekday.
      n = n / 2
    Next
    Return sb.ToString
  End Function

  ''' <summary>
  ''' Deletes one appointment by ID through sptCalendarSyncDelete and records the outcome. The
  ''' Result's ID is 0, so the client matches it by LocalID.
  ''' </summary>
  Private Sub DeleteEvent(ByVal Update As Chilkat.Xml)
    Dim lCalendarKey As Long
    Dim cTag As String
    Dim cID As String
    Dim i As Short
    Dim i1 As Short
    Dim lUserKey As Long
    Dim lCompanyKey As Long
    Dim xNew As Chilkat.Xml

    ' An empty ID is sent as key 0.
    If Update.GetAttrValue("ID").Length = 0 Then
      lCalendarKey = 0
    Else
      lCalendarKey = Update.GetAttrValue("ID")
    End If

    d.RemoveParameters()
    d.AddParameter("@CalendarKey", SqlDbType.Int, 16, lCalendarKey)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, mlUserKey)
    d.AddParameter("@Application", "DORLEMEXSync")
    Call d.ExecNonQuery("sptCalendarSyncDelete")

    If d.ReturnValue < 0 Then
      AddResult(0, Update.GetAttrValue("LocalID"), "Error", "The Appointment could not be deleted", "Delete", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
    Else
      ' The success action is reported as "Deleted", while the error path uses "Delete".
      AddResult(0, Update.GetAttrValue("LocalID"), "OK", "Deleted", "Deleted", Format(Now.ToUniversalTime(), "yyyy-MM-dd HH:mm:ss"))
    End If
  End Sub
  '************************************************************
  ' Purpose : Converts a boolean string to 1 or 0
  ' Input : True or False
  '************************************************************
  Private Function BoolToInt(ByVal Val As String) As Short
    ' An empty string counts as 0. Otherwise CBool accepts "True"/"False" in any case or numeric
    ' text (non-zero is 1), and any other text throws.
    If Val.Length = 0 Then
      Return 0
    Else
      If CBool(Val) Then
        Return 1
      Else
        Return 0
      End If
    End If
  End Function

  ''' <summary>
  ''' Sets the mb* rights flags for the authenticated user. Administrators get every flag; others
  ''' get each flag from the matching named session right. It needs mlUserKey and mbAdministrator
  ''' from AuthenticatedDigest.
  ''' </summary>
  Private Sub GetRights()
    Dim x As Integer
    Dim iMask As Int64
    Dim vTemp As Object
    Dim sKey As String

    ' Replaces the page's session so that later code, such as GetEvents' @LoggedUserKey, sees this
    ' user.
    s = New DBSession
    s.Load("user", mlUserKey.ToString)
    If mbAdministrator Then
      mbViewAll = True
      mbDeleteContact = True
      mbUpdateContact = True
      mbViewContacts = True
      mbAccessCalendar = True
      mbAddNewMeeting = True
      mbViewCompanyMeetings = True
      mbEditOtherContacts = True
      mbViewOtherContacts = True
      mbAddContacts = True
    Else
      mbViewContacts = s.Right("admincontact")
      mbViewAll = s.Right("cm_alldb")
      mbUpdateContact = s.Right("cm_editcontacts")
      mbDeleteContact = s.Right("cm_allowdelete")
      mbAccessCalendar = s.Right("calUseCalendar")
      mbAddNewMeeting = s.Right("caladdmeetings")
      mbViewCompanyMeetings = s.Right("calviewcompany")
      mbEditOtherContacts = s.Right("editOtherContacts")
      mbViewOtherContacts = s.Right("viewOtherContacts")
      mbAddContacts = s.Right("addContacts")
    End If
  End Sub
  ''' <summary>
  ''' Appends one Result element to the response with the server ID, the client's LocalID, a status,
  ''' a message, the action and a timestamp, all as attributes.
  ''' </summary>
  Private Sub AddResult(ByVal sID As String, ByVal sLocalID As String, ByVal Status As String, Optional ByVal StatusMsg As String = "", Optional ByVal sAction As String = "", Optional ByVal sTimeStamp As String = "")
    Dim oRes As Chilkat.Xml = Results.NewChild("Result", "")
    With oRes
      .AddAttribute("ID", sID)
      .AddAttribute("LocalID", sLocalID)
      .AddAttribute("Status", Status)
      .AddAttribute("StatusMsg", StatusMsg)
      .AddAttribute("Action", sAction)
      .AddAttribute("DateUpdated", sTimeStamp)
    End With
  End Sub
  ''' <summary>
  ''' Returns True only when a Digest Authorization header is present and validates. Otherwise it
  ''' sets a 401 challenge on the response and returns False, and Page_Load then writes nothing.
  ''' </summary>
  Private Function Authenticated() As Boolean
    Dim b As Boolean
    If IsNothing(Request.Headers("Authorization")) Then
      SendAuthenticateRequest()
      Return False
    End If

    If AuthenticatedDigest() Then
      Return True
    Else
      SendAuthenticateRequest()
      Return False
    End If
  End Function
  ''' <summary>
  ''' Validates an HTTP Digest Authorization header against the user's stored password. It parses
  ''' the header fields, rebuilds the expected digest, and on success fills the page's user,
  ''' company, time-zone and folder fields. Inside this function, Response is the client's digest
  ''' string, not the page response.
  ''' </summary>
  Private Function AuthenticatedDigest() As Boolean
    Dim Authorization As String = Request.Headers("Authorization")
    Dim HTTPMethod As String = ""
    Dim uri As String = ""
    Dim UserID As String = ""
    Dim Realm As String = ""
    Dim Passwd As String = ""
    Dim Nonce As String = ""
    Dim CNonce As String = ""
    Dim Nc As String = ""
    Dim Qop As String = ""
    Dim Response As String = ""
    Dim RequestDigest As String
    Dim Algorithm As String = ""

    ' Get the Authorization header from the request.

    ' Get the HTTP method.
    HTTPMethod = Request.HttpMethod
    Dim iComma As Long
    Dim iEqual As Long
    Dim cParam As String
    Dim cVal As String
    Dim a1() As String

    ' Everything after the first space (the scheme name) is split on commas. Each name=value piece
    ' has its quotes removed and its name trimmed and lowercased; unknown names are ignored.
    Dim iLoc As Long = Authorization.IndexOf(" ")
    a1 = Mid(Authorization, iLoc + 1).Split(",")
    For iLoc = 0 To a1.Length - 1
      iEqual = InStr(a1(iLoc), "=")
      If iEqual > 0 Then
        cParam = Left(a1(iLoc), iEqual - 1)
        cVal = Replace(Mid(a1(iLoc), iEqual + 1), Chr(34), "")
        Select Case cParam.ToLower.Trim
          Case "realm" : Realm = cVal
          Case "username" : UserID = cVal
          Case "uri" : uri = cVal
          Case "nonce" : Nonce = cVal
          Case "cnonce" : CNonce = cVal
          Case "nc" : Nc = cVal
          Case "qop" : Qop = cVal
          Case "response" : Response = cVal
          Case "algorithm" : Algorithm = cVal
        End Select
      End If
    Next

    ' Verify the username.
    Dim row As DataRow
    Dim cError As String

    ' A missing username or a username with no user row fails before any hashing.
    If u.OverrideBlank(UserID).Length = 0 Then
      Return False
    Else
      d.RemoveParameters()
      d.AddParameter("@UserID", UserID)
      row = d.ExecuteDataRow("sptUserGetByID")
      If row Is Nothing Then
        Return False
      End If
    End If


    ' Get the user's password from the DB.
    Passwd = u.Decrypt(u.OverrideNull(row("Password")))

    ' An exception in the block below leaves the function without a Return, so it yields False.
    Try
      Dim HA2 As String
      ' The nonce must equal the one this server would issue now for this client address, and the
      ' realm and URI must match. A nonce therefore stops matching when the server's day of month
      ' changes or the client's address differs.
      If Nonce <> NonceValue() OrElse Realm <> "CreativeManager" OrElse uri <> Request.RawUrl Then
        Return False
      End If
      ' Calculate the digest just as the client did.
      ' Calculate HA1.
      Dim HA1 As String = crypt.MD5Hash(UserID & ":" & Realm & ":" & Passwd, , True).ToLower

      ' Calculate HA2.
      HA2 = crypt.MD5Hash(HTTPMethod & ":" & uri, , True).ToLower

      ' Without a cnonce the digest is MD5(HA1:nonce:HA2); with one it is
      ' MD5(HA1:nonce:nc:cnonce:qop:HA2). The hex comparison below ignores case.
      If CNonce.Length = 0 Then
        RequestDigest = crypt.MD5Hash(HA1 & ":" & Nonce & ":" & HA2, , True)
      Else
        RequestDigest = crypt.MD5Hash(HA1 & ":" & Nonce & ":" & Nc & ":" & CNonce & ":" & Qop & ":" & HA2, , True)
      End If

      ' Validate the username/password.
      If Not RequestDigest.ToLower = Response.ToLower Then
        ' Respond with 401 and Digest headers as described below.
        SendAuthenticateRequest()
        ' A mismatch returns here before any page field is set, so the user and company keys stay
        ' 0.
        Return False
      End If
      ' Assign a value to these variables for use with the application.
      mlUserKey = CLng(row("UserKey"))
      ' Prefers the user's owning company, falling back to the user's own CompanyKey when
      ' OwnerCompanyKey is null.
      mlCompanyKey = CType(u.OverrideNull(row("OwnerCompanyKey"), row("CompanyKey")), Long)
      ' The user's own time zone wins; otherwise the app setting is used, or 35 when that setting
      ' is blank.
      mlTimeZoneIndex = u.OverrideNull(row("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35, ""))
      mbAdministrator = u.DBBool(row("Administrator"))
      miSyncDeletesContacts = u.OverrideNull(row("SyncDeletesContacts"), 0)
      mbUseFolders = u.DBBool(row("UseContactFolders"))
      Return True
    Catch ex As Exception
      RequestDigest = ex.Message
    End Try
  End Function

  ''' <summary>
  ''' Puts a Digest challenge on the response: realm, a fresh nonce from NonceValue, MD5 and qop
  ''' auth, with status 401. AuthenticatedDigest checks the realm and nonce against the same values.
  ''' </summary>
  Private Sub SendAuthenticateRequest()
    ' Create the authenticate header
    Dim struAuthHeader As String
    struAuthHeader = "Digest realm=" & Chr(34) & "CreativeManager" & Chr(34)
    struAuthHeader = struAuthHeader & ", nonce=" & Chr(34) & NonceValue() & Chr(34)
    struAuthHeader = struAuthHeader & ", algorithm=" & Chr(34) & "MD5" & Chr(34)
    struAuthHeader = struAuthHeader & ", qop=" & Chr(34) & "auth" & Chr(34)
    struAuthHeader = struAuthHeader & ", stale=FALSE"


    With Response
      .AppendHeader("WWW-Authenticate", struAuthHeader)
      .AppendHeader("Cache-Control", "no-cache")
      .ContentType = "text/xml"
      ' Only the status and headers are set here; no body is written.
      .StatusCode = 401
    End With
  End Sub
  ''' <summary>
  ''' Nonce derived from the client's remote address, the current day of month and sKey. The same
  ''' client gets the same nonce all day, and AuthenticatedDigest recomputes it instead of storing
  ''' it.
  ''' </summary>
  Private Function NonceValue() As String
    Return crypt.MD5Hash(Request.ServerVariables("REMOTE_ADDR") & ":" & Now.Day & ":" & sKey, , True)
  End Function
  ''' <summary>
  ''' Deletes a contact if the caller may delete it, then logs the deletion and removes the
  ''' contact's activities. It returns False when the contact is not found, access is denied, or the
  ''' delete procedure reports a negative value.
  ''' </summary>
  Private Function deleteContactByKey(ByVal deleteUserKey As Long) As Boolean
    Dim f As New GALTEVIO.Framework.Functions
    ' Ok we get sent a contact key - 
    ' we need to figure out if the user can actually delete the contact with that key
    ' First we load the user
    ' then we see if the user allows the current user to delete the contact
    ' If he/she does we delete the contact with the provided key. 
    Dim r As DataRow = f.GetUserRow(deleteUserKey)
    ' Get the folder key
    Dim hasRight As Boolean
    ' No contact row means nothing to delete.
    If r Is Nothing Then Return False
    hasRight = f.GetUserRight(mlUserKey, "deleteContacts")
    Dim hasEdit As Boolean = f.GetUserRight(mlUserKey, "editOtherContacts")
    Dim hasAccess As Boolean = False
    ' A contact in a folder owned by the caller is deletable without further checks.
    If u.OverrideNull(r("FolderUserKey"), 0) = mlUserKey Then
      hasAccess = True
    End If
    ' A contact outside any folder (FolderUserKey 0) needs the delete right and either caller
    ' ownership or the edit-others right.
    If u.OverrideNull(r("FolderUserKey"), 0) = 0 And hasRight Then
      If u.OverrideNull(r("OwnerKey"), 0) = mlUserKey Or hasEdit Then
        hasAccess = True
      End If
    End If

    If Not hasAccess = True Then Return False
    ' Names are read before the delete so the log entry can still name the contact and its owner.
    Dim c As String = f.GetUserName(deleteUserKey)
    Dim o As String = ""
    If u.OverrideNull(r("OwnerKey"), 0) > 0 Then
      o = f.GetUserName(CLng(r("OwnerKey")))
    End If

    ' A local data-access object shadows the page field, so the page's parameter list is not
    ' disturbed.
    Dim d As New GALTEVIO.Framework.DAL
    d.RemoveParameters()
    d.AddParameter("@UserKey", deleteUserKey)
    d.AddParameter("@ModifiedByKey", mlUserKey)
    d.AddParameter("@Application", "UI")
    d.ExecNonQuery("sptUserDeleteContact")
    ' A negative return value from the procedure means the delete failed; nothing is logged then.
    If d.ReturnValue < 0 Then Return False

    Dim s As New GALTEVIO.Framework.DBSession
    s.Load("user", mlUserKey)
    ' The audit entry is written with a session loaded for the caller.
    f.LogEvent(s, "Contact", deleteUserKey, "Deleted", 0, "Contact " & c & " was deleted", o)
    Dim ao As New WJAPP.Modules.CM.Activity()
    ao.companyKey = mlCompanyKey
    ao.userKey = mlUserKey
    ' Removes activity records tied to the deleted contact, identified by entity type tUser and
    ' its key.
    Call ao.deleteAllForAnEntity("tUser", deleteUserKey)
    Return True
  End Function
  ''' <summary>
  ''' Looks a column up by its uppercased name, so callers may pass mixed case. It returns the value
  ''' with apostrophes doubled, or an empty string when the column does not exist.
  ''' </summary>
  Private Function GetStrippedField(ByVal row As DataRow, ByVal Field As String) As String
    If row.Table.Columns.Contains(Field.ToUpper) Then
      Return Replace(u.OverrideNull(row(Field.ToUpper)), "'", "''")
    Else
      Return ""
    End If
  End Function
#Region "Scheduler"
  ''' <summary>
  ''' Scratch values for one appointment's recurrence fields; GetEvents resets them per event before
  ''' the pattern branches fill them.
  ''' </summary>
  Protected MonthOfYear As String
  Protected DayOfMonth As String
  Protected DayOfWeekMask As String
  Protected Instance As String
  Protected Interval As String
#End Region
  ''' <summary>
  ''' Reused parser for each recurring event's RecurringSettings XML in GetEvents.
  ''' </summary>
  Protected Settings As New XmlDocument
  ''' <summary>
  ''' Root element of the settings currently loaded into Settings; the pattern branches read its
  ''' attributes.
  ''' </summary>
  Protected us As XmlElement
  ''' <summary>
  ''' Set from the user row in AuthenticatedDigest; DeleteContact reads the company preference row
  ''' instead.
  ''' </summary>
  Protected miSyncDeletesContacts As Int16
  ''' <summary>
  ''' Default sync folder key from sptSyncFolderGetDefault, set in Page_Load before any handler
  ''' runs; it is 0 if that lookup failed.
  ''' </summary>
  Protected defaultContactCMFolderKey As Long
End Class
End Namespace
