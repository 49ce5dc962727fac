' Serves the admin activation-history screen over Flash remoting. Each public function takes an
' ASObject request and runs initRequest; only when that succeeds does it query the database, the
' FileRoot share or the WebDAV server, then build the reply with setResponse. Most functions first
' call Framework.Functions.usingWebDAV to learn where the company keeps its files, then run either
' a database query or a FileSystemObject scan. getWebDAVAttachmentsToDelete lists the attachment
' paths and review rounds that the client then passes one at a time to deleteWebDAVAttachment and
' deleteDeliverableFiles. deleteDeliverableFiles sets FilesDeleted, so a purged round drops out of
' the next listing.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Admin

Public Class ActivationHistory
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Returns two result sets from sptActivationHistoryGet, the first as CurrentUsers and the
    ''' second as ActivationHistory, so the procedure must yield at least two tables in that order.
    ''' A blank CompanyKey is sent as 0.
    ''' </summary>
    Public Function getActivationHistory(ByVal request As ASObject) As ASObject

        ' When initRequest fails, response is returned as it stands and no query runs; every
        ' public function here follows this pattern.
        If initRequest(request) Then

            companyKey = u.OverrideBlank(parms.Item("CompanyKey"), 0)
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            Dim ds As DataSet = d.ExecuteDataset("sptActivationHistoryGet")
            addTable(ds.Tables(0), "CurrentUsers")
            addTable(ds.Tables(1), "ActivationHistory")


            Return setResponse()
        Else
            Return response
        End If
    End Function

    ''' <summary>
    ''' Turns a byte count into a label rounded to two decimals. Counts at or above 1,074,000,000
    ''' are divided by that same figure and tagged GB; smaller ones are divided by 1,048,576 and
    ''' tagged MB. For example, 2,148,000,000 gives "2 GB", while 1,073,741,824 stays under the
    ''' threshold and gives "1024 MB".
    ''' </summary>
    Private Function formatSizeLabel(ByVal size As Long) As String
        If size >= 1074000000 Then
            Return u.Round((CDbl(size) / 1074000000.0), 2).ToString & " GB"
        Else
            Return u.Round((CDbl(size) / 1048576.0), 2).ToString & " MB"
        End If
    End Function

    ''' <summary>
    ''' Reports attachment usage as a text label in AttachmentDiskSpace. WebDAV companies get the
    ''' sum of tAttachment.Size; the others get the size of the Attachments folder under
    ''' FileRoot\CompanyKey.
    ''' </summary>
    Public Function getAttachmentSize(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            Dim sAttachSize As String
            Dim f As New Framework.Functions
            companyKey = u.OverrideBlank(parms.Item("CompanyKey"), 0)
            If f.usingWebDAV(companyKey) Then
                ' Size is cast to bigint before summing, so a company total can exceed the int
                ' range. A company with no rows yields a NULL sum, which OverrideNull turns into 0
                ' and formatSizeLabel into "0 MB".
                Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT SUM(CAST(Size as bigint)) AS FileSize FROM tAttachment (nolock) where CompanyKey=" & companyKey)
                If Not dr Is Nothing Then
                    sAttachSize = formatSizeLabel(u.OverrideNull(dr.Item("FileSize"), 0))
                End If
            Else
                Try
                    ' Only the company folder is checked. If it exists but has no Attachments
                    ' subfolder, getfolder throws and the catch reports "0 MB". If the company
                    ' folder is missing, sAttachSize is never assigned.
                    If u.FolderExists(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey) Then
                        Dim oFSO, oFolder
                        oFSO = CreateObject("Scripting.FileSystemObject")
                        oFolder = oFSO.getfolder(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey & "/Attachments")
                        Dim lSize As Double = oFolder.Size
                        ' FormatNumber with -1 uses the regional default number of decimals,
                        ' unlike the fixed two of formatSizeLabel.
                        sAttachSize = FormatNumber((lSize / 1048576), -1) & " MB"
                    End If
                Catch ex As Exception
                    sAttachSize = "0 MB"
                End Try
            End If

            response.Item("AttachmentDiskSpace") = sAttachSize

            Return setResponse()
        Else
            Return response
        End If
    End Function

    ''' <summary>
    ''' The WebDAV branch reads the sizes already stored in tPreference, with the date they were
    ''' taken, rather than summing live. The share branch measures the whole company folder, not
    ''' just Attachments.
    ''' </summary>
    Public Function getDiskSpace(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            companyKey = u.OverrideBlank(parms.Item("CompanyKey"), 0)
            Dim sSize As String
            Dim f As New Framework.Functions
            If f.usingWebDAV(companyKey) Then
                companyKey = u.OverrideBlank(parms.Item("CompanyKey"), 0)
                Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT ProjectFileSize, ReviewFileSize, FileSizeDate FROM tPreference (nolock) where CompanyKey=" & companyKey)
                If Not dr Is Nothing Then
                    response.Item("ProjectFileSize") = formatSizeLabel(u.OverrideNull(dr.Item("ProjectFileSize"), 0))
                    response.Item("ReviewFileSize") = formatSizeLabel(u.OverrideNull(dr.Item("ReviewFileSize"), 0))
                    response.Item("FileSizeDate") = dr.Item("FileSizeDate")
                End If
            Else


                Try
                    If u.FolderExists(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey) Then
                        Dim oFSO, oFolder
                        oFSO = CreateObject("Scripting.FileSystemObject")
                        oFolder = oFSO.getfolder(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey)
                        Dim lSize As Double = oFolder.Size
                        sSize = FormatNumber((lSize / 1048576), -1)
                    End If
                Catch ex As Exception
                    ' Any failure while reading the folder reports 0 instead of raising an error
                    ' to the client.
                    sSize = 0
                End Try
            End If

            ' DiskSpace is a bare number of megabytes with no unit suffix. On the WebDAV path
            ' sSize is never assigned, so only the three tPreference fields carry values.
            response.Item("DiskSpace") = sSize

            Return setResponse()
        Else
            Return response
        End If
    End Function
    ''' <summary>
    ''' Lists the company's attachments with two added columns: Size (text) and Valid (1 or 0).
    ''' GetSize fills them row by row only for share-based companies. For WebDAV companies both
    ''' columns stay empty and BadKeys is not sent.
    ''' </summary>
    Public Function getAttachmentData(ByVal request As ASObject) As ASObject
        If initRequest(request) Then

            companyKey = u.OverrideBlank(parms.Item("CompanyKey"), 0)
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)

            Dim dv As DataView = d.ExecuteDataView("sptAttachmentGetCompanyList")
            dv.Table.Columns.Add("Size", GetType(String))
            dv.Table.Columns.Add("Valid", GetType(Integer))


            Dim msBadKeys As String = ""
            Dim f As New Framework.Functions
            Dim webDAV As Boolean = f.usingWebDAV(companyKey)
            If Not webDAV Then
                For Each row As DataRowView In dv
                    GetSize(row, companyKey, msBadKeys)
                Next
            End If

            addTable(dv.Table, "AttachmentFiles")
            If Not webDAV Then
                response.Item("BadKeys") = msBadKeys
            End If

            Return setResponse()
        Else
            Return response
        End If
    End Function

    ''' <summary>
    ''' Measures one attachment file on the share and writes Size and Valid back into its row,
    ''' appending the key to msBadKeys when the file cannot be read. The path is
    ''' FileRoot\key\Attachments\ followed by AttachmentKey, a dot and the extension u.FileExtension
    ''' takes from FileName. For example, key 12 and attachment 345 give ...\12\Attachments\345.
    ''' plus that extension.
    ''' </summary>
    Protected Sub GetSize(ByRef row As DataRowView, ByVal key As Long, ByRef msBadKeys As String)
        Dim msFileName As String = u.OverrideNull(row.Item("FileName"))
        Dim mlAttachmentKey As Long = u.OverrideNull(row.Item("AttachmentKey"), 0)

        Dim sAttachmentfolder As String = u.GetAppSetting("FileRoot")
        Dim msSize As String
        Dim mlbytes As Long = 0
        Dim mlValid As Long = 1
        If sAttachmentfolder.EndsWith("\") = False Then sAttachmentfolder = sAttachmentfolder & "\"
        sAttachmentfolder = sAttachmentfolder & key & "\Attachments\"
        ' If the Attachments folder is missing, the path stays a folder path and GetFile fails.
        ' The row is then marked "File Not found" with Valid 0.
        If u.FolderExists(sAttachmentfolder) Then
            sAttachmentfolder = sAttachmentfolder & mlAttachmentKey.ToString & "." & u.FileExtension(msFileName)
        End If
        Try
            Dim oFSO, oFile
            oFSO = CreateObject("Scripting.FileSystemObject")
            oFile = oFSO.GetFile(sAttachmentfolder)
            mlbytes = oFile.Size
            msSize = FormatNumber((mlbytes / 1048576), -1) 'size in MB
        Catch ex As Exception
            msSize = "File Not found"
            mlValid = 0
            ' Keys are joined with "| ", so missing attachments 5 and 9 give "5| 9".
            If msBadKeys.Length > 0 Then
                msBadKeys = msBadKeys & "| "
            End If

            msBadKeys = msBadKeys & mlAttachmentKey
        End Try
        ' BeginEdit and EndEdit commit both new column values to the underlying row together.
        row.BeginEdit()
        row.Item("Size") = msSize
        row.Item("Valid") = mlValid
        row.EndEdit()
    End Sub
    ''' <summary>
    ''' Deletes the single attachment named in the Selected parameter through
    ''' Framework.Functions.DeleteAttachment, using the companyKey and userKey the handler holds. A
    ''' blank key is passed as 0.
    ''' </summary>
    Public Function deleteData(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            Dim selRow As ASObject = CType(parms.Item("Selected"), ASObject)
            Dim alAttachmentKey As Long = u.OverrideBlank(selRow.Item("AttachmentKey"), 0)
            Dim f As New Framework.Functions
            f.DeleteAttachment(alAttachmentKey, companyKey, userKey)
            Return setResponse()
        Else
            Return response
        End If
    End Function
    ''' <summary>
    ''' Counts, sizes and lists the attachments older than DeleteDate for the chosen entity types,
    ''' and can also list review rounds whose files may be purged. Every criteria entry other than
    ''' DeleteDate, AllTypes and the Flex mx_internal_uid is an AssociatedEntity name, selected when
    ''' its value is 1.
    ''' </summary>
    Public Function getWebDAVAttachmentsToDelete(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            Dim critRow As ASObject = CType(parms.Item("criteria"), ASObject)

            Dim alDelAttachments As New ArrayList
            Dim mbAllSrcTypes As Boolean = False
            Dim mdDeleteDate As Date
            Dim mbAllTypes As Boolean

            For Each keyPair As DictionaryEntry In critRow
                Select Case keyPair.Key
                    Case "DeleteDate"
                        mdDeleteDate = CDate(keyPair.Value)
                    Case "AllTypes"
                        mbAllTypes = u.DBBool(keyPair.Value)
                        ' AllTypes also pulls in review rounds, as if Deliverables had been
                        ' selected.
                        If mbAllTypes Then mbAllSrcTypes = True

                    Case "mx_internal_uid"
                        Continue For
                    Case Else

                        Dim mlAssociated As Long = u.OverrideBlank(keyPair.Value, 0)
                        If mlAssociated = 1 Then
                            ' Deliverables is not an attachment entity; selecting it only adds the
                            ' review-round query below.
                            If keyPair.Key = "Deliverables" Then
                                ' review files for project. 
                                mbAllSrcTypes = True

                            Else
                                ' Each name is wrapped in single quotes, with inner quotes
                                ' doubled, for the IN list. For example, Project=1 and Task=0 give
                                ' AssociatedEntity IN ('Project').
                                alDelAttachments.Add("'" & CStr(keyPair.Key).Replace("'", "''") & "'")
                            End If
                        End If
                End Select
            Next

            ' go into database and delete any records
            Dim msWhereClause As String = " WHERE CompanyKey = " & companyKey _
                                        & " AND DateAdded < '" & u.getSQLDate(mdDeleteDate) & "'"

            ' Without AllTypes the filter is limited to the selected entities. With none selected,
            ' 1=2 matches no rows, so the totals come back as 0 and the path table is empty.
            If Not mbAllTypes Then

                If alDelAttachments.Count > 0 Then
                    msWhereClause = msWhereClause & " AND AssociatedEntity IN (" & Join(alDelAttachments.ToArray, ",") & ")"
                Else
                    ' don't delete anything.
                    msWhereClause = msWhereClause & " AND 1=2"
                End If
            End If
            ' The totals here and the path list below share the same WHERE clause, so the count
            ' and size describe exactly the paths returned in "table".
            Dim msSQL As String = "SELECT COUNT(*) AS TotalAtt, SUM(CAST(Size as bigint)) AS TotalSize" _
                                & " FROM tAttachment (nolock)" _
                                & msWhereClause

            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, msSQL)
            If Not dr Is Nothing Then
                response.Item("TotalAtt") = u.OverrideNull(dr.Item("TotalAtt"), 0)
                response.Item("TotalSize") = formatSizeLabel(u.OverrideNull(dr.Item("TotalSize"), 0))

            End If

            msSQL = "SELECT Path AS Name" _
                                & " FROM tAttachment (nolock)" _
                                & msWhereClause
            addTable(d.ExecuteDataTable(CommandType.Text, msSQL), "table")

            ' Rounds already marked FilesDeleted by deleteDeliverableFiles are left out, as are
            ' rounds created on or after DeleteDate.
            If mbAllSrcTypes Then
                ' get all the reviews for all the projects for this company.
                msSQL = "SELECT rr.ReviewRoundKey, rr.ReviewDeliverableKey" _
                      & " FROM tReviewRound rr (nolock)" _
                        & " INNER JOIN tReviewDeliverable rd (NOLOCK) ON rr.ReviewDeliverableKey = rd.ReviewDeliverableKey" _
                        & " WHERE ISNULL(rr.FilesDeleted, 0) = 0 AND rd.CompanyKey = " & companyKey _
                        & " AND rr.DateCreated < '" & u.getSQLDate(mdDeleteDate) & "'"
                addTable(d.ExecuteDataTable(CommandType.Text, msSQL), "deliverables")
            End If

            Return setResponse()
        Else
            Return response
        End If
    End Function

    ''' <summary>
    ''' Returns the WebDAV size of the named attachment folder, divided by 1,048,576 and rounded to
    ''' two decimals.
    ''' </summary>
    Public Function getFolderSize(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            Dim folder As ASObject = CType(parms.Item("folder"), ASObject)
            Dim f As New Framework.Functions
            Dim dav As New Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, f.GetWebDAVServerOptions(companyKey).optionsString)

            response.Item("size") = u.Round((dav.getAttachmentFolderSize(u.OverrideBlank(folder.Item("Name"))) / 1048576), 2)


            Return setResponse()
        Else
            Return response
        End If
    End Function
    ''' <summary>
    ''' Deletes one path from the list built by getWebDAVAttachmentsToDelete. If
    ''' sptAttachmentGetByPath maps the path to an attachment record, DeleteAttachment removes it by
    ''' key; otherwise the folder under attachments/ on the WebDAV server is deleted directly.
    ''' </summary>
    Public Function deleteWebDAVAttachment(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            Dim folder As ASObject = CType(parms.Item("folder"), ASObject)
            Dim msPath As String = u.OverrideBlank(folder.Item("Name"))
            Dim alAttachmentKey As Long

            ' see if the path is an old attachment: 
            d.RemoveParameters(False)
            d.AddParameter("@Path", msPath)

            d.AddParameter("@CompanyKey", companyKey)
            Dim row As DataRow = d.ExecuteDataRow("sptAttachmentGetByPath")
            If Not row Is Nothing Then
                alAttachmentKey = u.OverrideNull(row.Item("AttachmentKey"), 0)
            End If


            Dim f As New Framework.Functions
            If alAttachmentKey > 0 Then
                f.DeleteAttachment(alAttachmentKey, companyKey, userKey)
            ElseIf Array.IndexOf(HttpUtility.UrlDecode(msPath).Replace("\", "/").Split("/"c), "..") < 0 Then
                u.logDebug(vbCrLf & "Delete Attachment from Activation History. Path: " & msPath & vbCrLf & "UserKey: " & vbCrLf & userKey.ToString & vbCrLf + vbCrLf)
                Dim dav As New Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, f.GetWebDAVServerOptions(companyKey).optionsString)
                dav.deleteFolder(dav.pathEndsWith(dav.webDAVServerURL, False) & "attachments/" & msPath)

            End If
            Return setResponse()
        Else
            Return response
        End If
    End Function

    ''' <summary>
    ''' Removes one review round's files from reviews/DeliverableKey/RoundKey on the WebDAV server.
    ''' Only when deleteFolder reports success is the round marked FilesDeleted, which drops it from
    ''' the next getWebDAVAttachmentsToDelete listing. A request without a deliverable deletes
    ''' nothing but still returns setResponse.
    ''' </summary>
    Public Function deleteDeliverableFiles(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            If parms.Item("deliverable") IsNot Nothing Then
                Dim deliverable As ASObject = CType(parms.Item("deliverable"), ASObject)
                Dim lDeliverableKey As Long = u.OverrideBlank(deliverable.Item("ReviewDeliverableKey"), 0)
                Dim lReviewKey As Long = u.OverrideBlank(deliverable.Item("ReviewRoundKey"), 0)
                Dim f As New Framework.Functions
                u.logDebug(vbCrLf & "Delete Deliverable from Activation History. DeliverableKey: " & lDeliverableKey & vbCrLf & "RoundKey: " & lReviewKey & vbCrLf & "UserKey: " & vbCrLf & userKey.ToString & vbCrLf + vbCrLf)
                Dim dav As New Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, f.GetWebDAVServerOptions(companyKey).optionsString)
                Dim bDeleted As Boolean = dav.deleteFolder(dav.pathEndsWith(dav.webDAVServerURL, False) & "reviews/" & lDeliverableKey & "/" & lReviewKey)
                If bDeleted Then
                    d.ExecNonQuery(CommandType.Text, "UPDATE tReviewRound SET FilesDeleted = 1 WHERE ReviewRoundKey = " & lReviewKey.ToString, True)
                End If
            Else
                Debug.Print("Nothing here")
            End If

            Return setResponse()
        Else
            Return response
        End If

    End Function
End Class
End Namespace
