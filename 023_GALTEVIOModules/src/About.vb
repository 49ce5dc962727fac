' Serves two remote calls about the server. One reports the assembly version, the caller's Active
' flag and licence limits read from an encrypted registration setting. The other fetches release
' notes by posting an XML-wrapped SQL request to a remote utilities service and returning the
' first table it sends back. Both follow the handler pattern: if initRequest fails the call
' returns at once, results go into the shared response object, failures add error rows through
' appendError, and setEndTime runs before returning.
Imports GALTEVIO.Framework
Imports System.Xml
Imports com.TheSilentGroup.Fluorine
Public Class About
     Inherits RemoteObjectHandler
    Public Function getVersion(ByVal request As ASObject) As ASObject
        Try
            If initRequest(request, False, False) = False Then Return response

            userKey = OverrideBlank(parms("UserKey"), 0, "")
            ' Calls the shared parameterless overload below, not this method recursively.
            response("Version") = getVersion()

            Dim f As Functions = New Functions
            Dim fg As DataRow = f.GetUserRow(userKey)
            ' Active is added only when a user row exists, and a null value becomes 0.
            If Not fg Is Nothing Then
                response("Active") = OverrideNull(fg("Active"), 0)
            End If

            Dim e As Encryptor = New Encryptor
            Dim decString As String = e.Decrypt(GetAppSetting("RegistrationKey"), "YOUR_REGISTRATION_KEY_PASSWORD", True)
            ' The decrypted setting is pipe-delimited, and only fields 1 and 4 are read.
            Dim vals() As String = decString.Split("|"c)
            ' At least five fields are needed so that index 4 exists. For example "a|10|b|c|d"
            ' gives MaxUsers "10" and StopWorking "d", while a field 1 of 0 or blank adds neither.
            If vals.Length > 4 Then
                If OverrideBlank(vals(1), 0, "") > 0 Then
                    response("StopWorking") = vals(4)
                    response("MaxUsers") = vals(1)
                End If
            End If

        Catch ex As Exception
            ' Any exception keeps whatever fields were already set and adds one error row.
            appendError("The system was not able to retrieve the Server Version", "row", "", "")
        End Try
        setEndTime()
        Return response
    End Function

    Public Shared Function getVersion() As String
        Try
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString
        Catch ex As Exception
            ' Returns fallback text instead of throwing, so the version field is always filled.
            Return "Version could not be retreived"
        End Try
    End Function

    Public Function getReleaseNotes(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response

        Dim ds As DataSet
        Dim xml As Chilkat.Xml
        xml = New Chilkat.Xml
        xml.LoadXml("<Request Authentication=""YOUR_AUTHENTICATION_TOKEN"" Procedure=""SQL"" Action='ReturnData'></Request>")
        Dim xmlSql As Chilkat.Xml
        ' The stored-procedure call becomes a CDATA child of the request envelope.
        xmlSql = xml.NewChild("SQL", "exec sptReleaseDetailGetListForAboutWindow")
        xmlSql.Cdata = True

        Dim resXml As Chilkat.Xml = New Chilkat.Xml


        Try
            resXml.LoadXml(CStr(HTTPService.Send("http://admin.evrebex.example/services/utilities.aspx", "xml=" & xml.GetXml, HTTPService.HTTPMethod.HTTP_POST, "", "", False, "", "", False, True, True, True)))
            If resXml Is Nothing Then
                setEndTime()
                ' The numbered messages (1) to (5) show which parsing stage failed.
                appendError("Unable to get release note information from the Evrebex server (1)", "row", "", "")
                Return response

            End If
            If resXml.NumChildren = 0 Then
                setEndTime()
                appendError("Unable to get release note information from the Evrebex server (2)", "row", "", "")
                Return response

            End If

            Dim data As Chilkat.Xml
            data = resXml.GetChildWithTag("Data")
            If IsNothing(data) Then
                setEndTime()
                appendError("Unable to get release note information from the Evrebex server (3)", "row", "", "")
                Return response

            End If
            Dim table As Chilkat.Xml
            table = data.GetChildWithTag("Table")
            If IsNothing(table) Then
                setEndTime()
                appendError("Unable to get release note information from the Evrebex server (4)", "row", "", "")
                Return response

            End If
            ds = New DataSet()
            ' Only the Table element is re-parsed, and its first DataTable is returned under the
            ' name "table".
            ds.ReadXml(New System.IO.StringReader(table.GetXml))
            If ds.Tables.Count > 0 Then
                addTable(ds.Tables(0), "table", "")
            Else
                setEndTime()
                appendError("Unable to get release note information from the Evrebex server (5)", "row", "", "")
                Return response

            End If


        Catch ex As Exception
            setEndTime()
            ' Logs the raw response XML to help diagnose a reply that could not be parsed.
            logError("Error Loading Release Notes " & resXml.GetXml)
            appendError("Unable to get release note information from the Evrebex server", "row", "", "")
            Return response
        End Try


        setEndTime()
        Return response
    End Function


End Class
