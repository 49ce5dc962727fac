' Handles estimate requests for two jobs: turning selected estimate expense lines into purchase,
' insertion or broadcast orders, and reading or saving estimate labor lines. createPOMultiple
' checks rights for each order type and saves any vendor choices. It then stages the chosen
' expense keys in a session temp table and calls sptEstimateTaskExpenseToPOAll once per permitted
' type, then reads back the created orders to log events and report them. The labor methods load a
' summary plus the detail for one task or campaign segment, reload a single task/service line, or
' push one edited line to sptEstimateTaskLaborUpdate. Every public method starts with initRequest
' and checkAccess and ends with setResponse, and results go out through the shared data
' collection.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.SmartMethods
Imports GALTEVIO.Framework.CommonMethods
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Cache
Imports WJAPP.Modules.Accounting
Imports WJAPP.Modules.Companies
Imports WJAPP.Modules.Purchasing
Imports System.Web
Imports System.Net.Mail
Imports GALTEVIO.Modules.Security
Imports GALTEVIO.Modules.Notes
Imports GALTEVIO.Modules.Reporting
Imports GALTEVIO.Framework.Reporting
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Modules.Doc
Imports WJAPP.Modules.Common
Imports GALTEVIO.Modules.Integration
Imports GALTEVIO.Modules.Setup
Imports System.Web.Hosting
Imports GALTEVIO.Modules.Tasks
Imports WJAPI.NetSuiteService
Imports GALTEVIO.Modules.Devices
Imports GALTEVIO.Modules.Communications
Imports GALTEVIO.Modules.Scheduling
Imports GALTEVIO.Modules.Workflow
Imports GALTEVIO.Modules.Tags
Imports GALTEVIO.Modules.Invoicing

