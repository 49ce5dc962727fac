' Loads the review deliverable named by the request key into row for the deliverable email, with
' the task key read from the request input and both keys defaulting to 0 when blank.
Namespace WJAPP.EmailDesigns
Public Class deliverable_task_notification
  Inherits EmailBase

  Protected reviewDeliverableKey, taskKey As Long

  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    If Not (initRequest()) Then setResponseAccessDenied() 'user has no access to these settings

    reviewDeliverableKey = u.OverrideBlank(key, 0)
    taskKey = u.OverrideBlank(io("TaskKey"), 0)

    emailHeading = "|36796|You have been given the following deliverable.|"

    d.RemoveParameters()
    d.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
    row = d.ExecuteASObject("sptReviewDeliverableGet")

  End Sub
End Class
End Namespace
