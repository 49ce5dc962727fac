' Serves image files chosen by the query string: "logo" picks the kind of image, "ck" can set the
' company, and "imageName", "k", "w" and "h" narrow down which file and what size. Page_Load
' routes each kind to getDesktop, getDeskLogo or sendAvatar, or straight to sendLogo. sendLogo
' turns a name and a type code into a disk path, falls back to blank.gif, may shrink the bitmap to
' PNG, and always ends the response. The desktop and small-logo lookups read company preferences
' and user rows through an AppSession built from the page's userKey and companyKey. sendAvatar
' answers 204 when no matching file exists.
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Web

Namespace WJAPP.Modules.Common
Public Class logo : Inherits WJAPP.Framework.MobilePage

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        readAuthentication("")
        ' A ck value greater than zero replaces companyKey; a blank, zero or negative ck keeps the
        ' existing companyKey.
        If u.OverrideBlank(Request.QueryString("ck"), 0, "") > 0 Then
            companyKey = u.OverrideBlank(Request.QueryString("ck"), 0, "")
        End If

        Dim imageName As String = u.OverrideBlank(Request.QueryString("imageName"))
        ' Names holding invalid file-name characters (including path separators), or made only of
        ' dots and spaces, become empty before any case below reads imageName.
        If Not IsPlainFileName(imageName) Then imageName = String.Empty
        Dim imageType As String = u.OverrideBlank(Request.QueryString("logo"))

        ' Without a positive company key only the static images and blank.gif are served. Kinds
        ' such as reportlogo, client or avatar match nothing in the Else branch, so no image is
        ' written.
        If companyKey > 0 Then
            'get new pref as this needs to be calculated here early with the companyKey from the query string.
            Dim pref As DataRow = f.GetPreferenceRow(companyKey)
            Select Case imageType.ToLower
                Case "companybackground"
                    getDesktop(True)
                Case "background"
                    getDesktop()
                Case "backgroundlogo"
                    getDeskLogo()
                Case "login"
                    'get the report logo and use that if requested by the company
                    imageName = u.OverrideNull(pref("ReportLogo"))
                    ' The report logo is used only when it is non-empty and ShowClientPortalLogo
                    ' equals 1; otherwise the stock logo.png from assets/images is sent.
                    If imageName.Length > 0 And u.OverrideBlank(pref("ShowClientPortalLogo"), 0, "") = 1 Then
                        sendLogo(imageName, "logo")
                    Else
                        sendLogo("logo.png", "s")
                    End If

                Case "loginlogo"
                    imageName = u.OverrideNull(pref("LargeLogo"), String.Empty)
                    sendLogo(imageName, "logo")

                Case "loginmobile"
                    sendLogo("logoPhone.png", "s")
                Case "hub"
                    sendLogo("hubLogo.png", "s")
                Case "hubmobile"
                    sendLogo("hubLogo.png", "s")
                Case "reportlogo"
                    'its a report logo, check key and pass back
                    Dim accountKey As Integer = CInt(u.OverrideBlank(Request.QueryString("k"), 0, ""))

                    If accountKey = -1 Then
                        If pref IsNot Nothing Then
                            imageName = u.OverrideBlank(pref("ReportLogo"), String.Empty)
                        End If
                    Else
                        Dim prow As DataRow = f.GetGLCompanyRow(accountKey)
                        If prow IsNot Nothing Then
                            imageName = u.OverrideBlank(prow("ReportLogo"), String.Empty)
                        End If
                    End If
                    sendLogo(imageName, "logo")
                Case "client"
                    'its a custom logo
                    If imageName.Length = 0 Then
                        pref = f.GetCompanyRow(u.OverrideBlank(Request.QueryString("k"), 0, ""))
                        If pref IsNot Nothing Then imageName = u.OverrideBlank(pref("CustomLogo"), String.Empty)
                    End If
                    sendLogo(imageName, "logo")
                Case "checkformatsignature"
                    sendLogo(imageName, "logo")
                Case "template"
                    sendLogo(imageName, "logo")
                Case "avatar"
                    sendAvatar()
            End Select
        Else
            Select Case imageType.ToLower
                Case "background"
                    sendLogo("", "blank")
                Case "backgroundlogo"
                    sendLogo("", "blank")
                Case "login"
                    sendLogo("logo.png", "s")
                Case "loginmobile"
                    sendLogo("logoPhone.png", "s")
                Case "hub"
                    sendLogo("hubLogo.png", "s")
                Case "hubmobile"
                    sendLogo("hubLogo.png", "s")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Sends the company's SmallLogo through the "logo" path lookup, or blank.gif when no small
    ''' logo is set.
    ''' </summary>
    Private Sub getDeskLogo()
        Dim session As New AppSession(userKey)
        session.getPreferenceRow(companyKey)
        session.GetUserRow(userKey)

        Dim cName As String = u.OverrideNull(session.pref("SmallLogo"))

        If cName.Length = 0 Then
            sendLogo(cName, "blank")
        Else
            sendLogo(cName, "logo")
        End If

    End Sub

    ''' <summary>
    ''' Picks the dashboard background from preferences. When the AdminSite setting is non-empty it
    ''' always sends blank.gif and skips the lookup entirely.
    ''' </summary>
    Private Sub getDesktop(Optional companyOnly As Boolean = False)

        Dim adminSite As String = u.GetAppSetting("AdminSite")

        If adminSite.Length = 0 Then
            Dim session As New AppSession(userKey)
            session.getPreferenceRow(companyKey)
            session.GetUserRow(userKey)

            Dim displayOption As String = u.OverrideBlank(session.pref("DesktopImageSetting"), "none")
            Dim index As Long = u.OverrideNull(session.pref("DesktopImageIndex"), 0)

            Dim changeDesktop As Long = u.OverrideBlank(session.user("ChangeDesktop"), 0, "")
            Dim userDesktop As String = u.OverrideBlank(session.user("UserDesktopImage"))
            Dim companyDesktop As String = u.OverrideBlank(session.pref("DesktopImage"))
            ' For "companybackground" requests the user's own image is ignored, even when the user
            ' may change the desktop.
            If companyOnly Then changeDesktop = 0
            Dim imageName As String

            ' The user's image wins only when ChangeDesktop is 1 and UserDesktopImage is set. That
            ' also forces displayOption to "user", whatever the company setting says.
            If changeDesktop = 1 Then
                If userDesktop.Length > 0 Then
                    displayOption = "user"
                    imageName = userDesktop
                Else
                    imageName = companyDesktop
                End If
            Else
                imageName = companyDesktop
            End If

            Select Case displayOption.ToLower
                Case "none"
                    ' The image is blanked out rather than left unsent, so a previously cached
                    ' background is replaced.
                    sendLogo("", "blank") 'send a blank one so the background is blanked out
                Case "company"
                    ' An empty company image name sends nothing, as does any unrecognised
                    ' displayOption; in both cases sendLogo and its Response.End are never
                    ' reached.
                    If imageName.Length > 0 Then
                        sendLogo(imageName, "c")
                    End If
                Case "user"
                    sendLogo(imageName, "u")
                Case "system"
                    ' Indexes outside 2 to 20 fall back to 2. For example, a DesktopImageIndex of
                    ' 25 or 0 both serve Dash_AmberSun.jpg.
                    If index < 2 Or index > 20 Then
                        index = 2
                    End If
                    Select Case index
                        Case 2
                            imageName = "Dash_AmberSun.jpg"
                        Case 3
                            imageName = "Dash_AmberSwirls.jpg"
                        Case 4
                            imageName = "Dash_AutumnRed.jpg"
                        Case 5
                            imageName = "Dash_DaisySky.jpg"
                        Case 6
                            imageName = "Dash_GreenField.jpg"
                        Case 7
                            imageName = "Dash_GreenPaint.jpg"
                        Case 8
                            imageName = "Dash_JumpingFish.jpg"
                        Case 9
                            imageName = "Dash_LakeSunrise.jpg"
                        Case 10
                            imageName = "Dash_LeafSpikes.jpg"
                        Case 11
                            imageName = "Dash_MorningHawk.jpg"
                        Case 12
                            imageName = "Dash_MountainSunrise.jpg"
                        Case 13
                            imageName = "Dash_PinkCoral.jpg"
                        Case 14
                            imageName = "Dash_PinkFlowers.jpg"
                        Case 15
                            imageName = "Dash_QuietBeach.jpg"
                        Case 16
                            imageName = "Dash_QuietDock.jpg"
                        Case 17
                            imageName = "Dash_RockWave.jpg"
                        Case 18
                            imageName = "Dash_SilverSwirl.jpg"
                        Case 19
                            imageName = "Dash_Swirls.jpg"
                        Case 20
                            imageName = "Dash_Trees.jpg"
                    End Select
                    sendLogo(imageName, "s")
            End Select
        Else
            sendLogo("", "blank")
        End If

    End Sub

    ''' <summary>
    ''' Maps a type code to a file path: "blank" is blank.gif, "s" is a stock file in assets/images,
    ''' "logo" is resolved by u.LogoPath, and "u" and "c" are user and company background folders
    ''' under FileRoot.
    ''' </summary>
    Private Sub sendLogo(ByVal imageName As String, ByVal type As String)
        Try
            Dim imagePath As String = ""

            Dim requestedWidth As Long = u.OverrideBlank(Request.QueryString("w"), 0, "")
            Dim requestedHeight As Long = u.OverrideBlank(Request.QueryString("h"), 0, "")

            Select Case type
                Case "blank"
                    imagePath = u.EndsWith(Server.MapPath("../assets/images"), "\") & "blank.gif"
                Case "logo"

                    ' InstallLocation picks the root handed to LogoPath. DEVELOPMENT maps one
                    ' folder up; QA and every other value map the site root, and only QA also
                    ' passes the current HttpContext.
                    If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                        imagePath = u.LogoPath(Server.MapPath("../"), imageName, Nothing)
                    ElseIf u.GetAppSetting("InstallLocation").ToUpper = "QA" Then
                        imagePath = u.LogoPath(Server.MapPath("/"), imageName, HttpContext.Current)
                    Else
                        imagePath = u.LogoPath(Server.MapPath("/"), imageName, Nothing)
                    End If

                Case "s"
                    imagePath = u.EndsWith(Server.MapPath("../assets/images"), "\") & imageName
                Case "u"
                    imagePath = u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey & "\backgroundImages\user_" & userKey & "\" & imageName
                Case "c"
                    imagePath = u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey & "\backgroundImages\company\" & imageName
            End Select

            ' An unknown type leaves the path empty. Exit Sub still runs the Finally block, so the
            ' response ends with no body.
            If imagePath.Length = 0 Then Exit Sub

            ' A missing file is replaced by blank.gif, while Content-Disposition below still
            ' carries the requested imageName.
            If Not u.FileExists(imagePath) Then
                imagePath = u.EndsWith(Server.MapPath("../assets/images"), "\") & "blank.gif"
            End If

            Dim fi As FileInfo = New FileInfo(imagePath)
            If fi.Exists Then

                Response.AddHeader("Content-Disposition", "inline; filename=""" & imageName & """")
                Response.Buffer = True
                Response.ClearContent()

                ' The expiry is set an hour in the past, so clients treat the image as already
                ' stale.
                Response.Cache.SetExpires(DateTime.Now.AddHours(-1))

                Dim resize As Boolean = False

                Using orig As New Bitmap(imagePath)
                    Dim w As Integer = orig.Width
                    Dim h As Integer = orig.Height
                    Dim newwidth As Integer
                    Dim newheight As Integer

                    ' Resizing needs both w and h. The larger request drives the scale, and it
                    ' applies only when it shrinks the image. For example, a 400x200 source with
                    ' w=100 and h=300 becomes 100x50; with w=300 and h=100 it becomes 200x100.
                    If requestedHeight > 0 And requestedWidth > 0 Then
                        If requestedHeight > requestedWidth Then
                            If requestedWidth < w Then
                                newwidth = CInt(requestedWidth)
                                newheight = CInt(h * requestedWidth / w)
                                resize = True
                            End If
                        Else
                            If requestedHeight < h Then
                                newheight = CInt(requestedHeight)
                                newwidth = CInt(w * requestedHeight / h)
                                resize = True
                            End If
                        End If
                    End If

                    ' Resized output is always PNG, whatever the source format. Otherwise the
                    ' original bytes are sent with a MIME type taken from the file extension.
                    If resize Then
                        Response.ContentType = "image/png"
                        Using resizedimg As New Bitmap(newwidth, newheight)
                            Using g As Graphics = Graphics.FromImage(resizedimg)
                                g.DrawImage(orig, 0, 0, newwidth, newheight)
                            End Using

                            Using memstream As New MemoryStream()
                                resizedimg.Save(memstream, ImageFormat.Png)
                                Dim imgBuff As Byte() = memstream.ToArray()
                                Response.AddHeader("Content-Length", CStr(imgBuff.Length))
                                memstream.Close()
                                Response.BinaryWrite(imgBuff)
                            End Using
                        End Using
                    Else

                        Response.AddHeader("Content-Length", CStr(fi.Length))
                        Response.ContentType = u.MimeType(u.FileExtension(imagePath))
                        Dim fs As FileStream = fi.OpenRead()

                        ' The VB array bound is Length - 1, so the buffer holds exactly Length
                        ' bytes, and the file is filled with a single Read call.
                        Dim bytes() As Byte = New [Byte](CInt(fs.Length - 1)) {}
                        Dim n As Long = fs.Read(bytes, 0, CInt(fs.Length))
                        fs.Close()

                        Response.BinaryWrite(bytes)

                    End If
                End Using
            End If
        Catch ex As Exception
            ' Any failure, including an unreadable bitmap, is logged, and the Finally block still
            ' ends the response.
            u.logError(Now.ToLocalTime.ToString & "Application_Error: " & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Every call to sendLogo, whether it succeeds, exits early or fails, ends the request
            ' here. Nothing after a sendLogo call in Page_Load runs.
            Response.End()
        End Try

    End Sub
    ''' <summary>
    ''' Serves avatar&lt;type&gt;&lt;userKey&gt;.jpg from the logos folder. For example, type User
    ''' and key 42 give avatarUser42.jpg.
    ''' </summary>
    Public Sub sendAvatar()
        ' This local userKey hides the page's userKey. When k is absent it starts at -1, and the
        ' "a" cookie is then passed to u.parseAuth with it and companyKey.
        Dim userKey As Long = u.OverrideBlank(Request.QueryString("k"), -1, "")
        Dim type As String = u.OverrideBlank(Request.QueryString("type"), "User")

        If userKey < 0 Then
            If Request.Cookies("a") IsNot Nothing Then
                u.parseAuth(Request.Cookies("a").Value, userKey, companyKey, False, Nothing)
            End If
        End If

        Dim path As String = u.EndsWith(u.LogosFolder(), "\")
        Dim filePath As String = ""

        ' The type string becomes part of the file name, so it must pass IsPlainFileName; a key of
        ' zero or less never matches a file.
        If userKey > 0 AndAlso IsPlainFileName(type) Then
            If System.IO.File.Exists(path & "avatar" & type & userKey & ".jpg") Then
                filePath = path & "avatar" & type & userKey & ".jpg"
            End If
        End If

        If filePath.Length = 0 Then
            'Send 204, no content
            Response.Clear()
            ' Returns 204 with no body. Unlike sendLogo, this path does not call Response.End.
            Response.StatusCode = 204
            Response.SuppressContent = True
            Exit Sub
        End If

        Dim fi As FileInfo = New FileInfo(filePath)

        Response.AddHeader("Content-Length", CStr(fi.Length))
        Response.ContentType = u.MimeType(u.FileExtension(filePath))
        Dim fs As FileStream = fi.OpenRead()
        Dim bytes() As Byte = New [Byte](CInt(fs.Length - 1)) {}
        Dim n As Long = fs.Read(bytes, 0, CInt(fs.Length))
        fs.Close()
        Response.BinaryWrite(bytes)

    End Sub

    ''' <summary>
    ''' Allows the empty string, so "no name given" passes. Rejects null, names with invalid
    ''' file-name characters such as \ or /, and names left empty once spaces and dots are trimmed:
    ''' "a.png" passes, while ".." and " " fail.
    ''' </summary>
    Private Shared Function IsPlainFileName(ByVal name As String) As Boolean
        If name Is Nothing Then Return False
        If name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then Return False
        Return name.Trim().Trim("."c).Length > 0 OrElse name.Length = 0
    End Function
End Class
End Namespace
