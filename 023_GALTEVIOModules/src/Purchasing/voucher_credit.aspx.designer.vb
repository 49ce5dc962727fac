Option Strict On
Option Explicit On

Namespace Purchasing
Partial Public Class voucher_credit

    '''<summary>
    '''tblApply control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tblApply As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''ApplyList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ApplyList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''tblApplied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tblApplied As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''AppliedList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected AppliedList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''ApplyErrorBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ApplyErrorBox As Global.GALTEVIO.Framework.Controls.ErrorBox

    '''<summary>
    '''AppliedErrorBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected AppliedErrorBox As Global.GALTEVIO.Framework.Controls.ErrorBox
End Class
End Namespace
