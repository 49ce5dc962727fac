' A Windows Forms dialog that lists the releases held by a Release object, shows the notes and
' install log of the selected one, and drives downloading, installing one or all pending releases,
' clearing an install date and importing a release from a zip archive. The Release instance owns
' the data. The form reads the selected grid row, pushes its key into the Release and asks it to
' rebuild notes. Every action that changes data ends with BindGrid, which rebinds the grid and
' recomputes button states. Failed installs call EmailErrors, which mails the release log using
' the SMTP settings from Config.
Imports System.IO
Imports SolraLix

Public Class Releases
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Grid row index of the selected release, not its key. CurrentCellChanged compares against it
    ''' to skip events within the same row, and SetInstallNowButton reads the row's date through it.
    ''' </summary>
    Private mlCurrentRow As Long = 0
    Private msLogText As String = ""
    Private miNewReleaseCount As Integer = 0
    Private mlLookForFilesReleaseKey As Long = 0
    Private msReleaseLogInfo As String = ""

    ''' <summary>
    ''' Column positions in the grid's table style. ReleaseKey is column 0 but has zero width, so it
    ''' is hidden yet still readable through Item(row, 0).
    ''' </summary>
    Private Enum dgReleaseCols
        ReleaseKey = 0
        ReleaseID = 1
        DateInstalled = 2
    End Enum

    Private sSQL As String
    Private iBatchCount As Long
    Private moRelease As Release
    ''' <summary>
    ''' Key of the release last installed with the single-install button; EmailErrors uses it to
    ''' fetch the log text it mails.
    ''' </summary>
    Private mlReleaseKey As Long
    Private u As New Utilities()
    ''' <summary>
    ''' Late-bound form; cmdClearDateInstalled sets mbReloadReleaseForm on it, so the opener must
    ''' expose that member.
    ''' </summary>
    Public frmOpener As Object
    Public moSettings As Config


