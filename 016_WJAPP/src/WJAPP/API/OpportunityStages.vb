' Serves the opportunity stage endpoint on top of APIBase, with reads, writes and a delete. GET
' reads stages through the OppStage module. POST and PUT map each submitted item with
' addOpportunityStageFields and run it through an EDI import of type OpportunityStages. DELETE
' sends a one-item deletion list to the same module's updateOppStages. Every handler reports
' through the inherited data collection, appendSuccess and appendError instead of through return
' values.
Imports System.Web
Imports GALTEVIO.Framework
Imports MELVOTRO.Framework
Imports MELVOTRO.Framework.CommonObjects
Imports com.TheSilentGroup.Fluorine
Imports FenviDex.csutils
Imports System.Data
Imports System.Web.Script.Serialization
Imports GALTEVIO.Data
Imports MELVOTRO.Web.Common


Namespace WJAPP.API
Public Class OpportunityStages : Inherits APIBase

    ''' <summary>
    ''' Stores the request path on the inherited field for the handlers to use.
    ''' </summary>
    Public Sub New(path As String)
        Me.path = path
    End Sub


    Public Overrides Sub deleteHandler()
        ' Deletes stay off unless the AllowAPIDeletes setting converts to true; False is the
        ' fallback, so a missing or unreadable setting also refuses the request.
        Dim allowDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
        If allowDelete = False Then
            responseInvalid()
        Else
            Dim scMod As New MELVOTRO.Modules.Admin.CM.OppStage
            Dim rq As New RemoteObjectRequest(companyKey, userKey)
            Dim res As New ASObject

            Try
                ' The three -504 branches cover a request with no query string keys, one without
                ' opportunityStageKey, and one where that key is empty.
                If request.QueryString.HasKeys Then
                    If request.QueryString("opportunityStageKey") IsNot Nothing Then
                        If (request.QueryString("opportunityStageKey").Length > 0) Then
                            Dim dm = New GALTEVIO.Framework.DataManager
                            Dim arr As New ArrayList
                            Dim itm As New ASObject
                            ' The decrypted key is stored under LeadStageKey, the name the stage
                            ' fields use. The item goes only into the DataManager's deleted list,
                            ' so the deletion travels through the same updateOppStages call that
                            ' takes stage lines.
                            itm.Item("LeadStageKey") = Decrypt(request.QueryString("opportunityStageKey"))
                            arr.Add(itm)
                            dm.deletedItems = arr.ToArray()
                            rq.clearParams()
                            ' toASObject packs the DataManager's contents into the lines parameter
                            ' passed to updateOppStages.
                            rq.addParam("lines", dm.toASObject())
                            scMod.updateOppStages(rq)
                            ' The success message follows whenever updateOppStages returns without
                            ' throwing; its return value is not checked.
                            res.Add("message", "Opportunity Stage Deleted.")
                            appendSuccess(res)
                        Else
                            errors.Add("-504")
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Catch ex As Exception
                    ' An exception from decryption or the module call lands here, so no success
                    ' message is appended for that request.
                    appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End If
    End Sub


    Public Overrides Sub getHandler()
        Dim rq As New RemoteObjectRequest(companyKey, userKey)
        Dim pathParts As Array = u.OverrideBlank(path).Split(New Char() {"/"c})
        Dim OpportunityStagekey As Long = 0
        Dim opportunityStageMgr As New MELVOTRO.Modules.Admin.CM.OppStage

        Dim dt As New DataTable
        Try
            ' Only an opportunityStageKey picks the single-record branch. A request with only isZap
            ' loads all stages.
            If request.QueryString("opportunityStageKey") IsNot Nothing Then
                If request.QueryString("opportunityStageKey") IsNot Nothing Then
                    If (request.QueryString("opportunityStageKey").Length > 0) Then
                        ' The encrypted query-string key is decrypted to a Long before the lookup,
                        ' matching the encryption applied to keys returned by the write handlers.
                        OpportunityStagekey = Decrypt(request.QueryString("opportunityStageKey"))
                        rq.clearParams()
                        rq.addParam("opportunityStageKey", OpportunityStagekey)
                        Dim asobj As ASObject = opportunityStageMgr.getData(rq)
                        ' Single-record results come under data.table, while the full load below
                        ' uses data.list.
                        dt = asobj.Item("data").Item("table")
                    Else
                        ' An empty key leaves dt as the empty table created above, so an
                        ' opportunityStage entry is still added beside the -504 error.
                        errors.Add("-504")
                    End If
                End If
            Else
                rq.clearParams()
                Dim asobj As ASObject = opportunityStageMgr.loadOppStages(rq)
                dt = asobj.Item("data").Item("list")
            End If
            ' Only isZap equal to 1 nests the converted rows inside one more list; any other value
            ' sends the row list directly.
            If u.OverrideBlank(request.QueryString("isZap"), 0L, "") = 1 Then
                Dim lst As New ArrayList
                lst.Add(getArrayListFromDataTable(dt, Nothing, Nothing))
                data.Add("opportunityStage", lst)
            Else
                data.Add("opportunityStage", getArrayListFromDataTable(dt, Nothing, Nothing))
            End If
        Catch ex As Exception
            ' Exceptions are reported as an error message instead of propagating, and data may
            ' then lack the opportunityStage entry.
            appendError("Unknown error: " & ex.Message)
        Finally
        End Try

    End Sub

    Public Overrides Sub postHandler()
        Dim edi As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.OpportunityStages, companyKey, userKey)
        Dim res As New ASObject
        Dim tres As New ASObject
        Dim dest As New ASObject

        ' The batch is checked as a whole first: 101 items give -500 with status 429, zero items
        ' give -501 with 400, and no item is processed in either case.
        If parms("array").Length > 100 Then
            res.Clear()
            res.Add("error", responseErrors("-500", "opportunityStages"))
            appendError(res)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            res.Clear()
            res.Add("error", responseErrors("-501", "opportunityStages"))
            appendError(res)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            For Each itm As Object In parms("array")
                ' New result and input objects each pass keep one item's values out of the next;
                ' the edi instance is shared by the whole batch.
                res = New ASObject
                tres = New ASObject
                dest = New ASObject
                addOpportunityStageFields(dest, itm)
                tres = edi.ProcessData(dest, False)
                ' An item failure is recorded without leaving the loop, so later items are still
                ' processed and the response can mix errors and successes.
                If tres.ContainsKey("errors") Then
                    Dim fres As New ASObject
                    ' gridKey is set before the error is built. A failing item without gridKey
                    ' clears it.
                    If u.OverrideBlank(itm("gridKey")).Length > 0 Then
                        gridKey = itm("gridKey")
                    Else
                        gridKey = ""
                    End If
                    fres.Add("error", responseErrors(tres, "opportunityStages", StatusCodes.BAD_REQUEST))
                    appendError(fres)
                Else
                    ' The stage key is returned, encrypted, only when the EDI result contains it.
                    If tres.ContainsKey("OpportunityStageKey") Then
                        res.Add("opportunityStageKey", Encrypt(tres.Item("OpportunityStageKey")))
                    End If

                    ' The request item is echoed back as data rather than the stored record.
                    res.Add("data", itm)
                    appendSuccess(res)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Same steps and import type as postHandler; this handler adds nothing that separates an
    ''' update from an insert.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim edi As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.OpportunityStages, companyKey, userKey)
        Dim res As New ASObject
        Dim tres As New ASObject
        Dim destObj As New ASObject

        If parms("array").Length > 100 Then
            res.Clear()
            res.Add("error", responseErrors("-500", "opportunityStages"))
            appendError(res)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)

        ElseIf parms("array").Length = 0 Then
            res.Clear()
            res.Add("error", responseErrors("-501", "opportunityStages"))
            appendError(res)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            For Each itm As Object In parms("array")
                res = New ASObject
                tres = New ASObject
                destObj = New ASObject
                addOpportunityStageFields(destObj, itm)
                tres = edi.ProcessData(destObj, False)
                ' Error handling matches postHandler, including the reset of gridKey for items
                ' that lack one.
                If tres.ContainsKey("errors") Then
                    Dim fres As New ASObject
                    If u.OverrideBlank(itm("gridKey")).Length > 0 Then
                        gridKey = itm("gridKey")
                    Else
                        gridKey = ""
                    End If
                    fres.Add("error", responseErrors(tres, "opportunityStages", StatusCodes.BAD_REQUEST))
                    appendError(fres)
                Else
                    If tres.ContainsKey("OpportunityStageKey") Then
                        res.Add("opportunityStageKey", Encrypt(tres.Item("OpportunityStageKey")))
                    End If
                    res.Add("data", itm)
                    appendSuccess(res)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the EDI input for one stage: isImport comes from the base class, and each addField
    ''' call pairs the EDI field name with the request's camel-case name. The numeric and flag
    ''' fields pass through addField just like the name, with no conversion in this method.
    ''' </summary>
    Private Sub addOpportunityStageFields(ByVal dest As ASObject, ByVal src As Object)
        dest.Item("isImport") = isImport
        addField(dest, src, "LeadStageName", "leadStageName", False, Nothing)
        addField(dest, src, "DisplayOnDashboard", "displayOnDashboard", False, Nothing)

        addField(dest, src, "DisplayOrder", "displayOrder", False, Nothing)
        addField(dest, src, "DefaultProbability", "defaultProbability", False, Nothing)
        addField(dest, src, "UseDefaultProbability", "useDefaultProbability", False, Nothing)
    End Sub


End Class
End Namespace
