Namespace Billing
Partial Public Class invoice_payment

    '''<summary>
    '''tblApply control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblApply As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''ApplyList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ApplyList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''tblApplied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblApplied As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''AppliedList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AppliedList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
