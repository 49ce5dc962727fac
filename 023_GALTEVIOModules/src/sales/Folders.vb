' Serves remote requests that read, save and delete CRM folders and that list a user's Google
' calendars or contact groups so they can be linked to a folder for sync. Every public method
' first calls initRequest and returns response untouched when it fails, then works through the
' inherited parms, d, u and response members. deleteFolder picks one private helper by entity
' type; each helper checks rights, moves or deletes the folder's rows, and ends with
' sptCMFolderDelete. The Google methods get tokens over HTTPS through MS_HTTPPost and httpPostXML
' and give unsaved calendars negative keys, which updateFolder later turns into real sync folder
' rows.
Option Strict Off
Imports System.Data
Imports GALTEVIO.Framework.DataUtilities
Imports GALTEVIO.Framework.Functions
Imports nsoftware.IPWorksSSL
Imports com.TheSilentGroup.Fluorine
Imports System.Net
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Security.Cryptography
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters
Imports GALTEVIO.Modules.sales

Namespace sales
Public Class Folders
    Inherits Framework.RemoteObjectHandler

    ''' <summary>
    ''' OAuth client credentials shared by verifyGoogleFolder, which builds the consent URL, and by
    ''' getGoogleFoldersV3, which trades codes and refresh tokens for access tokens.
    ''' </summary>
    Const GOOGLE_CLIENT_ID As String = "YOUR_GOOGLE_CLIENT_ID"
    Const GOOGLE_CLIENT_SECRET As String = "YOUR_GOOGLE_CLIENT_SECRET"
    ''' <summary>
    ''' Google's out-of-band redirect URI. It is sent only with the authorization-code exchange in
    ''' getRefreshToken, because the refresh-token grant in getAccessToken takes no redirect_uri.
    ''' </summary>
    Const GOOGLE_REDIRECT_URI As String = "urn:ietf:wg:oauth:2.0:oob"

