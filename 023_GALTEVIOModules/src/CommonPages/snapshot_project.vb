Imports GALTEVIO.Framework.Controls
Imports System.Web.UI.WebControls
Imports GALTEVIO.Modules.CommonPages
Imports GALTEVIO.Framework

Namespace CommonPages
''' <summary>
''' Dashboard panel for one project's financial snapshot. Its three report options are kept in the
''' session object s.
''' </summary>
Public MustInherit Class snapshot_project
    Inherits DashPart
    'moved classes to new files

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private mlProjectKey As Long = 0
    Protected Snap As DataRow
    Protected mdProjectedProfit, mdRevenue, mdTotalWriteOff, mdCurrentTotalBudget, mdTotalAmountBilled As Double
    Protected moProjectRow As DataRow
    Private moReport As ReportPage
    Protected msEditQS As String
    Protected miIncludeUnapprovedTransactions As Short = 1
    Protected miIncludeSalesTaxes As Short = 0
    Protected miAllocateBy As Short = 3

    'added on 08/28/06 ======================
    Protected tdSettings As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents SaveSettings As Button
    Protected WithEvents CancelSettings As Button
    'end================================================
    Protected ctlErrorBox As GALTEVIO.Framework.Controls.ErrorBox
    Private us As System.Xml.XmlElement
    Private mbEditMode As Boolean = False
    Private Settings As New System.Xml.XmlDocument
    Protected u As New GALTEVIO.Framework.Utilities

    Property ProjectKey() As Long
        Get
            Return mlProjectKey
        End Get
        Set(ByVal Value As Long)
            mlProjectKey = Value
            ' The latest ProjectKey is stored in Parameters, where Page_Load reads the key back.
            Parameters("ProjectKey") = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not IsNothing(Parameters) Then
            mlProjectKey = u.OverrideBlank(Parameters("ProjectKey"), 0)
        End If

        If Not IsNothing(s) Then
            ' Both branches pass 1 as the default for the first two options and 3 for the allocation,
            ' which replaces the field initialisers (1, 0 and 3) before SetLayout reads them.
            miIncludeUnapprovedTransactions = u.OverrideBlank(s.Session("IncludeUnapprovedTransactions"), 1)
            miIncludeSalesTaxes = u.OverrideBlank(s.Session("snap_includesalestaxes"), 1)
            miAllocateBy = u.OverrideBlank(s.Session("snap_allocateby"), 3)
        Else
            miIncludeUnapprovedTransactions = 1
            miIncludeSalesTaxes = 1
            miAllocateBy = 3
        End If

        Maximize.Visible = Not HideControls
        Minimize.Visible = Not HideControls
        Close.Visible = Not HideControls

        msEditQS = u.OverrideBlank(Parameters("EditQS"), "EditPage=../commonpages/parts/snapshot_project.ascx")

        If IsPostBack Then
            ' Print is detected from the raw form value. s must be set here because s.Right is
            ' called without a check.
            If Request.Form("btnPrint") = "Print" Then
                'print button is hit

                moReport = New ReportPage
                With moReport 'set all the parameters first
                    .AddParam("ProjectKey", mlProjectKey)
                    .AddParam("IncludeUnapprovedTransactions", miIncludeUnapprovedTransactions)
                    .AddParam("ShowProfit", s.Right("dash_showprofit"))
                    .AddParam("IncludeSalesTaxes", miIncludeSalesTaxes)
                    .AddParam("AllocateBy", miAllocateBy)
                    .RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectSnapshot, True, Me.Page)
                    'run stand alone report (note: number of copies is dependent upon print dialog)

                End With
            End If

            mbEditMode = bIsEditMode
            If mbEditMode Then EditSettings_Click()
        End If

        SetLayout()

    End Sub
    ''' <summary>
    ''' Closed hides the panel without querying, minimized shows only the header, and any other
    ''' status loads the snapshot.
    ''' </summary>
    Protected Overrides Sub SetLayout()

        Select Case DisplayStatus
            Case DisplayStatus.closed
                'don't run code if closed
                pnlDashPart.Visible = False
            Case DisplayStatus.minimized
                pnlDashPart.Visible = True
                trExpanded.Visible = False
            Case Else
                '========================================
                'shows only if the project is active
                If mlProjectKey > 0 Then

                    moProjectRow = f.GetProjectRow(mlProjectKey)

                    d.RemoveParameters()
                    d.AddParameter("@ProjectKey", mlProjectKey)
                    d.AddParameter("@IncludeUnapprovedTrans", miIncludeUnapprovedTransactions)
                    d.AddParameter("@IncludeSalesTaxes", miIncludeSalesTaxes)
                    d.AddParameter("@AllocateBy", miAllocateBy)
                    Snap = d.ExecuteDataRow("spProjectSnapshotFromRollup")
                    If d.Populated Then
                        '1/8/07, added the budget expense and labor net
                        mdProjectedProfit = u.OverrideNull(Snap("CurrentTotalBudget"), 0.0) - u.OverrideNull(Snap("CurrentBudgetExpenseNet"), 0.0) - u.OverrideNull(Snap("CurrentBudgetLaborNet"), 0.0)

                        mdRevenue = u.OverrideNull(Snap("Revenue"), 0.0)
                        mdTotalWriteOff = u.OverrideNull(Snap("LaborWriteOff"), 0.0) _
                         + u.OverrideNull(Snap("OutsideCostsWriteOff"), 0.0) _
                         + u.OverrideNull(Snap("InsideCostsWriteOff"), 0.0)

                        '1/10/07, added this variable for the project edit pop-up window
                        mdCurrentTotalBudget = u.OverrideNull(Snap("CurrentTotalBudget"), 0.0)

                        'add the advance billed to billed as discussed in meeting --07/02/08
                        mdTotalAmountBilled = u.OverrideNull(Snap("BilledAmount"), 0.0) + u.OverrideNull(Snap("AdvanceBilledOpen"), 0.0)

                    Else
                        ' With no rollup row the panel hides unless in edit mode, and Exit Sub
                        ' skips the edit-mode check below.
                        pnlDashPart.Visible = bIsEditMode
                        Exit Sub
                    End If

                    'determine whether to show or not
                    If s.Right("dash_showsnapshot") = True Then
                        pnlDashPart.Visible = True
                    Else
                        pnlDashPart.Visible = False
                    End If

                    trExpanded.Visible = True
                Else
                    pnlDashPart.Visible = False
                End If
                ' Edit mode forces the panel visible even without the right or a project key.
                If bIsEditMode Then
                    pnlDashPart.Visible = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Only numeric negatives are wrapped in red, e.g. "-12.50"; text such as "n/a" is returned as
    ''' given and is not encoded.
    ''' </summary>
    Protected Function FormatNegative(ByVal sValue As String) As String

        If IsNumeric(sValue) Then
            If CType(sValue, Double) < 0 Then
                Return "<font color='red'>" & sValue & "</font>"
            Else
                Return sValue
            End If
        Else
            Return sValue
        End If

    End Function



    '============================================ added on 08/28/06
    Protected Sub EditSettings_Click()
        mbEditMode = True
    End Sub

    'in edit mode, saving forms changes in settings

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Errors from u are shown only when the page has an error box.
        If u.ErrorCount > 0 And Not ctlErrorBox Is Nothing Then
            ctlErrorBox.AddError(u.ErrorGetHTML())
        End If

        ' This swap depends on bIsEditMode, not on mbEditMode.
        If bIsEditMode Then
            tdSettings.Visible = True
            trExpanded.Visible = False
        Else
            tdSettings.Visible = False
        End If
        us = Nothing
    End Sub

    Protected Sub SaveSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveSettings.Click

        ' Missing form fields are given 0 as the default here, unlike the 1 used in Page_Load.
        miIncludeUnapprovedTransactions = u.OverrideBlank(Request.Form("IncludeUnapprovedTransactions"), 0)
        miIncludeSalesTaxes = u.OverrideBlank(Request.Form("IncludeSalesTaxes"), 0)
        miAllocateBy = u.OverrideBlank(Request.Form("AllocateBy"), 0)


        If u.ErrorCount > 0 Then
            mbEditMode = True
        Else
            'close the edit settings container
            pnlDashPart.Visible = False
            ' The settings form is meant to run in a popup: this script reloads the opener and
            ' closes the window, and the session values are saved in the same request.
            Me.Page.RegisterClientScriptBlock("ds", "<script language=javascript>window.opener.location=window.opener.location;window.close();</script>")
            mbEditMode = False
            s.SetValue("IncludeUnapprovedTransactions", miIncludeUnapprovedTransactions)
            s.SetValue("snap_includesalestaxes", miIncludeSalesTaxes)
            s.SetValue("snap_allocateby", miAllocateBy)
            s.Save()
        End If

    End Sub

    Protected Sub CancelSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelSettings.Click
        mbEditMode = False
    End Sub

    ''' <summary>
    ''' The options are 0, 2, 3 and 4; the one matching miAllocateBy is marked selected.
    ''' </summary>
    Protected Function AllocateByDD() As String
        Dim sHTML As String = "<option value='0'>None</option>" & _
                "<option value='2'>Hours</option>" & _
                "<option value='3'>Labor Cost</option>" & _
                                    "<option value='4'>Total Bill</option>"
        Return u.DDSetSelected(sHTML, miAllocateBy)

    End Function


End Class
End Namespace
