' Wizard step that adds a spec sheet with custom fields to an existing request. RequestKey,
' FieldSetKey and an optional SpecSheetKey to copy come from the query string. On the first load
' GetData prefills the subject, either from the spec sheet being copied or from the field set's
' name. On a postback ReadForm runs, then Next calls Insert, which validates and saves through
' sptSpecSheetInsert before redirecting to add_request_finish.aspx. The custom fields control is
' loaded before the postback branch and rendered into msCustomFields at the end of Page_Load.
Imports System
Imports GALTEVIO
Imports GALTEVIO.Framework.Utility
Imports GALTEVIO.Framework.Controls
Imports System.Web.HttpContext


Namespace Requests

    Partial Class add_request_addspec
        Inherits GALTEVIO.Framework.Page

        Protected mlRequestKey As Long
        Protected mlCustomFieldKey As Long
        Protected msRequestID As String
        Protected miStatus As Integer
        Protected msSubject As String
        Protected msDescription As String
        Protected mdteReplyByDate As String
        Protected mdteDueDate As String
        Protected miPriority As Integer
        Protected mlEnteredByKey As Long
        Protected msRequestedBy As String
        Protected msNotifyEmail As String
        Protected msClientID As String

        Private mlFieldSetKey As Long
        Private mlSpecSheetKey As Long
        ''' <summary>
        ''' A new control is made on each request and released at the end of Page_Load. Its Session
        ''' has to be set before LoadCF calls GetData.
        ''' </summary>
        Private moCF As New GALTEVIO.Framework.Controls.CustomFields
        Private msPrefix As String
        Private mlNextNum As Long

        Protected msCustomFields As String
        Protected msRequestName As String
        Protected mlStepCount As Long


#Region "Windows Form Designer generated code"
        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub
        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub
