' Server-side handlers for a company's admin setup: bank connections through the PlaidConnect
' wrapper, links from bank and OFX accounts to GL accounts, a Strata connection test, and WebDAV
' file servers. Most public methods run the same sequence: initRequest, a right check, reading
' values from parms, an ownership check for the record, then calls on the shared data object d,
' with results put in data or added as tables before setResponse builds the reply. Because d keeps
' its parameter list between calls, each query or procedure call clears it first. The update
' methods return a keyMap of old and new keys per row. Failures are added through appendError
' rather than thrown, so a loop can report several rows in one response.
Imports System.Linq
Imports System.Web
Imports GALTEVIO
Imports com.TheSilentGroup.Fluorine
Imports System.Runtime.InteropServices
Imports System.Web.Script.Serialization
Imports nsoftware.InEBank

Namespace WJAPP.Modules.Admin

    Partial Public Class Company
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Plaid Items"

        ''' <summary>
        ''' Removes the connection on the remote side first through removePlaidItem, and deletes the
        ''' local tPlaidItem row only when that call reports no error, so a remote failure leaves
        ''' the local row in place.
        ''' </summary>
        Public Function deletePlaidItem(request As ASObject) As ASObject
            ' When initRequest fails, the response it prepared is returned unchanged and nothing
            ' below runs.
            If Not initRequest(request, True, False) Then Return response
            Dim sessionKey As String
            Dim strSQL As String
            Dim plaidResponse As GALTEVIO.Framework.PlaidResponse
            Dim plaidConnect As GALTEVIO.Framework.PlaidConnect
            Dim plaidItemKey As String

            ' All bank-connection and GL-link handlers in this file that check a right check this
            ' same one.
            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            ' The key is read from parms with 0L as the fallback value, and checkAccess ties it to
            ' the caller before any remote call is made.
            plaidItemKey = u.OverrideBlank(parms("plaidItemKey"), 0L, "")
            If Not checkAccess("tPlaidItem", plaidItemKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            plaidConnect = New GALTEVIO.Framework.PlaidConnect("") : plaidResponse = plaidConnect.removePlaidItem(companyKey, plaidItemKey)
            If plaidResponse.hasError Then

                appendError(plaidResponse.errorMessage, "row", "", "")

            Else

                ' d is shared by every call in this class, so its parameters are cleared before
                ' adding new ones; otherwise the procedure would also get parameters left from an
                ' earlier call.
                d.RemoveParameters(False)
                d.AddParameter("@PlaidItemKey", plaidItemKey, 0, 0)
                d.ExecNonQuery("sptPlaidItemDelete")

                ' A return value below Successful means the delete failed; every failure code gets
                ' the same generic message, because the Select adds nothing for any case.
                If d.ReturnValue < SQLResults.Successful Then

                    appendError("Unable to delete the bank connection", "row", "", "")

                    Select Case d.ReturnValue

                        Case SQLResults.InvalidPrimaryDependency
                        Case Else

                    End Select

                End If

            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Asks the wrapper to refresh the accounts of one connection. Nothing is written locally
        ''' here, and the reply carries only errors, if any.
        ''' </summary>
        Public Function updatePlaidItemAccounts(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim sessionKey As String
            Dim strSQL As String
            Dim plaidResponse As GALTEVIO.Framework.PlaidResponse
            Dim plaidConnect As GALTEVIO.Framework.PlaidConnect
            Dim plaidItemKey As String

            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            plaidItemKey = u.OverrideBlank(parms("plaidItemKey"), 0L, "")
            If Not checkAccess("tPlaidItem", plaidItemKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            plaidConnect = New GALTEVIO.Framework.PlaidConnect("") : plaidResponse = plaidConnect.updatePlaidItemAccounts(plaidItemKey)
            If plaidResponse.hasError Then appendError(plaidResponse.errorMessage, "row", "", "")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Gets a link token for the current user and company from the wrapper and returns it in
        ''' data under "link_token".
        ''' </summary>
        Public Function retrieveLinkToken(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim sessionKey As String
            Dim strSQL As String
            Dim plaidResponse As GALTEVIO.Framework.PlaidResponse
            Dim plaidConnect As GALTEVIO.Framework.PlaidConnect

            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            plaidConnect = New GALTEVIO.Framework.PlaidConnect("") : plaidResponse = plaidConnect.retrieveLinkToken(userKey, companyKey)

            If plaidResponse.hasError Then

                appendError(plaidResponse.errorMessage, "row", "", "")

            Else

                data.Add("link_token", plaidResponse.link_token)

            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Instead of calling checkAccess, this reads the stored access token with a query limited
        ''' to companyKey, so a key from another company returns no row and gets the "not found"
        ''' error.
        ''' </summary>
        Public Function renewPublicToken(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim sessionKey As String
            Dim strSQL As String
            Dim plaidResponse As GALTEVIO.Framework.PlaidResponse
            Dim plaidConnect As GALTEVIO.Framework.PlaidConnect
            Dim plaidItemKey As Long, dr As DataRow

            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            ' plaidItemKey is a Long here, so ToString passes its text form as the query
            ' parameter.
            plaidItemKey = u.OverrideBlank(parms("plaidItemKey"), 0L, "") : d.RemoveParameters(False)
            d.AddParameter("@companyKey", companyKey, 0, 0)
            d.AddParameter("@plaidItemKey", plaidItemKey.ToString(), 0, 0)
            strSQL = "SELECT pi.AccessToken " & _
                     "FROM tPlaidItem pi (nolock) " & _
                     "WHERE pi.PlaidItemKey = @plaidItemKey " & _
                     "AND CompanyKey = @companyKey"
            dr = d.ExecuteDataRow(CommandType.Text, strSQL)
            ' In a single-line If, every statement joined by colons after Then belongs to the If,
            ' so the early Return runs only when no row was found.
            If dr Is Nothing Then appendError("Bank connection not found", "row", "", "") : Return setResponse()

            ' The token is stored encrypted and is decrypted only for this call; the public token
            ' from the reply goes back to the client under "public_token".
            plaidConnect = New GALTEVIO.Framework.PlaidConnect("") : plaidResponse = plaidConnect.renewPublicToken(u.Decrypt(dr("AccessToken"), True, False), companyKey)

            If plaidResponse.hasError Then

                appendError(plaidResponse.errorMessage, "row", "", "")

            Else

                data.Add("public_token", plaidResponse.token)

            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Stores one link failure sent by the client. The optional error and institution objects
        ''' are replaced with blank-field objects when absent, so every lookup below finds its key
        ''' and stores an empty value.
        ''' </summary>
        Public Function addPlaidLinkError(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim plaidError As ASObject
            Dim institution As ASObject

            If parms("plaidError") Is Nothing Then

                plaidError = New ASObject()
                plaidError.Add("display_message", "")
                plaidError.Add("error_code", "")
                plaidError.Add("error_message", "")
                plaidError.Add("error_type", "")
                parms("plaidError") = plaidError

            End If

            ' Only the institution is defaulted; plaidEvent itself must be present, because it is
            ' indexed here and in the parameters below.
            If parms("plaidEvent")("institution") Is Nothing Then

                institution = New ASObject()
                institution.Add("name", "")
                institution.Add("institution_id", "")
                parms("plaidEvent")("institution") = institution

            End If

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@RequestID", u.OverrideBlank(parms("plaidEvent")("request_id")), 0, 0)
            d.AddParameter("@LinkSessionID", u.OverrideBlank(parms("plaidEvent")("link_session_id")), 0, 0)
            d.AddParameter("@InstitutionName", u.OverrideBlank(parms("plaidEvent")("institution")("name")), 0, 0)
            d.AddParameter("@InstitutionID", u.OverrideBlank(parms("plaidEvent")("institution")("institution_id")), 0, 0)
            d.AddParameter("@ErrorCode", u.OverrideBlank(parms("plaidError")("error_code")), 0, 0)
            d.AddParameter("@ErrorMessage", u.OverrideBlank(parms("plaidError")("error_message")), 0, 0)
            d.AddParameter("@ErrorType", u.OverrideBlank(parms("plaidError")("error_type")), 0, 0)
            ' The error time comes from the server clock, converted to UTC, not from the client.
            d.AddParameter("@ErrorDate", Now.ToUniversalTime(), 0, 0)
            d.ExecNonQuery("sptPlaidLinkErrorInsert")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns the company's stored link failures as the table "plaidLinkErrors".
        ''' </summary>
        Public Function getPlaidLinkErrors(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            Me.addTable(d.ExecuteDataTable("sptPlaidLinkErrorList"), "plaidLinkErrors", "")

            Return setResponse()

        End Function

#End Region

        ''' <summary>
        ''' Returns the company's bank connections as the table "plaidItems".
        ''' </summary>
        Public Function getPlaidItems(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim strSQL As String
            Dim dtGroups As DataTable

            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            Me.addTable(d.ExecuteDataTable("sptPlaidItemGet"), "plaidItems", "")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns the accounts of one connection as "plaidItemAccounts", after checkAccess on the
        ''' connection key.
        ''' </summary>
        Public Function getPlaidAccounts(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim strSQL As String, plaidItemKey As Long, dtGroups As DataTable

            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            plaidItemKey = u.OverrideBlank(parms("plaidItemKey"), 0L, "")
            If Not checkAccess("tPlaidItem", plaidItemKey.ToString(), "", True, False, False, "") Then Return setResponseAccessDenied()
            d.RemoveParameters(False)
            d.AddParameter("@PlaidItemKey", plaidItemKey, 0, 0)
            Me.addTable(d.ExecuteDataTable("sptPlaidItemAccounts"), "plaidItemAccounts", "")

            Return setResponse()

        End Function

        '==========================================================
        ' GLAccountLinks
        '==========================================================
        Public Function updatePlaidGLAccountLinks(request As ASObject) As ASObject
            ' Handles deletedLines before lines. Every row is checked with isCompanyPlaidAccount,
            ' and the first row that fails ends the call with access denied; rows handled before
            ' that point have already been written.
            If Not initRequest(request, True, False) Then Return response
            Dim updateQueue As Array, deleteQueue As Array
            Dim obj As ASObject, newKey As String
            Dim plaidAccountKey As Long, plaidAccountLinkKey As Long, glAccountKey As Long
            Dim keyList As New ArrayList()
            Dim objKeyMap As ASObject

            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()


            updateQueue = CType(parms("lines"), Array)
            deleteQueue = CType(parms("deletedLines"), Array)

            ' A deleted line removes the bank account record itself through sptPlaidAccountDelete.
            ' Rows with a key of 0 or less are skipped, and a deleted key maps to itself in
            ' keyMap.
            For Each obj In deleteQueue
                plaidAccountKey = u.OverrideBlank(obj("PlaidAccountKey"), 0L, "")
                If plaidAccountKey > 0 Then
                    ' Passing 0 as the link key makes the ownership query check only the account,
                    ' not a link.
                    If Not isCompanyPlaidAccount(plaidAccountKey, 0) Then Return setResponseAccessDenied()
                    d.RemoveParameters(False)
                    d.AddParameter("@PlaidAccountKey", plaidAccountKey, 0, 0)
                    d.ExecNonQuery("sptPlaidAccountDelete")
                    objKeyMap = New ASObject()
                    objKeyMap("NewKey") = plaidAccountKey
                    objKeyMap("OldKey") = plaidAccountKey
                    keyList.Add(objKeyMap)
                End If
            Next

            For Each obj In updateQueue
                plaidAccountLinkKey = u.OverrideBlank(obj("PlaidAccountLinkKey"), 0L, "")
                plaidAccountKey = u.OverrideBlank(obj("PlaidAccountKey"), 0L, "")
                glAccountKey = u.OverrideBlank(obj("GLAccountKey"), 0L, "")
                ' When the row carries a saved link key, the query also requires that link to
                ' belong to this account.
                If Not isCompanyPlaidAccount(plaidAccountKey, plaidAccountLinkKey) Then Return setResponseAccessDenied()

                ' A saved link whose GL account was cleared is deleted instead of updated. For
                ' example, link 15 with GL 0 is deleted and maps 15 to 15, while link 0 with GL 0
                ' falls through to the update call.
                If plaidAccountLinkKey > 0 And glAccountKey = 0 Then

                    d.RemoveParameters(False)
                    d.AddParameter("@PlaidAccountLinkKey", plaidAccountLinkKey, 0, 0)
                    d.ExecNonQuery("sptPlaidAccountLinkDelete")
                    objKeyMap = New ASObject()
                    objKeyMap("NewKey") = plaidAccountLinkKey
                    objKeyMap("OldKey") = plaidAccountLinkKey
                    keyList.Add(objKeyMap)

                Else

                    ' Covers both new links (key 0) and changes to existing ones; on success the
                    ' procedure's return value is sent back as NewKey. For example, a new row
                    ' returning 42 maps OldKey 0 to NewKey 42.
                    d.RemoveParameters(False)
                    d.AddParameter("@PlaidAccountLinkKey", plaidAccountLinkKey, 0, 0)
                    d.AddParameter("@GLAccountKey", glAccountKey, 0, 0)
                    d.AddParameter("@PlaidAccountKey", plaidAccountKey, 0, 0)
                    d.ExecNonQuery("sptPlaidAccountLinkUpdate")
                    If d.ReturnValue < SQLResults.Successful Then
                        Select Case d.ReturnValue
                            ' Known failure codes are reported against this row's key in
                            ' "companyConnections", and the loop goes on with the next row. A
                            ' failed row gets no keyMap entry.
                            Case SQLResults.InvalidPrimaryDependency : appendError(SQLResults.InvalidPrimaryDependency, "row", plaidAccountLinkKey, "companyConnections")
                            Case SQLResults.InvalidForeignDependency : appendError(SQLResults.InvalidForeignDependency, "row", plaidAccountLinkKey, "companyConnections")
                        End Select
                    Else
                        objKeyMap = New ASObject()
                        objKeyMap("NewKey") = d.ReturnValue
                        objKeyMap("OldKey") = plaidAccountLinkKey
                        keyList.Add(objKeyMap)
                    End If

                End If

            Next

            ' keyMap holds one entry per deleted row and per successful update or unlink, so the
            ' client can swap its keys for the stored ones.
            data("keyMap") = keyList.ToArray()

            Return setResponse()

        End Function

        ' The account must be of a bank connection of this company, and a link key must be a link of that account.
        Private Function isCompanyPlaidAccount(plaidAccountKey As Long, plaidAccountLinkKey As Long) As Boolean
            ' This clears and replaces d's parameters, so callers build their own parameter list
            ' only after it returns, as both loops in updatePlaidGLAccountLinks do.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@PlaidAccountKey", plaidAccountKey, 0, 0)
            d.AddParameter("@PlaidAccountLinkKey", plaidAccountLinkKey, 0, 0)
            ' The join to tPlaidItem reaches CompanyKey. "@PlaidAccountLinkKey <= 0" skips the
            ' link test for new rows and deletes, and the method returns true when any row is
            ' found.
            Return d.ExecuteDataRow(CommandType.Text, "SELECT pa.PlaidAccountKey FROM tPlaidAccount pa (nolock) " & _
                "JOIN tPlaidItem pi (nolock) ON pi.PlaidItemKey = pa.PlaidItemKey " & _
                "WHERE pa.PlaidAccountKey = @PlaidAccountKey AND pi.CompanyKey = @CompanyKey " & _
                "AND (@PlaidAccountLinkKey <= 0 OR EXISTS (SELECT 1 FROM tPlaidAccountLink pal (nolock) WHERE pal.PlaidAccountLinkKey = @PlaidAccountLinkKey AND pal.PlaidAccountKey = pa.PlaidAccountKey))") IsNot Nothing
        End Function

        ''' <summary>
        ''' Returns the company's OFX account-to-GL links as the table "ofxAccounts".
        ''' </summary>
        Public Function getOFXGLAccountLinks(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim strSQL As String

            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            Me.addTable(d.ExecuteDataTable("sptOFXGLAccountLinkGetList"), "ofxAccounts", "")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Ownership is not checked per row here; companyKey is passed to the delete and update
        ''' procedures instead. Every row in lines goes to the update procedure, with no unlink
        ''' branch for a GL key of 0.
        ''' </summary>
        Public Function updateOFXGLAccountLinks(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim updateQueue As Array, deleteQueue As Array
            Dim obj As ASObject, newKey As String
            Dim ofxGLAccountLinkKey As Long, glAccountKey As Long
            Dim keyList As New ArrayList()
            Dim objKeyMap As ASObject

            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            updateQueue = CType(parms("lines"), Array)
            deleteQueue = CType(parms("deletedLines"), Array)

            ' Rows with a key of 0 or less are skipped; each deleted key maps to itself in keyMap.
            For Each obj In deleteQueue
                ofxGLAccountLinkKey = u.OverrideBlank(obj("OFXGLAccountLinkKey"), 0L, "")
                If ofxGLAccountLinkKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@OFXGLAccountLinkKey", ofxGLAccountLinkKey, 0, 0)
                    d.AddParameter("@CompanyKey", companyKey, 0, 0)
                    d.ExecNonQuery("sptOFXGLAccountLinkDelete")
                    objKeyMap = New ASObject()
                    objKeyMap("NewKey") = ofxGLAccountLinkKey
                    objKeyMap("OldKey") = ofxGLAccountLinkKey
                    keyList.Add(objKeyMap)
                End If
            Next

            For Each obj In updateQueue

                ofxGLAccountLinkKey = u.OverrideBlank(obj("OFXGLAccountLinkKey"), 0L, "")
                glAccountKey = u.OverrideBlank(obj("GLAccountKey"), 0L, "")

                d.RemoveParameters(False)
                d.AddParameter("@OFXGLAccountLinkKey", ofxGLAccountLinkKey, 0, 0)
                d.AddParameter("@GLAccountKey", glAccountKey, 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                ' FID, intuBid and CCACCTTO are read from each row with an empty string as the
                ' fallback; the client's field name intuBid differs in case from the parameter
                ' name.
                d.AddParameter("@FID", u.OverrideBlank(obj("FID"), ""), 0, 0)
                d.AddParameter("@IntuBid", u.OverrideBlank(obj("intuBid"), ""), 0, 0)
                d.AddParameter("@CCACCTTO", u.OverrideBlank(obj("CCACCTTO"), ""), 0, 0)
                d.ExecNonQuery("sptOFXGLAccountLinkUpdate")
                ' Only InvalidPrimaryDependency adds a message. Any other negative code adds none,
                ' and the row is left out of keyMap either way.
                If d.ReturnValue < SQLResults.Successful Then
                    Select Case d.ReturnValue
                        Case SQLResults.InvalidPrimaryDependency : appendError(SQLResults.InvalidPrimaryDependency, "row", ofxGLAccountLinkKey, "companyConnections")
                    End Select
                Else
                    objKeyMap = New ASObject()
                    objKeyMap("NewKey") = d.ReturnValue
                    objKeyMap("OldKey") = ofxGLAccountLinkKey
                    keyList.Add(objKeyMap)
                End If
            Next

            data("keyMap") = keyList.ToArray()


            Return setResponse()

        End Function

        ''' <summary>
        ''' Builds StrataConnect from the order API subscription key and application key in parms,
        ''' then tests with a second pair, SubscriptionKey and ApplicationKey. A failed initRequest
        ''' returns setResponse() here rather than response.
        ''' </summary>
        Public Function testStrataConnection(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return setResponse()
            Dim strataResponse As GALTEVIO.Framework.StrataResponse
            Dim strataConnect As GALTEVIO.Framework.StrataConnect
            Dim subscriptionKey As String
            Dim baseURI As String
            Dim appKey As String

            subscriptionKey = u.OverrideBlank(parms("StrataOrderAPISubscriptionKey"))
            appKey = u.OverrideBlank(parms("StrataAPIApplicationKey"))

            Try

                ' Catch blocks are tried in order, so StrataException must come before the general
                ' Exception; both report the message as a row error and return.
                strataConnect = New GALTEVIO.Framework.StrataConnect(subscriptionKey, appKey)

                strataResponse = strataConnect.testConnection(u.OverrideBlank(parms("SubscriptionKey")), u.OverrideBlank(parms("ApplicationKey")))

            Catch ex As GALTEVIO.Framework.StrataException
                appendError(ex.Message, "row", "", "")
                Return setResponse()
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
                Return setResponse()
            End Try

            ' This line is reached only when the Try block finished, since both Catch blocks
            ' return, so strataResponse has been set.
            If strataResponse.hasError Then

                appendError(strataResponse.errorMessage, "row", "", "")

            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Cleans up the root path, optionally encrypts a new password, builds an AuthToken for S3
        ''' servers, saves through sptWebDavServerUpdate, stores folder options for non-zero types,
        ''' and always returns the refreshed server list.
        ''' </summary>
        Public Function updateWebDavServer(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim webdavServer As ASObject, strSQL As String
            Dim intType As Short, strRootPath As String
            Dim intSetPassword As Short, strNewPassword As String
            Dim strError As String, strAccessKeyID As String, strSecretAccessKey As String
            Dim webDavServerKey As Long

            If Not hasRight("adminsetup_globaloptions", True) Then Return setResponseAccessDenied()

            webdavServer = CType(parms("server"), ASObject)
            If Not checkAccess("tWebDavServer", u.OverrideBlank(webdavServer("WebDavServerKey"), 0L, ""), "", True, False, False, "") Then Return setResponseAccessDenied()

            intType = u.OverrideBlank(webdavServer("Type"), 0L, "")

            ' Backslashes become slashes and one leading slash is removed. For example
            ' "\docs\files" becomes "docs/files", "\" becomes "", and "//a" keeps one slash as
            ' "/a".
            strRootPath = u.OverrideBlank(webdavServer("RootPath"))
            If strRootPath.Length > 0 Then

                strRootPath = strRootPath.Replace("\", "/")

                If strRootPath.StartsWith("/") Then

                    If strRootPath.Length = 1 Then
                        strRootPath = ""
                    Else
                        strRootPath = strRootPath.Substring(1)
                    End If

                End If

            End If

            ' The flag is turned into a number compared with 1. A new password is encrypted only
            ' when the flag is 1 and the password is non-empty; otherwise an empty string is
            ' passed.
            intSetPassword = u.DBBoolValue(u.OverrideBlank(webdavServer("SetPassword"), False, ""))
            strNewPassword = ""
            If intSetPassword = 1 Then

                strNewPassword = u.OverrideBlank(webdavServer("NewPassword"))
                If strNewPassword.Length > 0 Then
                    strNewPassword = u.Encrypt(strNewPassword, True, False, False)
                End If

            End If

            ' For S3, the two keys must both be given or both be blank. Only one stops the save
            ' with an error; both replace AuthToken in the server object; neither keeps the
            ' AuthToken the client sent.
            If intType = GALTEVIO.Framework.WebDAV.ServerType.AmazonS3 Then

                strAccessKeyID = u.OverrideBlank(webdavServer("AccessKeyID"))
                strSecretAccessKey = u.OverrideBlank(webdavServer("SecretAccessKey"))

                If (strAccessKeyID.Length > 0 And strSecretAccessKey.Length = 0) Or (strSecretAccessKey.Length > 0 And strAccessKeyID.Length = 0) Then

                    appendError("You must enter both an Access Key ID and a Secret Access Key", "row", "", "")
                    Return setResponse()

                Else

                    If strAccessKeyID.Length > 0 And strSecretAccessKey.Length > 0 Then

                        webdavServer("AuthToken") = GALTEVIO.Framework.AmazonWebDAV.encryptAccessKey(strAccessKeyID, strSecretAccessKey)

                    End If

                End If

            End If

            d.RemoveParameters(False)
            d.AddParameter("@WebDavServerKey", u.OverrideBlank(webdavServer("WebDavServerKey"), 0L, ""), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@Type", intType, 0, 0)
            d.AddParameter("@URL", u.OverrideBlank(webdavServer("URL")).Trim(), 0, 0)
            d.AddParameter("@DefaultServer", u.OverrideBlank(webdavServer("DefaultServer"), 0L, ""), 0, 0)
            d.AddParameter("@Name", u.OverrideBlank(webdavServer("Name")), 0, 0)
            d.AddParameter("@RootPath", strRootPath, 0, 0)
            d.AddParameter("@UserID", u.DBValue(u.OverrideBlank(webdavServer("UserID"))), 0, 0)
            d.AddParameter("@Password", u.DBValue(strNewPassword), 0, 0)
            d.AddParameter("@SetPassword", intSetPassword, 0, 0)
            ' AuthToken is read back from the server object, so a token built in the S3 block
            ' above is the one saved.
            d.AddParameter("@AuthToken", u.DBValue(u.OverrideBlank(webdavServer("AuthToken"))), 0, 0)
            d.AddParameter("@AmazonLambdaFunction", u.OverrideBlank(webdavServer("AmazonLambdaFunction")), 0, 0)

            d.ExecNonQuery("sptWebDavServerUpdate")

            ' The return value is either a negative failure code or the saved server's key, which
            ' the folder options below need.
            webDavServerKey = d.ReturnValue

            If webDavServerKey < SQLResults.Successful Then

                ' InvalidPrimaryDependency and InvalidForeignDependency get their own messages
                ' here; any other negative code adds no message.
                Select Case webDavServerKey
                    Case SQLResults.InvalidPrimaryDependency
                        appendError("Some Server URLs are blank", "row", "", "")
                    Case SQLResults.InvalidForeignDependency
                        appendError("Name already used on this server", "row", "", "")
                End Select

            Else

                ' Folder options are stored only for a non-zero type. The options object is filled
                ' with blanks for the fields this path does not use, and only the folder and
                ' separator values are saved.
                If intType <> 0 Then

                    updateServerFolderOptions(webDavServerKey, New GALTEVIO.Framework.WebDAVServerOptions("", u.OverrideBlank(webdavServer("ClientFolder"), 0L, ""), u.OverrideBlank(webdavServer("ClientSep")), u.OverrideBlank(webdavServer("ProjectFolder"), 0L, ""), u.OverrideBlank(webdavServer("ProjectSep")), CType(intType, GALTEVIO.Framework.WebDAV.ServerType), "", "", "", "", "", webDavServerKey))

                End If

            End If

            ' The list is reloaded even after a failed save, so the client gets the current
            ' servers along with any error.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            addTable(d.ExecuteDataTable("sptWebDavServerGetList"), "servers", "")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Copies the client and project folder values and their separators into
        ''' sptWebDavServerUpdateServerOptions. The options argument is ByRef but is not reassigned
        ''' here.
        ''' </summary>
        Private Sub updateServerFolderOptions(webDavServerKey As Long, ByRef options As GALTEVIO.Framework.WebDAVServerOptions)

            With options

                d.RemoveParameters(False)
                d.AddParameter("@WebDavServerKey", webDavServerKey, 0, 0)
                d.AddParameter("@ClientFolder", .clientFolder, 0, 0)
                d.AddParameter("@ClientSep", .clientSeparator, 0, 0)
                d.AddParameter("@ProjectFolder", .projectFolder, 0, 0)
                d.AddParameter("@ProjectSep", .projectSeparator, 0, 0)
                d.ExecNonQuery("sptWebDavServerUpdateServerOptions")

            End With

        End Sub

        ''' <summary>
        ''' Deletes one server after the right check and checkAccess on its key; the procedure's
        ''' return value is not read, so the reply has no result beyond access errors.
        ''' </summary>
        Public Function deleteWebDavServer(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim webdavServerKey As Long

            If Not hasRight("adminsetup_globaloptions", True) Then Return setResponseAccessDenied()

            webdavServerKey = u.OverrideBlank(parms("WebDavServerKey"), 0L, "")
            If Not checkAccess("tWebDavServer", webdavServerKey, "", True, False, False, "") Then Return setResponseAccessDenied()
            d.RemoveParameters(False)
            d.AddParameter("@WebDavServerKey", webdavServerKey, 0, 0)
            d.ExecNonQuery("sptWebDavServerDelete")

            Return setResponse()

        End Function


    End Class

End Namespace
