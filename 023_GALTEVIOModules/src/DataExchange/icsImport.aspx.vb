' Imports calendar events from an ICS file posted in the form field data into the user's default
' calendar folder. authenticated gets the user and company keys from the encrypted QS query value;
' without one, it answers a login attempt and the import stops. The file is parsed as NDO first,
' then as Root. Each event is looked up by UID in the default folder and then by its properties;
' it is inserted when nothing matches, or updated when the match has the same UID. Each successful
' write is followed by a sync run, and setupResponse sets the status for each outcome.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Sync
Imports System.Web
Imports System.IO


Namespace DataExchange

Public Class icsImport
  Inherits GALTEVIO.Framework.Page

  ''' <summary>
  ''' Set only by authenticated; Page_Load imports only when userKey is above zero.
  ''' </summary>
  Private userKey, companyKey As Long

  Private Enum StatusCodes As Integer
    MULTISTATUS = 207
    BAD_REQUEST = 400
    NOT_FOUND = 404
    FORBIDDEN = 403
    INTERNAL_SERVER_ERROR = 500
    METHOD_NOT_ALLOWED = 405
    NO_CONTENT = 204
    OK = 200
  End Enum

  Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' Time zone index used when there is no user row or its TimeZoneIndex is null.
    Dim vb6Offset As Integer = 35
    Try

      If authenticated() Then

        Dim buffer As String = Request.Form("data")
        If u.OverrideBlank(userKey, 0, "") > 0 Then
          'parse the type of file.  take a root project file and move to get events and use same process
          'ok, this user has permission to save data for the companyKey.
          Dim icsp As Sync.icsParser
          Dim isLoaded As Boolean = False
          ' A file that neither the NDO parser nor the Root parser accepts gets 400.
          icsp = New Sync.icsParser(Sync.icsParser.PARSER_COMPONENT.NDO)
          If icsp.load(buffer) Then
            isLoaded = True
          Else
            icsp = New Sync.icsParser(Sync.icsParser.PARSER_COMPONENT.Root)
            If icsp.load(buffer) Then
              isLoaded = True
            End If

          End If

          If isLoaded Then
            'ok, now that we have a parsed file lete's get the user's timezone

            Dim eventProps As Sync.icsParserEventProperties
            Dim drUser As DataRow = f.GetUserRow(userKey)
            If Not drUser Is Nothing Then vb6Offset = CInt(u.OverrideNull(drUser.Item("TimeZoneIndex"), 35))

            Dim csync As New Sync.CalendarSync(userKey, companyKey, "icsImport", vb6Offset)
            ' A forbidden or missing folder ends the request at that event, and events already
            ' written stay applied.
            For i As Integer = 0 To icsp.events.Length() - 1

              eventProps = New Sync.icsParserEventProperties(icsp.events(i), Sync.icsParser.PARSER_COMPONENT.NDO, vb6Offset)

              Dim drUserX As DataRow = f.GetUserRow(userKey)
              Dim importFolder As CalendarSyncFolder = csync.getFolder(drUserX.Item("DefaultCMFolderKey"))
              If importFolder.folderLoaded Then
                If Not importFolder.canEdit Then
                  setupResponse(StatusCodes.FORBIDDEN)
                  Response.Write("Good friends don't let good friends add calendar events without permission.  Please make sure you have edit rights.")
                  Exit Sub
                End If
              Else
                setupResponse(StatusCodes.NOT_FOUND)
                Response.Write("Marco? Marco?  Mmmm ... we cannot find your default folder")
                Exit Sub
              End If

              'check for the uid in the Imports folder 
              'first check to see if the event already exists

              eventProps.userCMFolderKey = importFolder.CMFolderKey
              ' When the UID lookup in the import folder finds nothing, getEventByParms searches
              ' by the event's properties instead.
              Dim syncEvent As CalendarSyncEvent = csync.getEvent(eventProps.UID, importFolder.CMFolderKey, False, "")  'don't forget this may not return with the correct tz
              If syncEvent.eventData.Count = 0 Then syncEvent = csync.getEventByParms(eventProps)

              If syncEvent.eventData.Count = 0 Then
                'we'll need to create it
                If csync.insertEventFromICSParser(icsp, importFolder.CMFolderKey, eventProps.UID) Then

                  ' A sync run follows the insert, and 204 is set only when no status of 400 or
                  ' above was set earlier.
                  Dim syncman As New SyncManager
                  syncman.processSync(New Framework.RemoteObjectRequest(companyKey, userKey))

                  If Response.StatusCode < 400 Then setupResponse(StatusCodes.NO_CONTENT)
                Else
                  'we got an insert error
                  setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                  Response.Write("AWKWARD! We've run into a problem and the event could not be added")
                End If
              Else
                'the event already exists
                If syncEvent.UID = eventProps.UID Then
                  ' A match with the same UID is refetched by its calendarKey and updated from all
                  ' parsed events under a session loaded for the user.
                  Dim syncSession As New DBSession
                  syncSession.LoadUser(userKey, False)
                  syncEvent = csync.getEvent(syncEvent.calendarKey)
                  If csync.updateEventFromICSParser(icsp.events, syncEvent, syncSession) Then
                    Dim syncman As New SyncManager
                    syncman.processSync(New Framework.RemoteObjectRequest(companyKey, userKey))

                    If Response.StatusCode < 400 Then
                      setupResponse(StatusCodes.OK)
                      Response.Write("Woohoo! You're event was updated.")
                    End If
                  Else
                    setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                    Response.Write("AWKWARD! We've run into a problem and the event could not be updated")
                  End If

                Else
                  'different UID.  so    it's a duplicate

                  setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                  ' A matching event whose UID differs is rejected as a duplicate.
                  Response.Write("Double your pleasure and double your fun.  But don't double your calendar events.  This event already exists on your calendar.")
                End If

              End If
            Next
          Else
            setupResponse(StatusCodes.BAD_REQUEST)
            Response.Write("REALLY? A parse error. We're so sorry.  Please send us your ICS file so we can fix this.")
          End If


        End If
      End If

    Catch ex As Exception
      ' Any exception, from authentication through syncing, ends as 500.
      setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
      Response.Write("Well, this is definitely not elegant. We've run into a server error.")

    End Try

  End Sub

  ''' <summary>
  ''' Every caller here passes only a status, so the XML type applies and no Content-Length is sent;
  ''' HSTS is added only on secure connections.
  ''' </summary>
  Private Sub setupResponse(Optional statusCode As StatusCodes = StatusCodes.MULTISTATUS, Optional contentLength As Integer = 0, Optional contentType As String = "application/xml")
    Response.StatusCode = statusCode
    Response.ContentType = contentType
    Response.Charset = "utf-8"
    If Request.IsSecureConnection Then Response.AddHeader("Strict-Transport-Security", "max-age=31536000; includeSubDomains")
    If contentLength > 0 Then Response.AddHeader("Content-Length", contentLength)
  End Sub

  Private Function authenticated() As Boolean
    Dim v As New Framework.CommonFunctions.Login(About.getVersion())
    Dim qs As String = u.Decrypt(Request.QueryString("QS"), True, False)

    If qs.Length = 0 Then

      'in place of a qs, try with basic authentication.  Otherwise return FORBIDDEN
      Dim levelA As New ASObject
      Dim levelB As New ASObject

      ' Both credentials go to Login.login as parameters.UserID and parameters.Password, and its
      ' Authentication data is written with 200; this path still returns False, so nothing is
      ' imported.
      If Len(Request("UserName")) > 0 And Len(Request("Password")) > 0 Then
        levelB.Add("UserID", Request("UserName"))
        levelB.Add("Password", Request("Password"))
        levelA.Add("parameters", levelB)

        Dim levelC As New ASObject
        levelC = v.login(levelA)
        setupResponse(StatusCodes.OK)
        Response.Write(levelC("data")("Authentication"))

      Else
        setupResponse(StatusCodes.FORBIDDEN)

      End If
      Return False
    Else
      ' The decrypted value is read as userKey|companyKey, so "12|7" gives userKey 12 and
      ' companyKey 7.
      Dim alValues() As String = qs.Split("|")
      userKey = alValues(0)
      companyKey = alValues(1)
      Return True
    End If
  End Function

End Class
End Namespace
