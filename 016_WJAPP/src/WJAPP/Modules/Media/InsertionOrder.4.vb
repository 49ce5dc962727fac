' Records an audit event when an insertion order is updated, reading the order key and order
' fields from the request parameters and returning the standard response.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.DBField
Imports System.Runtime.InteropServices.Marshal

Namespace WJAPP.Modules.Media
	Partial Public Class InsertionOrder
        Inherits RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        Public Function logUpdate(request As ASObject) As ASObject
            ' When initRequest reports failure, the method returns the response prepared so far
            ' and logs no event.
            If (Not initRequest(request, True, False)) Then
                Return response
            End If
            Dim PurchaseOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0L, "")
            Dim vo As ASObject = CType(parms("purchaseOrder"), ASObject)
            Dim logged As String = ""
            logged = "Insertion Order was updated"
            ' The order number is put in the message only when it is not blank; for example,
            ' number 1042 gives "Insertion Order 1042 was updated".
            If (u.OverrideBlank(vo("PurchaseOrderNumber"), "") <> "") Then
                logged = "Insertion Order " & vo("PurchaseOrderNumber") & " was updated"
            End If
            f.LogEvent(userKey, "Insertion Order", PurchaseOrderKey, "Updated", u.OverrideBlank(vo("ProjectKey"), 0L, ""), logged, u.OverrideBlank(vo("PurchaseOrderNumber")), u.OverrideBlank(vo("VendorID"), ""), 0L)
            Return setResponse()
        End Function

    End Class
End Namespace