#Region " Windows Form Designer generated code "

    Public Sub New(oSettings As Config)
        MyBase.New()

        moSettings = oSettings
        ' Load replaces this instance with a new Release, so anything set on this one before Load
        ' is lost.
        moRelease = New Release(moSettings, AppDomain.CurrentDomain.SetupInformation.ApplicationBase)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region


    Private Sub Releases_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsNothing(moSettings) Then
            Me.Text = "Releases and Installation Log for " & moSettings.SiteID
        End If

        moRelease = New Release(moSettings, AppDomain.CurrentDomain.SetupInformation.ApplicationBase)

        BindGrid(moRelease.BindReleaseGrid)

        ' CurrentRowIndex is -1 when the grid has no rows (Mono's DataGrid gives 0, so the rows are
        ' counted too), and then installing is disabled.
        mlCurrentRow = dgRelease.CurrentRowIndex
        ' Both the index and the view count must pass before row 0 is read, so an empty grid never
        ' reaches Item(row, 0).
        If mlCurrentRow >= 0 AndAlso CType(dgRelease.DataSource, DataView).Count > 0 Then
            moRelease.ReleaseKey = dgRelease.Item(mlCurrentRow, 0).ToString
            moRelease.BuildReleaseNotes()
            Me.txtRelNotes.Text = moRelease.msReleaseNotes

            SetInstallNowButton()
        Else
            cmdInstall.Enabled = False
        End If

        ' All four install parts start selected; the user unticks those to skip for a single
        ' install.
        chkDB.Checked = True
        chkWeb.Checked = True
        chkTaskManager.Checked = True
        chkConversion.Checked = True

    End Sub

    ''' <summary>
    ''' Builds a three-column table style, sorts newest-first by InstallOrder, and binds the log box
    ''' to the same view so it follows the current row.
    ''' </summary>
    Private Sub BindGrid(ByVal dv As DataView)
        Dim dgTS As DataGridTableStyle
        Dim dgTBC As DataGridTextBoxColumn
        Dim dgBC As DataGridBoolColumn

        dgTS = New DataGridTableStyle

        dgRelease.TableStyles.Clear()
        dgTBC = New DataGridTextBoxColumn()
        dgTBC.NullText = ""
        dgTBC.ReadOnly = True
        dgTBC.HeaderText = ""
        dgTBC.Width = 0
        dgTBC.MappingName = "ReleaseKey"
        dgTS.GridColumnStyles.Add(dgTBC)
        ' The style is added once; the columns below join it.
        dgRelease.TableStyles.Add(dgTS)
        dgTBC = Nothing

        'Release ID
        dgTBC = New DataGridTextBoxColumn
        dgTBC.NullText = ""
        dgTBC.ReadOnly = True
        dgTBC.HeaderText = "Release ID"
        dgTBC.MappingName = "ReleaseID"
        dgTS.GridColumnStyles.Add(dgTBC)
        dgTBC = Nothing

        'Date Installed
        dgTBC = New DataGridTextBoxColumn
        dgTBC.NullText = ""
        dgTBC.ReadOnly = True
        dgTBC.HeaderText = "Date Installed on " & moSettings.SiteID
        dgTBC.MappingName = "DateInstalled"
        dgTBC.Width = 175
        dgTS.GridColumnStyles.Add(dgTBC)
        dgTBC = Nothing

        ' Must match the table name behind the DataView, otherwise the style is ignored and the
        ' grid shows default columns.
        dgTS.MappingName = "Release"
        ' Stops the grid from offering a blank new row at the bottom.
        dv.AllowNew = False
        With dgRelease
            ' Descending sort puts the highest InstallOrder in row 0, so a fresh bind selects the
            ' latest release.
            dv.Sort = "InstallOrder DESC"
            .DataSource = dv
            .ReadOnly = False
        End With

        moRelease.BuildReleaseNotes()
        SetInstallNowButton()
        txtLogText.DataBindings.Clear()
        ' Clearing first matters: binding Text a second time without Clear throws an
        ' ArgumentException, and BindGrid runs after every action.
        txtLogText.DataBindings.Add("Text", dv, "LogText")
        dgRelease.Refresh()
    End Sub

    ''' <summary>
    ''' Controls stay disabled during the download. SaveReleases and the rebind run whether or not
    ''' the download succeeded; exceptions go only to the Release log, not to the user.
    ''' </summary>
    Private Sub cmdGetReleases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetReleases.Click
        Dim ex As Exception
        Dim lReturn As Boolean

        Me.Cursor = Cursors.WaitCursor

        cmdGetReleases.Enabled = False
        cmdInstall.Enabled = False
        dgRelease.Enabled = False

        Try
            lReturn = moRelease.GetReleaseData(False)
            If lReturn Then
                MsgBox("The latest releases have been downloaded successfully.")
            Else
                MsgBox("There was a problem downloading the install files")
            End If
            moRelease.SaveReleases()
            BindGrid(moRelease.BindReleaseGrid)
        Catch ex
            moRelease.LogMessage("Get Releases << EXCEPTION >> : " & ex.Message & vbCrLf & vbCrLf & "<< STACK TRACE >> : " & ex.StackTrace)
        Finally
            cmdGetReleases.Enabled = True
            dgRelease.Enabled = True
            ' Uses SetInstallNowButton instead of enabling Install outright, so an
            ' already-installed row keeps Install disabled.
            SetInstallNowButton()
            Me.Cursor = Cursors.Arrow
        End Try
    End Sub

    Private Sub Releases_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        moRelease.SaveReleases()
    End Sub


    Private Sub dgRelease_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgRelease.CurrentCellChanged
        ' CurrentCellChanged also fires when moving between columns of one row; the row comparison
        ' avoids rebuilding notes then.
        If dgRelease.CurrentRowIndex = mlCurrentRow Then Exit Sub

        mlCurrentRow = dgRelease.CurrentRowIndex
        moRelease.ReleaseKey = dgRelease.Item(mlCurrentRow, 0).ToString
        moRelease.BuildReleaseNotes()
        txtRelNotes.Text = moRelease.msReleaseNotes

        SetInstallNowButton()
    End Sub

    ''' <summary>
    ''' A non-empty DateInstalled locks the install controls and enables clearing. A DBNull date
    ''' gives an empty string and counts as not installed. Any exception, such as an out-of-range
    ''' row, falls back to the locked state.
    ''' </summary>
    Private Sub SetInstallNowButton()
        Try
            If dgRelease.Item(mlCurrentRow, dgReleaseCols.DateInstalled).ToString.Length > 0 Then
                cmdInstall.Enabled = False
                chkWeb.Enabled = False
                chkDB.Enabled = False
                chkTaskManager.Enabled = False
                chkConversion.Enabled = False
                cmdClearDateInstalled.Enabled = True
            Else
                cmdInstall.Enabled = True
                chkWeb.Enabled = True
                chkDB.Enabled = True
                chkTaskManager.Enabled = True
                chkConversion.Enabled = True
                cmdClearDateInstalled.Enabled = False
            End If
        Catch ex As Exception
            cmdInstall.Enabled = False
            chkWeb.Enabled = False
            chkDB.Enabled = False
            chkTaskManager.Enabled = False
            chkConversion.Enabled = False
            cmdClearDateInstalled.Enabled = True
        End Try

    End Sub

    Private Sub cmdInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInstall.Click
        Dim lExecReturn As Boolean
        Dim mlInstallReleaseKey As Long

        ' Keeps the row index, not the key, to reselect after BindGrid; because the sort is by
        ' InstallOrder, the same index normally points to the same release.
        mlInstallReleaseKey = mlCurrentRow

        mlReleaseKey = dgRelease.Item(mlCurrentRow, 0).ToString
        tabDetail.SelectedTab = TabPage2

        cmdInstall.Text = "Installing ..."
        cmdInstall.Enabled = False
        cmdInstallAll.Enabled = False

        ' Lets the form repaint the button text and tab before InstallNow blocks the UI thread.
        Application.DoEvents()

        Try
            ' The four flags pick the database, web, task manager and conversion parts from the
            ' check boxes.
            lExecReturn = moRelease.InstallNow(mlReleaseKey, False, chkDB.Checked, chkWeb.Checked, chkTaskManager.Checked, chkConversion.Checked)

            If lExecReturn Then
                MsgBox("The Release was installed successfully.")
            Else
                MsgBox("Errors occurred during the install.")
                EmailErrors()
            End If
        Catch ex As Exception
            MsgBox("Errors occurred during the install.")
            EmailErrors()
        Finally
            cmdInstall.Text = "Install This Release"
            ' Install is re-enabled here, but the BindGrid call below runs SetInstallNowButton and
            ' disables it again if the row now has a date.
            cmdInstall.Enabled = True
            cmdInstallAll.Enabled = True
            BindGrid(moRelease.BindReleaseGrid)
        End Try

        SetCurrentGridRow(mlInstallReleaseKey)
    End Sub

    ''' <summary>
    ''' After confirmation the date is cleared, and the form sets the opener's reload flag and
    ''' closes itself rather than refreshing in place.
    ''' </summary>
    Private Sub cmdClearDateInstalled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearDateInstalled.Click
        Dim iReleaseKey As Long
        Dim sReleaseVersion As String
        Dim iAns As MsgBoxResult

        If IsNothing(moRelease) = False Then
            iReleaseKey = dgRelease.Item(mlCurrentRow, 0).ToString
            sReleaseVersion = moRelease.GetReleaseID(iReleaseKey)

            iAns = MsgBox("Are you sure you want to clear the Date Installed for Release " & sReleaseVersion & "?", MsgBoxStyle.YesNo)

            If iAns = MsgBoxResult.Yes Then
                ' The parentheses pass iReleaseKey by value, so SetDateInstalled cannot change the
                ' local even if its parameter is ByRef.
                moRelease.SetDateInstalled((iReleaseKey), True)
                frmOpener.mbReloadReleaseForm = True
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends the log of mlReleaseKey through Chilkat MailMan. Every exception is swallowed, so a
    ''' mail failure never hides the install result already shown.
    ''' </summary>
    Private Sub EmailErrors()
        Try
            ' Unlock the component.  Do this once.
            Dim glob As New Chilkat.Global

            glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")

            Dim mailman As New Chilkat.MailMan
            Dim email As New Chilkat.Email

            ' Set properties for the SMTP server hostname, username,
            ' and password.  (SMTP servers require "SMTP-AUTH",
            ' where a username/password must be supplied).

            mailman.SmtpHost = moSettings.SMTPHost
            mailman.SmtpUsername = moSettings.SMTPUserName
            mailman.SmtpPassword = moSettings.SMTPPassword
            mailman.SmtpAuthMethod = moSettings.SMTPAuthMethod
            ' CInt and CBool throw on unparsable config values; the catch below then drops the
            ' mail silently.
            mailman.SmtpPort = CInt(moSettings.SMTPPort)
            mailman.SmtpSsl = CBool(moSettings.SMTPSSL)

            email.AddTo("install@updates.example", "install@updates.example")
            ' Sent from the recipient's own address, as the Settings test e-mail does without a From.
            email.From = "Update Manager <install@updates.example>"
            email.Subject = "Installer Error"
            email.Body = moRelease.GetLogText(mlReleaseKey)

            mailman.SendEmail(email)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The default of -1 means "reselect the current row".
    ''' </summary>
    Private Sub SetCurrentGridRow(Optional ByVal SetRow As Long = -1)
        If SetRow = -1 Then SetRow = mlCurrentRow
        If IsNothing(dgRelease) = False Then dgRelease.CurrentRowIndex = SetRow
    End Sub

    Private Sub UpdateStatusWindow(ByVal ms As String)
        ' Appends to Messages.txt only when a file named LogMessages.txt exists in the application
        ' folder; otherwise the message is discarded.
        If u.FileExists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogMessages.txt") = True Then
            Dim oStreamWriter As New StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Messages.txt", True)
            Try
                oStreamWriter.WriteLine(ms)
                oStreamWriter.Close()
            Finally
                oStreamWriter = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Installs every release without a DateInstalled, oldest first, with all four parts regardless
    ''' of the check boxes.
    ''' </summary>
    Private Sub cmdInstallAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInstallAll.Click
        Dim brs As DataRowView
        Dim dv As DataView
        Dim lExecReturn As Boolean
        Dim lReleaseKey As Long
        Dim sReleaseVersion As String
        Dim ex As Exception
        Dim iAns As MsgBoxResult
        Dim bErrors As Boolean = False

        dv = moRelease.BindReleaseGrid

        iAns = MsgBox("Are you sure that you want to install all releases that haven't yet been installed?", MsgBoxStyle.YesNo, Me.Text)
        If iAns = MsgBoxResult.No Then
            Exit Sub
        End If

        cmdInstallAll.Text = "Installing All ..."
        cmdInstall.Enabled = False
        cmdInstallAll.Enabled = False

        Application.DoEvents()

        Try
            ' Ascending order installs the lowest InstallOrder first, the reverse of the grid's
            ' display order.
            dv.Sort = "InstallOrder"
            For Each brs In dv
                If u.OverrideNull(brs("DateInstalled")).Length = 0 Then
                    lReleaseKey = u.OverrideNull(brs("ReleaseKey"), 0)
                    sReleaseVersion = u.OverrideNull(brs("ReleaseID"))
                    Try
                        lExecReturn = moRelease.InstallNow(lReleaseKey, False, True, True, True, True)
                        ' One failure does not stop the loop. With pending orders 3, 4 and 5 where
                        ' 4 fails, the user sees a message for 4, a mail is sent, and 5 is still
                        ' attempted.
                        If lExecReturn = False Then
                            bErrors = True
                            MsgBox("Errors occurred during the install of release " & sReleaseVersion & ".")
                            EmailErrors()
                        End If
                    Catch ex
                        bErrors = True
                        MsgBox("Errors occurred during the install of release " & sReleaseVersion & ".")
                        EmailErrors()
                    End Try
                End If

            Next
            ' Success is reported only when no release failed; with no pending rows at all, the
            ' success message still appears.
            If bErrors = False Then
                MsgBox("All Releases were installed successfully.")
            End If

        Catch
            MsgBox("Errors occurred during the install of release " & sReleaseVersion & ".")
            EmailErrors()
        Finally
            cmdInstallAll.Text = "Install All Releases"
            cmdInstall.Enabled = True
            cmdInstallAll.Enabled = True
            BindGrid(moRelease.BindReleaseGrid)
        End Try

    End Sub

    Private Sub cmdImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdImport.Click
        Dim s As String

        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            s = OpenFileDialog1.FileName
            If IsNothing(s) = False Then
                ImportRelease(s)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the ReleaseData.xml manifest from the zip, checks every path and the required release,
    ''' inserts or updates the Release row, and replaces its ReleaseFile rows. It then extracts the
    ''' archive under Releases\&lt;ReleaseID&gt;\Installx64\ and saves.
    ''' </summary>
    Private Sub ImportRelease(ByVal ImportFile As String)
        Dim sAppPath As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase()

        Dim glob As New Chilkat.Global

        glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")

        Dim zip As New Chilkat.Zip()
        Dim entry As Chilkat.ZipEntry
        Dim sPath As String

        If zip.OpenZip(ImportFile) = False Then
            MsgBox("Unable to open the Release File: " & ImportFile)
            Exit Sub
        End If

        entry = zip.GetEntryByName("ReleaseData.xml")
        If IsNothing(entry) Then
            MsgBox("ReleaseData.xml is missing from release file")
            Exit Sub
        End If

        ' The manifest is written into the application folder, replacing any left there by an
        ' earlier import.
        entry.ExtractInto(sAppPath)

        Dim xmlDoc As New Xml.XmlDocument
        ' With no resolver, loading does not fetch external DTDs or entities referenced by the
        ' manifest.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(u.EndsWith(sAppPath, "\") & "ReleaseData.xml")
        If IsNothing(xmlDoc) Then
            MsgBox("ReleaseData.xml is invalid")
            Exit Sub
        End If

        Dim xmlRoot As Xml.XmlElement = xmlDoc.DocumentElement
        If IsNothing(xmlRoot) Then
            MsgBox("ReleaseData.xml is invalid")
            Exit Sub
        End If

        ' Reloads the stored data first, so the import merges into current rows instead of a stale
        ' copy.
        moRelease.LoadReleaseData()

        Dim ds As SolraLix.Data = moRelease.ReleaseDataSet
        Dim dv As DataView = ds.Release.DefaultView

        ' Blank numeric attributes fall back to 0, so a manifest without ReleaseKey updates or
        ' creates key 0.
        Dim lKey As Long = u.OverrideBlank(u.XMLGetAttrValue(xmlRoot, "ReleaseKey"), 0, "")
        Dim sReleaseID As String = u.OverrideBlank(u.XMLGetAttrValue(xmlRoot, "ReleaseID"))
        Dim sRequires As String = u.OverrideBlank(u.XMLGetAttrValue(xmlRoot, "RequiresRelease"))
        Dim lInstallOrder As Long = u.OverrideBlank(u.XMLGetAttrValue(xmlRoot, "InstallOrder"), 0, "")
        Dim iBackupDB As Int16 = u.OverrideBlank(u.XMLGetAttrValue(xmlRoot, "BackupDatabase"), 0, "")
        Dim iPriority As Int16 = u.OverrideBlank(u.XMLGetAttrValue(xmlRoot, "Priority"), 0, "")
        Dim sDesc As String = u.OverrideBlank(u.XMLGetAttrValue(xmlRoot, "Description"))
        Dim sReleaseFolder As String = u.EndsWith(sAppPath, "\") & "Releases\"
        Dim sTargetPath As String = sReleaseFolder & sReleaseID & "\Installx64\"

        ' Rejects release IDs that escape the Releases folder once resolved, such as
        ' "..\..\Windows".
        If Not IsInsideFolder(sReleaseFolder, sTargetPath) Then
            MsgBox("The Release ID in the release file is not a valid folder name: " & sReleaseID)
            Exit Sub
        End If

        Dim iEntry As Integer
        Dim zipEntry As Chilkat.ZipEntry
        ' Every entry name is checked before the main extraction, so one bad path aborts the
        ' import with nothing extracted into the target.
        For iEntry = 0 To zip.NumEntries - 1
            zipEntry = zip.GetEntryByIndex(iEntry)
            If IsNothing(zipEntry) = False Then
                If Not IsInsideFolder(sTargetPath, Path.Combine(sTargetPath, zipEntry.FileName)) Then
                    MsgBox("The release file contains an invalid file path: " & zipEntry.FileName)
                    Exit Sub
                End If
            End If
        Next
        Dim dr As DataRowView
        Dim dv2 As DataView
        Dim dr2 As DataRowView

        'See if the release that this one requires is imported and, if not, warn the user that they need to import it first
        If sRequires.Length > 0 And dv.Count > 0 Then
            dv.RowFilter = "ReleaseID = '" & sRequires.Replace("'", "''") & "'"
            If dv.Count = 0 Then
                MsgBox("This release requires release " & sRequires & " to be imported first.")
                Exit Sub
            End If
        End If


        ' Setting RowFilter replaces the earlier ReleaseID filter; a match means update, otherwise
        ' a new row with this key is inserted.
        dv.RowFilter = "ReleaseKey = " & lKey
        If dv.Count > 0 Then
            dr = dv(0) 'for update
            dr.BeginEdit()
        Else
            dr = dv.AddNew() 'for insert
            dr.BeginEdit()
            dr("ReleaseKey") = lKey
        End If
        dr("ReleaseID") = sReleaseID
        dr("BackupDatabase") = iBackupDB
        dr("Priority") = iPriority
        dr("Description") = sDesc
        dr("InstallOrder") = lInstallOrder
        dr.EndEdit()

        dv2 = ds.ReleaseFile.DefaultView

        dv2.RowFilter = "ReleaseKey = " & lKey
        If dv2.Count > 0 Then
            'delete any old files associated with this release in the releaseFile table
            Do Until dv2.Count = 0
                dr2 = dv2(0)
                dr2.Delete()
            Loop
        End If

        Dim nList As Xml.XmlElement
        Dim n As Xml.XmlElement
        Dim lKey2 As Long

        'Add any releaseFiles to the releaseFile table
        nList = CType(xmlRoot.SelectSingleNode("releaseFiles"), Xml.XmlElement)
        If IsNothing(nList) = False Then
            For Each n In nList.ChildNodes
                lKey2 = u.OverrideBlank(u.XMLGetNodeValue(n, "ReleaseFileKey"), 0, "")

                ' This release's old file rows were deleted above, so a match here is a row stored
                ' under another ReleaseKey, and it is overwritten with this file's values.
                dv2.RowFilter = "ReleaseFileKey = " & lKey2
                If dv2.Count > 0 Then
                    dr2 = dv2(0) 'for update
                    dr2.BeginEdit()
                Else
                    dr2 = dv2.AddNew() 'for insert
                    dr2.BeginEdit()
                    dr2("ReleaseFileKey") = lKey2
                End If
                ' The file row's ReleaseKey comes from the node itself, not from the root's key.
                dr2("ReleaseKey") = u.OverrideBlank(u.XMLGetNodeValue(n, "ReleaseKey"), 0, "")
                dr2("FileName") = u.OverrideBlank(u.XMLGetNodeValue(n, "FileName"))
                dr2("Type") = u.OverrideBlank(u.XMLGetNodeValue(n, "Type"), 0, "")
                dr2("InstallOrder") = u.OverrideBlank(u.XMLGetNodeValue(n, "InstallOrder"), 0, "")

                dr2.EndEdit()
            Next
        End If

        sPath = u.EndsWith(sAppPath, "\") & "Releases\" & sReleaseID & "\Installx64\"
        u.FolderExists(sPath, True)

        ' Extracts every entry, including the manifest, into the target folder.
        If zip.Extract(sPath) = False Then
            MsgBox("Unable to import the release files. " & zip.LastErrorText)
            Exit Sub
        End If

        ' The data set is saved only after extraction succeeds, and the grid is rebound so the new
        ' release appears.
        moRelease.ReleaseDataSet = ds
        moRelease.BuildReleaseNotes()
        moRelease.SaveReleases()

        BindGrid(moRelease.BindReleaseGrid)
        MsgBox("Release " & sReleaseID & " imported successfully")
    End Sub

    ''' <summary>
    ''' Both paths are made absolute and given a trailing separator, so "C:\App\Releases2\x" does
    ''' not count as inside "C:\App\Releases". The prefix test ignores case. Paths that GetFullPath
    ''' rejects return False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
        Try
            Dim sBase As String = Path.GetFullPath(baseFolder)
            If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then sBase &= Path.DirectorySeparatorChar
            Dim sFull As String = Path.GetFullPath(candidate)
            If Not sFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then sFull &= Path.DirectorySeparatorChar
            Return sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
