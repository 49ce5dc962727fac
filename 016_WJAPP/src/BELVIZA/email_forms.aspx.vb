Namespace WJAPP
#Region " Client Invoice Approval "

    Namespace Emails
        Public Class ClientInvoiceApproval
            Inherits Framework.MobilePage
            Protected dtInvoiceDetails As DataTable
            Protected mlInvoiceKey As Long
            Protected mlInvoiceTotalAmount As Double, mlUserKey As Long
            Protected msInvoiceNumber, msClientName, msCampaignFullName, msApprovedByName, msApprovalComments, msEditLink As String
            Protected miCulture As Short

            Public Sub New()
                MyBase.New()
                msCampaignFullName = ""
            End Sub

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

            Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

                'Put user code to initialize the page here
                mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey"), 0, "")

                Dim s As New GALTEVIO.Framework.DBSession
                s.Load("user", mlUserKey)
                miCulture = s.Culture

                Dim sQS As String = String.Empty
                sQS = "aid=approvals.invoices.list&k=" & mlInvoiceKey

                If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                    msEditLink = "http://localhost/WJAPP?" & sQS
                Else
                    msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?" & sQS
                End If

                GetData()
            End Sub

            Private Sub GetData()

                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", mlInvoiceKey)

                r = d.ExecuteDataRow("sptInvoiceGet")
                If d.Populated Then
                    msInvoiceNumber = u.OverrideNull(r("InvoiceNumber"), String.Empty)
                    msClientName = u.OverrideNull(r("ClientName"), String.Empty)
                    mlInvoiceTotalAmount = u.OverrideNull(r("InvoiceTotalAmount"), 0, 2)

                    msApprovalComments = u.OverrideNull(r("ApprovalComments"), String.Empty)
                    msApprovedByName = u.OverrideNull(r("ApprovedByName"), String.Empty)
                    If u.OverrideNull(r("CampaignKey"), 0) > 0 Then
                        msCampaignFullName = u.OverrideNull(r("CampaignID"), String.Empty) & " - " & u.OverrideNull(r("CampaignName"), String.Empty)
                    End If
                End If

                dtInvoiceDetails = d.ExecuteDataTable("sptInvoiceLineGetTree")

            End Sub
        End Class

        Public Class ClientInvoiceRejected
            Inherits Framework.MobilePage
            Protected dtInvoiceDetails As DataTable
            Protected mlInvoiceKey As Long
            Protected mlInvoiceTotalAmount As Double, mlUserKey As Long
            Protected msInvoiceNumber, msClientName, msCampaignFullName, msApprovedByName, msApprovalComments, msEditLink As String
            Protected miCulture As Short

            Public Sub New()
                MyBase.New()
                msCampaignFullName = ""
            End Sub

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

            Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

                'Put user code to initialize the page here
                mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey"), 0, "")

                Dim s As New GALTEVIO.Framework.DBSession
                s.Load("user", mlUserKey)
                miCulture = s.Culture

                Dim sQS As String = String.Empty
                sQS = "aid=approvals.invoices.list&k=" & mlInvoiceKey

                If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                    msEditLink = "http://localhost/WJAPP?" & sQS
                Else
                    msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?" & sQS
                End If

                GetData()
            End Sub

            Private Sub GetData()

                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", mlInvoiceKey)

                r = d.ExecuteDataRow("sptInvoiceGet")
                If d.Populated Then
                    msInvoiceNumber = u.OverrideNull(r("InvoiceNumber"), String.Empty)
                    msClientName = u.OverrideNull(r("ClientName"), String.Empty)
                    mlInvoiceTotalAmount = u.OverrideNull(r("InvoiceTotalAmount"), 0, 2)

                    msApprovalComments = u.OverrideNull(r("ApprovalComments"), String.Empty)
                    msApprovedByName = u.OverrideNull(r("ApprovedByName"), String.Empty)
                    If u.OverrideNull(r("CampaignKey"), 0) > 0 Then
                        msCampaignFullName = u.OverrideNull(r("CampaignID"), String.Empty) & " - " & u.OverrideNull(r("CampaignName"), String.Empty)
                    End If
                End If

                dtInvoiceDetails = d.ExecuteDataTable("sptInvoiceLineGetTree")

            End Sub
        End Class

        Public Class ClientInvoiceSubmit
            Inherits Framework.MobilePage
            Protected dtInvoiceDetails As DataTable
            Protected mlInvoiceKey As Long
            Protected mlInvoiceTotalAmount As Double, mlUserKey As Long
            Protected msInvoiceNumber, msClientName, msCampaignFullName, msApprovedByName, msApprovalComments, msEditLink As String
            Protected miCulture As Short

            Public Sub New()
                MyBase.New()
                msCampaignFullName = ""
            End Sub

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

            Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

                'Put user code to initialize the page here
                mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey"), 0, "")

                Dim s As New GALTEVIO.Framework.DBSession
                s.Load("user", mlUserKey)
                miCulture = s.Culture

                Dim sQS As String = String.Empty
                sQS = "aid=approvals.invoices.list&k=" & mlInvoiceKey

                If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                    msEditLink = "http://localhost/WJAPP?" & sQS
                Else
                    msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?" & sQS
                End If

                GetData()
            End Sub

            Private Sub GetData()

                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", mlInvoiceKey)

                r = d.ExecuteDataRow("sptInvoiceGet")
                If d.Populated Then
                    msInvoiceNumber = u.OverrideNull(r("InvoiceNumber"), String.Empty)
                    msClientName = u.OverrideNull(r("ClientName"), String.Empty)
                    mlInvoiceTotalAmount = u.OverrideNull(r("InvoiceTotalAmount"), 0, 2)

                    msApprovalComments = u.OverrideNull(r("ApprovalComments"), String.Empty)
                    msApprovedByName = u.OverrideNull(r("ApprovedByName"), String.Empty)
                    If u.OverrideNull(r("CampaignKey"), 0) > 0 Then
                        msCampaignFullName = u.OverrideNull(r("CampaignID"), String.Empty) & " - " & u.OverrideNull(r("CampaignName"), String.Empty)
                    End If
                End If

                dtInvoiceDetails = d.ExecuteDataTable("sptInvoiceLineGetTree")

            End Sub
        End Class

    End Namespace

#End Region


End Namespace
