''' <summary>
''' Form1 is a test form where each button exercises one support component and reports the result by
''' message box, status label, debug output or a log file. On load, the service list is filled from
''' the names of the enService enum, and the checkbox caption is saved. The two job buttons turn the
''' selected name back into an enum value, call LoadConfig, and start a job only when it returns
''' True. chkUsageOnly is shared between those two buttons. The service selection handler hides,
''' shows, re-labels and unchecks it, and relies on the caption captured at load. Other buttons scan
''' task predecessors into a log file, move company folders into a backup folder, and test card,
''' token and HTTP connections.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Keeps the designer caption of chkUsageOnly, because the DailyTasks selection overwrites that
    ''' caption and ScheduleUpdate must restore it.
    ''' </summary>
    Private m_sUsageOnlyCaption As String

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The combo items are the exact enum names, so Enum.Parse in the run handlers always finds
        ' a matching member.
        Dim al As String() = System.Enum.GetNames(GetType(DORLEMEXSupport.Support.Process.enService))
        For i As Integer = 0 To al.Length - 1
            Me.cboService.Items.Add(al(i))
        Next
        ' Captured before any selection change can replace the checkbox caption.
        m_sUsageOnlyCaption = chkUsageOnly.Text

    End Sub

    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        Dim o As New DORLEMEXSupport.Support.ServiceHelper
        Dim oEnum As Type = GetType(DORLEMEXSupport.Support.Process.enService)
        Dim _service As DORLEMEXSupport.Support.Process.enService

        ' SelectedItem is Nothing until the user picks an entry, which the next check turns into a
        ' message.
        Dim selService As String = DirectCast(cboService.SelectedItem, String)

        If selService Is Nothing Then
            MsgBox("Must choose a service to run")
            Exit Sub
        Else
            _service = System.Enum.Parse(oEnum, selService)
        End If

        With o
            ' When LoadConfig returns False, no job runs and no message is shown.
            If .LoadConfig = True Then
                ' For services other than ScheduleUpdate and DailyTasks, the checkbox is hidden
                ' and unchecked, so False is passed.
                .JobInit(_service, 0, chkUsageOnly.Checked)
                MsgBox("Done")
            End If
        End With
    End Sub

    Private Sub cboService_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboService.SelectedValueChanged
        ' Each branch resets Checked, so a tick made for one service never carries over to the
        ' next selection.
        If cboService.Text = "ScheduleUpdate" Then
            chkUsageOnly.Visible = True
            chkUsageOnly.Text = m_sUsageOnlyCaption
            chkUsageOnly.Checked = False
        ElseIf cboService.Text = "DailyTasks" Then
            chkUsageOnly.Visible = True
            chkUsageOnly.Checked = False
            chkUsageOnly.Text = "Run Dot Net Framework Version Only"
        Else
            chkUsageOnly.Visible = False
            chkUsageOnly.Checked = False

        End If
    End Sub

    Private Sub Label2_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub cmdCCTest_Click(sender As System.Object, e As System.EventArgs) Handles cmdCCTest.Click
        Dim oCC As New DORLEMEXSupport.Support.CreditCard
        ' The values are the raw textbox contents, so a blank field is passed as an empty string.
        Dim args As New Hashtable

        args("FIID") = txtFIID.Text
        args("FIOrg") = txtFIOrg.Text
        args("FIUrl") = txtFiURL.Text
        args("CreditCardNumber") = txtCCNumber.Text
        args("CreditCardLogin") = txtUserID.Text
        args("CreditCardPassword") = txtPassword.Text

        Dim response As String = oCC.TestConnection(args)

        MsgBox(response)

    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' All connection, card and date-range properties are set before GetStatement, which fills
        ' Transactions.
        Dim amex As New nsoftware.InEBank.Ccstatement

        amex.RuntimeLicense = "<runtime-license>"
        amex.OFXAppId = "QWIN"
        amex.OFXAppVersion = "1800"


        amex.FIUrl = "https://online.americanexpress.com/myca/ofxdl/desktop/desktopDownload.do?request_type=nl_ofxdownload"
        amex.FIId = "3101"
        amex.FIOrganization = "AMEX"
        amex.CardNumber = "<card-number>"
        amex.OFXUser = "jsample"
        amex.OFXPassword = "<password>"
        amex.StartDate = "2/27/2013"
        amex.EndDate = "2/28/2013"
        amex.GetStatement()

        Dim i As Integer = 0

        ' Uses a zero-based index up to Count - 1, so an empty statement skips the loop.
        For i = 0 To amex.Transactions.Count - 1
            If amex.Transactions(i).Amount = -25 Then
                Debug.Write("here")
            End If

        Next

        ' Walks the same Transactions collection again, this time with For Each.
        For Each trx As nsoftware.InEBank.TransactionDetail In amex.Transactions
            Debug.Write("here")
        Next


    End Sub
    Private Sub ResetPW()
        Dim ac As New nsoftware.InEBank.Account
        ac.RuntimeLicense = "<runtime-license>"
        ac.FIId = "5601"
        ac.FIOrganization = "Comerica"
        ac.OFXVersion = "102"
        ac.FIUrl = "https://www.oasis.cfree.com/5601.ofxgp"
        ac.OFXAppId = "QWIN"
        ac.OFXAppVersion = "2100"
        ac.OFXUser = ""
        ac.OFXPassword = ""
        ' Config given a name=value string sets that setting, and given only the name it returns
        ' the current value, which replaces x and goes to debug output.
        Dim x As String = ac.Config("NewPassword=<new-password>")
        x = ac.Config("NewPassword")
        Debug.WriteLine(x)

        ' A failure in GetInfo is caught, and only its message is written to debug output.
        Try
            ac.GetInfo()
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim m_oUtil As New DORLEMEXSupport.Support.Utilities

        ' The ordering by company, then project, then task lets the loop below detect group
        ' changes by comparing with the previous key. For example, rows (1,10), (1,10), (1,11),
        ' (2,20) log Company 1, Project 10, Project 11, Company 2, Project 20.
        Dim Sql As String = "select p.CompanyKey, t.ProjectKey, pred.*  " & _
                "from tTaskPredecessor pred (nolock) " & _
                "inner join tTask t (nolock) on pred.TaskKey = t.TaskKey " & _
                "inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey " & _
                "where p.Active = 1 " & _
                "order by p.CompanyKey, t.ProjectKey, pred.TaskKey"

        Dim connection As String = "Trusted_Connection=false;server=dbserver.example;database=app14;User ID=sa;password=<password>"
        Dim oDAL As New DORLEMEXSupport.Support.DAL(connection)
        oDAL.RemoveParameters()


        Dim dv As DataView = oDAL.ExecuteDataView(CommandType.Text, Sql)

        ' The check values start at 0, so a first key of 0 produces no header line.
        Dim lCompanyKey As Long = 0
        Dim lProjectKey As Long = 0
        Dim lCheckCompany As Long = 0
        Dim lCheckProject As Long = 0


        Dim lCount As Integer = 0

        ' One ScheduleMgr is built before the loop and reused for every predecessor row.
        Dim oSchedMgr As New DORLEMEXSupport.Support.ScheduleMgr(connection, New DORLEMEXSupport.Config)

        For Each Row As DataRowView In dv
            lCount += 1

            lCompanyKey = m_oUtil.OverrideNull(Row("CompanyKey"), 0)
            If lCompanyKey <> lCheckCompany Then
                lCheckCompany = lCompanyKey
                LogMessage("-------------------------------------------")
                LogMessage("New Company: " & lCompanyKey.ToString)
            End If

            lProjectKey = m_oUtil.OverrideNull(Row("ProjectKey"), 0)
            If lProjectKey <> lCheckProject Then
                lCheckProject = lProjectKey
                LogMessage("New Project: " & lProjectKey.ToString)
            End If

            LogMessage("Checking Task " & lCount.ToString & " of " & dv.Count.ToString)
            ' A True result is logged with the project, task and predecessor keys between star
            ' lines, and the scan continues with the next row.
            Dim bInvalid As Boolean = oSchedMgr.CheckCircularPredecessor(lProjectKey, m_oUtil.OverrideNull(Row("TaskKey"), 0), m_oUtil.OverrideNull(Row("PredecessorKey"), 0))

            If bInvalid = True Then
                LogMessage("*************************************************")
                LogMessage("CIRCULAR PREDECESSOR: ProjectKey=" & lProjectKey.ToString & ". TaskKey=" & m_oUtil.OverrideNull(Row("TaskKey"), 0).ToString & ". PredecessorKey=" & m_oUtil.OverrideNull(Row("PredecessorKey"), 0).ToString)
                LogMessage("*************************************************")

            End If

        Next
        MsgBox("Circular check complete")

    End Sub

    ''' <summary>
    ''' Opens the log in append mode on every call, so entries from each run build up in
    ''' TestHarnessLog.txt under the application base directory. Any exception is swallowed, so
    ''' logging never stops the caller.
    ''' </summary>
    Sub LogMessage(ByVal sMessage As String, Optional ByVal ForceWrite As Boolean = False)
        Try

            Dim m_SW As New IO.StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "TestHarnessLog.txt", True)

            m_SW.WriteLine(sMessage)
            m_SW.Close()
            m_SW = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnSend_Click(sender As System.Object, e As System.EventArgs) Handles btnSend.Click
        Dim util As New DORLEMEXSupport.Support.Utilities

        ' The URL, body and verb come from the form, and the returned string replaces the response
        ' box text.
        txtboxResponse.Text = util.httpPostXML(Me.txtUrl.Text, Me.txtboxBody.Text, 180000, Me.cbVerb.Text, "application/json", Nothing)
    End Sub

    Private Sub btnRemoveFiles_Click(sender As System.Object, e As System.EventArgs) Handles btnRemoveFiles.Click
        ' Application.DoEvents in the loops lets clicks through, so the button is disabled for the
        ' run and re-enabled in Finally, even after an error.
        Me.btnRemoveFiles.Enabled = False
        Try

        Dim dal As New DORLEMEXSupport.Support.DAL(Me.txtConnection.Text)
        Dim dt As DataTable = dal.ExecuteDataTable(CommandType.Text, "Select CompanyKey from tCompany Where OwnerCompanyKey is null and Locked = 1")

        ' Strips spaces and wraps the list in commas, so IndexOf matches whole keys only. For
        ' example, "12, 345" becomes ",12,345,", so key 34 (",34,") is not found and gets moved,
        ' while 345 is kept.
        Dim sCompanysTokeep = "," & Me.txtToExclude.Text.Replace(" ", "") & ","
        Dim util As New DORLEMEXSupport.Support.Utilities
        Dim iCount As Long = 1
        ' And does not short-circuit, so both FolderExists calls always run.
        If util.FolderExists(Me.txtBackupPath.Text, True) And util.FolderExists(Me.txtFilePath.Text) Then
            For Each dr As DataRow In dt.Rows
                Dim lLocalCompanyKey As Long = dr("CompanyKey")
                Me.lblStatus.Text = "Moving Directory " & iCount & " of " & dt.Rows.Count & " ( " & lLocalCompanyKey.ToString & " )"
                Application.DoEvents()
                iCount += 1

                ' Only companies missing from the exclusion list are moved.
                If sCompanysTokeep.IndexOf("," & lLocalCompanyKey.ToString & ",") = -1 Then


                    Dim di As New System.IO.DirectoryInfo(util.EndsWith(txtFilePath.Text, "\") & lLocalCompanyKey.ToString)

                    If di.Exists = True Then
                        ' If the target directory already exists or the move fails, the exception
                        ' jumps to the outer Catch, which shows its message and skips any
                        ' remaining moves.
                        di.MoveTo(util.EndsWith(Me.txtBackupPath.Text, "\") & lLocalCompanyKey.ToString)
                    End If

                End If
            Next
            Me.lblStatus.Text = "Done"
        Else
            Me.lblStatus.Text = "Folders Not found"
        End If

        ' Second pass over companies listed in tWebDavServer. iCount is not reset, so the status
        ' counter continues from the first pass, for example "6 of 3" after five earlier rows.
        dt = dal.ExecuteDataTable(CommandType.Text, "Select Distinct CompanyKey from tWebDavServer")


        If util.FolderExists(Me.txtBackupPath.Text, True) And util.FolderExists(Me.txtFilePath.Text) Then
            For Each dr As DataRow In dt.Rows
                Dim lLocalCompanyKey As Long = dr("CompanyKey")
                Me.lblStatus.Text = "Moving Directory " & iCount & " of " & dt.Rows.Count & " ( " & lLocalCompanyKey.ToString & " )"
                Application.DoEvents()
                iCount += 1

                If sCompanysTokeep.IndexOf("," & lLocalCompanyKey.ToString & ",") = -1 Then

                    Dim di As New System.IO.DirectoryInfo(util.EndsWith(txtFilePath.Text, "\") & lLocalCompanyKey.ToString)

                    If di.Exists = True Then
                        di.MoveTo(util.EndsWith(Me.txtBackupPath.Text, "\") & lLocalCompanyKey.ToString)
                    End If

                End If
            Next
            Me.lblStatus.Text = "Done"
        Else
            Me.lblStatus.Text = "Folders Not found"
        End If
        Catch ex As Exception
            ' Any failure, from the query or from a move, ends both passes and shows its message
            ' in the status label.
            Me.lblStatus.Text = ex.Message
        Finally
            Me.btnRemoveFiles.Enabled = True
        End Try
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Dim oPL As New DORLEMEXSupport.PlaidConnect("")
        Dim attempt As New DORLEMEXSupport.PlaidResponse(Nothing)

        ' The response created above is replaced by the one testConnection returns.
        attempt = oPL.testConnection(Me.txtPlaidAccessToken.Text)

        If attempt.hasError = True Then
            MsgBox(attempt.errorMessage)
            Exit Sub
        Else
            MsgBox("Success!")
        End If

    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        Dim o As New DORLEMEXSupport.Support.ServiceHelper
        Dim oEnum As Type = GetType(DORLEMEXSupport.Support.Process.enService)
        Dim _service As DORLEMEXSupport.Support.Process.enService

        Dim selService As String = "Calendar"

        ' The calendar key is only checked for being non-empty; its text is passed through
        ' unchanged.
        If Me.TextBox1.Text.Length = 0 Then
            MsgBox("Must enter a valid calendar key")
            Exit Sub
        Else
            _service = System.Enum.Parse(oEnum, selService)
        End If

        With o
            If .LoadConfig = True Then
                ' Shares the chkUsageOnly state with the main run button and passes the calendar
                ' key as an extra argument.
                .JobInitTest(_service, 0, chkUsageOnly.Checked, Me.TextBox1.Text)
                MsgBox("Done")
            End If
        End With
    End Sub

    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        ' Uses the same connection-string textbox as the folder move.
        Dim objValidator As New DORLEMEXSupport.Support.ProjectValidationPRIVEBEX(Me.txtConnection.Text)
        objValidator.ValidateProjectTasks()
    End Sub
End Class
