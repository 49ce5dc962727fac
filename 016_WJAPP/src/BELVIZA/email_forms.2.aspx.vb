' Renders a form notification email. Page_Load checks the user, company and form keys from the
' query string, confirms the user's session company matches, picks a status message from Action
' and builds the edit link, then GetData loads the form row. GetData calls GetFormDefData only
' when the form is found, passing the definition key it just read. GetCF renders the form's custom
' fields read-only from the session and custom field key set by those steps, so it has real input
' only after a load that passed every early exit.
Imports GALTEVIO.Framework


Namespace WJAPP
Namespace Emails
Public Class EmailForm
    Inherits Framework.MobilePage


    Protected mlFormKey, mlFormDefKey, mlUserKey, mlCompanyKey As Long
    Protected miAction As Short
    Protected miLinkSource As Short
    Protected tblTime As HtmlControls.HtmlTable
    Protected msEditLink As String = ""
    Protected msLinks As String = ""
    Protected msMessage As String

    Protected msFormHeader As String
    Protected mlProjectKey As Long
    Protected mlTaskKey, mlFormNumber, mlAuthor As Long
    ''' <summary>
    ''' Dates are kept as strings, with an empty string as the OverrideNull substitute.
    ''' </summary>
    Protected mdteDateCreated, mdteDateClosed As String
    Protected mlAssignedTo As Long
    Protected msSubject, mdteDueDate As String
    Protected miPriority As Integer
    Protected mlCustomFieldKey As Long
    Protected mlContactCompanyKey As Long
    Protected msProjectNumber As String
    Protected msTaskID As String
    Protected msAuthorName As String
    Protected msContactCompanyName, msAssignedUser As String
    Protected msFormDefName, msFormName, msFormPrefix, msDescription As String
    Protected miWorkingLevel, miFormType, miActive, miOnlyAuthorCanClose, miOnlyAuthorEditDate, miOnlyAuthOrAssignCanEdit, miNotifyAssignee As Integer
    Protected miNotifyAuthorOnClose, miNotifyAuthorOnUpdate, miOnlyAuthorEdit As Integer
    Protected msDisplayColor As String
    Protected miCompleted As Short
    Protected mbFormClosed As Boolean
    Protected miCurrentCompleted As Short
    Protected msPriority As String

    Protected mlFieldSetKey As Long

    ''' <summary>
    ''' Rows returned by sptFormGet and sptFormDefGetDetails for the current request.
    ''' </summary>
    Dim rForm, rFormDef As DataRow
    Dim msErrors As String
    ''' <summary>
    ''' s is only created once all three keys are non-zero; GetFormDefData and GetCF read from it,
    ''' so they must run after that point.
    ''' </summary>
    Protected s As DBSession
    Protected rRight As Rights
    Private moCF As New CustomFields

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
        miAction = u.OverrideBlank(QS("Action"), 0)

        mlFormKey = u.OverrideBlank(QS("FormKey"), 0)
        ' A 0 key in any of the three ends Page_Load before any data is loaded, leaving msEditLink
        ' empty and msMessage unset.
        If mlUserKey = 0 Or mlCompanyKey = 0 Or mlFormKey = 0 Then
            Exit Sub
        End If

        s = New DBSession
        s.Load("user", mlUserKey)

        'Make sure they belong to the same company
        If Not mlCompanyKey = s.CompanyKey Then Exit Sub

        ' Any Action other than 1, 2 or 3 leaves msMessage unset.
        Select Case miAction
            Case 1
                msMessage = "This form has been updated"
            Case 2
                msMessage = "This form has been completed"
            Case 3
                msMessage = "This form has been reopened"
        End Select

        If mlUserKey = 0 Or mlCompanyKey = 0 Or mlFormKey = 0 Then
            Exit Sub
        End If

        s = New DBSession
        s.Load("user", mlUserKey)
        rRight = New Rights(mlUserKey)

        ' Unlike the billing links, this one carries no &a= auth token, only the encrypted action
        ' id and form key.
        Dim sQS As String = u.Encrypt("aid=user.forms.edit&k=" & mlFormKey)

        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = "http://localhost/WJAPP?QS=" & sQS
        Else
            msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?QS=" & sQS
        End If

        ' GetData runs last, after s is loaded, because the definition lookup inside it passes
        ' s.UserKey.
        GetData()

    End Sub


    Private Sub GetData()

        d.RemoveParameters()
        d.AddParameter("@FormKey", mlFormKey)
        rForm = d.ExecuteDataRow("sptFormGet")

        ' When sptFormGet returns nothing, msErrors takes d.ErrorsHTML and no definition data is
        ' read, so every form field keeps its default.
        If d.Populated Then

            ' Key and flag columns pass 0 as the OverrideNull substitute and text or date columns
            ' an empty string; ProjectNumber, TaskID and AuthorName pass none.
            mlFormKey = u.OverrideNull(rForm("FormKey"), 0)
            mlFormDefKey = u.OverrideNull(rForm("FormDefKey"), 0)
            msProjectNumber = u.OverrideNull(rForm("ProjectNumber"))
            msTaskID = u.OverrideNull(rForm("TaskID"))
            mlFormNumber = u.OverrideNull(rForm("FormNumber"), 0)
            mlAuthor = u.OverrideNull(rForm("Author"), 0)
            msAuthorName = u.OverrideNull(rForm("AuthorName"))

            mdteDateCreated = u.OverrideNull(rForm("DateCreated"), "")

            mdteDateClosed = u.OverrideNull(rForm("DateClosed"), "")

            mlAssignedTo = u.OverrideNull(rForm("AssignedTo"), 0)
            msSubject = u.OverrideNull(rForm("Subject"), "")

            mdteDueDate = u.OverrideNull(rForm("DueDate"), "")
            miPriority = u.OverrideNull(rForm("Priority"), 0)
            mlProjectKey = u.OverrideNull(rForm("ProjectKey"), 0)
            mlCustomFieldKey = u.OverrideNull(rForm("CustomFieldKey"), 0)
            mlContactCompanyKey = u.OverrideNull(rForm("ContactCompanyKey"), 0)
            msContactCompanyName = u.OverrideNull(rForm("ContactCompanyName"), "")

            msAssignedUser = u.OverrideNull(rForm("AssignedUserName"), "")

            ' Priority 1 maps to High, 2 to Medium, 3 to Low; any other value leaves msPriority
            ' unset.
            Select Case miPriority
                Case 1
                    msPriority = "High"
                Case 2
                    msPriority = "Medium"
                Case 3
                    msPriority = "Low"
            End Select


            ' Only reached with a populated form row, so mlFormDefKey here comes from that row.
            GetFormDefData()
        Else
            msErrors = d.ErrorsHTML
        End If


    End Sub

    Private Sub GetFormDefData()

        d.RemoveParameters()
        d.AddParameter("@FormDefKey", SqlDbType.Int, mlFormDefKey)
        d.AddParameter("@UserKey", s.UserKey)
        rFormDef = d.ExecuteDataRow("sptFormDefGetDetails")

        ' A Nothing row returns before d.Populated is checked, so every definition field keeps its
        ' prior value.
        If rFormDef Is Nothing Then
            Exit Sub
        End If

        If d.Populated Then

            msFormName = u.OverrideNull(rFormDef("FormName"), "")
            msFormPrefix = u.OverrideNull(rFormDef("FormPrefix"), "")
            msDescription = u.OverrideNull(rFormDef("Description"), "")
            miWorkingLevel = u.OverrideNull(rFormDef("WorkingLevel"), 0)
            miFormType = u.OverrideNull(rFormDef("FormType"), 0)
            miActive = u.OverrideNull(rFormDef("Active"), 0)
            miOnlyAuthorCanClose = u.OverrideNull(rFormDef("OnlyAuthorCanClose"), 0)
            miOnlyAuthorEditDate = u.OverrideNull(rFormDef("OnlyAuthorEditDate"), 0)
            miOnlyAuthOrAssignCanEdit = u.OverrideNull(rFormDef("OnlyAuthOrAssignCanEdit"), 0)
            miNotifyAssignee = u.OverrideNull(rFormDef("NotifyAssignee"), 0)
            miNotifyAuthorOnClose = u.OverrideNull(rFormDef("NotifyAuthorOnClose"), 0)
            miNotifyAuthorOnUpdate = u.OverrideNull(rFormDef("NotifyAuthorOnUpdate"), 0)
            miOnlyAuthorEdit = u.OverrideNull(rFormDef("OnlyAuthorEdit"), 0)

            ' mlFieldSetKey is read here, but GetCF takes its field set key from mlCustomFieldKey
            ' on the form row.
            mlFieldSetKey = u.OverrideNull(rFormDef("FieldSetKey"), 0)
        End If

    End Sub

    Protected Function GetCF() As String
        moCF.Session = s
        ' The field set comes from the form's CustomFieldKey, which stays 0 if GetData never found
        ' the form.
        moCF.ObjectFieldSetKey = u.OverrideBlank(mlCustomFieldKey, 0)
        moCF.LabelWidth = 600
        moCF.InputWidth = 600
        moCF.getData(False)
        moCF.AddTableTags = True
        moCF.DisplayMode = GALTEVIO.Framework.CustomFields.CMPDisplayMode.ReadOnlybyDB

        ' The render result is returned as-is, using the session s loaded in Page_Load, so GetCF
        ' needs Page_Load to have passed its key checks.
        Return moCF.RenderForDisplay(s, False, True)
    End Function
End Class
End Namespace
End Namespace
