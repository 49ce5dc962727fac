Option Strict On
Option Explicit On


Namespace WJAPP
Partial Public Class unsubscribe

    '''<summary>
    '''frmUnsubscribe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmUnsubscribe As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''btnConfirmUnsubscribe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnConfirmUnsubscribe As Global.System.Web.UI.WebControls.Button
End Class
End Namespace
