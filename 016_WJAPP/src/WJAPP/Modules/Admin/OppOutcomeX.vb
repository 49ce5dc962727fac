' Serves the opportunity outcome admin screen, whose data is stored through LeadOutcome procedures
' and keys: it fetches one outcome, loads the company's list, and saves a batch of line changes.
' getData first checks that a requested key belongs to the caller's company by searching that
' company's outcome list, and only then loads the record. Saving goes through updateDM, with one
' routine for inserts and updates and one for deletes. Every procedure call clears the shared db
' parameters first, and prepImport and validateData give the IValidation row checks.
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
    Public Class OppOutcomeX
        Inherits RemoteObjectHandler
        Implements IValidation
        ''' <summary>
        ''' Retrieve data for a LeadOutcome
        ''' </summary>
        ''' <param name="request">            
        ''' LeadOutcomeKey
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", , "adminsetup_CM") Then Return setResponseAccessDenied()
            ' The client sends opportunityOutcomeKey, but the procedures use LeadOutcomeKey; a key
            ' that resolves to 0 skips the ownership check below.
            Dim outcomeKey As Long = OverrideBlank(parms("opportunityOutcomeKey"), 0L, "")
            If outcomeKey <> 0 Then
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                ' The ownership check reuses the list procedure that loadOppOutcomes calls and
                ' filters the result locally with DataTable.Select; for key 42 the filter is
                ' "LeadOutcomeKey = 42", and if no row matches, access is denied.
                Dim owned As DataTable = db.ExecuteDataTable("sptLeadOutcomeGetList")
                If owned.Select("LeadOutcomeKey = " & outcomeKey.ToString()).Length = 0 Then Return setResponseAccessDenied()
            End If
            ' Parameters are cleared again because the ownership query left @CompanyKey on the
            ' shared db object.
            db.RemoveParameters()
            db.AddParameter("@LeadOutcomeKey", OverrideBlank(parms("opportunityOutcomeKey"), 0L, ""))
            Dim dt As DataTable = db.ExecuteDataTable("sptLeadOutcomeGet")
            addTable(dt)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Retrieve Opportunity Outcome data for initial load
        ''' </summary>
        ''' <param name="request">
        ''' none
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadOppOutcomes(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", , "adminsetup_CM") Then Return setResponseAccessDenied()
            packageSetup(data, "", "adminsetup_CM", , "oppOutcomeSetup")
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            Dim dt As DataTable = db.ExecuteDataTable("sptLeadOutcomeGetList")
            addTable(dt, "list")
            Return setResponse()
        End Function

        Private Sub deleteOppOutcomeLine(ByVal item As ASObject)
            db.RemoveParameters()
            db.AddParameter("@LeadOutcomeKey", item("LeadOutcomeKey"))

            db.ExecNonQuery("sptLeadOutcomeDelete")

            ' A negative return is reported as the value minus one, so -1 becomes -2, with the key
            ' and the adminOppOutcome context; because this is a Sub, nothing is returned to
            ' updateDM.
            If db.ReturnValue < 0 Then
                appendError(db.ReturnValue - 1, , item("LeadOutcomeKey"), "adminOppOutcome")
            End If
        End Sub

        ''' <summary>
        ''' Update Opportunity Outcomes
        ''' </summary>
        ''' <param name="request">
        ''' Standard request containing the list of Opportunity Outcomes to be updated
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function updateOppOutcomes(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("adminsetup_CM") Then Return setResponseAccessDenied()
            ' Both the insert and update slots use updateOppOutcomeLine, and the map keys come
            ' from the LeadOutcomeKey field of each line.
            response("keyMap") = updateDM(parms("lines"), "lines", "LeadOutcomeKey", AddressOf updateOppOutcomeLine, AddressOf updateOppOutcomeLine,
                                            AddressOf deleteOppOutcomeLine)
            Return setResponse()
        End Function
        Private Function updateOppOutcomeLine(ByVal item As ASObject) As Long
            db.RemoveParameters()
            db.AddParameter("@LeadOutcomeKey", OverrideBlank(item("LeadOutcomeKey"), 0L, ""))
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Outcome", DBValue(item("Outcome")))
            ' PositiveOutcome uses 0 as its OverrideBlank fallback, as the key does.
            db.AddParameter("@PositiveOutcome", OverrideBlank(item("PositiveOutcome"), 0L, ""))
            ' This routine has no Try block, so an exception from the procedure leaves it rather
            ' than becoming a -1 result.
            db.ExecNonQuery("sptLeadOutcomeUpdate")
            'Check error codes
            Response("LeadOutcomeKey") = db.ReturnValue
            ' Only -1 is reported; unlike the delete, the code passed is the return value itself,
            ' with "row" as the second argument, and -1 is still written to response and returned
            ' to updateDM as the key.
            Select Case db.ReturnValue
                Case -1
                    appendError(db.ReturnValue, "row", item("LeadOutcomeKey"), "adminOppOutcome")
            End Select
            Return db.ReturnValue
        End Function

        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            With validation
                ' Outcome may be at most 200 characters.
                .validLength("Outcome", 200)
                ' PositiveOutcome must be a valid boolean, with False as the second argument; the
                ' result is True only when no row errors were recorded.
                .validBoolean("PositiveOutcome", False)
                'Returns false if validation errors exist
                Return Not .rowErrorsExist
            End With
        End Function

        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                ' A row passes only if Outcome is present.
                .required("Outcome")
                Return Not .rowErrorsExist
            End With
        End Function

    End Class
End Namespace
