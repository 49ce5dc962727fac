Option Strict On
Option Explicit On


Namespace Approval
Partial Public Class approve_time
    
    '''<summary>
    '''PageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid
    
    '''<summary>
    '''DaySummaryList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected DaySummaryList As Global.GALTEVIO.Framework.Controls.DataGrid
    
    '''<summary>
    '''ProjectSummaryList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ProjectSummaryList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
