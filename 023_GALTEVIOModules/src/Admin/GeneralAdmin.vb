' Server-side handlers for a company's file-storage server records, plus the list of write-off
' reasons. Each WebDAV request method calls initRequest first and returns the bare response if
' that fails. It then reads its inputs from parms, reports problems through appendError and
' finishes with setResponse. Server rows are read, saved and cleared through stored procedures and
' a few inline UPDATE statements, and saving goes through updateDM with updateLine and deleteLine
' as its callbacks. WriteOffReason sets up GridEntryBase with its table and key names and supplies
' the get, update and delete procedures.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports Google.Ads.Common
Imports System.Web.UI

Namespace Admin
Public Class WebDAV
	Inherits TransactionEntryBase

    Public Overrides Function getData(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' The client receives this fixed version string with every server list, whatever the
        ' servers contain.
        response("requiredVersion") = "1.0.4.1"

        ' Parameters are cleared before each call so that none left over from an earlier call in
        ' the same request reach sptWebDavServerGetList.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)

        addTable(d.ExecuteDataTable("sptWebDavServerGetList"), "servers")

        Return setResponse()

    End Function

    Function getServerVersion(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim url As String = u.OverrideBlank(parms("URL"))

        ' Only the URL is given here, with blank turned to an empty string, so the version is
        ' asked of whatever server that URL names rather than of a saved record.
        Dim fxw As New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, url)
        Try
            response("serverVersion") = fxw.getServerVersion
        Catch ex As Exception
            appendError("Error getting server version")
        End Try

        Return setResponse()
    End Function

    Function testMac(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim item As ASObject = parms("server")

        ' The options object is built only to produce an options string for the MacLocal type;
        ' everything except the URL and WebDavServerKey is left empty.
        Dim opt As GALTEVIO.Framework.WebDAVServerOptions = New GALTEVIO.Framework.WebDAVServerOptions(u.OverrideBlank(item("URL")), "", "", "", "", GALTEVIO.Framework.WebDAV.ServerType.MacLocal, "", "", "", "", "", u.OverrideBlank(item("WebDavServerKey"), 0))

        Dim fxw As New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, opt.optionsString)

        Dim errMsg As String = fxw.testMac
        ' The match ignores case, so "Success" and "SUCCESS" both pass; any other text goes to the
        ' client as the error message.
        If errMsg.ToLower <> "success" Then
            appendError(errMsg)
        End If

        Return setResponse()
    End Function

    Function getServerFolderOptions(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim servers As Array = parms("servers")
        ' Each entry is updated in place and the whole array is sent back, so the client gets the
        ' refreshed values in its own order. Types not listed in the Select are returned
        ' unchanged.
        For Each server As ASObject In servers
            Dim typ As Long = u.OverrideBlank(server("Type"), 0)
            Select Case typ
                Case GALTEVIO.Framework.WebDAV.ServerType.WebDAV
                    Dim fxw As New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, u.OverrideBlank(server("URL")))
                    Try
                        Dim opt As GALTEVIO.Framework.WebDAVServerOptions = fxw.getServerFolderOptions
                        If Not opt Is Nothing Then
                            ' The folder options are saved before they are copied onto the entry,
                            ' so the stored row and the returned entry hold the same values.
                            updateServerFolderOptions(u.OverrideBlank(server("WebDavServerKey"), 0), opt)
                            With opt
                                server("ClientFolder") = .clientFolder
                                server("ClientSep") = .clientSeparator
                                server("ProjectFolder") = .projectFolder
                                server("ProjectSep") = .projectSeparator
                                server("ServerVersion") = .serverVersion
                            End With
                        Else
                            ' Every per-server error carries "server" and the WebDavServerKey, so
                            ' the client can tie the message to one entry in the array.
                            appendError("Unable to get the folder options", "server", u.OverrideBlank(server("WebDavServerKey"), 0))
                        End If

                    Catch ex As Exception
                        appendError("Unable to connect to the server. Error: " & ex.Message, "server", u.OverrideBlank(server("WebDavServerKey"), 0))
                    End Try

                Case GALTEVIO.Framework.WebDAV.ServerType.Box, GALTEVIO.Framework.WebDAV.ServerType.DropBox

                    Dim ticket As String = ""
                    ' The token lookup runs only for types other than Box. A saved AuthToken is
                    ' reused, and only when it is blank is the PreTokenKey that getPreToken
                    ' returned exchanged for a new one.
                    If server("Type") <> GALTEVIO.Framework.WebDAV.ServerType.Box Then
                        ticket = u.OverrideBlank(server("AuthToken"))
                        If ticket.Length = 0 Then
                            ticket = GALTEVIO.Framework.DropBoxWebDAV.getAuthToken(u.OverrideBlank(server("PreTokenKey")))
                        End If
                    End If
                    If ticket.Length > 0 Then
                        server("AuthToken") = ticket
                        d.RemoveParameters()
                        d.AddParameter("@AuthToken", ticket)
                        d.AddParameter("@CompanyKey", companyKey)
                        ' The token is written back both to the entry and to the row for that key,
                        ' limited to the caller's company.
                        d.ExecNonQuery(CommandType.Text, "UPDATE tWebDavServer SET AuthToken = @AuthToken WHERE WebDavServerKey = " & u.OverrideBlank(server("WebDavServerKey"), 0) & " AND CompanyKey = @CompanyKey")
                    Else
                        appendError("Unable to get Box authorization", "server", u.OverrideBlank(server("WebDavServerKey"), 0))
                    End If

            End Select
        Next
        response("servers") = servers
        Return setResponse()
    End Function

    ''' <summary>
    ''' Only the two folders and two separators are saved. serverVersion in the options is not
    ''' stored here.
    ''' </summary>
    Private Sub updateServerFolderOptions(webDavServerKey As Long, ByRef options As GALTEVIO.Framework.WebDAVServerOptions)
        With options
            d.RemoveParameters()
            d.AddParameter("@WebDavServerKey", webDavServerKey)
            d.AddParameter("@ClientFolder", .clientFolder)
            d.AddParameter("@ClientSep", .clientSeparator)
            d.AddParameter("@ProjectFolder", .projectFolder)
            d.AddParameter("@ProjectSep", .projectSeparator)
            d.ExecNonQuery("sptWebDavServerUpdateServerOptions")
        End With
    End Sub

    Function syncAttachments(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim fxf As New GALTEVIO.Framework.Functions

        ' The options string comes from GetWebDAVServerOptions called with the company key and 0
        ' as its second argument.
        Dim fxw As New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, fxf.GetWebDAVServerOptions(companyKey, 0).optionsString)
        fxw.syncAttachments()
        Return setResponse()
    End Function

    Function renameProjectFolder(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Try

            Dim fxf As New GALTEVIO.Framework.Functions()

            Dim item As ASObject = parms("project")
            Dim projectKey As Long = u.OverrideBlank(item("ProjectKey"), 0)
            Dim projectNumber As String = u.OverrideBlank(item("ProjectNumber"))
            Dim projectName As String = u.OverrideBlank(item("ProjectName"))
            Dim clientCustomerID As String = u.OverrideBlank(item("ClientID"))
            Dim clientName As String = u.OverrideBlank(item("CompanyName"))

            ' Unlike the other handlers, this one passes Nothing in place of response and hands
            ' over the project and client fields one by one.
            Dim fxw As New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, projectKey, projectNumber, projectName, clientCustomerID, clientName, _
                                               fxf.GetWebDAVServerOptions(companyKey, 0).optionsString, 0, 0)
            ' The new folder name is the project number and name joined by " - ", so number 1001
            ' with name Lobby gives "1001 - Lobby". A False result and any exception both become
            ' an error message.
            If Not fxw.projectChanged(projectNumber & " - " & projectName, "", -1) Then
                appendError("Error renaming project folder")
            End If
        Catch ex As Exception
            appendError("Error renaming project folder: " & ex.Message)
        End Try
        Return setResponse()

    End Function

    Public Overrides Function updateData(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim items As ASObject = parms("servers")

        Dim dm As New GALTEVIO.Framework.DataManager(items)
        ' The key map that updateDM returns goes straight to the client. updateLine fills two of
        ' the callback slots and deleteLine the third.
        response("keyMap") = updateDM(dm, "Servers", "WebDavServerKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Normalises and encrypts the fields, saves one server row and returns the value ReturnValue
    ''' holds after sptWebDavServerUpdate runs.
    ''' </summary>
    Private Function updateLine(ByVal item As ASObject) As Long
        Dim typ As Short = u.OverrideBlank(item("Type"), 0)
        Dim rootPath As String = u.OverrideBlank(item("RootPath"))
        ' Backslashes become forward slashes and one leading slash is dropped. "\Docs\A" gives
        ' "Docs/A", "/" gives "", and "//x" gives "/x".
        If rootPath.Length > 0 Then
            rootPath = rootPath.Replace("\", "/")
            If rootPath.StartsWith("/") Then
                If rootPath.Length = 1 Then
                    rootPath = ""
                Else
                    rootPath = rootPath.Substring(1)
                End If
            End If
        End If

        Dim setPassword As Short = u.DBBoolValue(u.OverrideBlank(item("SetPassword"), False))
        Dim password As String = ""
        ' A new password is read and encrypted only when SetPassword is true. @SetPassword is
        ' passed along too, so the procedure can tell a deliberate change from "leave as is".
        If setPassword = 1 Then
            password = u.OverrideBlank(item("NewPassword"))
            If password.Length > 0 Then password = u.Encrypt(password, True)
        End If

        If typ = GALTEVIO.Framework.WebDAV.ServerType.AmazonS3 Then
            Dim AccessKeyID As String = u.OverrideBlank(item("AccessKeyID"))
            Dim SecretAccessKey As String = u.OverrideBlank(item("SecretAccessKey"))
            ' Exactly one of the two keys filled in is an error. When both are filled they are
            ' encrypted together into AuthToken, which then goes through the same @AuthToken
            ' parameter as the other types.
            If (AccessKeyID.Length > 0 And SecretAccessKey.Length = 0) Or _
                    (SecretAccessKey.Length > 0 And AccessKeyID.Length = 0) Then
                appendError("You must enter both an Access Key ID and a Secret Access Key")
            Else
                If AccessKeyID.Length > 0 And SecretAccessKey.Length > 0 Then
                    item("AuthToken") = GALTEVIO.Framework.AmazonWebDAV.encryptAccessKey(AccessKeyID, SecretAccessKey)
                End If
            End If
        End If

        d.RemoveParameters()
        d.AddParameter("@WebDavServerKey", u.OverrideBlank(item("WebDavServerKey"), 0))
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Type", typ)
        d.AddParameter("@URL", u.OverrideBlank(item("URL")).Trim)
        d.AddParameter("@DefaultServer", u.OverrideBlank(item("DefaultServer"), 0))
        d.AddParameter("@Name", u.OverrideBlank(item("Name")))
        d.AddParameter("@RootPath", rootPath)
        d.AddParameter("@UserID", u.DBValue(u.OverrideBlank(item("UserID"))))
        d.AddParameter("@Password", u.DBValue(password))
        d.AddParameter("@SetPassword", setPassword)
        d.AddParameter("@AuthToken", u.DBValue(u.OverrideBlank(item("AuthToken"))))

        d.ExecNonQuery("sptWebDavServerUpdate")
        Dim result As Long = d.ReturnValue
        Select Case result
            ' Negative results are failures: -1 and -2 have messages, and other negative values
            ' add no error. A non-negative result is used as the row's key below.
            Case Is < 0
                Select Case result
                    Case -1
                        appendError("Some Server URLs are blank")
                    Case -2
                        appendError("Name already used on this server")
                End Select
            Case Else
                ' Every type except plain WebDAV takes its folder options from the values the
                ' client entered, using the key just returned, because only WebDAV servers are
                ' queried for them in getServerFolderOptions.
                If typ <> GALTEVIO.Framework.WebDAV.ServerType.WebDAV Then
                    Dim opt As GALTEVIO.Framework.WebDAVServerOptions = New GALTEVIO.Framework.WebDAVServerOptions("", u.OverrideBlank(item("ClientFolder"), 0), u.OverrideBlank(item("ClientSep")), u.OverrideBlank(item("ProjectFolder"), 0), u.OverrideBlank(item("ProjectSep")),
                                                                                                        typ, "", "", "", "", "", result)
                    updateServerFolderOptions(result, opt)
                End If

        End Select
        ' ReturnValue is read again here, after updateServerFolderOptions may have run its own
        ' procedure.
        Return d.ReturnValue
    End Function

    Public Overrides Function deleteData(request As ASObject) As ASObject
    End Function

    Sub deleteLine(ByVal item As ASObject)
        d.RemoveParameters()
        d.AddParameter("@WebDavServerKey", u.OverrideBlank(item("WebDavServerKey"), 0))
        d.ExecNonQuery("sptWebDavServerDelete")
    End Sub

    Function getPreToken(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim item As ASObject = parms("item")
        Dim preTokenKey As String = ""
        ' Only DropBox gets a new pre-token. For any other type an empty string is stored and
        ' returned, replacing the earlier PreTokenKey.
        Select Case u.OverrideBlank(item("Type"), 0)
            Case GALTEVIO.Framework.WebDAV.ServerType.DropBox
                preTokenKey = GALTEVIO.Framework.DropBoxWebDAV.getTicket
        End Select

        d.RemoveParameters()
        d.AddParameter("@PreTokenKey", preTokenKey)
        d.AddParameter("@WebDavServerKey", u.OverrideBlank(item("WebDavServerKey"), 0))
        d.AddParameter("@CompanyKey", companyKey)
        d.ExecNonQuery(CommandType.Text, "UPDATE tWebDavServer SET PreTokenKey = @PreTokenKey WHERE WebDavServerKey = @WebDavServerKey AND CompanyKey = @CompanyKey")

        response("PreTokenKey") = preTokenKey
        Return setResponse()
    End Function

    Function clearAuth(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim servers As Array = parms("servers")
        ' All three token columns are cleared for each listed server, limited to the caller's
        ' company. The array is echoed back as it came in.
        For Each server As ASObject In servers
            d.RemoveParameters()
            d.AddParameter("@WebDavServerKey", u.OverrideBlank(server("WebDavServerKey"), 0))
            d.AddParameter("@CompanyKey", companyKey)
            d.ExecNonQuery(CommandType.Text, "UPDATE tWebDavServer SET PreTokenKey = NULL, AuthToken = NULL, RefreshToken = NULL WHERE WebDavServerKey = @WebDavServerKey AND CompanyKey = @CompanyKey")
        Next
        response("servers") = servers

        Return setResponse()
    End Function

End Class

Public Class WriteOffReason
    Inherits GridEntryBase

    ''' <summary>
    ''' These settings tell GridEntryBase which table, key column and name column this grid edits.
    ''' </summary>
    Sub New()
        MyBase.New()
        tableName = "tWriteOffReason"
        primaryKeyField = "WriteOffReasonKey"
        idField = "ReasonName"
        dataItemParm = "ReasonName"
    End Sub

    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@WriteOffReasonKey", key)
        d.ExecNonQuery("sptWriteOffReasonDelete")
        ' Each negative code names the kind of record that still uses the reason, and the delete
        ' is then reported as failed. Any other return value counts as success.
        Select Case d.ReturnValue
            Case -1
                appendError("This Write Off Reason is assigned to a Time record.", "delete", key)
                Return False
            Case -2
                appendError("This Write Off Reason is assigned to a Misc Cost.", "delete", key)
                Return False
            Case -3
                appendError("This Write Off Reason is assigned to a Voucher Detail.", "delete", key)
                Return False
            Case -4
                appendError("This Write Off Reason is assigned to an Expense Receipt.", "delete", key)
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' The key, 0 by default, is passed straight through and id is not used.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
        d.RemoveParameters()
        d.AddParameter("@WriteOffReasonKey", key)

        Return d.ExecuteDataTable("sptWriteOffReasonGet")
    End Function

    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As Array) As DataSet

    End Function

    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Try
            d.RemoveParameters()
            d.AddParameter("@WriteOffReasonKey", u.OverrideBlank(dataItem("WriteOffReasonKey"), 0))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ReasonName", u.DBValue(dataItem("ReasonName")))
            d.AddParameter("@Description", u.DBValue(dataItem("Description")))
            d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0))
            d.ExecNonQuery("sptWriteOffReasonUpdate")
            Dim result As Long = d.ReturnValue
            ' The key from the procedure is stored in data under primaryKeyField, so a newly added
            ' row carries its new key back.
            data(primaryKeyField) = result
            Return result
        Catch x As Exception
            appendError(x.Message)
            ' Any exception is turned into an error message and a result of -1.
            Return -1
        End Try

    End Function

End Class


End Namespace