Namespace WJAPP.Modules.Projects
Partial Public Class Estimate
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    Private taskService As Array

    Public Function createPOMultiple(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response
        ' The estimate key comes from the request, with blank treated as 0. Creating orders needs
        ' the prjeditestimate right on that estimate, which is stricter than the plain access
        ' check the labor methods use.
        estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)
        If Not checkAccess("tEstimate", estimateKey, "prjeditestimate") Then Return setResponseAccessDenied()

        Dim ExpenseArr As Array = parms("EstimateTaskExpenses")
        ' ValueList is seeded with "0" so the IN lists below stay valid SQL even if no expenses
        ' are sent. For example, keys 12 and 15 give "0,12,15".
        Dim ValueList As String = "0"

        For Each E In ExpenseArr
            Dim ExpenseKeyValue As Long = u.OverrideBlank(E("EstimateTaskExpenseKey"), 0)
            ' Formatting with the invariant culture keeps the number text the same whatever the
            ' server's culture is.
            ValueList = ValueList & "," & ExpenseKeyValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next

        Dim DV As DataView
        Dim DRV As DataRowView
        Dim TypesToCreate As New ArrayList

        ' Finds the distinct item types among the selected expenses of this estimate. A missing
        ' item, or a null type, counts as type 0, and type 3 lines are left out, so they never
        ' cause an order type to be created.
        Dim sql As String = "select distinct(isnull(i.ItemType, 0)) as ItemType "
        sql = sql & " from tEstimateTaskExpense ete (nolock) "
        sql = sql & " left outer join tItem i (nolock) on ete.ItemKey = i.ItemKey "
        sql = sql & " where ete.EstimateKey = " & estimateKey
        sql = sql & " and isnull(i.ItemType, 0) <> 3 "
        sql = sql & " and ete.EstimateTaskExpenseKey in (" & ValueList & ") "

        d.RemoveParameters()
        DV = d.ExecuteDataView(CommandType.Text, sql)

        ' Each type found is queued only if the user holds the matching right. Otherwise an error
        ' code is added and the loop goes on, so the other types can still be created. Type values
        ' other than 0, 1 and 2 are skipped without an error.
        For Each DRV In DV
            Select Case u.OverrideNull(DRV("ItemType"), 0)
                Case 0 ' Purchase Orders
                    If hasRight("purch_editpo") Then
                        TypesToCreate.Add(0)
                    Else
                        appendError("-596")
                    End If
                Case 1 ' Insertion Orders
                    If hasRight("media_editio") Then
                        TypesToCreate.Add(1)
                    Else
                        appendError("-597")
                    End If
                Case 2 ' Broadcast Orders
                    If hasRight("media_editbc") Then
                        TypesToCreate.Add(2)
                    Else
                        appendError("-598")
                    End If
            End Select
        Next

        ' Vendor choices from the request are written before any procedure runs, so the procedure
        ' sees them. A blank or zero VendorKey leaves the stored vendor as it is.
        For Each Exp In ExpenseArr

            Dim ExpenseKey As Long = Exp("EstimateTaskExpenseKey")
            Dim VendorKey As Long = u.OverrideBlank(Exp("VendorKey"), 0)

            If VendorKey > 0 Then
                d.RemoveParameters()
                sql = "UPDATE tEstimateTaskExpense SET VendorKey = " & VendorKey & " WHERE EstimateTaskExpenseKey = " & ExpenseKey
                d.ExecNonQuery(CommandType.Text, sql)
            End If

        Next

        ' The connection is kept open so the #tExpense temp table lasts across the separate
        ' statements below. The Finally block drops the table and turns auto-close back on, even
        ' when an error is thrown.
        d.AutoCloseConnection = False
        Try

        d.RemoveParameters()
        ' Creating the table fails if it already exists on this connection. That error is ignored,
        ' and the truncate that follows clears any leftover rows.
        Try
            sql = "CREATE TABLE #tExpense (ExpenseKey int identity(1,1), EstimateTaskExpenseKey int null, ItemType int null "
            sql = sql & ", PurchaseOrderKey int null, PurchaseOrderNumber varchar(100) null "
            sql = sql & ", PODCount int null, PODBillableCost money null)"
            d.ExecNonQuery(CommandType.Text, sql)
        Catch
        End Try
        Try
            d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tExpense")
        Catch
        End Try

        d.RemoveParameters()
        ' Rows are inserted in DisplayOrder, so the identity ExpenseKey follows display order. The
        ' other columns start null, and the later query reads PurchaseOrderKey and ItemType from
        ' this table after the procedure calls.
        sql = "INSERT #tExpense (EstimateTaskExpenseKey) "
        sql = sql & " SELECT EstimateTaskExpenseKey FROM tEstimateTaskExpense (NOLOCK) "
        sql = sql & " WHERE EstimateTaskExpenseKey IN (" & ValueList & ") "
        sql = sql & " ORDER BY DisplayOrder "
        d.ExecNonQuery(CommandType.Text, sql)

        ' The same staged table feeds one procedure call per permitted type. A failure for one
        ' type is recorded and the loop moves on to the next type.
        For Each t In TypesToCreate

            Dim iItemType As Integer = t

            Try
                d.RemoveParameters()
                d.AddParameter("@EstimateKey", estimateKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@iItemType", iItemType)
                d.AddParameter("@CheckTaskPercComp", 1)
                ' Negative return codes are mapped to message codes. -2 has an empty case, so it
                ' adds no error. For -3 and -4 the message depends on how many expenses were sent:
                ' three expenses with -4 gives "-5042", one gives "-504".
                d.ExecNonQuery("sptEstimateTaskExpenseToPOAll")
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        Select Case d.ReturnValue
                            Case -53
                                appendError("-5053")  ' TaskPercComp 100% OBE
                            Case -52
                                appendError("-5052")  ' TaskPercComp 100% OBE
                            Case -51
                                appendError("-5051")  ' TaskPercComp 100% OBE
                            Case -11
                                appendError("-511")
                            Case -10
                                appendError("-510")
                            Case -9
                                appendError("-509")
                            Case -8
                                appendError("-508")
                            Case -7
                                appendError("-507")
                            Case -6
                                appendError("-506")
                            Case -5
                                appendError("-505")
                            Case -4
                                If ExpenseArr.Length = 1 Then
                                    appendError("-504", "row")
                                Else
                                    appendError("-5042", "row")
                                End If
                            Case -3
                                If ExpenseArr.Length = 1 Then
                                    appendError("-503", "row")
                                Else
                                    appendError("-5032", "row")
                                End If
                            Case -2
                            Case -1
                                appendError("-501", "row")
                            Case -58
                                appendError("-5058", "row")
                            Case Else
                                appendError("-599", "row")
                        End Select
                    End If
                Else
                    ' Errors reported by the call itself, rather than by its return value, all map
                    ' to the generic "-599".
                    appendError("-599", "row")
                End If
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try

        Next

        ' The inner joins keep only staged rows whose order and vendor company exist. Expense rows
        ' that got no order are left out of the "POs" result.
        sql = "select e.*, v.CompanyName as VendorName from #tExpense e  "
        sql = sql & " inner join tPurchaseOrder po (nolock) on e.PurchaseOrderKey = po.PurchaseOrderKey "
        sql = sql & " inner join tCompany v (nolock) on po.VendorKey = v.CompanyKey "

        d.RemoveParameters()
        Dim PODT As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
        data.Add("POs", PODT)

        ' Add an Event Log for each newly created PO
        Dim dr As DataRow = f.GetEstimateRow(estimateKey)
        Dim EventDescription = ""
        Dim SubjectVerb = ""
        Dim LastPOKey As Integer = 0
        Dim POsUpdated As ASObject = New ASObject()

        ' LastPOKey makes sure several consecutive rows sharing one order produce a single
        ' "Inserted" event. The description and subject still come from the row's own item type.
        For Each POR In PODT.Rows

            ' Each row's item type picks the event wording and marks which order kind was touched.
            ' Any unknown type is handled as a purchase order.
            Select Case CInt(u.OverrideNull(POR("ItemType"), 0))
                Case 0 ' Purchase Orders
                    EventDescription = "Purchase Order " & u.OverrideBlank(POR("PurchaseOrderNumber"), "") & " was added to Estimate " & u.OverrideBlank(dr("EstimateName"))
                    SubjectVerb = "Purchase Order"
                    POsUpdated(PurchaseOrder.POKind.PurchaseOrder.ToString()) = True
                Case 1 ' Insertion Orders
                    EventDescription = "Insertion Order " & u.OverrideBlank(POR("PurchaseOrderNumber"), "") & " was added to Estimate " & u.OverrideBlank(dr("EstimateName"))
                    SubjectVerb = "Insertion Order"
                    POsUpdated(PurchaseOrder.POKind.InsertionOrder.ToString()) = True
                Case 2 ' Broadcast Orders
                    EventDescription = "Broadcast Order " & u.OverrideBlank(POR("PurchaseOrderNumber"), "") & " was added to Estimate " & u.OverrideBlank(dr("EstimateName"))
                    SubjectVerb = "Broadcast Order"
                    POsUpdated(PurchaseOrder.POKind.BroadcastOrder.ToString()) = True
                Case Else
                    EventDescription = "Purchase Order " & u.OverrideBlank(POR("PurchaseOrderNumber"), "") & " was added to Estimate " & u.OverrideBlank(dr("EstimateName"))
                    SubjectVerb = "Purchase Order"
                    POsUpdated(PurchaseOrder.POKind.PurchaseOrder.ToString()) = True
            End Select

            If u.OverrideBlank(POR("PurchaseOrderKey"), 0) > 0 Then
                If LastPOKey <> u.OverrideBlank(POR("PurchaseOrderKey"), 0) Then
                    LastPOKey = u.OverrideBlank(POR("PurchaseOrderKey"), 0)
                    f.LogEvent(companyKey, userKey, SubjectVerb, u.OverrideBlank(POR("PurchaseOrderKey"), 0), "Inserted", u.OverrideBlank(dr("ProjectKey"), 0), EventDescription, u.OverrideBlank(POR("PurchaseOrderNumber")), "")
                End If
            End If

        Next

        ' The keys of POsUpdated are POKind names, parsed back into the enum, so each kind touched
        ' gets one update call. Exceptions are swallowed, so a failed notification does not undo
        ' the orders already created or the response.
        Try
            For Each POU As DictionaryEntry In POsUpdated
                PurchaseOrder.POUpdatedRTN(companyKey, userKey, 0, CType([Enum].Parse(GetType(PurchaseOrder.POKind), CStr(POU.Key)), PurchaseOrder.POKind), False)  ' Don't Notify Client for Create
            Next
        Catch ex As Exception
        End Try

        Finally
        Try
            d.ExecNonQuery(CommandType.Text, "DROP TABLE #tExpense")
        Catch
        End Try
        d.AutoCloseConnection = True
        End Try

        ' The response carries any error codes collected above along with the "POs" table.
        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the labor summary for an estimate plus the labor detail for one task or campaign
    ''' segment. When the caller gives neither, it defaults to the first one listed in the summary.
    ''' </summary>
    Public Function getLaborData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)

        If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()

        Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0)
        Dim campaignSegmentKey As Long = u.OverrideBlank(parms("CampaignSegmentKey"), 0)

        ' -- set permissions
        Dim rts As String = "adminviewcostrate,prjeditestimaterates"
        Dim cats As String = "Customizations"
        ' Packs the two rate-related rights and the Customizations category into the response
        ' data.
        packageSetup(data, "", rts, cats, "", "")

        ' -- get the type of estimate i'm working on
        Dim sql As String = "select e.EstType, e.ProjectKey, e.LeadKey, l.TemplateProjectKey as OppProjectKey"
        sql = sql & " from tEstimate e (nolock) "
        sql = sql & " left outer join tLead l (nolock) on e.LeadKey = l.LeadKey"
        sql = sql & " where e.EstimateKey = " & estimateKey
        d.RemoveParameters()
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)

        Dim oppProjectKey As Long
        Dim leadKey As Long
        Dim estType As Long

        If d.Populated Then
            oppProjectKey = u.OverrideNull(dr("OppProjectKey"), 0)
            leadKey = u.OverrideNull(dr("LeadKey"), 0)
            estType = u.OverrideNull(dr("EstType"), 0)
        End If

        d.RemoveParameters()
        d.AddParameter("@EstimateKey", estimateKey)
        Dim dv As DataView = d.ExecuteDataView("sptEstimateTaskLaborGetSummary")
        data.Add("estimateTaskLaborSummary", dv.ToTable)

        ' d.Populated here reflects the summary query just run. Estimate types 2 and 3 treat
        ' FirstTaskKey as a task, and any other type treats it as a campaign segment. For example,
        ' EstType 1 fills campaignSegmentKey.
        If d.Populated And taskKey = 0 And campaignSegmentKey = 0 Then
            If estType = 2 Or estType = 3 Then ' Task Estimate
                taskKey = u.OverrideNull(dv(0).Item("FirstTaskKey"))
            Else
                campaignSegmentKey = u.OverrideNull(dv(0).Item("FirstTaskKey"))
            End If
        End If

        If taskKey > 0 Then
            ' For an estimate tied to a lead with a template project, the task is read from the
            ' temporary per-lead task table filtered on Entity 'tLead'. Otherwise it comes from
            ' tTask, which also returns ProjectOrder.
            If oppProjectKey > 0 And leadKey > 0 Then
                sql = "select TaskKey, TaskID, TaskName, Description, ShowDescOnEst, TrackBudget from tEstimateTaskTemp (nolock) "
                sql = sql & " where TaskKey = " & taskKey
                sql = sql & " and Entity = 'tLead' "
                sql = sql & " and EntityKey = " & leadKey
                sql = sql & " and ProjectKey = " & oppProjectKey
            Else
                sql = "select TaskKey, TaskID, TaskName, Description, ShowDescOnEst, TrackBudget, ProjectOrder from tTask (nolock) where TaskKey = " & taskKey
            End If
            d.RemoveParameters()
            dr = d.ExecuteDataRow(CommandType.Text, sql)
            If d.Populated Then
                Dim task As New ASObject
                task = u.getASObjectFromDataRow(dr)
                data.Add("task", task)
            End If
        End If

        ' The segment header is only added when a segment key was given or defaulted above. A key
        ' with no matching row adds nothing.
        If campaignSegmentKey > 0 Then
            sql = "select CampaignSegmentKey, SegmentName, SegmentDescription from tCampaignSegment (nolock) where CampaignSegmentKey = " & campaignSegmentKey
            d.RemoveParameters()
            dr = d.ExecuteDataRow(CommandType.Text, sql)
            If d.Populated Then
                Dim segment As New ASObject
                segment = u.getASObjectFromDataRow(dr)
                data.Add("segment", segment)
            End If
        End If

        ' A key that was not supplied or defaulted is passed as 0, so the detail procedure gets
        ' both keys on every call.
        d.RemoveParameters()
        d.AddParameter("@EstimateKey", estimateKey)
        d.AddParameter("@TaskKey", taskKey)
        d.AddParameter("@CampaignSegmentKey", campaignSegmentKey)

        Dim dt As DataTable = d.ExecuteDataTable("sptEstimateTaskLaborGetDetail")
        data.Add("estimateTaskLaborDetail", dt)

        Return setResponse()

    End Function

    Public Function refreshLaborData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)

        If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()

        Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0)
        Dim serviceKey As Long = u.OverrideBlank(parms("ServiceKey"), 0)

        ' Reloads one labor line for the estimate, task and service. Gross is Hours times Rate
        ' rounded to 2 places: 7.5 hours at 120.333 gives 902.4975, returned as 902.50. ServiceKey
        ' is also returned as EntityKey.
        Dim sql As String = "select top 1 *, round(Hours * Rate, 2) as Gross, ServiceKey as EntityKey "
        sql = sql & " from tEstimateTaskLabor (nolock) where EstimateKey = " & estimateKey & " and TaskKey = " & taskKey & " and ServiceKey = " & serviceKey
        d.RemoveParameters()
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)

        ' This local variable shadows the class-level taskService field, so the field is not
        ' changed here.
        Dim taskService As New ASObject
        taskService = u.getASObjectFromDataRow(dr)
        data.Add("taskService", taskService)

        Return setResponse()

    End Function

    Public Function updateLaborData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)

        If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()

        Dim laborData As ASObject = parms("laborData")
        ' Only the first entry of updatedItems is applied; any further entries in the array are
        ' ignored.
        Dim updatedItems As ASObject = laborData("updatedItems")(0)

        d.RemoveParameters()
        d.AddParameter("@EstimateKey", estimateKey)
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(updatedItems("TaskKey"), 0))
        d.AddParameter("@ServiceKey", SqlDbType.Int, 16, u.DBValue(updatedItems("ServiceKey"), 0))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(updatedItems("UserKey"), 0))
        d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, 16, u.DBValue(updatedItems("CampaignSegmentKey"), 0))
        ' Hours, Rate and Cost are converted with three different currency data types before they
        ' are passed to the procedure.
        d.AddParameter("@Hours", u.OverrideBlank(updatedItems("Hours"), 0, "", DataType.Currency))
        d.AddParameter("@Rate", u.OverrideBlank(updatedItems("Rate"), 0, "", DataType.Currency3))
        d.AddParameter("@Cost", u.OverrideBlank(updatedItems("Cost"), 0, "", DataType.Currency2))
        d.AddParameter("@Comments", u.DBValue(u.OverrideBlank(updatedItems("Comments"), "")))
        d.AddParameter("@TitleKey", SqlDbType.Int, 16, u.DBValue(updatedItems("TitleKey"), 0))
        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateTaskLaborUpdate")
        ' The return value is checked without looking at ErrorCount. Only -1 and -2 produce error
        ' codes, and any other negative value returns a normal response.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    appendError("-1")  ' Not a Labor Service Type
                Case -2
                    appendError("-2")  ' Not an Allowed TaskType
            End Select
        End If

        Return setResponse()

    End Function

End Class
End Namespace
