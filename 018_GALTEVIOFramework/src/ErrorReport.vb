' Handles a remote call from the Flex client: once initRequest accepts it and SendErrorReports is
' set, it builds a text report from the current user's session and the client's msg parameter. The
' report is appended to Errors.wjlog in the application folder and then mailed. A failure writing
' the log does not stop the mail; its exception text is added to the report instead.
Imports System.IO.File
''' <summary>
''' Sends error reports from the Flex client by e-mail
''' </summary> 

Public Class ErrorReport
	Inherits RemoteObjectHandler

    Public Function sendError(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response

        If u.OverrideBlank(u.GetAppSetting("SendErrorReports")).Length = 0 Then Return response

        Dim Message As String = ""

        Dim Session As New DBSession
        ' Loads the session record for userKey, which supplies the company and user fields below.
        Session.Load("user", userKey, False)

        Dim Location As String
        Location = u.GetAppSetting("InstallLocation")
        If Location = "Development" Then
        End If

        Message &= vbNewLine & "Location: " & Location
        ' Version of the assembly running this handler.
        Message &= vbNewLine & "DLL Version: " & System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString()
        Message &= vbNewLine & "Company Key: " & Session.CompanyKey
        Message &= vbNewLine & "User Key: " & Session.UserKey
        Message &= vbNewLine & "User ID: " & Session.Session("LoggedUserID")
        Message &= vbNewLine & "Company Name: " & Session.Session("LoggedCompanyName")
        Message &= vbNewLine & "User Name: " & Session.UserName
        Message &= vbNewLine & "Email: " & Session.UserEmail
        Message &= vbNewLine
        Message &= vbNewLine & vbNewLine & "Error From Flex:" & vbNewLine & u.OverrideBlank(parms("msg"))

        

        Try
            ' True opens the file for appending, so earlier reports are kept.
            Dim SW As New System.IO.StreamWriter(u.EndsWith(u.MapPath("."), "\") & "Errors.wjlog", True)
            ' The inner Try catches write failures and disposes the writer in every case; the
            ' outer one catches failure to open the file.
            Try
                SW.WriteLine(Message)
                SW.Close()
            Catch ex As Exception
                Message &= ex.Message
            Finally
                SW.Dispose()
                SW = Nothing
            End Try
        Catch ex As Exception
            Message &= ex.Message
        End Try

        Dim iMailer As New SMTP(Session.CompanyKey)
        With iMailer
            .AddTo("systemerrors@vendor.example", "")
            .Subject = "System Error: " & Location
            .Body = Message
            .From = "system@vendor.example"
            .SendMail("", "", 0, False, 0, True, True)
        End With

		setEndTime()

        Return response
    End Function


End Class
