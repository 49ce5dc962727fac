' Admin remote calls for the company: reading and storing cloud file server settings, testing Mac,
' Avalara and Slack connections, editing the company's account details and default address, and
' maintaining its credit card processors. Every public method first calls initRequest, which
' unpacks the request into parms and, on failure, hands back the current response untouched.
' Database work shares the one db object, so each command starts with RemoveParameters to clear
' the previous command's parameters. Problems are recorded with appendError instead of being
' thrown, and setResponse builds the reply. Each SQL write is limited to the caller's companyKey.
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin

  Partial Public Class Company
    Inherits GALTEVIO.Framework.RemoteObjectHandler


#Region "Cloud Server Functions"

    ''' <summary>
    ''' Get a list of the temp dirs on the given server
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getServerFolderOptions(ByVal request As ASObject) As ASObject
      If initRequest(request) = False Then Return response

      ' The client's server rows are filled in place and sent back under the same name, so the
      ' caller gets its own rows plus the fetched values.
      Dim servers As Array = CType(parms("servers"), Array)

      For Each server As ASObject In servers
        ' A blank Type becomes 0. A type not listed below is left unchanged but still returned.
        Dim type As Long = OverrideBlank(server("Type"), 0, "")

        Select Case type
          Case GALTEVIO.Framework.WebDAV.ServerType.WebDAV, GALTEVIO.Framework.WebDAV.ServerType.Macserver
            ' A new WebDAV client is built for each server from that row's URL, and the shared
            ' response is passed to it.
            Dim api As GALTEVIO.Framework.WebDAV = New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, OverrideBlank(server("URL")))

            Try
              Dim options As GALTEVIO.Framework.WebDAVServerOptions = api.getServerFolderOptions

              If options IsNot Nothing Then
                ' The fetched options are stored against the server key before being copied into
                ' the row, so the stored record and the returned row agree.
                updateServerFolderOptions(OverrideBlank(server("WebDavServerKey"), 0, ""), options)

                With options
                  server("ClientFolder") = .clientFolder
                  server("ClientSep") = .clientSeparator
                  server("ProjectFolder") = .projectFolder
                  server("ProjectSep") = .projectSeparator
                  server("ServerVersion") = .serverVersion
                End With
              Else
                ' Errors carry the server key so the client can match them to a row; the loop goes
                ' on to the next server.
                appendError("Unable to get the folder options", "server", OverrideBlank(server("WebDavServerKey"), 0, ""))
              End If
            Catch ex As Exception
              ' A connection failure on one server is caught here so the other servers are still
              ' processed.
              appendError("Unable to connect to the server. Error: " & ex.Message, "server", OverrideBlank(server("WebDavServerKey"), 0, ""))
            End Try

          Case GALTEVIO.Framework.WebDAV.ServerType.DropBox
            Dim authToken As String

            If server("Type") = GALTEVIO.Framework.WebDAV.ServerType.DropBox Then
              ' A token already stored is reused; only an empty one is traded for a new token
              ' using PreTokenKey.
              authToken = OverrideBlank(server("AuthToken"))

              'If we don't have an authtoken then get it
              If authToken.Length = 0 Then
                authToken = GALTEVIO.Framework.DropBoxWebDAV.getAuthToken(OverrideBlank(server("PreTokenKey")))
              End If
            End If

            If authToken.Length > 0 Then
              server("AuthToken") = authToken
              db.RemoveParameters()
              db.AddParameter("@authToken", authToken)
              db.AddParameter("@webDavServerKey", OverrideBlank(server("webDavServerKey"), 0, ""))
              db.AddParameter("@companyKey", companyKey)
              ' The token is saved by server key and company key together, so a key from another
              ' company updates no row.
              db.ExecNonQuery(CommandType.Text, "UPDATE tWebDavServer SET AuthToken = @authToken WHERE WebDavServerKey = @webDavServerKey AND CompanyKey = @companyKey", True)
            Else
              appendError("Unable to get Box authorization", "server", OverrideBlank(server("WebDavServerKey"), 0, ""))
            End If
        End Select
      Next

      response("servers") = servers

      Return setResponse()
    End Function

    ''' <summary>
    ''' Test the given Mac server
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function testMac(ByVal request As ASObject) As ASObject
      If initRequest(request) = False Then Return response

      Dim server As ASObject = parms("server")
      ' Only the URL, the Mac server type and the server key are set; every other option is blank.
      ' The WebDAV client is then given the options string rather than a bare URL.
      Dim options As GALTEVIO.Framework.WebDAVServerOptions = New GALTEVIO.Framework.WebDAVServerOptions(OverrideBlank(server("URL")), "", "", "", "", GALTEVIO.Framework.WebDAV.ServerType.Macserver, "", "", "", "", "", OverrideBlank(server("WebDavServerKey"), 0, ""))
      Dim api As GALTEVIO.Framework.WebDAV = New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, options.optionsString)
      Dim result As String

      result = api.testMac()

      ' Only "success", in any letter case, counts as passing; any other text from testMac is
      ' reported as the error.
      If result.ToLower = "success" Then
        response("servers") = "success"
      Else
        appendError(result)
      End If

      Return setResponse()
    End Function

    Public Function getServerVersion(request As ASObject) As ASObject
      If initRequest(request) = False Then Return response

      Dim serverURL As String = OverrideBlank(parms("URL"))
      Dim api As GALTEVIO.Framework.WebDAV = New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, serverURL)

      Try
        ' A failure to read the version becomes an error entry instead of an exception.
        response("serverVersion") = api.getServerVersion()
      Catch ex As Exception
        appendError("Error getting server version: " & ex.Message)
      End Try

      Return setResponse()
    End Function

