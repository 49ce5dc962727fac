' Lets a user attach an uploaded file to a record named by an entity and key, or hands the request
' to the WebDAV version of the page when the company stores files there. On the first request
' Page_Load reads the target record and post-action settings from the query string. On postback it
' reads them back from form fields and calls UploadFile. UploadFile inserts the attachment row and
' names the file on disk after the new identity, under the company's Attachments folder. It
' commits only after the file is saved, and its result is kept in mbRefreshCaller.
Option Strict Off
Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.DateAndTime
Imports GALTEVIO.Framework

Namespace CommonPages
    Public Class attachment_add
    Inherits GALTEVIO.Framework.Page

        ''' <summary>
        ''' Display mode from the "_mode" query value, 1 when absent; set only on the first,
        ''' non-postback request.
        ''' </summary>
        Protected mlMode As Short
        Protected msAssociatedEntity As String
        Protected mlEntityKey As Long
        ''' <summary>
        ''' The full original query string, carried through the postback in a form field.
        ''' </summary>
        Protected msRequestString As String
        Protected msComments As String
        ''' <summary>
        ''' True only when UploadFile stored both the row and the file and committed.
        ''' </summary>
        Protected mbRefreshCaller As Boolean
        ''' <summary>
        ''' Name and value of a post action the caller asked for. Both start empty and are written
        ''' back by AddField on every request, so a postback can read them again.
        ''' </summary>
        Protected msPostActionField As String = ""
        Protected msPostActionValue As String = ""

#Region " Web Form Designer Generated Code "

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
            ClientVendorAllowed = True
            InitPage()
            ' Server.Transfer ends this page's processing, so nothing below runs for WebDAV
            ' companies.
            If f.usingWebDAV(s.CompanyKey) Then
                Server.Transfer("webDAV_attachment_add.aspx")
            End If

            If IsPostBack Then
                msAssociatedEntity = OverrideBlank(Request.Form("AssociatedEntity"))
                ' A missing EntityKey posts as 0.
                mlEntityKey = OverrideBlank(Request.Form("EntityKey"), 0, "")
                msRequestString = OverrideBlank(Request.Form("RequestString"))
                ' Cut to 1000 characters to fit the @Comments parameter, which is VarChar(1000).
                msComments = Left(OverrideBlank(Request.Form("Comments")), 1000)
                ' Defaults to "PostAction" when the field is blank, the same default used on the
                ' first request.
                msPostActionField = OverrideBlank(Request.Form("PostActionField"), "PostAction")
                msPostActionValue = OverrideBlank(Request.Form("PostActionValue"))

                mbRefreshCaller = UploadFile()

            Else
                If Len(Request.QueryString("_mode")) > 0 Then
                    ' mlMode is a Short, so the "_mode" value must convert to a small whole
                    ' number.
                    mlMode = Request("_mode")
                Else
                    mlMode = 1
                End If

                msPostActionField = OverrideBlank(Request.QueryString("PAF"), "PostAction")
                msPostActionValue = OverrideBlank(Request.QueryString("PA"))
                msAssociatedEntity = Request.QueryString("AssociatedEntity")
                mlEntityKey = Request.QueryString("EntityKey")
                msRequestString = Request.QueryString.ToString

            End If

            AddField("PostActionField", msPostActionField)
            AddField("PostActionValue", msPostActionValue)

        End Sub

        ''' <summary>
        ''' Returns True only when the row is inserted, the file is saved and the transaction
        ''' commits. No file part, an empty file, a missing folder, a database error or any
        ''' exception all leave it False, and every case but the first also adds an error message.
        ''' </summary>
        Private Function UploadFile() As Boolean
            Dim oUpload As New WebSupergoo.ABCUpload6.Upload
            Dim oFile As WebSupergoo.ABCUpload6.UploadedFile = oUpload.Files("Attachment")
            Dim sPath As String = GetAppSetting("FileRoot")
            Dim sFileName As String
            Dim lAttachmentKey As Long

            ' Both branches give FileRoot\<LoggedCompanyKey>\Attachments\, adding the separator
            ' only when FileRoot lacks it; e.g. "D:\Files" and company 7 give
            ' "D:\Files\7\Attachments\".
            If Not sPath.EndsWith("\") Then
                sPath &= "\" & s.Session("LoggedCompanyKey") & "\Attachments\"
            Else
                sPath &= s.Session("LoggedCompanyKey") & "\Attachments\"
            End If

            If Not IsNothing(oFile) Then
                If oFile.ContentLength > 0 Then
                    If u.FolderExists(sPath, True) Then
                        Try
                            sFileName = OverrideBlank(oFile.WinSafeFileName)
                            ' The insert runs inside a transaction so it can be rolled back if
                            ' saving the file fails afterwards, leaving no row without a file.
                            db.BeginTransaction()
                            db.RemoveParameters(False)
                            db.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)

                            db.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, DBValue(msAssociatedEntity), 0, 0)
                            db.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(mlEntityKey), 0, 0)
                            db.AddParameter("@AddedBy", SqlDbType.Int, 16, DBValue(s.Session("LoggedUserKey", 0L)), 0, 0)
                            db.AddParameter("@FileName", SqlDbType.VarChar, 255, DBValue(oFile.WinSafeFileName), 0, 0)
                            db.AddParameter("@Comments", SqlDbType.VarChar, 1000, DBValue(msComments), 0, 0)
                            ' Output parameter that returns the new attachment's identity, which
                            ' becomes the file's name on disk.
                            db.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

                            db.ExecNonQuery("sptAttachmentInsert")

                            If db.ErrorCount = 0 Then
                                lAttachmentKey = db.GetParameterValue("@oIdentity")

                                ' The stored name is the identity followed by the upload's
                                ' extension. The download, view and thumbnail pages rebuild the
                                ' path as the key, a dot and the extension of FileName, so the two
                                ' must agree.
                                If oFile.MacBinary Then
                                    oFile.SaveSFM(sPath & lAttachmentKey & oFile.Extension)
                                Else
                                    oFile.SaveAs(sPath & lAttachmentKey & oFile.Extension)
                                End If

                                ' The commit comes after the save, so an exception while saving
                                ' reaches the Catch and rolls back the insert.
                                db.CommitTransaction()
                                UploadFile = True
                            Else
                                ErrorAdd("There were problems uploading the file")
                                db.RollbackTransaction()
                            End If

                        Catch ex As Exception
                            ErrorAdd(ex.Message)
                            db.RollbackTransaction()
                            UploadFile = False
                        End Try
                    Else
                        ErrorAdd("The attachments folder could not be found or created")
                    End If
                Else
                    ErrorAdd("No file was selected")
                    UploadFile = False
                End If
            Else
                UploadFile = False
            End If

        End Function

    End Class
End Namespace
