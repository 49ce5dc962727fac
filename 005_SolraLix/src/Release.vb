Imports Microsoft.Win32
Imports System.Xml
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports SolraLix.PAAdmin

Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net

Partial Public Class Release

  ''' <summary>
  ''' When True, InstallWeb first copies each file it is about to overwrite into
  ''' Releases\&lt;ReleaseID&gt;\Backup\Web; as False, that backup loop is skipped entirely.
  ''' </summary>
  Private Const kBackupAndRollback As Boolean = False

#Region "Class Variables"

  Private msRelease As Data
  Private mlCurrentRow As Long = 0
  ''' <summary>
  ''' Log of the current run, built by AppendLogText; InstallNow empties it when an install starts
  ''' and sends it to the service with UpdateInstaled.
  ''' </summary>
  Private msLogText As String = ""
  Private miNewReleaseCount As Integer = 0
  ''' <summary>
  ''' Release key for which InstallNow has already re-downloaded files; it limits InstallNow's
  ''' download-and-retry recursion to one successful re-download per key for the life of this
  ''' object.
  ''' </summary>
  Private mlLookForFilesReleaseKey As Long = 0
  Private msReleaseLogInfo As String = ""
  ''' <summary>
  ''' These are fields rather than locals because InstallNow opens the transaction and InstallSQL
  ''' then runs every batch through cmd inside it; InstallNow's Finally closes and clears them.
  ''' </summary>
  Private con As SqlConnection
  Private cmd As SqlCommand
  Private tran As SqlTransaction
  ''' <summary>
  ''' sSQL and iBatchCount hold the batch being executed and its 1-based number, so the error
  ''' handlers can log which batch failed.
  ''' </summary>
  Private sSQL As String
  Private iBatchCount As Long
  Private mlReleaseKey As Long
  ''' <summary>
  ''' Keys of releases first seen in the current GetReleaseData call; it is recreated when that call
  ''' starts and set to Nothing when it ends, so BuildReleaseLogInfo can only use it during that
  ''' call.
  ''' </summary>
  Private mcolReleasesDownloaded As New Collection
  Public msReleaseNotes As String
  Public bSetInstallButton As Boolean = False
  Public u As New Utilities
  Private d As DAL
  Public moSettings As Config
  Private msAppPath As String

#End Region

#Region "Release Data"

  ''' <summary>
  ''' Updated only when GetReleaseData reaches its end; an early return or an exception leaves the
  ''' previous count.
  ''' </summary>
  Public ReadOnly Property NewReleaseCount() As Integer
    Get
      Return miNewReleaseCount
    End Get
  End Property

  Public Property ReleaseKey() As Long
    Get
      Return mlReleaseKey
    End Get
    Set(ByVal Value As Long)
      mlReleaseKey = Value
    End Set
  End Property

#End Region