#End Region

    ''' <summary>
    ''' Load company details like company name/email/phone etc...
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function loadAccountSetup(ByVal request As ASObject) As ASObject
      If initRequest(request, True, False) = False Then Return response

      'Package the setup
      Dim userToken As String = "adminsetup_acctinfo"
      Dim resourceID As String = "Customizations"

      ' The setup is packaged for the account info right and the Customizations resource before
      ' the company data is loaded.
      packageSetup(data, "", userToken, resourceID, "", "")

      'Load company table
      db.RemoveParameters(False)
      db.AddParameter("@CompanyKey", companyKey, 0, 0)
      ' sptOwnerCompanyGet returns two result sets: the company row first, then its addresses.
      ' They are sent back as tCompany and tAddress.
      Dim ds As DataSet = db.ExecuteDataset("sptOwnerCompanyGet")
      Dim dt As DataTable = ds.Tables(0)

      addTable(ds.Tables(0), "tCompany", "")
      addTable(ds.Tables(1), "tAddress", "")

      dt = ds.Tables(0)

      ' This method stamps the end time and returns response directly; it does not call
      ' setResponse.
      setEndTime()
      Return response
    End Function

    ''' <summary>
    ''' Update the contact record.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function updateAccountSetup(ByVal request As ASObject) As ASObject
      If initRequest(request, True, False) = False Then Return response
      ' The account info right is checked after initRequest, and a denied caller is turned away
      ' before anything is written.
      If hasRight("adminsetup_acctinfo", True) = False Then Return setResponseAccessDenied()

      Dim companyInfo As ASObject = CType(parms("company"), ASObject)

      Try
        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        db.AddParameter("@CompanyName", DBValue(companyInfo("CompanyName")), 0, 0)
        db.AddParameter("@WebSite", SqlDbType.VarChar, 100, DBValue(companyInfo("WebSite")), 0, 0)
        db.AddParameter("@Phone", SqlDbType.VarChar, 50, DBValue(companyInfo("Phone")), 0, 0)
        db.AddParameter("@Fax", SqlDbType.VarChar, 50, DBValue(companyInfo("Fax")), 0, 0)
        ' A null Active is sent as 1.
        db.AddParameter("@Active", SqlDbType.TinyInt, 16, OverrideNull(companyInfo("Active"), 1), 0, 0)
        db.AddParameter("@EINNumber", SqlDbType.VarChar, 30, DBValue(companyInfo("EINNumber")), 0, 0)
        db.AddParameter("@BillingAddressKey", SqlDbType.Int, 16, DBValue(companyInfo("BillingAddressKey"), 0), 0, 0)
        db.AddParameter("@StateEINNumber", SqlDbType.VarChar, 30, DBValue(companyInfo("StateEINNumber")), 0, 0)
        ' A blank TimeZoneIndex is sent as 35.
        db.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, OverrideBlank(companyInfo("TimeZoneIndex"), 35, ""), 0, 0)
        ' A blank CountryCode is first made an empty string and then passed through DBValue.
        db.AddParameter("@CountryCode", SqlDbType.Char, 2, DBValue(OverrideBlank(companyInfo("CountryCode"))), 0, 0)
        db.ExecNonQuery("sptCompanyAddressUpdate")
      Catch ex As Exception
        ' A failure in the stored procedure is reported as a row error, and the reply is still
        ' built.
        appendError(ex.Message, "row", "", "")
      End Try

      Return setResponse()
    End Function

    Public Function updateAddressMain(ByVal request As ASObject) As ASObject
      If initRequest(request, True, False) = False Then Return response
      If hasRight("adminsetup_acctinfo", True) = False Then Return setResponseAccessDenied()

      ' CInt throws on a non-numeric AddressKey. There is no Try block here, so that exception
      ' leaves the method.
      Dim addressKey As Integer = CInt(parms("AddressKey"))
      Dim sSQL As String = ""

      db.RemoveParameters(False)
      db.AddParameter("@addressKey", CLng(addressKey), 0, 0)
      db.AddParameter("@companyKey", companyKey, 0, 0)
      ' The update is limited to the caller's company row.
      sSQL = "Update tCompany Set DefaultAddressKey = @addressKey Where CompanyKey = @companyKey"
      db.ExecNonQuery(CommandType.Text, sSQL, True)

      Return setResponse()
    End Function


    ''' <summary>
    ''' Test Slack Auth Code;
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TestSlackAuthCode(ByVal request As ASObject) As ASObject
      If initRequest(request, True, False) = False Then Return response

      ' The Slack client is created with an empty string and is used only to trade the code for a
      ' token.
      Dim oSlack As New GALTEVIO.Framework.SlackConnect("")
      Dim oSlackResponse As GALTEVIO.Framework.SlackResponse
      Dim slackCode As String = OverrideBlank(parms("SlackCode"))

      oSlackResponse = oSlack.slackGetAuthToken(slackCode)

      If oSlackResponse.hasError Then
        appendError(oSlackResponse.errorCode, "row", "", "")
      Else
        ' The access token is only returned to the client in data; this method does not store it.
        data.Add("access_token", oSlackResponse.access_token)
      End If

      Return setResponse()
    End Function


    ''' <summary>
    ''' Remove the Slack integration;
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveSlackIntegration(ByVal request As ASObject) As ASObject
      If initRequest(request, True, False) = False Then Return response

      db.RemoveParameters(False)
      db.AddParameter("@CompanyKey", companyKey, 0, 0)
      ' Removing the integration clears the OAuth token and its expiration to NULL and sets the
      ' refresh token to an empty string.
      db.AddParameter("@SlackBotUserOAuthToken", DBNull.Value, 0, 0)
      db.AddParameter("@SlackBotUserRefreshToken", "", 0, 0)
      db.AddParameter("@SlackBotUserOAuthTokenExpiration", DBNull.Value, 0, 0)
      db.ExecNonQuery("sptPreferenceUpdateSlack")

      Return setResponse()
    End Function

