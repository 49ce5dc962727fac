Option Strict On
Option Explicit On

Namespace Root
Partial Public Class lookup_item
    
    '''<summary>
    '''PageFullList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageFullList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