#Region " Class-level Declarations "

    ''' <summary>
    ''' Made once per instance in the constructor. httpPostXML installs its CheckValidationResult as
    ''' the process-wide ServicePointManager callback, so after the first post it governs
    ''' certificate checks for every HTTPS request in the app domain, not only this class's.
    ''' </summary>
    Private certPolicy As CertAllPolicy

#End Region

    ''' <summary>
    ''' Creates the certificate policy up front so httpPostXML can take the address of its method on
    ''' any call without a null check.
    ''' </summary>
    Sub New()
        certPolicy = New CertAllPolicy
    End Sub

#Region "Retrieval"

    ''' <summary>
    ''' Returns one folder with its security settings. sptCMFolderGet must return at least three
    ''' result sets in a fixed order, because each table name given to addTable is tied to a
    ''' position: 0 is the folder, 1 its security groups and 2 its users.
    ''' </summary>
    Public Function getFolder(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        d.RemoveParameters(False)
        ' A blank CMFolderKey is passed as 0 instead of failing, so the procedure decides what a
        ' request for key 0 returns.
        d.AddParameter("@CMFolderKey", u.OverrideBlank(parms("CMFolderKey"), 0, ""), 0, 0)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        Dim ds As DataSet = d.ExecuteDataset("sptCMFolderGet")

        addTable(ds.Tables(0), "tCMFolder", "")
        addTable(ds.Tables(1), "tSecurityGroup", "")
        addTable(ds.Tables(2), "tUser", "")

        setEndTime()

        Return response

    End Function

#End Region


#Region "Update"

    ''' <summary>
    ''' Saves one folder from parms("folder") in four stages: create a Google sync folder row if
    ''' needed, prepare credential fields, insert or update tCMFolder, then write security rows. The
    ''' resulting key is returned in data under CMFolderKey. Later stages read values written into
    ''' the folder object by earlier ones, so the order matters.
    ''' </summary>
    Public Function updateFolder(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim folderKey As Long
        Dim folder As ASObject = parms("folder")

        ' A negative GoogleSyncFolderKey marks a calendar that exists only in the list built by
        ' getGoogleFolders or getGoogleFoldersV3, which number unsaved rows -1, -2 and so on. Such
        ' a row needs a tSyncFolder record before the folder can point at it.
        If u.OverrideBlank(folder("GoogleSyncFolderKey"), 0, "") < 0 Then
            d.RemoveParameters(False)
            ' When the folder has no UserKey, the logged-in userKey owns the sync folder.
            d.AddParameter("@userKey", u.OverrideBlank(folder("UserKey"), userKey, ""), 0, 0)
            d.AddParameter("@companyKey", companyKey, 0, 0)
            d.AddParameter("@name", folder("GoogleSyncFolderName"), 0, 0)
            d.AddParameter("@entity", folder("Entity"), 0, 0)
            d.AddParameter("@folderID", folder("FolderID"), 0, 0)
            ' SyncApp 1 is the same value buildGoogleDataRow puts on each row it lists.
            d.AddParameter("@syncApp", 1, 0, 0)

            Dim ds As DataSet = d.ExecuteDataset("sptSyncFolderUpdate")

            ' The negative key is replaced by the procedure's return value only when no error was
            ' recorded. Otherwise the temporary negative key goes on into the insert below.
            If d.ErrorCount = 0 Then
                folder("GoogleSyncFolderKey") = d.ReturnValue
            End If
        End If

        ' A non-blank NewGooglePassword is encrypted into GooglePassword. A blank one leaves
        ' whatever GooglePassword the client sent.
        If u.OverrideBlank(folder("NewGooglePassword")) <> "" Then
            folder("GooglePassword") = u.Encrypt(folder("NewGooglePassword"), True, False, False)
        End If

        ' A new access code makes the stored refresh token obsolete. Clearing it means
        ' getGoogleFoldersV3 will exchange the code again instead of reusing the old token.
        If u.OverrideBlank(folder("NewGoogleAccessCode")) <> "" Then
            folder("GoogleAccessCode") = folder("NewGoogleAccessCode")
            folder("GoogleRefreshToken") = ""
        End If

        ' New folders (key 0) in the section named "public calendars", in any letter case, get
        ' BlockoutAttendees forced to 1. Existing folders keep the value the client sent.
        If u.OverrideBlank(folder("CMFolderKey"), 0, "") = 0 And u.OverrideBlank(folder("Section")).ToString.ToLower = "public calendars" Then
            folder("BlockoutAttendees") = 1
        End If

        ' Key 0 or blank means insert, and any other value means update.
        If u.OverrideBlank(folder("CMFolderKey"), 0, "") = 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@FolderName", folder("FolderName"), 0, 0)
            d.AddParameter("@ParentFolderKey", u.OverrideBlank(folder("ParentFolderKey"), 0, ""), 0, 0)
            d.AddParameter("@UserKey", u.OverrideBlank(folder("UserKey"), 0, ""), 0, 0)
            d.AddParameter("@CompanyKey", u.OverrideBlank(folder("CompanyKey"), companyKey, ""), 0, 0)
            d.AddParameter("@Entity", u.DBValue(folder("Entity")), 0, 0)
            d.AddParameter("@SyncFolderKey", u.DBValue(folder("SyncFolderKey"), 0), 0, 0)
            d.AddParameter("@SyncDirection", u.DBValue(folder("SyncDirection"), 0), 0, 0)
            d.AddParameter("@IncludeInSync", u.OverrideBlank(folder("IncludeInSync"), 0, ""), 0, 0)
            d.AddParameter("@LoggedUserKey", userKey, 0, 0)
            d.AddParameter("@BlockoutAttendees", u.OverrideBlank(folder("BlockoutAttendees"), 0, ""), 0, 0)
            d.AddParameter("@CalendarColor", u.OverrideBlank(folder("CalendarColor")), 0, 0)
            d.AddParameter("@GoogleUserID", u.DBValue(folder("GoogleUserID")), 0, 0)
            d.AddParameter("@GooglePassword", u.DBValue(folder("GooglePassword")), 0, 0)
            d.AddParameter("@GoogleSyncFolderKey", u.DBValue(folder("GoogleSyncFolderKey"), 0), 0, 0)
            d.AddParameter("@GoogleSyncDirection", u.DBValue(folder("GoogleSyncDirection"), 0), 0, 0)
            d.AddParameter("@GoogleAccessCode", u.OverrideBlank(folder("GoogleAccessCode")), 0, 0)
            d.AddParameter("@GoogleRefreshToken", u.OverrideBlank(folder("GoogleRefreshToken")), 0, 0)
            d.AddParameter("@GoogleCalDAVEnabled", u.OverrideBlank(folder("GoogleCalDAVEnabled"), 0, ""), 0, 0)
            ' @oIdentity is an output parameter, read after the insert to get the new CMFolderKey.
            d.AddIdentity("@oIdentity")

            d.ExecNonQuery("sptCMFolderInsert")

            ' The new key is kept for the security loops below and for the data entry. It is also
            ' passed to addIdentity.
            folderKey = d.GetIdentity("@oIdentity")
            addIdentity(d.GetIdentity("@oIdentity"))
        Else
            ' The update sends only the general folder fields. The Google fields, including
            ' GooglePassword, GoogleAccessCode, GoogleRefreshToken, GoogleSyncFolderKey and
            ' GoogleCalDAVEnabled, are passed only on the insert path above.
            d.RemoveParameters(False)
            d.AddParameter("@CMFolderKey", folder("CMFolderKey"), 0, 0)
            d.AddParameter("@FolderName", folder("FolderName"), 0, 0)
            d.AddParameter("@ParentFolderKey", u.OverrideBlank(folder("ParentFolderKey"), 0, ""), 0, 0)
            d.AddParameter("@UserKey", u.OverrideBlank(folder("UserKey"), 0, ""), 0, 0)
            d.AddParameter("@CompanyKey", u.OverrideBlank(folder("CompanyKey"), companyKey, ""), 0, 0)
            d.AddParameter("@Entity", u.DBValue(folder("Entity")), 0, 0)
            d.AddParameter("@SyncFolderKey", u.DBValue(folder("SyncFolderKey"), 0), 0, 0)
            d.AddParameter("@SyncDirection", u.DBValue(folder("SyncDirection"), 0), 0, 0)
            d.AddParameter("@IncludeInSync", u.OverrideBlank(folder("IncludeInSync"), 0, ""), 0, 0)
            d.AddParameter("@LoggedUserKey", userKey, 0, 0)
            d.AddParameter("@BlockoutAttendees", u.OverrideBlank(folder("BlockoutAttendees"), 0, ""), 0, 0)
            d.AddParameter("@CalendarColor", u.OverrideBlank(folder("CalendarColor")), 0, 0)
            d.ExecNonQuery("sptCMFolderUpdate")

            folderKey = folder("CMFolderKey")
        End If

        ' The client gets the folder key on both paths. For an insert it is the identity, and for
        ' an update it is the key it sent.
        data.Add("CMFolderKey", folderKey)

        ' Security rows are written when the folder has no owning user (UserKey blank or 0), or
        ' when the caller sets saveSecurity. A personal folder without that flag keeps its
        ' existing security.
        If u.OverrideBlank(folder("UserKey"), 0, "") = 0 Or u.OverrideBlank(parms("saveSecurity"), False, "") Then

            '-- Standard Security 
            Dim securityGroups As Array = parms("securityGroups")("updatedItems")
            Dim securityGroup As ASObject
            ' Each changed group in updatedItems becomes one sptCMFolderSecurityUpdate call tagged
            ' with Entity tSecurityGroup. An empty array writes nothing.
            For i As Integer = 0 To securityGroups.Length - 1
                securityGroup = securityGroups(i)
                d.RemoveParameters(False)
                d.AddParameter("@CMFolderKey", folderKey, 0, 0)
                d.AddParameter("@Entity", "tSecurityGroup", 0, 0)
                d.AddParameter("@EntityKey", securityGroup("SecurityGroupKey"), 0, 0)
                d.AddParameter("@CanView", u.OverrideBlank(securityGroup("CanView"), 0, ""), 0, 0)
                d.AddParameter("@CanAdd", u.OverrideBlank(securityGroup("CanAdd"), 0, ""), 0, 0)

                d.ExecNonQuery("sptCMFolderSecurityUpdate")
            Next

            '-- User Security
            Dim users As Array = parms("users")("updatedItems")
            Dim user As ASObject
            ' The same procedure is called for each changed user, tagged tUser, so group and user
            ' permissions share one table shape keyed by Entity and EntityKey.
            For i As Integer = 0 To users.Length - 1
                user = users(i)
                d.RemoveParameters(False)
                d.AddParameter("@CMFolderKey", folderKey, 0, 0)
                d.AddParameter("@Entity", "tUser", 0, 0)
                d.AddParameter("@EntityKey", user("UserKey"), 0, 0)
                d.AddParameter("@CanView", u.OverrideBlank(user("CanView"), 0, ""), 0, 0)
                d.AddParameter("@CanAdd", u.OverrideBlank(user("CanAdd"), 0, ""), 0, 0)

                d.ExecNonQuery("sptCMFolderSecurityUpdate")
            Next

        End If

        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Despite its name, this runs sptLeadGetHistory for one lead and user and returns its first
    ''' two result sets as tActivity and tCalendar. ViewOthers is passed through unchanged.
    ''' </summary>
    Public Function getSyncFolders(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        d.RemoveParameters(False)
        d.AddParameter("@LeadKey", parms("LeadKey"), 0, 0)
        d.AddParameter("@UserKey", parms("UserKey"), 0, 0)
        d.AddParameter("@ViewOthers", parms("ViewOthers"), 0, 0)
        Dim ds As DataSet = d.ExecuteDataset("sptLeadGetHistory")
        Dim activityValues As DataTable = ds.Tables(1)
        addTable(ds.Tables(0), "tActivity", "")
        addTable(ds.Tables(1), "tCalendar", "")

        setEndTime()

        Return response

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Sends the request to the delete helper for the folder's entity type. An Entity value not
    ''' listed here matches no case, so nothing is changed or deleted, and the response still comes
    ''' back normally.
    ''' </summary>
    Public Function deleteFolder(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Select Case parms("Entity")
            Case "tUserLead"
                deleteFolderUserLead()
            Case "tUser"
                deleteFolderContacts()
            Case "tCompany"
                deleteFolderCompanies()
            Case "tCalendar"
                deleteFolderCalendars()
            Case "tLead"
                deleteFolderOpportunities()
            Case "tActivity"
                deleteFolderActivities()
        End Select

        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Makes a folder the user's default contact folder and marks it IncludeInSync for that user.
    ''' Nothing happens unless CMFolderKey is above 0.
    ''' </summary>
    Public Function updateDefaultContactFolder(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        If u.OverrideBlank(parms("CMFolderKey"), 0, "") > 0 Then
            ' Both keys go through CLng before being joined into the SQL text, so only numeric
            ' text reaches the statement; a non-numeric value raises a conversion error. When
            ' parms has no userKey, the logged-in userKey is used.
            Dim sqlString As String = "UPDATE tUser SET DefaultContactCMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString & " WHERE UserKey = " & CLng(u.OverrideBlank(parms("userKey"), userKey, "")).ToString

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sqlString, True)

            d.RemoveParameters(False)
            d.AddParameter("@CMFolderKey", parms("CMFolderKey"), 0, 0)
            d.AddParameter("@UserKey", u.OverrideBlank(parms("userKey"), userKey, ""), 0, 0)
            d.AddParameter("@IncludeInSync", 1, 0, 0)
            d.ExecNonQuery("sptCMFolderIncludeInSyncUpdate")
        End If

        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Empties and deletes a contact folder. Rows are loaded first, then the editOtherContacts
    ''' right is checked, then DeleteAction chooses between moving every contact (0) and deleting
    ''' them one by one (1), and finally the folder is deleted. Any error exits before
    ''' sptCMFolderDelete, so the folder survives a refused request.
    ''' </summary>
    Private Sub deleteFolderContacts()
        'get all contacts within the folder
        Dim contacts As DataView = d.ExecuteDataView(CommandType.Text, "Select UserKey, OwnerKey  from tUser (nolock) Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString)

        'check if contacts can be moved
        d.RemoveParameters(False)
        Dim moveFolder As String
        Dim contact As DataRowView
        ' moveFolder is SQL text, not a number. MoveToFolderKey 0 or blank gives the literal NULL,
        ' which leaves contacts with no folder, while 42 gives "42", so the statement reads "Set
        ' CMFolderKey = 42".
        If u.OverrideBlank(parms("MoveToFolderKey"), 0, "") = 0 Then
            moveFolder = "NULL"
        Else
            moveFolder = CLng(u.OverrideBlank(parms("MoveToFolderKey"), 0, "")).ToString
        End If

        'have canEdit others right
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@RightID", "editOtherContacts", 0, 0)
        d.ExecNonQuery("sptUserGetRight")
        ' The right is read from the procedure's return value.
        Dim canEditOtherContacts As Boolean = u.DBBool(d.ReturnValue)
        If Not canEditOtherContacts Then
            ' Without the right, the filter keeps only contacts owned by someone else. With
            ' userKey 7 and owners 7, 7 and 9, one row remains, so the whole request stops before
            ' any change. The filter is cleared afterwards so the delete loop sees every row
            ' again.
            contacts.RowFilter = "OwnerKey <> " & userKey
            If contacts.Count > 0 Then
                appendError("The folder could not be deleted because it contains contacts that you do not own and you do not have the right to modify contacts you do not own.", "row", "", "")
                Exit Sub
            End If
            contacts.RowFilter = ""
        End If

        ' DeleteAction 0 moves all contacts in one statement. A value other than 0 or 1 skips both
        ' branches and goes straight to deleting the folder.
        If parms("DeleteAction") = 0 Then

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "Update tUser Set CMFolderKey = " & moveFolder & " Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString, True)


        End If

        If parms("DeleteAction") = 1 Then

            'check deletes permissions
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@RightID", "deleteContacts", 0, 0)
            d.ExecNonQuery("sptUserGetRight")
            Dim canDeleteContacts As Boolean = u.DBBool(d.ReturnValue)
            ' Stops before the folder delete, so the folder and its contacts stay as they were.
            If canDeleteContacts = False Then
                appendError("You do not have the right to delete contacts", "row", "", "")
                Exit Sub
            End If

            Dim c As New Contact
            Dim f As New GALTEVIO.Framework.Functions

            ' The rights are read again through GetUserRight and handed to the Contact instance,
            ' which uses them for each deleteContactsByKey call.
            c.canDeleteContacts = f.GetUserRight(userKey, "deleteContacts")
            c.canEditOtherContacts = f.GetUserRight(userKey, "editOtherContacts")

            For Each contact In contacts

                ' When deleteContactsByKey returns False, that one contact is moved to moveFolder
                ' instead. No row keeps a key to the folder that is about to be deleted.
                If Not c.deleteContactsByKey(contact("UserKey"), userKey, companyKey, "UI") Then
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, "Update tUser Set CMFolderKey = " & moveFolder & " Where UserKey = " & contact("UserKey"), True)
                End If

            Next
        End If

        ' Reached after either action and also for any other DeleteAction value. It is the only
        ' place the folder row itself is removed.
        d.RemoveParameters(False)
        d.AddParameter("@CMFolderKey", parms("CMFolderKey"), 0, 0)
        d.ExecNonQuery("sptCMFolderDelete")



    End Sub

    ''' <summary>
    ''' Mirrors deleteFolderContacts for tCompany. Ownership is judged by ContactOwnerKey, and the
    ''' two rights already read here are passed straight to the Company instance instead of being
    ''' read a second time.
    ''' </summary>
    Private Sub deleteFolderCompanies()

        'get all companies within the folder
        Dim companies As DataView = d.ExecuteDataView(CommandType.Text, "Select CompanyKey, ContactOwnerKey from tCompany (nolock) Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString)

        'check if companies can be moved
        d.RemoveParameters(False)
        Dim moveFolder As String
        Dim company As DataRowView
        ' As with contacts, 0 yields the SQL literal NULL and any other key its numeric text.
        If u.OverrideBlank(parms("MoveToFolderKey"), 0, "") = 0 Then
            moveFolder = "NULL"
        Else
            moveFolder = CLng(u.OverrideBlank(parms("MoveToFolderKey"), 0, "")).ToString
        End If

        'have canEdit others right
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@RightID", "editOtherCompanies", 0, 0)
        d.ExecNonQuery("sptUserGetRight")
        Dim canEditOtherCompanies As Boolean = u.DBBool(d.ReturnValue)
        If Not canEditOtherCompanies Then
            ' Any company owned by another user blocks the request when editOtherCompanies is
            ' missing. The filter is cleared afterwards so the delete loop covers every company.
            companies.RowFilter = "ContactOwnerKey <> " & userKey
            If companies.Count > 0 Then
                appendError("The folder could not be deleted because it contains companies that you do not own and you do not have the right to modify companies you do not own.", "row", "", "")
                Exit Sub
            End If
            companies.RowFilter = ""
        End If

        If parms("DeleteAction") = 0 Then

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "Update tCompany Set CMFolderKey = " & moveFolder & " Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString, True)

        End If

        If parms("DeleteAction") = 1 Then

            'check deletes permissions
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@RightID", "deleteCompanies", 0, 0)
            d.ExecNonQuery("sptUserGetRight")
            Dim canDeleteCompanies As Boolean = u.DBBool(d.ReturnValue)
            ' Missing deleteCompanies stops the request before anything is deleted.
            If canDeleteCompanies = False Then
                appendError("You do not have the right to delete companies", "row", "", "")
                Exit Sub
            End If

            Dim c As New Company
            c.canDeleteCompanies = canDeleteCompanies
            c.canEditOtherCompanies = canEditOtherCompanies

            For Each company In companies

                ' A company that deleteCompanyByKey will not delete is moved to moveFolder so it
                ' doesn't point at the removed folder.
                If Not c.deleteCompanyByKey(company("CompanyKey"), userKey, companyKey) Then
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, "Update tCompany Set CMFolderKey = " & moveFolder & " Where CompanyKey = " & company("CompanyKey"), True)
                End If

            Next

        End If

        ' Removes the folder once its companies are moved or deleted.
        d.RemoveParameters(False)
        d.AddParameter("@CMFolderKey", parms("CMFolderKey"), 0, 0)
        d.ExecNonQuery("sptCMFolderDelete")

    End Sub

    ''' <summary>
    ''' Empties and deletes a calendar folder. With DeleteAction 0 it moves both tCalendar and
    ''' tCalendarAttendee rows to another folder. Otherwise it deletes calendars, treating public
    ''' folders (every calendar in the folder) differently from personal ones (attendee rows, where
    ''' only organizer rows delete the calendar). Unlike the other helpers, choosing move with no
    ''' target exits without deleting the folder.
    ''' </summary>
    Sub deleteFolderCalendars()

        Dim sqlString As String = ""
        Dim folderKey As Long = u.OverrideBlank(parms("CMFolderKey"), 0, "")
        Dim isPublic As Boolean = u.OverrideBlank(parms("isPublic"), False, "")
        ' calManager is created only when sendNotifications is true, and every use of it below
        ' sits under the same flag.
        Dim sendNotifications As Boolean = u.OverrideBlank(parms("sendNotifications"), False, "")
        Dim calendarKey As Long

        Dim calManager As CalendarManager
        If sendNotifications Then
            calManager = New CalendarManager
        End If

        If u.OverrideBlank(parms("DeleteAction"), 0, "") = 0 Then

            'Make sure they want to move to a folder
            If u.OverrideBlank(parms("MoveToFolderKey"), 0, "") = 0 Then Exit Sub

            'tCalendar
            sqlString = "UPDATE tCalendar"
            ' The target key goes through CLng and folderKey is already a Long, so the joined
            ' statement contains only numbers.
            sqlString += " SET CMFolderKey = " & CLng(u.OverrideBlank(parms("MoveToFolderKey"), 0, "")).ToString
            sqlString += " WHERE CMFolderKey = " & folderKey
            d.ExecNonQuery(CommandType.Text, sqlString, True)

            'tCalendarAttendee
            sqlString = "UPDATE tCalendarAttendee"
            sqlString += " SET CMFolderKey = " & CLng(u.OverrideBlank(parms("MoveToFolderKey"), 0, "")).ToString
            sqlString += " WHERE CMFolderKey = " & folderKey
            ' Attendee rows carry their own CMFolderKey, so they are moved separately. Otherwise
            ' they would keep pointing at the deleted folder.
            d.ExecNonQuery(CommandType.Text, sqlString, True)

        Else

            'Delete Public Calendars
            If isPublic Then

                ' Public folder: every calendar stored in the folder is deleted, whoever organized
                ' it.
                Dim dvCalendars As DataView = d.ExecuteDataView(CommandType.Text, "SELECT CalendarKey FROM tCalendar (nolock) WHERE CMFolderKey = " & folderKey)

                If d.Populated Then
                    For Each dr As DataRowView In dvCalendars
                        ' A null CalendarKey becomes 0 and is skipped by the next test.
                        calendarKey = u.OverrideNull(dr.Item("CalendarKey"), 0)
                        If calendarKey > 0 Then

                            'Send Notifications
                            If sendNotifications Then
                                ' Notifications go out before sptCalendarDelete removes the
                                ' calendar.
                                calManager.sendNotificationsByCalendarKey(calendarKey)
                            End If

                            d.RemoveParameters(False)
                            d.AddParameter("@CalendarKey", calendarKey, 0, 0)
                            d.AddParameter("@UserKey", userKey, 0, 0)
                            d.AddParameter("@Application", "FolderDelete-Public", 0, 0)
                            d.ExecNonQuery("sptCalendarDelete")
                            If d.ErrorCount = 0 Then
                                ' A return value of -1 adds a user-facing error, and other
                                ' negative values are passed over silently. Only a non-negative
                                ' result goes on to delete the calendar's attachments.
                                If d.ReturnValue < 0 Then
                                    If d.ReturnValue = -1 Then
                                        appendError("This value could not be deleted", "row", "", "")
                                    End If
                                Else
                                    Dim f As New GALTEVIO.Framework.Functions
                                    f.DeleteAttachments("Calendar", calendarKey, companyKey, userKey)
                                End If
                            End If
                        End If
                    Next
                End If
            Else
                ' Personal folder: the user's attendee rows in this folder are walked instead of
                ' the calendars themselves.
                Dim dvCalendars As DataView = d.ExecuteDataView(CommandType.Text, "SELECT * FROM tCalendarAttendee (nolock) WHERE CMFolderKey = " & folderKey)

                If d.Populated Then
                    For Each dr As DataRowView In dvCalendars
                        calendarKey = u.OverrideNull(dr.Item("CalendarKey"), 0)
                        If calendarKey > 0 Then
                            ' Only the organizer's row deletes the whole calendar with the same -1
                            ' handling as above. Any other attendee row just removes that
                            ' attendee's link to the calendar in this folder.
                            If u.OverrideNull(dr.Item("Entity")) = "Organizer" Then
                                'Send Notifications
                                If sendNotifications Then
                                    calManager.sendNotificationsByCalendarKey(calendarKey)
                                End If

                                d.RemoveParameters(False)
                                d.AddParameter("@CalendarKey", calendarKey, 0, 0)
                                d.AddParameter("@UserKey", userKey, 0, 0)
                                d.AddParameter("@Application", "FolderDelete-Personal", 0, 0)
                                d.ExecNonQuery("sptCalendarDelete")
                                If d.ErrorCount = 0 Then
                                    If d.ReturnValue < 0 Then
                                        If d.ReturnValue = -1 Then
                                            appendError("This value could not be deleted", "row", "", "")
                                        End If
                                    Else
                                        Dim f As New GALTEVIO.Framework.Functions
                                        f.DeleteAttachments("Calendar", calendarKey, companyKey, userKey)
                                    End If
                                End If
                            Else
                                ' Both keys are numeric values, and the CMFolderKey condition
                                ' limits the delete to this folder's link.
                                sqlString = "DELETE tCalendarAttendee WHERE CalendarKey = " & calendarKey & " AND CMFolderKey = " & folderKey
                                d.ExecNonQuery(CommandType.Text, sqlString, True)
                            End If
                        End If
                    Next
                End If

                'Personal Calendars 
                If u.OverrideBlank(parms("isUserDefaultFolder"), False, "") Then
                    ' When the deleted folder was the user's default, DefaultCMFolderKey is set to
                    ' the lowest CMFolderKey among the user's tCMFolder rows.
                    sqlString = "UPDATE tUser"
                    sqlString += " SET DefaultCMFolderKey = (SELECT MIN(CMFolderKey) FROM tCMFolder (nolock) WHERE UserKey = " & userKey & ")"
                    sqlString += " WHERE UserKey = " & userKey
                    d.ExecNonQuery(CommandType.Text, sqlString, True)
                End If

            End If
        End If

        'Delete the folder
        d.RemoveParameters(False)
        d.AddParameter("@CMFolderKey", folderKey, 0, 0)
        ' Reached after a move to a real target or after any delete action.
        d.ExecNonQuery("sptCMFolderDelete")

    End Sub

    ''' <summary>
    ''' Same pattern as deleteFolderContacts for tUserLead. It checks editOtherLeads against
    ''' OwnerKey, then moves everything (0) or deletes each row with a move fallback (1), then
    ''' deletes the folder.
    ''' </summary>
    Private Sub deleteFolderUserLead()

        'get all user leads within the folder
        Dim userLeads As DataView = d.ExecuteDataView(CommandType.Text, "Select UserLeadKey, OwnerKey  from tUserLead (nolock) Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString)

        'check if user leads can be moved
        d.RemoveParameters(False)
        Dim moveFolder As String
        Dim userLead As DataRowView
        ' 0 or blank produces the SQL literal NULL. Otherwise the numeric key is used as text.
        If u.OverrideBlank(parms("MoveToFolderKey"), 0, "") = 0 Then
            moveFolder = "NULL"
        Else
            moveFolder = CLng(u.OverrideBlank(parms("MoveToFolderKey"), 0, "")).ToString
        End If

        'get canEditOtherLead right
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@RightID", "editOtherLeads", 0, 0)
        d.ExecNonQuery("sptUserGetRight")
        Dim canEditOtherLeads As Boolean = u.DBBool(d.ReturnValue)
        If Not canEditOtherLeads Then
            ' Any user lead owned by someone else blocks the request when editOtherLeads is
            ' missing. The filter is cleared afterwards so the later loop sees every row.
            userLeads.RowFilter = "OwnerKey <> " & userKey
            If userLeads.Count > 0 Then
                appendError("The folder could not be deleted because it contains contacts that you do not own and you do not have the right to modify contacts you do not own.", "row", "", "")
                Exit Sub
            End If
            userLeads.RowFilter = ""
        End If

        'if moving user leads to a new folder
        If parms("DeleteAction") = 0 Then
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "Update tUserLead Set CMFolderKey = " & moveFolder & " Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString, True)
        End If

        ' Deleting needs deleteLeads, checked through sptUserGetRight before anything is removed.
        If parms("DeleteAction") = 1 Then 'delete user leads

            'check deletes permissions
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@RightID", "deleteLeads", 0, 0)
            d.ExecNonQuery("sptUserGetRight")
            Dim canDeleteLeads As Boolean = u.DBBool(d.ReturnValue)
            If canDeleteLeads = False Then
                appendError("You do not have the right to delete contacts", "row", "", "")
                Exit Sub
            End If

            Dim l As New Lead
            Dim f As New GALTEVIO.Framework.Functions

            ' The Lead instance gets the rights read again through GetUserRight.
            l.canDeleteLeads = f.GetUserRight(userKey, "deleteLeads")
            l.canEditOthersLeads = f.GetUserRight(userKey, "editOtherLeads")

            For Each userLead In userLeads

                ' A lead that deleteByKey does not remove is moved to moveFolder instead.
                If Not l.deleteByKey(userLead("UserLeadKey"), userKey, companyKey) Then
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, "Update tUserLead Set CMFolderKey = " & moveFolder & " Where UserLeadKey = " & userLead("UserLeadKey"), True)
                End If

            Next

        End If

        d.RemoveParameters(False)
        d.AddParameter("@CMFolderKey", parms("CMFolderKey"), 0, 0)
        d.ExecNonQuery("sptCMFolderDelete")

    End Sub

    ''' <summary>
    ''' Same pattern for opportunities stored in tLead, with ownership taken from AccountManagerKey.
    ''' Both rights here come from GetUserRight rather than sptUserGetRight.
    ''' </summary>
    Private Sub deleteFolderOpportunities()

        Dim opportunities As DataView
        Dim opportunity As DataRowView
        Dim folderMover As String

        'get all opportunities within the folder
        opportunities = d.ExecuteDataView(CommandType.Text, "Select LeadKey, AccountManagerKey  from tLead (nolock) Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString)

        'check if opportunities can be moved
        Dim f As New GALTEVIO.Framework.Functions
        d.RemoveParameters(False)

        ' folderMover plays the same role as moveFolder in the other helpers: NULL for no target,
        ' otherwise the numeric key as text.
        If u.OverrideBlank(parms("MoveToFolderKey"), 0, "") = 0 Then
            folderMover = "NULL"
        Else
            folderMover = CLng(u.OverrideBlank(parms("MoveToFolderKey"), 0, "")).ToString
        End If

        Dim canEditOtherOpportunities As Boolean = f.GetUserRight(userKey, "editOtherOpp")
        If Not canEditOtherOpportunities Then
            ' Any opportunity managed by someone else blocks the request without the editOtherOpp
            ' right.
            opportunities.RowFilter = "AccountManagerKey <> " & userKey
            If opportunities.Count > 0 Then
                appendError("The folder could not be deleted because it contains opportunities that you do not own and you do not have the right to modify opportunities you do not own.", "row", "", "")
                Exit Sub
            End If
            opportunities.RowFilter = ""
        End If

        If parms("DeleteAction") = 0 Then
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "Update tLead Set CMFolderKey = " & folderMover & " Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString, True)
        End If

        ' Deleting needs the deleteOpp right. Both rights are then handed to the Opportunity
        ' instance.
        If parms("DeleteAction") = 1 Then

            'check deletes permissions
            Dim canDeleteOpportunities As Boolean = f.GetUserRight(userKey, "deleteOpp")
            If canDeleteOpportunities = False Then
                appendError("You do not have the right to delete opportunities", "row", "", "")
                Exit Sub
            End If

            Dim o As New Opportunity
            o.canDeleteOpportunities = canDeleteOpportunities
            o.canEditOtherOpportunities = canEditOtherOpportunities

            For Each opportunity In opportunities

                ' An opportunity that deleteOpportunityByKey does not remove is moved to
                ' folderMover.
                If Not o.deleteOpportunityByKey(opportunity("LeadKey"), userKey, companyKey) Then
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, "Update tLead Set CMFolderKey = " & folderMover & " Where LeadKey = " & opportunity("LeadKey"), True)
                End If

            Next

        End If

        d.RemoveParameters(False)
        d.AddParameter("@CMFolderKey", parms("CMFolderKey"), 0, 0)
        d.ExecNonQuery("sptCMFolderDelete")

    End Sub

    ''' <summary>
    ''' Same pattern for tActivity, with ownership taken from OriginatorUserKey and rights from
    ''' GetUserRight.
    ''' </summary>
    Private Sub deleteFolderActivities()

        'get all Activities within the folder
        Dim activities As DataView = d.ExecuteDataView(CommandType.Text, "Select ActivityKey, OriginatorUserKey from tActivity (nolock) Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString)

        'check if activities can be moved
        Dim f As New GALTEVIO.Framework.Functions
        d.RemoveParameters(False)

        Dim moveFolder As String
        Dim activity As DataRowView
        If u.OverrideBlank(parms("MoveToFolderKey"), 0, "") = 0 Then
            moveFolder = "NULL"
        Else
            moveFolder = CLng(u.OverrideBlank(parms("MoveToFolderKey"), 0, "")).ToString
        End If

        Dim canEditOtherActivities As Boolean = f.GetUserRight(userKey, "editOtherActivities")
        If Not canEditOtherActivities Then
            ' Any activity from another originator blocks the request without editOtherActivities.
            ' The filter is cleared again before the delete loop.
            activities.RowFilter = "OriginatorUserKey <> " & userKey
            If activities.Count > 0 Then
                appendError("The folder could not be deleted because it contains activities that you do not own and you do not have the right to modify activities you do not own.", "row", "", "")
                Exit Sub
            End If
            activities.RowFilter = ""
        End If

        If parms("DeleteAction") = 0 Then
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "Update tActivity Set CMFolderKey = " & moveFolder & " Where CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString, True)
        End If

        If parms("DeleteAction") = 1 Then

            'check deletes permissions
            Dim canDeleteActivities As Boolean = f.GetUserRight(userKey, "deleteActivities")
            If canDeleteActivities = False Then
                appendError("You do not have the right to delete activities", "row", "", "")
                Exit Sub
            End If

            Dim a As New Activity
            a.canDeleteActivities = canDeleteActivities
            a.canEditOtherActivities = canEditOtherActivities

            For Each activity In activities

                ' An activity that deleteActivityByKey does not remove is moved to moveFolder.
                If Not a.deleteActivityByKey(activity("ActivityKey"), userKey, companyKey) Then
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, "Update tActivity Set CMFolderKey = " & moveFolder & " Where ActivityKey = " & activity("ActivityKey"), True)
                End If

            Next

        End If

        ' Removes the folder after its activities are handled.
        d.RemoveParameters(False)
        d.AddParameter("@CMFolderKey", parms("CMFolderKey"), 0, 0)
        d.ExecNonQuery("sptCMFolderDelete")

    End Sub

#End Region

#Region "Google Folders"


    ''' <summary>
    ''' Lists Google calendars with the older ClientLogin flow. It posts the account credentials,
    ''' cuts the token out of the reply, fetches the owned-calendars feed through getCalendars,
    ''' flattens its XML, and merges each entry into a table with the stored sync folder. Any
    ''' exception becomes one error entry, and response is returned either way.
    ''' </summary>
    Public Function getGoogleFolders(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim sPostData As String
        Dim sGoogleUserID As String = parms("GoogleUserID")
        Dim sEntity As String = parms("Entity")
        Dim sSection As String = parms("Section")
        Dim sSyncFolderKey As String = parms("SyncFolderKey")
        Dim sPassword As String
        Dim dt As DataTable
        Dim result As String

        Dim xmlSource As XmlDocument
        Dim folderCounter As Integer

        ' A blank NewGooglePassword means the stored GooglePassword is decrypted and used.
        ' Otherwise the newly typed password is used as it is.
        If parms("NewGooglePassword") = "" Then
            sPassword = u.Decrypt(parms("GooglePassword"), True, False)
        Else
            sPassword = parms("NewGooglePassword")
        End If

        Try

            ' The password is URL-encoded before joining the form body. service=cl requests the
            ' calendar service.
            sPostData = "accountType=HOSTED_OR_GOOGLE&Email=" & sGoogleUserID & "&Passwd=" & HttpUtility.UrlEncode(sPassword) & "&source=Evrebex-syncApp-1&service=cl"
            result = u.MS_HTTPPost("www.google.com", sPostData, "/accounts/ClientLogin", 443, True)

            ' httpPostXML returns an empty string on any failure after recording its own error.
            ' This throw then adds a second, credential-specific error through the catch below.
            If result = "" Then
                Throw New Exception("Evrebex can't log into Google with the current credentials. Please verify your credentials")
            End If

            ' The token follows "Auth=", four letters plus the equals sign. If "Auth" starts at
            ' index 20, the substring begins at 25 and takes the rest of the reply, Length - 25
            ' characters.
            result = getCalendars(result.Substring(result.IndexOf("Auth") + 5, result.Length - (result.IndexOf("Auth") + 5)))

            ' Removing the namespace declarations and the openSearch, gCal and gd prefixes leaves
            ' unqualified element names, so the plain XPath "feed/entry" below matches without a
            ' namespace manager.
            result = result.Replace("xmlns='http://www.w3.org/2005/Atom'", "")
            result = result.Replace("xmlns:openSearch='http://a9.com/-/spec/opensearchrss/1.0/'", "")
            result = result.Replace("xmlns:gCal='http://schemas.google.com/gCal/2005'", "")
            result = result.Replace("xmlns:gd='http://schemas.google.com/g/2005'", "")

            result = result.Replace("openSearch:", "")
            result = result.Replace("gCal:", "")
            result = result.Replace("gd:", "")

            xmlSource = New XmlDocument()
            xmlSource.LoadXml(result)

            ' Temporary keys count down from -1, one per added row. updateFolder treats any
            ' negative GoogleSyncFolderKey as a calendar that still needs a sync folder record.
            folderCounter = -1 'this value must match value in sptSyncFolderInsert

            ' The query returns the stored sync folder, or no rows when the key is blank or 0.
            ' Either way it gives the table the tSyncFolder columns plus the aliased
            ' GoogleSyncFolderKey and GoogleDisplayKey that buildGoogleDataRow fills.
            dt = d.ExecuteDataTable(CommandType.Text, " SELECT *, GoogleSyncFolderKey = SyncFolderKey, GoogleDisplayKey = NULL FROM tSyncFolder (NOLOCK) WHERE SyncFolderKey = " & CLng(u.OverrideBlank(sSyncFolderKey, 0, "")).ToString)

            For Each xEL As XmlElement In xmlSource.SelectNodes("feed/entry")

                ' When a sync folder is already stored, the calendar whose content src equals its
                ' FolderID is skipped so it isn't listed twice. Only row 0, the stored row, is
                ' compared, because added rows are appended after it.
                If dt.Rows.Count > 0 Then
                    If dt.Rows(0)("FolderID") <> xEL.SelectSingleNode("content/@src").InnerText Then
                        dt.Rows.Add(buildGoogleDataRow(dt, folderCounter, xEL.SelectSingleNode("title").InnerText, xEL.SelectSingleNode("content/@src").InnerText))
                        folderCounter -= 1
                    End If
                Else
                    dt.Rows.Add(buildGoogleDataRow(dt, folderCounter, xEL.SelectSingleNode("title").InnerText, xEL.SelectSingleNode("content/@src").InnerText))
                    folderCounter -= 1
                End If

            Next
            ' The client gets the stored row first, then each other calendar with a temporary
            ' negative key.
            addTable(dt, "tCMFolder", "")

        Catch objError As Exception

            appendError(objError.Message, "row", "", "")

        End Try


        Return response

    End Function

    ''' <summary>
    ''' Builds, but does not add, a row with dt's schema. The same negative counter goes into both
    ''' SyncFolderKey and GoogleSyncFolderKey, and every row gets Entity tCalendar, SyncApp 1 and
    ''' the current user and company keys.
    ''' </summary>
    Private Function buildGoogleDataRow(ByRef dt As DataTable, ByVal folderCounter As Integer, ByVal folderName As String, ByVal folderID As String) As DataRow

        Dim dr As DataRow = dt.NewRow()
        dr("SyncFolderKey") = folderCounter
        dr("GoogleSyncFolderKey") = folderCounter
        dr("SyncFolderName") = folderName
        dr("FolderID") = folderID
        dr("UserKey") = userKey
        dr("CompanyKey") = companyKey
        dr("Entity") = "tCalendar"
        dr("SyncApp") = 1

        Return dr

    End Function

    ''' <summary>
    ''' Fetches the owned-calendars Atom feed with a GoogleLogin authorization header and returns
    ''' the body as text. Automatic redirects are off, so one "Moved Temporarily" reply is followed
    ''' by hand to its Location header with the same headers re-sent; a second redirect is not
    ''' followed.
    ''' </summary>
    Private Function getCalendars(ByVal key As String) As String

        Dim getRequest As HttpWebRequest
        Dim getStream As IO.Stream
        Dim getStreamReader As IO.StreamReader
        Dim responseValue As String
        Dim nvc As New Specialized.NameValueCollection()
        Dim utf8 As New System.Text.UTF8Encoding
        Dim ojHeaderCollection As New WebHeaderCollection
        ojHeaderCollection.Add("Authorization", "GoogleLogin auth=" & key)

        getRequest = HttpWebRequest.Create("https://www.google.com/calendar/feeds/default/owncalendars/full")
        getRequest.Method = "GET"
        getRequest.Headers = ojHeaderCollection
        getRequest.AllowAutoRedirect = False
        ' 180000 ms is a three-minute timeout, the same value httpPostXML uses.
        getRequest.Timeout = 180000
        Dim oHTTP As System.Net.HttpWebResponse = CType(getRequest.GetResponse(), System.Net.HttpWebResponse)
        Try
            getStream = oHTTP.GetResponseStream()
            getStreamReader = New IO.StreamReader(getStream, System.Text.Encoding.UTF8)
            responseValue = getStreamReader.ReadToEnd()

            If oHTTP.StatusDescription.Contains("Moved Temporarily") Then

                getRequest = HttpWebRequest.Create(oHTTP.Headers.Item("Location"))
                getRequest.Method = "GET"
                getRequest.Headers = ojHeaderCollection
                getRequest.AllowAutoRedirect = False
                getRequest.Timeout = 180000
                ' The first reader is closed before the redirect reply replaces it, so only the
                ' second one is left for the Finally block.
                getStreamReader.Close()
                getStream = getRequest.GetResponse().GetResponseStream()
                getStreamReader = New IO.StreamReader(getStream, System.Text.Encoding.UTF8)
                responseValue = getStreamReader.ReadToEnd()

            End If
        Finally
            ' Runs whether or not the read or the redirect throws, so the first response is always
            ' closed.
            If getStreamReader IsNot Nothing Then getStreamReader.Close()
            oHTTP.Close()
        End Try

        getRequest = Nothing
        getStream = Nothing
        getStreamReader = Nothing

        getCalendars = responseValue

    End Function

    ''' <summary>
    ''' Builds a Google OAuth consent URL for one folder and returns it with an encrypted state
    ''' value. The return page is services/GoogleCalDAV.aspx under the PublicSiteAddress app
    ''' setting, and the scope is Google Calendar.
    ''' </summary>
    Public Function verifyGoogleFolder(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim oAuth As New nsoftware.IPWorksSSL.Oauth()
        With oAuth
            .RuntimeLicense = "YOUR_IPWORKS_RUNTIME_LICENSE"
            .ClientProfile = OauthClientProfiles.cpWebServer

            .ClientId = GOOGLE_CLIENT_ID
            .ClientSecret = GOOGLE_CLIENT_SECRET
            .ServerAuthURL = "https://accounts.google.com/o/oauth2/auth"
            .ServerTokenURL = "accounts.google.com/o/oauth2/token"

            .ReturnURL = String.Concat(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/"), "services/GoogleCalDAV.aspx")

            .AuthorizationScope = "https://www.googleapis.com/auth/calendar"
            ' The state joins user, company and folder keys with "|" before encryption. User 12,
            ' company 3 and folder 45 give "12|3|45", and a blank folder key leaves an empty last
            ' field.
            response("authState") = "state=" & u.Encrypt(userKey & "|" & companyKey & "|" & u.OverrideBlank(parms("folder")("CMFolderKey")), True, False, False)
            response("authURL") = .GetAuthorizationURL()
        End With

        Return setResponse()

    End Function

    ''' <summary>
    ''' Runs a Google sync for one folder's GoogleSyncFolderKey and then reports the GoogleLastSync
    ''' value stored in tSyncFolder for it. Any exception from the engine, the key conversion or the
    ''' query becomes one error entry, and response is returned either way.
    ''' </summary>
    Public Function syncNow(ByVal request As ASObject) As ASObject

        Dim folder As ASObject
        Dim sGoogleRefreshToken As String
        Dim sEntity As String
        Dim sSyncFolderKey As String
        Dim dr As DataRow

        If Not initRequest(request, True, False) Then
            Return response
        End If

        folder = parms("folder")
        sGoogleRefreshToken = parms("GoogleRefreshToken")
        sEntity = parms("Entity")
        sSyncFolderKey = parms("SyncFolderKey")

        Dim syncReturn As New com.TheSilentGroup.Fluorine.ASObject

        Try
            Dim sync As New GALTEVIO.Framework.Sync.GoogleSyncEngine(u.GetAppSetting("PublicSiteAddress"), folder("GoogleSyncFolderKey"), "", 1)
            sync.synchronize("", Nothing, 1)

            d.RemoveParameters(False)
            ' CLng turns the key into numeric text for the statement, and a non-numeric key throws
            ' into the catch.
            dr = d.ExecuteDataRow(CommandType.Text, "SELECT GoogleLastSync FROM tSyncFolder (NOLOCK) WHERE SyncFolderKey = " & CLng(folder("GoogleSyncFolderKey")).ToString)
            response("GoogleLastSync") = dr("GoogleLastSync")

        Catch objError As Exception

            appendError(objError.Message, "row", "", "")

        End Try

        Return response

    End Function

    ''' <summary>
    ''' Lists Google calendars (Entity tCalendar) or contact groups (Entity tUser) using OAuth2. It
    ''' gets an access token from a stored refresh token or by exchanging an access code, calls the
    ''' matching Google endpoint, and merges the results with the stored sync folder using the same
    ''' negative-key scheme as getGoogleFolders.
    ''' </summary>
    Public Function getGoogleFoldersV3(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim sGoogleRefreshToken As String = parms("GoogleRefreshToken")
        Dim sEntity As String = parms("Entity")
        Dim sSyncFolderKey As String = parms("SyncFolderKey")
        Dim result As String
        Dim dt As DataTable
        Dim folderCounter As Integer
        Dim oAuth2ProfileData As New com.TheSilentGroup.Fluorine.ASObject
        Dim oJson As Object
        Dim sQuery As String
        Dim sAuthCodeResult As String
        Dim sAuthCode As String

        ' A newly entered code overrides the stored one and clears the refresh token, which forces
        ' the code exchange below.
        If parms("NewGoogleAccessCode") = "" Then
            sAuthCode = parms("GoogleAccessCode")
        Else
            sAuthCode = parms("NewGoogleAccessCode")
            sGoogleRefreshToken = ""
        End If

        Try

            ' An empty refresh token means the code must be exchanged. The new refresh token is
            ' sent back to the client and saved on the folder so later calls can take the refresh
            ' path.
            If sGoogleRefreshToken.Length = 0 Then
                oAuth2ProfileData = getRefreshToken(sAuthCode, GOOGLE_CLIENT_ID, GOOGLE_CLIENT_SECRET, GOOGLE_REDIRECT_URI)

                If oAuth2ProfileData Is Nothing Then
                    Return response
                End If

                response("refresh_token") = oAuth2ProfileData("refresh_token")
                d.RemoveParameters(False)
                ' Single quotes are doubled for the SQL literal, so ab'c is written as 'ab''c'.
                ' Adding & "" turns a missing refresh_token into an empty string rather than
                ' Nothing.
                d.ExecNonQuery(CommandType.Text, "UPDATE tCMFolder SET GoogleRefreshToken = '" & Replace(oAuth2ProfileData("refresh_token") & "", "'", "''") & "' WHERE CMFolderKey = " & CLng(u.OverrideBlank(parms("CMFolderKey"), 0, "")).ToString, True)

            Else
                ' With a stored refresh token, only a fresh access token is requested, and nothing
                ' is saved.
                oAuth2ProfileData = getAccessToken(GOOGLE_CLIENT_ID, GOOGLE_CLIENT_SECRET, sGoogleRefreshToken)


                If oAuth2ProfileData Is Nothing Then
                    Return response
                End If

            End If

            sQuery = "key=" & oAuth2ProfileData("access_token")
            ' The access token is sent as a bearer header on both requests below.
            Dim sHeaders As String = "Authorization: Bearer " & oAuth2ProfileData("access_token")

            Select Case sEntity

                Case "tCalendar"
                    'pulls all google calendars.
                    result = HTTPService.Send("https://www.googleapis.com/calendar/v3/users/me/calendarList", "", HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", sHeaders, False, "", "", False, True, True, True)

                    Dim oserializer As WJsonSerializer = New WJsonSerializer
                    oJson = New ASObject()
                    oJson = oserializer.DeserializeObject(result)

                    Dim iFolderCounter As Integer = -1

                    dt = d.ExecuteDataTable(CommandType.Text, " SELECT *, GoogleSyncFolderKey = SyncFolderKey, GoogleDisplayKey = NULL FROM tSyncFolder (NOLOCK) WHERE SyncFolderKey = " & CLng(u.OverrideBlank(sSyncFolderKey, 0, "")).ToString)

                    ' Each calendar's id becomes the FolderID and its summary the folder name. The
                    ' loop runs from 0 to items.length - 1, so an empty list adds no rows.
                    For i As Integer = 0 To oJson("items").length - 1

                        If dt.Rows.Count > 0 Then

                            ' As in getGoogleFolders, the calendar already stored as the sync
                            ' folder is skipped by comparing its id with row 0's FolderID.
                            If dt.Rows(0)("FolderID") <> oJson("items")(i)("id") Then
                                dt.Rows.Add(buildGoogleDataRow(dt, iFolderCounter, oJson("items")(i)("summary"), oJson("items")(i)("id")))
                                iFolderCounter -= 1
                            End If

                        Else

                            dt.Rows.Add(buildGoogleDataRow(dt, iFolderCounter, oJson("items")(i)("summary"), oJson("items")(i)("id")))
                            iFolderCounter -= 1

                        End If

                    Next

                Case "tUser"

                    'pulls all google contact groups.
                    sAuthCodeResult = "access_token=" & oAuth2ProfileData("access_token")

                    ' The contact-groups feed gets the access token in the query string as well as
                    ' in the header.
                    result = HTTPService.Send("https://www.google.com/m8/feeds/groups/default/full?" & sAuthCodeResult, "", HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", sHeaders, False, "", "", False, True, True, True)

                    oJson = New XmlDocument()
                    oJson.LoadXml(result)

                    ' The Atom feed has a default namespace, so XPath needs the prefix "a" bound
                    ' to it; unprefixed "feed/entry" would match nothing. getGoogleFolders instead
                    ' removes the namespace text before parsing.
                    Dim nsMgr As New XmlNamespaceManager(oJson.NameTable)
                    nsMgr.AddNamespace("a", "http://www.w3.org/2005/Atom")

                    folderCounter = -1 'this value must match value in sptSyncFolderInsert

                    dt = d.ExecuteDataTable(CommandType.Text, " SELECT *, GoogleSyncFolderKey = SyncFolderKey, GoogleDisplayKey = NULL FROM tSyncFolder (NOLOCK) WHERE SyncFolderKey = " & CLng(u.OverrideBlank(sSyncFolderKey, 0, "")).ToString)

                    For Each xEL As Object In oJson.SelectNodes("a:feed/a:entry", nsMgr)
                        ' Despite its name, eTag holds the entry's id element text, which is used
                        ' as the FolderID.
                        Dim eTag As String = xEL.selectSingleNode("a:id", nsMgr).innerText

                        If dt.Rows.Count > 0 Then

                            If dt.Rows(0)("FolderID") <> eTag Then
                                dt.Rows.Add(buildGoogleDataRow(dt, folderCounter, xEL.selectSingleNode("a:title", nsMgr).innerText, eTag))
                                folderCounter -= 1
                            End If

                        Else

                            dt.Rows.Add(buildGoogleDataRow(dt, folderCounter, xEL.selectSingleNode("a:title", nsMgr).innerText, eTag))
                            folderCounter -= 1

                        End If

                    Next
            End Select

            ' With any Entity other than tCalendar or tUser, dt is never assigned before this
            ' call.
            addTable(dt, "tCMFolder", "")

        Catch objError As Exception

            appendError(objError.Message, "row", "", "")

        End Try


        Return response

    End Function

    ''' <summary>
    ''' Exchanges an authorization code for tokens with an authorization_code grant and returns the
    ''' deserialized JSON reply. getGoogleFoldersV3 reads refresh_token and access_token from it.
    ''' </summary>
    Private Function getRefreshToken(access_code As String, client_id As String, client_secret As String, redirect_uri As String) As com.TheSilentGroup.Fluorine.ASObject

        Dim POSTText As String
        Dim result As String
        Dim retVAl As New com.TheSilentGroup.Fluorine.ASObject

        POSTText = "code=" & access_code & "&"
        POSTText += "client_id=" & client_id & "&"
        POSTText += "client_secret=" & client_secret & "&"
        POSTText += "redirect_uri=" & redirect_uri & "&"
        POSTText += "grant_type=authorization_code"

        result = MS_HTTPPost("accounts.google.com", POSTText, "/o/oauth2/token", 443, True)

        Dim oserializer As WJsonSerializer = New WJsonSerializer

        retVAl = oserializer.DeserializeObject(result)

        Return retVAl

    End Function

    ''' <summary>
    ''' Trades a stored refresh token for a new access token with a refresh_token grant. The body
    ''' has no redirect_uri.
    ''' </summary>
    Private Function getAccessToken(client_id As String, client_secret As String, refresh_token As String) As com.TheSilentGroup.Fluorine.ASObject

        Dim POSTText As String
        Dim result As String
        Dim retVAl As New com.TheSilentGroup.Fluorine.ASObject

        POSTText = "client_id=" & client_id & "&"
        POSTText += "client_secret=" & client_secret & "&"
        POSTText += "refresh_token=" & refresh_token & "&"
        POSTText += "grant_type=refresh_token"

        result = MS_HTTPPost("accounts.google.com", POSTText, "/o/oauth2/token", 443, True)

        Dim oserializer As WJsonSerializer = New WJsonSerializer

        retVAl = oserializer.DeserializeObject(result)

        Return retVAl

    End Function

    Private Function MS_HTTPPost(ByVal server As String, ByVal body As String, Optional ByVal page As String = "/services/utilities.aspx", Optional ByVal Port As Int16 = 80, Optional ByVal UseSSL As Boolean = False) As String

        Dim sPort As String = ""
        Dim sProtocol As String

        If UseSSL Then
            sProtocol = "https://"
        Else
            sProtocol = "http://"
        End If
        If Port <> 80 Then
            sPort = ":" & Port.ToString
        End If

        MS_HTTPPost = httpPostXML(sProtocol & server + sPort + page, body, 180000, "POST")

    End Function

    ''' <summary>
    ''' Sends postData as a UTF-8, form-encoded request and returns the reply text. Any exception
    ''' adds an error entry and returns an empty string, which getGoogleFolders checks for.
    ''' </summary>
    Private Function httpPostXML(ByVal endPoint As String, Optional ByVal postData As String = "", Optional ByVal timeout As Long = 180000, Optional ByVal postType As String = "POST") As String

        Dim postStream As IO.Stream = Nothing
        Dim postStreamReader As IO.StreamReader = Nothing
        Dim postRequest As HttpWebRequest
        Dim bytePostData As Byte()
        Dim responseText As String

        Dim utf8 As New System.Text.UTF8Encoding

        Try
            ' Sets the callback for the whole process on every call, not just this request.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf certPolicy.CheckValidationResult

            postRequest = HttpWebRequest.Create(endPoint)
            bytePostData = utf8.GetBytes(postData)
            postRequest.ContentType = "application/x-www-form-urlencoded"
            ' ContentLength must be the byte count, not the character count. "é" is one character
            ' but two UTF-8 bytes.
            postRequest.ContentLength = bytePostData.Length

            postRequest.Method = postType
            postRequest.Timeout = timeout
            postStream = postRequest.GetRequestStream()
            postStream.Write(bytePostData, 0, bytePostData.Length)
            postStream.Close()

            ' The request stream is closed before reading the reply, so the whole body has been
            ' sent by the time GetResponse is called.
            postStream = postRequest.GetResponse.GetResponseStream()

            postStreamReader = New IO.StreamReader(postStream, System.Text.Encoding.UTF8)
            responseText = postStreamReader.ReadToEnd()
            postStream.Close()
            postStreamReader.Close()

            postRequest = Nothing
            postStream = Nothing
            postStreamReader = Nothing

            httpPostXML = responseText.ToString

        Catch ex As Exception
            appendError("The remote request could not be processed.  An error occurred. Error = " & ex.Message, "row", "", "")
            httpPostXML = ""
        Finally
            ' Covers the exception path where a stream is still open. After success the references
            ' are already Nothing, so nothing is closed twice.
            If postStreamReader IsNot Nothing Then postStreamReader.Close()
            If postStream IsNot Nothing Then postStream.Close()
        End Try

    End Function

    ''' <summary>
    ''' Used only through its method, which httpPostXML installs as the certificate validation
    ''' callback.
    ''' </summary>
    Public Class CertAllPolicy
        Public Function CheckValidationResult(ByVal sender As Object, ByVal certificate As X509Certificates.X509Certificate, ByVal chain As X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
            ' Returns True only when SslPolicyErrors is None, so exactly the certificates that
            ' pass normal validation are accepted.
            Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
        End Function
    End Class

    ''' <summary>
    ''' Saves a new colour for one calendar resource through sptCalendarResourceUpdateColor. A blank
    ''' calendarResourceKey is sent as 0, and a blank colour through OverrideBlank.
    ''' </summary>
    Public Function updateResourceFolder(request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CalendarResourceKey", u.OverrideBlank(parms("calendarResourceKey"), 0, ""), 0, 0)
        d.AddParameter("@CalendarColor", u.OverrideBlank(parms("color")), 0, 0)
        d.ExecNonQuery("sptCalendarResourceUpdateColor")

        Return setResponse()

    End Function

#End Region

End Class
End Namespace
