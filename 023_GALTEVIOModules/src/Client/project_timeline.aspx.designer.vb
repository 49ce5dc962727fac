Namespace Client
Partial Public Class project_timeline

    '''<summary>
    '''PageList control.
    '''</summary>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
