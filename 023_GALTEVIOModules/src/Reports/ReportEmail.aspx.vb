' Emails a report file that was generated earlier as an attachment. The file name comes from the
' query string and is written back as a hidden field. On an "Email Report" postback the name is
' URL-decoded, kept inside report_files by InReportFolder, and checked for existence before the
' recipients and subject are validated. Only when no errors remain is the message built and sent,
' and a successful send registers a script that closes the window.
Imports System
Imports GALTEVIO
Imports GALTEVIO.Framework.Utility
Imports System.Web.HttpContext

Namespace Reports

    Public Class report_email
        Inherits GALTEVIO.Framework.Page

        Protected msFileName As String
        Protected msToEmail As String
        Protected msCcEmail As String
        Protected msBccEmail As String
        Protected msSubject As String
        Protected msBody As String

#Region "Windows Form Designer generated code"
        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub
        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub
#End Region


        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            'Put user code to initialize the page here

            ClientVendorAllowed = True
            InitPage()

            ' The query string value is still URL-encoded here and is decoded only in the Email
            ' Report branch. AddField at the end therefore writes back the raw value, or the
            ' decoded one after an Email Report postback.
            msFileName = QS("ReportFileName")

            If IsPostBack Then

                GetButton("Save", "CommandButton")

                ' Every field is trimmed, so a value made only of spaces counts as empty for
                ' Required and for the Cc/Bcc length checks.
                msToEmail = Trim(OverrideBlank(Request.Form("ToEmail")))
                msCcEmail = Trim(OverrideBlank(Request.Form("CcEmail")))
                msBccEmail = Trim(OverrideBlank(Request.Form("BccEmail")))
                msSubject = Trim(OverrideBlank(Request.Form("Subject")))
                msBody = Trim(OverrideBlank(Request.Form("Body")))

                If msCommandButton = "Email Report" Then

                    msFileName = Server.UrlDecode(msFileName)

                    ' Both failures give the same expiry message: a name that resolves outside
                    ' report_files, or a file that is no longer there. For the existence check,
                    ' forward slashes become backslashes.
                    If Not InReportFolder(msFileName) OrElse Not FileExists(Server.MapPath("../report_files/") & Replace(msFileName, "/", "\")) Then  'file exists
                        ErrorAdd("More than 30 minutes has expired since you ran the report. Please run the report again")
                    End If

                    Required(msToEmail, "An email address is required")

                    Required(msSubject, "A subject is required")

                    ' The address format is checked only after the required fields pass, so an
                    ' empty To address yields one error, not two.
                    If ErrorCount = 0 Then

                        ValidateMultipleEMail(msToEmail, "The email address specified is not valid")

                        If ErrorCount = 0 Then
                            Dim sm As New GALTEVIO.Framework.SMTP(s, Nothing)
                            With sm
                                .AddMultipleTo(msToEmail)
                                ' SendIndividual is set to False only when a Cc or Bcc address is
                                ' present. Otherwise it keeps the SMTP object's own setting.
                                If msCcEmail.Length + msBccEmail.Length > 0 Then
                                    If msCcEmail.Length > 0 Then .AddMultipleCc(msCcEmail)
                                    If msBccEmail.Length > 0 Then .AddMultipleBcc(msBccEmail)
                                    .SendIndividual = False
                                End If
                                .Subject = msSubject
                                .Body = msBody
                                .From = s.Session("LoggedEmail")
                                ' An empty session LoggedEmail makes the sender fall back to the
                                ' system address.
                                If .From.Length = 0 Then
                                    .From = s.SystemEmail("system@mail.example")
                                End If
                                ' The attachment path is mapped from the name itself, relative to
                                ' this page. InReportFolder has already required this mapping to
                                ' land under report_files as well.
                                .AddAttachment(Server.MapPath(msFileName))
                                If .SendMail("") Then
                                    RegisterClientScriptBlock("OpenRefresh", f.CloseScript())
                                End If
                            End With
                        End If
                    End If
                End If
            End If


            With ctlFormTabs
                .AddCrumb("Email Report", "")
            End With

            ctlFormButtons.AddButton("Email Report")
            AddSecondButton()

            AddField("ReportFileName", msFileName)

        End Sub

        ''' <summary>
        ''' Resolves the name two ways, relative to this page through MapPath and appended to the
        ''' report_files base. It accepts the name only if both full paths start with the base,
        ''' compared case-insensitively. GetFullPath collapses ".." segments, so "../x.pdf" resolves
        ''' above the base and is refused. The separator added to the base stops a sibling folder
        ''' such as "report_files2" from matching by prefix. Any exception, such as invalid path
        ''' characters or MapPath refusing the path, returns False.
        ''' </summary>
        Private Function InReportFolder(ByVal sFileName As String) As Boolean
            Try
                Dim sSep As String = System.IO.Path.DirectorySeparatorChar.ToString()
                Dim sBase As String = System.IO.Path.GetFullPath(Server.MapPath("../report_files/"))
                If Not sBase.EndsWith(sSep) Then sBase &= sSep
                Dim sAttach As String = System.IO.Path.GetFullPath(Server.MapPath(sFileName))
                Dim sStored As String = System.IO.Path.GetFullPath(sBase & Replace(sFileName, "/", "\"))
                Return sAttach.StartsWith(sBase, StringComparison.OrdinalIgnoreCase) AndAlso _
                    sStored.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
            Catch ex As Exception
                Return False
            End Try
        End Function


    End Class

End Namespace
