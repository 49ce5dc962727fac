Namespace WJAPP.Modules.Campaigns
Partial Public Class Setup
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ' Campaign set-up members that the billing schedule import (Projects.BillingSchedule.updateEDI) calls
    ' for a line keyed to a campaign instead of a project.
    Private _forAPI As Boolean

    Public Property CampaignKeyForAPI As Long

    Sub New(forAPI As Boolean)
        _forAPI = forAPI
    End Sub

    ' Saves the line as a new billing schedule line of CampaignKeyForAPI through the procedure project lines
    ' use (sptBillingSchedule* take a CampaignKey in place of the ProjectKey); returns the new key, or the
    ' procedure's negative return value.
    Public Function insertBillingScheduleLine(line As ASObject) As Long
        d.RemoveParameters()
        d.AddParameter("@BillingScheduleKey", 0L)
        d.AddParameter("@CampaignKey", CampaignKeyForAPI)
        d.AddParameter("@NextBillDate", DBDateValue(OverrideBlank(line("NextBillDate")), False))
        d.AddParameter("@TaskKey", OverrideBlank(line("TaskKey"), 0))
        d.AddParameter("@Comments", OverrideBlank(line("Comments"), ""))
        d.AddParameter("@Action", "update")
        d.AddParameter("@PercentBudget", OverrideBlank(line("PercentBudget"), 0R, "", 2))
        d.AddParameter("@DollarAmount", OverrideBlank(line("DollarAmount"), 0R, "", 2))
        d.AddParameter("@AdvanceBill", OverrideBlank(line("AdvanceBill"), 0))
        d.ExecNonQuery("sptBillingScheduleUpdate")
        Return d.ReturnValue
    End Function

End Class
End Namespace
