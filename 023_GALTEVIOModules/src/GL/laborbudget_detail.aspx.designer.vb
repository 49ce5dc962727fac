Option Strict On
Option Explicit On

Namespace GL

Partial Public Class laborbudget_detail

  '''<summary>
  '''PageList control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Protected WithEvents PageList As GALTEVIO.Framework.Controls.DataGrid

End Class
End Namespace
