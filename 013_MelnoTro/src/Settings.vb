' Edits the update manager's configuration in a Windows form. A ConfigMgr loaded from
' UpdateManagerConfig.xml holds global check and notify settings plus a list of sites, and the
' form shows one site at a time, chosen by miCurrentSiteIndex. BindData copies the manager's
' values into the controls, and SaveData copies them back and writes the file. The edit handlers
' set mbDirty so that CheckDirty can offer to save before the user navigates, adds a site, opens
' releases or closes the form. The test buttons build a SQL connection or a Chilkat MailMan from
' the current control values, not the saved ones.
Imports System.Data.SqlClient
Imports SolraLix
Imports Chilkat

Public Class Settings
    Dim msApplicationRoot As String = Environment.CurrentDirectory.ToString
    Dim u As New Utilities
    ''' <summary>
    ''' Holds the loaded configuration. It is created in Settings_Load and used by the binding,
    ''' saving, navigation, delete and releases code, so none of that works before the form's Load
    ''' event.
    ''' </summary>
    Private moConfigMgr As ConfigMgr
    ''' <summary>
    ''' Zero-based position of the shown site within moConfigMgr.Sites. SetBrowseButtons enables the
    ''' navigation buttons so that it stays between 0 and Sites.Count - 1.
    ''' </summary>
    Private miCurrentSiteIndex As Integer
    ''' <summary>
    ''' Becomes True when a watched control changes after the last BindData or successful SaveData.
    ''' CheckDirty reads it to decide whether to prompt.
    ''' </summary>
    Private mbDirty As Boolean
    ''' <summary>
    ''' Public so that a Releases form opened from cmdReleases_Click, which receives this form as
    ''' frmOpener, can set it and make the loop there reopen the dialog.
    ''' </summary>
    Public mbReloadReleaseForm As Boolean = False

    Private Sub cmdWebBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWebBrowse.Click
        If Me.fbWebSite.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtWebPath.Text = Me.fbWebSite.SelectedPath
        End If
    End Sub

    Private Sub Settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The manager is rooted at the process's current working directory, which can differ from
        ' the executable's folder.
        moConfigMgr = New ConfigMgr(Environment.CurrentDirectory.ToString)
        'Try to load the config file
        If Not IsNothing(moConfigMgr) Then
            ' On success the site at index 0 (the field's default) is shown. On failure the form
            ' is only hidden, not closed.
            If moConfigMgr.LoadConfig("UpdateManagerConfig.xml") Then
                BindData()

            Else
                MsgBox("Unable to load the configuation file.", MsgBoxStyle.Critical, Me.Text)
                Me.Hide() 'Hide the Settings Screen
            End If
        Else
            MsgBox("Unable to load the configuation file.", MsgBoxStyle.Critical, Me.Text)
            Me.Hide() 'Hide the Settings Screen
        End If
    End Sub

    ''' <summary>
    ''' Enables Prev and Next from the site count and miCurrentSiteIndex, so that navigation can
    ''' never step outside the list. With 3 sites, index 0 enables Next only, index 1 enables both
    ''' and index 2 enables Prev only. Delete is enabled whenever at least one site exists, and a
    ''' Sites list that is Nothing counts as zero sites.
    ''' </summary>
    Private Sub SetBrowseButtons()
        Dim liSiteCount As Integer
        If Not IsNothing(moConfigMgr.Sites) Then liSiteCount = moConfigMgr.Sites.Count
        If liSiteCount = 0 Then
            cmdPrev.Enabled = False
            cmdNext.Enabled = False
            cmdDelete.Enabled = False
        Else
            cmdDelete.Enabled = True
            If liSiteCount = 1 Then
                cmdPrev.Enabled = False
                cmdNext.Enabled = False
            Else
                If miCurrentSiteIndex = 0 Then
                    cmdNext.Enabled = True
                    cmdPrev.Enabled = False
                ElseIf miCurrentSiteIndex = liSiteCount - 1 Then
                    cmdNext.Enabled = False
                    cmdPrev.Enabled = True
                Else
                    cmdNext.Enabled = True
                    cmdPrev.Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the global settings and the current site into the controls. Setting the controls
    ''' fires their changed handlers, which set mbDirty, so the reset to False must remain the last
    ''' step. If GetSiteConfig returns Nothing, the site controls keep their previous values.
    ''' </summary>
    Private Sub BindData()
        Dim loConfig As Config
            With moConfigMgr
                cbAutoCheckUpdate.Checked = .AutoCheck
                dteCheckTime.Value = .CheckTime
                cbAutoInstall.Checked = .AutoInstall
                txtEmailNotify.Text = .NotifyEmail
                txtNotifyFrom.Text = .NotifyFrom
            End With

        If Not IsNothing(moConfigMgr.Sites) Then

            loConfig = moConfigMgr.GetSiteConfig(miCurrentSiteIndex)
            If Not IsNothing(loConfig) Then
                With loConfig
                    lblWebSite.Text = .SiteID
                    txtSiteID.Text = .SiteID
                    txtSiteName.Text = .Name
                    txtWebPath.Text = .Path
                    txtCMPPath.Text = .CMPPath
                    ' Needed because assigning an unchanged Checked value does not raise
                    ' CheckedChanged, so that handler may not update this control.
                    dteCheckTime.Enabled = cbAutoCheckUpdate.Checked
                    txtWebDBServer.Text = .DBServer
                    txtWebDBDatabase.Text = .DBDatabase
                    txtWebDBUserID.Text = .DBUserID
                    txtWebDBPassword.Text = .DBPassword
                    txtWebSMTPServer.Text = .SMTPHost
                    txtWebSMTPUserID.Text = .SMTPUserName
                    txtWebSMTPPassword.Text = .SMTPPassword
                    cbWebSMTPAuthMethod.Text = .SMTPAuthMethod
                    ' SMTPSSL is stored as a number: 1 selects the SSL option, 2 selects the TLS
                    ' option, and any other value, such as 0, selects none. SaveData writes back
                    ' the same codes.
                    If .SMTPSSL = 1 Then
                        rbWebSMTPSSL.Checked = True
                    Else
                        If .SMTPSSL = 2 Then
                            rbWebSMTPTLS.Checked = True
                        Else
                            rbWebSMTPNone.Checked = True
                        End If
                    End If
                    txtWebSMTPPort.Text = .SMTPPort
                End With
            End If
        End If
        SetBrowseButtons()
        mbDirty = False 'Since we reset the data, we aren't dirty yet
    End Sub

    ''' <summary>
    ''' Writes the form back into the manager and the file, and returns True on success. A Site ID
    ''' of "New", the placeholder added by the new and delete buttons, is refused, and the function
    ''' ends with its default value of False.
    ''' </summary>
    Private Function SaveData() As Boolean

        If txtSiteID.Text = "New" Then
            MsgBox("You must give your site a Site ID other than 'New'.", MsgBoxStyle.Exclamation, Me.Text)
            Exit Function
        End If
        Dim loConfig As Config
        ' Global settings are copied before the site checks, so they remain changed in memory even
        ' when the uniqueness check then fails.
        With moConfigMgr
            .AutoCheck = cbAutoCheckUpdate.Checked
            .CheckTime = dteCheckTime.Value
            .AutoInstall = cbAutoInstall.Checked
            .NotifyEmail = txtEmailNotify.Text
            .NotifyFrom = txtNotifyFrom.Text
        End With
        ' When Sites is Nothing, the site block is skipped, SaveConfig is not called and the
        ' function still returns True.
        If Not IsNothing(moConfigMgr.Sites) Then
            'Make sure this is a unique ID
            If moConfigMgr.IDUnique(txtSiteID.Text, miCurrentSiteIndex) Then
                loConfig = moConfigMgr.GetSiteConfig(miCurrentSiteIndex)
                If Not IsNothing(loConfig) Then
                    With loConfig
                        .SiteID = lblWebSite.Text
                        .SiteID = txtSiteID.Text
                        .Name = txtSiteName.Text
                        .Path = txtWebPath.Text
                        .CMPPath = txtCMPPath.Text
                        .DBServer = txtWebDBServer.Text
                        .DBDatabase = txtWebDBDatabase.Text
                        .DBUserID = txtWebDBUserID.Text
                        .DBPassword = txtWebDBPassword.Text
                        .SMTPHost = txtWebSMTPServer.Text
                        .SMTPUserName = txtWebSMTPUserID.Text
                        .SMTPPassword = txtWebSMTPPassword.Text
                        .SMTPAuthMethod = cbWebSMTPAuthMethod.Text
                        .SMTPPort = txtWebSMTPPort.Text
                        If rbWebSMTPSSL.Checked = True Then
                            .SMTPSSL = 1
                        Else
                            If rbWebSMTPTLS.Checked = True Then
                                .SMTPSSL = 2
                            Else
                                .SMTPSSL = 0
                            End If
                        End If
                    End With
                End If
                ' The file is written even when GetSiteConfig returned Nothing; in that case only
                ' the global values have changed.
                If Not moConfigMgr.SaveConfig() Then
                    MsgBox("Unable to save the configuration file.", MsgBoxStyle.Exclamation, Me.Text)
                    Return False
                End If
            Else
                MsgBox("This Site ID has already been used.", MsgBoxStyle.Exclamation, Me.Text)
                Return False
            End If
        End If
        mbDirty = False 'Since we saved the data, we obviously aren't dirty anymore.
        Return True
    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If SaveData() Then
            MsgBox("Settings saved successfully.", MsgBoxStyle.Information, Me.Text)
        End If
    End Sub

    Private Sub cmdNewSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewSite.Click
        ' A cancelled prompt or a failed save leaves the current site in place.
        If CheckDirty() = False Then Exit Sub 'Check to see if we're cool to continue
        moConfigMgr.NewSite("New")
        ' The index moves to the last position, so the form shows the entry at the end of Sites.
        ' Its "New" ID must be changed before SaveData will accept it.
        miCurrentSiteIndex = moConfigMgr.Sites.Count - 1
        BindData()

    End Sub

    ''' <summary>
    ''' Returns whether the caller may discard the current edits. It returns True when nothing
    ''' changed or the user answers No, and False on Cancel. On Yes it returns the SaveData result,
    ''' so a duplicate or "New" ID keeps the user on the current site.
    ''' </summary>
    Private Function CheckDirty() As Boolean
        If mbDirty Then
            Select Case MsgBox("Do you want to save changes to: " & txtSiteID.Text & "?", MsgBoxStyle.YesNoCancel, Me.Text)
                Case MsgBoxResult.Yes
                    Return SaveData()
                Case MsgBoxResult.No
                    Return True
                Case MsgBoxResult.Cancel
                    Return False
            End Select
        End If
        Return True
    End Function

    Private Sub txtSiteID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSiteID.TextChanged
        ' Keeps the caption label in step with the ID as it is typed.
        lblWebSite.Text = txtSiteID.Text
        mbDirty = True
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        If CheckDirty() = False Then Exit Sub 'Check to see if we're cool to continue
        ' Reachable only while cmdNext is enabled, which SetBrowseButtons allows only below the
        ' last index.
        miCurrentSiteIndex += 1
        BindData()
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        If CheckDirty() = False Then Exit Sub 'Check to see if we're cool to continue
        ' Reachable only while cmdPrev is enabled, so the index never drops below 0 here.
        miCurrentSiteIndex -= 1
        BindData()
    End Sub

    Private Sub txtSiteName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSiteName.TextChanged
        mbDirty = True
    End Sub

    Private Sub txtWebPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWebPath.TextChanged
        mbDirty = True
    End Sub

    Private Sub cbAutoCheckUpdate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAutoCheckUpdate.CheckedChanged
        mbDirty = True
        dteCheckTime.Enabled = cbAutoCheckUpdate.Checked
    End Sub

    Private Sub dteCheckTime_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dteCheckTime.ValueChanged
        mbDirty = True
    End Sub

    Private Sub cbAutoInstall_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAutoInstall.CheckedChanged
        mbDirty = True
    End Sub

    Private Sub txtEmailNotify_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmailNotify.TextChanged
        mbDirty = True
    End Sub

    Private Sub txtNotifyFrom_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNotifyFrom.TextChanged
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Deletes and saves at once without calling CheckDirty, so unsaved edits to the deleted site
    ''' are dropped. The index steps back one and is clamped at 0: deleting index 2 of 3 shows index
    ''' 1, and deleting index 0 shows the new index 0. If the list becomes empty, a "New"
    ''' placeholder is added in memory only, because SaveConfig has already run.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        If MsgBox("Are you sure you want to delete this Site?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
            moConfigMgr.DeleteSite(miCurrentSiteIndex)
            moConfigMgr.SaveConfig()
            miCurrentSiteIndex -= 1
            If miCurrentSiteIndex < 0 Then miCurrentSiteIndex = 0
            If moConfigMgr.Sites.Count = 0 Then
                moConfigMgr.NewSite("New")
            End If
            BindData()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        'Check to see if we're cool to continue
        If CheckDirty() Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Tests the values typed into the form, not the saved ones. Only SqlException is handled, and
    ''' its message is shown.
    ''' </summary>
    Private Sub btnTestWebDb_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTestWebDb.Click
        Dim db As SqlConnection
        Dim ConnString As String
        db = New SqlConnection
        'no check on null since this is a required field anyway
        ConnString = Common.BuildConnString(txtWebDBServer.Text, txtWebDBDatabase.Text, txtWebDBUserID.Text, txtWebDBPassword.Text)
        Try
            db.ConnectionString = ConnString
            db.Open()
            MsgBox("Test Connection Successful")
        Catch sqlEx As SqlException
            MsgBox("The system was not able to connect" & vbNewLine & sqlEx.Message)
        Finally
            db = Nothing
        End Try
    End Sub

    Private Sub txtWebDBServer_TextChanged(sender As Object, e As EventArgs) Handles txtWebDBServer.TextChanged
        mbDirty = True
    End Sub

    Private Sub txtWebDBDatabase_TextChanged(sender As Object, e As EventArgs) Handles txtWebDBDatabase.TextChanged
        mbDirty = True
    End Sub

    Private Sub txtWebDBUserID_TextChanged(sender As Object, e As EventArgs) Handles txtWebDBUserID.TextChanged
        mbDirty = True
    End Sub

    Private Sub txtWebDBPassword_TextChanged(sender As Object, e As EventArgs) Handles txtWebDBPassword.TextChanged
        mbDirty = True
    End Sub

    Private Sub cmdReleases_Click(sender As Object, e As EventArgs) Handles cmdReleases.Click
        'Check to see if we're cool to continue
        If CheckDirty() Then
            ' The flag starts True so the loop runs once, and it is cleared before each showing.
            ' The dialog opens again only if mbReloadReleaseForm is set back to True while the
            ' dialog is open, for example through the frmOpener reference.
            mbReloadReleaseForm = True 'so we know if we need to try to load first
            Do While mbReloadReleaseForm = True
                mbReloadReleaseForm = False 'so if we just load we won't again , but if saved we will
                ' Each pass builds a new Releases form from the current site's config as it stands
                ' in memory, including values saved by the previous pass.
                Dim ts As New Releases(moConfigMgr.GetSiteConfig(miCurrentSiteIndex))
                ts.frmOpener = Me '**added for close to know to go back to previous screen
                ts.ShowDialog()
                ts = Nothing 'this is the minimize in memory option
            Loop
        End If
    End Sub


    ''' <summary>
    ''' Checks the SMTP connection and then the login with Chilkat MailMan, using the unsaved
    ''' control values. On failure, LastErrorText carries the library's explanation.
    ''' </summary>
    Private Sub cmdTestMail_Click(sender As Object, e As EventArgs) Handles cmdTestMail.Click
        Dim mySmtpCon As MailMan
        If txtWebSMTPServer.Text.Length = 0 Then
            MsgBox("An SMTP Server name is required")
        Else
            Dim myGlobal As New Chilkat.Global
            myGlobal.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
            mySmtpCon = New MailMan
            mySmtpCon.SmtpHost = txtWebSMTPServer.Text
            mySmtpCon.SmtpUsername = txtWebSMTPUserID.Text
            mySmtpCon.SmtpPassword = txtWebSMTPPassword.Text
            mySmtpCon.SmtpAuthMethod = cbWebSMTPAuthMethod.Text
            ' SSL and STARTTLS are exclusive here: the SSL option sets only SmtpSsl, and the TLS
            ' option sets only StartTLS. If no option is checked, both keep the MailMan defaults.
            If rbWebSMTPSSL.Checked Then
                mySmtpCon.SmtpSsl = 1
                mySmtpCon.StartTLS = 0
            ElseIf rbWebSMTPTLS.Checked Then
                mySmtpCon.SmtpSsl = 0
                mySmtpCon.StartTLS = 1
            ElseIf rbWebSMTPNone.Checked Then
                mySmtpCon.SmtpSsl = 0
                mySmtpCon.StartTLS = 0
            End If
            mySmtpCon.SmtpPort = txtWebSMTPPort.Text


            Try
                ' A login is attempted only after the connection check succeeds.
                If Not mySmtpCon.VerifySmtpConnection Then
                    MsgBox("Could Not Connect" & vbNewLine & mySmtpCon.LastErrorText)
                Else
                    If mySmtpCon.VerifySmtpLogin Then
                        MsgBox("Test Successful")
                    Else
                        MsgBox("Could Not Log In" + vbNewLine & mySmtpCon.LastErrorText)
                    End If
                End If
            Catch ex As Exception
                MsgBox("The system was not able to connect" & vbNewLine & ex.Message & vbNewLine & mySmtpCon.LastErrorText)
            Finally
                mySmtpCon = Nothing
            End Try
        End If
       
    End Sub


    Private Sub txtWebSMTPServer_TextChanged(sender As Object, e As EventArgs) Handles txtWebSMTPServer.TextChanged
        mbDirty = True
    End Sub

    Private Sub txtWebSMTPUserID_TextChanged(sender As Object, e As EventArgs) Handles txtWebSMTPUserID.TextChanged
        mbDirty = True
    End Sub

    Private Sub txtWebSMTPPassword_TextChanged(sender As Object, e As EventArgs) Handles txtWebSMTPPassword.TextChanged
        mbDirty = True
    End Sub

    Private Sub cbWebSMTPAuthMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbWebSMTPAuthMethod.SelectedIndexChanged
        mbDirty = True
    End Sub


    Private Sub cbDB_CheckedChanged(sender As Object, e As EventArgs)
        mbDirty = True
    End Sub

    Private Sub cbWeb_CheckedChanged(sender As Object, e As EventArgs)
        mbDirty = True
    End Sub

    Private Sub cbTM_CheckedChanged(sender As Object, e As EventArgs)
        mbDirty = True
    End Sub
    ''' <summary>
    ''' Shares the fbWebSite folder dialog with the web path button, so it starts from whatever
    ''' folder was last chosen in either place.
    ''' </summary>
    Private Sub cmdCMPBrowse_Click(sender As Object, e As EventArgs) Handles cmdCMPBrowse.Click
        If Me.fbWebSite.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtCMPPath.Text = Me.fbWebSite.SelectedPath
        End If
    End Sub

    Private Sub txtCMPPath_TextChanged(sender As Object, e As EventArgs) Handles txtCMPPath.TextChanged
        mbDirty = True
    End Sub


    ''' <summary>
    ''' Sends a real message with the same SMTP setup as cmdTestMail_Click, addressed to the notify
    ''' address, which also serves as the recipient's display name.
    ''' </summary>
    Private Sub btnTestEmail_Click(sender As Object, e As EventArgs) Handles btnTestEmail.Click
        Dim mySmtpCon As MailMan
        Dim myEmail As Email
        If txtEmailNotify.Text.Length = 0 Then
            MsgBox("Please enter an email to send the test to")
        Else
            If txtWebSMTPServer.Text.Length = 0 Then
                MsgBox("An SMTP Server name is required")
            Else
                Dim myGlobal As New Chilkat.Global
                myGlobal.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
                mySmtpCon = New MailMan
                mySmtpCon.SmtpHost = txtWebSMTPServer.Text
                mySmtpCon.SmtpUsername = txtWebSMTPUserID.Text
                mySmtpCon.SmtpPassword = txtWebSMTPPassword.Text
                mySmtpCon.SmtpAuthMethod = cbWebSMTPAuthMethod.Text
                If rbWebSMTPSSL.Checked Then
                    mySmtpCon.SmtpSsl = 1
                    mySmtpCon.StartTLS = 0
                ElseIf rbWebSMTPTLS.Checked Then
                    mySmtpCon.SmtpSsl = 0
                    mySmtpCon.StartTLS = 1
                ElseIf rbWebSMTPNone.Checked Then
                    mySmtpCon.SmtpSsl = 0
                    mySmtpCon.StartTLS = 0
                End If
                mySmtpCon.SmtpPort = txtWebSMTPPort.Text
                myEmail = New Email
                myEmail.AddTo(txtEmailNotify.Text, txtEmailNotify.Text)
                ' Uses the recipient as the sender when no From address is given.
                If txtNotifyFrom.Text.Length > 0 Then
                    myEmail.From = txtNotifyFrom.Text
                Else
                    myEmail.From = txtEmailNotify.Text
                End If

                myEmail.Subject = "Test Email"
                myEmail.Body = "Test Email from Evrebex Update Manager"

                ' SendEmail reports failure by returning False, with the details in LastErrorText.
                If Not mySmtpCon.SendEmail(myEmail) Then
                    MsgBox(mySmtpCon.LastErrorText)
                Else
                    MsgBox("Email Sent")
                End If

            End If
        End If

    End Sub
End Class
