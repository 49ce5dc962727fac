Imports System.IO
Imports System.Web
Imports System.Web.SessionState
Imports System.Configuration
Imports System.Web.Configuration
Imports System.Xml
Imports GALTEVIO.Framework
Imports System.Configuration.ConfigurationManager
Imports WJAPP.Framework.LookupUtils

Namespace WJAPP
Public Class [Global]
	Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  Do not modify it
	'using the code editor.
	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

	Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the application is started
		Dim u As New GALTEVIO.Framework.Utilities
		' A failure loading TimeZones.xml also skips TimeZonesExchange.xml, because both loads
		' share this Try.
		Try
			Application.Lock()
			Application("AppRegistrationKey") = ""

			'timezones.xml
			Dim x As New XmlDocument
			x.Load(u.EndsWith(Server.MapPath(HttpContext.Current.Request.ApplicationPath), "\") & "TimeZones.xml")
			Application("xmlTimeZones") = x

			'This xml is used to conver the timezones retrieved from the exchange server to specific timezones in windows ocs.xml
			Dim xx As New XmlDocument
			xx.Load(u.EndsWith(Server.MapPath(HttpContext.Current.Request.ApplicationPath), "\") & "TimeZonesExchange.xml")
			Application("xmlTimeZonesExchange") = xx

			Application.UnLock()
		Catch ex As Exception
			'just continue, the xml file may just be in use.
			LogError("Error updating TimeZones.xml: " & ex.Message)
		End Try
		'This Try writes to web.config to allow very large web service calls for things like pushing time streams from ODKCollect
		'https://msdn.microsoft.com/en-us/library/system.web.httpapplication.application_start(v=vs.71).aspx
		Try
			Dim webconfigContexIn As System.Configuration.Configuration = _
				System.Web.Configuration.WebConfigurationManager.OpenWebConfiguration("~")
			Dim webConfig As System.Configuration.Configuration = _
				webconfigContexIn
			' The key is added only when it is missing, so a value already set in web.config is
			' kept, and the file is saved only then.
			If webConfig.AppSettings.Settings("aspnet:MaxHttpCollectionKeys") Is Nothing Then
				'Add <add key="aspnet:MaxHttpCollectionKeys" value="10000"></add> under <appSettings> and has access to modify file
				webConfig.AppSettings.Settings.Add("aspnet:MaxHttpCollectionKeys", "10000")
				'Save Values
				webConfig.Save(System.Configuration.ConfigurationSaveMode.Modified)
			End If
			webConfig = Nothing
		Catch ex As Exception
			LogError("Error updating Web.config for aspnet:MaxHttpCollectionKeys: " & ex.Message)
		End Try
		'Update Web.config for Calendar CalDAV support
		Try
			Dim webconfigContext As String = u.EndsWith(Server.MapPath(HttpContext.Current.Request.ApplicationPath), "\") & "Web.config"
			Dim a As New XmlDocument
			a.Load(webconfigContext)
			Dim optRequiresUpdate As Boolean = False
			' Only the first system.webServer element and its first handlers element are examined.
			Dim l As XmlNodeList = a.GetElementsByTagName("system.webServer")
			If Not l Is Nothing Then
				If l.Count > 0 Then
					Dim cSystemWS As XmlElement = l(0)
					If Not cSystemWS Is Nothing Then
						'should be in system.webserver handlers add - 
						'<add name="CalDAVOptions" path="*" verb="OPTIONS" modules="IsapiModule" scriptProcessor="C:\Windows\Microsoft.NET\Framework64\v4.0.30319\aspnet_isapi.dll" resourceType="Unspecified" requireAccess="Script" preCondition="classicMode,runtimeVersionv4.0,bitness64" type="GALTEVIO.Framework.CommonFunctions.WJHttpHandler" />
						'Only add NO OMPTION
						Dim cHandla As XmlNodeList = cSystemWS.GetElementsByTagName("handlers")
						If Not cHandla Is Nothing Then
							If cHandla.Count > 0 Then
								Dim cHandlas As XmlElement = cHandla(0)
								If Not cHandlas Is Nothing Then
									Dim cAdds As XmlNodeList = cHandlas.GetElementsByTagName("add")
									Dim cOptExist As Boolean = False
									' The handler is matched by its name attribute alone, so
									' repeated starts never add a second CalDAVOptions entry.
									For Each cAdd As XmlElement In cAdds
										If u.XMLGetAttrValue(cAdd, "name") = "CalDAVOptions" Then
											cOptExist = True
										End If
									Next
									If Not cOptExist Then
										Dim newHndlas As XmlElement = u.XMLAppendChild(a, cHandlas, "add", "", False)
										If Not newHndlas Is Nothing Then
											u.XMLSetAttrValue(a, newHndlas, "name", "CalDAVOptions")
											u.XMLSetAttrValue(a, newHndlas, "path", "*")
											u.XMLSetAttrValue(a, newHndlas, "verb", "OPTIONS")
											u.XMLSetAttrValue(a, newHndlas, "modules", "IsapiModule")
											u.XMLSetAttrValue(a, newHndlas, "scriptProcessor", "C:\Windows\Microsoft.NET\Framework64\v4.0.30319\aspnet_isapi.dll")
											u.XMLSetAttrValue(a, newHndlas, "resourceType", "Unspecified")
											u.XMLSetAttrValue(a, newHndlas, "requireAccess", "Script")
											u.XMLSetAttrValue(a, newHndlas, "preCondition", "classicMode,runtimeVersionv4.0,bitness64")
											u.XMLSetAttrValue(a, newHndlas, "type", "GALTEVIO.Framework.CommonFunctions.WJHttpHandler")
											optRequiresUpdate = True
										End If
									End If
								End If
							End If
						End If
					End If
				End If
			End If
			'Add PROPFIND and REPORT to add httphandler verbs - <add path="*.csv" verb="PROPFIND, PUT, DELETE" type="GALTEVIO.Framework.CommonFunctions.WJHttpHandler" />
			Dim addNodes As XmlNodeList = a.SelectNodes("configuration/system.web/httpHandlers/add")
			For Each vrbadd As XmlElement In addNodes
				Dim tmpVerb As String = u.XMLGetAttrValue(vrbadd, "verb")
				' The verb match ignores case. A matching handler has its whole verb list replaced
				' with the fixed list, so other verbs it had are dropped.
				If tmpVerb.ToUpper.IndexOf("PROPFIND") >= 0 Then
					'is found
					If tmpVerb.ToUpper.IndexOf("OPTIONS") < 0 Then
						'Needs the OPTIONS option
						u.XMLSetAttrValue(a, vrbadd, "verb", "PROPFIND, REPORT, PUT, DELETE, OPTIONS")
						optRequiresUpdate = True
					End If
				End If
			Next
			' Saving only on change keeps each start from rewriting Web.config, which would itself
			' restart the application.
			If optRequiresUpdate Then
				a.Save(webconfigContext)
			End If
		Catch ex As Exception
			LogError("Error updating Web.config for OPTIONS node: " & ex.Message)
		End Try

		'WebDav web.config requires updating to allow double escaping %20 among other things for RE calendar
		Try
			Dim webconfigContextfiles As String = u.EndsWith(Server.MapPath(HttpContext.Current.Request.ApplicationPath), "\") & "files\Web.config"
			' The files folder config is optional. When it is absent, this step does nothing.
			If File.Exists(webconfigContextfiles) Then
				Dim b As New XmlDocument
				b.Load(webconfigContextfiles)
				Dim optFileRequiresUpdate As Boolean = False
				Dim l1 As XmlNodeList = b.GetElementsByTagName("system.webServer")
				If Not l1 Is Nothing Then
					If l1.Count > 0 Then
						Dim cRSf As XmlElement = l1(0)
						If Not cRSf Is Nothing Then
							Dim cRSf1 As XmlNodeList = cRSf.GetElementsByTagName("security")
							If Not cRSf1 Is Nothing Then
								If cRSf1.Count > 0 Then
									Dim cRSf2 As XmlElement = cRSf1(0)
									If Not cRSf2 Is Nothing Then
										Dim cRSf3 As XmlNodeList = cRSf2.GetElementsByTagName("requestFiltering")
										If Not cRSf3 Is Nothing Then
											If cRSf3.Count > 0 Then
												Dim cRSf4 As XmlElement = cRSf3(0)
												If Not cRSf4 Is Nothing AndAlso Not String.Equals(cRSf4.GetAttribute("allowDoubleEscaping"), "true", StringComparison.OrdinalIgnoreCase) Then
													'add allowDoubleEscaping="true"
													u.XMLSetAttrValue(b, cRSf4, "allowDoubleEscaping", "true")
													' Set only when allowDoubleEscaping is not already
													' true, so the file is saved only when it changes.
													optFileRequiresUpdate = True
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					End If
				End If
				If optFileRequiresUpdate Then
					b.Save(webconfigContextfiles)
				End If
			End If
		Catch ex As Exception
			LogError("Error updating WebDAV Web.config: " & ex.Message)
		End Try
	End Sub
	Private Sub LogError(ByVal msg As String)
		'just log the error
		Dim sw As StreamWriter
		Dim u As New GALTEVIO.Framework.Utilities
		Try
			' Appends one line per call to Errors.wjlog. Any failure to write is ignored so that
			' logging never raises its own error.
			sw = New StreamWriter(u.EndsWith(Server.MapPath("."), "\") & "Errors.wjlog", True)
			sw.WriteLine(msg)
			sw.Close()
		Catch ex As Exception
			'Don't care if there is an error here
		Finally
			sw = Nothing
		End Try
	End Sub

	Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the session is started
	End Sub

	Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
		Dim requestUrl As String = Request.ServerVariables("HTTP_HOST")

		' An empty Host header, or one that starts with a port only such as ":80", is answered
		' with 400 before any other handling.
		If String.IsNullOrWhiteSpace(requestUrl) OrElse requestUrl.StartsWith(":") Then
			Response.StatusCode = 400
			Response.StatusDescription = "Bad Request"
			' re-fire EndRequest:
			Response.End()
			Return
		End If
		'prevent XSS attempts early
		If Request.HttpMethod.ToUpper = "GET" Then
			' The URL is lowercased and decoded twice so double-encoded text is caught. For
			' example, %253Cscript decodes to %3Cscript and then to <script.
			Dim StrBadRequests As String = Server.UrlDecode(Server.UrlDecode(Request.Url.OriginalString.ToLower))
			' Any URL containing /files/ or /api/ anywhere, including in the query string, skips
			' the keyword check.
			If Not StrBadRequests.Contains("/files/") And Not StrBadRequests.Contains("/api/") Then 'Don't stop XSS for this shared folder because of some downloads - too risky
				If StrBadRequests.Contains("iframe") Or StrBadRequests.Contains("script") Or StrBadRequests.Contains("cookie") Or StrBadRequests.Contains("onload") Or StrBadRequests.Contains("xss") Then
					'ban bad requests without using a HTTP request
					Response.StatusCode = 404
					Response.End()
					Return
				End If
			End If
		End If
		Dim u As New GALTEVIO.Framework.Utilities
		Dim appfolder As String = u.AppFolder
		If appfolder.Length = 0 Then
			'no app folder, this is ROOT path add a redirect
			Dim appAppFolderPath As String = "/" & u.OverrideBlank(AppSettings("platinumFolder"), "platinum")
			Dim requestPath As String = Request.RawUrl
			Dim pathWithoutQuery As String = requestPath.Split("?"c)(0)
			' The trailing "/" test keeps paths such as /platinumX from matching.
			If pathWithoutQuery.Equals(appAppFolderPath, StringComparison.OrdinalIgnoreCase) OrElse _
				pathWithoutQuery.StartsWith(appAppFolderPath & "/", StringComparison.OrdinalIgnoreCase) Then
				' The query string is kept. For example, /platinum/home.aspx?x=1 becomes
				' /home.aspx?x=1, and /platinum becomes /.
				Dim newSuffix As String = requestPath.Substring(appAppFolderPath.Length)

				If Not newSuffix.StartsWith("/") Then
					newSuffix = "/" & newSuffix
				End If
				newSuffix = "/" & newSuffix.TrimStart("/"c, "\"c)

				' 307 keeps the request method and body on the redirected request.
				Response.StatusCode = 307
				Response.StatusDescription = "Temporary Redirect"
				Response.RedirectLocation = newSuffix
				' re-fire EndRequest:
				Response.End()

			End If
		End If

	End Sub

	Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
	End Sub

	Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when an error occurs
		Dim ex As Exception = Server.GetLastError()
		Try
			Dim u As New GALTEVIO.Framework.Utilities
			' If GetLastError returns Nothing, the resulting exception is swallowed by the Catch
			' below.
			LogError("Application_Error: " & ex.Message & vbNewLine & ex.StackTrace)
		Catch ex1 As Exception
			'no op, no error reporting for logErrors - saves some disk space ;)
		End Try
	End Sub

	Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the session ends
	End Sub

	Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the application ends
	End Sub

End Class
End Namespace
