' Writes an "Updated" audit-log entry for a broadcast order sent in a remote request. The request
' goes through initRequest first, which fills the shared parms; the order key and the
' purchaseOrder object are then read from parms. A note is built from the order number and passed
' with the project key and vendor ID to f.LogEvent. The method ends by returning setResponse.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports WJAPP
Imports WJAPP.Components.Order
#End Region
Namespace WJAPP.Modules.Media
	
	Partial Public Class BroadcastOrder
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		Implements GALTEVIO.Framework.IValidation
#Region "Methods"
		''' <summary>
		''' When initRequest returns False, the current response is returned at once and no event is
		''' logged.
		''' </summary>
		Public Function logUpdate(ByVal request As ASObject) As ASObject
			' ----------------------------------------------------------------------
			If initRequest(request, True, False) = False Then Return response
			' ----------------------------------------------------------------------
			Dim mediaKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0L, "")
			Dim Media As ASObject = parms("purchaseOrder")
			' ----------------------------------------------------------------------
			Dim Note As String = ""
			' This generic note is kept when PurchaseOrderNumber is blank.
			Note = "Broadcast Order was updated"
			' For example, PurchaseOrderNumber "1042" gives the note "Broadcast Order 1042 was
			' updated".
			If u.OverrideBlank(Media.Item("PurchaseOrderNumber"), "") <> "" Then Note = ("Broadcast Order " & Media.Item("PurchaseOrderNumber") & " was updated")
			' ----------------------------------------------------------------------
			f.LogEvent(companyKey, userKey, "Broadcast Order", mediaKey, "Updated", u.OverrideBlank(Media.Item("ProjectKey"), 0L, ""), Note, u.OverrideBlank(Media.Item("PurchaseOrderNumber")), u.OverrideBlank(Media.Item("VendorID"), ""), 0L)
			' ----------------------------------------------------------------------
			Return setResponse()
		End Function
		
#End Region
	End Class
	
End Namespace
