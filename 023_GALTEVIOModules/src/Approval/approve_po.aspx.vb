' Shows one purchase order that is waiting for approval and lets the user approve or reject it.
' Page_Load takes the key from the query string. On a postback it re-reads the posted comments and
' key, then checks that the order still belongs to s.CompanyKey with status 2 before calling
' Approve or Reject. Every request then builds the buttons and tabs, loads the header through
' GetData, the custom fields through LoadCF, and the detail and spec sheet grids through GetList
' and GetSpecList. CloseForm only queues a window.close script, so the code after each of its
' calls keeps running to the end of the request.
Namespace Approval

    Public Class approve_po

        Inherits GALTEVIO.Framework.ReportPage

        ' *****************************************************************************
        ' PageName: approve_po
        ' *****************************************************************************

        '***************************************************
        'Declare page level variables for fields
        '***************************************************

        Protected mlPurchaseOrderKey As Long
        ''' <summary>
        ''' Header values copied from the sptPurchaseOrderGet row in GetData; date fields are held
        ''' as strings, and null columns become 0 or an empty string.
        ''' </summary>
        Protected mlCompanyKey As Long
        Protected miPOKind As Integer
        Protected mlPurchaseOrderTypeKey As Long
        Protected msPurchaseOrderNumber As String
        Protected mlProjectKey As Long
        Protected mlTaskKey As Long
        Protected mlItemKey As Long
        Protected mlVendorKey As Long
        Protected msContact As String
        Protected mdteDateCreated As String
        Protected mdtePODate As String
        Protected mdteDueDate As String
        Protected msOrderedBy As String
        Protected mlRevision As Long
        Protected mdteApprovedDate As String
        Protected mlApprovedByKey As Long
        Protected msApprovalComments As String
        Protected miStatus As Integer
        Protected miClosed As Integer
        Protected miPrinted As Integer
        Protected miDownloaded As Integer
        Protected mdteDateAdded As String
        Protected mdteDateUpdated As String
        Protected mlLastUpdateBy As Long
        Protected mlCustomFieldKey As Long
        Protected mlHeaderTextKey As Long
        Protected mlFooterTextKey As Long
        Protected mlClassKey As Long

        Protected msVendorID As String
        Protected msVendorName As String
        Protected msProjectNumber As String
        Protected msTaskID As String
        Protected msItemID As String
        Protected msClassID As String
        Protected msLastUpdateBy As String
        Protected msPurchaseOrderType As String
        Protected msApprovedByName As String
        ''' <summary>
        ''' Filled from the TotalCost, BillableCost and AppliedCost columns of the same row.
        ''' </summary>
        Protected mcNetAmount As Double
        Protected mcGrossAmount As Double
        Protected mcAppliedNet As Double

        ''' <summary>
        ''' LoadCF picks which field set this object reads, and Page_Load renders it into
        ''' msCustomFields for display.
        ''' </summary>
        Protected moCF As New GALTEVIO.Framework.Controls.CustomFields
        Protected SpecList As Framework.Controls.DataGrid

        Protected msCustomFields As String
        Protected PageList As GALTEVIO.Framework.Controls.DataGrid

        Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable

        ' Current User
        Protected mlUserKey As Long
        Protected miAction As Integer
        Protected msMessage As String
        Protected msEditLink As String
        ''' <summary>
        ''' True when the mobile query value is anything but 0; the tab strip is then hidden instead
        ''' of themed.
        ''' </summary>
        Protected mbMobile As Boolean

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            '
            ' Required by the Web Form Designer
            '
            InitializeComponent()
        End Sub

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            InitPage()

            'assign the security value to the ClassFields object
            'set current security access to the ClassFields object
            moCF.Session = s

            ' A blank or missing mobile value is replaced by 0 before the comparison, so it gives
            ' the normal layout.
            mbMobile = u.OverrideBlank(Request.QueryString("mobile"), 0, "") <> 0

            mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0)
            f.platinumRedirect(s.CompanyKey, Response, GALTEVIO.Framework.Functions.redirectEntity.PurchaseOrder, mlPurchaseOrderKey, True, "")
            ' A zero key queues the window to close, but Page_Load still carries on with key 0.
            If mlPurchaseOrderKey = 0 Then
                CloseForm()
            End If


            ' ReadForm replaces the key with the posted hidden PurchaseOrderKey field that
            ' AddField wrote at the end of the previous load.
            If IsPostBack Then
                ReadForm()

                Select Case msCommandButton

                    ' IsPendingForCompany reads the order again at click time, so an order another
                    ' user already handled, or one from another company, is left unchanged; the
                    ' window closes in every case.
                    Case "Approve"
                        If IsPendingForCompany() Then
                            Approve()
                        End If
                        CloseForm()
                    Case "Reject"
                        If IsPendingForCompany() Then
                            Reject()
                        End If
                        CloseForm()

                End Select

            End If

            ' The buttons are added on every request, and the status line shows whatever msStatus
            ' the approve or reject path set.
            With ctlFormButtons
                .AddButton(" Approve ")
                .AddButton(" Reject ")
                .StatusMsg = msStatus
            End With
            With ctlFormTabs
                If mbMobile Then
                    .Visible = False
                Else
                    .Theme = CShort(mlTheme)
                    .CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
                    .AddCrumb("PO", "")
                End If
            End With
            AddSecondButton()

            ' This runs after any approve or reject. It therefore reads the new status, which is
            ' not 2, and queues CloseForm once more.
            GetData()
            LoadCF()
            msCustomFields = moCF.RenderForDisplay(s, False)

            GetList()
            GetSpecList()

            ' Written on every load so that the next postback can recover the key through
            ' ReadForm.
            AddField("PurchaseOrderKey", mlPurchaseOrderKey)


        End Sub

        ''' <summary>
        ''' Registers the script under the name WindowClose. The current request is not stopped.
        ''' </summary>
        Private Sub CloseForm()
            AddScript("WindowClose", "window.close();")
        End Sub

        Private Sub ClearForm()

        End Sub

        ''' <summary>
        ''' Comments come from the posted ApprovalComments field, and a blank value becomes an empty
        ''' string. Approve and Reject use it to build their text.
        ''' </summary>
        Private Sub ReadForm()
            GetButton("Save", "CommandButton")

            ' Read the Hidden Fields
            '*****************************************************************
            msApprovalComments = u.OverrideBlank(Request("ApprovalComments"), "")
            mlPurchaseOrderKey = u.OverrideBlank(Request("PurchaseOrderKey").ToString, 0)

        End Sub

        ''' <summary>
        ''' Returns True only when u.ErrorCount is zero.
        ''' </summary>
        Private Function ValidateForm() As Boolean
            If u.ErrorCount > 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        Private Sub Cancel()
            CloseForm()
        End Sub

        ''' <summary>
        ''' Returns False when sptPurchaseOrderGet returns no row. Otherwise it returns True only
        ''' when the row's CompanyKey equals s.CompanyKey and its Status is 2, with nulls read as 0.
        ''' For example, company 7 with status 2 and s.CompanyKey 7 gives True, while the same order
        ''' at status 4 gives False.
        ''' </summary>
        Private Function IsPendingForCompany() As Boolean
            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
            Dim lrowPO As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
            If Not d.Populated OrElse lrowPO Is Nothing Then
                Return False
            End If
            Return u.OverrideNull(lrowPO("CompanyKey"), 0) = s.CompanyKey AndAlso u.OverrideNull(lrowPO("Status"), 0) = 2
        End Function

        Private Sub GetData()

            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)

            row = d.ExecuteDataRow("sptPurchaseOrderGet")

            If d.Populated Then
                ' When the order belongs to another company, the fields keep their defaults.
                ' miStatus therefore stays 0, and the status check below queues a second close.
                If row("CompanyKey") <> s.CompanyKey Then
                    msStatus = "No Data Returned"
                    CloseForm()
                Else
                    '****************************************************************
                    'This is where we assign the data to the class variables
                    '****************************************************************
                    mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
                    mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
                    ' The kind is fixed at 1 rather than read from the row.
                    miPOKind = 1
                    mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
                    msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
                    ' An order with no type name is shown as General.
                    msPurchaseOrderType = u.OverrideNull(row("PurchaseOrderTypeName"), "General")
                    ' Joins the project number and name. If both are null the text is just " - ".
                    msProjectNumber = u.OverrideNull(row("ProjectNumber")) & " - " & u.OverrideNull(row("ProjectName"))
                    msTaskID = u.OverrideNull(row("TaskID"))
                    msItemID = u.OverrideNull(row("ItemID"))
                    msClassID = u.OverrideNull(row("ClassID"))
                    msVendorID = u.OverrideNull(row("VendorID"))
                    msVendorName = u.OverrideNull(row("CompanyName"))
                    mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
                    msContact = u.OverrideNull(row("Contact"), "")
                    mdteDateCreated = u.OverrideNull(row("DateCreated"), "")
                    mdtePODate = u.OverrideNull(row("PODate"), "")
                    mdteDueDate = u.OverrideNull(row("DueDate"), "")
                    msOrderedBy = u.OverrideNull(row("OrderedBy"), "")
                    mlRevision = u.OverrideNull(row("Revision"), 0)
                    mdteApprovedDate = u.OverrideNull(row("ApprovedDate"), "")
                    mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
                    msApprovedByName = u.OverrideNull(row("ApprovedByName"))
                    msApprovalComments = u.OverrideNull(row("ApprovalComments"), "")
                    miStatus = u.OverrideNull(row("Status"), 0)
                    miClosed = u.OverrideNull(row("Closed"), 0)
                    miPrinted = u.OverrideNull(row("Printed"), 0)
                    miDownloaded = u.OverrideNull(row("Downloaded"), 0)
                    mdteDateAdded = u.OverrideNull(row("DateAdded"), "")
                    mdteDateUpdated = u.OverrideNull(row("DateUpdated"), "")
                    mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
                    mlHeaderTextKey = u.OverrideNull(row("HeaderTextKey"), 0)
                    mlFooterTextKey = u.OverrideNull(row("FooterTextKey"), 0)
                    mcNetAmount = u.OverrideNull(row("TotalCost"), 0, 2)
                    mcGrossAmount = u.OverrideNull(row("BillableCost"), 0, 2)
                    mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0, 2)
                End If
                ' Any status other than 2 closes the window, including the status that this
                ' request's own Approve or Reject just wrote.
                If miStatus <> 2 Then
                    ' Make sure no one else has already approved this PO
                    CloseForm()
                End If

            Else
                CloseForm()

            End If

        End Sub

        ''' <summary>
        ''' Binds the order's detail lines from sptPurchaseOrderDetailGetList to PageList, passing
        ''' the page theme and s to the grid before binding.
        ''' </summary>
        Private Sub GetList()

            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
            PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderDetailGetList")
            PageList.Theme = mlTheme
            PageList.s = s
            PageList.DataBind()


        End Sub

        ''' <summary>
        ''' Lists the spec sheets linked to entity PO with this order's key, then disposes the grid
        ''' once it is bound.
        ''' </summary>
        Private Sub GetSpecList()
            d.RemoveParameters(False)
            d.AddParameter("@EntityKey", mlPurchaseOrderKey, 0, 0)
            d.AddParameter("@Entity", "PO", 0, 0)
            SpecList.DataSource = d.ExecuteDataView("sptSpecSheetLinkGetList")
            SpecList.DataBind()
            SpecList.Dispose()
        End Sub

        ''' <summary>
        ''' Chooses a field set. A nonzero CustomFieldKey on the order is used directly. Otherwise a
        ''' positive type key looks up that type's HeaderFieldSetKey. When both keys are 0,
        ''' moCF.GetData runs with neither key set here.
        ''' </summary>
        Private Sub LoadCF()
            Dim orowPOType As DataRow

            moCF.Session = s
            If mlCustomFieldKey = 0 Then
                If mlPurchaseOrderTypeKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
                    orowPOType = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
                    ' A null HeaderFieldSetKey on the type becomes 0.
                    moCF.FieldSetKey = u.OverrideNull(orowPOType("HeaderFieldSetKey"), 0)
                End If
            Else
                moCF.ObjectFieldSetKey = mlCustomFieldKey
            End If

            moCF.GetData()

        End Sub

        ''' <summary>
        ''' Writes status 4 with s.UserKey as approver, together with the comments. It then re-reads
        ''' the order to get its number and creator for the event log and the email.
        ''' </summary>
        Private Sub Approve()

            ' Change the Status - we need to do by Stored Proc!
            Dim txtReceipt As String = ""
            Dim lsPurchaseOrderNumber As String = ""

            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
            d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4, 0, 0)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
            d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
            d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

            ' Picked up by ctlFormButtons.StatusMsg later in Page_Load.
            msStatus = "(Approved)"

            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
            Dim lrowPO As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
            lsPurchaseOrderNumber = u.OverrideNull(lrowPO("PurchaseOrderNumber"))

            ' For example, order 1001 with comments "ok" gives "Purchase Order 1001 was approved
            ' with comments: ok". Empty comments give "Purchase Order 1001 was approved."
            If msApprovalComments.Length > 0 Then
                txtReceipt = "Purchase Order " & lsPurchaseOrderNumber & " was approved with comments: " & msApprovalComments
            Else
                txtReceipt = "Purchase Order " & lsPurchaseOrderNumber & " was approved."
            End If
            ' Records the approval against the order key, using the receipt text and the order
            ' number.
            f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Approved", 0, txtReceipt, lsPurchaseOrderNumber, "", 0)


            ' The creator is notified only when CreatedByKey is positive and is not the approving
            ' user. And evaluates both sides, so each call to OverrideNull runs.
            If u.OverrideNull(lrowPO("CreatedByKey"), 0) > 0 And u.OverrideNull(lrowPO("CreatedByKey"), 0) <> s.UserKey Then

                Dim lsEmailTo As String = ""
                Dim lrowUser As DataRow = f.GetUserRow(lrowPO("CreatedByKey"))

                If Not IsNothing(lrowUser) Then
                    lsEmailTo = u.OverrideNull(lrowUser("Email"))
                    If lsEmailTo.Length > 0 Then
                        Dim loEmail As New GALTEVIO.Framework.SMTP(s, Nothing)
                        ' The mail body comes from email_po.aspx with Action=2. Mail is sent only
                        ' when the creator has a non-empty email address and GetBodyFromPage
                        ' returns True.
                        If loEmail.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
                            loEmail.AddTo(lrowUser("Email"), "")
                            loEmail.Subject = "Your Purchase Order has been approved"
                            ' The approver's own address is the sender. A blank address falls back
                            ' to the system address.
                            loEmail.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
                            loEmail.SendMail("", "", 0)
                        End If
                    End If
                End If

            End If


        End Sub

        ''' <summary>
        ''' Writes status 3 with s.UserKey and the comments. Unlike Approve, it logs no event. It
        ''' then re-reads the order to notify its creator with Action=3, under the same creator and
        ''' address conditions as Approve.
        ''' </summary>
        Private Sub Reject()

            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey, 0, 0)
            d.AddParameter("@Status", 3, 0, 0)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
            d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
            d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

            ' Shown in the status line that is built later in Page_Load.
            msStatus = "(Rejected)"

            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
            Dim lrowPO As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")

            ' Skips the mail when there is no creator key or when the creator is the rejecting
            ' user.
            If u.OverrideNull(lrowPO("CreatedByKey"), 0) > 0 And u.OverrideNull(lrowPO("CreatedByKey"), 0) <> s.UserKey Then

                Dim lsEmailTo As String = ""
                Dim lrowUser As DataRow = f.GetUserRow(lrowPO("CreatedByKey"))

                If Not IsNothing(lrowUser) Then
                    lsEmailTo = u.OverrideNull(lrowUser("Email"))
                    If lsEmailTo.Length > 0 Then
                        Dim loEmail As New GALTEVIO.Framework.SMTP(s, Nothing)
                        ' The mail is sent only when GetBodyFromPage returns True for the
                        ' rejection link.
                        If loEmail.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=3&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
                            loEmail.AddTo(lrowUser("Email"), "")
                            loEmail.Subject = "Your Purchase Order has been rejected"
                            loEmail.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
                            loEmail.SendMail("", "", 0)
                        End If
                    End If
                End If
            End If

        End Sub

    End Class

End Namespace
