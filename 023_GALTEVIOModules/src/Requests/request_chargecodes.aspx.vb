' Maintains how a request's cost is split by percentage across charge-back codes, stored as rows
' keyed by entity "tRequest" and the request key. Page_Load takes RequestKey and CBCodePercentKey
' from the query string. On a first visit it either blanks the form for adding or loads one row
' through GetData. On a postback ReadForm fills the fields and the posted command chooses Insert,
' Update, Delete, Cancel or a fresh blank form, and Insert and Update both run ValidateForm first.
' GetList then rebinds the grid, and the mode and keys are written out as fields for the next
' postback.
Namespace Requests
    Public Class request_chargecodes
        Inherits Framework.Page

        Protected mlCBCodePercentKey As Long
        ''' <summary>
        ''' mlCBCodeKey is not loaded by GetData; it is set only from the posted CBCodeKey or by the
        ''' code lookup in ValidateForm.
        ''' </summary>
        Protected mlCBCodeKey As Long
        Protected msEntity As String
        Protected mlEntityKey As Long
        Protected mdPercentage As Double
        Protected msCBCode As String

        ''' <summary>
        ''' Key of the owning request, read from the query string on every load; it scopes the grid,
        ''' the tab links and the listing page, and becomes mlEntityKey on save.
        ''' </summary>
        Protected mlRequestKey As Long
        Protected PageList As Framework.Controls.DataGrid

