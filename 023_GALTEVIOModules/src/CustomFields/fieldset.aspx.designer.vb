Option Strict On
Option Explicit On


Namespace CustomFields
Partial Public Class fieldset
    
    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
