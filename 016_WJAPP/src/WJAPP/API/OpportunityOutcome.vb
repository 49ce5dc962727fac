' Serves the opportunity outcome endpoint on top of APIBase. GET reads outcomes through the
' OppOutcome module. POST and PUT push each submitted item through an EDI import of type
' OpportunityOutcome. No handler returns a value: each adds results to the inherited data
' collection or reports them through appendSuccess and appendError. The two write handlers share
' one flow: check the array size, map each item with addOpportunityOutcomeFields, process it with
' the EDI instance, then record a success or an error for that item.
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
Public Class OpportunityOutcome : Inherits APIBase

    ''' <summary>
    ''' Stores the request path on the inherited field so the handlers can read it later.
    ''' </summary>
    Public Sub New(path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()

    End Sub


    ''' <summary>
    ''' Only an opportunityOutcomeKey in the query string picks the single-record branch. Any other
    ''' request, such as one with only isZap, loads all outcomes.
    ''' </summary>
    Public Overrides Sub getHandler()
        Dim rq As New RemoteObjectRequest(companyKey, userKey)
        Dim pathParts As Array = u.OverrideBlank(path).Split(New Char() {"/"c})
        Dim OpportunityOutcomekey As Long = 0
        Dim opportunityOutcomeMgr As New MELVOTRO.Modules.Admin.CM.OppOutcome

        Dim dt As New DataTable
        Try
            If request.QueryString("opportunityOutcomeKey") IsNot Nothing Then
                If request.QueryString("opportunityOutcomeKey") IsNot Nothing Then
                    If (request.QueryString("opportunityOutcomeKey").Length > 0) Then
                        ' The key arrives encrypted in the query string and is decrypted to a Long
                        ' before it reaches the module; the write handlers encrypt new keys the
                        ' same way on the way out.
                        OpportunityOutcomekey = Decrypt(request.QueryString("opportunityOutcomeKey"))
                        rq.clearParams()
                        rq.addParam("opportunityOutcomeKey", OpportunityOutcomekey)
                        Dim asobj As ASObject = opportunityOutcomeMgr.getData(rq)
                        ' A single-record lookup puts its rows under data.table, while the full
                        ' load below puts them under data.list.
                        dt = asobj.Item("data").Item("table")
                    Else
                        ' With the key present but empty, dt stays the empty table created above,
                        ' so the conversion below still runs and adds an opportunityOutcome entry
                        ' beside the -504 error.
                        errors.Add("-504")
                    End If
                End If
            Else
                rq.clearParams()
                Dim asobj As ASObject = opportunityOutcomeMgr.loadOppOutcomes(rq)
                dt = asobj.Item("data").Item("list")
            End If
            ' Only an isZap value of 1 wraps the converted rows in one more list, so the client
            ' gets a list holding a single list of rows; any other value sends the row list
            ' itself.
            If u.OverrideBlank(request.QueryString("isZap"), 0L, "") = 1 Then
                Dim lst As New ArrayList
                lst.Add(getArrayListFromDataTable(dt, Nothing, Nothing))
                data.Add("opportunityOutcome", lst)
            Else
                data.Add("opportunityOutcome", getArrayListFromDataTable(dt, Nothing, Nothing))
            End If
        Catch ex As Exception
            ' Any exception raised above is reported as an error message rather than propagated,
            ' and data may then lack the opportunityOutcome entry.
            appendError("Unknown error: " & ex.Message)
        Finally
        End Try

    End Sub

    Public Overrides Sub postHandler()
        Dim edi As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.OpportunityOutcome, companyKey, userKey)
        Dim res As New ASObject
        Dim tres As New ASObject
        Dim dest As New ASObject

        ' The whole batch is judged before any item is processed: 101 items get -500 with status
        ' 429, an empty array gets -501 with 400, and 1 to 100 items go through the loop.
        If parms("array").Length > 100 Then
            res.Clear()
            res.Add("error", responseErrors("-500", "opportunityOutcome"))
            appendError(res)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            res.Clear()
            res.Add("error", responseErrors("-501", "opportunityOutcome"))
            appendError(res)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            For Each itm As Object In parms("array")
                ' Fresh objects on each pass keep one item's fields and results from leaking into
                ' the next, while the single edi instance serves the whole batch.
                res = New ASObject
                tres = New ASObject
                dest = New ASObject
                addOpportunityOutcomeFields(dest, itm)
                tres = edi.ProcessData(dest, False)
                ' A failing item is recorded and the loop goes on, so one request can return both
                ' errors and successes.
                If tres.ContainsKey("errors") Then
                    Dim fres As New ASObject
                    If u.OverrideBlank(itm("gridKey")).Length > 0 Then
                        gridKey = itm("gridKey")
                    End If
                    fres.Add("error", responseErrors(tres, "opportunityOutcome", StatusCodes.BAD_REQUEST))
                    appendError(fres)
                Else
                    ' A key is returned only when the EDI result carries one, and it is encrypted
                    ' like the keys getHandler accepts.
                    If tres.ContainsKey("OpportunityOutcomeKey") Then
                        res.Add("opportunityOutcomeKey", Encrypt(tres.Item("OpportunityOutcomeKey")))
                    End If

                    ' The submitted item is echoed back unchanged as data, not the stored record.
                    res.Add("data", itm)
                    appendSuccess(res)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Runs the same steps as postHandler with the same import type, so nothing in this handler
    ''' tells an update from an insert.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim edi As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.OpportunityOutcome, companyKey, userKey)
        Dim res As New ASObject
        Dim tres As New ASObject
        Dim destObj As New ASObject

        If parms("array").Length > 100 Then
            res.Clear()
            res.Add("error", responseErrors("-500", "opportunityOutcome"))
            appendError(res)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)

        ElseIf parms("array").Length = 0 Then
            res.Clear()
            res.Add("error", responseErrors("-501", "opportunityOutcome"))
            appendError(res)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            For Each itm As Object In parms("array")
                res = New ASObject
                tres = New ASObject
                destObj = New ASObject
                addOpportunityOutcomeFields(destObj, itm)
                tres = edi.ProcessData(destObj, False)
                If tres.ContainsKey("errors") Then
                    Dim fres As New ASObject
                    If u.OverrideBlank(itm("gridKey")).Length > 0 Then
                        gridKey = itm("gridKey")
                    End If
                    fres.Add("error", responseErrors(tres, "opportunityOutcome", StatusCodes.BAD_REQUEST))
                    appendError(fres)
                Else
                    If tres.ContainsKey("OpportunityOutcomeKey") Then
                        res.Add("opportunityOutcomeKey", Encrypt(tres.Item("OpportunityOutcomeKey")))
                    End If
                    res.Add("data", itm)
                    appendSuccess(res)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the EDI input for one item: isImport is copied from the base class, then each
    ''' addField call pairs the EDI field name with the camel-case name used in the request.
    ''' </summary>
    Private Sub addOpportunityOutcomeFields(ByVal dest As ASObject, ByVal src As Object)
        dest.Item("isImport") = isImport
        addField(dest, src, "Outcome", "outcome", False, Nothing)
        addField(dest, src, "PositiveOutcome", "positiveOutcome", False, Nothing)
    End Sub


End Class
End Namespace
