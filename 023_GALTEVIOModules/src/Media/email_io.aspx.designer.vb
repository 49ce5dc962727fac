Namespace Media
Partial Public Class email_io

    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''tblDetail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tblDetail As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
End Namespace
