Namespace Billing
Partial Public Class worksheet_ff

    '''<summary>
    '''TaskList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected TaskList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''ServiceList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ServiceList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''ItemList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ItemList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''BillingItemList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected BillingItemList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''InvoiceList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected InvoiceList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''Snapshot control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected Snapshot As Global.GALTEVIO.Modules.CommonPages.snapshot_project

    '''<summary>
    '''BillingSchedule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected BillingSchedule As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''tblBillingSchedule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tblBillingSchedule As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
End Namespace
