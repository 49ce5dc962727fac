Option Strict On
Option Explicit On


Namespace Requests
Partial Public Class request_approval
    
    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageList As Global.GALTEVIO.Framework.Controls.DataGrid
    
    '''<summary>
    '''trEnableRouting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trEnableRouting As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''trRequireAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trRequireAll As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''trDaysToApprove control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trDaysToApprove As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''tblEditForm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tblEditForm As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
End Namespace
