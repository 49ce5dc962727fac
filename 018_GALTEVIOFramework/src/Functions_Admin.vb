' Collects per-company lookup and notification helpers for the partial Functions class. Most
' methods set parameters on a DAL, run one stored procedure or query, and return a DataRow, a name
' string, a flag or an ASObject built from the result. Name lookups return "Unknown" when
' Populated is False, while row getters return whatever ExecuteDataRow gives. The two notification
' subs read a recipient list, build one HTML body and send a single message through SMTP. Methods
' that work on the class-level d call RemoveParameters(False) first, because that object is reused
' from method to method; methods that declare their own DAL start fresh.
Imports System.Configuration
Imports System.Web
Imports System.IO
Imports System.Web.Mail
Imports com.TheSilentGroup.Fluorine
Imports System.Web.Hosting
Imports PreMailer.Net
Imports Aspose.Pdf

Partial Public Class Functions

#Region " Methods "

#Region " Notifications "

  'This function should be executed after adding an Opportunity 
  ' This will notify anyone set up to receive NEWOPPORTUNITY notifications
  Public Sub NotifyNewOpportunity(ByVal CompanyKey As Long, ByVal UserEmail As String, ByVal UserName As String, ByVal CompanyName As String, ByVal Subject As String, LeadKey As Long, Optional ByVal CultureIndex As Int32 = 1033)

    ' Recipients come from sptNotificationIDCompanyList, filtered by the NEWOPPORTUNITY ID, the
    ' company and the lead key, which is passed as EntityKey.
    With d
      .RemoveParameters(False)
      .AddParameter("@NotificationID", "NEWOPPORTUNITY", 0, 0)
      .AddParameter("@CompanyKey", CompanyKey, 0, 0)
      .AddParameter("@EntityKey", LeadKey, 0, 0)

      Dim dv As DataView = .ExecuteDataView("sptNotificationIDCompanyList")

      ' When the list comes back empty, no mail is built or sent.
      If Not .Populated Then Exit Sub
      Dim dr As DataRowView

      ' The date is today's short date string passed to u.ToLocalDate with CultureIndex, which
      ' defaults to 1033. The user name, company and subject are joined into the body with <br />
      ' tags between them.
      Dim sBody As String = "The following opportunity was added by " & UserName & " on " & u.ToLocalDate(DateAndTime.Now.ToShortDateString, CultureIndex) & "<br />"
      sBody = sBody & "Company    : " & CompanyName & "<br />"
      sBody = sBody & "Subject    : " & Subject & "<br />"

      ' SMTP is constructed with the company key, and the body is both assigned to Body and passed
      ' to SetHTMLBody.
      Dim oSMTP As New SMTP(CompanyKey)
      With oSMTP
        .From = UserEmail
        .Subject = "A new opportunity has been added"
        .Body = sBody
        .SetHTMLBody(sBody)

        ' Every row in the list becomes a recipient, with no role filtering, unlike
        ' NotifyNewCampaign.
        For Each dr In dv
          .AddTo(u.OverrideBlank(dr("Email")), "")
        Next

        ' One message goes out to all the collected recipients after the loop ends.
        .SendMail("newItems", "", 0, False, 0, True, True)
      End With

    End With

  End Sub

  ''' <summary>
  ''' Sends the NEWCAMPAIGN notification, but unlike NotifyNewOpportunity each recipient row's Value
  ''' decides whether that row is added.
  ''' </summary>
  Public Sub NotifyNewCampaign(ByVal CompanyKey As Long, ByVal UserEmail As String, ByVal UserName As String, ByVal CampaignKey As Long, ByVal CampaignName As String, ByVal ClientName As String, Optional ByVal CultureIndex As Int32 = 1033)

    ' The campaign row is fetched before the With block because GetCampaignRow also runs on d and
    ' clears its parameters. Fetching it later would disturb the recipient query. The row supplies
    ' PMKey and AEKey for the role checks below.
    Dim oRow As DataRow = GetCampaignRow(CampaignKey)

    With d
      .RemoveParameters(False)
      .AddParameter("@NotificationID", "NEWCAMPAIGN", 0, 0)
      .AddParameter("@CompanyKey", CompanyKey, 0, 0)
      .AddParameter("@EntityKey", CampaignKey, 0, 0)

      Dim dv As DataView = .ExecuteDataView("sptNotificationIDCompanyList")

      ' Returns without sending when no subscriber rows come back.
      If Not .Populated Then Exit Sub
      Dim dr As DataRowView

      Dim sBody As String = "The following campaign was added by " & UserName & " on " & u.ToLocalDate(DateAndTime.Now.ToShortDateString, CultureIndex) & "<br />"
      sBody = sBody & "Campaign    : " & CampaignName & "<br />"
      sBody = sBody & "Client    : " & ClientName & "<br />"

      Dim oSMTP As New SMTP(CompanyKey)
      With oSMTP
        .From = UserEmail
        .Subject = "A new campaign has been added"
        .Body = sBody
        .SetHTMLBody(sBody)

        For Each dr In dv
          ' Value selects the audience. 0 or 1 add the row unconditionally, 2 adds it only when
          ' its UserKey equals the campaign's PMKey, and 3 only when it equals AEKey; any other
          ' value adds nobody. Example: a row with Value 2 and UserKey 15 is added only if PMKey
          ' is 15.
          Select Case u.OverrideNull(dr("Value"), 0)

            Case 0, 1  ' everyone, global
              .AddTo(u.OverrideNull(dr("Email")), "")
            Case 2  'Project Manager
              If u.OverrideNull(dr("UserKey"), 0) = u.OverrideNull(oRow("PMKey"), 0) Then .AddTo(u.OverrideNull(dr("Email")), "")
            Case 3  'Account Executive
              If u.OverrideNull(dr("UserKey"), 0) = u.OverrideNull(oRow("AEKey"), 0) Then .AddTo(u.OverrideNull(dr("Email")), "")
          End Select
        Next

        .SendMail("newItems", "", 0, False, 0, True, True)
      End With

    End With

  End Sub

