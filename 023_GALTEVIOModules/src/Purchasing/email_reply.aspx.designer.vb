Namespace Purchasing
Partial Public Class email_reply

    '''<summary>
    '''DtlList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DtlList As GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
