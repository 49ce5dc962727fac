Option Strict On
Option Explicit On


Namespace Billing
Partial Public Class invoice_cc

    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