#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            'Put user code to initialize the page here

            ClientVendorAllowed = True
            InitPage("client_pradd|pr_addrequests")

            ' The session is set here as well as in LoadCF, because LoadCF sets it only when a key
            ' is present. UpdateFromForm and RenderForInput run either way.
            moCF.Session = mcSession

            mlRequestKey = OverrideBlank(QS("RequestKey"), 0)
            mlFieldSetKey = OverrideBlank(QS("FieldSetKey"), 0)
            mlSpecSheetKey = OverrideBlank(QS("SpecSheetKey"), 0)

            ' This runs on every load because msRequestName feeds the breadcrumb on both the first
            ' load and postbacks.
            GetRequestInfo()

            ' mlCustomFieldKey is still 0 at this point, so this loads by FieldSetKey. When
            ' FieldSetKey is also 0, nothing is loaded.
            LoadCF()

            If IsPostBack Then

                ReadForm()

                Select Case msCommandButton

                    Case "Next"

                        Insert()
                        ' The redirect happens only when validation and the insert left no errors.
                        ' Otherwise the page is shown again with the posted subject and
                        ' description.
                        If ErrorCount = 0 Then
                            Response.Redirect(BuildLink("add_request_finish.aspx", "RequestKey=" & mlRequestKey))
                        End If

                    Case "Back"
                        ' Back goes to the same finish page as Next but saves nothing.
                        Response.Redirect(BuildLink("add_request_finish.aspx", "RequestKey=" & mlRequestKey))

                End Select
            Else
                ' The prefill runs only on the first load, so it never overwrites posted values.
                GetData()
            End If

            'set up toolbar
            With ctlFormTabs
                .Theme = mlTheme
                If mcSession.ClientVendorLogin Then
                    .CCSection = CCSection.Client
                Else
                    .CCSection = CCSection.Project
                End If
                .AddCrumb("New Request (" & msRequestName & ")", "")
            End With

            With ctlFormButtons
                .AddButton(" Back ")
                .AddButton(" Next ")
            End With
            AddSecondButton()
            AddField("RequestKey", mlRequestKey)
            AddField("FieldSetKey", mlFieldSetKey)

            ' The fields are rendered after any save attempt, and the control is then released.
            msCustomFields = moCF.RenderForInput

            moCF = Nothing

        End Sub

        Private Sub ReadForm()

            GetButton("Next", "CommandButton")
            msSubject = OverrideBlank(Request.Item("Subject"), "")
            msDescription = OverrideBlank(Request.Item("Description"), "")

        End Sub

        ''' <summary>
        ''' Validation also saves the custom field values through UpdateCF. Insert relies on this to
        ''' have mlCustomFieldKey set before it writes the spec sheet.
        ''' </summary>
        Private Function ValidateForm() As Boolean

            'validate form
            Required(msSubject, "A Subject is required")

            UpdateCF()

            'set return value
            If ErrorCount > 0 Then
                Return False
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Nothing is written unless ValidateForm passes. The spec sheet is tied to the request
        ''' through the entity "ProjectRequest" with the request key, the field set and the custom
        ''' field key from UpdateCF.
        ''' </summary>
        Private Sub Insert()

            If ValidateForm() Then

                'generate new ID
                mlNextNum += 1

                With moDBLocal
                    .RemoveParameters()
                    .AddParameter("@Entity", SqlDbType.VarChar, 50, "ProjectRequest")
                    .AddParameter("@EntityKey", SqlDbType.Int, 16, mlRequestKey)
                    .AddParameter("@FieldSetKey", SqlDbType.Int, 16, mlFieldSetKey)
                    .AddParameter("@CustomFieldKey", SqlDbType.Int, 16, mlCustomFieldKey)
                    .AddParameter("@Subject", SqlDbType.VarChar, 200, DBValue(msSubject))
                    ' The declared size is the text's own length, for example 0 for an empty
                    ' description.
                    .AddParameter("@Description", SqlDbType.Text, Len(msDescription), DBValue(msDescription))
                    .AddParameter("@UserKey", SqlDbType.Int, mcSession.UserKey)
                    .AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                    .ExecNonQuery("sptSpecSheetInsert")
                End With

            End If

        End Sub

        ''' <summary>
        ''' Loads the request row for mlRequestKey. A null StepCount becomes 0.
        ''' </summary>
        Private Sub GetRequestInfo()

            Dim oRow As DataRow

            With moDBLocal
                .RemoveParameters()
                .AddParameter("@RequestKey", mlRequestKey)

                oRow = .ExecuteDataRow("sptRequestGet")

            End With

            msRequestID = OverrideNull(oRow.Item("RequestID"))
            mlStepCount = OverrideNull(oRow.Item("StepCount"), 0)
            msRequestName = OverrideNull(oRow.Item("RequestName"))

        End Sub

        Private Sub LoadCF()
            ' Loads an existing custom field record when mlCustomFieldKey is set, otherwise the
            ' field set definition. With both keys at 0 it does nothing.
            If mlCustomFieldKey > 0 Or mlFieldSetKey > 0 Then
                With moCF
                    .Session = mcSession
                    .ObjectFieldSetKey = mlCustomFieldKey
                    If mlCustomFieldKey = 0 Then
                        .FieldSetKey = mlFieldSetKey
                    End If
                    .GetData()
                End With
            End If
        End Sub
        Private Sub UpdateCF()
            ' On success the key reported by the control is kept, so the spec sheet links to the
            ' saved values. On failure the control's ErrorString is added to the page errors.
            If moCF.UpdateFromForm() Then
                mlCustomFieldKey = moCF.ObjectFieldSetKey
            Else
                AppendError(moCF.ErrorString)
            End If
        End Sub

        Private Sub GetData()

            Dim oRow As DataRow

            With moDBLocal
                .RemoveParameters()
                ' Copy mode takes the subject, field set, description and custom field key from
                ' the source sheet. For example, "Widget spec" becomes "Copy of Widget spec".
                If mlSpecSheetKey > 0 Then
                    .AddParameter("@SpecSheetKey", mlSpecSheetKey)
                    oRow = .ExecuteDataRow("sptSpecSheetGet")
                    msSubject = "Copy of " & OverrideNull(oRow.Item("Subject"))
                    mlFieldSetKey = OverrideNull(oRow.Item("FieldSetKey"), 0)
                    msDescription = OverrideNull(oRow.Item("Description"))
                    mlCustomFieldKey = OverrideNull(oRow.Item("CustomFieldKey"), 0)
                    ' LoadCF runs again now that mlCustomFieldKey is known, so the copy loads the
                    ' source sheet's saved values instead of a blank field set.
                    LoadCF()
                Else
                    .AddParameter("@FieldSetKey", mlFieldSetKey)
                    oRow = .ExecuteDataRow("spCF_tFieldSetGet")
                    ' Without a source sheet, the subject defaults to the field set's name.
                    msSubject = OverrideNull(oRow.Item("FieldSetName"))
                End If
            End With

        End Sub

    End Class

End Namespace
