Namespace Purchasing
Partial Public Class voucher_recurring

    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''tblCreate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tblCreate As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''tblList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tblList As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
End Namespace
