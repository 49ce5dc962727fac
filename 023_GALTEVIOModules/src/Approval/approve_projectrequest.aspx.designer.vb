Option Strict On
Option Explicit On


Namespace Approval
Partial Public Class approve_projectrequest
    
    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid
    
    '''<summary>
    '''Attachments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected Attachments As Global.GALTEVIO.Framework.Controls.DataGrid
    
    '''<summary>
    '''trAttachments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trAttachments As Global.System.Web.UI.HtmlControls.HtmlTableRow
End Class
End Namespace
