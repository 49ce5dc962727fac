' Handles WebDAV GET requests by setting the process or forbidden flags and then passing the
' request to the base handler. For a folder inside a project, it zips the folder into a new
' GUID-named folder under DAVTempPath, leaving out the directories the security list excludes, and
' streams the archive as an attachment. Temp folders older than 30 minutes are purged first. For a
' file, it checks view rights and adds an attachment Content-Disposition header unless
' Common.embed is set or the extension appears in EmbedOverride.
Imports ITHit.WebDAV.Server
Imports ITHit.WebDAV.Logger
Imports System.IO
Imports System.Web

Imports System.Data.SqlClient
Imports Newtonsoft.Json

Public Class GetHandler
    Inherits DORLEMEXMethodHandler

#Region " Constructor "
    Public Sub New()
    End Sub
#End Region


    Public Overrides Sub ProcessRequest(ByVal request As ITHit.WebDAV.Server.Request, ByVal response As IResponse, ByVal item As IHierarchyItem)
        initRequest()
        ' A missing item only sets process and leaves the outcome to the base handler.
        If item Is Nothing Then
            process = True
        ElseIf TypeOf (item) Is IFolder Then
            Try
                cleanupTempFolders()
                ' Folder downloads are gated by viewFolder for an empty path with "~", not by the
                ' folder's own path.
                If sec.getSecurityForPath("", "~").viewFolder Then
                    Dim folder As Folder = item
                    Dim bi As String = folder.GetFullPath
                    Dim projPath As ProjectPath = DORLEMEX.getProjectPath(folder.Path)
                    ' A folder outside any project, shown by an empty project number, is never
                    ' zipped. For a company that isOpenCompany rejects, it is forbidden. Otherwise
                    ' no flag is set here.
                    If projPath.projectNumber <> "" Then

                        Dim davtemp As String = u.GetAppSetting("DAVTempPath")
                        Dim zip As New Chilkat.Zip
                        Dim glob As New Chilkat.Global
                        glob.UnlockBundle("YOUR-CHILKAT-UNLOCK-CODE") ' if this fails, trial version expired or extension seats exceeded.
                        zip.TempDir = davtemp
                        ' A fresh GUID-named folder per request keeps concurrent zips apart, and
                        ' it falls under the 30-minute sweep in cleanupTempFolders.
                        Dim zipfolder As String = u.EndsWith(davtemp, "\") & u.cGUID(Guid.NewGuid)
                        If Not Directory.Exists(zipfolder) Then
                            Directory.CreateDirectory(zipfolder)
                        End If
                        Dim zipfilename As String = zipfolder & "\" & folder.Name & ".zip"
                        zip.NewZip(zipfilename)
                        Dim excludes = sec.getSecurityList.getFolderExcludedList(projPath.path)
                        For Each excl As SecurityItem In excludes
                            zip.ExcludeDir(DORLEMEX.buildProjectPath(projPath, excl.path))
                        Next

                        zip.AppendFromDir = bi
                        ' Errors from AppendFiles or WriteZipAndClose are logged, and the zip is
                        ' transmitted only when both succeed.
                        Dim success As Boolean = zip.AppendFiles("*", True)
                        If Not (success) Then
                            writeMessage("Chilkat AppendFiles Zip error: " & zip.LastErrorText, LogLevel.Error)
                        End If

                        Dim written As Boolean = zip.WriteZipAndClose()
                        If Not (written) Then
                            writeMessage("Chilkat WriteZipAndClose Zip error: " & zip.LastErrorText, LogLevel.Error)
                        End If

                        If success And written Then
                            HttpContext.Current.Response.ContentType = "application/x-zip-compressed"
                            HttpContext.Current.Response.AppendHeader("Content-Disposition", "attachment; filename=""" & folder.Name & ".zip""")
                            HttpContext.Current.Response.TransmitFile(zipfilename)
                        Else
                            HttpContext.Current.Response.StatusCode = 500
                        End If
                    ElseIf Not Common.isOpenCompany(DORLEMEX.companyKey) Then
                        forbidden = True
                    End If

                End If
            Catch ex As Exception
                ' The exception message is not logged, and neither process nor forbidden is set in
                ' this branch.
                writeMessage("Error zipping file", LogLevel.Debug)
            End Try
        Else
            If sec.getSecurityForPath(item.Name, "~").viewFolder Then
                process = True
                If Not Common.embed Then
                    ' EmbedOverride is a comma-separated list of extensions to show inline. A
                    ' leading and trailing comma are added so each entry matches as ",ext,". With "pdf,jpg", the
                    ' file "a.PDF" finds ",pdf," and gets no attachment header.
                    Dim d As String = u.OverrideBlank(u.GetAppSetting("EmbedOverride"))
                    Dim b As Boolean = False
                    If d.Length > 0 Then
                        If Not d.EndsWith(",") Then d = d & ","
                        ' A name with no dot, or whose only dot is first such as .pdf, yields no
                        ' extension and so gets the attachment header. A name ending in a dot
                        ' gives an empty extension with the same result.
                        Dim i As Integer = item.Name.LastIndexOf(".")
                        If i > 0 And i < item.Name.Length Then
                            Dim iext As String = item.Name.Substring(i + 1)
                            If iext.Length > 0 AndAlso Not ("," & d.ToLower).IndexOf("," & iext.ToLower & ",") < 0 Then b = True
                        End If

                    End If
                    If Not b Then
                        HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" & """" & item.Name & """")
                    End If
                End If
            Else
                forbidden = True
            End If
        End If
        MyBase.ProcessRequest(request, response, item)
    End Sub

    ''' <summary>
    ''' Deletes, recursively, each subfolder of DAVTempPath created more than 30 minutes ago. Any
    ''' exception, including a failure on a single folder, ends the sweep silently.
    ''' </summary>
    Private Sub cleanupTempFolders()
        Try
            Dim directories() As String = Directory.GetDirectories(u.GetAppSetting("DAVTempPath"))

            For Each dirPath As String In directories
                Dim creationDate As Date = Directory.GetCreationTime(dirPath)
                If DateDiff(DateInterval.Minute, creationDate, Now) > 30 Then Directory.Delete(dirPath, True)
            Next

        Catch ex As Exception
        End Try
    End Sub

End Class
