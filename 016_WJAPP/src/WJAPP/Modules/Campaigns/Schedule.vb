' Serves a campaign's schedule screen to remote calls through two entry points that share the
' handler's request state. Each entry point first runs initRequest and returns the prepared
' response unchanged when that fails. initSchedule checks campaign access, then sends the campaign
' row and saved grid column sets. getScheduleData sends segments, projects and optionally task
' detail.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.WebServiceAPI

Namespace WJAPP.Modules.Campaigns
  Public Class Schedule : Inherits RemoteObjectHandler

    '  Schedule
    '---------------------------------------------------------------------------------
    Public Function initSchedule(ByVal request As ASObject) As ASObject
      If initRequest(request) = False Then
        Return response
      Else
        If checkAccess("tCampaign", CLng(parms("campaignKey"))) = False Then
          Return setResponseAccessDenied()
        End If

        Dim packages As String = "prjEditCampaign,prjViewCampaign,adminsetup_globaloptionslists"
        Dim forms As String = ""
        ' Package setup runs only while the loaded flag is False, so repeat calls skip it.
        If loaded("loaded") = False Then
          packageSetup(data, "", packages, forms, "campaignSchedule")
        End If

        Dim key As Long = OverrideNull(parms("campaignKey"))
        Dim campaign As ASObject = getASObjectFromDataRow(f.GetCampaignRow(key))
        data.Add("campaign", campaign)

        ' oData is shared, so parameters from earlier calls are cleared before each procedure.
        oData.RemoveParameters()
        oData.AddParameter("@Entity", "grdCampaignScheduleCols")
        oData.AddParameter("@EntityKey", companyKey)
        oData.AddParameter("@UserKey", userKey)
        addTable(oData.ExecuteDataTable("sptGridColSetGet"), "colSets")

        Return setResponse()
      End If
    End Function

    '  getScheduleData
    '--------------------------------------------------------------------------------
    Public Function getScheduleData(ByVal request As ASObject) As ASObject
      If initRequest(request) = False Then
        Return response
      End If

      ' A blank IncludeTasks falls back to 1 through OverrideBlank, so task detail is sent by
      ' default.
      Dim includeTasks As Integer = CInt(OverrideBlank(parms("IncludeTasks"), 1))
      Dim campaignKey As Long = OverrideNull(parms("CampaignKey"))
      ' A campaign key of zero or below skips access checks and all queries, returning no tables.
      If campaignKey > 0 Then
        If checkAccess("tCampaign", campaignKey, "prjViewCampaign") = False Then
          Return setResponseAccessDenied()
        End If

        oData.RemoveParameters()
        oData.AddParameter("@CampaignKey", campaignKey)
        addTable(oData.ExecuteDataTable("sptLayoutSegmentRollup"), "segments")

        oData.RemoveParameters()
        oData.AddParameter("@CampaignKey", campaignKey)
        oData.AddParameter("@IncludeTasks", includeTasks)
        oData.AddParameter("@ProjectKey", DBValue(parms("ProjectKey")))
        ' Table indexes follow the procedure's result-set order: 0 projects, 1 tasks, 2
        ' predecessors, 3 users.
        Dim ds As System.Data.DataSet = oData.ExecuteDataset("sptCampaignGetProjectList")
        addTable(ds.Tables(0), "projects")

        If includeTasks = 1 Then
          ' Task change dates are shifted to the user's time zone before the table is added.
          TableToLocalTime(ds.Tables(1), "UserChangedDate", timeZoneIndex)
          addTable(ds.Tables(1), "tasks")
          addTable(ds.Tables(2), "predecessors")
          addTable(ds.Tables(3), "users")
        End If
      End If

      Return setResponse()
    End Function

  End Class
End Namespace