#Region " Private Subs and Functions "

        ''' <summary>
        ''' Lists the allocations for the current request; Page_Load calls it after the command
        ''' handling, so the grid shows the result of an insert, update or delete made in the same
        ''' postback.
        ''' </summary>
        Private Sub GetList()
            ' Each data call starts by clearing parameters left on the shared d object by the
            ' previous call.
            d.RemoveParameters(False)
            d.AddParameter("@Entity", "tRequest", 0, 0)
            d.AddParameter("@EntityKey", mlRequestKey, 0, 0)
            PageList.DataSource = d.ExecuteDataView("sptCBCodePercentGetList")
            PageList.Theme = mlTheme
            PageList.DataBind()
        End Sub

        Private Sub ClearForm()
            mlCBCodePercentKey = 0
            msCBCode = ""
            msEntity = "tRequest"
            mlEntityKey = 0 'This gets an assignment at time of update -- not at load
            mdPercentage = 0
        End Sub

        Private Sub ReadForm()
            'Get and Save buttons pass through standard code to save a record
            GetButton("Save", "CommandButton")
            ' The general read form updates these fields which are submitted by all screens
            mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
            mlCBCodeKey = u.OverrideBlank(Request.Form("CBCodeKey"), 0L, "")
            ' Entity and entity key are set to tRequest and the current request here rather than
            ' taken from the post, so a save attaches the row to the request in the query string.
            msEntity = "tRequest"
            mlEntityKey = mlRequestKey
            mdPercentage = u.OverrideBlank(Request.Form("Percentage"), 0.0, "The percentage is not a valid number format", 2)
            msCBCode = u.OverrideBlank(Request.Form("CBCode"))
        End Sub

        ''' <summary>
        ''' Collects every error instead of stopping at the first, then returns True only when
        ''' u.ErrorCount is zero; for example, a blank code with a 0 percentage adds two errors and
        ''' returns False.
        ''' </summary>
        Private Function ValidateForm() As Boolean

            If mdPercentage <= 0 Then
                u.ErrorAdd("The Percentage allocated to the charge code must be greater than 0")
            End If

            If Len(msCBCode) > 0 Then
                ' A non-empty code is looked up and its key replaces the one ReadForm took from
                ' the post, with 0 meaning no match.
                mlCBCodeKey = f.ValidateChargeBack(s.CompanyKey, "PRIVEBEX", msCBCode, True)
                If mlCBCodeKey = 0 Then
                    u.ErrorAdd("The Chargeback Code you have entered is not valid")
                End If
            Else
                u.ErrorAdd("A Charge Back Code is Required")
            End If

            If u.ErrorCount > 0 Then
                ValidateForm = False
            Else
                ValidateForm = True
            End If

        End Function

        Private Sub Cancel()
            Response.Redirect(msListingPage)
        End Sub

        Private Sub GetData()
            d.RemoveParameters(False)
            d.AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, mlCBCodePercentKey, 0, 0)
            row = d.ExecuteDataRow("sptCBCodePercentGet")
            ' If the procedure returns no row the fields are cleared, though Page_Load still sets
            ' update mode after calling this.
            If d.Populated Then
                mlCBCodePercentKey = u.OverrideNull(row("CBCodePercentKey"), 0L)
                msCBCode = u.OverrideNull(row("CBCode"))
                msEntity = u.OverrideNull(row("Entity"))
                mlEntityKey = u.OverrideNull(row("EntityKey"), 0L)
                mdPercentage = u.OverrideNull(row("Percentage"), 0.0, 2)
            Else
                ClearForm()
            End If
        End Sub

        Private Sub Update()
            If ValidateForm() Then
                d.RemoveParameters(False)
                d.AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, u.DBValue(mlCBCodePercentKey), 0, 0)
                d.AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey, 0, 0)
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity, 0, 0)
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlEntityKey, 0, 0)
                d.AddParameterDec("@Percentage", mdPercentage)
                d.ExecNonQuery("sptCBCodePercentUpdate")
                ' A return of -1 is reported as the allocation total going past 100%; a
                ' non-negative return switches to update mode and reloads the saved row.
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This amount will cause the total allocated to be greater than 100%")
                    End If
                Else
                    mbAddMode = False
                    ctlFormButtons.Updated()
                    GetData()
                End If
            End If
        End Sub

        Private Sub Insert()
            If ValidateForm() Then
                d.RemoveParameters(False)
                d.AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey, 0, 0)
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity, 0, 0)
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlEntityKey, 0, 0)
                d.AddParameterDec("@Percentage", mdPercentage)
                ' The new row's key comes back through this output parameter and is read with
                ' GetIdentity once the insert succeeds.
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptCBCodePercentInsert")
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            u.ErrorAdd("This amount will cause the total allocated to be greater than 100%")
                        End If
                        ' On a rejected insert the page stays in add mode, so the next Save tries
                        ' an insert again.
                        mbAddMode = True
                    Else
                        mlCBCodePercentKey = d.GetIdentity("@oIdentity")
                        mbAddMode = False
                        ctlFormButtons.Added()
                        GetData()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' No validation runs before a delete.
        ''' </summary>
        Private Sub Delete()
            d.RemoveParameters(False)
            d.AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, mlCBCodePercentKey, 0, 0)
            d.ExecNonQuery("sptCBCodePercentDelete")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be deleted")
                    End If
                    mbAddMode = False
                Else
                    ' Redirecting ends this request, so GetList and the rest of Page_Load do not
                    ' run after a successful delete.
                    Response.Redirect(msListingPage)
                End If
            End If
        End Sub

#End Region

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Both client and vendor logins may use this page; the tab section below depends on
            ' which one is signed in.
            ClientVendorAllowed = True
            DualModeQS = True
            InitPage("pr_viewrequests|client_prview", "")

            ' Here we need to respect both Vendor and Client cases, so let's get
            ' the calling QS and update the listing page.
            mlRequestKey = u.OverrideBlank(QS("RequestKey", False), 0L, "")
            ' The listing page is this page with only RequestKey, so Cancel or a successful Delete
            ' reloads it with CBCodePercentKey 0 and lands on a blank add form for the same
            ' request.
            msListingPage = u.BuildLink("request_chargecodes.aspx", "RequestKey=" & mlRequestKey, False)

            ' Get the key to the object
            mlCBCodePercentKey = u.OverrideBlank(QS("CBCodePercentKey", False), 0L, "")

            If Not IsPostBack Then
                If mlCBCodePercentKey = 0 Then
                    ' If no ID was passed to this page, then create a blank form
                    ClearForm()
                    mbAddMode = True    'Set so that all buttons to add to the system (e.g. 'save')
                Else
                    ' If an ID was passed to this page, then get the appropriate record to display
                    GetData()
                    mbAddMode = False  'Set so that all buttons to udpate to the system (e.g. 'save')
                End If
            Else
                ReadForm()
                Select Case msCommandButton
                    Case "Save"
                        ' Add mode comes from the posted AddMode field that ReadForm reads, which
                        ' this page writes out at the end of every load.
                        If mbAddMode Then
                            Insert()
                        Else
                            Update()
                        End If
                        ' if no validation errors and insert/update/delete was successful
                        If u.ErrorCount = 0 Then
                            'Reset the form to add mode
                            ClearForm()
                            ' After a successful save the fields are blanked for a new entry, and
                            ' the saved row still shows because GetList runs afterwards; when
                            ' there are errors the typed values stay on the form.
                            mbAddMode = True
                        End If
                    Case "New"
                        ClearForm()
                        mbAddMode = True
                    Case "Cancel"
                        Cancel()
                    Case "Delete"
                        Delete()
                    ' Any other posted command, including an empty one, is treated as an update of
                    ' the current record.
                    Case Else
                        Update()
                End Select
            End If

            GetList()

            With ctlFormTabs
                .Theme = mlTheme
                If s.ClientVendorLogin Then
                    .CCSection = GALTEVIO.Framework.Controls.CCSection.Client
                Else
                    .CCSection = GALTEVIO.Framework.Controls.CCSection.Project
                End If
                .AddCrumb("Edit Request", msListingPage)
                .AddTab("Request", u.BuildLink("request_detail.aspx", "RequestKey=" & mlRequestKey, False), 80, False)
                .AddTab("Specifications", u.BuildLink("request_spec.aspx", "RequestKey=" & mlRequestKey, False), 100, False)
                ' The Approval Process tab is added only for users with this right; the other tabs
                ' are always added.
                If s.Right("pr_editapproval") Then
                    .AddTab("Approval Process", u.BuildLink("request_approval.aspx", "RequestKey=" & mlRequestKey, False), 100, False)
                End If
                .AddSelectedTab("Program Accounts", 100)
            End With

            With ctlFormButtons
                .AddStandardButtons(mbAddMode, False)
            End With

            AddSecondButton()

            ' Written on every load so the next postback can recover the mode and keys.
            AddField("AddMode", mbAddMode)
            AddField("CBCodePercentKey", mlCBCodePercentKey)
            AddField("RequestKey", mlRequestKey)

        End Sub

    End Class

End Namespace
