Option Strict On
Option Explicit On


Namespace Project
Partial Public Class setup_chargecodes

    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
