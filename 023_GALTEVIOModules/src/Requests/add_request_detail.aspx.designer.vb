Option Strict On
Option Explicit On


Namespace Requests
Partial Public Class add_request_detail

    '''<summary>
    '''Control trClientID.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trClientID As Global.System.Web.UI.HtmlControls.HtmlTableRow
End Class
End Namespace
