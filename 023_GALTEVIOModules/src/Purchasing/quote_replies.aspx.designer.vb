Option Strict On
Option Explicit On

Namespace Purchasing
Partial Public Class quote_replies

    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''PageListMultiple control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageListMultiple As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''DtlList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DtlList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''AttList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AttList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''ReplyAttList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ReplyAttList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
