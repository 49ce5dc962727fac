Option Strict On
Option Explicit On

Namespace Reports
Partial Public Class proj_projectsummary

    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    '''<summary>
    '''trClientID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trClientID As Global.System.Web.UI.HtmlControls.HtmlTableRow
End Class
End Namespace
