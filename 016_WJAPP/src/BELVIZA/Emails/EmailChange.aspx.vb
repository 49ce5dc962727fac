' Gathers the data a change-request notification email shows: Page_Load reads user, company,
' change, approval-step and action keys, then fills protected fields for the markup. Order
' matters: Page_Load sets s and the keys, builds an encrypted edit link, then calls GetData, the
' optional GetApprovalStep and finally GetSpecs, which relies on the change key that GetData may
' have replaced. GetSpecs builds one HTML string per spec row and appends custom fields from
' GetCF. GetHeaderCF and GetCF share the single moCF instance, and both need s to be set first.
Imports GALTEVIO.Framework

Namespace WJAPP.Emails
Public Class EmailChange
    Inherits WJAPP.Framework.MobilePage

    ''' <summary>
    ''' mlChangeKey and mlCompanyKey start as query-string values and GetData overwrites them with
    ''' the values stored on the change-request row.
    ''' </summary>
    Protected mlChangeKey, mlCompanyKey, mlClientKey, mlChangeDefKey, mlEntityKey As Long
    Protected mlCustomFieldKey As Long     'custom field object key
    Protected mlEntityCustomFieldKey As Long    'custom field entity key
    Protected msVersion As String           'the change version
    Protected miStatus As Integer           'the change status
    Protected msRequestedBy, msNotifyEmail, msClient, msEntityFullName, msEntity, msStatusName As String
    Protected msChangeName, msSubject, msDescription, msInstructions, msStepSubject As String
    Protected msSpecs As String
    Protected mlApprovalStepUserKey, mlApprovalStepKey, mlAssignedUserKey, mlDisplayOrder As Long
    Protected mdteDateActivated, mdteDueDate, mdteDateCompleted As String
    Protected miAction As Integer
    Protected msComments As String = ""
    Protected msLastComments As String = ""
    Protected miActiveUser, miCompletedUser As Integer
    ''' <summary>
    ''' Row returned for the approval step; it stays Nothing when mlApprovalStepKey is 0.
    ''' </summary>
    Private rstep As DataRow
    Private msErrors As String
    Protected s As DBSession
    Protected rRight As Rights
    ''' <summary>
    ''' One CustomFields instance serves GetHeaderCF and every GetCF call, so each call resets
    ''' ObjectFieldSetKey and reloads before it renders.
    ''' </summary>
    Private moCF As New CustomFields
    Protected mlUserKey As Long
    ''' <summary>
    ''' Absolute link with an encrypted query, built in Page_Load; it stays empty when the page
    ''' exits early.
    ''' </summary>
    Protected msEditLink As String = ""

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Every key is read through u.OverrideBlank with 0 as the fallback argument, and the
        ' change key comes from the ChangKeys parameter.
        mlUserKey = u.OverrideBlank(QS("UserKey"), 0, "")

        mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0, "")
        mlChangeKey = u.OverrideBlank(QS("ChangKeys"), 0, "")
        mlApprovalStepKey = u.OverrideBlank(QS("ApprovalStepKey"), 0, "")
        miAction = u.OverrideBlank(QS("Action"), 0, "")
        ' Without user, company and change keys none of the later loads run, so s, rRight and
        ' every text field keep their defaults and msEditLink stays empty.
        If mlUserKey = 0 Or mlCompanyKey = 0 Or mlChangeKey = 0 Then Exit Sub

        s = New DBSession
        s.Load("user", mlUserKey)
        rRight = New Rights(mlUserKey, True)
        ' The page id and the change key are packed into one encrypted value, so the link carries
        ' a single QS parameter; change 42 encrypts aid=projects.change.edit&k=42.
        Dim request As String = u.Encrypt("aid=projects.change.edit&k=" & mlChangeKey, True)

        ' A DEVELOPMENT install points at localhost; any other InstallLocation uses
        ' PublicSiteAddress, passed through u.EndsWith with "/" before platinum is appended.
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = "http://localhost/WJAPP?QS=" & request
        Else
            Dim siteAddress As String
            siteAddress = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/")
            msEditLink = siteAddress & "platinum?QS=" & request
        End If

        GetData()

        ' Without a step key the subject and instructions are set to empty strings instead of
        ' staying Nothing.
        If mlApprovalStepKey > 0 Then
            GetApprovalStep()

        Else
            msStepSubject = ""
            msInstructions = ""
        End If

        GetSpecs()
    End Sub

    Private Sub GetData()
        Dim row As DataRow
        row = bi.GetChangeRequestRow(mlChangeKey)

        ' A row with no items is the not-found case: msErrors takes the error HTML and every field
        ' keeps its default.
        If row.ItemArray.Length > 0 Then
            mlChangeKey = u.OverrideNull(row("ChangeKey"), 0)
            mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
            mlClientKey = u.OverrideNull(row("ClientKey"), 0)
            mlChangeDefKey = u.OverrideNull(row("ChangeDefKey"), 0)
            mlEntityKey = u.OverrideNull(row("EntityKey"), 0)
            mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
            mlEntityCustomFieldKey = u.OverrideNull(row("EntityCustomFieldKey"), 0)
            msVersion = u.OverrideNull(row("VersionNumber"), "")
            miStatus = u.OverrideNull(row("Status"), 0)
            msRequestedBy = u.OverrideNull(row("RequestedBy"), "")
            msNotifyEmail = u.OverrideNull(row("NotifyEmail"), "")
            msSubject = u.OverrideNull(row("Subject"), "")
            msDescription = u.OverrideNull(row("Description"), "")
            msChangeName = u.OverrideNull(row("ChangeName"), "")
            msEntityFullName = u.OverrideNull(row("EntityFullName"), "")
            ' Entity falls back to Project when the column is null.
            msEntity = u.OverrideNull(row("Entity"), "Project")
            ' Status codes 1 to 5 map to display names, so status 4 gives Approved; any other
            ' value leaves msStatusName unset.
            Select Case miStatus
                Case 1
                    msStatusName = "Not Sent for Approval"
                Case 2
                    msStatusName = "Sent for Approval"
                Case 3
                    msStatusName = "Rejected"
                Case 4
                    msStatusName = "Approved"
                Case 5
                    msStatusName = "Cancelled"
            End Select
            ' The customer ID and company name are joined with " - ", so ID 100 and name X give
            ' "100 - X".
            msClient = u.OverrideNull(row("CustomerID")) & " - " & u.OverrideNull(row("CompanyName"))
        Else
            msErrors = d.ErrorsHTML
        End If
    End Sub

    Private Sub GetApprovalStep()

        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
        rstep = d.ExecuteDataRow("sptApprovalStepGet")

        ' The step text is filled only when the row has columns; otherwise msStepSubject and
        ' msInstructions stay Nothing.
        If rstep.ItemArray.Length > 0 Then
            msStepSubject = u.OverrideNull(rstep("Subject"), "")
            msInstructions = u.OverrideNull(rstep("Instructions"), "")
        End If
    End Sub

    '------------------------------------------------------------------------------
    ' GetSpecs()
    '   gets specs for the notifications
    '------------------------------------------------------------------------------
    Private Sub GetSpecs()

        d.RemoveParameters()
        d.AddParameter("@ChangeKey", mlChangeKey)
        d.AddParameter("@UserKey", mlUserKey)
        ' The spec list is requested for both the change and the current user.
        Dim dv As DataView = d.ExecuteDataView("sptSpecSheetGetChangeList")

        ' When nothing is returned, msSpecs stays Nothing.
        If d.Populated Then
            For Each row As DataRowView In dv
                ' Subject and description are HTML-encoded before they are wrapped in h4 and h5,
                ' but the custom-field HTML from GetCF is appended exactly as rendered.
                Me.msSpecs &= "<h4 style=""margin-bottom: 5px;"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(row.Item("Subject"))) & "</h4><h5 style=""font-weight: normal; margin-top: 5px;"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(row.Item("Description"))) & "</h5>" & GetCF(row)
            Next row
        End If
    End Sub

    '------------------------------------------------------------------------------
    ' GetHeaderCF()
    '   gets specs custom fields
    '------------------------------------------------------------------------------
    Protected Function GetHeaderCF() As String
        moCF.Session = s
        ' Header fields come from the change's own CustomFieldKey and are loaded with
        ' getData(True), unlike the per-spec fields.
        moCF.ObjectFieldSetKey = u.OverrideBlank(Me.mlCustomFieldKey, 0)
        moCF.getData(True)
        moCF.AddTableTags = True
        Return moCF.RenderForDisplay(s)
    End Function

    '------------------------------------------------------------------------------
    ' GetCF(row)
    '   gets specs custom fields
    '------------------------------------------------------------------------------
    Protected Function GetCF(ByVal row As DataRowView) As String
        moCF.Session = s
        ' Each spec row supplies its own CustomFieldKey; the 600 widths and View mode remain set
        ' on moCF, so a later GetHeaderCF call renders with them too.
        moCF.ObjectFieldSetKey = u.OverrideNull(row("CustomFieldKey"), 0)
        moCF.LabelWidth = 600
        moCF.InputWidth = 600
        moCF.getData(False)
        moCF.AddTableTags = True
        moCF.DisplayMode = CustomFields.CMPDisplayMode.View
        Return moCF.RenderForDisplay(s)
    End Function

End Class
End Namespace
