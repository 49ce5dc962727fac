' Serves a REST-style API for project miscellaneous costs: reads list them by project number or
' fetch one by encrypted key, writes go row by row through the EDI importer for misc project
' costs, and deletes go through the MiscCosts module. POST and PUT both copy each incoming item
' into a fresh importer field set with addMiscCostsFields and then call ProcessData. Keys leave
' the API encrypted and come back in through Decrypt.
Imports GALTEVIO.Framework.Web.HandlerMethods
Imports GALTEVIO.Framework
Imports WJAPP.Modules
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class MiscCosts
    Inherits APIBase
    Protected f As New Functions

    Sub New(path As String)
        Me.path = path
    End Sub

    ''' <summary>
    ''' Runs only one branch: a projectNumber in the query string takes priority over miscCostKey,
    ''' and a request with neither adds nothing to the response.
    ''' </summary>
    Public Overrides Sub getHandler()

        Dim lProjectKey As Long = 0
        Dim miscCostKey As Long = 0
        Dim projectNumber As String = String.Empty

        Dim dt As DataTable

        Dim res As New ASObject
        Dim m As New Modules.Projects.MiscCosts(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)

        If Not request.QueryString("projectNumber") Is Nothing Then

            projectNumber = request.QueryString("projectNumber")

            ' The project number the caller sends is turned into the internal project key that the
            ' module query needs.
            lProjectKey = f.ValidProjectNumber(companyKey, projectNumber)

            dt = getMiscCostsForProject(lProjectKey)

            res.Add("miscCosts", getArrayListFromDataTable(dt))

            data = res

        ElseIf Not request.QueryString("miscCostKey") Is Nothing Then

            miscCostKey = Decrypt(request.QueryString("miscCostKey"))
            data.Add("miscCost", m.getMiscCostByKey(req, miscCostKey))

        End If

    End Sub

    ''' <summary>
    ''' Returns the misc costs of a project
    ''' </summary>
    Private Function getMiscCostsForProject(lProjectKey As Long) As DataTable
        Dim m As New Modules.Projects.MiscCosts(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)

        req.clearParams()
        req.addParam("ProjectKey", lProjectKey)

        Dim res As ASObject = m.getData(req)

        Return res("data")("miscCosts")
    End Function

    ''' <summary>
    ''' All rows share one cRes, with keys suffixed by a line counter that starts at 1. For example,
    ''' a new key for the second row lands under miscCostKey2 and its echoed input under data2. Once
    ''' any row fails, the whole cRes is sent as an error.
    ''' </summary>
    Public Overrides Sub postHandler()
        Dim params2 As New ASObject

        Dim cRes As New ASObject
        Dim cra2 As New WJAPP.Framework.EDI(EDI.ImportType.MiscProjectCosts, Me.companyKey, Me.userKey)
        Dim isError As Boolean = False
        Dim results As New ASObject
        Dim lineNumb As Integer = 1

        For Each miscCost In parms("array")

            ' POST only creates rows, so a row that already carries a miscCostKey is rejected with
            ' code -5. The counter still advances, which keeps later suffixes matched to their
            ' positions in the array.
            If OverrideBlank(miscCost("miscCostKey")).Length > 0 Then
                Dim keyRes As New ASObject
                keyRes.Add("error", responseErrors("-5", "miscCost"))
                appendError(keyRes)
                lineNumb = lineNumb + 1
                Continue For
            End If

            addMiscCostsFields(params2, miscCost)
            results = cra2.ProcessData(params2, True)

            Dim milKey As Integer = 0
            If results.ContainsKey("errors") Then
                ' Each failing row writes the same "error" key, so cRes keeps only the latest
                ' row's error.
                cRes("error") = responseErrors(results, "misccost", APIBase.StatusCodes.BAD_REQUEST)
                isError = True

            Else
                ' The first keyMap entry holds the key of the row just written. A blank key
                ' becomes 0, and then no key is returned for that row.
                milKey = OverrideBlank((results("keyMap")(0).NewKey), 0)
                If milKey > 0 Then
                    cRes.Add("miscCostKey" & lineNumb.ToString(), Encrypt(milKey))
                End If

                cRes.Add("data" & lineNumb.ToString(), miscCost)
            End If

            lineNumb = lineNumb + 1
        Next

        If isError Then
            appendError(cRes)
        Else
            appendSuccess(cRes)
        End If

    End Sub

    ''' <summary>
    ''' Fills the importer field set from one API item. The item itself is also changed: when it has
    ''' no importMap, a default map pointing taskKey at the "Task ID" label is added, so any later
    ''' echo of the item includes it.
    ''' </summary>
    Private Sub addMiscCostsFields(miscCost As ASObject, item As ASObject)

        miscCost("isImport") = isImport

        If Not item.Contains("importMap") Then
            Dim iMapArr As New ArrayList
            Dim iMap As New ASObject
            iMap.Add("apiValue", "taskKey")
            iMap.Add("label", "Task ID")
            iMapArr.Add(iMap)

            item.Add("importMap", iMapArr.ToArray())
        End If


        addField(miscCost, item, "MiscCostKey", "miscCostKey", True)
        addField(miscCost, item, "ExpenseDate", "expenseDate")
        addField(miscCost, item, "ProjectKey", "projectNumber")
        ' TaskKey is fed from two inputs, taskID and then taskKey.
        addField(miscCost, item, "TaskKey", "taskID")
        addField(miscCost, item, "TaskKey", "taskKey", True)
        addField(miscCost, item, "ItemKey", "itemID")
        addField(miscCost, item, "DepartmentKey", "departmentID")
        addField(miscCost, item, "ShortDescription", "shortDescription")
        addField(miscCost, item, "Quantity", "quantity")
        addField(miscCost, item, "UnitCost", "unitCost")
        addField(miscCost, item, "UnitDescription", "unitDescription")
        addField(miscCost, item, "TotalCost", "totalCost")
        addField(miscCost, item, "Billable", "billable")
        addField(miscCost, item, "Markup", "markup")
        addField(miscCost, item, "UnitRate", "unitRate")
        addField(miscCost, item, "BillableCost", "billableCost")
        addField(miscCost, item, "LongDescription", "longDescription")
        addField(miscCost, item, "Billed", "billed")
        addField(miscCost, item, "DateBilled", "dateBilled")
        addField(miscCost, item, "AmountBilled", "amountBilled")
        addField(miscCost, item, "ExchangeRate", "exchangeRate")
        addField(miscCost, item, "ClassKey", "classID")
    End Sub

    ''' <summary>
    ''' Unlike POST, each row gets its own fresh objects and its own success or error entry.
    ''' </summary>
    Public Overrides Sub putHandler()

        Dim cra2 As New WJAPP.Framework.EDI(EDI.ImportType.MiscProjectCosts, Me.companyKey, Me.userKey)
        Dim cAction As ASObject = New ASObject
        Dim params2 As New ASObject
        Dim response As New ASObject
        For Each obj In parms("array")
            cAction = New ASObject
            response = New ASObject
            params2 = New ASObject
            Dim outMilKey As Integer = 0

            addMiscCostsFields(params2, obj)

            response = cra2.ProcessData(params2, True)
            If response.ContainsKey("errors") Then

                ' A gridKey sent by the caller is stored before responseErrors runs, so the error
                ' can be tied back to the caller's row.
                If OverrideBlank(obj("gridKey")).Length > 0 Then
                    gridKey = obj("gridKey")
                End If

                cAction.Add("error", responseErrors(response, "misccost", APIBase.StatusCodes.BAD_REQUEST))
                appendError(cAction)

            Else
                If response("keyMap").length > 0 Then
                    outMilKey = OverrideBlank(response("keyMap")(0).NewKey, 0)
                Else
                    ' When the importer reports no new key, the caller's own miscCostKey is echoed
                    ' unchanged, still in its encrypted form.
                    Dim sGotKey As String = OverrideBlank(obj("miscCostKey"), String.Empty)
                    cAction.Add("miscCostKey", sGotKey)
                End If

                If outMilKey > 0 Then
                    cAction.Add("miscCostKey", Encrypt(outMilKey))
                End If

                cAction.Add("data", obj)
                appendSuccess(cAction)
            End If
        Next

    End Sub

    Public Overrides Sub deleteHandler()
        ' Deletes are refused unless the AllowAPIDeletes app setting converts to true. A missing
        ' or unreadable setting counts as False.
        Dim canDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

        If Not canDelete Then
            responseInvalid()
            Exit Sub
        End If

        Dim m As New Modules.Projects.MiscCosts(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim res As New ASObject

        Dim response As New ASObject

        Try

            If request.QueryString.HasKeys Then
                If Not request.QueryString("miscCostKey") Is Nothing Then
                    If request.QueryString("miscCostKey").Length > 0 Then

                        ' A delete goes through the module's updateData as a DataManager change
                        ' set whose only deleted item is the decrypted MiscCostKey.
                        Dim dm As New DataManager
                        Dim ar As New ArrayList
                        Dim del As New ASObject
                        del("MiscCostKey") = Decrypt(request.QueryString("miscCostKey"))
                        ar.Add(del)

                        dm.deletedItems = ar.ToArray
                        req.clearParams()
                        req.addParam("lines", dm.toASObject)
                        m.updateData(req)
                        response.Add("message", "Misc Cost Deleted.")

                        appendSuccess(response)
                    Else
                        ' Code -504 is recorded for a missing query string, a missing miscCostKey,
                        ' or an empty one.
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Else
                errors.Add("-504")
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message)
        Finally

        End Try
    End Sub
End Class
End Namespace
