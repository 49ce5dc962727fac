' Serves the opportunity stage admin screen, whose data is stored through LeadStage procedures and
' keys: it fetches one stage, loads the company's list, saves a batch of line changes, and moves
' one stage to a new display position. Public calls run initRequest and an access check first, and
' every procedure call clears the shared db parameters before adding its own. Saving goes through
' updateDM, with one routine for inserts and updates and one for deletes. updateOppStageOrder
' passes the reordering to a stored procedure and returns the list that procedure produces, and
' prepImport and validateData give the IValidation row checks.
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Tools
Imports GALTEVIO.Framework.DB
Imports GALTEVIO.Framework.DataManager
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports WJAPI.Doc
Imports System.Data
Namespace WJAPP.Modules.Admin
    Public Class OppStageX
        Inherits RemoteObjectHandler
        Implements IValidation
        ''' <summary>
        ''' Retrieve data for a LeadStage
        ''' </summary>
        ''' <param name="request">            
        ''' LeadStageKey
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", , "adminsetup_CM") Then Return setResponseAccessDenied()
            db.RemoveParameters()
            ' The client's opportunityStageKey is sent as @LeadStageKey, with 0 as its
            ' OverrideBlank fallback; no company key is sent.
            db.AddParameter("@LeadStageKey", OverrideBlank(parms("opportunityStageKey"), 0L, ""))
            Dim dt As DataTable = db.ExecuteDataTable("sptLeadStageGet")
            addTable(dt)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Retrieve Sales Stage data for initial load
        ''' </summary>
        ''' <param name="request">
        ''' none
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadOppStages(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", , "adminsetup_CM") Then Return setResponseAccessDenied()
            ' The setup name oppStageSetup is handed to packageSetup along with data before the
            ' list query.
            packageSetup(data, "", "adminsetup_CM", , "oppStageSetup")
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            Dim dt As DataTable = db.ExecuteDataTable("sptLeadStageGetList")
            addTable(dt, "list")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Update Opportunity Stages
        ''' </summary>
        ''' <param name="request">
        ''' Standard request containing the list of Opportunity Stages to be updated
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function updateOppStages(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("adminsetup_CM") Then Return setResponseAccessDenied()
            ' Both the insert and update slots use updateOppStagesLine, so new and existing stages
            ' go through sptLeadStageUpdate; deletes go to deleteOppStagesLine.
            response("keyMap") = updateDM(parms("lines"), "lines", "LeadStageKey", AddressOf updateOppStagesLine, AddressOf updateOppStagesLine,
                                            AddressOf deleteOppStagesLine)
            Return setResponse()
        End Function
        Private Function updateOppStagesLine(ByVal item As ASObject) As Long
            db.RemoveParameters()
            db.AddParameter("@LeadStageKey", OverrideBlank(item("LeadStageKey"), 0L, ""))
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@LeadStageName", DBValue(item("LeadStageName")))
            ' DisplayOrder, DefaultProbability and the two flags all use 0 as their OverrideBlank
            ' fallback.
            db.AddParameter("@DisplayOrder", OverrideBlank(item("DisplayOrder"), 0L, ""))
            db.AddParameter("@DefaultProbability", OverrideBlank(item("DefaultProbability"), 0L, ""))
            db.AddParameter("@DisplayOnDashboard", OverrideBlank(item("DisplayOnDashboard"), 0L, ""))
            db.AddParameter("@UseDefaultProbability", OverrideBlank(item("UseDefaultProbability"), 0L, ""))
            db.ExecNonQuery("sptLeadStageUpdate")
            'Check error codes
            Response("LeadStageKey") = db.ReturnValue
            ' Only -1 is reported, passing the value itself with "row" as the second argument; -1
            ' is still returned to updateDM as the key.
            Select Case db.ReturnValue
                Case -1
                    appendError(db.ReturnValue, "row", item("LeadStageKey"), "adminOppStage")
            End Select
            Response("OpportunityStageKey") = db.ReturnValue
            Return db.ReturnValue

        End Function

        Private Sub deleteOppStagesLine(ByVal item As ASObject)

            db.RemoveParameters()
            db.AddParameter("@LeadStageKey", item("LeadStageKey"))

            db.ExecNonQuery("sptLeadStageDelete")


            ' Any negative return is reported with the value passed as it is, unlike the outcome
            ' and calendar resource deletes, under the adminLeadStage context; because this is a
            ' Sub, nothing is returned to updateDM.
            If db.ReturnValue < 0 Then
                appendError(db.ReturnValue, , item("LeadStageKey"), "adminLeadStage")

            End If

        End Sub

        Public Function updateOppStageOrder(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("adminsetup_CM") Then Return setResponseAccessDenied()
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@InsertedLeadStageKey", parms("dragKey"))
            db.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
            Dim dt As DataTable = db.ExecuteDataTable("sptLeadStageDisplayOrderUpdate")
            addTable(dt, "list")
            Return setResponse()
        End Function

        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            With validation
                ' LeadStageName may be at most 200 characters.
                .validLength("LeadStageName", 200)
                ' DefaultProbability must be numeric, with 0 as the second argument, and the two
                ' display flags must be valid booleans.
                .validNumber("DefaultProbability", 0D)
                .validBoolean("DisplayOnDashboard", False)
                .validBoolean("UseDefaultProbability", False)
                'Returns false if validation errors exist
                Return Not .rowErrorsExist
            End With
        End Function

        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                ' A row passes only if LeadStageName is present, and the result is True only when
                ' no row errors were recorded.
                .required("LeadStageName")
                Return Not .rowErrorsExist
            End With
        End Function

    End Class

End Namespace