#Region "Avalara"

    Public Function testAvalara(ByVal request As ASObject) As ASObject
      If initRequest(request, True, False) = False Then Return response

      Dim avalara As New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey, 0, False)
      Dim resp As New GALTEVIO.Framework.AvaTaxResponse(Nothing)

      ' ping replaces the placeholder response created above.
      resp = avalara.ping

      If resp.hasError Then
        ' On error, the message is read from the error object nested in the AvaTax reply.
        appendError(resp.resp("error")("message"), "row", "", "")
      Else
        ' authenticated is compared as the string "true", so the reply yields three results:
        ' noauth, failed or success.
        If resp.resp("authenticated") = "true" Then
          db.RemoveParameters(False)
          db.AddParameter("@CompanyKey", companyKey, 0, 0)
          Dim dr As DataRow = db.ExecuteDataRow("sptCompanyGet")

          ' Success also requires the account ID and company code held by the AvaTax object to
          ' equal the values stored on the company row. A valid login with different stored values
          ' gives "failed".
          If dr("AvalaraAccountID") = avalara.accountID And dr("AvalaraCompanyCode") = avalara.companyCode Then
            response("avalaraTest") = "success"
          Else
            response("avalaraTest") = "failed"
          End If
        Else
          response("avalaraTest") = "noauth"
        End If
      End If

      Return setResponse()
    End Function

#End Region

