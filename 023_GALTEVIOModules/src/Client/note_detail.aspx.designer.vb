Namespace Client
Partial Public Class note_detail

    '''<summary>
    '''AttList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AttList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''NotifyList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected NotifyList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
