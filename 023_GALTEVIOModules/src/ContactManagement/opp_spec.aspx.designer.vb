Namespace ContactManagement
Partial Public Class opp_spec

    '''<summary>
    '''tblDetail control.
    '''</summary>
    Protected tblDetail As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
End Namespace
