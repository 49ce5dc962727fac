Option Strict On
Option Explicit On


Namespace Requests
Partial Public Class request_detail

    '''<summary>
    '''trClientID declaration.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trClientID As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trApproval declaration.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trApproval As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trProjects declaration.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trProjects As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trSpecs declaration.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trSpecs As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trAttachments declaration.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trAttachments As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''PageList declaration.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''PageList2 declaration.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList2 As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''PageList3 declaration.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList3 As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''Attachments declaration.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected Attachments As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
