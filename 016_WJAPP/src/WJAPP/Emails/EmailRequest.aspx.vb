' Shows a project request and its spec sheets for a given user and company. Page_Load reads the
' user, company, request and action keys, and stops if any of the first three is zero. It then
' loads the user's session and rights and builds an encrypted edit link. GetData fills the request
' fields, turns the status codes into a label, and drops the request if it belongs to another
' company; GetSpecs runs only when the request passes that check. Spec HTML and custom-field HTML
' come from one shared CustomFields instance, so settings made for one render carry into the next.
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Namespace WJAPP.Emails
Public Class EmailRequest
    Inherits MobilePage


    Protected mlRequestKey As Long
    Protected mlCompanyKey As Long
    Protected mlClientKey As Long
    Protected mlRequestDefKey As Long
    Protected mlCustomFieldKey As Long
    Protected msRequestID As String
    Protected miStatus As Integer
    Protected miCancelled As Integer
    Protected mlEnteredByKey As Long
    Protected msRequestedBy As String
    Protected msNotifyEmail As String
    Protected msClient As String
    Protected msCampaignFullName As String
    Protected msStatusName As String
    Protected msRequestName As String
    Protected msSubject As String
    Protected msProjectDescription As String
    Protected msClientProjectNumber As String
    Protected mdtePRDueDate As String
    Protected msSpecs As String
    Protected mlApprovalStepUserKey As Long
    Protected mlApprovalStepKey As Long
    Protected mlAssignedUserKey As Long
    Protected mlDisplayOrder As Long
    Protected mdteDateActivated As String
    Protected mdteDueDate As String
    Protected mdteDateCompleted As String
    Protected miAction As Integer
    Protected msComments As String = ""
    Protected msLastComments As String = ""
    Protected miActiveUser As Integer
    Protected miCompletedUser As Integer
    Private rStep As DataRowView
    Private rRequest As DataRow
    Private msErrors As String
    Protected s As DBSession
    Protected rRight As Rights

    Private moCF As New CustomFields()
    Protected mlUserKey As Long
    Protected msEditLink As String = ""

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
        mlRequestKey = u.OverrideBlank(QS("RequestKey", False), 0, "")
        miAction = u.OverrideBlank(QS("Action", False), 0, "")

        ' Any zero key ends the load before the session exists, so GetData and GetSpecs are never
        ' reached and every field keeps its default.
        If mlUserKey = 0 Or mlCompanyKey = 0 Or mlRequestKey = 0 Then Exit Sub

        s = New DBSession
        s.Load("user", mlUserKey, False)
        rRight = New Rights(mlUserKey, True)


        Dim encryptedQS As String = u.Encrypt("aid=projects.request.edit&k=" & mlRequestKey, True, False, False)
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = "http://localhost/WJAPP?QS=" & encryptedQS
        Else
            msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?QS=" & encryptedQS
        End If

        GetData()
        ' GetData sets mlRequestKey to zero when the request's company differs from the session's,
        ' so spec sheets are loaded only for a request of the user's own company.
        If mlRequestKey = 0 Then Exit Sub
        GetSpecs()
    End Sub
    Private Sub GetData()
        Dim row As DataRow

        row = bi.GetProjectRequestRow(mlRequestKey)
        ' The company check comes before any field is copied, so a request from another company
        ' leaves every field at its default.
        If row.ItemArray.Length > 0 AndAlso u.OverrideNull(row.Item("CompanyKey"), 0) <> s.CompanyKey Then
            mlRequestKey = 0
            Exit Sub
        End If
        If row.ItemArray.Length > 0 Then
            mlRequestKey = u.OverrideNull(row.Item("RequestKey"), 0)
            mlCompanyKey = u.OverrideNull(row.Item("CompanyKey"), 0)
            mlClientKey = u.OverrideNull(row.Item("ClientKey"), 0)
            mlRequestDefKey = u.OverrideNull(row.Item("RequestDefKey"), 0)
            mlCustomFieldKey = u.OverrideNull(row.Item("CustomFieldKey"), 0)
            msRequestID = u.OverrideNull(row.Item("RequestID"), "")
            miStatus = u.OverrideNull(row.Item("Status"), 0)
            miCancelled = u.OverrideNull(row.Item("Cancelled"), 0)
            mlEnteredByKey = u.OverrideNull(row.Item("EnteredByKey"), 0)
            msRequestedBy = u.OverrideNull(row.Item("RequestedBy"), "")
            msNotifyEmail = u.OverrideNull(row.Item("NotifyEmail"), "")
            msSubject = u.OverrideNull(row.Item("Subject"), "")
            msClientProjectNumber = u.OverrideNull(row.Item("ClientProjectNumber"), "")
            msProjectDescription = u.OverrideNull(row.Item("ProjectDescription"), "")
            mdtePRDueDate = u.OverrideNull(row.Item("DueDate"), "")
            msRequestName = u.OverrideNull(row.Item("RequestName"), "")

            ' Status 1 is split by the cancelled flag: status 1 with Cancelled 1 shows
            ' "Cancelled", and with Cancelled 0 shows "Not Sent for Approval". A status or
            ' cancelled value outside the listed cases leaves msStatusName unset.
            Select Case miStatus
                Case 1
                    Select Case miCancelled
                        Case 0
                            msStatusName = "Not Sent for Approval"
                        Case 1
                            msStatusName = "Cancelled"
                    End Select
                Case 2
                    msStatusName = "Sent for Approval"
                Case 3
                    msStatusName = "Rejected"
                Case 4
                    msStatusName = "Approved"
            End Select
            msClient = u.OverrideNull(row.Item("CustomerID")) & " - " & u.OverrideNull(row.Item("CompanyName"))
            ' The campaign label is built only when both the ID and the name are non-empty; for
            ' example, ID "C12" and name "Spring" give "C12 - Spring".
            If u.OverrideNull(row.Item("CampaignID")) <> "" And u.OverrideNull(row.Item("CampaignName")) <> "" Then
                msCampaignFullName = u.OverrideNull(row.Item("CampaignID")) & " - " & u.OverrideNull(row.Item("CampaignName"))
            Else
                msCampaignFullName = ""
            End If

        Else
            ' Reached when the fetched row has no items, so none of the request fields are set.
            msErrors = d.ErrorsHTML()
        End If

    End Sub
    Private Sub GetSpecs()
        Dim dvSpecs As DataView
        Dim dr As DataRowView

        d.RemoveParameters()
        d.AddParameter("@Entity", "ProjectRequest")
        d.AddParameter("@EntityKey", mlRequestKey)
        dvSpecs = d.ExecuteDataView("sptSpecSheetGetList")

        ' Each spec row appends an HTML-encoded subject heading, an encoded description and its
        ' custom-field block to msSpecs, in list order.
        If d.Populated Then
            For Each dr In dvSpecs
                msSpecs &= "<h4 style=""margin-bottom: 5px;"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dr.Item("Subject"))) & "</h4><h5 style=""font-weight: normal; margin-top: 5px;"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dr.Item("Description"))) & "</h5>" & GetCF(dr)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Renders the request's own custom fields. Me.s is needed because the local s shadows the
    ''' session field. Because moCF is shared with GetCF, the widths and display mode set there stay
    ''' in effect if this runs after GetSpecs.
    ''' </summary>
    Protected Function GetHeaderCF() As String

        Dim s As String

        moCF.Session = Me.s
        moCF.ObjectFieldSetKey = u.OverrideBlank(mlCustomFieldKey, 0, "")
        moCF.getData(True)
        moCF.AddTableTags = True

        s = moCF.RenderForDisplay(Me.s, False, True)

        Return s

    End Function
    Protected Function GetCF(ByVal row As DataRowView) As String

        Dim s As String

        moCF.Session = Me.s
        moCF.ObjectFieldSetKey = u.OverrideNull(row.Item("CustomFieldKey"), 0)
        ' These width and display settings remain on the shared moCF after the call returns.
        moCF.LabelWidth = 600
        moCF.InputWidth = 600
        moCF.getData(True)
        moCF.AddTableTags = True
        moCF.DisplayMode = CustomFields.CMPDisplayMode.View
        s = moCF.RenderForDisplay(Me.s, False, True)

        Return s

    End Function
End Class
End Namespace
