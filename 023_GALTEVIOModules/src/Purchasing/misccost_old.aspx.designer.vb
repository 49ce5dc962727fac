Option Strict On
Option Explicit On


Namespace Purchasing
Partial Public Class misccost_old

    '''<summary>
    '''PageList control.
    '''</summary>
    Protected PageList As GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''tblItems control.
    '''</summary>
    Protected tblItems As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
End Namespace
