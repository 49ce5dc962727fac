' Edits one bank deposit record and the checks attached to it. On first load, the DepositKey query
' value chooses between a blank add form and loading the saved deposit. On postback, ReadForm
' restores state from posted fields, CheckDepositCompany turns away deposits of another company,
' and the posted command picks insert, update, cancel, delete or print. Page_Load then rebuilds
' buttons and fields and, for a saved deposit, fills the selected and unselected check grids.
' Their pipe-joined check keys go out as fields that AddSelected and RemoveSelected read back on
' the next Save.
Imports GALTEVIO.Framework.Controls
Namespace Billing
''' <summary>
''' Each request refills the fields below: from the query string and the database on first load, or
''' from posted form values on postback, using the same names passed to AddField.
''' </summary>
Public Class deposit_detail
    Inherits Framework.ReportPage

    Protected mlDepositKey As Long
    Protected mlCompanyKey As Long
    Protected msDepositID As String
    Protected mlGLAccountKey As Long
    Protected msGLAccountNumber As String
    Protected msGLAccountName As String
    ''' <summary>
    ''' Held as text: today's short date on a new form, the DepositDate column from sptDepositGet,
    ''' or ToSystemDate's result on postback.
    ''' </summary>
    Protected mdteDepositDate As String
    ''' <summary>
    ''' Zero while the deposit is not cleared; any other value makes Page_Load pass True to
    ''' AddStandardButtons, as it does in add mode.
    ''' </summary>
    Protected miCleared As Integer
    Protected SelectedList As DataGrid
    Protected UnSelectedList As DataGrid
    ''' <summary>
    ''' Controls whether the unselected-check grid is loaded. GetSelected forces it on when no
    ''' checks are attached, and GetUnSelected turns it off when none are available.
    ''' </summary>
    Protected mbShowUnSelected As Boolean
    ''' <summary>
    ''' Pipe-joined CheckKey lists built by GetSelected and GetUnSelected for output. AddSelected
    ''' and RemoveSelected declare same-named locals filled from the posted form instead.
    ''' </summary>
    Dim SelectedDeposits As String = ""
    Dim UnSelectedDeposits As String = ""
    Protected mlGLCompanyKey As Long
    Protected msGLCompanyName As String

    Private sComment As String = ""

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UsingCalendar = True
        DualModeQS = True
        InitPage("billingdeposits")

        msListingPage = "deposit.aspx"

        If Not IsPostBack Then
            mlDepositKey = OverrideBlank(QS("DepositKey", False), 0L, "")
            mbShowUnSelected = OverrideBlank(QS("ShowUnselected", False), False, "")
            If mlDepositKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                GetData()
                mbAddMode = False
            End If
        Else
            ' ReadForm must run first so that mlDepositKey and mbAddMode come from the posted
            ' fields before CheckDepositCompany and the command branches use them.
            ReadForm()
            CheckDepositCompany()
            Select Case msCommandButton
                Case "Save"
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                        ' The header update runs before the transaction opens, so only the check
                        ' additions and removals are rolled back. Any error counted by
                        ' u.ErrorCount, including one from Update's validation, rolls back both
                        ' lists.
                        d.BeginTransaction()
                        AddSelected()
                        RemoveSelected()
                        If u.ErrorCount > 0 Then d.RollbackTransaction() Else d.CommitTransaction()
                    End If
                Case "New"
                    ClearForm()
                    mbAddMode = True
                Case "Cancel"
                    Cancel()
                Case "Delete"
                    Delete()
                Case "Print"
                    AddParam("DepositKey", mlDepositKey)
                    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingDeposits(), True, Nothing)
                ' Any other command value runs Update alone, without touching the check lists.
                Case Else
                    Update()
            End Select
        End If

        With ctlFormButtons
            ' A cleared deposit gets the same button set as add mode, whatever mbAddMode holds.
            If miCleared = 0 Then
                .AddStandardButtons(mbAddMode, False)
            Else
                .AddStandardButtons(True, False)
            End If
        End With
        AddSecondButton()

        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
            .AddCrumb("Edit Deposit", "")
            If Not mbAddMode Then .AddAction("Print", "Submit('Print');", "#")
        End With

        AddField("GLAccountName", msGLAccountName)
        AddField("DepositKey", mlDepositKey)
        AddField("AddMode", mbAddMode)
        AddField("ShowUnSelected", mbShowUnSelected)
        ' Check grids and their key lists are built only for a saved deposit, since both list
        ' procedures are keyed by mlDepositKey.
        If Not mbAddMode Then
            AddField("GLAccountNumber", msGLAccountNumber)
            AddField("Cleared", miCleared)
            GetSelected()
            GetUnSelected()
            AddField("SelectedDeposits", SelectedDeposits)
            AddField("UnSelectedDeposits", UnSelectedDeposits)
            AddField("GLCompanyKey", mlGLCompanyKey)
            AddField("GLCompanyName", msGLCompanyName)
        End If

    End Sub

    Private Sub ClearForm()

        mlDepositKey = 0
        msDepositID = Nothing
        mlGLAccountKey = 0
        mdteDepositDate = Today.ToShortDateString()
        miCleared = 0

        ' When GL companies are in use, the DefaultGLCompanyKey preference preselects the company
        ' and its name. A blank or zero preference leaves both empty.
        If s.UseGLCompanies Then
            Dim lPreferredCompany As Long
            lPreferredCompany = OverrideBlank(f.GetPreference(s.CompanyKey, "DefaultGLCompanyKey"), 0L, "")
            If lPreferredCompany > 0 Then
                mlGLCompanyKey = lPreferredCompany
                msGLCompanyName = f.GetGLCompanyName(lPreferredCompany)
            Else
                mlGLCompanyKey = 0
                msGLCompanyName = ""
            End If
        Else
            mlGLCompanyKey = 0
            msGLCompanyName = ""
        End If
    End Sub

    Private Sub ReadForm()

        GetButton("Save", "CommandButton")

        mlDepositKey = OverrideBlank(Request.Form("DepositKey"), 0L, "")
        mbAddMode = OverrideBlank(Request.Form("AddMode"), False, "")
        mbShowUnSelected = OverrideBlank(Request.Form("ShowUnSelected"), False, "")

        mlCompanyKey = s.CompanyKey
        ' DepositID, GLCompanyKey and GLCompanyName are read through Request, which also searches
        ' the query string. The other fields come from Request.Form only.
        msDepositID = OverrideBlank(Request("DepositID"), "")
        msGLAccountNumber = OverrideBlank(Request.Form("GLAccountNumber"))
        mdteDepositDate = ToSystemDate(Request.Form("DepositDate"), "Deposit Date is invalid", -1)
        msGLAccountName = OverrideBlank(Request.Form("GLAccountName"))
        miCleared = OverrideBlank(Request.Form("Cleared"), 0L, "")
        mlGLCompanyKey = OverrideBlank(Request("GLCompanyKey"), 0L, "")
        msGLCompanyName = OverrideBlank(Request("GLCompanyName"), "")
    End Sub

    ''' <summary>
    ''' Queues messages and returns True only when u.ErrorCount is zero, so errors already counted
    ''' earlier in the request also fail validation.
    ''' </summary>
    Private Function ValidateForm() As Boolean

        Required(msDepositID, "A Deposit ID is required")

        ' The GL account is validated only when adding, because sptDepositUpdate takes no account
        ' parameter. The key found here is what Insert sends as @GLAccountKey.
        If mbAddMode Then
            Required(msGLAccountNumber, "A GL Account number is required")
            mlGLAccountKey = f.ValidGLAccount(mlCompanyKey, msGLAccountNumber, GALTEVIO.Framework.GLAccountType.BankTypes, False, -1, s.UserKey, 0)
            If mlGLAccountKey = 0 Then u.ErrorAdd("The GL account number is not a valid bank account number")
        End If

        Required(mdteDepositDate, "A Deposit Date is required")

        ' A company is demanded only when RequireGLCompanies is on; a key of 0 means none was
        ' chosen.
        If s.RequireGLCompanies And mlGLCompanyKey = 0 Then
            u.ErrorAdd("A Company is required")
        End If

        If Len(mdteDepositDate) > 0 Then
        End If

        If u.ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Discards posted edits by reloading the saved deposit. With key 0, GetData's not-populated
    ''' branch falls back to ClearForm.
    ''' </summary>
    Private Sub Cancel()
        GetData()
    End Sub

    ''' <summary>
    ''' Runs on every postback before any command. A saved deposit whose CompanyKey differs from the
    ''' session company sends the user back to deposit.aspx, while key 0 skips the lookup.
    ''' </summary>
    Private Sub CheckDepositCompany()
        If mlDepositKey = 0 Then Exit Sub
        d.RemoveParameters(False)
        d.AddParameter("@DepositKey", SqlDbType.Int, 16, mlDepositKey, 0, 0)
        row = d.ExecuteDataRow("sptDepositGet")
        If d.Populated Then
            If OverrideNull(row("CompanyKey"), 0L) <> s.CompanyKey Then
                Response.Redirect("deposit.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the deposit header by key. When nothing comes back, the form is cleared and the
    ''' data-layer errors are handed to msErrors.
    ''' </summary>
    Private Sub GetData()

        d.RemoveParameters(False)
        d.AddParameter("@DepositKey", SqlDbType.Int, 16, mlDepositKey, 0, 0)
        row = d.ExecuteDataRow("sptDepositGet")

        If d.Populated Then
            mlDepositKey = OverrideNull(row("DepositKey"), 0L)
            mlCompanyKey = OverrideNull(row("CompanyKey"), 0L)
            msDepositID = OverrideNull(row("DepositID"), "")
            mlGLAccountKey = OverrideNull(row("GLAccountKey"), 0L)
            mdteDepositDate = OverrideNull(row("DepositDate"), "")
            miCleared = OverrideNull(row("Cleared"), 0L)
            msGLAccountNumber = OverrideNull(row("AccountNumber"))
            msGLAccountName = OverrideNull(row("AccountName"))
            mlGLCompanyKey = OverrideNull(row("GLCompanyKey"), 0L)
            msGLCompanyName = OverrideNull(row("GLCompanyName"))
            ' Ownership is rechecked after loading, so a DepositKey from the query string that
            ' belongs to another company also redirects.
            If mlCompanyKey <> s.CompanyKey Then
                Response.Redirect("deposit.aspx")
            End If
        Else
            ClearForm()
            msErrors = d.ErrorsHTML()
        End If

    End Sub

    ''' <summary>
    ''' Only DepositID and DepositDate are sent, so the account and company set at insert are not
    ''' changed here.
    ''' </summary>
    Private Sub Update()
        If ValidateForm() Then

            d.RemoveParameters(False)
            d.AddParameter("@DepositKey", SqlDbType.Int, 16, DBValue(mlDepositKey), 0, 0)
            d.AddParameter("@DepositID", SqlDbType.VarChar, 50, DBValue(msDepositID), 0, 0)
            d.AddParameter("@DepositDate", SqlDbType.SmallDateTime, 16, DBValue(mdteDepositDate), 0, 0)
            d.ExecNonQuery("sptDepositUpdate")

            ' A negative return value leaves the posted values on the form. Only -1, a duplicate
            ' ID for the account, queues a message here.
            If d.ReturnValue >= 0 Then
                mbAddMode = False
                msStatus = "(Updated)"
                ' Reloading after success replaces the posted values with what was stored,
                ' including the account and company names.
                GetData()

                sComment = "Deposit was updated"
                If msDepositID <> "" Then
                    sComment = "Deposit " & msDepositID & " was updated"
                End If
                f.LogEvent(s, "Deposit", mlDepositKey, "Update", 0, sComment, msDepositID, mlCompanyKey, 0)
            Else
                If d.ReturnValue = -1 Then
                    u.ErrorAdd("A deposit with this id already exists for this GL account")
                End If

            End If
        End If
    End Sub

    Private Sub Insert()
        If ValidateForm() Then

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(mlCompanyKey), 0, 0)
            d.AddParameter("@DepositID", SqlDbType.VarChar, 50, DBValue(msDepositID), 0, 0)
            d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBValue(mlGLAccountKey), 0, 0)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(mlGLCompanyKey, 0L), 0, 0)
            d.AddParameter("@DepositDate", SqlDbType.SmallDateTime, 16, DBValue(mdteDepositDate), 0, 0)
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptDepositInsert")

            ' Success needs both zero data-layer errors and a non-negative return value; the new
            ' key is then read from the @oIdentity output parameter.
            If d.ErrorCount = 0 Then
                If d.ReturnValue >= 0 Then
                    mlDepositKey = d.GetParameterValue("@oIdentity")
                    ViewState("DepositKey") = mlDepositKey
                    mbAddMode = False
                    msStatus = "(Added)"
                    GetData()

                    sComment = "Deposit was inserted"
                    If msDepositID <> "" Then
                        sComment = "Deposit " & msDepositID & " was inserted"
                    End If
                    f.LogEvent(s, "Deposit", mlDepositKey, "Insert", 0, sComment, msDepositID, mlCompanyKey, 0)
                Else
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("A deposit with this id already exists for this GL account")
                    End If
                    ' Staying in add mode makes the next Save insert again instead of updating key
                    ' 0.
                    mbAddMode = True
                End If
            End If
        End If
    End Sub

    Private Sub Delete()
        d.RemoveParameters(False)
        d.AddParameter("@DepositKey", SqlDbType.Int, 16, mlDepositKey, 0, 0)
        d.ExecNonQuery("sptDepositDelete")

        ' After a logged delete, AddCloseScript is called instead of reloading the form.
        If d.ErrorCount = 0 Then
            If d.ReturnValue >= 0 Then
                sComment = "Deposit was deleted"
                If msDepositID <> "" Then
                    sComment = "Deposit " & msDepositID & " was deleted"
                End If
                f.LogEvent(s, "Deposit", mlDepositKey, "Delete", 0, sComment, msDepositID, mlCompanyKey, 0)
                AddCloseScript()
            Else
                ' A return of -1 refuses the delete because receipts are posted, and the form
                ' stays in edit mode.
                If d.ReturnValue = -1 Then
                    u.ErrorAdd("You can not delete a deposit with posted receipts")
                End If
                mbAddMode = False
            End If
        End If
    End Sub


    Protected Function GLCompanyDD() As String
        Return f.GetGLCompanyDD(s, 1, "", mlGLCompanyKey, False)
    End Function

    Private Sub GetSelected()

        d.RemoveParameters(False)
        d.AddParameter("@DepositKey", mlDepositKey, 0, 0)
        Dim tblSelected As DataView = d.ExecuteDataView("sptDepositGetSelectedList")

        ' A deposit with no attached checks opens the unselected list automatically, so checks can
        ' be added.
        If Not d.Populated Then
            mbShowUnSelected = True
        Else

            For Each rowDeposit As DataRowView In tblSelected
                ' Posted checks are left out of the key list, so RemoveSelected never offers them.
                ' FormatRemoveCheck likewise renders no checkbox for rows with Posted = 1.
                If OverrideNull(rowDeposit("Posted"), 0L) = 0 Then
                    SelectedDeposits &= rowDeposit("CheckKey") & "|"
                End If
            Next
            ' Trims the trailing pipe: keys 5 and 9 give "5|9|", then "5|9".
            If SelectedDeposits.Length > 0 Then
                SelectedDeposits = Left(SelectedDeposits, SelectedDeposits.Length - 1)
            End If


            ' The sort is set after the key list is built, so it only changes the grid's row
            ' order.
            tblSelected.Sort = "CheckDate, CustomerID"

            SelectedList.s = s
            SelectedList.Theme = mlTheme
            SelectedList.DataSource = tblSelected
            SelectedList.DataBind()

        End If

    End Sub

    Private Sub GetUnSelected()
        ' Runs only when ShowUnselected asked for it or GetSelected forced it. An empty result
        ' hides the grid again.
        If mbShowUnSelected Then
            d.RemoveParameters(False)
            d.AddParameter("@DepositKey", mlDepositKey, 0, 0)
            Dim tblUnSelected As DataView = d.ExecuteDataView("sptDepositGetUnSelectedList")

            If Not d.Populated Then
                mbShowUnSelected = False
            Else


                For Each rowDeposit As DataRowView In tblUnSelected
                    ' Unlike the selected list, every returned check key is collected, with no
                    ' Posted filter.
                    UnSelectedDeposits &= rowDeposit("CheckKey") & "|"
                Next
                If UnSelectedDeposits.Length > 0 Then
                    UnSelectedDeposits = Left(UnSelectedDeposits, UnSelectedDeposits.Length - 1)
                End If

                tblUnSelected.Sort = "CheckDate, CustomerID"

                UnSelectedList.s = s
                UnSelectedList.Theme = mlTheme
                UnSelectedList.DataSource = tblUnSelected
                UnSelectedList.DataBind()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks the check keys offered as unselected. For each whose Add plus CheckKey checkbox was
    ''' ticked, it calls sptDepositCheckInsert. The first -1 (posted check) or -2 (cleared deposit)
    ''' queues an error and stops the loop, and the Save branch then rolls back the whole batch.
    ''' </summary>
    Private Sub AddSelected()
        Dim UnSelectedDeposits As String
        Dim UnSelectedDepositsA() As String

        UnSelectedDeposits = OverrideBlank(Request.Form("UnSelectedDeposits"))
        ' No keys were offered, so there is nothing to add.
        If UnSelectedDeposits.Length = 0 Then Exit Sub

        UnSelectedDepositsA = UnSelectedDeposits.Split(CChar("|"))
        For lDeposit As Long = 0 To UnSelectedDepositsA.Length - 1
            If CheckBoxBoolVal(Request.Form("Add" & UnSelectedDepositsA(lDeposit))) Then

                d.RemoveParameters(False)
                d.AddParameter("@DepositKey", mlDepositKey, 0, 0)
                d.AddParameter("@CheckKey", UnSelectedDepositsA(lDeposit), 0, 0)
                d.ExecNonQuery("sptDepositCheckInsert")

                Select Case d.ReturnValue
                    Case -1
                        u.ErrorAdd("One of the selected checks has been posted and can not be added")
                        Exit For
                    Case -2
                        u.ErrorAdd("This deposit ticket has been cleared and can not be altered")
                        Exit For
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirrors AddSelected, using Remove plus CheckKey checkboxes and sptDepositCheckDelete, with
    ''' the same stop on -1 or -2.
    ''' </summary>
    Private Sub RemoveSelected()
        Dim SelectedDeposits As String
        Dim SelectedDepositsA() As String

        SelectedDeposits = OverrideBlank(Request.Form("SelectedDeposits"))
        If SelectedDeposits.Length = 0 Then Exit Sub

        SelectedDepositsA = SelectedDeposits.Split(CChar("|"))
        For lDeposit As Long = 0 To SelectedDepositsA.Length - 1
            If CheckBoxBoolVal(Request.Form("Remove" & SelectedDepositsA(lDeposit))) Then

                d.RemoveParameters(False)
                d.AddParameter("@DepositKey", mlDepositKey, 0, 0)
                d.AddParameter("@CheckKey", SelectedDepositsA(lDeposit), 0, 0)
                d.ExecNonQuery("sptDepositCheckDelete")

                Select Case d.ReturnValue
                    Case -1
                        u.ErrorAdd("One of the selected checks has been posted and can not be removed")
                        Exit For
                    Case -2
                        u.ErrorAdd("This deposit ticket has been cleared and can not be altered")
                        Exit For
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a row's remove cell. Posted rows get a non-breaking space; the others get a checkbox
    ''' named Remove plus CheckKey, the name that RemoveSelected looks up.
    ''' </summary>
    Protected Function FormatRemoveCheck(ByVal row As DataRowView) As String
        If OverrideNull(row("Posted"), 0L) = 1 Then
            Return "&nbsp;"
        Else
            Return "<input type=""checkbox"" name=""Remove" & row("CheckKey") & """>"
        End If
    End Function

End Class
End Namespace
