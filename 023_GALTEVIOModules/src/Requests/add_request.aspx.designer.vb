Option Strict On
Option Explicit On


Namespace Requests

    Partial Public Class add_request

        '''<summary>
        '''PageList control.
        '''</summary>
        Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid
    End Class
End Namespace
