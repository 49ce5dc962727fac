' Prints a set of spec sheets for a project, campaign or opportunity. Page_Load reads the spec
' sheet key list and the owning key from the request, works out which kind of owner it is and
' checks access to that owner. It then loads the owner's header record and the sheets. Last, it
' picks the company logo and condition from the header's GLCompanyKey when company reporting is
' on.
Imports MELVOTRO.u
Imports MELVOTRO.f

Namespace WJAPP.HTMLToPDFReports
    Public Class spec_sheet
        Inherits WJAPP.Framework.HTMLToPDFReportBase

        Protected headerRow As com.TheSilentGroup.Fluorine.ASObject
        Protected clientLabel As String
        Protected campaignView As Boolean = False
        Protected opportunityView As Boolean = False
        Protected pageBreak As Boolean = True
        Protected printFormat As Boolean = False
        Protected showProjectDates As Boolean


        Protected reportLogo As String = ""
        Protected specList As Array
        Protected cntr As Integer = 0

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            If Not initRequest(True) Then setResponseAccessDenied()

            Dim keyList As String = u.OverrideBlank(io("keyList"))
            Dim projectKey As Long = u.OverrideBlank(io("projectKey"), 0, "")
            Dim entity As String = u.OverrideBlank(io("entity"), "Project")
            showProjectDates = u.OverrideBlank(io("displayProjectDates"), True, "")
            pageBreak = u.OverrideBlank(io("SpecSheetPageBreak"), True, "")
            printFormat = u.OverrideBlank(io("PrintFormat"), False, "")

            ' No "Client" default is supplied here, unlike the job jacket.
            clientLabel = u.OverrideBlank(io("clientLabel"))

            '---------------------------------------------------------------------------------------------
            ' campaign view
            Dim campaignKey As Long
            Dim leadKey As Long
            ' A negative projectKey means campaign -projectKey; otherwise entity Lead makes it a
            ' lead, and anything else is a project. At most one of campaignKey and leadKey ends up
            ' non-zero.
            If projectKey < 0 Then
                campaignKey = projectKey * -1
            Else
                If entity = "Lead" Then
                    leadKey = projectKey
                End If

            End If
            ' The table checked follows that choice; a campaign passes its positive key, while the
            ' other cases pass the original projectKey.
            If Not checkAccess(If(campaignKey > 0, "tCampaign", If(leadKey > 0, "tLead", "tProject")), If(campaignKey > 0, campaignKey, projectKey), "", True, False, False, "") Then setResponseAccessDenied()

            d.RemoveParameters(False)
            If campaignKey > 0 Then
                campaignView = True
                d.AddParameter("@CampaignKey", campaignKey, 0, 0)
                headerRow = d.ExecuteASObject("sptCampaignGet")
            Else
                If leadKey > 0 Then
                    opportunityView = True
                    d.AddParameter("@LeadKey", leadKey, 0, 0)
                    headerRow = d.ExecuteASObject("sptLeadGet")
                Else
                    d.AddParameter("@ProjectKey", projectKey, 0, 0)
                    headerRow = d.ExecuteASObject("sptProjectGetBasic")
                End If

            End If

            '---------------------------------------------------------------------------------------------

            d.RemoveParameters(False)
            d.AddParameter("@KeyList", keyList, 0, 0)
            specList = d.ExecuteArrayList("sptSpecSheetGetFromKeyList").ToArray

            ' Both lookups must return data before the logo step, which reads GLCompanyKey from
            ' headerRow.
            If specList Is Nothing Then responseEnd()
            If headerRow Is Nothing Then responseEnd()

            'get logo
            Dim glCompanyKey As Long = u.OverrideBlank(headerRow("GLCompanyKey"), -1, "")
            If u.OverrideBlank(f.GetPreference(companyKey, "UseGLCompany"), 0, "") = 1 Then

                If glCompanyKey <> -1 Then
                    Select Case glCompanyKey
                        Case 0
                            Me.addCondition("No Company Specified", 100)
                        Case Else
                            Dim glCompanyRow As DataRow = f.GetGLCompanyRow(glCompanyKey)
                            reportLogo = u.OverrideNull(glCompanyRow("ReportLogo"))
                    End Select
                Else
                    Me.addCondition("All Companies", 100)
                End If
            End If
        End Sub
    End Class
End Namespace
