Option Strict On
Option Explicit On


Namespace Admin
Partial Public Class myinfo_laborbudget

    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trEdit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trEdit As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trView As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''tdAllocate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tdAllocate As Global.System.Web.UI.HtmlControls.HtmlTableCell
End Class
End Namespace
