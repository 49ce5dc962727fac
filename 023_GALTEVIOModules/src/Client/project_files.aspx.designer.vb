Option Strict On
Option Explicit On

Namespace Client
Partial Public Class project_files
    
    '''<summary>
    '''FileList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected FileList As Global.GALTEVIO.Framework.Controls.DataGrid
    
    '''<summary>
    '''ThumbnailList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ThumbnailList As Global.System.Web.UI.WebControls.DataList
    
    '''<summary>
    '''tdRecord control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tdRecord As Global.System.Web.UI.HtmlControls.HtmlTableCell
    
    '''<summary>
    '''tbOptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected tbOptions As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
End Namespace
