Option Strict On
Option Explicit On


Namespace Billing
Partial Public Class worksheet_tm

    '''<summary>
    '''trExpanded control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trExpanded As Global.System.Web.UI.HtmlControls.HtmlTableRow
End Class
End Namespace
