Option Strict On
Option Explicit On


Namespace Purchasing
Partial Public Class po_voucher

	'''<summary>
	'''PageList control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid
End Class
End Namespace
