Option Strict On
Option Explicit On


Namespace Mobile
Partial Public Class approvals

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''MobileHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MobileHeader As Global.GALTEVIO.Modules.Mobile.header

    '''<summary>
    '''trInvoice control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trInvoice As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''InvoiceList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents InvoiceList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trTime As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''TimeList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TimeList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trExpense control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trExpense As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''ExpenseList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ExpenseList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trProjApproval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trProjApproval As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''ProjApprovalList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ProjApprovalList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trQuoteReply control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trQuoteReply As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''QuoteReplyList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents QuoteReplyList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trPO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trPO As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''POList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents POList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trIO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trIO As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''IOList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IOList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trBC control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trBC As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''BCList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BCList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trVoucher control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trVoucher As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''VoucherList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VoucherList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trProjRequest control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trProjRequest As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''ProjRequestList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ProjRequestList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trEstimate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trEstimate As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''EstimateList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EstimateList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trChangeOrder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trChangeOrder As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''ChangeOrderList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChangeOrderList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trBWR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trBWR As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''BWRList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BWRList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trBWA control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trBWA As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''BWAList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BWAList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trMM control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trMM As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''MMList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MMList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trOM control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trOM As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''OMList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OMList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
