' Serves general-ledger budgets over the API's HTTP verbs, using the request, parameters and
' response collections inherited from APIBase. GET and DELETE read an encrypted glBudgetKey from
' the query string, decrypt it and call the GL budget module. GET then reshapes the loaded tables
' through generateBudgetResponse. POST and PUT take a batch of 1 to 100 budgets from
' parms("array"), translate each one with addBudgetFields, and run it through a single EDI
' importer. Every item adds its own success or error entry to the response.
Imports System.Web
Imports WJAPP.API.APIBase
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.IO

Namespace WJAPP.API

    Public Class FinancialBudgets
        Inherits APIBase

        Sub New(path As String)
            ' The route path is kept on the inherited field for the base class to use.
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()
            ' Deletes are off unless the AllowAPIDeletes app setting converts to true; False is
            ' passed as the fallback when the setting cannot be read.
            Dim allowDeletes As Boolean = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False))
            If Not allowDeletes Then Me.responseInvalid() : Exit Sub

            Dim oFinancialBudget As New WJAPP.Modules.GL.FinancialBudgets
            Dim rr As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim returnData As New ASObject

            Try

                ' The three nested checks cover no query keys, no glBudgetKey and an empty
                ' glBudgetKey, and all three record the same -504 error code.
                If request.QueryString.HasKeys Then
                    If request.QueryString("glBudgetKey") IsNot Nothing Then
                        If request.QueryString("glBudgetKey").Length > 0 Then
                            rr.clearParams()
                            ' Clients only ever see encrypted keys, so the value is decrypted
                            ' before it reaches the module as GLBudgetKey.
                            rr.addParam("GLBudgetKey", Decrypt(request.QueryString("glBudgetKey")))
                            oFinancialBudget.delete(rr)
                            returnData.Add("message", "Financial Budget Deleted.")
                            appendSuccess(returnData)
                        Else
                            errors.Add("-504")
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Catch e As Exception
                ' A failure in Decrypt or delete lands here, so the success message is never
                ' appended for that request.
                appendError("Unknown error: " & e.Message)
            Finally

            End Try
        End Sub

        Public Overrides Sub getHandler()

            Dim oFinancialBudget As New WJAPP.Modules.GL.FinancialBudgets
            Dim rr As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim results As ASObject

            Try

                If request.QueryString.HasKeys Then
                    If request.QueryString("glBudgetKey") IsNot Nothing Then
                        If request.QueryString("glBudgetKey").Length > 0 Then
                            rr.clearParams()
                            rr.addParam("GLBudgetKey", Decrypt(request.QueryString("glBudgetKey")))
                            ' The "data" entry of the loaded result holds the tGLBudget and
                            ' tGLBudgetDetail tables that generateBudgetResponse reads.
                            results = oFinancialBudget.loadEdit(rr)
                            data.Add("glBudget", generateBudgetResponse(results("data")))
                        Else
                            errors.Add("-504")
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Catch e As Exception
                appendError("Unknown error: " & e.Message)
            Finally

            End Try

        End Sub

        Public Overrides Sub postHandler()
            ' One importer instance serves every item in the batch.
            Dim i As New WJAPP.Framework.EDI(Framework.EDI.ImportType.FinancialBudgets, companyKey, userKey)
            Dim params As New ASObject
            Dim pResults As New ASObject
            Dim oResult As New ASObject
            Dim keyFieldValue As Long = 0


            ' A batch must hold 1 to 100 items. With 101 items the response gets error -900 and
            ' TOO_MANY_REQUESTS, and with 0 items it gets -901 and BAD_REQUEST; either way nothing
            ' is imported.
            If parms("array").Length > 100 Then
                oResult.Clear()
                oResult.Add("error", responseErrors("-900", "financialBudget"))
                appendError(oResult)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                oResult.Clear()
                oResult.Add("error", responseErrors("-901", "financialBudget"))
                appendError(oResult)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            ' Items are imported one at a time, and an error on one item does not stop the items
            ' after it.
            For Each r As ASObject In parms("array")
                ' The working objects are shared across iterations, so they are reset at the start
                ' of each item.
                oResult.Clear()
                pResults.Clear()
                params.Clear()
                keyFieldValue = 0
                addBudgetFields(params, r)
                i.parentChildMode = True
                pResults = i.ProcessData(params)
                ' A blank GLBudgetKey in the importer result becomes 0, and only a positive key is
                ' returned to the client, encrypted.
                keyFieldValue = u.OverrideBlank(pResults("GLBudgetKey"), CLng(0), "")
                If keyFieldValue > 0 Then
                    oResult.Add("glBudgetKey", Encrypt(keyFieldValue))
                End If
                ' The presence of an "errors" key decides the outcome: the error is built from the
                ' importer result, while a success echoes the submitted item back.
                If pResults.ContainsKey("errors") Then
                    oResult.Add("error", responseErrors(pResults, "financialBudget", StatusCodes.BAD_REQUEST))
                Else
                    oResult.Add("data", r)
                End If
                If pResults.ContainsKey("errors") Then
                    ' Only a non-blank gridKey is copied, so an item without one leaves gridKey as
                    ' an earlier item set it.
                    If u.OverrideBlank(r("gridKey")).Length > 0 Then
                        Me.gridKey = r("gridKey")
                    End If
                    appendError(oResult)
                Else
                    appendSuccess(oResult)
                End If
            Next

        End Sub

        Public Overrides Sub putHandler()
            Dim i As New WJAPP.Framework.EDI(Framework.EDI.ImportType.FinancialBudgets, companyKey, userKey)
            Dim params As New ASObject
            Dim pResults As New ASObject
            Dim oResult As New ASObject
            Dim keyFieldValue As Long = 0

            If parms("array").Length > 100 Then
                oResult.Clear()
                oResult.Add("error", responseErrors("-900", "financialBudget"))
                appendError(oResult)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                oResult.Clear()
                oResult.Add("error", responseErrors("-901", "financialBudget"))
                appendError(oResult)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            For Each r As ASObject In parms("array")
                oResult.Clear()
                pResults.Clear()
                params.Clear()
                keyFieldValue = 0
                addBudgetFields(params, r)
                i.parentChildMode = True
                ' PUT repeats POST step for step, except that it passes True as the second
                ' argument to ProcessData.
                pResults = i.ProcessData(params, True)
                keyFieldValue = u.OverrideBlank(pResults("GLBudgetKey"), CLng(0), "")
                If keyFieldValue > 0 Then
                    oResult.Add("glBudgetKey", Encrypt(keyFieldValue))
                End If
                If pResults.ContainsKey("errors") Then
                    oResult.Add("error", responseErrors(pResults, "financialBudget", StatusCodes.BAD_REQUEST))
                Else
                    oResult.Add("data", r)
                End If
                If pResults.ContainsKey("errors") Then
                    If u.OverrideBlank(r("gridKey")).Length > 0 Then
                        Me.gridKey = r("gridKey")
                    End If
                    appendError(oResult)
                Else
                    appendSuccess(oResult)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies each camelCase request field to the column name the importer expects, using
        ''' addField with the destination name first and the source name second.
        ''' </summary>
        Private Sub addBudgetFields(ByRef dest As ASObject, ByRef src As ASObject)
            ' The inherited isImport flag travels with every budget sent to the importer.
            dest("isImport") = isImport
            Dim a As New ArrayList
            Dim aa As New ASObject

            '
            ' Add Budget Fields.
            '
            addField(dest, src, "BudgetName", "budgetName")
            addField(dest, src, "Active", "active")

            '
            ' Add Budget Detail Items.
            '
            If src.ContainsKey("details") Then
                Dim i As Integer = 0
                For Each rr As ASObject In src("details")
                    ' A budget-level importMap is copied onto each detail before that detail's
                    ' fields are read.
                    If src.ContainsKey("importMap") Then
                        rr("importMap") = src("importMap")
                    End If
                    aa = New ASObject
                    ' The counter drops before use, so three details pass -1, -2 and -3 with
                    ' JournalEntryDetailKey, giving each detail its own negative value.
                    i -= 1
                    addField(aa, rr, "JournalEntryDetailKey", "journalEntryDetailKey", True, i)
                    ' glAccountNumber and glAccountKey both target GLAccountKey, and only the
                    ' second call passes True; clientID and clientKey follow the same pattern for
                    ' ClientKey.
                    addField(aa, rr, "GLAccountKey", "glAccountNumber")
                    addField(aa, rr, "GLAccountKey", "glAccountKey", True)
                    addField(aa, rr, "GLCompanyKey", "glCompany")
                    addField(aa, rr, "OfficeKey", "officeID")
                    addField(aa, rr, "DepartmentKey", "department")
                    addField(aa, rr, "ClientKey", "clientID")
                    addField(aa, rr, "ClientKey", "clientKey", True)
                    addField(aa, rr, "ClassKey", "classKey")
                    addField(aa, rr, "Month1", "month1")
                    addField(aa, rr, "Month2", "month2")
                    addField(aa, rr, "Month3", "month3")
                    addField(aa, rr, "Month4", "month4")
                    addField(aa, rr, "Month5", "month5")
                    addField(aa, rr, "Month6", "month6")
                    addField(aa, rr, "Month7", "month7")
                    addField(aa, rr, "Month8", "month8")
                    addField(aa, rr, "Month9", "month9")
                    addField(aa, rr, "Month10", "month10")
                    addField(aa, rr, "Month11", "month11")
                    addField(aa, rr, "Month12", "month12")

                    addField(aa, rr, "ChildGridKey", "childGridKey")
                    a.Add(aa)
                Next
                ' If the request has no "details", the params get no details entry at all.
                dest.Add("details", a.ToArray)
            End If

        End Sub

        Private Function generateBudgetResponse(financialBudget As ASObject) As ASObject
            Dim o As New ASObject
            Dim aa As New ASObject
            Dim a As New ArrayList
            Dim t As DataTable
            Dim r As DataRow

            '
            ' Populate Budget.
            '
            t = financialBudget("tGLBudget")
            ' Only the first header row is read, and an empty table throws here, which
            ' getHandler's catch reports.
            r = t.Rows(0)
            o.Add("glBudgetKey", Encrypt(r("GLBudgetKey")))
            o.Add("active", r("Active"))
            o.Add("budgetName", r("BudgetName"))

            '
            ' Populate Budget Lines.
            '
            t = financialBudget("tGLBudgetDetail")
            ' Each detail row becomes one line, with its key re-encrypted; lines show
            ' accountNumber and className rather than the keys accepted on input.
            For Each rr As DataRow In t.Rows
                aa = New ASObject
                aa.Add("glBudgetKey", Encrypt(rr("GLBudgetKey")))
                aa.Add("accountNumber", rr("AccountNumber"))
                aa.Add("className", rr("ClassName"))
                aa.Add("month1", rr("Month1"))
                aa.Add("month2", rr("Month2"))
                aa.Add("month3", rr("Month3"))
                aa.Add("month4", rr("Month4"))
                aa.Add("month5", rr("Month5"))
                aa.Add("month6", rr("Month6"))
                aa.Add("month7", rr("Month7"))
                aa.Add("month8", rr("Month8"))
                aa.Add("month9", rr("Month9"))
                aa.Add("month10", rr("Month10"))
                aa.Add("month11", rr("Month11"))
                aa.Add("month12", rr("Month12"))

                a.Add(aa)
            Next

            ' The lines are returned under "lines", whereas input details arrive under "details".
            o.Add("lines", a)

            Return o

        End Function


    End Class

End Namespace
