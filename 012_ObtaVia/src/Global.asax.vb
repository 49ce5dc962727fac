Imports System.Configuration.ConfigurationManager
Imports System.Web.SessionState
Imports System.Xml

Public Class Global_asax
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' Runs once per application start. It prepares the log folder and file, then rewrites
    ''' requestFiltering in Web.config.
    ''' </summary>
    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        ' Create log file if log directory does not exist.
        Dim u As New Utilities
        Dim index As Integer = logFilePath.LastIndexOf("\")
        Dim DORLEMEX As DORLEMEXInterface


        ' LastIndexOf returns -1 when logFilePath has no backslash, and then no folder is created.
        ' For "C:\logs\dav.log" the index is 7 and dir is "C:\logs".
        If index >= 0 And index < logFilePath.Length Then
            Dim dir As String = logFilePath.Substring(0, index)
            u.FolderExists(dir, True)
        End If
        ' With isDebug every level is written; otherwise only errors are. Without it, the Debug
        ' messages below are dropped, including the start message.
        ITHit.WebDAV.Logger.FileLogger.Level = IIf(isDebug, ITHit.WebDAV.Logger.LogLevel.All, ITHit.WebDAV.Logger.LogLevel.Error)
        ITHit.WebDAV.Logger.FileLogger.LogFile = logFilePath

        ' Write to Log File.
        DORLEMEX = New DORLEMEXInterface
        ObtaVia.writeMessage("Application starting", DORLEMEX, ITHit.WebDAV.Logger.LogLevel.Debug)
        DORLEMEX.checkVersion()
        ' Update Web.config to allow '/' encoding.  This change is required by the WebDAV protocol since locks are
        ' often placed on files inside a Microsoft project.  These files are represented on the web
        ' server with '/' embedded inside a URL.  Without this change, ASP blocks the '/' due to security issues.
        ' Note:  This change does open up a potential security issue.
        Try
            Dim s As String
            Dim docXML As XmlDocument
            Dim blnChanged As Boolean
            Dim col As XmlNodeList
            Dim elnWebServer As XmlElement
            Dim elnWebServer2 As XmlElement
            Dim elnRequestFiltering As XmlElement
            ' Get web.config file and open
            s = u.EndsWith(Server.MapPath(Web.HttpContext.Current.Request.ApplicationPath), "\") + "Web.config"
            If System.IO.File.Exists(s) Then
                ' Open
                docXML = New XmlDocument
                docXML.Load(s)
                blnChanged = False
                ' Set allowDoubleEscaping = true
                col = docXML.GetElementsByTagName("system.webServer")
                ' Only the first system.webServer, its first security and that element's first
                ' requestFiltering are used. If any of them is absent, nothing is added and the
                ' file is not saved.
                If Not col Is Nothing AndAlso col.Count > 0 Then
                    elnWebServer = CType(col.Item(0), XmlElement)
                    If Not elnWebServer Is Nothing Then
                        col = elnWebServer.GetElementsByTagName("security")
                        If Not col Is Nothing AndAlso col.Count > 0 Then
                            elnWebServer2 = CType(col.Item(0), XmlElement)
                            If Not elnWebServer2 Is Nothing Then
                                col = elnWebServer2.GetElementsByTagName("requestFiltering")
                                If Not col Is Nothing AndAlso col.Count > 0 Then
                                    elnRequestFiltering = CType(col.Item(0), XmlElement)
                                    ' Override to always be true for allowDoubleEscaping
                                    If Not elnRequestFiltering Is Nothing AndAlso Not String.Equals(elnRequestFiltering.GetAttribute("allowDoubleEscaping"), "true", StringComparison.OrdinalIgnoreCase) Then
                                        u.XMLSetAttrValue(docXML, elnRequestFiltering, "allowDoubleEscaping", "true")
                                        ' This is set only when the attribute does not already
                                        ' read true, so the file is saved only when it changes.
                                        blnChanged = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Save
                If blnChanged Then
                    docXML.Save(s)
                End If
            End If
        Catch ex As Exception
            ' This is logged at Error level, so a failed update is always recorded and startup
            ' carries on.
            ObtaVia.writeMessage("Error updating WebDAV Web.config: " + ex.Message, DORLEMEX, ITHit.WebDAV.Logger.LogLevel.Error)
        End Try
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request
    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
    End Sub

End Class
