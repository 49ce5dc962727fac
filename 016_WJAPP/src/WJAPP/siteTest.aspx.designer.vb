Option Strict On
Option Explicit On


Namespace WJAPP
Partial Public Class siteTest

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
End Namespace
