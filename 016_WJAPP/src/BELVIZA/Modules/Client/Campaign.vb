' Builds the client-portal campaign dashboard: after the request and access checks, it reads one
' campaign's detail, attaches its custom fields and returns it under "campaign". The key is
' checked twice, first for zero and then through checkAccess on tCampaign, before any campaign
' query runs.
Imports WJ = GALTEVIO.Framework
Imports WJAPP
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization

Namespace WJAPP.Modules.Client
    Public Class Campaign
        Inherits WJ.RemoteObjectHandler

        Public Function loadDashboard(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not loaded("loaded") Then
                packageSetup(data, "", "adminUserSettings,client_cradd,client_credit,client_crdelete", "", "clientPortal", "")
            End If

            ' Get the campaign ID
            Dim CampaignKey As Long = OverrideBlank(parms("campaignKey"), 0, "")
            ' A blank or missing campaignKey becomes 0, which is refused here without touching the
            ' database.
            If CampaignKey = 0 Then Return setResponseAccessDenied()
            If Not checkAccess("tCampaign", CampaignKey, "", True, False, True, "") Then Return setResponseAccessDenied()

            ' Get the campaign data
            db.RemoveParameters(False)
            db.AddParameter("@CampaignKey", parms("campaignKey"), 0, 0)
            Dim ds As System.Data.DataSet = db.ExecuteDataset("sptCampaignGetDetail")

            ' Convert to ASObject
            Dim campaignData As ASObject = getASObjectFromDataRow(ds.Tables(0).Rows(0), False)

            Dim campaignTitle As String = campaignData("CampaignID") + " - " + campaignData("CampaignName")

            'Load the custom fields
            Dim key As Long
            Dim cf As New WJ.CFManager
            key = cf.getFieldSetKey("Campaign", companyKey, 0)
            ' The field set is looked up for the company and then filled for this campaign's
            ' CustomFieldKey, with 0 used when the row has none. The result is stored on the
            ' campaign object as CF.
            campaignData("CF") = cf.loadCF(key, OverrideNull(campaignData("CustomFieldKey"), 0), False, userKey, "", False, 0)

            data.Add("campaign", campaignData)

            Return setResponse()
        End Function

    End Class
End Namespace