#Region "Credit Card Processors"

    ''' <summary>
    ''' Loads list of Credit Card Processors on the Credit Card Processor page of the admin setup
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function loadCCProcessors(ByVal request As ASObject) As ASObject
      If initRequest(request, True, False) = False Then Return response

      db.RemoveParameters(False)
      db.AddParameter("@CompanyKey", companyKey, 0, 0)
      ' The processor list for this company goes to the client under ccProcessors.
      data.Add("ccProcessors", db.ExecuteDataTable("sptCCProcessorGetList"))

      Return setResponse()
    End Function

    ''' <summary>
    ''' Update Credit Card Processor From Admin Setup
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function updateCCProcessor(ByVal request As ASObject) As ASObject
      If initRequest(request, True, False) = False Then Return response
      If hasRight("adminsetup_globaloptionslists", True) = False Then Return setResponseAccessDenied()

      ' updateDM handles each line by CCProcessorKey. The same item function is passed for both
      ' update callbacks, so new and changed rows both go through sptCCProcessorUpdate, and the
      ' key map it builds is sent back.
      response("keyMap") = updateDM(parms("lines"), "lines", "CCProcessorKey", New GALTEVIO.Framework.DataManager.UpdateMethodCall(AddressOf updateCCProcessorItem), New GALTEVIO.Framework.DataManager.UpdateMethodCall(AddressOf updateCCProcessorItem), New GALTEVIO.Framework.DataManager.DeleteMethodCall(AddressOf deleteCCProcessorItem))

      Return setResponse()
    End Function

    Private Function updateCCProcessorItem(ByVal item As ASObject) As Long
      Dim key As Long = OverrideBlank(item("CCProcessorKey"), 0, "")

      db.RemoveParameters(False)
      ' A blank CCProcessorKey is sent as 0.
      db.AddParameter("@CCProcessorKey", SqlDbType.Int, 16, OverrideBlank(item("CCProcessorKey"), 0, ""), 0, 0)
      db.AddParameter("@CompanyKey", companyKey, 0, 0)
      ' A blank CCProcessorType is sent as 1.
      db.AddParameter("@CCProcessorType", SqlDbType.Int, 16, OverrideBlank(item("CCProcessorType"), 1, ""), 0, 0)
      db.AddParameter("@CCProcessorID", DBValue(item("CCProcessorID")), 0, 0)
      db.AddParameter("@APILoginID", DBValue(item("APILoginID")), 0, 0)
      db.AddParameter("@APITransactionKey", DBValue(item("APITransactionKey")), 0, 0)
      db.AddParameter("@CurrencyID", DBValue(item("CurrencyID")), 0, 0)
      db.AddParameter("@CCCashAccountKey", SqlDbType.Int, 16, OverrideBlank(item("CCCashAccountKey"), 0, ""), 0, 0)
      db.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, OverrideBlank(item("GLCompanyKey"), 0, ""), 0, 0)
      db.ExecNonQuery("sptCCProcessorUpdate")
      ' The stored procedure's return value replaces the incoming key. A negative value means the
      ' save failed, and it is still returned to updateDM.
      key = db.ReturnValue
      If key < 0 Then
        Select Case key
          ' Only -1 gets a message (a duplicate processor). Any other negative value is returned
          ' without an error entry.
          Case -1
            appendError("A duplicate Credit Card Processor is preventing this record from being saved.", "row", "", "")
          Case Else
        End Select
      End If

      Return key
    End Function

    Private Sub deleteCCProcessorItem(ByVal dataItem As ASObject)
      Dim key As Long = OverrideBlank(dataItem("CCProcessorKey"), 0, "")

      db.RemoveParameters(False)
      db.AddParameter("@CompanyKey", companyKey, 0, 0)
      Dim processors As DataTable = db.ExecuteDataTable("sptCCProcessorGetList")
      ' Deletion requires the key to be in this company's own list. A key from another company, or
      ' one not found, is refused before the delete runs. InvariantCulture keeps the filter digits
      ' plain, so key 12 gives "CCProcessorKey = 12".
      If processors Is Nothing OrElse processors.Select("CCProcessorKey = " & key.ToString(System.Globalization.CultureInfo.InvariantCulture)).Length = 0 Then
        appendError("This CC Processor could not be deleted.", "delete", key, "")
        Return
      End If

      db.RemoveParameters(False)
      db.AddParameter("@CCProcessorKey", key, 0, 0)
      db.ExecNonQuery("sptCCProcessorDelete")
      ' A negative return from the delete procedure is reported against the same key.
      If db.ReturnValue < 0 Then
        appendError("This CC Processor could not be deleted.", "delete", key, "")
      End If
    End Sub

#End Region

  End Class

End Namespace
