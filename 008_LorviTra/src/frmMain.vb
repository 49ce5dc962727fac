' A Windows form that copies Task Manager configuration files from a chosen source folder to a
' target folder and uninstalls a fixed set of services whose executables live in the source
' folder. The user picks both folders with the browse buttons and ticks one or both options.
' btnGo_Click checks the inputs, does the file copies, then calls UninstallCMPServices. Progress
' and errors go through addLogEntry into txtLog, which is cleared at the start of each run.
Imports System.IO, System.ServiceProcess, DORLEMEXSupport.Support, DORLEMEXSupport.Database, DORLEMEXSupport

Public Class frmMain

    ''' <summary>
    ''' Shared helper for the folder checks and path building in both btnGo_Click and
    ''' UninstallCMPServices.
    ''' </summary>
    Private u As New Utilities
    ''' <summary>
    ''' Both browse buttons reuse the same fbWeb dialog, and cancelling it leaves the text box
    ''' unchanged.
    ''' </summary>
    Private Sub btnCMP_Click(sender As Object, e As EventArgs) Handles btnCMP.Click
        If fbWeb.ShowDialog() = DialogResult.OK Then
            txtCMPath.Text = fbWeb.SelectedPath
        End If

    End Sub

    Private Sub btnDORLEMEX_Click(sender As Object, e As EventArgs) Handles btnDORLEMEX.Click
        If fbWeb.ShowDialog() = DialogResult.OK Then
            txtDORLEMEXPath.Text = fbWeb.SelectedPath
        End If

    End Sub

    Private Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click
        txtLog.Text = ""

        If Not chkConfig.Checked And Not chkServices.Checked Then
            MsgBox("Please select an option to process")
            Exit Sub
        End If

        ' The source path is required for either option, because the uninstall step also builds
        ' executable paths from it; the target path is checked only when copying config.
        If txtCMPath.Text.Length = 0 Then
            MsgBox("Please select a Creative Manager Task Manager path")
            Exit Sub
        End If

        If Not u.FolderExists(txtCMPath.Text, False) Then
            MsgBox("Please select a valid Creative Manager Task Manager path")
            Exit Sub
        End If

        If chkConfig.Checked Then
            If txtDORLEMEXPath.Text.Length = 0 Then
                MsgBox("Please select a Evrebex Task Manager path")
                Exit Sub
            End If

            If Not u.FolderExists(txtDORLEMEXPath.Text) Then
                MsgBox("Please select a valid Evrebex Task Manager path")
                Exit Sub
            End If


            addLogEntry("Converting Task Manager configuration settings")
            ' Each copy has its own Try, so a failed file is logged and the remaining copies are
            ' still attempted; the True argument overwrites existing target files.
            Try
                addLogEntry("Copying TaskManagerConfig.xml")
                File.Copy(u.EndsWith(txtCMPath.Text, "\") & "TaskManagerConfig.xml", u.EndsWith(txtDORLEMEXPath.Text, "\") & "TaskManagerConfig.xml", True)
                addLogEntry("TaskManagerConfig.xml copied successfully")
            Catch ex As Exception
                addLogEntry("Error copying TaskManagerConfig.xml: " & ex.Message)
            End Try

            Try
                addLogEntry("Copying CMScheduleUpdate.xml")
                ' Unlike the other two files, this one is given a new name at the target.
                File.Copy(u.EndsWith(txtCMPath.Text, "\") & "CMScheduleUpdate.xml", u.EndsWith(txtDORLEMEXPath.Text, "\") & "DORLEMEXScheduleUpdate.xml", True)
                addLogEntry("CMScheduleUpdate.xml copied successfully")
            Catch ex As Exception
                addLogEntry("Error copying CMScheduleUpdate.xml: " & ex.Message)
            End Try

            Try
                addLogEntry("Copying UpdateManagerConfig.xml")
                File.Copy(u.EndsWith(txtCMPath.Text, "\") & "UpdateManagerConfig.xml", u.EndsWith(txtDORLEMEXPath.Text, "\") & "UpdateManagerConfig.xml", True)
                addLogEntry("UpdateManagerConfig.xml copied successfully")
            Catch ex As Exception
                addLogEntry("Error copying UpdateManagerConfig.xml: " & ex.Message)
            End Try

        End If

        ' This runs after the copies whenever both options are ticked, whether or not the copies
        ' succeeded.
        If chkServices.Checked Then
            ' let's start removing service!
            addLogEntry("Attempting to Uninstall Creative Manager services")
            UninstallCMPServices()

        End If

    End Sub

    Private Sub UninstallCMPServices()
        ' This sub uninstall the Creative Manager Services
        '
        '   CMCalendar
        '   CMCheckWebsite
        '   CMSendNotifications
        '   CMDeleteWebFiles
        '   CMScheduleUpdate
        '   CMImports
        '   CMReadEMails
        '   CMReverseJournalEntries
        '   CMUpdateManager
        '   CMUpdateManagerMonitor


        Dim rtnVal As Integer
        ' Maps each service key in h to whether it was found in the current pass.
        Dim rv As New Hashtable
        Dim i As Integer = 0
        Dim dt As IDictionaryEnumerator
        Dim fileName As String
        Dim Found As Boolean
        Dim FilePath As String
        Dim doUninstall As Boolean
        ' Maps each service name to its executable file in the source folder; Hashtable
        ' enumeration order is not insertion order, so the uninstall order is not fixed.
        Dim h As New Hashtable
        With h
            .Add("CMCalendar", "CMCalendar.exe")
            .Add("CMCheckWebsite", "CMCheckWebsite.exe")
            .Add("CMSendNotifications", "CMSendNotifications.exe")
            .Add("CMDeleteWebFiles", "CMDeleteWebFiles.exe")
            .Add("CMScheduleUpdate", "CMScheduleUpdate.exe")
            .Add("CMImports", "CMImports.exe")
            .Add("CMReadEMails", "CMReadEMails.exe")
            .Add("CMReverseJournalEntries", "CMReverseJournalEntries.exe")
            .Add("CMUpdateManager", "CMUpdateManager.exe")
            .Add("CMUpdateManagerMonitor", "CMUpdateManagerMonitor.exe")

        End With

        Try
            Cursor.Current = Cursors.WaitCursor
            ' Up to 10 passes. Shell waits for each Installutil to finish, but a service can
            ' still be listed on the next pass if its uninstall did not succeed. The service list is re-read at the
            ' start of every pass, and the loop ends early once no listed service is found.
            Dim allRemoved As Boolean = False
            For l As Short = 1 To 10
                Dim Services() As ServiceController
                Services = ServiceController.GetServices()

                ' Cleared each pass because Hashtable.Add throws on a key that is already present.
                rv.Clear()

                dt = h.GetEnumerator
                Do While dt.MoveNext
                    fileName = dt.Key
                    rv.Add(fileName, False)
                    For i = 0 To Services.Length - 1
                        ' InStr returns a 1-based position, or 0 when absent, so any nonzero
                        ' position counts as found. This is a substring match, so the key
                        ' CMUpdateManager is also marked found by a service whose display name
                        ' contains CMUpdateManagerMonitor.
                        If InStr(Services(i).DisplayName, fileName) Then
                            rv(fileName) = True
                        End If
                    Next
                Loop

                Dim rv_Flag As Boolean = False

                dt = h.GetEnumerator
                Do While dt.MoveNext
                    FilePath = u.EndsWith(txtCMPath.Text, "\") & dt.Value
                    fileName = dt.Key
                    Found = CBool(rv.Item(fileName))
                    If Found Then
                        rv_Flag = True
                        Try
                            ' With Wait set to True, Shell blocks until Installutil exits. An
                            ' exception, such as a missing executable, is logged for that service
                            ' and the loop moves on to the next one.
                            rtnVal = Shell("Installutil.exe /u """ & FilePath & """", AppWinStyle.Hide, True)
                        Catch ex As Exception
                            addLogEntry("Uninstall Service Error. Service: " & dt.Key & " Error: " & ex.Message)
                        End Try
                    End If
                Loop

                ' Success needs a pass that finds no listed service. Services uninstalled on the
                ' tenth pass are never re-checked, so allRemoved stays False in that case.
                If rv_Flag = False Then
                    allRemoved = True
                    Exit For
                End If

            Next

            If allRemoved Then
                addLogEntry("Services uninstalled successfully.")
            Else
                addLogEntry("Error uninstalling services. Some services are still installed.")
            End If
        Catch ex As Exception
            addLogEntry("Error uninstalling services.")
        Finally
            ' Restores the cursor whether the passes succeed or throw.
            Cursor.Current = Cursors.Default
        End Try

    End Sub


    Private Sub addLogEntry(message As String)


        ' Appends one CRLF-terminated line to txtLog.
        Me.txtLog.Text &= message & vbCrLf


    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The target folder defaults to the process working directory, which btnGo_Click still
        ' validates before copying.
        txtDORLEMEXPath.Text = Directory.GetCurrentDirectory
    End Sub
End Class
