' Sets a fixed heading for a deliverable owner change and loads the review deliverable row for the
' request key into row. The key is passed through u.OverrideBlank with 0 as its second argument.
Imports Core = MELVOTRO.MELVOTRO

Namespace WJAPP.EmailDesigns
    Public Class deliverable_owner_notification
        Inherits WJAPP.EmailBase


        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not initRequest(True) Then
                setResponseAccessDenied()
            End If
            emailHeading = "|36976|New owner and deliverable information below:|"

            d.RemoveParameters(False)
            d.AddParameter("@ReviewDeliverableKey", u.OverrideBlank(key, 0, ""), 0, 0)
            row = d.ExecuteASObject("sptReviewDeliverableGet")

        End Sub
    End Class
End Namespace
