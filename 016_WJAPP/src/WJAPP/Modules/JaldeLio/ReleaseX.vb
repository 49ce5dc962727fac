' Handles client requests for managing software releases: listing releases, their notes, files and
' deployments, creating and editing releases, notes, files and the release schedule, deleting
' notes and files, and building a downloadable release zip. Each public function first calls
' initRequest and returns its response if that fails; the editing functions then require the
' "sys_update" right. Most then clear the shared parameter list, add fresh parameters, run one
' stored procedure, turn a -1 return value into an error, and answer through setResponse. File
' deletion and download building also work on disk, under folders read from app settings, and
' check each built path with IsWithinFolder first.
Imports System.IO
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup
Imports Chilkat
Imports System.Xml
Imports System.Web.Script.Serialization
Namespace WJAPP.Modules.JaldeLio


''' <summary>
''' Every public function takes an ASObject request and returns an ASObject response; results are
''' put into data and sent back by setResponse.
''' </summary>
Public Class ReleaseX
    Inherits RemoteObjectHandler
    
    ''' <summary>
    ''' Returns the notes list for the About window. It calls initRequest with False, False and
    ''' checks no right, unlike the editing calls, and it adds a header that lets a page from any
    ''' origin read the result.
    ''' </summary>
    Public Function loadReleaseNotesView(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, False, False) Then Return response

        addTable(d.ExecuteDataTable("sptReleaseDetailGetListForAboutWindow"), "releases", "")
        HttpContext.Current.Response.AddHeader("Access-Control-Allow-Origin", "*")
        Return setResponse()
    End Function
    
    ''' <summary>
    ''' Only sends the three listed rights names through packageSetup; no stored procedure runs.
    ''' </summary>
    Public Function loadAddModule(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        packageSetup(data, "", "bill_companysetup,bill_companysetupedit,userpasswords", "", "", "")
        Return setResponse()
    End Function
    
    Public Function loadDashboard(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        ' packageSetup runs only when loaded("loaded") is false.
        If Not loaded("loaded") Then packageSetup(data, "", "sys_update", "", "", "")

        ' Releases
        d.RemoveParameters(False)
        ' sptReleaseGetListPlat returns five result sets, read here by position. Recent, released,
        ' not released, first release and schedule must stay in that order, and fewer than five
        ' tables makes Tables(n) throw.
        Dim ds As DataSet = d.ExecuteDataset("sptReleaseGetListPlat")
        data.Add("releasesRecent", ds.Tables(0))
        data.Add("releasesReleased", ds.Tables(1))
        data.Add("releasesNotReleased", ds.Tables(2))
        data.Add("releasesFirstRelease", ds.Tables(3))
        data.Add("releaseSchedule", ds.Tables(4))

        Return setResponse()
    End Function
    
    Public Function newRelease(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then packageSetup(data, "", "sys_update", "", "", "")

        ' Example: an installOrder of 7 from the client becomes 8 below, so the new release
        ' follows the one it was opened from.
        Dim InstallOrder As Long = u.OverrideBlank(parms("installOrder"), 0L, "")
        InstallOrder += 1

        ' Builds a default release in memory only; nothing is saved until updateNewRelease
        ' receives it back.
        Dim e As New Fluorine.ASObject
        e("ReleaseID") = ""
        e("ReleaseDate") = Today
        e("Status") = 0
        e("Priority") = 0
        e("Description") = DBNull.Value
        e("BackupDatabase") = 0
        e("InstallOrder") = InstallOrder
        e("MajorReleaseKey") = 0
        e("VisibleToCustomer") = 0
        ' The releaseID passed in is stored as the release this new one requires.
        e("RequiresRelease") = u.OverrideBlank(parms("releaseID"), "")
        e("DORLEMEX") = 1
        ' Set together with Status 0 so the client shows a label without a lookup.
        e("StatusName") = "Not Released"
        data("release") = e
        Return setResponse()
    End Function
    
    Public Function loadRelease(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response

        ' Unlike the editing calls, no hasRight check runs here; the long rights list is only
        ' passed to packageSetup.
        If Not loaded("loaded") Then packageSetup(data, "CompanyEditFormState", "sys_update,reportsdesign,bill_companyremoteaccess,editOtherCompanies,bill_companysetupedit,bill_invoiceresearch,bill_invoicing,bill_companysetupdelete,bill_invoicingedit,bill_companysetup", "", "", "")

        d.RemoveParameters(False)
        ' The key goes straight from parms to sptReleaseGet, with no type or size given.
        d.AddParameter("@ReleaseKey", parms("releaseKey"), 0, 0)
        data("release") = d.ExecuteDataTable("sptReleaseGet")

        Return setResponse()
    End Function
    
    Public Function loadReleaseNotes(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response

        d.RemoveParameters(False)
        d.AddParameter("@ReleaseKey", parms("releaseKey"), 0, 0)
        ' Same shape as loadRelease, but it runs sptReleaseDetailGetList and puts the result under
        ' "releaseNotes".
        data("releaseNotes") = d.ExecuteDataTable("sptReleaseDetailGetList")

        Return setResponse()
    End Function
    
    Public Function loadReleaseFiles(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response

        d.RemoveParameters(False)
        d.AddParameter("@ReleaseKey", parms("releaseKey"), 0, 0)
        data("releaseFiles") = d.ExecuteDataTable("sptReleaseFilesGetList")

        Return setResponse()
    End Function
    
    Public Function loadReleaseDeployment(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response

        d.RemoveParameters(False)
        d.AddParameter("@ReleaseKey", parms("releaseKey"), 0, 0)
        data("releaseDeployment") = d.ExecuteDataTable("sptReleaseDeploymentGetList")

        Return setResponse()
    End Function
    
    Public Function updateNewRelease(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        ' The client's "release" object must hold every key read below; this is normally the
        ' object newRelease built.
        Dim e As Fluorine.ASObject = parms("release")

        d.RemoveParameters(False)
        d.AddParameter("@ReleaseID", SqlDbType.VarChar, 50, u.DBValue(e("ReleaseID")), 0, 0)
        d.AddParameter("@ReleaseDate", SqlDbType.SmallDateTime, 16, u.DBValue(e("ReleaseDate")), 0, 0)
        d.AddParameter("@Status", SqlDbType.SmallInt, 16, u.DBValue(e("Status")), 0, 0)
        d.AddParameter("@Priority", SqlDbType.SmallInt, 16, u.DBValue(e("Priority")), 0, 0)
        d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(e("Description")), 0, 0)
        d.AddParameter("@BackupDatabase", SqlDbType.TinyInt, 16, u.DBValue(e("BackupDatabase")), 0, 0)
        d.AddParameter("@InstallOrder", SqlDbType.Int, 16, u.DBValue(e("InstallOrder")), 0, 0)
        ' @oIdentity is declared as an output, between the other parameters, to match what
        ' sptReleaseInsert expects.
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        d.AddParameter("@MajorReleaseKey", SqlDbType.Int, 16, u.DBValue(e("MajorReleaseKey")), 0, 0)
        d.AddParameter("@VisibleToCustomer", SqlDbType.TinyInt, 16, u.DBValue(e("VisibleToCustomer")), 0, 0)
        d.AddParameter("@RequiresRelease", SqlDbType.VarChar, 50, u.DBValue(e("RequiresRelease")), 0, 0)
        d.AddParameter("@DORLEMEX", SqlDbType.TinyInt, 16, u.DBValue(e("DORLEMEX")), 0, 0)
        d.ExecNonQuery("sptReleaseInsert")
        ' Only a return value of -1 is reported, through u.ErrorAdd with "-4". Other negative
        ' values pass without an error.
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then u.ErrorAdd("-4")
        End If

        Return setResponse()
    End Function
    
    Public Function updateRelease(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        Dim e As Fluorine.ASObject = parms("release")

        d.RemoveParameters(False)
        ' Same parameters as the insert, plus the key of the row to change and without the
        ' identity output.
        d.AddParameter("@ReleaseKey", SqlDbType.Int, 16, u.DBValue(e("ReleaseKey")), 0, 0)
        d.AddParameter("@ReleaseID", SqlDbType.VarChar, 50, u.DBValue(e("ReleaseID")), 0, 0)
        d.AddParameter("@ReleaseDate", SqlDbType.SmallDateTime, 16, u.DBValue(e("ReleaseDate")), 0, 0)
        d.AddParameter("@Status", SqlDbType.SmallInt, 16, u.DBValue(e("Status")), 0, 0)
        d.AddParameter("@Priority", SqlDbType.SmallInt, 16, u.DBValue(e("Priority")), 0, 0)
        d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(e("Description")), 0, 0)
        d.AddParameter("@BackupDatabase", SqlDbType.TinyInt, 16, u.DBValue(e("BackupDatabase")), 0, 0)
        d.AddParameter("@InstallOrder", SqlDbType.Int, 16, u.DBValue(e("InstallOrder")), 0, 0)
        d.AddParameter("@MajorReleaseKey", SqlDbType.Int, 16, u.DBValue(e("MajorReleaseKey")), 0, 0)
        d.AddParameter("@VisibleToCustomer", SqlDbType.TinyInt, 16, u.DBValue(e("VisibleToCustomer")), 0, 0)
        d.AddParameter("@RequiresRelease", SqlDbType.VarChar, 50, u.DBValue(e("RequiresRelease")), 0, 0)
        d.AddParameter("@DORLEMEX", SqlDbType.TinyInt, 16, u.DBValue(e("DORLEMEX")), 0, 0)
        d.ExecNonQuery("sptReleaseUpdate")
        If d.ReturnValue < 0 Then
            ' Each procedure in this class has its own error code: -702 here, -703 note insert,
            ' -704 note update, -701 file update, -708 schedule, -705 note delete, -700 and -707
            ' file delete.
            If d.ReturnValue = -1 Then appendError("-702", "row", "", "NJAdmin")
        End If

        Return setResponse()
    End Function
    
    Public Function insertReleaseNote(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        Dim e As Fluorine.ASObject = parms("releaseNote")

        d.RemoveParameters(False)
        d.AddParameter("@ReleaseKey", SqlDbType.Int, 16, u.DBValue(e("ReleaseKey")), 0, 0)
        d.AddParameter("@Subject", SqlDbType.VarChar, 300, u.DBValue(e("Subject")), 0, 0)
        ' The description is sent as Text with no size, so it is not cut to a fixed length the way
        ' Subject is at 300.
        d.AddParameter("@Description", SqlDbType.Text, u.DBValue(e("Description")))
        d.AddParameter("@Completed", SqlDbType.TinyInt, 16, u.DBValue(e("Completed")), 0, 0)
        d.AddParameter("@Priority", SqlDbType.SmallInt, 16, u.DBValue(e("Priority")), 0, 0)
        d.AddParameter("@Type", SqlDbType.VarChar, 50, u.DBValue(e("Type")), 0, 0)
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("sptReleaseDetailInsert")
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then appendError("-703", "row", "", "NJAdmin")
        End If

        Return setResponse()
    End Function
    
    Public Function updateReleaseNote(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        Dim e As Fluorine.ASObject = parms("releaseNote")

        d.RemoveParameters(False)
        ' Same fields as insertReleaseNote, plus the detail key that names the row to update.
        d.AddParameter("@ReleaseDetailKey", SqlDbType.Int, 16, u.DBValue(e("ReleaseDetailKey")), 0, 0)
        d.AddParameter("@ReleaseKey", SqlDbType.Int, 16, u.DBValue(e("ReleaseKey")), 0, 0)
        d.AddParameter("@Subject", SqlDbType.VarChar, 300, u.DBValue(e("Subject")), 0, 0)
        d.AddParameter("@Description", SqlDbType.Text, u.DBValue(e("Description")))
        d.AddParameter("@Completed", SqlDbType.TinyInt, 16, u.DBValue(e("Completed")), 0, 0)
        d.AddParameter("@Priority", SqlDbType.SmallInt, 16, u.DBValue(e("Priority")), 0, 0)
        d.AddParameter("@Type", SqlDbType.VarChar, 50, u.DBValue(e("Type")), 0, 0)
        d.ExecNonQuery("sptReleaseDetailUpdate")
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then appendError("-704", "row", "", "NJAdmin")
        End If

        Return setResponse()
    End Function
    
    Public Function updateReleaseFile(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        d.RemoveParameters(False)
        ' Unlike the other updates, the values come from separate top-level request fields, not
        ' from one object.
        d.AddParameter("@ReleaseFileKey", SqlDbType.Int, 16, u.DBValue(parms("releaseFileKey")), 0, 0)
        d.AddParameter("@ReleaseKey", SqlDbType.Int, 16, u.DBValue(parms("releaseKey")), 0, 0)
        d.AddParameter("@Type", SqlDbType.SmallInt, 16, u.DBValue(parms("releaseType")), 0, 0)
        d.AddParameter("@InstallOrder", SqlDbType.Int, 16, u.DBValue(parms("releaseInstallOrder")), 0, 0)
        d.ExecNonQuery("sptReleaseFilesUpdate")
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then appendError("-701", "row", "", "NJAdmin")
        End If

        Return setResponse()
    End Function
    
    Public Function updateReleaseSchedule(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        Dim e As Fluorine.ASObject = parms("releaseSchedule")

        d.RemoveParameters(False)
        ' No key parameter is sent; sptReleaseScheduleUpdate gets only the five schedule dates.
        d.AddParameter("@SquashMergeDate", SqlDbType.SmallDateTime, 16, u.DBValue(e("SquashMergeDate")), 0, 0)
        d.AddParameter("@LatestTestingDate", SqlDbType.SmallDateTime, 16, u.DBValue(e("LatestTestingDate")), 0, 0)
        d.AddParameter("@CodePullDate", SqlDbType.SmallDateTime, 16, u.DBValue(e("CodePullDate")), 0, 0)
        d.AddParameter("@HostedReleaseDate", SqlDbType.SmallDateTime, 16, u.DBValue(e("HostedReleaseDate")), 0, 0)
        d.AddParameter("@InstalledReleaseDate", SqlDbType.SmallDateTime, 16, u.DBValue(e("InstalledReleaseDate")), 0, 0)
        d.ExecNonQuery("sptReleaseScheduleUpdate")
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then appendError("-708", "row", "", "NJAdmin")
        End If

        Return setResponse()
    End Function
    
    Public Function deleteReleaseNote(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        d.RemoveParameters(False)
        ' The key is passed as received, without going through u.DBValue as in the other calls.
        d.AddParameter("@ReleaseDetailKey", SqlDbType.Int, 16, parms("releaseDetailKey"), 0, 0)
        d.ExecNonQuery("sptReleaseDetailDelete")
        ' The return value is checked only when ErrorCount is 0, so a failed call is not reported
        ' a second time as -705.
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then appendError("-705", "row", "", "NJAdmin")
            End If
        End If

        Return setResponse()
    End Function
    
    Public Function deleteReleaseFile(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        Dim ReleaseFileKey As Long = parms("releaseFileKey")
        Dim ReleaseID As String = parms("releaseID")
        Dim FileName As String = parms("fileName")

        ' releaseRoot ends in "\" and path becomes root + ReleaseID + "\", so plain string joins
        ' build the file path.
        Dim releaseRoot As String = u.EndsWith(u.GetAppSetting("ReleaseFilePath"), "\")
        Dim path As String = u.EndsWith(releaseRoot & ReleaseID, "\")

        ' Both the release folder and the file must resolve inside their parent. Example: a
        ' FileName of "..\x.dll" resolves to the root itself, not under path, so the call ends
        ' with -707 before anything is changed.
        If Not IsWithinFolder(releaseRoot, path) OrElse Not IsWithinFolder(path, path & FileName) Then
            appendError("-707", "row", "", "NJAdmin")
            Return setResponse()
        End If

        Try
            ' The database row is deleted inside a transaction, and the commit waits until the
            ' file is gone. If the file can't be deleted, the row and the file stay in step.
            d.BeginTransaction()

            d.RemoveParameters(False)
            d.AddParameter("@ReleaseFileKey", SqlDbType.Int, 16, ReleaseFileKey, 0, 0)
            d.ExecNonQuery("sptReleaseFilesDelete")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then appendError("-700", "row", "", "NJAdmin")
                    ' A negative return value rolls back; only -1 adds an error message.
                    d.RollbackTransaction()
                Else
                    ' A file that is already missing doesn't block the delete: the row is still
                    ' removed and committed.
                    If u.FileExists(path & FileName, True) Then
                        ' try to delete the file
                        Dim fi As System.IO.FileInfo = New FileInfo(path & FileName)
                        Try
                            fi.Delete()
                        Catch
                            ' Rolling back here keeps the row, because the file it points to is
                            ' still on disk.
                            d.RollbackTransaction()
                            appendError("-707", "row", "", "NJAdmin")
                            Return setResponse()
                        End Try
                    End If
                    d.CommitTransaction()
                End If
            Else
                d.RollbackTransaction()
            End If

        Catch ex As Exception
            ' The rollback may itself throw, for example if the transaction has already ended.
            ' That is ignored so the -700 error is still added.
            Try
                d.RollbackTransaction()
            Catch
            End Try
            appendError("-700", "row", "", "NJAdmin")
        End Try

        Return setResponse()
    End Function
    
    Public Function releaseCreateDownload(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("sys_update", True) Then Return setResponseAccessDenied()

        ' The client's release object must hold ReleaseKey, ReleaseID, RequiresRelease,
        ' BackupDatabase, Priority, Description and InstallOrder.
        Dim release As Fluorine.ASObject = parms("release")
        Dim ReleaseKey As Long = release("ReleaseKey")
        Dim ReleaseID As String = release("ReleaseID")

        Dim relDownload As String = u.GetAppSetting("DownloadReleaseFilePath")
        Dim relStaging As String = u.GetAppSetting("DownloadStagingFilePath") & ReleaseID

        ' relStaging is the setting with ReleaseID appended directly. A ReleaseID that climbs out
        ' of the setting's folder is rejected before any file is touched.
        If Not IsWithinFolder(u.GetAppSetting("DownloadStagingFilePath"), relStaging) Then
            appendError("-700", "row", "", "NJAdmin")
            Return setResponse()
        End If

        ' clean up staging
        u.FolderExists(relStaging, True)

        ' Deletes everything left in staging, including an earlier zip and ReleaseData.xml, so the
        ' new zip holds only this run's files. This must come before the writes below, because
        ' FileMode.CreateNew throws if the file already exists.
        For Each f As String In Directory.GetFiles(relStaging)
            File.Delete(f)
        Next

        ' release data
        Dim xmlDoc As XmlDocument = New XmlDocument()
        ' The root <release> element holds the release fields as attributes. Its <releaseFiles>
        ' child gets one <releaseFile> element per row, with the fields as child elements.
        xmlDoc.LoadXml("<release />")
        Dim release_node As XmlElement = xmlDoc.DocumentElement
        u.XMLSetAttrValue(xmlDoc, release_node, "ReleaseKey", ReleaseKey)
        u.XMLSetAttrValue(xmlDoc, release_node, "ReleaseID", ReleaseID)
        u.XMLSetAttrValue(xmlDoc, release_node, "RequiresRelease", release("RequiresRelease"))
        u.XMLSetAttrValue(xmlDoc, release_node, "BackupDatabase", release("BackupDatabase"))
        u.XMLSetAttrValue(xmlDoc, release_node, "Priority", release("Priority"))
        u.XMLSetAttrValue(xmlDoc, release_node, "Description", release("Description"))
        u.XMLSetAttrValue(xmlDoc, release_node, "InstallOrder", release("InstallOrder"))
        Dim releaseFilesNode As XmlElement = u.XMLAppendChild(xmlDoc, release_node, "releaseFiles", "", False)

        ' get the release files
        d.RemoveParameters(False)
        d.AddParameter("@ReleaseKey", ReleaseKey, 0, 0)
        Dim dv As DataView = d.ExecuteDataView("sptReleaseFilesGetList")
        ' Only when the list is populated is each file written to XML and copied from the release
        ' folder into staging.
        If d.Populated Then
            For Each r As DataRowView In dv
                Dim releaseFileNode As XmlElement = u.XMLAppendChild(xmlDoc, releaseFilesNode, "releaseFile", "", False)
                u.XMLAppendChild(xmlDoc, releaseFileNode, "ReleaseFileKey", CStr(u.OverrideNull(r("ReleaseFileKey"), 0L)), False)
                u.XMLAppendChild(xmlDoc, releaseFileNode, "ReleaseKey", CStr(ReleaseKey), False)
                u.XMLAppendChild(xmlDoc, releaseFileNode, "FileName", u.OverrideNull(r("FileName")), False)
                u.XMLAppendChild(xmlDoc, releaseFileNode, "Type", CStr(u.OverrideNull(r("Type"), 0L)), False)
                u.XMLAppendChild(xmlDoc, releaseFileNode, "InstallOrder", CStr(u.OverrideNull(r("InstallOrder"), 0L)), False)

                ' GetReleaseFile returns Nothing for an empty or unreadable file. Such a file is
                ' listed in the XML but not copied into staging.
                Dim content() As Byte = GetReleaseFile(ReleaseKey, ReleaseID, u.OverrideNull(r("FileName")), CInt(u.OverrideNull(r("Type"), 0L)))
                If Not IsNothing(content) Then
                    Dim FilePathName As String = u.EndsWith(relStaging, "\") & u.OverrideNull(r("FileName"))
                    ' CreateNew needs a free name, which the staging sweep above provides.
                    Dim fs As FileStream = New FileStream(FilePathName, FileMode.CreateNew)
                    fs.Write(content, 0, content.Length)
                    fs.Close()
                End If
            Next
        End If

        ' save the xml file
        Dim fileReleaseData As String = u.EndsWith(relStaging, "\") & "ReleaseData.xml"
        ' Saved into staging before zipping so the zip picks it up with the release files.
        xmlDoc.Save(fileReleaseData)

        ' zip all the release files
        Dim strInstallOrder As String = String.Format("{0:d4}", release("InstallOrder"))
        Dim zipFile As String = u.EndsWith(relStaging, "\") & ReleaseID & ".zip"
        Dim lastError As String
        Dim zip As New Chilkat.Zip()
        Dim glob As New Chilkat.Global()
        Dim chilkatAuth As String = "CHILKAT_UNLOCK_CODE"
        glob.UnlockBundle(chilkatAuth)
        With zip
            ' TempDir points at staging so the zip's temporary files go there too.
            .TempDir = relStaging
            .NewZip(zipFile)
            ' Adds everything in staging, including subfolders, to the zip.
            If (.AppendFiles(u.EndsWith(relStaging, "\") & "*.*", True) <> True) Then
                lastError = .LastErrorText
            End If

            If (.WriteZipAndClose() <> True) Then
                lastError = .LastErrorText
            End If
        End With
        ' lastError holds the text of the last step that failed. Any failure stops the call before
        ' the copy, so a broken zip is never published.
        If lastError IsNot Nothing Then
            appendError(lastError, "row")
            Return setResponse()
        End If

        ' copy the zip file to the release download folder
        Dim downloadFile As String = u.EndsWith(relDownload, "\") & strInstallOrder & "_Rel_" & ReleaseID & ".zip"
        ' Example: InstallOrder 8 is formatted "{0:d4}" to "0008", giving "0008_Rel_" + ReleaseID
        ' + ".zip" in the download folder.
        If Not IsWithinFolder(u.EndsWith(relDownload, "\"), downloadFile) Then
            appendError("-700", "row", "", "NJAdmin")
            Return setResponse()
        End If
        ' Overwrite is True, so building the same release again replaces its earlier download.
        File.Copy(zipFile, downloadFile, True)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Resolves both paths and tests whether target lies strictly under baseFolder, ignoring case.
    ''' Example: base "C:\Rel\" with target "C:\Rel\..\x" resolves to "C:\x", which doesn't start
    ''' with "C:\Rel\", so it returns False.
    ''' </summary>
    Private Function IsWithinFolder(ByVal baseFolder As String, ByVal target As String) As Boolean
        Try
            ' An empty or Nothing baseFolder becomes ".", which resolves to the process's current
            ' directory.
            Dim root As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
            Dim full As String = System.IO.Path.GetFullPath(target)
            ' The length test rejects a target equal to the base itself.
            Return full.StartsWith(root, StringComparison.OrdinalIgnoreCase) AndAlso full.Length > root.Length
        Catch
            ' Any exception from GetFullPath, such as a path with invalid characters or a null
            ' target, counts as outside.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads a whole file from the release folder for ReleaseID into a byte array. It returns
    ''' Nothing for an empty file and, after adding a -700 error, for a file that fails to open.
    ''' </summary>
    Private Function GetReleaseFile(ByVal ReleaseKey As Long, ByVal ReleaseID As String, ByVal FileName As String, ByVal FileType As Integer) As Byte()
        '------------------------------------------------------------------------------
        ' GetReleaseFile
        '------------------------------------------------------------------------------
        Dim content() As Byte = Nothing
        Dim fs As FileStream = Nothing

        Try
            Dim path As String = u.EndsWith(u.GetAppSetting("ReleaseFilePath"), "\") & ReleaseID
            Dim fi As System.IO.FileInfo = New FileInfo(u.EndsWith(path, "\") & FileName)

            ' Open the stream and read it back.
            fs = fi.OpenRead()
            Dim size As Long = fs.Length
            ' content is still Nothing here, so an empty file makes the caller skip writing it to
            ' staging.
            If size = 0 Then
                Return content
            End If
            ' The upper bound is size - 1, so the array holds exactly size bytes.
            content = New Byte(CInt(size) - 1) {}
            fs.Read(content, 0, size)
            fs.Close()

            fi = Nothing
            ' fs is cleared after Close so the Finally block doesn't close it a second time.
            fs = Nothing
            Return content
        Catch EX As Exception
            ' The failure is added as an error, but the zip build goes on with the other files.
            appendError("-700", "row", "", "NJAdmin")
            Return content
        Finally
            ' Closes the stream when an exception happened after it opened.
            If fs IsNot Nothing Then fs.Close()
        End Try
    End Function

End Class


End Namespace