#Region "Release File Methods"

  ''' <summary>
  ''' Pulls the site's release list and merges it into msRelease. Release and ReleaseDetail rows are
  ''' updated in place when their key already exists and are added otherwise, while ReleaseFile rows
  ''' are replaced wholesale. It then downloads files not yet on disk, builds the notes and saves
  ''' release.xml. Returns True only when data arrived and every needed file was obtained; errors,
  ''' including the version-check exception, are logged and give False.
  ''' </summary>
  Public Function GetReleaseData(Unattended As Boolean) As Boolean


    Dim bStatus As Boolean = False
    Dim wsRelease As WebRelease
    Dim dsRelease As DataSet
    Dim dr As DataRowView
    Dim drLocal As DataRowView
    Dim dv As DataView
    Dim dvLocal As DataView
    Dim dvDetail As DataView
    Dim xml As New Chilkat.Xml

    mcolReleasesDownloaded = New Collection

    Try

      If versionCheck() Then
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls12
        wsRelease = New WebRelease
        LogMessage("Getting Release Data")
        LogMessage("SiteID =>" & moSettings.SiteID)
        dsRelease = wsRelease.GetReleaseInfoX64(moSettings.SiteID)
        LogMessage("Got Release Data")
        ' A Nothing dataset is reported as an invalid SiteID; the method still goes on to
        ' SaveReleases and returns False.
        If IsNothing(dsRelease) Then
          If Not Unattended Then
            MsgBox("Your Site ID is invalid.")
          End If
          LogMessage("No data downloaded")
        Else
          LogMessage("Logging XML")
          LogMessage(dsRelease.GetXml)
          LogMessage("Loading Release Data")
          ' Reloads msRelease from release.xml, so the merge starts from the saved state rather
          ' than from whatever is in memory.
          LoadReleaseData()

          'Add new releases
          dv = dsRelease.Tables("tRelease").DefaultView
          dvLocal = msRelease.Release.DefaultView
          ' Example: a service row with ReleaseKey 12 that is already in release.xml is edited in
          ' place, while a row with key 13 that is not yet there is added and recorded in
          ' mcolReleasesDownloaded.
          For Each dr In dv
            dvLocal.RowFilter = ""
            dvLocal.RowFilter = "ReleaseKey = " & dr("ReleaseKey")
            If dvLocal.Count > 0 Then
              drLocal = dvLocal(0)
              drLocal.BeginEdit()
            Else
              mcolReleasesDownloaded.Add(dr("ReleaseKey"))
              drLocal = dvLocal.AddNew
              drLocal.BeginEdit()
              drLocal("ReleaseKey") = dr("ReleaseKey")
            End If
            drLocal("ReleaseID") = dr("ReleaseID")
            drLocal("BackupDatabase") = dr("BackupDatabase")
            drLocal("Priority") = dr("Priority")
            drLocal("Description") = dr("Description")
            drLocal("InstallOrder") = dr("InstallOrder")
            drLocal("PriorityName") = dr("PriorityName")
            drLocal.EndEdit()

          Next
          dvLocal.RowFilter = ""

          dv = dsRelease.Tables("tReleaseDetail").DefaultView
          dvLocal = msRelease.ReleaseDetail.DefaultView
          For Each dr In dv
            dvLocal.RowFilter = ""
            dvLocal.RowFilter = "ReleaseDetailKey = " & dr("ReleaseDetailKey")
            If dvLocal.Count > 0 Then
              drLocal = dvLocal(0)
              drLocal.BeginEdit()
            Else
              drLocal = dvLocal.AddNew
              drLocal.BeginEdit()
              drLocal("ReleaseDetailKey") = dr("ReleaseDetailKey")
            End If
            drLocal("ReleaseKey") = dr("ReleaseKey")
            drLocal("Subject") = dr("Subject")
            drLocal("Description") = dr("Description")
            drLocal.EndEdit()
          Next
          dvLocal.RowFilter = ""

          dv = dsRelease.Tables("tReleaseFiles").DefaultView
          ' File rows are not matched by key: the table is emptied and refilled. EncryptedSize is
          ' then set only for files GetFilesForRelease actually fetches, so files already on disk
          ' carry no size and are left out of BuildReleaseNotes.
          msRelease.ReleaseFile.Rows.Clear()
          dvLocal = msRelease.ReleaseFile.DefaultView
          For Each dr In dv
            drLocal = dvLocal.AddNew
            drLocal.BeginEdit()
            drLocal("ReleaseFileKey") = dr("ReleaseFileKey")
            drLocal("ReleaseKey") = dr("ReleaseKey")
            drLocal("FileName") = dr("FileName")
            drLocal("Type") = dr("Type")
            drLocal("InstallOrder") = dr("InstallOrder")
            drLocal.EndEdit()
          Next

          'save the file locally first
          If GetFilesForRelease() < 0 Then
            ' A negative result means a file could not be fetched; returning here skips
            ' SaveReleases, so the merge above is kept only in memory.
            Return False
          End If
          ' BuildReleaseNotes covers the release in the ReleaseKey property, while
          ' BuildReleaseLogInfo covers each release that was new in this call.
          BuildReleaseNotes()
          BuildReleaseLogInfo()
          bSetInstallButton = True 'we don't need to call this function every time we view the list of new releases
          bStatus = True

        End If

        wsRelease = Nothing
        dsRelease = Nothing
        dr = Nothing
        drLocal = Nothing
        dv = Nothing
        dvLocal = Nothing
        dvDetail = Nothing

        ' Writes the whole dataset, including any EncryptedSize values set during the download, to
        ' release.xml.
        SaveReleases()
        miNewReleaseCount = mcolReleasesDownloaded.Count
        mcolReleasesDownloaded = Nothing

        Return bStatus
      Else
        Throw New Exception("Unsupported .net framework version.  Update to version 4.7.2 or later.")
      End If
    Catch ex As Exception
      LogMessage(ex.Message & " " & ex.StackTrace)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Downloads the missing files for one release, or for all releases when lReleaseKey is 0, into
  ''' Releases\&lt;ReleaseID&gt;\Installx64 under msAppPath. Returns the number of files written,
  ''' which is 0 when everything was already present, and returns -1 as soon as the service gives no
  ''' data for a needed file. Files fetched before that point stay on disk. The service's
  ''' UpdateDownloaded is told about each release that got at least one new file.
  ''' </summary>
  Private Function GetFilesForRelease(Optional ByVal lReleaseKey As Long = 0) As Integer

    Dim sWhere As String = ""
    Dim drLocal As DataRowView
    Dim dr As DataRowView
    Dim sFileName As String
    Dim sDestPath As String
    Dim barrFile() As Byte
    Dim fs As IO.FileStream
    Dim iFilesDownloaded As Integer = 0
    Dim bDownloaded As Boolean
    Dim Size As Long
    Dim wsRelease As WebRelease
    Dim dv As DataView
    Dim dvLocal As DataView

    Try

      If versionCheck() Then

        If lReleaseKey > 0 Then
          sWhere = "ReleaseKey = " & lReleaseKey
        End If
        wsRelease = New WebRelease
        ' Both views work on copies. GetReleaseID, called inside these loops, filters the live
        ' Release.DefaultView and so cannot disturb the iteration, and the extra columns that
        ' MergeInstallData adds stay off msRelease.Release.
        dv = msRelease.ReleaseFile.Copy.DefaultView
        dvLocal = msRelease.Release.Copy.DefaultView
        MergeInstallData(dvLocal)
        dvLocal.RowFilter = sWhere
        For Each drLocal In dvLocal

          bDownloaded = False

          'download required files
          dv.RowFilter = "ReleaseKey = " & u.OverrideNull(drLocal("ReleaseKey"), 0)
          For Each dr In dv
            'if there is no file or the file size is 0 - geta  file form the server
            sFileName = dr("FileName")

            ' VerifyFile is False for a missing or zero-byte file, and it deletes a zero-byte
            ' file, so both cases are fetched again.
            If Not VerifyFile(dr("ReleaseFileKey")) Then
              If sFileName.Length > 0 Then
                wsRelease.Timeout = 900000 'timeout extended to 15 minutes - using EE build with all the files
                barrFile = Nothing
                Try
                  LogMessage("Getting File " & sFileName)
                  barrFile = wsRelease.GetReleaseFileX64(moSettings.SiteID, dr("ReleaseKey"), sFileName)
                Catch ex As Exception
                  LogMessage(ex.Message & " " & ex.StackTrace)
                End Try
                If Not IsNothing(barrFile) Then

                  'get the encrypted file size
                  Size = wsRelease.GetEncryptedSize(dr("ReleaseKey"), sFileName)
                  dr.BeginEdit()
                  dr("EncryptedSize") = Size
                  dr.EndEdit()
                  ' Edits to dr reach only the copy, so the size is also written to the matching
                  ' row of msRelease.ReleaseFile, where BuildReleaseNotes and SaveReleases see it.
                  For Each drFile As DataRow In msRelease.ReleaseFile.Select("ReleaseFileKey = " & dr("ReleaseFileKey"))
                    drFile("EncryptedSize") = Size
                  Next
                  Dim sText As String = "Release: " & GetReleaseID(dr("ReleaseKey")) & vbCrLf & "File: " & sFileName & vbCrLf & "Size: " & FormatNumber(Size, 0) & " bytes" & vbCrLf & vbCrLf
                  AppendLogText(sText)

                  ' InstallNow builds the same folder from msAppPath; VerifyFile builds the same
                  ' relative folder from the application base directory.
                  sDestPath = u.EndsWith(msAppPath, "\") & "Releases\" & GetReleaseID(dr("ReleaseKey")) & "\Installx64\"
                  Dim sFile As String = u.EndsWith(sDestPath, "\") & sFileName
                  'create the directory if it is not there
                  If Not IO.Directory.Exists(sDestPath) Then
                    Dim di As IO.DirectoryInfo = IO.Directory.CreateDirectory(sDestPath)
                    LogMessage("Creating Directory " & sDestPath)
                  End If


                  'only copy the file if it doesn't exist
                  If Not IO.File.Exists(sFile) Then

                    LogMessage("Writing File " & sFile)
                    ' CreateNew throws if the file exists; the Exists check above avoids that in
                    ' the normal case.
                    fs = New FileStream(sFile, IO.FileMode.CreateNew)
                    fs.Write(barrFile, 0, barrFile.Length)
                    fs.Close()
                    iFilesDownloaded += 1
                    bDownloaded = True ' mark the flag so we update the file count in the database

                  Else
                    LogMessage("Release ID: " & u.OverrideNull(drLocal("ReleaseID")) & " File: " & sFile & " already exists and will not be downloaded again.")
                  End If

                Else
                  LogMessage("Could not download " & sFileName & " for release " & GetReleaseID(dr("ReleaseKey")))
                  ' Stops the whole download at the first file the service did not return;
                  ' UpdateDownloaded is then not called for this release, even if earlier files
                  ' were written.
                  Return -1

                End If
              End If
            Else
              LogMessage("Release ID: " & u.OverrideNull(drLocal("ReleaseID")) & " File: " & u.OverrideNull(dr("FileName")) & " already exists and will not be downloaded again.")
            End If

          Next

          If bDownloaded Then

            ' Called once per release, and only when this pass wrote at least one new file; files
            ' already on disk do not count.
            wsRelease.UpdateDownloaded(moSettings.SiteID, u.OverrideNull(drLocal("ReleaseKey"), 0))

          End If

        Next

      Else
        Throw New Exception("Unsupported .net frameworkversion. Please update to .net 4.7.2 or highter.")
      End If

    Catch ex As Exception
      LogMessage(ex.Message & ex.StackTrace)
      ' a file that was fetched but could not be handled or written fails the download
      If Not IsNothing(barrFile) Then Return -1
    Finally
      dv = Nothing
      dr = Nothing
      fs = Nothing
      wsRelease = Nothing
    End Try

    Return iFilesDownloaded

  End Function

  ''' <summary>
  ''' True only when the file row exists, has a non-empty FileName, and that file is on disk with at
  ''' least one byte. An empty FileName skips both branches, and the function ends with the Boolean
  ''' default of False.
  ''' </summary>
  Private Function VerifyFile(ByVal ReleaseFileKey As Long) As Boolean

    Dim dv As DataView = msRelease.ReleaseFile.Copy.DefaultView
    dv.RowFilter = "ReleaseFileKey = " & ReleaseFileKey
    If dv.Count = 0 Then
      Return False
    End If
    Dim dr As DataRowView = dv(0)

    Dim sReleaseID As String = GetReleaseID(dr("ReleaseKey"))
    Dim sPath As String = u.EndsWith(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase, "\") _
    & "Releases\" & sReleaseID & "\Installx64\"
    Dim Size As Integer = 0

    Dim sFile As String = dr("FileName")
    If sFile.Length > 0 Then
      Dim fi As New IO.FileInfo(sPath & sFile)
      If fi.Exists Then
        ' A zero-byte file is treated as an interrupted download and removed, so the next
        ' GetFilesForRelease fetches it anew.
        If fi.Length = 0 Then
          fi.Delete()
          LogMessage("Deleting File " & sPath & sFile)
          Return False
        Else
          Return True
        End If
      Else
        Return False
      End If
    End If

  End Function

  ''' <summary>
  ''' True when every named file of the release is on disk with data (see VerifyFile).
  ''' </summary>
  Private Function VerifyFilesForRelease(ByVal ReleaseKey As Long) As Boolean

    Dim dv As DataView = msRelease.ReleaseFile.Copy.DefaultView
    Dim dr As DataRowView

    dv.RowFilter = "ReleaseKey = " & ReleaseKey
    For Each dr In dv
      ' Rows with an empty FileName are not required; a release with no file rows at all verifies
      ' as True.
      If u.OverrideNull(dr("FileName")).Length > 0 AndAlso Not VerifyFile(dr("ReleaseFileKey")) Then
        Return False
      End If
    Next

    Return True

  End Function

#End Region

#Region "Installation - Single Release"

  ''' <summary>
  ''' Installs one downloaded release. It checks that every earlier release is installed and this
  ''' one is not, confirms the files are on disk, then runs them in InstallOrder, dispatching each
  ''' by Type. SQL scripts share one transaction, while web, CMP, task-manager and conversion files
  ''' act on disk outside it. On success the transaction commits, the install date is stored and the
  ''' service is told; a failing file stops the loop and rolls back. The Include flags skip file
  ''' types without failing.
  ''' </summary>
  Public Function InstallNow(ByVal ReleaseKey As Long _
  , ByVal Unattended As Boolean _
  , Optional ByVal IncludeDB As Boolean = True _
  , Optional ByVal IncludeWeb As Boolean = True _
  , Optional ByVal IncludeTM As Boolean = True _
  , Optional ByVal IncludeConversion As Boolean = True _
  ) As Boolean

    Dim sReleaseID As String
    Dim sPath As String

    Dim cr As Chilkat.Crypt2

    Dim folder As IO.DirectoryInfo
    Dim aFolder() As IO.FileInfo
    Dim file As IO.FileInfo
    Dim fs As IO.FileStream
    Dim fileSize As Long
    Dim arrFile() As Byte
    Dim arrTaskMan() As Byte

    Dim ws As New WebRelease
    Dim dv As DataView
    Dim drLocal As DataRowView
    Dim sFile As String
    Dim iFileType As Integer
    Dim bTrans As Boolean = False
    Dim bWebOK As Boolean = True
    Dim bTMOK As Boolean = True
    Dim bTransactionError As Boolean = False
    Dim hasDB As Boolean

    LogMessage("")
    LogMessage("**************************************************")
    LogMessage("Starting Install for site: " & moSettings.SiteID)

    Try
      If PreviousInstallsComplete(ReleaseKey) Then
        LogMessage("Previous Releases In: " & ReleaseKey)
        If Not ReleaseInstalled(ReleaseKey) Then
          LogMessage("Release Not Installed (good): " & ReleaseKey)

          If VerifyFilesForRelease(ReleaseKey) Then
            LogMessage("Verified: " & ReleaseKey)
            cr = New Chilkat.Crypt2
            ' Both the stored database log and msLogText are emptied, so this run's log starts
            ' clean.
            ClearLogText(ReleaseKey)
            sReleaseID = GetReleaseID(ReleaseKey)

            msLogText = ""
            WriteLogText(ReleaseKey, sReleaseID, Now.ToString & "-Beginning install of release " & sReleaseID & ".")
            sPath = u.EndsWith(msAppPath, "\") & "Releases\" & sReleaseID & "\Installx64\"

            If IO.Directory.Exists(sPath) Then

              folder = New IO.DirectoryInfo(sPath)

              'get the files in order
              dv = msRelease.ReleaseFile.DefaultView
              dv.RowFilter = "ReleaseKey = " & ReleaseKey
              If dv.Count = 0 Then
                LogMessage("Release Files Not Found")
              Else
                LogMessage("Installing Release: " & sReleaseID)
              End If
              dv.Sort = "InstallOrder"


              hasDB = False
              ' A transaction is opened only when IncludeDB is set and at least one file is a
              ' SQLScript, so a release without scripts never connects to the database.
              If IncludeDB Then
                For Each drLocal In dv
                  If drLocal("Type") = dorlemexTaskManager.enumReleaseFileType.SQLScript Then
                    hasDB = True
                    Exit For
                  End If
                Next
              End If

              If hasDB Then
                Try
                  con = New SqlConnection(Common.BuildConnString(moSettings.DBServer, moSettings.DBDatabase, moSettings.DBUserID, moSettings.DBPassword))
                  con.Open()
                  cmd = New SqlCommand
                  tran = con.BeginTransaction
                  cmd.Transaction = tran
                  cmd.Connection = con
                  cmd.CommandTimeout = 14400 'longest install can take 4 hours???
                Catch ex As Exception
                  LogMessage("Install DB Connection Could Not Be Established error: " & ex.Message)
                  Return False
                End Try
              End If

              bTransactionError = False
              dv.Sort = "InstallOrder"
              For Each drLocal In dv

                If bTransactionError = True Then
                  Exit For
                End If

                sFile = drLocal("FileName")
                iFileType = drLocal("Type")

                WriteLogText(ReleaseKey, sReleaseID, "Found File: " & sFile)


                If sFile.Length > 0 Then

                  ' OpenRead throws for a missing file; the outermost Catch then logs it and
                  ' returns False, and Finally rolls back.
                  file = New IO.FileInfo(sPath & sFile)
                  If Not IsNothing(file) Then

                    fs = file.OpenRead
                    fileSize = fs.Length

                    ' The install stops here. Deleting the empty file makes the next attempt's
                    ' VerifyFilesForRelease fail, which triggers a fresh download.
                    If fs.Length = 0 Then

                      WriteLogText(ReleaseKey, sReleaseID, "File has 0 Bytes")
                      fs.Close()
                      file.Delete()
                      bTransactionError = True
                      Exit For

                    End If

                    ' Sizes the buffer to exactly fileSize bytes (10 bytes gives indexes 0 to 9)
                    ' and reads the whole file in one call.
                    ReDim arrFile(fileSize - 1)
                    fs.Read(arrFile, 0, fileSize)
                    fs.Close()

                    Try
                      Select Case iFileType

                        ' Batches run on the shared cmd inside the transaction; on failure the
                        ' file is deleted, so a later attempt downloads it again.
                        Case dorlemexTaskManager.enumReleaseFileType.SQLScript
                          If IncludeDB Then
                            WriteLogText(ReleaseKey, sReleaseID, "Installing File: " & sFile)
                            If Not InstallSQL(arrFile, sReleaseID) Then
                              file.Delete()
                              WriteLogText(ReleaseKey, sReleaseID, "An error occurred while executing the DB update. The transaction will be rolled back.")
                              bTransactionError = True

                              Exit For
                            End If
                          End If

                        ' Clearing bWebOK or bTMOK also withholds the commit below.
                        Case dorlemexTaskManager.enumReleaseFileType.WebFiles

                          If IncludeWeb Then
                            WriteLogText(ReleaseKey, sReleaseID, "Installing File: " & sFile)
                            If Not InstallWeb(arrFile, sReleaseID) Then
                              bWebOK = False
                              file.Delete()
                              bTransactionError = True

                              Exit For
                            End If
                          End If

                        Case dorlemexTaskManager.enumReleaseFileType.TaskMan

                          If IncludeTM Then
                            WriteLogText(ReleaseKey, sReleaseID, "Installing File: " & sFile)
                            If Not InstallTM(arrFile, sReleaseID) Then
                              bTMOK = False
                              file.Delete()
                              bTransactionError = True
                              Exit For
                            End If
                          End If

                        ' Runs only when a CMPPath is configured; without one, CMP files are
                        ' skipped without error.
                        Case dorlemexTaskManager.enumReleaseFileType.CMPWeb

                          If IncludeWeb And moSettings.CMPPath.Length > 0 Then
                            WriteLogText(ReleaseKey, sReleaseID, "Installing CMP File: " & sFile)
                            If Not InstallWeb(arrFile, sReleaseID, True) Then
                              bWebOK = False
                              file.Delete()
                              bTransactionError = True
                              Exit For

                            End If
                          End If

                        Case dorlemexTaskManager.enumReleaseFileType.Conversion

                          If IncludeConversion Then
                            WriteLogText(ReleaseKey, sReleaseID, "Installing File: " & sFile)
                            If Not InstallConversion(arrFile, sReleaseID) Then
                              file.Delete()
                              bTransactionError = True
                              Exit For
                            End If

                          End If

                        ' These two types are accepted and skipped, so they neither install
                        ' anything nor stop the release.
                        Case dorlemexTaskManager.enumReleaseFileType.Classes

                        Case dorlemexTaskManager.enumReleaseFileType.ClientComponent

                        Case Else
                          WriteLogText(ReleaseKey, sReleaseID, "File Type not found")
                          bTransactionError = True
                          Exit For

                      End Select
                    Catch ex As SqlClient.SqlException

                      ' Logs each server error, then the failing batch number and text kept in
                      ' iBatchCount and sSQL; this path returns without calling UpdateInstaled.
                      For Each item As SqlError In ex.Errors
                        WriteLogText(ReleaseKey, sReleaseID, item.ToString)
                      Next
                      WriteLogText(ReleaseKey, sReleaseID, "Batch: " & iBatchCount & vbCrLf & sSQL)
                      WriteLogText(ReleaseKey, sReleaseID, "Message: " & ex.Message)
                      tran.Rollback()
                      RestoreFiles(sReleaseID)
                      file.Delete()
                      Return False
                    Catch ex As Exception
                      If hasDB Then
                        Try
                          tran.Rollback()
                        Catch
                        End Try
                      End If
                      WriteLogText(ReleaseKey, sReleaseID, ex.Message & " Install Error")
                      RestoreFiles(sReleaseID)
                      file.Delete()
                      Return False
                    End Try

                  End If

                End If

              Next

              ' Shared failure path for every Exit For above: the transaction is rolled back, and
              ' the service receives this run's log while no DateInstalled is stored.
              If bTransactionError Then

                WriteLogText(ReleaseKey, sReleaseID, "An error has caused the install to stop, the DB transaction will be rolled back.")
                If hasDB Then
                  Try
                    tran.Rollback()
                  Catch ex As Exception
                    WriteLogText(ReleaseKey, sReleaseID, "Unable to rollback the transaction: " & ex.Message)
                  End Try
                End If
                RestoreFiles(sReleaseID)

                Try
                  'notify the service that installation has failed - the service will take care of the rest
                  ws.UpdateInstaled(moSettings.SiteID, ReleaseKey, msLogText)
                Catch ex As Exception

                End Try
                Return False

              End If

              ' Any step that clears bWebOK or bTMOK also sets bTransactionError and returns
              ' above, so both flags are True here and the commit runs whenever a transaction
              ' exists.
              If hasDB Then
                If bWebOK = True And bTMOK = True Then
                  bTrans = True
                  tran.Commit()
                End If
              End If


              WriteLogText(ReleaseKey, sReleaseID, Now.ToString & "-Install of release " & sReleaseID & " completed successfully.")
              ' Stores today's date, which ReleaseInstalled and PreviousInstallsComplete test for
              ' later releases.
              SetDateInstalled(ReleaseKey)

              Try
                ws.UpdateInstaled(moSettings.SiteID, ReleaseKey, msLogText)
              Catch ex As Exception
              End Try

            Else
              LogMessage("Install Server Directory Not Found")

              ' When the install folder is missing, files are downloaded once for this key and
              ' InstallNow runs again with the same options. mlLookForFilesReleaseKey is set only
              ' after a download that wrote files, so a second miss for the same key gives up.
              If ReleaseKey <> mlLookForFilesReleaseKey Then
                'try one more time
                If GetFilesForRelease(ReleaseKey) > 0 Then
                  mlLookForFilesReleaseKey = ReleaseKey
                  If Not InstallNow(ReleaseKey, Unattended, IncludeDB, IncludeWeb, IncludeTM, IncludeConversion) Then
                    'possible infinite loop
                    WriteLogText(ReleaseKey, "Infinite Loop For Missing File")
                    Return False
                  End If
                Else
                  WriteLogText(ReleaseKey, Now.ToString & "-Could not find 1 or more files for release " & sReleaseID)
                  Return False
                End If
              Else
                WriteLogText(ReleaseKey, Now.ToString & "-Could not find 1 or more files for release " & sReleaseID)
                Return False
              End If

              End If
          Else  'Files not fully downloaded - try again
            ' Same retry, taken when a file is missing or empty; a GetFilesForRelease result of 0
            ' or -1 ends the install with False.
            If ReleaseKey <> mlLookForFilesReleaseKey Then
              'try one more time
              If GetFilesForRelease(ReleaseKey) > 0 Then
                mlLookForFilesReleaseKey = ReleaseKey
                If Not InstallNow(ReleaseKey, Unattended, IncludeDB, IncludeWeb, IncludeTM, IncludeConversion) Then

                  Return False
                End If
              Else
                WriteLogText(ReleaseKey, Now.ToString & "-Could not find 1 or more files for release " & sReleaseID)
                Return False
              End If
            Else
              WriteLogText(ReleaseKey, Now.ToString & "-Could not find 1 or more files for release " & sReleaseID)
              Return False
            End If

          End If
        Else
          ' An installed release is not an error: after the optional message the method falls
          ' through to Return True.
          If Not Unattended Then
            MsgBox("Release " & GetReleaseID(ReleaseKey) & " has already been installed.")
          End If
        End If  'ReleaseInstalled
      Else
        sReleaseID = GetReleaseID(ReleaseKey)
        If Not Unattended Then
          MsgBox("Install could not be completed because previous releases have not been installed.")
        End If
        Return False

      End If

    Catch ex As Exception
      WriteLogText(ReleaseKey, ex.Message & " Install Error")
      Return False


    Finally

      cr = Nothing
      file = Nothing
      fs = Nothing

      ' Rolls back any transaction not committed on whatever path led here, then closes the
      ' connection; a second rollback after an earlier one throws and is ignored.
      If hasDB Then
        If Not bTrans Then
          If Not IsNothing(tran) Then
            Try
              tran.Rollback()
            Catch
            End Try
          End If
        End If
        con.Close()
      End If

      con = Nothing
      cmd = Nothing
      tran = Nothing

      LogMessage("End of install process for " & moSettings.SiteID)
      LogMessage("**************************************************")
      LogMessage("")
    End Try

    Return True

  End Function

  ''' <summary>
  ''' True when every release in msRelease with a lower InstallOrder has a DateInstalled in the
  ''' database. Example: installing order 5 requires orders 1 to 4 to be installed, and order 6 is
  ''' not checked. A key missing from msRelease leaves the order at 0, so only negative orders are
  ''' checked.
  ''' </summary>
  Private Function PreviousInstallsComplete(ByVal ReleaseKey As Long) As Boolean

    'lookup the installorder for this release
    Dim dv As DataView
    Dim dr As DataRowView

    Dim iInstallOrder As Long
    Dim bStatus As Boolean = True

    LogMessage("Checking Prior Releases")
    dv = msRelease.Release.DefaultView
    dv.RowFilter = "ReleaseKey = " & ReleaseKey
    If dv.Count > 0 Then
      iInstallOrder = dv(0)("InstallOrder").ToString
    End If
    dv.RowFilter = ""

    dv.RowFilter = "InstallOrder < " & iInstallOrder
    If dv.Count > 0 Then
      For Each dr In dv
        If Not ReleaseInstalled(dr("ReleaseKey")) Then
          LogMessage("Release Not Installed" & u.OverrideNull(dr("ReleaseID")))
          bStatus = False
          Exit For
        End If
      Next
    End If
    dv.RowFilter = ""
    dv = Nothing
    dr = Nothing

    Return bStatus

  End Function


  ''' <summary>
  ''' The release counts as installed only when sptReleaseGet returns a row with a non-empty
  ''' DateInstalled, so a key unknown to the database reads as not installed.
  ''' </summary>
  Private Function ReleaseInstalled(ByVal ReleaseKey As Long) As Boolean

    Dim dr As DataRow
    Dim bInstalled As Boolean = False

    d.RemoveParameters()
    d.AddParameter("@ReleaseKey", ReleaseKey, 0, 0)
    dr = d.ExecuteDataRow("sptReleaseGet")

    If Not IsNothing(dr) Then
      If u.OverrideNull(dr("DateInstalled")).Length > 0 Then
        bInstalled = True
      End If
    End If

    dr = Nothing

    Return bInstalled

  End Function

  ''' <summary>
  ''' Needs the transaction that InstallNow opened on cmd. Runs each batch from GetSQLBatches in
  ''' order and stops at the first failure, returning False without rolling back, which is left to
  ''' InstallNow. Log lines go to the release in the ReleaseKey property.
  ''' </summary>
  Private Function InstallSQL(ByVal barrFile() As Byte, ByVal ReleaseID As String) As Boolean

    Dim sBatches As Collection
    Dim x As String

    iBatchCount = 0

    'convert the file to a string and split on code batches ("GO" on a line by itself)
    sSQL = u.ByteString(barrFile, True)
    sBatches = GetSQLBatches(sSQL)
    For Each x In sBatches
      iBatchCount += 1
      sSQL = x
      cmd.CommandText = x
      Try
        cmd.ExecuteNonQuery()
      Catch ex As SqlClient.SqlException
        For Each item As SqlError In ex.Errors
          WriteLogText(ReleaseKey, ReleaseID, item.ToString)
        Next
        WriteLogText(ReleaseKey, ReleaseID, "Batch: " & iBatchCount & vbCrLf & sSQL)
        WriteLogText(ReleaseKey, ReleaseID, "Message: " & ex.Message)
        Return False
      Catch ex As Exception
        WriteLogText(ReleaseKey, ReleaseID, ex.Message & " Install Error")
        Return False
      End Try
    Next

    'SQL Install Successful
    Return True

  End Function

  ''' <summary>
  ''' Splits a script on lines holding only GO, matched regardless of case, each delimiter being CR
  ''' LF, GO, CR LF. Example: "A" CR LF "GO" CR LF "B" gives "A" and CR LF "B". Text shorter than
  ''' two characters gives an empty collection.
  ''' </summary>
  Private Function GetSQLBatches(ByVal sIn As String) As Collection

    Dim i, i2, iStart, ipos As Integer

    Dim colSql As New Microsoft.VisualBasic.Collection
    Dim sTrimmed As String = ""

    i = 0
    iStart = 0
    Do While i < sIn.Length - 1

      i2 = i + 1
      ' InStr is 1-based. Starting at position i + 1, which is 0-based index i, lets the trailing
      ' CR LF of the previous delimiter begin the next one, and ipos - 1 is the 0-based index of
      ' that CR.
      ipos = InStr(i2, sIn.ToUpper, vbCrLf & "GO" & vbCrLf)
      If ipos > 0 Then
        i = ipos - 1
      Else
        i = 0 'bail out and take all remaining code
      End If

      If i > 0 Then
        colSql.Add(sIn.Substring(iStart, i - iStart))
        i += 4 ' skip the vbCrLf and go
        ' Skipping 4 from the CR lands on the delimiter's second CR, so the next batch begins with
        ' CR LF.
        iStart = i
      Else
        ' With no delimiter left, if the two characters before the last one read GO (for example,
        ' a script ending in CR LF "GO" and a lone LF), those last three characters are dropped;
        ' otherwise the rest is taken whole.
        If sIn.Substring(sIn.Length - 3, 2).ToUpper = "GO" Then
          colSql.Add(sIn.Substring(iStart, sIn.Length - 3 - iStart))
        Else
          colSql.Add(sIn.Substring(iStart))
        End If
        i = sIn.Length
      End If

    Loop

    Return colSql

  End Function

  ''' <summary>
  ''' Opens the zip from memory and extracts it over moSettings.CMPPath when bCMPWeb is set, or over
  ''' moSettings.Path otherwise, after clearing read-only attributes there. A delete.txt found in
  ''' the target afterwards drives DeleteFiles. Returns False when the archive cannot be opened or
  ''' extracted; log lines go to the release in the ReleaseKey property.
  ''' </summary>
  Private Function InstallWeb(ByRef barrZip() As Byte, ByVal ReleaseID As String, Optional bCMPWeb As Boolean = False) As Boolean

    Dim zip As Chilkat.Zip
    Dim entry As Chilkat.ZipEntry
    Dim iFile As Long
    Dim iDirPos As Integer
    Dim sDir As String
    Dim sBackupPath As String = u.EndsWith(msAppPath, "\") & "Releases\" & ReleaseID & "\Backup\Web\"

    Dim glob As New Chilkat.Global()
    Dim success As Boolean

    success = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")

    zip = New Chilkat.Zip

    Try

      'decrypt the file  then continue
      If zip.OpenFromMemory(barrZip) Then

        'disabled for now - decided that it is easier to roll forward than to get the backups working properly
        'Backup Web files prior to overwrite, but don't backup CMP Client
        If kBackupAndRollback And Not bCMPWeb Then

          For iFile = 0 To zip.NumEntries - 1

            entry = zip.GetEntryByIndex(iFile)

            If Not entry.IsDirectory Then

              'create the sub folder if it does not exist
              iDirPos = InStr(entry.FileName, "\")
              If iDirPos > 0 Then
                ' Takes everything before the last backslash: "bin\a.dll" gives "bin", and a name
                ' without a backslash gives "", so the file goes to the backup root.
                sDir = entry.FileName.Substring(0, entry.FileName.LastIndexOf("\"))
              Else
                sDir = ""
              End If
              If Not IO.Directory.Exists(u.EndsWith(sBackupPath, "\") & sDir) Then
                IO.Directory.CreateDirectory(u.EndsWith(sBackupPath, "\") & sDir)
              End If

              ' copy the existing file to the backup folder
              If IO.File.Exists(u.EndsWith(moSettings.Path, "\") & entry.FileName) Then
                If IO.File.Exists(u.EndsWith(sBackupPath, "\") & entry.FileName) Then
                  SetReadOnly(u.EndsWith(sBackupPath, "\") & entry.FileName, False)
                End If
                IO.File.Copy(u.EndsWith(moSettings.Path, "\") & entry.FileName, u.EndsWith(sBackupPath, "\") & entry.FileName, True)
              End If
            End If

          Next

        End If 'kBackupAndRollback       

        Try
          'Overwrite Web
          Dim sPath As String
          If bCMPWeb Then
            sPath = moSettings.CMPPath
          Else
            sPath = moSettings.Path
          End If
          WriteLogText(mlReleaseKey, "Beginning to set files to not ReadOnly in path: " & sPath)
          u.SetFolderReadonly(sPath, False, True)
          WriteLogText(mlReleaseKey, "Beginning to extract the files to the path: " & sPath)
          If zip.Extract(sPath) Then
            WriteLogText(mlReleaseKey, "Files extracted successfully.")

            'delete files specified in delete.txt
            If u.FileExists(u.EndsWith(sPath, "\") & "delete.txt") Then
              WriteLogText(mlReleaseKey, "delete.txt file found")
              Try
                ' A failure inside DeleteFiles is logged, but the web install still counts as
                ' successful.
                DeleteFiles(sPath)
              Catch ex As Exception
                WriteLogText(mlReleaseKey, "An error occured while trying to delete files: " & ex.Message)
              End Try
            End If
          Else
            WriteLogText(mlReleaseKey, "Error during extract: " & zip.LastErrorText)
            Return False
          End If
        Catch ex As Exception
          WriteLogText(mlReleaseKey, "An error occurred during the file copy")
          Return False
        End Try

      Else
        'error, could not decrypt file
        WriteLogText(mlReleaseKey, "Could not decrypt the file")
        Return False
      End If

    Catch ex As Exception
      WriteLogText(mlReleaseKey, "Error occurred installing Web file")
      Return False

    Finally
      zip = Nothing
      entry = Nothing
    End Try

    Return True

  End Function

  Private Sub RestoreWebBackup(ByVal ReleaseID As String, ByVal BackupPath As String)

    RestoreWebFolder(ReleaseID, BackupPath, "")
    
  End Sub

  ''' <summary>
  ''' Copies each file in BackupPath plus FolderPath over the same relative path under
  ''' moSettings.Path, clearing read-only on the target first, then recurses into each subfolder. A
  ''' missing backup folder makes GetFiles throw.
  ''' </summary>
  Private Sub RestoreWebFolder(ByVal ReleaseID As String, ByVal BackupPath As String, ByVal FolderPath As String)

    Dim aFiles() As String
    Dim aFolders() As String
    Dim sPath As String
    Dim sFolder As String
    Dim sBackupFile As String
    Dim sFileOld As String
    Dim sFileNew As String
    Dim sFileName As String
    Dim sInnerFolder As String
    Dim sSubFolder As String

    sPath = u.EndsWith(moSettings.Path, "\") & FolderPath
    sFolder = u.EndsWith(BackupPath, "\") & FolderPath

    aFiles = IO.Directory.GetFiles(sFolder)
    For Each sBackupFile In aFiles

      sFileName = u.FileName(sBackupFile)
      sFileNew = u.EndsWith(sFolder, "\") & sFileName
      sFileOld = u.EndsWith(sPath, "\") & sFileName

      If IO.File.Exists(sFileOld) Then
        SetReadOnly(sFileOld, False)
      End If

      IO.File.Copy(sFileNew, sFileOld, True)
      WriteLogText(ReleaseID, "Restored File: " & sFileNew)

    Next

    aFolders = IO.Directory.GetDirectories(sFolder)
    For Each sInnerFolder In aFolders

      ' Strips the BackupPath prefix to get the relative subfolder: with the 16-character
      ' BackupPath "C:\R\Backup\Web\", the folder "C:\R\Backup\Web\bin" yields "bin" from
      ' character 17 on.
      sSubFolder = Mid(sInnerFolder, BackupPath.Length + 1)
      RestoreWebFolder(ReleaseID, BackupPath, sSubFolder)

    Next

  End Sub

  ''' <summary>
  ''' Each line of delete.txt names a file relative to BasePath to remove. A file that cannot be
  ''' deleted is logged and the remaining lines still run; afterwards delete.txt itself is removed,
  ''' with errors ignored, so it is not applied again.
  ''' </summary>
  Private Sub DeleteFiles(ByVal BasePath As String)

    Dim s As IO.StreamReader
    Dim sLine As String

    s = New IO.StreamReader(u.EndsWith(BasePath, "\") & "delete.txt")

    'Verify that a file has been loaded.
    If Not IsNothing(s) Then

      'Loop through the stream until the end of the file is reached.
      Do While s.Peek >= 0
        sLine = s.ReadLine

        'Verify that something was on the line.
        If Not IsNothing(sLine) Then
          'delete file 
          Try
            sLine = u.Replace(sLine, "/", "\")
            IO.File.Delete(u.EndsWith(BasePath, "\") & sLine)
          Catch ex As Exception
            WriteLogText(mlReleaseKey, "Unable to delete " & u.EndsWith(BasePath, "\") & sLine & ": " & ex.Message)
          End Try
        End If
      Loop

      s.Close()

    End If

    Try
      IO.File.Delete(u.EndsWith(BasePath, "\") & "delete.txt")
    Catch ex As Exception
    End Try

  End Sub

  ''' <summary>
  ''' Extracts the task-manager zip into the Update folder under msAppPath. Failures are reported
  ''' through u.ErrorAdd rather than WriteLogText, and a zip that cannot be opened returns False
  ''' with no message.
  ''' </summary>
  Private Function InstallTM(ByRef barrZip() As Byte, ByVal ReleaseID As String) As Boolean

    Dim zip As Chilkat.Zip
    Dim entry As Chilkat.ZipEntry
    Dim iFile As Long
    Dim iDirPos As Integer
    Dim sDir As String

    Dim glob As New Chilkat.Global()
    Dim success As Boolean

    success = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")

    zip = New Chilkat.Zip

    'decrypt the file  then continue
    If zip.OpenFromMemory(barrZip) Then
      Dim sPath As String = u.EndsWith(msAppPath, "\") & "Update"

      'Overwrite files
      If u.FolderExists(sPath, True) Then
        If Not zip.Extract(sPath) Then
          u.ErrorAdd("Unable to extract task manager files")
          Return False
        End If
      Else
        u.ErrorAdd("Unable to extract task manager files")
        Return False
      End If
    Else
      Return False
    End If

    zip = Nothing
    entry = Nothing

    Return True

  End Function

  Private Sub RestoreFiles(ByVal sReleaseID As String)

    Dim dv As DataView
    Dim bSuccess As Boolean = False
    Dim arrTaskMan() As Byte

  End Sub


  ''' <summary>
  ''' SetAttributes replaces the whole attribute set, so Normal also clears hidden, system and
  ''' archive flags, and ReadOnly drops any others.
  ''' </summary>
  Private Sub SetReadOnly(ByVal FileName As String, ByVal bReadOnly As Boolean)

    If bReadOnly Then
      IO.File.SetAttributes(FileName, IO.FileAttributes.ReadOnly)
    Else
      IO.File.SetAttributes(FileName, IO.FileAttributes.Normal)
    End If

  End Sub

  ''' <summary>
  ''' Runs a conversion script line by line. Each non-empty trimmed line goes to startConversion in
  ''' file order, and the first line it rejects stops the script with lastError logged.
  ''' </summary>
  Private Function InstallConversion(ByVal barrFile() As Byte, ByVal ReleaseID As String) As Boolean

    Dim sFile As String
    Dim sLines() As String
    Dim iLine As Integer
    Dim sLastLine As String
    Dim objConversion As Conversion
    Dim sTest As String

    'convert the file to a string
    sFile = u.ByteString(barrFile, True)
    ' Splitting on CR alone leaves each following LF at the head of the next piece; the Trim below
    ' removes it, so "a" CR LF "b" yields "a" and "b".
    sLines = sFile.Split(vbCr)
    objConversion = New Conversion(moSettings, msAppPath)
    If sLines.Length > 0 Then
      For iLine = 0 To sLines.Length - 1
        sTest = u.OverrideBlank(sLines(iLine)).Trim
        If sTest.Length > 0 Then
          ' One trailing NUL character is removed before the line is run.
          If Asc(sTest.Substring(sTest.Length - 1)) = 0 Then
            sTest = sTest.Substring(0, sTest.Length - 1)
          End If

          If Not objConversion.startConversion(sTest) Then
            'Log
            WriteLogText(mlReleaseKey, ReleaseID, "Conversion error: " & objConversion.lastError & vbCrLf)
            Return False
          End If
        End If
      Next
    End If

    Return True

  End Function

#End Region

#Region "GetReleaseX"

  ''' <summary>
  ''' Looks the key up on the live Release.DefaultView and returns Nothing when it is absent. The
  ''' filter is cleared afterwards, so no caller may be iterating that view while calling this.
  ''' </summary>
  Public Function GetReleaseID(ByVal ReleaseKey As Long) As String

    Dim dv As DataView = msRelease.Release.DefaultView
    Dim dr As DataRowView
    Dim sReleaseID As String

    dv.RowFilter = "ReleaseKey = " & ReleaseKey
    If dv.Count > 0 Then
      sReleaseID = dv(0)("ReleaseID").ToString
    End If

    dv.RowFilter = ""
    dv = Nothing
    dr = Nothing

    Return sReleaseID


  End Function

  ''' <summary>
  ''' Reverse lookup on the same shared view; returns 0 when no release has this ID.
  ''' </summary>
  Public Function GetReleaseKey(ByVal ReleaseID As String) As Long

    Dim dv As DataView = msRelease.Release.DefaultView
    Dim dr As DataRowView
    Dim lReleaseKey As Long

    dv.RowFilter = "ReleaseID = '" & ReleaseID & "'"
    If dv.Count > 0 Then
      lReleaseKey = dv(0)("ReleaseKey")
    End If

    dv.RowFilter = ""
    dv = Nothing
    dr = Nothing

    Return lReleaseKey

  End Function

#End Region

#Region "Revision Notes"

  ''' <summary>
  ''' Builds msReleaseNotes for the release in the ReleaseKey property: each detail as Subject, a
  ''' colon and Description, then each file that has an EncryptedSize, shown with group separators
  ''' (1234567 shows as 1,234,567 in an English culture). The ReleaseFile view's filter is left set
  ''' afterwards.
  ''' </summary>
  Public Sub BuildReleaseNotes()
    Dim dv As DataView
    Dim dr As DataRowView
    Dim sReleases As String

    msReleaseNotes = ""

    dv = msRelease.ReleaseDetail.DefaultView
    dv.RowFilter = "ReleaseKey = " & mlReleaseKey
    If dv.Count > 0 Then
      For Each dr In dv
        sReleases = sReleases & dr("Subject") & ":" & vbCrLf & dr("Description") & vbCrLf & vbCrLf

      Next
    End If
    dv.RowFilter = ""

    dv = msRelease.ReleaseFile.DefaultView
    dv.RowFilter = "ReleaseKey = " & mlReleaseKey
    If dv.Count > 0 Then
      For Each dr In dv
        If dr("EncryptedSize").ToString.Length > 0 Then
          sReleases = sReleases & "File Name: " & dr("FileName") & vbCrLf
          sReleases &= "Size: " & FormatNumber(dr("EncryptedSize"), 0) & " bytes" & vbCrLf & vbCrLf

        End If
      Next
    End If

    msReleaseNotes = sReleases

    dv = Nothing
    dr = Nothing


  End Sub

  ''' <summary>
  ''' For each release first seen in the current GetReleaseData call, appends a header and its
  ''' detail notes to msReleaseLogInfo. That text is never reset, so it accumulates across calls.
  ''' Releases without details add nothing.
  ''' </summary>
  Private Sub BuildReleaseLogInfo()

    Dim lReleaseKey As Long
    Dim sReleaseID As String
    Dim dv As DataView
    Dim dr As DataRowView

    For Each lReleaseKey In mcolReleasesDownloaded

      dv = msRelease.ReleaseDetail.DefaultView
      dv.RowFilter = "ReleaseKey = " & lReleaseKey
      sReleaseID = GetReleaseID(lReleaseKey)

      If dv.Count > 0 Then
        'Add major release header
        msReleaseLogInfo &= vbCrLf & "Release Notes for " & sReleaseID & ":" & vbCrLf
        For Each dr In dv
          msReleaseLogInfo &= dr("Subject") & ":" & vbCrLf & dr("Description") & vbCrLf & vbCrLf

        Next
        dv.RowFilter = ""

      End If

    Next

    dv = Nothing
    dr = Nothing


  End Sub

#End Region

#Region "Log Text"

  ''' <summary>
  ''' The current run only; the stored per-release log comes from GetLogText.
  ''' </summary>
  Public ReadOnly Property LogText() As String
    Get
      Return msLogText
    End Get
  End Property

  Public Sub AppendLogText(ByVal NewText As String)

    msLogText &= NewText & vbCrLf

  End Sub

  ''' <summary>
  ''' An unknown ID resolves to key 0, so the text then reaches only msLogText and LogMessage, not
  ''' the database.
  ''' </summary>
  Private Sub WriteLogText(ByVal ReleaseID As String, ByVal LogText As String)

    Dim lReleaseKey As Long

    lReleaseKey = GetReleaseKey(ReleaseID)
    WriteLogText(lReleaseKey, ReleaseID, LogText)

  End Sub

  Private Sub WriteLogText(ByVal ReleaseKey As Long, ByVal LogText As String)

    Dim sReleaseID As String

    sReleaseID = GetReleaseID(ReleaseKey)
    WriteLogText(ReleaseKey, sReleaseID, LogText)

  End Sub

  ''' <summary>
  ''' For a positive key, writes the new text followed by the stored log, so the database log reads
  ''' newest first: stored "B" plus new "C" becomes "C" CR LF "B". Every call also appends the bare
  ''' new text to msLogText and LogMessage, where it reads oldest first.
  ''' </summary>
  Private Sub WriteLogText(ByVal ReleaseKey As Long, ByVal ReleaseID As String, ByVal LogText As String)

    Dim dr As DataRow
    Dim sTempText As String

    sTempText = LogText

    If ReleaseKey > 0 Then

      d.RemoveParameters()
      d.AddParameter("@ReleaseKey", ReleaseKey, 0, 0)
      dr = d.ExecuteDataRow("sptReleaseGet")

      If Not IsNothing(dr) Then LogText &= vbCrLf & u.OverrideNull(dr("LogText"))

      d.RemoveParameters()
      d.AddParameter("@ReleaseKey", ReleaseKey, 0, 0)
      d.AddParameter("@ReleaseID", ReleaseID, 0, 0)
      d.AddParameter("@LogText", LogText, 0, 0)
      d.ExecNonQuery("sptReleaseUpdateLogText")

    End If

    AppendLogText(sTempText)
    LogMessage(sTempText)
    dr = Nothing

  End Sub

  ''' <summary>
  ''' Returns "" when the key is 0 or below or when no row is found.
  ''' </summary>
  Public Function GetLogText(ByVal ReleaseKey As Long) As String

    Dim dr As DataRow

    If ReleaseKey > 0 Then
      d.RemoveParameters()
      d.AddParameter("@ReleaseKey", ReleaseKey, 0, 0)
      dr = d.ExecuteDataRow("sptReleaseGet")

      If Not IsNothing(dr) Then
        Return u.OverrideNull(dr("LogText"))
      End If

    End If

    Return ""

  End Function

  Private Sub ClearLogText(ByVal ReleaseKey As Long)

    d.RemoveParameters()
    d.AddParameter("@ReleaseKey", ReleaseKey, 0, 0)
    d.AddParameter("@ReleaseID", GetReleaseID(ReleaseKey), 0, 0)
    d.AddParameter("@LogText", "", 0, 0)
    d.ExecNonQuery("sptReleaseUpdateLogText")

  End Sub


  ''' <summary>
  ''' ClearDate stores DBNull, which makes ReleaseInstalled report the release as not installed
  ''' again.
  ''' </summary>
  Public Sub SetDateInstalled(ByVal ReleaseKey As Long, Optional ByVal ClearDate As Boolean = False)

    d.RemoveParameters()
    d.AddParameter("@ReleaseKey", ReleaseKey, 0, 0)
    d.AddParameter("@ReleaseID", GetReleaseID(ReleaseKey), 0, 0)
    If ClearDate Then
      d.AddParameter("@DateInstalled", DBNull.Value, 0, 0)
    Else
      d.AddParameter("@DateInstalled", Today(), 0, 0)
    End If
    d.ExecNonQuery("sptReleaseUpdateDateInstalled")

  End Sub

#End Region

#Region "Setup"

  ''' <summary>
  ''' The DAL is created only when settings are given; every method that reads or writes release
  ''' state in the database needs it.
  ''' </summary>
  Public Sub New(ByRef objSettings As Config, ByVal AppPath As String)

    moSettings = objSettings
    msAppPath = AppPath

    If Not IsNothing(moSettings) Then
      With moSettings
        d = New DAL(Common.BuildConnString(.DBServer, .DBDatabase, .DBUserID, .DBPassword))
      End With
    End If

  End Sub


  ''' <summary>
  ''' Replaces msRelease with a fresh dataset, filled from release.xml when that file exists and
  ''' left empty otherwise.
  ''' </summary>
  Public Sub LoadReleaseData()

    Dim sPath As String
    Dim dv As DataView

    sPath = u.EndsWith(msAppPath, "\") & "release.xml"

    msRelease = New Data

    If u.FileExists(sPath, False) Then
      msRelease.ReadXml(sPath)
    End If

  End Sub

  Public Property ReleaseDataSet() As Data
    Get
      Return msRelease
    End Get
    Set(ByVal Value As Data)
      msRelease = Value
    End Set
  End Property

  ''' <summary>
  ''' When the file is missing, msRelease is left empty and Nothing is returned.
  ''' </summary>
  Public Function LoadReleaseDataForConversion(ByVal Path As String) As DataView

    Dim dvMajor As DataView
    Dim drMajor As DataRowView

    msRelease = New Data

    If u.FileExists(Path, False) Then
      msRelease.ReadXml(Path)
      dvMajor = msRelease.Release.DefaultView
    Else

    End If

    Return dvMajor

  End Function

  ''' <summary>
  ''' Reloads release.xml and returns the Release view with DateInstalled and LogText from the
  ''' database. The columns are added to msRelease.Release itself, so a later SaveReleases also
  ''' writes them to release.xml.
  ''' </summary>
  Public Function BindReleaseGrid() As DataView

    Dim dv As DataView
    Dim dr As DataRowView
    Dim sPath As String = u.EndsWith(msAppPath, "\") & "release.xml"

    msRelease = New Data

    If u.FileExists(sPath, False) Then
      msRelease.ReadXml(sPath)
    End If

    dv = msRelease.Release.DefaultView
    MergeInstallData(dv)

    Return dv

  End Function

  Public Sub SaveReleases()

    Dim sPath As String
    sPath = u.EndsWith(msAppPath, "\") & "release.xml"

    msRelease.WriteXml(sPath)

  End Sub

  ''' <summary>
  ''' Logging is switched on only by a LogMessages.txt file in the application base directory; lines
  ''' are then appended to InstallMessages.txt there, and the file is opened and closed on every
  ''' call.
  ''' </summary>
  Public Sub LogMessage(ByVal ms As String)

    If u.FileExists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogMessages.txt") Then
      Dim sw As StreamWriter = New StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "InstallMessages.txt", True)
      Try
        ' Write a string to the file.
        sw.WriteLine(ms)

        ' Close the StreamWriter object.
        sw.Close()
      Finally
        sw = Nothing
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Fetches the install list once through sptReleaseGetList and copies DateInstalled and LogText
  ''' onto each row of dv by ReleaseKey, adding both string columns when they are missing. Each row
  ''' is first set to "", so releases the database does not know show as not installed.
  ''' </summary>
  Private Sub MergeInstallData(ByRef dv As DataView)

    Dim dvLocal As DataView
    Dim dr As DataRowView
    Dim dt As DataTable

    d.RemoveParameters()
    dvLocal = d.ExecuteDataView("sptReleaseGetList")

    dt = dv.Table
    If Not dt.Columns.Contains("DateInstalled") Then
      dt.Columns.Add("DateInstalled", GetType(System.String))
    End If
    If Not dt.Columns.Contains("LogText") Then
      dt.Columns.Add("LogText", GetType(System.String))
    End If
    dt = Nothing

    For Each dr In dv

      dr.BeginEdit()
      dr("DateInstalled") = ""
      dr("LogText") = ""

      dvLocal.RowFilter = "ReleaseKey = " & dr("ReleaseKey")
      If dvLocal.Count > 0 Then
        dr("DateInstalled") = u.OverrideNull(dvLocal(0)("DateInstalled"))
        dr("LogText") = u.OverrideNull(dvLocal(0)("LogText"))
      End If
      dr.EndEdit()
    Next

  End Sub

  Private Shared versionString As String

  ''' <summary>
  ''' Appends the trimmed version, plus " Service Pack " and the level when one is given, to the
  ''' shared versionString; a blank version adds nothing.
  ''' </summary>
  Private Shared Sub WriteVersion(version As String, Optional spLevel As String = "")

    version = version.Trim()

    If String.IsNullOrEmpty(version) Then
      Return
    End If
    Dim sp As String = ""

    If Not String.IsNullOrEmpty(spLevel) Then
      sp = " Service Pack " & spLevel
    End If

    versionString = versionString + String.Format("{0}{1}", version, sp)

  End Sub

  ''' <summary>
  ''' Reads the Release value of the .NET Framework 4 Full setup key; a missing key writes nothing,
  ''' and a missing value writes "-1".
  ''' </summary>
  Private Shared Sub Get45PlusFromRegistry()

    Using ndpKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
      If ndpKey Is Nothing Then
        Return
      End If
      If Not ndpKey.GetValue("Release") Is Nothing Then
        WriteVersion(ndpKey.GetValue("Release"), "")
      Else
        WriteVersion("-1", "")
      End If
    End Using

  End Sub

  ''' <summary>
  ''' Tests thresholds from the highest down: any value from 461808 through 528039 gives "4.7.2",
  ''' and a value below 378389 gives "".
  ''' </summary>
  Private Shared Function CheckFor45PlusVersion(releaseKey As Integer) As String

    If releaseKey >= 528040 Then
      Return "4.8"
    End If
    If releaseKey >= 461808 Then
      Return "4.7.2"
    End If
    If releaseKey >= 461308 Then
      Return "4.7.1"
    End If
    If releaseKey >= 460798 Then
      Return "4.7"
    End If
    If releaseKey >= 394802 Then
      Return "4.6.2"
    End If
    If releaseKey >= 394254 Then
      Return "4.6.1"
    End If
    If releaseKey >= 393295 Then
      Return "4.6"
    End If
    If releaseKey >= 379893 Then
      Return "4.5.2"
    End If
    If releaseKey >= 378675 Then
      Return "4.5.1"
    End If
    If releaseKey >= 378389 Then
      Return "4.5"
    End If
    ' This code should never execute. A non-null release key should mean 
    ' that 4.5 or later is installed.
    Return ""

  End Function

  ''' <summary>
  ''' True when the Release value, compared as text, is at or above "461808", the value that
  ''' CheckFor45PlusVersion maps to 4.7.2. For example, "528040" passes because "5" sorts after "4".
  ''' Registry errors are rethrown with the same message.
  ''' </summary>
  Public Shared Function versionCheck() As Boolean

    Try
      Get45PlusFromRegistry()
      If versionString >= "461808" Then
        Return True
      Else
        Return False
      End If

    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try

  End Function

#End Region

End Class
