' Prepares an email asking the recipient to approve a submitted purchase, insertion or broadcast
' order. Page_Load reads the order, chooses an approval-list link, an edit link and labels by its
' kind, loads the detail lines and gives each one a project dashboard link, then loads the
' attachments stored against the order.
Namespace WJAPP.EmailDesigns
Public Class order_submit
	Inherits EmailBase

	Protected dtPODetails As DataTable
	Protected dtAtt As DataTable
	Protected purchaseOrderKey As Long
	Protected editLink As String
	Protected POLink As String
	Protected totalGross As Double
	Protected totalNet As Double
	Protected potypeLabel As String
	Protected orderType As String
	Protected orderedBy As String


	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		If Not Me.initRequest Then setResponseAccessDenied()

		Dim nPOKind As Long


		purchaseOrderKey = Me.key

		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
		row = d.ExecuteASObject("sptPurchaseOrderGet")

		' d.Populated, not a Nothing check on row, decides whether the order was found; when it
		' was not, nPOKind stays 0 and the purchase order links are built.
		If d.Populated Then
			totalGross = u.OverrideNull(row("GrossAmount"), 0, 2)
			totalNet = u.OverrideNull(row("TotalCost"), 0, 2)
			nPOKind = u.OverrideNull(row("POKind"), 0)
			orderedBy = u.OverrideBlank(row("OrderedBy"), "")
		End If
		' Kind 0 is a purchase order, 1 an insertion order and 2 a broadcast order; other kinds
		' leave both links and labels unset.
		Select Case nPOKind
			Case 0
				editLink = Me.appLink("approvals.purchaseorders.list", purchaseOrderKey, "", -1, 0, "", "")
				POLink = Me.appLink("purchasing.purchaseorders.edit", purchaseOrderKey, "", -1, 0, "", "")
				potypeLabel = "PO"
				orderType = "Purchase"
			Case 1
				editLink = Me.appLink("approvals.insertionorders.list", purchaseOrderKey, "", -1, 0, "", "")
				POLink = Me.appLink("media.insertion.edit", purchaseOrderKey, "", -1, 0, "", "")
				potypeLabel = "IO"
				orderType = "Insertion"
			Case 2
				editLink = Me.appLink("approvals.broadcastorders.list", purchaseOrderKey, "", -1, 0, "", "")
				POLink = Me.appLink("media.broadcast.edit", purchaseOrderKey, "", -1, 0, "", "")
				potypeLabel = "BO"
				orderType = "Broadcast"
		End Select

		emailHeading = "|36580|This |" & orderType & "|36581| Order has been sent to you for approval|"
		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
		dtPODetails = d.ExecuteDataTable("sptPurchaseOrderDetailGetList")
		' The extra ProjectLink column is added before the loop so each detail row can carry its
		' own link; rows whose ProjectKey is missing or not above zero get an empty string.
		dtPODetails.Columns.Add(New DataColumn("ProjectLink"))

		For i = 0 To dtPODetails.Rows.Count() - 1 Step 1
			Dim sProjectLink As String

			If (u.OverrideNull(dtPODetails.Rows(i).Item("ProjectKey"), 0) > 0) Then
				sProjectLink = Me.appLink("projects.dashboard.dash", u.OverrideNull(dtPODetails.Rows(i).Item("ProjectKey"), 0), "", -1, 0, "", "")
			Else
				sProjectLink = ""
			End If
			dtPODetails.Rows(i).Item("ProjectLink") = sProjectLink
		Next

		d.RemoveParameters(False)
		d.AddParameter("@AssociatedEntity", "tPurchaseOrder", 0, 0)
		d.AddParameter("@EntityKey", purchaseOrderKey, 0, 0)
		dtAtt = d.ExecuteDataTable("sptAttachmentGetEntityList")

	End Sub
End Class
End Namespace
