Option Strict On
Option Explicit On

Namespace Requests
Partial Public Class add_request_finish

    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''TypeList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected TypeList As GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
