' Prepares a purchase order email. The heading takes the order number from the request input, the
' description also comes from input, and the attachments of the tPurchaseOrder entity with the
' request key are loaded into dtAtt.
Namespace WJAPP.EmailDesigns
Public Class purchase_order_notification : Inherits EmailBase

#Region "Declarations"
  Protected dtAtt As DataTable
  Protected poDescription As String = ""
#End Region

#Region "Page Load"
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    If Not (initRequest()) Then setResponseAccessDenied() 'user has no access to these settings

    emailHeading = "|37092|You have been sent order |" & u.OverrideBlank(io("poNumber"))

    poDescription = u.OverrideBlank(io("poDescription"), String.Empty)

    d.RemoveParameters()
    d.AddParameter("@AssociatedEntity", "tPurchaseOrder")
    d.AddParameter("@EntityKey", key)
    dtAtt = d.ExecuteDataTable("sptAttachmentGetEntityList")

  End Sub
#End Region

End Class
End Namespace
