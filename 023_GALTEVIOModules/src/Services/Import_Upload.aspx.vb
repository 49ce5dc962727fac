' Accepts one uploaded file, refuses server-executable extensions and saves it under report_files
' with a generated name. It then writes back a plain-text, pipe-joined parameter string that
' Import_Process.unpackImportParms splits by position. Any failure while saving leaves the path
' part empty, while the other parts still echo the form values.
Imports GALTEVIO.Framework.DB
Imports GALTEVIO.Framework.Util
Imports WebSupergoo.ABCUpload6

Namespace Services
Public Class Import_Upload
    Inherits GALTEVIO.Framework.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' process uploaded files
        Dim upload As New Upload()
        Dim file As UploadedFile

        Dim savedFileName As String

        ' Missing or blank keys fall back to 0 and go into both the saved file name and the
        ' returned string.
        Dim companyKey As Int64 = OverrideBlank(Request.Form.Item("companyKey"), 0, "")
        Dim userKey As Int64 = OverrideBlank(Request.Form.Item("userKey"), 0, "")
        Dim delimiter As String = OverrideBlank(Request.Form.Item("delimiter"), "")
        Dim inclFieldNames As String = OverrideBlank(Request.Form.Item("inclFieldNames"), "")
        Dim importType As String = OverrideBlank(Request.Form.Item("importType"), "")

        Dim uploadLocation As String = Server.MapPath("../report_files")
        ' The trailing backslash lets the generated file name be appended directly to the folder
        ' path.
        If Not uploadLocation.EndsWith("\") Then uploadLocation += "\"


        Try
            file = upload.Files(0)

            savedFileName = file.WinSafeFileName

            Dim ext As String = FileExtension(file.WinSafeFileName) & ""
            If IsServerExecutable(ext) Then Throw New InvalidOperationException("File type not accepted.")

            If FolderExists(uploadLocation, True) Then
                ' Only the extension of the client's file name is kept. Company 12 and user 7 give
                ' a name like 12-7-yyyyMMdd-H-m-s-<32 hex digits>.csv, and the GUID keeps uploads
                ' within the same second apart.
                uploadLocation += companyKey & "-" & userKey & "-" & Now().ToString("yyyyMMdd-H-m-s") & "-" & Guid.NewGuid().ToString("N") & "." & ext
                If file.MacBinary Then
                    file.SaveSFM(uploadLocation)
                Else
                    file.SaveAs(uploadLocation)
                End If
            End If
        Catch ex As Exception
            uploadLocation = ""
        End Try


        Response.ContentType = "text/plain"
        Response.AddHeader("X-Content-Type-Options", "nosniff")
        ' The field order matches indexes 0 to 5 as read back by unpackImportParms.
        Response.Write(companyKey.ToString() & "|" & userKey.ToString() & "|" & delimiter & "|" & inclFieldNames & "|" & importType & "|" & uploadLocation)

    End Sub

    Private Shared Function IsServerExecutable(ByVal ext As String) As Boolean
        Dim blocked As String() = {"asp", "aspx", "asa", "asax", "ascx", "ashx", "asmx", "axd", "cdx", "cer", "config", "cshtml", "vbhtml", "master", "rem", "soap", "svc", "shtml", "shtm", "stm", "idc", "php", "exe", "dll", "bat", "cmd"}
        ' Whitespace and surrounding dots are trimmed and case is ignored, so ".ASPX " is blocked
        ' the same way as "aspx".
        Return Array.IndexOf(blocked, ext.Trim().Trim("."c).ToLowerInvariant()) >= 0
    End Function

End Class
End Namespace
