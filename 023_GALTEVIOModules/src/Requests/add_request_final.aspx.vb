' Final wizard page. It loads the request named by RequestKey, shows its name in the breadcrumb,
' and offers Close Window, which on a postback registers a close script. GetRequestInfo sends the
' user to request.aspx when the request is missing. When the session has the "chargecodes"
' customization, it sends the user to add_request_chargecodes.aspx unless the allocated percentage
' totals exactly 100.
Imports GALTEVIO.Framework.Utility
Imports GALTEVIO.Framework.Controls
Imports System.Web.HttpContext

Namespace Requests

    Public Class add_request_final
        Inherits GALTEVIO.Framework.ReportPage

        Protected mlRequestKey As Long
        Protected msRequestName As String
        Protected mlRequestDefKey As Long
        Protected msRequestID As String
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

            ' The close script is added before the request is loaded, so a close postback still
            ' runs GetRequestInfo and any of its redirects.
            If IsPostBack Then

                GetButton("Save", "CommandButton")
                Select Case msCommandButton
                    Case "Close Window"
                        AddCloseScript()
                End Select

            End If


            ' A blank RequestKey becomes 0.
            mlRequestKey = OverrideBlank(QS("RequestKey"), 0)

            GetRequestInfo()

            'set up toolbar
            ctlFormButtons.AddButton("Close Window")

            With ctlFormTabs
                .Theme = mlTheme
                If mcSession.ClientVendorLogin Then
                    .CCSection = CCSection.Client
                Else
                    .CCSection = CCSection.Project
                End If
                .AddCrumb("New Request (" & msRequestName & ")", "")
            End With

            AddField("RequestKey", mlRequestKey)

        End Sub

        Private Sub GetRequestInfo()

            Dim oRow As DataRow

            With moDBLocal
                .RemoveParameters()
                .AddParameter("@RequestKey", mlRequestKey)

                oRow = .ExecuteDataRow("sptRequestGet")

                ' Response.Redirect with one argument ends the response, so the column reads below
                ' are never reached for a missing request.
                If Not .Populated Then  'not found
                    Response.Redirect("request.aspx")
                End If

            End With

            msRequestID = OverrideNull(oRow.Item("RequestID"))
            mlRequestDefKey = OverrideNull(oRow.Item("RequestDefKey"), 0)
            mlStepCount = OverrideNull(oRow.Item("StepCount"), 0)
            msRequestName = OverrideNull(oRow.Item("RequestName"))

            ' The charge code check runs on every load, postbacks included, so this page cannot be
            ' completed until the allocations add up.
            If mcSession.HasCustomization("chargecodes") Then
                With moDBLocal
                    .RemoveParameters()
                    .AddParameter("@Entity", "tRequest")
                    .AddParameter("@EntityKey", mlRequestKey)
                    oRow = .ExecuteDataRow("sptCBCodePercentGetTotal")
                    ' A missing total row and any total other than 100 both send the user back. A
                    ' null Allocated counts as 0, so for example 0, 99.5 or 100.5 redirect and
                    ' only 100 stays.
                    If oRow Is Nothing Then
                        Response.Redirect(BuildLink("add_request_chargecodes.aspx", "RequestKey=" & mlRequestKey))
                    Else
                        If OverrideNull(oRow("Allocated"), 0.00, 2) <> 100.0 Then
                            Response.Redirect(BuildLink("add_request_chargecodes.aspx", "RequestKey=" & mlRequestKey))
                        End If
                    End If
                End With
            End If

        End Sub

    End Class
End Namespace
