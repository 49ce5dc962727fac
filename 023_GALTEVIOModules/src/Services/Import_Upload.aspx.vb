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

        Dim companyKey As Int64 = OverrideBlank(Request.Form.Item("companyKey"), 0, "")
        Dim userKey As Int64 = OverrideBlank(Request.Form.Item("userKey"), 0, "")
        Dim delimiter As String = OverrideBlank(Request.Form.Item("delimiter"), "")
        Dim inclFieldNames As String = OverrideBlank(Request.Form.Item("inclFieldNames"), "")
        Dim importType As String = OverrideBlank(Request.Form.Item("importType"), "")

        Dim uploadLocation As String = Server.MapPath("../report_files")
        If Not uploadLocation.EndsWith("\") Then uploadLocation += "\"


        Try
            file = upload.Files(0)

            savedFileName = file.WinSafeFileName

            If FolderExists(uploadLocation, True) Then
                uploadLocation += companyKey & "-" & userKey & "-" & Hour(Now()) & "-" & Minute(Now()) & "-" & Second(Now()) & "." & FileExtension(file.WinSafeFileName)
                If file.MacBinary Then
                    file.SaveSFM(uploadLocation)
                Else
                    file.SaveAs(uploadLocation)
                End If
            End If
        Catch ex As Exception
        End Try


        Response.Write(companyKey.ToString() & "|" & userKey.ToString() & "|" & delimiter & "|" & inclFieldNames & "|" & importType & "|" & uploadLocation)

    End Sub

End Class
End Namespace
