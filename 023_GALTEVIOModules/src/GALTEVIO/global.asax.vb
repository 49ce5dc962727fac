' Runs one-time setup when the web application starts, screens incoming GET requests, and writes
' unhandled errors to a log file. At start it loads TimeZones.xml and TimeZonesExchange.xml into
' application state, then makes a series of edits to Web.config and files\Web.config. Each edit
' has its own Try, so a failing step is logged and the next step still runs. Each config file is
' saved only when a check finds a setting missing, so later restarts leave an already-updated file
' untouched. LogError is the shared sink for start-up failures and for Application_Error.
Imports GALTEVIO.Modules
Imports System.Web
Imports System.Web.Security
Imports System.Xml

Namespace Global.GALTEVIO
Public Class [Global]
	Inherits System.Web.HttpApplication
#Region " Component Designer Generated Code "
	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	'Required by the Component Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  Do not modify it
	'using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wjutil As New GALTEVIO.Framework.Utilities
        ' Both documents are loaded and stored while application state is locked against
        ' concurrent changes. Each path is the mapped application root, passed through
        ' wjutil.EndsWith with a backslash, joined to the file name. The same TimeZones.xml
        ' message is logged whichever of the two loads fails.
        Try
            Application.Lock()
            ' The registration key is reset on every application start.
            Application("AppRegistrationKey") = ""

            Dim xml As New XmlDocument


            xml.Load(wjutil.EndsWith(Server.MapPath(System.Web.HttpContext.Current.Request.ApplicationPath), "\") & "TimeZones.xml")
            Application("xmlTimeZones") = xml
    
            Dim xmlX As New XmlDocument
            xmlX.Load(wjutil.EndsWith(Server.MapPath(System.Web.HttpContext.Current.Request.ApplicationPath), "\") & "TimeZonesExchange.xml")
            Application("xmlTimeZonesExchange") = xmlX

            Application.UnLock()
        Catch ex As Exception
            LogError("Error updating TimeZones.xml: " & ex.Message)
        End Try

        ' The key is added only when absent, so a value already in Web.config is kept; 10000 is
        ' only the value written when the key is missing, and the file is saved only then.
        Try
            Dim WebConfig As System.Configuration.Configuration
            WebConfig = System.Web.Configuration.WebConfigurationManager.OpenWebConfiguration("~")
            With WebConfig
                If .AppSettings.Settings("aspnet:MaxHttpCollectionKeys") Is Nothing Then
                    .AppSettings.Settings.Add("aspnet:MaxHttpCollectionKeys", "10000")
                    .Save(System.Configuration.ConfigurationSaveMode.Modified)
                End If
            End With
        Catch ex As Exception
            LogError("Error updating Web.config for aspnet:MaxHttpCollectionKeys: " & ex.Message)
        End Try

        ' Both root Web.config edits below share xmlSaveFile, so the document is loaded once and
        ' written at most once, after both checks.
        Try
            Dim webconfig_path As String = wjutil.EndsWith(Server.MapPath(System.Web.HttpContext.Current.Request.ApplicationPath), "\") & "Web.config"
            Dim webconfig_xml As New XmlDocument
            webconfig_xml.Load(webconfig_path)

            Dim xmlSaveFile As Boolean = False

            'increase CDav props
            Dim xmlsystemWebServer As XmlNodeList = webconfig_xml.GetElementsByTagName("system.webServer")
            ' Only the first system.webServer element is examined, and within it only the first
            ' handlers element in document order. If either is missing, nothing is added.
            If Not xmlsystemWebServer Is Nothing Then
                If xmlsystemWebServer.Count > 0 Then
                    Dim xmlelemSWS As XmlElement
                    xmlelemSWS = xmlsystemWebServer.Item(0)
                    If Not xmlelemSWS Is Nothing Then
                        Dim xmlhandlers As XmlNodeList = xmlelemSWS.GetElementsByTagName("handlers")
                        If Not xmlhandlers Is Nothing Then
                            If xmlhandlers.Count > 0 Then
                                Dim xmlelemHandlers As XmlElement
                                xmlelemHandlers = xmlhandlers.Item(0)
                                If Not xmlelemHandlers Is Nothing Then
                                    Dim xmlhandlerAdds As XmlNodeList = xmlelemHandlers.GetElementsByTagName("add")
                                    Dim xmlOptionsAdd As Boolean = False
                                    ' Every add element under handlers is checked by its name
                                    ' attribute. Finding CalDAVOptions anywhere among them is what
                                    ' stops a second copy from being appended on the next start.
                                    For Each confItem As XmlElement In xmlhandlerAdds
                                        Dim sVerbName As String = wjutil.XMLGetAttrValue(confItem, "name")
                                        If sVerbName = "CalDAVOptions" Then xmlOptionsAdd = True
                                    Next
                                    If Not xmlOptionsAdd Then
                                        ' The appended entry sends the OPTIONS verb on any path to
                                        ' the WJHttpHandler type through the ISAPI module, and its
                                        ' preCondition limits it to classic pipeline mode, the
                                        ' v4.0 runtime and 64-bit worker processes. xmlSaveFile is
                                        ' set only when the node is actually created.
                                        Dim NewNode As XmlElement = wjutil.XMLAppendChild(webconfig_xml, xmlelemHandlers, "add", "", False)
                                        If Not NewNode Is Nothing Then
                                            wjutil.XMLSetAttrValue(webconfig_xml, NewNode, "name", "CalDAVOptions")
                                            wjutil.XMLSetAttrValue(webconfig_xml, NewNode, "path", "*")
                                            wjutil.XMLSetAttrValue(webconfig_xml, NewNode, "verb", "OPTIONS")
                                            wjutil.XMLSetAttrValue(webconfig_xml, NewNode, "modules", "IsapiModule")
                                            wjutil.XMLSetAttrValue(webconfig_xml, NewNode, "scriptProcessor", "C:\Windows\Microsoft.NET\Framework64\v4.0.30319\aspnet_isapi.dll")
                                            wjutil.XMLSetAttrValue(webconfig_xml, NewNode, "resourceType", "Unspecified")
                                            wjutil.XMLSetAttrValue(webconfig_xml, NewNode, "requireAccess", "Script")
                                            wjutil.XMLSetAttrValue(webconfig_xml, NewNode, "preCondition", "classicMode,runtimeVersionv4.0,bitness64")
                                            wjutil.XMLSetAttrValue(webconfig_xml, NewNode, "type", "GALTEVIO.Framework.CommonFunctions.WJHttpHandler")
                                            xmlSaveFile = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' This path is relative to the document, so it only finds entries when the root
            ' element is configuration. Unlike the handlers step, it visits every matching add
            ' element.
            Dim xmlHttpHandlers As XmlNodeList = webconfig_xml.SelectNodes("configuration/system.web/httpHandlers/add")
            For Each confItem As XmlElement In xmlHttpHandlers
                Dim sVerbName As String = wjutil.XMLGetAttrValue(confItem, "verb")
                ' The verb list is checked case-insensitively by substring and then replaced
                ' whole, not appended to. A verb of "propfind, report" becomes "PROPFIND, REPORT,
                ' PUT, DELETE, OPTIONS", while one that already mentions OPTIONS, or never
                ' mentions PROPFIND, is left alone.
                If sVerbName.ToUpper.IndexOf("PROPFIND") >= 0 Then
                    If sVerbName.ToUpper.IndexOf("OPTIONS") < 0 Then
                        wjutil.XMLSetAttrValue(webconfig_xml, confItem, "verb", "PROPFIND, REPORT, PUT, DELETE, OPTIONS")
                        xmlSaveFile = True
                    End If
                End If
            Next

            If xmlSaveFile Then
                webconfig_xml.Save(webconfig_path)
            End If
        Catch ex As Exception
            LogError("Error updating Web.config for OPTIONS node: " & ex.Message)
        End Try

        Try
            ' This second file lives in the files subfolder and is edited only when it already
            ' exists; a missing file is skipped without any log entry.
            Dim webconfig_path As String = wjutil.EndsWith(Server.MapPath(System.Web.HttpContext.Current.Request.ApplicationPath), "\") & "files\Web.config"
            If IO.File.Exists(webconfig_path) Then
                Dim webconfig_xml As New XmlDocument
                webconfig_xml.Load(webconfig_path)
                Dim xmlSaveFile As Boolean = False

                'set security requestfilter to allow double escape
                Dim xmlsystemWebServer As XmlNodeList = webconfig_xml.GetElementsByTagName("system.webServer")
                If Not xmlsystemWebServer Is Nothing Then
                    If xmlsystemWebServer.Count > 0 Then
                        Dim xmlelemSWS As XmlElement
                        xmlelemSWS = xmlsystemWebServer.Item(0)
                        If Not xmlelemSWS Is Nothing Then
                            ' Only the first security element and its first requestFiltering
                            ' element are used. When requestFiltering exists and allowDoubleEscaping
                            ' is not already true, it is set and the file is saved.
                            Dim xmlSecurity As XmlNodeList = xmlelemSWS.GetElementsByTagName("security")
                            If Not xmlSecurity Is Nothing Then
                                If xmlSecurity.Count > 0 Then
                                    Dim xmlelemSecurity As XmlElement
                                    xmlelemSecurity = xmlSecurity.Item(0)
                                    If Not xmlelemSecurity Is Nothing Then
                                        Dim xmlRequestFiltering As XmlNodeList = xmlelemSecurity.GetElementsByTagName("requestFiltering")
                                        If Not xmlRequestFiltering Is Nothing Then
                                            If xmlRequestFiltering.Count > 0 Then
                                                Dim xmlelemRequestFiltering As XmlElement
                                                xmlelemRequestFiltering = xmlRequestFiltering.Item(0)
                                                ' The comparison ignores case, so an existing value
                                                ' of "True" counts as set and the file is not
                                                ' rewritten. An absent attribute does not equal
                                                ' true, so it gets set.
                                                If Not xmlelemRequestFiltering Is Nothing AndAlso Not String.Equals(xmlelemRequestFiltering.GetAttribute("allowDoubleEscaping"), "true", StringComparison.OrdinalIgnoreCase) Then
                                                    wjutil.XMLSetAttrValue(webconfig_xml, xmlelemRequestFiltering, "allowDoubleEscaping", "true")
                                                    xmlSaveFile = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If xmlSaveFile Then
                    webconfig_xml.Save(webconfig_path)
                End If
            End If
        Catch ex As Exception
            LogError("Error updating WebDAV Web.config: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Appends one line to Errors.wjlog in the folder that Server.MapPath(".") resolves to, and the
    ''' StreamWriter creates the file if it does not exist. Any exception is swallowed, so logging
    ''' never throws back into Application_Start or Application_Error.
    ''' </summary>
    Private Sub LogError(ByVal msg As String)
        Dim outputStream As IO.StreamWriter
        Dim wjutil As New GALTEVIO.Framework.Utilities
        Try
            outputStream = New IO.StreamWriter(wjutil.EndsWith(Server.MapPath("."), "\") & "Errors.wjlog", True)
            outputStream.WriteLine(msg)
            outputStream.Close()
        Catch ex As Exception
        Finally
            outputStream = Nothing
        End Try
    End Sub

	Sub Session_Start(ByVal sender As Object, ByVal e As System.EventArgs)
		' Fires when the session is started

	End Sub

    Sub Application_BeginRequest(ByVal Sender As Object, ByVal e As EventArgs)
        If Request.HttpMethod.ToUpper = "GET" Then
            ' The lower-cased URL is decoded twice so that doubly percent-encoded text is matched
            ' too. For example, "%2569frame" becomes "%69frame" after the first pass and "iframe"
            ' after the second.
            Dim URLContent As String = Server.UrlDecode(Server.UrlDecode(Request.Url.OriginalString.ToLower))
            'the following strip will remove some XSS attacks
            If URLContent.Contains("/files/") = False And URLContent.Contains("/api/") = False Then
                ' Matching is by plain substring over the whole decoded URL, including its query
                ' string. So a GET whose URL contains "description" also matches "script" and gets
                ' the 404.
                If URLContent.Contains("iframe") Or URLContent.Contains("script") Or URLContent.Contains("cookie") Or URLContent.Contains("onload") Or URLContent.Contains("xss") Then
                    'possible SS attack - send 404 to person (we don't want to show any error status to them)
                    Response.StatusCode = 404
                    ' Response.End stops processing here, so the request never reaches its handler
                    ' and the client sees only the 404 status.
                    Response.End()
                Else
                    'continue as normal
                End If
            Else
                'just let files go through as is
            End If
        Else
            'just let POST and PUT actions go through as is (we do protect these elsewhere)
        End If

    End Sub

	Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As System.EventArgs)
		' Fires upon attempting to authenticate the use

	End Sub

	Sub Application_Error(ByVal sender As Object, ByVal e As System.EventArgs)
		' Fires when an error occurs
		Dim objErr As Exception = Server.GetLastError()
        ' The message and stack trace are joined by a carriage return and line feed. If logging
        ' fails, including when GetLastError returns Nothing, the exception is discarded.
        Try
            Dim wjcommon As New GALTEVIO.Framework.Utilities
            Me.LogError("Application_Error: " & objErr.Message & Chr(13) & Chr(10) & objErr.StackTrace)
        Catch ex As Exception
		End Try

	End Sub

	Sub Session_End(ByVal sender As Object, ByVal e As System.EventArgs)
		' Fires when the session ends
	End Sub

	Sub Application_End(ByVal sender As Object, ByVal e As System.EventArgs)
		' Fires when the application ends

	End Sub

End Class
End Namespace