#End Region 'Notifications

  ''' <summary>
  ''' GetPreference returns an empty string when there is no preference row. That result is passed
  ''' to u.OverrideBlank together with a built-in default address.
  ''' </summary>
  Public Function SystemEmail(ByVal companyKey As Long) As String


    Return u.OverrideBlank(GetPreference(companyKey, "SystemEmail"), "system@mailer.example")

  End Function

#Region " Access Functions "

  ''' <summary>
  ''' Reads CustomerID from the sptCompanyGet row, or returns "Unknown" when no row is found.
  ''' </summary>
  Public Function GetCustomerID(ByVal lCompanyKey As Long) As String

    Dim sName As String

    With d
      .RemoveParameters(False)
      .AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)
      Dim row As DataRow = .ExecuteDataRow("sptCompanyGet")

      If .Populated Then
        sName = CType(row("CustomerID"), String)
      Else
        sName = "Unknown"
      End If

      Return sName
    End With

  End Function

  ''' <summary>
  ''' Does the same sptCompanyGet lookup as GetCustomerID but reads CompanyName.
  ''' </summary>
  Public Function GetCompanyName(ByVal lCompanyKey As Long) As String

    Dim sName As String

    With d
      .RemoveParameters(False)
      .AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)
      Dim row As DataRow = .ExecuteDataRow("sptCompanyGet")

      If .Populated Then
        sName = CType(row("CompanyName"), String)
      Else
        sName = "Unknown"
      End If

      Return sName
    End With

  End Function

  ''' <summary>
  ''' Returns the sptCompanyGet row without any Populated check, so callers receive whatever
  ''' ExecuteDataRow yields for an unmatched key.
  ''' </summary>
  Public Function GetCompanyRow(ByVal lCompanyKey As Long) As DataRow

    With d
      .RemoveParameters(False)
      .AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)
      Return .ExecuteDataRow("sptCompanyGet")
    End With

  End Function

  ''' <summary>
  ''' Looks up CompanyTypeName by key, falling back to "Unknown".
  ''' </summary>
  Public Function GetCompanyTypeName(ByVal lCompanyTypeKey As Long) As String

    Dim sName As String

    With d
      .RemoveParameters(False)
      .AddParameter("@CompanyTypeKey", SqlDbType.Int, lCompanyTypeKey)
      Dim row As DataRow = .ExecuteDataRow("sptCompanyTypeGet")

      If .Populated Then
        sName = CType(row("CompanyTypeName"), String)
      Else
        sName = "Unknown"
      End If

      Return sName
    End With

  End Function
  ''' <summary>
  ''' Looks up DivisionName for a client division, falling back to "Unknown".
  ''' </summary>
  Public Function GetClientDivisionName(ByVal lClientDivisionKey As Long) As String

    Dim sName As String

    With d
      .RemoveParameters(False)
      .AddParameter("@ClientDivisionKey", SqlDbType.Int, lClientDivisionKey)
      Dim row As DataRow = .ExecuteDataRow("sptClientDivisionGet")

      If .Populated Then
        sName = CType(row("DivisionName"), String)
      Else
        sName = "Unknown"
      End If

      Return sName
    End With

  End Function


  ''' <summary>
  ''' Looks up ProductName for a client product, falling back to "Unknown".
  ''' </summary>
  Public Function GetClientProductName(ByVal lClientProductKey As Long) As String
    Dim sName As String

    With d
      .RemoveParameters(False)
      .AddParameter("@ClientProductKey", SqlDbType.Int, lClientProductKey)
      Dim row As DataRow = .ExecuteDataRow("sptClientProductGet")

      If .Populated Then
        sName = CType(row("ProductName"), String)
      Else
        sName = "Unknown"
      End If

      Return sName
    End With
  End Function

  ''' <summary>
  ''' Unlike its sibling lookups, this one returns after the With block closes; the result is the
  ''' same.
  ''' </summary>
  Public Function GetAvalaraTaxCode(ByVal lAvalaraTaxCodeKey As Long) As String
    Dim sName As String

    With d
      .RemoveParameters(False)
      .AddParameter("@AvalaraTaxCodeKey", SqlDbType.Int, lAvalaraTaxCodeKey)
      Dim row As DataRow = .ExecuteDataRow("sptAvalaraTaxCodeGet")

      If .Populated Then
        sName = CType(row("AvalaraTaxCode"), String)
      Else
        sName = "Unknown"
      End If

    End With

    Return sName
  End Function


  Public Function GetCampaignName(ByVal lCampaignKey As Long) As String

    Dim sName As String

    With d
      .RemoveParameters(False)
      .AddParameter("@CampaignKey", SqlDbType.Int, lCampaignKey)
      Dim row As DataRow = .ExecuteDataRow("sptCampaignGet")

      If .Populated Then
        sName = CType(row("CampaignName"), String)
      Else
        sName = "Unknown"
      End If

      Return sName
    End With

  End Function

  ''' <summary>
  ''' SegmentName goes through u.OverrideBlank with an empty default instead of a direct CType.
  ''' "Unknown" still marks the case where no segment row is found.
  ''' </summary>
  Public Function GetCampaignSegmentName(ByVal lCampaignSegmentKey As Long) As String

    Dim sName As String

    With d
      .RemoveParameters(False)
      .AddParameter("@CampaignSegmentKey", SqlDbType.Int, lCampaignSegmentKey)
      Dim row As DataRow = .ExecuteDataRow("sptCampaignSegmentGet")

      If .Populated Then
        sName = u.OverrideBlank(row("SegmentName"), "")
      Else
        sName = "Unknown"
      End If

      Return sName
    End With

  End Function
  ''' <summary>
  ''' NotifyNewCampaign uses this row for PMKey and AEKey. Because it runs on d, calling it replaces
  ''' whatever parameters d held.
  ''' </summary>
  Public Function GetCampaignRow(ByVal CampaignKey As Long) As DataRow

    With d
      .RemoveParameters(False)
      .AddParameter("@CampaignKey", SqlDbType.Int, CampaignKey)

      Return .ExecuteDataRow("sptCampaignGet")

    End With

  End Function
  ''' <summary>
  ''' Setting names a column of the sptPreferenceGet row, so one method serves every company
  ''' preference. An empty string is returned when no row exists. A Setting that is not a column of
  ''' the row makes the DataRow indexer throw.
  ''' </summary>
  Public Function GetPreference(ByVal CompanyKey As Long, ByVal Setting As String) As String

    Dim ReturnValue As String = ""
    With d
      .RemoveParameters(False)
      .AddParameter("@CompanyKey", SqlDbType.Int, CompanyKey)
      Dim row As DataRow = .ExecuteDataRow("sptPreferenceGet")

      If .Populated Then
        ReturnValue = u.OverrideNull(row(Setting))
      End If
      Return ReturnValue
    End With
  End Function
  ''' <summary>
  ''' Returns the whole preference row so callers such as GetWebDAVServerOptions can read several
  ''' columns from one query.
  ''' </summary>
  Public Function GetPreferenceRow(ByVal CompanyKey As Long) As DataRow

    With d
      .RemoveParameters(False)
      .AddParameter("@CompanyKey", SqlDbType.Int, CompanyKey)
      Return .ExecuteDataRow("sptPreferenceGet")

    End With

  End Function

  ''' <summary>
  ''' Mobile preferences come from their own procedure, with the key passed through the
  ''' four-argument AddParameter form.
  ''' </summary>
  Public Function GetMobilePreferenceRow(companyKey As Long) As DataRow

    With d
      .RemoveParameters(False)
      .AddParameter("@CompanyKey", companyKey, 0, 0)
      Return .ExecuteDataRow("sptPreferenceGetMobile")
    End With

  End Function

  ''' <summary>
  ''' This per-user overload reads its answer from the ReturnValue of sptLabUserHasLab, passed to
  ''' u.DBBool, rather than from a row.
  ''' </summary>
  Public Function hasLab(ByVal companyKey As Long, ByVal userKey As Long, ByVal labID As String) As Boolean
    With d
      .RemoveParameters(False)
      .AddParameter("@CompanyKey", companyKey, 0, 0)
      .AddParameter("@UserKey", userKey, 0, 0)
      .AddParameter("@LabID", labID, 0, 0)
      .ExecNonQuery("sptLabUserHasLab")

      Return u.DBBool(.ReturnValue)
    End With
  End Function

  ''' <summary>
  ''' This company-level overload loads every lab for the company and filters the view by LabID. It
  ''' returns True only when the first matching row has HasLab equal to 1. No rows, no match or any
  ''' other HasLab value leave the result at False.
  ''' </summary>
  Public Function hasLab(ByVal companyKey As Long, ByVal labID As String) As Boolean
    hasLab = False
    Dim dv As DataView

    With d
      .RemoveParameters(False)
      .AddParameter("@CompanyKey", companyKey, 0, 0)
      dv = .ExecuteDataView(CommandType.StoredProcedure, "sptLabGetCompanyList")
      If .Populated Then
        dv.RowFilter = "LabID = '" & labID & "'"
        If dv.Count > 0 Then
          If u.OverrideNull(dv(0)("HasLab"), 0) = 1 Then hasLab = True
        End If
      End If
    End With
  End Function

  ''' <summary>
  ''' Returns 1 when sptAppFavoriteGet reports a positive ReturnValue for the action and user, and 0
  ''' otherwise. The result is an Integer, not a Boolean.
  ''' </summary>
  Public Function IsFavorite(ByVal ActionID As String, ByVal ActionKey As Integer, ByVal lUserKey As Long) As Integer

    With d
      .RemoveParameters(False)
      .AddParameter("@ActionID", ActionID, 0, 0)
      .AddParameter("@ActionKey", ActionKey, 0, 0)
      .AddParameter("@UserKey", lUserKey, 0, 0)
      .ExecNonQuery("sptAppFavoriteGet")

      If .ReturnValue > 0 Then
        Return 1
      Else
        Return 0
      End If

    End With

  End Function

  ''' <summary>
  ''' Resolves WebDAV settings in three tiers: the office's own server key first, then the company
  ''' preference's server key, then application settings when neither yields a server row.
  ''' </summary>
  Public Function GetWebDAVServerOptions(ByVal companyKey As Long, Optional officeKey As Long = 0) As WebDAVServerOptions
    ' A new DAL carries the office and server queries, but GetPreferenceRow below still runs on d.
    Dim dao As New DAL
    Dim officeServerKey As Long
    Dim row As DataRow

    ' An officeKey of 0 or less skips the office lookup, so officeServerKey stays 0.
    If officeKey > 0 Then
      With dao
        .RemoveParameters(False)
        .AddParameter("@OfficeKey", officeKey, 0, 0)
        row = .ExecuteDataRow("sptOfficeGet")
      End With
      If Not row Is Nothing Then
        officeServerKey = u.OverrideNull(row.Item("WebDavServerKey"), 0)
      End If
    End If

    row = GetPreferenceRow(companyKey)
    Dim serverKey As Long
    Dim url As String = ""
    Dim clientFolder As String = ""
    Dim clientSep As String = ""
    Dim projectFolder As String = ""
    Dim projectSep As String = ""
    Dim type As WebDAV.ServerType
    Dim pathPrefix As String = ""
    Dim userId As String = ""
    Dim password As String = ""
    Dim rootPath As String = ""
    Dim authToken As String = ""
    Dim idOut As Long
    Dim amazonLambdaURL As String = "https://thumbnails.example/production/"

    'Check if there is an office specific WebDAV, if so use it instead of the global one
    pathPrefix = u.OverrideNull(row("WebDavAlternatePath"))
    ' Example: an office server key of 7 with a preference server key of 3 resolves to 7; with no
    ' office key it resolves to 3.
    serverKey = officeServerKey
    If serverKey = 0 Then
      serverKey = u.OverrideNull(row("WebDavServerKey"), 0)
    End If

    ' The server row supplies every connection field. pathPrefix is not overwritten here, so it
    ' always comes from the preference row read above.
    If serverKey > 0 Then
      With dao
        .RemoveParameters(False)
        .AddParameter("@WebDavServerKey", serverKey, 0, 0)
        row = .ExecuteDataRow("sptWebDavServerGet")
      End With

      If Not row Is Nothing Then

        url = u.OverrideNull(row("URL"))

        clientFolder = u.OverrideNull(row("ClientFolder"))
        clientSep = u.OverrideNull(row("ClientSep"))
        projectFolder = u.OverrideNull(row("ProjectFolder"))
        projectSep = u.OverrideNull(row("ProjectSep"))
        type = u.OverrideNull(row("Type"), 0)
        userId = u.OverrideNull(row("UserID"))
        password = u.OverrideNull(row("Password"))
        rootPath = u.OverrideNull(row("RootPath"))
        authToken = u.OverrideNull(row("AuthToken"))
        idOut = u.OverrideNull(row("WebDavServerKey"), 0)
        amazonLambdaURL = u.OverrideNull(row.Item("AmazonLambdaFunction"))

      Else
        'invalid server key specified in Preference table
        serverKey = 0
      End If

    End If

    'backup to Web.config
    If serverKey = 0 Then
      ' In this fallback, userId, password, rootPath, authToken and idOut keep their empty or zero
      ' starting values; only the URL, folder options and type come from configuration.
      url = u.OverrideBlank(u.GetAppSetting("WebDAVServerURL"))
      clientFolder = u.OverrideBlank(u.GetAppSetting("ClientFolderOption"))
      clientSep = u.OverrideBlank(u.GetAppSetting("ClientFolderSeparator"))
      projectFolder = u.OverrideBlank(u.GetAppSetting("ProjectFolderOption"))
      projectSep = u.OverrideBlank(u.GetAppSetting("ProjectFolderSeparator"))
      type = WebDAV.ServerType.DORLEMEX
      ' With AmazonServerID set, "development" maps to the base type and "west" to TWELVE. Any
      ' other region, including blank, maps to ELEVEN. Without AmazonServerID the type stays
      ' DORLEMEX.
      If u.OverrideBlank(u.GetAppSetting("AmazonServerID")).Length > 0 Then
        If u.OverrideBlank(u.GetAppSetting("AmazonServerRegion")) = "development" Then
          type = WebDAV.ServerType.DORLEMEX_AMAZON_BASE
        ElseIf u.OverrideBlank(u.GetAppSetting("AmazonServerRegion")) = "west" Then
          type = WebDAV.ServerType.DORLEMEX_AMAZON_TWELVE
        Else
          type = WebDAV.ServerType.DORLEMEX_AMAZON_ELEVEN
        End If
      End If

      ' When the setting is blank, the lambda URL falls back to the same built-in default used to
      ' initialise amazonLambdaURL.
      amazonLambdaURL = u.OverrideBlank(u.GetAppSetting("AWSLambdaThumbnailURL"), "https://thumbnails.example/production/")

    End If

    ' amazonLambdaURL is not a constructor argument; it is set on the options afterwards, and only
    ' for some types.
    Dim serverOptions As New WebDAVServerOptions(url, clientFolder, clientSep, projectFolder, projectSep, type, pathPrefix, userId, password, rootPath, authToken, idOut)

    With serverOptions
      'test for Amazon
      If .type >= 100 Then
        ' For type values of 100 or more, a DORLEMEXAmazonWebDAV is built from the current
        ' request's server utility and the options themselves. rootPath becomes the bucket name
        ' for the type, and serverURL joins the object's URL and pathPrefix, each passed to
        ' u.EndsWith with "/". HttpContext.Current must be present, so this branch needs an active
        ' web request.
        Dim amazonServer As DORLEMEXAmazonWebDAV
        Dim bucketName As String
        Dim id As Long = 0
        Dim compKey As Long = companyKey
        Dim asoResult As ASObject = Nothing
        Dim server As HttpServerUtility = HttpContext.Current.Server
        amazonServer = New DORLEMEXAmazonWebDAV(id, compKey, server, serverOptions, asoResult)
        bucketName = DORLEMEXAmazonWebDAV.getDORLEMEXBucketName(.type)

        'set the root path to the appropriate bucket
        .rootPath = bucketName
        .serverURL = u.EndsWith(amazonServer.URL, "/") + u.EndsWith(amazonServer.pathPrefix, "/")
        .amazonLambdaFunction = "https://thumbnails.example/production/"
      End If
      ' Types of 100 or more keep the fixed default lambda URL set just above. The looked-up
      ' amazonLambdaURL is applied only when the type equals AMAZON.
      If .type = WebDAV.ServerType.AMAZON Then .amazonLambdaFunction = amazonLambdaURL
    End With

    Return serverOptions
  End Function

  ''' <summary>
  ''' Builds "AccountNumber - AccountName"; for example, account 4000 named Sales gives "4000 -
  ''' Sales". The local DAL shadows the class-level d here.
  ''' </summary>
  Public Function GetAccountName(ByVal lGLAccountKey As Long) As String

    Dim d As New DAL

    Dim sName As String

    With d
      .RemoveParameters(False)
      .AddParameter("@GLAccountKey", SqlDbType.Int, lGLAccountKey)
      Dim row As DataRow = .ExecuteDataRow("sptGLAccountGet")

      If .Populated Then
        sName = row("AccountNumber") & " - " & row("AccountName")
      Else
        sName = "Unknown"
      End If

      Return sName
    End With

  End Function

  ''' <summary>
  ''' Neither GetAccountRow overload clears parameters, which causes no carry-over because each one
  ''' builds a new DAL.
  ''' </summary>
  Public Function GetAccountRow(ByVal lGLAccountKey As Long) As DataRow

    Dim d As New DAL

    With d
      .AddParameter("@GLAccountKey", SqlDbType.Int, lGLAccountKey)
      Return (.ExecuteDataRow("sptGLAccountGet"))
    End With

  End Function

  ''' <summary>
  ''' Finds an account by number within a company, using the same procedure as the key-based
  ''' overload.
  ''' </summary>
  Public Function GetAccountRow(ByVal lCompanyKey As Long, ByVal AccountNumber As String) As DataRow
    Dim d As New DAL

    With d
      .AddParameter("@AccountNumber", SqlDbType.VarChar, AccountNumber)
      .AddParameter("@CompanyKey", lCompanyKey, 0, 0)
      Return (.ExecuteDataRow("sptGLAccountGet"))
    End With

  End Function

  ''' <summary>
  ''' The Long key is passed through u.OverrideNull with 0 before it is sent as an Int parameter.
  ''' </summary>
  Public Function GetTaskUserStatus(ByVal taskUserStatusKey As Long) As DataRow
    Dim d As New DAL
    With d
      .AddParameter("@TaskUserStatusKey", SqlDbType.Int, u.OverrideNull(taskUserStatusKey, 0))
      Return (.ExecuteDataRow("sptTaskUserStatusGet"))
    End With
  End Function

  ''' <summary>
  ''' Returns the ReturnValue of sptTaskUserStatusGetDefaultPercComp for the user and percent; no
  ''' row is read.
  ''' </summary>
  Public Function GetTaskUserStatusDefaultPercComp(selectedUserKey As Long,
                                    percComp As Integer) As Long

    Dim d As New DAL
    With d
      .RemoveParameters(False)
      .AddParameter("@UserKey", selectedUserKey, 0, 0)
      .AddParameter("@DefaultPercentComp", percComp, 0, 0)
      .ExecNonQuery("sptTaskUserStatusGetDefaultPercComp")

      Return .ReturnValue
    End With
  End Function

  ''' <summary>
  ''' Joins FirstName and LastName with a space, or returns "Unknown" when no user row is found.
  ''' </summary>
  Public Function GetUserName(ByVal lUserKey As Long) As String

    Dim d As New DAL
    Dim sName As String

    With d
      .AddParameter("@UserKey", SqlDbType.Int, lUserKey)
      Dim row As DataRow = .ExecuteDataRow("sptUserGet")

      If .Populated Then
        sName = row("FirstName") & " " & row("LastName")
      Else
        sName = "Unknown"
      End If

      Return sName
    End With

  End Function

  ''' <summary>
  ''' A user counts as an administrator when the Administrator column is above 0. A user with no row
  ''' returns False.
  ''' </summary>
  Public Function UserIsAdmin(userKey As Long) As Boolean
    Dim d As New DAL
    Dim row As DataRow

    With d
      .AddParameter("@UserKey", SqlDbType.Int, userKey)
      row = .ExecuteDataRow("sptUserGet")

      If .Populated Then
        Return u.OverrideNull(row("Administrator"), 0) > 0
      End If

      Return False
    End With
  End Function

  Public Function GetUserRow(ByVal lUserKey As Long) As DataRow

    Dim d As New DAL

    With d
      .AddParameter("@UserKey", SqlDbType.Int, lUserKey)
      Return (.ExecuteDataRow("sptUserGet"))
    End With
  End Function
  ''' <summary>
  ''' Decides whether callerKey may update the attendee. The attendee must exist and belong to
  ''' companyKey through either CompanyKey or OwnerCompanyKey. After that, an admin caller, the
  ''' attendee's TimeApprover, or that approver's BackupApprover passes. Example: attendee 10 with
  ''' TimeApprover 20, whose BackupApprover is 30, admits callers 20 and 30 and any admin, and
  ''' refuses caller 40.
  ''' </summary>
  Public Function MayUpdateAttendee(ByVal companyKey As Long, ByVal callerKey As Long, ByVal attendeeUserKey As Long) As Boolean
    Dim row As DataRow = GetUserRow(attendeeUserKey)
    If row Is Nothing Then Return False
    If Not (u.OverrideNull(row("CompanyKey"), 0) = companyKey OrElse u.OverrideNull(row("OwnerCompanyKey"), 0) = companyKey) Then Return False
    ' The company check runs before the admin check, so an admin is refused for an attendee
    ' outside companyKey.
    If UserIsAdmin(callerKey) Then Return True
    Dim timeApprover As Long = u.OverrideNull(row("TimeApprover"), 0)
    If timeApprover = callerKey Then Return True
    ' A TimeApprover of 0 means the attendee has none, so no backup lookup is made.
    If timeApprover > 0 Then
      Dim ta As DataRow = GetUserRow(timeApprover)
      If ta IsNot Nothing AndAlso u.OverrideNull(ta("BackupApprover"), 0) = callerKey Then Return True
    End If


    Return False
  End Function
  ''' <summary>
  ''' Passes both the email and the company key to sptUserGetByEmail and returns its row.
  ''' </summary>
  Public Function GetUserRowByEmail(ByVal companyKey As Long, email As String) As DataRow
    Dim d As New DAL
    With d
      .AddParameter("@Email", SqlDbType.VarChar, email)
      .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
      Return (.ExecuteDataRow("sptUserGetByEmail"))
    End With
  End Function

  ''' <summary>
  ''' Returns the review round row for the key, with no Populated check.
  ''' </summary>
  Public Function GetRound(ByVal ReviewRoundKey As Long) As DataRow
    Dim dao As New DAL

    With dao
      .AddParameter("@ReviewRoundKey", SqlDbType.Int, ReviewRoundKey)
      Return (.ExecuteDataRow("sptReviewRoundGet"))
    End With
  End Function

  ''' <summary>
  ''' Entity defaults to tReviewRound, so callers working with other approval entities must pass
  ''' their own Entity value.
  ''' </summary>
  Public Function GetRoundStepDetail(ByVal ApprovalStepKey As Long, Optional Entity As String = "tReviewRound") As DataRow
    Dim dao As New DAL
    With dao
      .AddParameter("@ApprovalStepKey", ApprovalStepKey, 0, 0)
      .AddParameter("@Entity", Entity, 0, 0)
      Return (.ExecuteDataRow("sptApprovalStepGetDelAllDetails"))
    End With

  End Function


  ''' <summary>
  ''' Returns the TimeZone column of the user row, converted to Long with CType.
  ''' </summary>
  Public Function GetTimeZoneIndex(ByVal lUserKey As Long) As Long

    Dim d As New DAL
    Dim row As DataRow

    With d
      .AddParameter("@UserKey", SqlDbType.Int, lUserKey)
      row = .ExecuteDataRow("sptUserGet")

    End With

    Return CType(row("TimeZone"), Long)

  End Function

  ''' <summary>
  ''' Returns 0 when there is no user row.
  ''' </summary>
  Public Function DefaultServiceKey(ByVal UserKey As Long) As Long
    Dim row As DataRow = GetUserRow(UserKey)

    If Not IsNothing(row) Then
      Return u.OverrideNull(row("DefaultServiceKey"), 0)
    Else
      Return 0
    End If
  End Function

  ''' <summary>
  ''' sptProjectGetBasic also backs getProjectWorkDays and GetProjectSummary, so all three read the
  ''' same project columns.
  ''' </summary>
  Public Function GetProjectRow(ByVal lProjectKey As Long) As DataRow
    Dim d As New DAL

    With d
      .AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
      Return (.ExecuteDataRow("sptProjectGetBasic"))
    End With
  End Function

  ''' <summary>
  ''' Points the new project at the source project's shared dashboard. A key of 0 or below on either
  ''' project exits at once.
  ''' </summary>
  Public Sub CopyDefaultDash(companyKey As Long, userKey As Long, copyProjectKey As Long, newProjectKey As Long)
    If copyProjectKey <= 0 Or newProjectKey <= 0 Then Exit Sub
    Dim dao As New DAL

    With dao
      .AddParameter("@ProjectKey", copyProjectKey, 0, 0)
      .AddParameter("@CompanyKey", companyKey, 0, 0)
      ' The inline query returns WidgetDashKey only when that dash is in the same company, has
      ' UserKey 0 and has DashID 'Project2'. Otherwise no row comes back and nothing is copied.
      Dim row As DataRow = .ExecuteDataRow(CommandType.Text, "SELECT p.WidgetDashKey FROM tProject p (nolock) INNER JOIN tWidgetDash wd (nolock) ON wd.WidgetDashKey = p.WidgetDashKey AND wd.CompanyKey = p.CompanyKey WHERE p.ProjectKey = @ProjectKey AND p.CompanyKey = @CompanyKey AND wd.UserKey = 0 AND wd.DashID = 'Project2'")
      If row Is Nothing Then Exit Sub
      ' Parameters are cleared before the same DAL is reused, because the update needs
      ' newProjectKey as ProjectKey rather than the source key.
      .RemoveParameters(False)
      .AddParameter("@CompanyKey", companyKey, 0, 0)
      .AddParameter("@ProjectKey", newProjectKey, 0, 0)
      .AddParameter("@UserKey", userKey, 0, 0)
      .AddParameter("@WidgetDashKey", row("WidgetDashKey"), 0, 0)
      .ExecNonQuery("sptProjectUpdateWidgetDash")
    End With

  End Sub

  ''' <summary>
  ''' A missing project leaves the ASObject empty. Otherwise each day key holds that day's Work
  ''' column passed to u.OverrideBlank with 0 and an empty string.
  ''' </summary>
  Public Function getProjectWorkDays(ByVal projectKey As Long) As ASObject
    Dim row As DataRow = GetProjectRow(projectKey)
    Dim hashProjWorkDays As New ASObject()

    If Not row Is Nothing Then
      ' key off + day (Sunday = 1 ... Saturday = 7) to keep same order as time grid
      hashProjWorkDays((CShort(1)).ToString) = u.OverrideBlank(row("WorkSun"), 0, "")
      hashProjWorkDays((CShort(2)).ToString) = u.OverrideBlank(row("WorkMon"), 0, "")
      hashProjWorkDays((CShort(3)).ToString) = u.OverrideBlank(row("WorkTue"), 0, "")
      hashProjWorkDays((CShort(4)).ToString) = u.OverrideBlank(row("WorkWed"), 0, "")
      hashProjWorkDays((CShort(5)).ToString) = u.OverrideBlank(row("WorkThur"), 0, "")
      hashProjWorkDays((CShort(6)).ToString) = u.OverrideBlank(row("WorkFri"), 0, "")
      hashProjWorkDays((CShort(7)).ToString) = u.OverrideBlank(row("WorkSat"), 0, "")
    End If
    Return hashProjWorkDays

  End Function

  ''' <summary>
  ''' Returns the item row by key.
  ''' </summary>
  Public Function GetItemRow(ByVal lItemKey As Long) As DataRow
    Dim d As New DAL

    With d
      .AddParameter("@ItemKey", SqlDbType.Int, lItemKey)
      Return (.ExecuteDataRow("sptItemGet"))
    End With

  End Function

  ''' <summary>
  ''' Returns the purchase order row by key.
  ''' </summary>
  Public Function GetOrderRow(ByVal PurchaseOrderKey As Long) As DataRow
    Dim d As New DAL

    With d
      .AddParameter("@PurchaseOrderKey", SqlDbType.Int, PurchaseOrderKey)
      Return (.ExecuteDataRow("sptPurchaseOrderGet"))
    End With

  End Function

  ''' <summary>
  ''' Returns the project status row by key.
  ''' </summary>
  Public Function GetProjectStatusRow(ByVal lProjectStatusKey As Long) As DataRow

    Dim d As New DAL

    With d
      .AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
      Return (.ExecuteDataRow("sptProjectStatusGet"))

    End With

  End Function

  ''' <summary>
  ''' Uses the six-argument AddParameter form, giving the RequestKey parameter a size of 16.
  ''' </summary>
  Public Function GetProjectRequestRow(ByVal lRequestKey As Long) As DataRow
    Dim d As New DAL

    With d
      .AddParameter("@RequestKey", SqlDbType.Int, 16, lRequestKey, 0, 0)
      Return (.ExecuteDataRow("sptRequestGet"))
    End With

  End Function

  ''' <summary>
  ''' Copies a fixed set of project fields into an ASObject. GLCompanyKey, Retainer, Closed and
  ''' Template go through u.OverrideNull with 0, and the other fields are copied as stored. A
  ''' missing project yields an empty ASObject.
  ''' </summary>
  Public Function GetProjectSummary(ByVal lProjectKey As Long) As ASObject
    Dim d As New DAL
    Dim row As DataRow

    With d
      .AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
      row = .ExecuteDataRow("sptProjectGetBasic")

      Dim oResult As New ASObject

      If .Populated Then
        oResult("ProjectKey") = row("ProjectKey")
        oResult("ProjectNumber") = row("ProjectNumber")
        oResult("ProjectName") = row("ProjectName")
        oResult("ClientName") = row("ClientName")
        oResult("CustomerID") = row("CustomerID")
        oResult("ClientKey") = row("ClientKey")
        oResult("GLCompanyKey") = u.OverrideNull(row("GLCompanyKey"), 0)
        oResult("GLCompanyID") = row("GLCompanyID")
        oResult("GLCompanyName") = row("GLCompanyName")
        oResult("Retainer") = u.OverrideNull(row("Retainer"), 0)
        oResult("Closed") = u.OverrideNull(row("Closed"), 0)
        oResult("Template") = u.OverrideNull(row("Template"), 0)

      End If
      Return oResult
    End With
  End Function

#End Region 'Access Functions

#End Region 'Methods

End Class
