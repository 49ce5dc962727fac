Namespace DigitalAssets
Partial Public Class folder_nav

    '''<summary>
    '''FolderActions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FolderActions As Global.System.Web.UI.WebControls.Panel
End Class
End Namespace
