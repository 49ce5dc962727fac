' The Setup dialog's handlers. Each site of TaskManagerConfig.xml is shown in turn; a control
' edits the Config property named after it without its prefix (txtSMTPServer: SMTPServer),
' apart from those in mhProperty and the SSL radio buttons.
Partial Public Class Setup

    ''' <summary>
    ''' Maps controls whose Config property is not their name minus its prefix. An empty value marks
    ''' a control with no Config property of its own, so ConfigProperty returns Nothing for it. The
    ''' LDAP password is instead read and written by hand in BindData and SaveData, and the test
    ''' credentials, system info box and service list never reach the Config.
    ''' </summary>
    Private Shared ReadOnly mhProperty As New Hashtable From {
        {"txtRegistration", "RegistrationKey"}, {"chkTMDBSettings", "DBEncrypt"}, {"chkWebDBSettings", "WebDBEncrypt"},
        {"txtLDAPPassword", ""}, {"txtLDAPTestUserID", ""}, {"txtLDAPTestPassword", ""}, {"txtSysInfo", ""}, {"cboService", ""}}

    ''' <summary>
    ''' Turns a control into the Config property it edits, or Nothing if it edits none. The map is
    ''' tried first; otherwise a leading prefix is stripped. The regex tries "cbo" before "cb", so
    ''' "cboLDAPVersion" gives "LDAPVersion" and "cbSMTPAuthMethod" gives "SMTPAuthMethod".
    ''' </summary>
    Private Function ConfigProperty(ByVal c As Control) As PropertyInfo
        Dim sName As String
        If mhProperty.ContainsKey(c.Name) Then
            sName = mhProperty(c.Name)
        Else
            sName = System.Text.RegularExpressions.Regex.Replace(c.Name, "^(txt|cbo|cb|chk|dte)", "")
            ' If no prefix matched, the name is unchanged, so buttons, labels and the rb radio
            ' buttons are never treated as settings.
            If sName = c.Name Then Return Nothing
        End If
        ' An empty map value excludes the control even though it has a prefix.
        If sName = "" Then Return Nothing
        ' GetProperty returns Nothing when Config has no public property of that exact name, so
        ' such a control is skipped by BindData, SaveData and Setup_Load alike.
        Return GetType(DORLEMEXSupport.Config).GetProperty(sName)
    End Function

    ''' <summary>
    ''' Walks the control tree depth-first, yielding each parent before its children, so controls
    ''' inside tab pages and group boxes are reached; the starting control itself is not yielded.
    ''' </summary>
    Private Iterator Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        For Each c As Control In parent.Controls
            Yield c
            For Each cc As Control In AllControls(c)
                Yield cc
            Next
        Next
    End Function

    ''' <summary>
    ''' The status bar keeps the last result after the message box is dismissed.
    ''' </summary>
    Private Sub ShowResult(ByVal sMessage As String)
        sbSettings.Text = "Status: " & sMessage
        MsgBox(sMessage, MsgBoxStyle.OkOnly, Me.Text)
    End Sub

    Private Sub Setup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set before anything is wired; if loading fails the form is hidden with the flag still
        ' set, so Setting_Changed never marks it dirty.
        mbFormLoading = True
        moConfigMgr = New DORLEMEXSupport.ConfigMgr(msApplicationRoot)
        If Not moConfigMgr.LoadConfig() Then
            MsgBox("Unable to load the configuation file.", MsgBoxStyle.Critical, Me.Text)
            Me.Hide()
            Exit Sub
        End If
        ' These enum names are what the logging buttons write to and remove from LogMessages.txt.
        cboService.Items.AddRange([Enum].GetNames(GetType(Support.Process.enService)))
        ' IndexOf gives -1 for an unknown site ID, and Math.Max turns that into 0, the first site.
        If Not IsNothing(sSiteID) Then miCurrentSiteIndex = Math.Max(Array.IndexOf(moConfigMgr.SiteNames, sSiteID), 0)
        For Each c As Control In AllControls(Me)
            ' Handlers go only on controls that map to a Config property, on the rb radio buttons
            ' and on txtLDAPPassword, whose map entry is empty but which SaveData still writes.
            If ConfigProperty(c) Is Nothing And Not c.Name.StartsWith("rb") And c.Name <> "txtLDAPPassword" Then Continue For
            ' TextChanged is wired for every such control; check boxes, radio buttons and date
            ' pickers also get the event that reports their real value change.
            AddHandler c.TextChanged, AddressOf Setting_Changed
            If TypeOf c Is CheckBox Then AddHandler CType(c, CheckBox).CheckedChanged, AddressOf Setting_Changed
            If TypeOf c Is RadioButton Then AddHandler CType(c, RadioButton).CheckedChanged, AddressOf Setting_Changed
            If TypeOf c Is DateTimePicker Then AddHandler CType(c, DateTimePicker).ValueChanged, AddressOf Setting_Changed
        Next
        ' Handlers are attached before the first bind; BindData's own loading flag keeps that fill
        ' from counting as an edit.
        BindData()
        bLoaded = True
    End Sub

    Private Sub Setting_Changed(ByVal sender As Object, ByVal e As EventArgs)
        ' Changes made by BindData while it fills the controls are ignored here.
        If mbFormLoading Then Exit Sub
        mbDirty = True
        ' The site label follows the Site ID as it is typed, as BindData sets it on load.
        If sender Is txtSiteID Then lblWebSite.Text = txtSiteID.Text
    End Sub

    Private Sub SetBrowseButtons()
        ' With 3 sites at index 2, Prev is enabled and Next is not, since 2 < 3 - 1 is false; the
        ' Next and Prev handlers rely on this to keep the index in range.
        Dim liSiteCount As Integer = moConfigMgr.SiteNames.Length
        cmdDelete.Enabled = liSiteCount > 0
        cmdPrev.Enabled = miCurrentSiteIndex > 0
        cmdNext.Enabled = miCurrentSiteIndex < liSiteCount - 1
    End Sub

    ''' <summary>
    ''' Fills every mapped control from the current site's Config by reflection, then the encrypted
    ''' password and the SSL radio groups. If the index has no site, the controls keep their
    ''' previous values.
    ''' </summary>
    Private Sub BindData()
        Dim loConfig As DORLEMEXSupport.Config = moConfigMgr.GetSiteConfig(miCurrentSiteIndex)
        ' Raised before the first control is written so that every change event fired by the fill
        ' is ignored.
        mbFormLoading = True
        If Not IsNothing(loConfig) Then
            For Each c As Control In AllControls(Me)
                Dim p As PropertyInfo = ConfigProperty(c)
                If p Is Nothing Then Continue For
                If TypeOf c Is CheckBox Then
                    ' The property value is assigned without conversion, so the property must hold
                    ' something convertible to Boolean (and to a date for pickers below).
                    CType(c, CheckBox).Checked = p.GetValue(loConfig, Nothing)
                ElseIf TypeOf c Is DateTimePicker Then
                    CType(c, DateTimePicker).Value = p.GetValue(loConfig, Nothing)
                Else
                    c.Text = CStr(p.GetValue(loConfig, Nothing))
                End If
            Next
            ' The password is stored encrypted; an empty one stays empty and is never passed to
            ' Decrypt.
            txtLDAPPassword.Text = If(loConfig.LDAPPassword = "", "", u.Decrypt(loConfig.LDAPPassword, True, False))
            ' SSL is kept as 1 for SSL and 2 for TLS; any other value shows as None.
            rbSMTPSSL.Checked = loConfig.SMTPSSL = 1
            rbSMTPTLS.Checked = loConfig.SMTPSSL = 2
            rbSMTPNone.Checked = loConfig.SMTPSSL <> 1 And loConfig.SMTPSSL <> 2
            rbWebSMTPSSL.Checked = loConfig.WebSMTPSSL = 1
            rbWebSMTPTLS.Checked = loConfig.WebSMTPSSL = 2
            rbWebSMTPNone.Checked = loConfig.WebSMTPSSL <> 1 And loConfig.WebSMTPSSL <> 2
            ' The label is set here directly because Setting_Changed is muted during the fill.
            lblWebSite.Text = loConfig.SiteID
        End If
        ' Runs even when no site was found, so the buttons always match the current index and site
        ' count.
        SetBrowseButtons()
        ' The flag is cleared before mbDirty is reset, so the form starts clean and the next real
        ' edit marks it dirty.
        mbFormLoading = False
        mbDirty = False
    End Sub

    Private Function SaveData() As Boolean
        ' "New" is the placeholder name given by cmdNewSite and when the last site is deleted; a
        ' site cannot be saved until it is renamed.
        If txtSiteID.Text = "New" Then
            MsgBox("You must give your site a Site ID other than 'New'.", MsgBoxStyle.Exclamation, Me.Text)
            Return False
        End If
        ' Uniqueness is decided by moConfigMgr.IDUnique, which is given both the typed ID and the
        ' current site index.
        If Not moConfigMgr.IDUnique(txtSiteID.Text, miCurrentSiteIndex) Then
            MsgBox("This Site ID has already been used.", MsgBoxStyle.Exclamation, Me.Text)
            Return False
        End If
        Dim loConfig As DORLEMEXSupport.Config = moConfigMgr.GetSiteConfig(miCurrentSiteIndex)
        If Not IsNothing(loConfig) Then
            ' Mirrors BindData's loop: check boxes and date pickers are written back with their
            ' typed values.
            For Each c As Control In AllControls(Me)
                Dim p As PropertyInfo = ConfigProperty(c)
                If p Is Nothing Then Continue For
                If TypeOf c Is CheckBox Then
                    p.SetValue(loConfig, CType(c, CheckBox).Checked, Nothing)
                ElseIf TypeOf c Is DateTimePicker Then
                    p.SetValue(loConfig, CType(c, DateTimePicker).Value, Nothing)
                ElseIf p.PropertyType Is GetType(String) Then
                    p.SetValue(loConfig, c.Text, Nothing)
                End If
            Next
            ' Encrypted with the same flags BindData decrypts with; an empty box stores an empty
            ' string.
            loConfig.LDAPPassword = If(txtLDAPPassword.Text = "", "", u.Encrypt(txtLDAPPassword.Text, True, False))
            ' Same encoding BindData reads: SSL checked gives 1, TLS gives 2, None gives 0.
            loConfig.SMTPSSL = If(rbSMTPSSL.Checked, 1, If(rbSMTPTLS.Checked, 2, 0))
            loConfig.WebSMTPSSL = If(rbWebSMTPSSL.Checked, 1, If(rbWebSMTPTLS.Checked, 2, 0))
        End If
        ' On failure mbDirty stays set, so CheckDirty will still offer to save before leaving the
        ' site.
        If Not moConfigMgr.SaveConfig() Then
            MsgBox("Unable to save the configuration file.", MsgBoxStyle.Exclamation, Me.Text)
            Return False
        End If
        mbDirty = False
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the caller may leave the current site: nothing changed, the user chose No
    ''' (edits are dropped at the next BindData), or the user chose Yes and SaveData succeeded.
    ''' Cancel or a failed save returns False and the caller stays put.
    ''' </summary>
    Private Function CheckDirty() As Boolean
        If mbDirty Then
            Select Case MsgBox("Do you want to save changes to: " & txtSiteID.Text & "?", MsgBoxStyle.YesNoCancel, Me.Text)
                Case MsgBoxResult.Yes
                    Return SaveData()
                Case MsgBoxResult.No
                    Return True
                Case Else
                    Return False
            End Select
        End If
        Return True
    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If SaveData() Then ShowResult("Settings saved successfully.")
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The form closes only when CheckDirty lets it, so Cancel on the prompt keeps it open.
        If CheckDirty() Then Me.Close()
    End Sub

    Private Sub cmdNewSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewSite.Click
        If Not CheckDirty() Then Exit Sub
        ' The new placeholder site is shown at the last index; it reaches the file only through
        ' SaveData, which first makes the user rename it.
        moConfigMgr.NewSite("New")
        miCurrentSiteIndex = moConfigMgr.SiteNames.Length - 1
        BindData()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        If Not CheckDirty() Then Exit Sub
        ' Cannot pass the last site, since SetBrowseButtons disables Next there.
        miCurrentSiteIndex += 1
        BindData()
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        If Not CheckDirty() Then Exit Sub
        miCurrentSiteIndex -= 1
        BindData()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        ' No CheckDirty here: the shown site is removed and the file saved at once, dropping any
        ' unsaved edits.
        If MsgBox("Are you sure you want to delete this Site?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
            moConfigMgr.DeleteSite(miCurrentSiteIndex)
            moConfigMgr.SaveConfig()
            ' Moves to the previous site, clamped at 0; deleting index 0 of three sites shows the
            ' former second site at index 0.
            miCurrentSiteIndex = Math.Max(miCurrentSiteIndex - 1, 0)
            ' If no site is left, a placeholder "New" site is added so BindData always has a
            ' Config to show.
            If moConfigMgr.SiteNames.Length = 0 Then moConfigMgr.NewSite("New")
            BindData()
        End If
    End Sub

#Region "Browse and copy"

    Private Sub BrowseInto(ByVal txt As TextBox)
        ' The box changes only on OK; its TextChanged handler then marks the form dirty.
        If Me.fbWebSite.ShowDialog = Windows.Forms.DialogResult.OK Then txt.Text = Me.fbWebSite.SelectedPath
    End Sub

    Private Sub cmdWebBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWebBrowse.Click
        BrowseInto(txtWebPath)
    End Sub

    Private Sub cmbFileBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFileBrowse.Click
        BrowseInto(txtFilePath)
    End Sub

    Private Sub cmdDAPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDAPath.Click
        BrowseInto(txtDAPath)
    End Sub

    Private Sub fbSMTPPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fbSMTPPath.Click
        BrowseInto(txtSMTPPath)
    End Sub

    ' The Task Manager database settings are copied to the web site's.
    Private Sub cmdCopySettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopySettings.Click
        ' Each assignment raises the target's change event, so the copy marks the form dirty and
        ' is saved with the next Save.
        txtWebDBServer.Text = txtDBServer.Text
        txtWebDBDatabase.Text = txtDBDatabase.Text
        txtWebDBUserID.Text = txtDBUserID.Text
        txtWebDBPassword.Text = txtDBPassword.Text
        chkWebDBSettings.Checked = chkTMDBSettings.Checked
    End Sub

    ' The Task Manager mail settings are copied to the web site's.
    Private Sub cmdCopyMailSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopyMailSettings.Click
        txtWebSMTPServer.Text = txtSMTPServer.Text
        txtWebSMTPUserID.Text = txtSMTPUserID.Text
        txtWebSMTPPassword.Text = txtSMTPPassword.Text
        cbWebSMTPAuthMethod.Text = cbSMTPAuthMethod.Text
        txtWebSMTPPort.Text = txtSMTPPort.Text
        ' Exactly one source button is checked, so once all three assignments run, the web group
        ' shows that same choice.
        rbWebSMTPSSL.Checked = rbSMTPSSL.Checked
        rbWebSMTPTLS.Checked = rbSMTPTLS.Checked
        rbWebSMTPNone.Checked = rbSMTPNone.Checked
    End Sub

#End Region

#Region "Tests"

    ''' <summary>
    ''' Tests the values typed on the form, not the saved ones, building the connection string the
    ''' same way the web.config ConnectionString is built. Any failure, including a bad connection
    ''' string, is reported with its message; Using closes the connection either way.
    ''' </summary>
    Private Sub TestDB(ByVal Server As String, ByVal Database As String, ByVal UserID As String, ByVal Password As String, ByVal Encrypt As Boolean)
        Using db As New SqlConnection(DORLEMEXSupport.Config.BuildConnString(Server, Database, UserID, Password, Encrypt))
            Try
                db.Open()
                ShowResult("Test Connection Successful")
            Catch ex As Exception
                ShowResult("The system was not able to connect" & vbNewLine & ex.Message)
            End Try
        End Using
    End Sub

    Private Sub btnTestConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnect.Click
        TestDB(txtDBServer.Text, txtDBDatabase.Text, txtDBUserID.Text, txtDBPassword.Text, chkTMDBSettings.Checked)
    End Sub

    Private Sub btnTestWebDb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestWebDb.Click
        TestDB(txtWebDBServer.Text, txtWebDBDatabase.Text, txtWebDBUserID.Text, txtWebDBPassword.Text, chkWebDBSettings.Checked)
    End Sub

    ''' <summary>
    ''' Val reads the leading digits of the port: "587" gives 587 and "587x" also gives 587, while
    ''' empty or non-numeric text gives 0. With None selected, both SSL and StartTLS are False.
    ''' </summary>
    Private Function NewMailMan(ByVal Server As String, ByVal UserID As String, ByVal Password As String, ByVal AuthMethod As String, ByVal Port As String, ByVal SSL As Boolean, ByVal TLS As Boolean) As Chilkat.MailMan
        Dim mm As New Chilkat.MailMan
        mm.SmtpHost = Server
        mm.SmtpUsername = UserID
        mm.SmtpPassword = Password
        mm.SmtpAuthMethod = AuthMethod
        mm.SmtpSsl = SSL
        mm.StartTLS = TLS
        mm.SmtpPort = Val(Port)
        Return mm
    End Function

    Private Sub TestMail(ByVal mm As Chilkat.MailMan)
        ' An empty host is reported without any network call.
        If mm.SmtpHost.Length = 0 Then
            ShowResult("An SMTP Server name is required")
        ElseIf Not mm.VerifySmtpConnection Then
            ShowResult("Could Not Connect" & vbNewLine & mm.LastErrorText)
        ElseIf mm.SmtpUsername <> "" AndAlso Not mm.VerifySmtpLogin Then
            ShowResult("Could Not Log In" & vbNewLine & mm.LastErrorText)
        Else
            ShowResult("Test Successful")
        End If
    End Sub

    Private Sub cmdTestMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestMail.Click
        TestMail(NewMailMan(txtSMTPServer.Text, txtSMTPUserID.Text, txtSMTPPassword.Text, cbSMTPAuthMethod.Text, txtSMTPPort.Text, rbSMTPSSL.Checked, rbSMTPTLS.Checked))
    End Sub

    Private Sub btnTestWebMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestWebMail.Click
        TestMail(NewMailMan(txtWebSMTPServer.Text, txtWebSMTPUserID.Text, txtWebSMTPPassword.Text, cbWebSMTPAuthMethod.Text, txtWebSMTPPort.Text, rbWebSMTPSSL.Checked, rbWebSMTPTLS.Checked))
    End Sub

    ' Send Test: a message through the Task Manager's mail settings to the test address.
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Without a recipient nothing is built or sent.
        If txtEmailTestTo.Text.Length = 0 Then
            ShowResult("Please enter an email to send the test to")
            Exit Sub
        End If
        Dim mm As Chilkat.MailMan = NewMailMan(txtSMTPServer.Text, txtSMTPUserID.Text, txtSMTPPassword.Text, cbSMTPAuthMethod.Text, txtSMTPPort.Text, rbSMTPSSL.Checked, rbSMTPTLS.Checked)
        Dim myEmail As New Chilkat.Email
        myEmail.AddTo(txtEmailTestTo.Text, txtEmailTestTo.Text)
        ' If no sender address is given, the message is sent from the recipient's own address.
        myEmail.From = If(txtTestFromAddress.Text.Length > 0, txtTestFromAddress.Text, txtEmailTestTo.Text)
        myEmail.Subject = "Test Email"
        myEmail.Body = "Test Email from Evrebex Task Manager"
        If mm.SendEmail(myEmail) Then
            ShowResult("Email Sent")
        Else
            ShowResult(mm.LastErrorText)
        End If
    End Sub

    Private Sub cmdTestLDAP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestLDAP.Click
        ' The admin password is passed in the encrypted form SaveData stores, not as typed; an
        ' empty box passes an empty string.
        Dim sAdminPassword As String = If(txtLDAPPassword.Text = "", "", u.Encrypt(txtLDAPPassword.Text, True, False))
        ' The scope list runs Whole Subtree, Single Level, Base Object: scopes 2, 1, 0.
        Dim iScope As Short = 2 - Math.Max(cboLDAPSearchScope.SelectedIndex, 0)
        ' An empty, non-numeric or zero version means 3; "2" gives 2.
        Dim iVersion As Integer = If(Val(cboLDAPVersion.Text) > 0, Val(cboLDAPVersion.Text), 3)
        Dim sResult As String
        ' SSL picks the LDAPS class, which also takes the SSL mode; both report the Authenticate
        ' result followed by their error text.
        If chkLDAPUseSSL.Checked Then
            Dim l As New Global.TelreRix.LDAPS(txtLDAPServer.Text, txtLDAPRootDN.Text, Val(txtLDAPTimeout.Text), Val(txtLDAPServerPort.Text), txtLDAPUserID.Text, sAdminPassword, chkLDAPAD.Checked, txtLDAPSearchAttr.Text, cboLDAPSSLMode.Text, iVersion, iScope)
            sResult = l.Authenticate(txtLDAPTestUserID.Text, txtLDAPTestPassword.Text).ToString & vbNewLine & l.ErrorString
        Else
            Dim l As New Global.TelreRix.LDAP(txtLDAPServer.Text, txtLDAPRootDN.Text, Val(txtLDAPTimeout.Text), Val(txtLDAPServerPort.Text), txtLDAPUserID.Text, sAdminPassword, chkLDAPAD.Checked, txtLDAPSearchAttr.Text, iVersion, iScope)
            sResult = l.Authenticate(txtLDAPTestUserID.Text, txtLDAPTestPassword.Text).ToString & vbNewLine & l.ErrorString
        End If
        ShowResult(sResult)
    End Sub

#End Region

#Region "Registration"

    ' Test Key: the licence server confirms the keys or not.
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim oActivation As New Activation
        ' The keys come from the text boxes, so unsaved key edits are tested; everything else
        ' comes from the site's Config object, which only SaveData writes in this dialog.
        Dim r As Activation.eTrakWebResult = oActivation.TestKey(moConfigMgr.GetSiteConfig(miCurrentSiteIndex), txtRegistration.Text, txtUserRegCode.Text)
        ShowResult(r.ToString & vbNewLine & oActivation.Message)
    End Sub

    ' Get Registration: the keys come from the licence server only.
    Private Sub cmdUpdateRegistration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdateRegistration.Click
        Dim oActivation As New Activation
        Dim sKey As String = ""
        Dim sUserKey As String = ""
        ' The boxes change only on Registered; that change marks the form dirty, which is why the
        ' user must still save.
        If oActivation.GetRegistration(moConfigMgr.GetSiteConfig(miCurrentSiteIndex), sKey, sUserKey) = Activation.eTrakWebResult.Registered Then
            txtRegistration.Text = sKey
            txtUserRegCode.Text = sUserKey
            ShowResult("Registration received; save the settings to keep it.")
        Else
            ShowResult(oActivation.Message)
        End If
    End Sub

    ' The web site reads these appSettings from the web.config in its folder.
    Private Sub btnApplyToWebsite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApplyToWebsite.Click
        Dim sFile As String = Path.Combine(txtWebPath.Text, "web.config")
        ' Nothing is created: the web site's folder must already hold a web.config.
        If Not File.Exists(sFile) Then
            ShowResult("No web.config found in " & txtWebPath.Text)
            Exit Sub
        End If
        ' Kept in this order so any missing keys are appended in it. SMTPSSL uses the same 1/2/0
        ' encoding as the Config, and the connection string is built as in TestDB.
        Dim h As New Specialized.OrderedDictionary From {
            {"PublicSiteAddress", txtWebPublicSiteAddress.Text}, {"CommonFilePath", txtFilePath.Text},
            {"SystemTimeZoneIndex", cbWebTimeZoneIndex.Text}, {"SMTPPath", txtSMTPPath.Text},
            {"ConnectionString", DORLEMEXSupport.Config.BuildConnString(txtWebDBServer.Text, txtWebDBDatabase.Text, txtWebDBUserID.Text, txtWebDBPassword.Text, chkWebDBSettings.Checked)},
            {"SMTPServer", txtWebSMTPServer.Text}, {"SMTPPort", txtWebSMTPPort.Text}, {"SMTPUserID", txtWebSMTPUserID.Text},
            {"SMTPPassword", txtWebSMTPPassword.Text}, {"SMTPAuthMethod", cbWebSMTPAuthMethod.Text},
            {"SMTPSSL", If(rbWebSMTPSSL.Checked, "1", If(rbWebSMTPTLS.Checked, "2", "0"))}, {"NonSSOPrefix", txtNonSSOPrefix.Text},
            {"RegistrationKey", txtRegistration.Text}, {"UserLevels", txtUserRegCode.Text}, {"LDAPServer", txtLDAPServer.Text}}
        Try
            Dim doc As New XmlDocument
            doc.Load(sFile)
            Dim xSettings As XmlElement = doc.SelectSingleNode("/configuration/appSettings")
            ' A missing appSettings section is added under the root element.
            If xSettings Is Nothing Then xSettings = doc.DocumentElement.AppendChild(doc.CreateElement("appSettings"))
            For Each k As String In h.Keys
                ' The keys are fixed names without quotes, so the XPath stays valid; an existing
                ' entry is updated in place and other keys are left alone.
                Dim x As XmlElement = xSettings.SelectSingleNode("add[@key='" & k & "']")
                If x Is Nothing Then
                    x = xSettings.AppendChild(doc.CreateElement("add"))
                    x.SetAttribute("key", k)
                End If
                x.SetAttribute("value", h(k))
            Next
            ' The file is saved only after every key is set; an error anywhere before this leaves
            ' it unchanged.
            doc.Save(sFile)
            ShowResult("The settings were applied to " & sFile)
        Catch ex As Exception
            ShowResult("Unable to update " & sFile & vbNewLine & ex.Message)
        End Try
    End Sub

#End Region

#Region "Logging and system info"

    ' LogMessages.txt beside the services switches their logging on; it lists the services
    ' whose messages are logged (an empty file: all of them).
    Private ReadOnly Property LoggingFile As String
        Get
            Return Path.Combine(msApplicationRoot, "LogMessages.txt")
        End Get
    End Property

    Private Function LoggedServices() As List(Of String)
        ' A missing file also gives an empty list, as an empty file does, so callers check
        ' File.Exists to tell "off" from "all services".
        If Not File.Exists(LoggingFile) Then Return New List(Of String)
        ' Blank lines are skipped; the kept lines are not trimmed.
        Return File.ReadAllLines(LoggingFile).Where(Function(s) s.Trim <> "").ToList
    End Function

    Private Sub btnActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActivate.Click
        If cboService.Text = "" Then
            ShowResult("Please select a service")
            Exit Sub
        End If
        Dim l As List(Of String) = LoggedServices()
        ' A service already listed is not added twice.
        If Not l.Contains(cboService.Text) Then l.Add(cboService.Text)
        File.WriteAllLines(LoggingFile, l)
        ShowResult("Logging activated for " & cboService.Text)
    End Sub

    Private Sub btnDeactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeactivate.Click
        Dim l As List(Of String) = LoggedServices()
        l.Remove(cboService.Text)
        ' An empty file would mean every service, so the file is deleted instead. If the file was
        ' empty (all services), deactivating any one leaves an empty list and switches logging off
        ' entirely.
        If l.Count = 0 Then
            File.Delete(LoggingFile)
        Else
            File.WriteAllLines(LoggingFile, l)
        End If
        ShowResult("Logging deactivated for " & cboService.Text)
    End Sub

    Private Sub btnCurrentLogging_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCurrentLogging.Click
        ' Existence is tested before emptiness because a missing file and an empty one both give
        ' an empty list.
        If Not File.Exists(LoggingFile) Then
            ShowResult("Logging is not active")
        ElseIf LoggedServices.Count = 0 Then
            ShowResult("Logging is active for all services")
        Else
            ShowResult("Logging is active for: " & String.Join(", ", LoggedServices))
        End If
    End Sub

    Private Sub btnSysInfoGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSysInfoGet.Click
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("Machine: " & Environment.MachineName)
        sb.AppendLine("OS: " & Environment.OSVersion.ToString & If(Environment.Is64BitOperatingSystem, " (64-bit)", ""))
        sb.AppendLine(".NET Framework: " & Environment.Version.ToString)
        sb.AppendLine("Processors: " & Environment.ProcessorCount)
        sb.AppendLine("Culture: " & Globalization.CultureInfo.CurrentCulture.Name & ", time zone: " & TimeZoneInfo.Local.Id)
        sb.AppendLine("Task Manager folder: " & msApplicationRoot)
        sb.AppendLine("Program version: " & Assembly.GetExecutingAssembly.GetName.Version.ToString)
        ' The config file name is reported even before the first save, with a note when it does
        ' not exist yet.
        sb.AppendLine("Config file: " & moConfigMgr.FileName & If(File.Exists(moConfigMgr.FileName), "", " (not saved yet)"))
        sb.AppendLine("Sites: " & String.Join(", ", moConfigMgr.SiteNames))
        sb.AppendLine("Logging: " & If(File.Exists(LoggingFile), "active", "off"))
        txtSysInfo.Text = sb.ToString
    End Sub

    Private Sub btnSysInfoCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSysInfoCopy.Click
        ' PerformClick runs the Get handler immediately, so the copied text is never empty.
        If txtSysInfo.Text = "" Then btnSysInfoGet.PerformClick()
        Clipboard.SetText(txtSysInfo.Text)
    End Sub

    ' The System Info tab fills itself when it is first opened.
    Private Sub tcFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tcFiles.Click
        ' Fills only while the box is empty, so later visits keep the text already gathered.
        If tcFiles.SelectedTab Is tpSysInfo AndAlso txtSysInfo.Text = "" Then btnSysInfoGet.PerformClick()
    End Sub

#End Region

End Class
