Option Strict On
Option Explicit On


Namespace Purchasing
Partial Public Class check_selectprint

    '''<summary>
    '''SelectList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected SelectList As GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''DisplayList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected DisplayList As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
End Namespace
