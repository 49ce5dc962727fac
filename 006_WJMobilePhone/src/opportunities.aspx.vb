' Backs the mobile opportunity pages and their AJAX actions. Page_Load resolves the lead key, then
' either prepares a page render (session load and stage check) or handles the loadOpportunity,
' save and delete calls. Opportunity data comes from a lazily created Opportunity module object,
' fed through ro, whose parameters are cleared before each use. save validates the submitted
' fields in turn and, like loadOpportunity(True), replies through sendResponse with oResponse.
Imports WJMobile.Framework
Imports WJMobile.Common
Imports System.Web
Imports GALTEVIO.Modules.sales
Imports GALTEVIO
Imports com.TheSilentGroup.Fluorine

Public Class opportunities
    Inherits GALTEVIO.Framework.MobilePage


    Protected list, opportunityList As String

    Public mlLeadKey As Long

    Protected listID As String = "Opportunity"
    Protected mf As New WJMobile.Framework.Functions()

    Protected opp As GALTEVIO.Modules.sales.Opportunity

    Protected showStage As Boolean


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If initRequest(True) = False Then returnFailure()

        ' The lead key is taken from the query string first, then the posted form, then the
        ' request parms, and is 0 when all are blank.
        mlLeadKey = u.OverrideBlank( _
                        u.OverrideBlank(Request.QueryString("LeadKey"), _
                    u.OverrideBlank(Request.Form("LeadKey"), _
                    u.OverrideBlank(parms("LeadKey"), 0L, ""), ""), ""), 0L, "")


        Select Case methodName
            Case "searchPage", "opportunityDetail", "opportunityEdit"
                loadSession()
                checkStageRequired()
            Case "loadOpportunity"
                loadOpportunity(True)
            Case "save"
                save()
            Case "delete"
                delete()
        End Select

    End Sub

    ''' <summary>
    ''' showStage is true only when the company has lead stages defined; save uses it to decide
    ''' whether a stage is required.
    ''' </summary>
    Private Sub checkStageRequired()
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        dv = d.ExecuteDataView("sptLeadStageGetList")
        showStage = (d.Populated <> 0)
    End Sub

#Region "Get Data"
    Protected Function getSetup() As String
        Dim rf As New reportFilter, oResponse As ASObject
        oResponse = rf.getInitList(userKey, listID)

        Return SerializeASObject(oResponse)
    End Function

    Protected Function loadOpportunity(Optional ByVal sendJSON As Boolean = False) As String
        ' Rendered calls return an empty string except on the opportunityDetail page, where the
        ' opportunity is returned as serialized text. JSON calls always fetch and send.
        If sendJSON = False And Not methodName = "opportunityDetail" Then Return ""

        If opp Is Nothing Then opp = New GALTEVIO.Modules.sales.Opportunity()

        loadSession()

        ro.clearParams()
        ro.addParam("LeadKey", mlLeadKey)

        oResponse = opp.getData(ro)

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If
    End Function
#End Region

    Protected Sub save()
        ' Checks run in order, and the first failure sends a single error and stops. For example,
        ' a missing company is reported even when the name is also blank.
        If u.OverrideBlank(parms("data")("ContactCompanyKey"), 0L, "") <= 0 Then
            appendError("A company is required", "", 0L, "")
            sendResponse()
            Exit Sub
        End If

        If u.OverrideBlank(parms("data")("Subject")).Length = 0 Then
            appendError("An opportunity name is required", "", 0L, "")
            sendResponse()
            Exit Sub
        End If

        If u.OverrideBlank(parms("data")("LeadStatusKey"), 0L, "") <= 0 Then
            appendError("A status is required", "", 0L, "")
            sendResponse()
            Exit Sub
        End If

        checkStageRequired()

        If showStage Then
            If u.OverrideBlank(parms("data")("LeadStageKey"), 0L, "") <= 0 Then
                appendError("A stage is required", "", 0L, "")
                sendResponse()
                Exit Sub
            End If
        End If

        If opp Is Nothing Then opp = New GALTEVIO.Modules.sales.Opportunity()

        ro.clearParams()

        ' The whole submitted data object is passed on as the opportunity to update.
        ro.addParam("opportunity", parms("data"))
        oResponse = opp.updateOpportunity(ro)

        sendResponse()
    End Sub

    Protected Function delete() As String

        If opp Is Nothing Then opp = New GALTEVIO.Modules.sales.Opportunity()

        loadSession()

        ro.clearParams()
        ro.addParam("LeadKey", mlLeadKey)


        oResponse = opp.getData(ro)

        Return ""
    End Function
End Class
