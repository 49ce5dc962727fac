Option Strict On
Option Explicit On


Namespace Requests

    Partial Public Class add_request_addspec

        '''<summary>
        '''trClientID control.
        '''</summary>
        Protected trClientID As Global.System.Web.UI.HtmlControls.HtmlTableRow
    End Class
End Namespace
