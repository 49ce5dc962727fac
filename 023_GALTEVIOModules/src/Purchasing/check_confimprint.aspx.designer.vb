Option Strict On
Option Explicit On


Namespace Purchasing
Partial Public Class check_confimprint

    '''<summary>
    '''SelectList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected SelectList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
