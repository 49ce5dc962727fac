' Applies one batch edit to many projects at once: closing them, reopening them, or changing their
' status, managers, billing, notes, labor rate and markup settings. A single method runs up to
' three phases in order: a close pass, a reopen pass and a field-update pass. Each pass walks the
' rows loaded once from the comma-separated project keys. The phases share the key list, the
' temporary-key-table SQL prefix, the SET clause being assembled and the per-project notification
' list. Every change is logged per project and queued for notification, and failures are collected
' through appendError before setResponse builds the reply.
Imports System.Web
Imports GALTEVIO.Framework
Imports WJAPI
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web.HttpUtility

Namespace WJAPP.Modules.Projects
    Partial Public Class Production
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Entry point for a bulk project edit. It reads parms("options") for the change flags and
        ''' new values and parms("keys") for a comma-separated list of project keys. The options
        ''' decide which phases run: closeStatus 1 with changeCloseProject 1 closes, closeStatus 1
        ''' with changeCloseProject 0 reopens, and closeStatus 0 goes straight to field updates.
        ''' Per-project problems are reported through appendError and do not stop the loop, while an
        ''' unexpected exception ends the remaining work and is reported once.
        ''' </summary>
        Public Function updateMultiple(request As ASObject) As ASObject
            ' Reused by every loop below, so after any loop it holds the key of the last row
            ' processed, and later error messages pick up that value.
            Dim projectKey As Long
            ' Stays 0 unless a target status key is supplied and found; the close pass reads it to
            ' decide which status key goes to the setup procedure.
            Dim isActive As Long

            ' When initRequest returns False nothing is touched and the response it prepared is
            ' returned as is.
            If Not initRequest(request, True, False) Then Return response

            Try

                'Get Vars
                Dim options As ASObject = parms("options")
                ' Comma-separated project keys from the client. The same string is rebuilt after
                ' the close pass so that projects that failed to close drop out of later bulk
                ' statements.
                Dim keys As String = parms("keys")
                Dim arrProjectKeys As Array = keys.Split(",")
                Dim setClosed As Integer = 0
                ' The three switches that pick the phases. Each is read with a 0 argument, so a
                ' flag the client leaves out counts as 0 and selects the no-close, no-reopen,
                ' no-task-completion path.
                Dim closeStatus As Integer = OverrideBlank(options("closeStatus"), 0, "")
                Dim changeCloseProject As Integer = OverrideBlank(options("changeCloseProject"), 0, "")
                Dim completeOpenTasks As Integer = OverrideBlank(options("completeOpenTasks"), 0, "")
                Dim availableOptions As Integer = 0
                ' Starts at -1. It is overwritten only when every selected project shares exactly
                ' one GL company, which the billing-group check relies on.
                Dim GLCompanyKey As Long = -1
                Dim sql As String = ""
                Dim row As DataRow
                Dim closedFlag As Short
                Dim rights As New Rights(userKey, True)
                ' SQL prefix that fills the #tProjectKeys temporary table from the key list. It is
                ' prepended to every statement here that joins #tProjectKeys, so changing the key
                ' list means calling buildKeyTable again.
                Dim keyTable As String = buildKeyTable(keys)
                Dim projectsTable As DataTable
                ' One snapshot of the selected projects, with the status name, the status Locked
                ' flag and the client company's labor-rate and markup lock flags. The inner join
                ' on tProjectStatus drops any project whose status key has no status row, so such
                ' a project is skipped by every loop that walks this table.
                Dim query As String = keyTable & " Select p.*, ps.ProjectStatus, ps.Locked, ps.ProjectStatusKey, cl.LockLaborRate, cl.LockMarkupFrom from tProject p (nolock) inner join #tProjectKeys pk on (p.ProjectKey = pk.ProjectKey) inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey left outer join tCompany cl (nolock) on p.ClientKey = cl.CompanyKey"
                projectsTable = db.ExecuteDataTable(CommandType.Text, query)
                Dim projectNumber As String
                ' The grid key array is echoed back in data unchanged, presumably so the caller
                ' can match the reply to the rows it sent.
                Dim grdKey As Array = parms("grdKey")
                data.Add("grdKey", grdKey)
                ' Cleared when any project is refused a status change, and then the bulk SET
                ' update at the end is skipped for every project.
                Dim allAvailable As Boolean = True
                ' Set once at least one project closes successfully. It lets the field-update
                ' phase run after a close even though closeStatus is 1.
                Dim projectsClosed As Boolean = False
                Dim updateProjectStatusKey As Long
                Dim changeValue As String = ""
                ' Rebuilt for each project in each loop, so a notification only ever carries the
                ' changes for its own project.
                Dim notifyUserList As New ArrayList
                ' Unlike the per-project list, this one is filled across all projects by
                ' notifyUsersDelay and is returned to the caller in data.
                Dim notifyUserDelayList As New ArrayList

                ' Increase status
                updateProjectStatusKey = OverrideBlank(options("ProjectStatusKey"), 0, "")
                ' A target status key is looked up only when one was chosen. isActive then records
                ' whether that status is an active one, and without a chosen key isActive stays 0.
                If updateProjectStatusKey > 0 Then
                    Dim sqlIsActive As String = "Select IsActive from tProjectStatus (nolock) where ProjectStatusKey = " & CStr(updateProjectStatusKey)
                    Dim dsCondition As DataSet = db.ExecuteDataset(CommandType.Text, sqlIsActive)
                    row = dsCondition.Tables(0).Rows(0)
                    If dsCondition.Tables(0).Rows.Count > 0 Then
                        isActive = OverrideNull(row("IsActive"), 0)
                    End If
                End If
                'Check if at least close project was changed
                If closeStatus = 1 Then
                    ' availableOptions becomes 1 only together with setClosed, so the
                    ' mark-as-billed step in the close loop runs only on the close path.
                    availableOptions = 1
                    setClosed = 1
                End If
                ' Close phase. Each project is rewritten through sptProjectUpdateSetup with Closed
                ' set to 1. Projects that fail are removed from the key list used by later phases.
                If closeStatus = 1 And changeCloseProject = 1 Then
                    Dim errorMessage As String = ""
                    Dim projectName As String = ""
                    Dim closeClientKey, closeOfficeKey As Long
                    Dim closingProjectStatus As String
                    Dim updatedKeys As String()
                    Dim doNotPostWIP, requireCommentsOnTimePj, avalaraTaxCodeKey As Integer

                    ' Working copy of the submitted keys. Failed projects are removed from it by
                    ' their string form, and the remaining keys become the new key list when the
                    ' loop ends.
                    Dim updateprojects As ArrayList = New ArrayList()
                    updateprojects.AddRange(keys.Split(","))

                    ' The close pass walks the snapshot rows, so values passed to the setup
                    ' procedure are the ones read at the start, before any earlier step in this
                    ' loop changed the project.
                    For Each row In projectsTable.Rows
                        projectKey = OverrideBlank(row("ProjectKey"), 0, "")
                        projectNumber = OverrideNull(row("ProjectNumber"), "")
                        projectName = OverrideBlank(row("ProjectName"))
                        closeClientKey = OverrideBlank(row("ClientKey"), 0, "")
                        closeOfficeKey = OverrideBlank(row("OfficeKey"), 0, "")
                        ' Assigned without a null fallback. The status name always exists here
                        ' because the snapshot inner-joins tProjectStatus.
                        closingProjectStatus = row("ProjectStatus")
                        notifyUserList = New ArrayList()

                        ' IsDate guards the mark-as-billed call, so an empty or unparsable
                        ' MarkAsBilledDate option skips it. The call runs before the project is
                        ' closed.
                        If projectKey > 0 And availableOptions = 1 Then
                            If IsDate(options("MarkAsBilledDate")) Then
                                ' Parameters are cleared before every stored-procedure call,
                                ' because the parameter list is built up across calls and would
                                ' otherwise still hold the previous call's values.
                                db.RemoveParameters(False)
                                db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                                db.AddParameter("@ProjectKey", SqlDbType.Int, 16, projectKey, Nothing, Nothing)
                                db.AddParameter("@BillDate", SqlDbType.SmallDateTime, 16, options("MarkAsBilledDate"), Nothing, Nothing)
                                db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, Nothing, Nothing)
                                db.AddParameter("@UserName", SqlDbType.NVarChar, 512, f.GetUserName(userKey), Nothing, Nothing)

                                db.ExecNonQuery("spMarkProjectAsBilled")
                            End If
                        End If

                        ' Closes the project's purchase orders before the project itself is
                        ' updated. These closures happen even when the setup update below then
                        ' fails for that project.
                        If setClosed = 1 Then
                            'Close Projects Purchase orders
                            query = "Select DISTINCT(PurchaseOrderKey) from tPurchaseOrderDetail (nolock) Where ProjectKey = " & projectKey & " and (InvoiceLineKey is null or InvoiceLineKey > 0) and Closed = 0 "

                            Dim dtPurchaseOrders As DataTable = db.ExecuteDataTable(CommandType.Text, query)
                            For Each poRow As Object In dtPurchaseOrders.Rows
                                db.RemoveParameters(False)
                                db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, poRow("PurchaseOrderKey"), Nothing, Nothing)
                                db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, Nothing, Nothing)
                                ' @VoucherKey is registered as an output parameter because
                                ' sptPurchaseOrderClose expects it. Its value is not read here.
                                db.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)

                                db.ExecNonQuery("sptPurchaseOrderClose")
                            Next
                        End If

                        ' Starts a fresh parameter list for the long sptProjectUpdateSetup call,
                        ' which takes nearly every project column.
                        db.RemoveParameters(False)

                        ' Status sent to the setup procedure. When the chosen status is an active
                        ' one, the project keeps its current status during the close. Otherwise
                        ' the chosen status is used, or the current status if none was chosen.
                        ' Example: option status 0 and current status 4 gives 4.
                        If isActive = 1 Then
                            updateProjectStatusKey = OverrideBlank(row("ProjectStatusKey"), 0, "")
                            db.AddParameter("@ProjectStatusKey", SqlDbType.Int, updateProjectStatusKey)
                        Else
                            updateProjectStatusKey = OverrideBlank(options("ProjectStatusKey"), 0, "")
                            If updateProjectStatusKey = 0 Then
                                updateProjectStatusKey = OverrideBlank(row("ProjectStatusKey"), 0, "")
                            End If
                        End If
                        ' Each changeX option picks between the client's new value and the
                        ' project's stored value. For example, changePostWIP off keeps the stored
                        ' DoNotPostWIP, so the setup call does not change that flag.
                        If options("changePostWIP") Then : doNotPostWIP = OverrideBlank(options("DoNotPostWIP"), 0, "")
                        Else : doNotPostWIP = OverrideBlank(row("DoNotPostWIP"), 0, "")
                        End If
                        If options("changeRequireCommentsOnTimePj") Then : requireCommentsOnTimePj = OverrideBlank(options("RequireCommentsOnTimePj"), 0, "")
                        Else : requireCommentsOnTimePj = OverrideBlank(row("RequireCommentsOnTimePj"), 0, "")
                        End If
                        If options("changeAvalaraTaxCode") Then : avalaraTaxCodeKey = OverrideBlank(options("AvalaraTaxCodeKey"), 0, "")
                        Else : avalaraTaxCodeKey = OverrideBlank(row("AvalaraTaxCodeKey"), 0, "")
                        End If
                        ' Apart from the flags chosen above and @Closed, every parameter echoes
                        ' the project's current column from the snapshot. The setup procedure
                        ' therefore rewrites the project with its existing values plus the close.
                        db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
                        db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                        db.AddParameter("@ProjectName", projectName, Nothing, Nothing)
                        db.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, projectNumber, Nothing, Nothing)
                        db.AddParameter("@ProjectTypeKey", SqlDbType.Int, DBValue(OverrideBlank(row("ProjectTypeKey"), 0, ""), 0))
                        db.AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(OverrideBlank(row("ClientDivisionKey"), 0, ""), 0))
                        db.AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(OverrideBlank(row("ClientProductKey"), 0, ""), 0))
                        db.AddParameter("@ClientKey", SqlDbType.Int, DBValue(closeClientKey, 0))
                        db.AddParameter("@CampaignKey", SqlDbType.Int, DBValue(OverrideBlank(row("CampaignKey"), 0, ""), 0))
                        db.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, DBValue(OverrideBlank(row("ClientProjectNumber"))), Nothing, Nothing)
                        db.AddParameter("@RequestKey", SqlDbType.Int, DBValue(OverrideBlank(row("RequestKey"), 0, ""), 0))
                        db.AddParameter("@BillingContact", SqlDbType.Int, DBValue(OverrideBlank(row("BillingContact"), 0, ""), 0))
                        db.AddParameter("@CustomFieldKey", SqlDbType.Int, OverrideBlank(row("CustomFieldKey"), 0, ""))
                        db.AddParameter("@OfficeKey", SqlDbType.Int, DBValue(closeOfficeKey, 0))
                        db.AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(OverrideBlank(row("GLCompanyKey"), 0, ""), 0))
                        db.AddParameter("@GLCompanySource", SqlDbType.Int, OverrideBlank(row("GLCompanySource"), 0, ""))
                        db.AddParameter("@ClassKey", SqlDbType.Int, DBValue(OverrideBlank(row("ClassKey"), 0, ""), 0))
                        db.AddParameter("@AccountManager", SqlDbType.Int, DBValue(OverrideBlank(row("AccountManager"), 0, ""), 0))
                        db.AddParameter("@ProjectManager", SqlDbType.Int, DBValue(OverrideBlank(row("ProjectManager"), 0, ""), 0))
                        ' This flag is what turns the rewrite into a close.
                        db.AddParameter("@Closed", 1, Nothing, Nothing)

                        db.AddParameter("@ProjectStatusKey", SqlDbType.Int, updateProjectStatusKey)
                        db.AddParameter("@ProjectBillingStatusKey", SqlDbType.Int, 10, DBValue(OverrideBlank(row("ProjectBillingStatusKey"), 0, ""), 0), Nothing, Nothing)
                        db.AddParameter("@StatusNotes", DBValue(OverrideBlank(row("StatusNotes"))), Nothing, Nothing)
                        db.AddParameter("@DetailedNotes", DBValue(OverrideBlank(row("DetailedNotes"))), Nothing, Nothing)
                        db.AddParameter("@ClientNotes", DBValue(OverrideBlank(row("ClientNotes"))), Nothing, Nothing)
                        db.AddParameter("@Description", DBValue(OverrideBlank(row("Description"))), Nothing, Nothing)
                        db.AddParameter("@ImageFolderKey", SqlDbType.Int, DBValue(OverrideBlank(row("ImageFolderKey"), 0, ""), 0))
                        db.AddParameter("@KeyPeople1", SqlDbType.Int, DBValue(OverrideBlank(row("KeyPeople1"), 0, ""), 0))
                        db.AddParameter("@KeyPeople2", SqlDbType.Int, DBValue(OverrideBlank(row("KeyPeople2"), 0, ""), 0))
                        db.AddParameter("@KeyPeople3", SqlDbType.Int, DBValue(OverrideBlank(row("KeyPeople3"), 0, ""), 0))
                        db.AddParameter("@KeyPeople4", SqlDbType.Int, DBValue(OverrideBlank(row("KeyPeople4"), 0, ""), 0))
                        db.AddParameter("@KeyPeople5", SqlDbType.Int, DBValue(OverrideBlank(row("KeyPeople5"), 0, ""), 0))
                        db.AddParameter("@KeyPeople6", SqlDbType.Int, DBValue(OverrideBlank(row("KeyPeople6"), 0, ""), 0))
                        db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(row("StartDate")), False), Nothing, Nothing)
                        db.AddParameter("@CompleteDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(row("CompleteDate")), False), Nothing, Nothing)
                        ' The work-day flags are read with argument 1 for Monday through Friday
                        ' and 0 for Saturday and Sunday.
                        db.AddParameter("@WorkMon", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(row("WorkMon"), 1, ""))), Nothing, Nothing)
                        db.AddParameter("@WorkTue", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(row("WorkTue"), 1, ""))), Nothing, Nothing)
                        db.AddParameter("@WorkWed", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(row("WorkWed"), 1, ""))), Nothing, Nothing)
                        db.AddParameter("@WorkThur", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(row("WorkThur"), 1, ""))), Nothing, Nothing)
                        db.AddParameter("@WorkFri", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(row("WorkFri"), 1, ""))), Nothing, Nothing)
                        db.AddParameter("@WorkSat", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(row("WorkSat"), 0, ""))), Nothing, Nothing)
                        db.AddParameter("@WorkSun", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(row("WorkSun"), 0, ""))), Nothing, Nothing)
                        db.AddParameter("@ScheduleDirection", SqlDbType.TinyInt, 16, OverrideBlank(row("ScheduleDirection"), 1, ""), Nothing, Nothing)
                        db.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(row("FlightStartDate")), False), Nothing, Nothing)
                        db.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(row("FlightEndDate")), False), Nothing, Nothing)
                        db.AddParameter("@FlightInterval", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(row("FlightInterval"), 0, ""))), Nothing, Nothing)
                        db.AddParameter("@ProjectColor", SqlDbType.VarChar, 10, OverrideBlank(row("ProjectColor")), Nothing, Nothing)
                        db.AddParameter("@CampaignBudgetKey", DBValue(OverrideBlank(row("CampaignBudgetKey"), 0, ""), 0), Nothing, Nothing)
                        db.AddParameter("@TeamKey", DBValue(OverrideBlank(row("TeamKey"), 0, ""), 0), Nothing, Nothing)
                        db.AddParameter("@LeadKey", DBValue(OverrideBlank(row("LeadKey"), 0, ""), 0), Nothing, Nothing)
                        db.AddParameter("@LayoutKey", DBValue(OverrideBlank(row("LayoutKey"), 0, ""), 0), Nothing, Nothing)
                        db.AddParameter("@CampaignSegmentKey", DBValue(OverrideBlank(row("CampaignSegmentKey"), 0, ""), 0), Nothing, Nothing)
                        db.AddParameter("@GetRateFrom", OverrideBlank(row("GetRateFrom"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@HourlyRate", SqlDbType.Money, OverrideBlank(row("HourlyRate"), 0.0, "", 2))
                        db.AddParameter("@TimeRateSheetKey", SqlDbType.Int, OverrideBlank(row("TimeRateSheetKey"), 0, ""))
                        db.AddParameter("@OverrideRate", OverrideBlank(row("OverrideRate"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@NonBillable", OverrideBlank(row("NonBillable"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@UtilizationType", OverrideBlank(row("UtilizationType")), Nothing, Nothing)
                        db.AddParameter("@GetMarkupFrom", SqlDbType.SmallInt, OverrideBlank(row("GetMarkupFrom"), 0, ""))
                        db.AddParameter("@ItemRateSheetKey", SqlDbType.Int, OverrideBlank(row("ItemRateSheetKey"), 0, ""))
                        db.AddParameterDec("@ItemMarkup", OverrideBlank(row("ItemMarkup"), 0.0, "", 2))
                        db.AddParameterDec("@IOCommission", OverrideBlank(row("IOCommission"), 0.0, "", 2))
                        db.AddParameterDec("@BCCommission", OverrideBlank(row("BCCommission"), 0.0, "", 2))
                        db.AddParameter("@Template", SqlDbType.TinyInt, 16, OverrideBlank(row("Template"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@RetainerKey", SqlDbType.Int, 16, OverrideBlank(row("RetainerKey"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@BillingMethod", SqlDbType.SmallInt, 16, OverrideBlank(row("BillingMethod"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@ExpensesNotIncluded", SqlDbType.TinyInt, 16, OverrideBlank(row("ExpensesNotIncluded"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@AutoIDTask", OverrideBlank(row("AutoIDTask"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@SimpleSchedule", OverrideBlank(row("SimpleSchedule"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@ClientBHours", SqlDbType.TinyInt, 16, OverrideBlank(row("ClientBHours"), 1, ""), Nothing, Nothing)
                        db.AddParameter("@ClientBLabor", SqlDbType.TinyInt, 16, OverrideBlank(row("ClientBLabor"), 1, ""), Nothing, Nothing)
                        db.AddParameter("@ClientBCO", SqlDbType.TinyInt, 16, OverrideBlank(row("ClientBCO"), 1, ""), Nothing, Nothing)
                        db.AddParameter("@ClientBExpenses", SqlDbType.TinyInt, 16, OverrideBlank(row("ClientBExpenses"), 1, ""), Nothing, Nothing)
                        db.AddParameter("@ClientAHours", SqlDbType.TinyInt, 16, OverrideBlank(row("ClientAHours"), 1, ""), Nothing, Nothing)
                        db.AddParameter("@ClientALabor", SqlDbType.TinyInt, 16, OverrideBlank(row("ClientALabor"), 1, ""), Nothing, Nothing)
                        db.AddParameter("@ClientAPO", SqlDbType.TinyInt, 16, OverrideBlank(row("ClientAPO"), 1, ""), Nothing, Nothing)
                        db.AddParameter("@ClientAExpenses", SqlDbType.TinyInt, 16, OverrideBlank(row("ClientAExpenses"), 1, ""), Nothing, Nothing)
                        db.AddParameter("@ShowTransactionsOnInvoices", SqlDbType.TinyInt, 16, OverrideBlank(row("ShowTransactionsOnInvoices"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@DoNotPostWIP", SqlDbType.TinyInt, 16, doNotPostWIP, Nothing, Nothing)
                        db.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, DBValue(OverrideBlank(row("BillingGroupKey"), 0, ""), 0), Nothing, Nothing)
                        db.AddParameter("@ModelYear", SqlDbType.VarChar, 10, row("ModelYear"), Nothing, Nothing)
                        db.AddParameter("@BillingManagerKey", SqlDbType.Int, 16, DBValue(OverrideBlank(row("BillingManagerKey"), 0, ""), 0), Nothing, Nothing)
                        db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(row("CurrencyID")), Nothing, Nothing)
                        db.AddParameter("@TitleRateSheetKey", SqlDbType.Int, OverrideBlank(row("TitleRateSheetKey"), 0, ""))
                        db.AddParameter("@AnyoneChargeTime", OverrideBlank(row("AnyoneChargeTime"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@ForecastForceToFF", OverrideBlank(row("ForecastForceToFF"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@SetTaxableOnInvoice", OverrideBlank(row("SetTaxableOnInvoice"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@AvalaraTaxCodeKey", DBValue(row("AvalaraTaxCodeKey")), Nothing, Nothing)
                        db.AddParameter("@LimitProjectServices", OverrideBlank(row("LimitProjectServices"), 0, ""), Nothing, Nothing)
                        db.AddParameter("@RequireCommentsOnTimePj", SqlDbType.TinyInt, 16, requireCommentsOnTimePj, Nothing, Nothing)

                        ' The setup call is wrapped so that one expected SQL Server error can be
                        ' turned into a readable message for this project while the loop
                        ' continues.
                        Try
                            db.ExecNonQuery("sptProjectUpdateSetup")
                        Catch ex As Exception
                            errorMessage = ex.Message
                            ' Only SQL Server's "Cannot create a row of size" error is converted,
                            ' into a message asking the user to shorten the notes text. The
                            ' ClientLabel request parameter supplies the wording in that message.
                            If InStr(errorMessage, "Cannot create a row of size") > 0 Then
                                errorMessage = "The information entered under the Status section is too large<br>"
                                errorMessage = errorMessage & "Please reduce the text in Comments & Notes and or " & OverrideBlank(parms("ClientLabel")) & " Status"
                            Else
                                ' Any other error is rethrown. It reaches the outer Catch, which
                                ' records it and skips everything left in the request, including
                                ' the remaining projects.
                                Throw ex
                            End If
                        End Try
                        ' A failed close is one with a negative procedure return value or a
                        ' captured message. On failure the project gets an error entry and is
                        ' removed from the key list; on success the logging and follow-up steps
                        ' run.
                        If db.ReturnValue < 0 Or Len(errorMessage) > 0 Then
                            Select Case db.ReturnValue
                                ' For -305 to -301, -9 and -2, besides recording the code,
                                ' response("setClosed") is set to 0. The other listed codes are
                                ' only recorded, and an unlisted negative code adds no code entry
                                ' here but still removes the project below.
                                Case -305
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                    response("setClosed") = 0
                                Case -304
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                    response("setClosed") = 0
                                Case -303
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                    response("setClosed") = 0
                                Case -302
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                    response("setClosed") = 0
                                Case -301
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                    response("setClosed") = 0
                                Case -13
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case -12
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case -11
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case -10
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case -9
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                    response("setClosed") = 0
                                Case -8
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case -7
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case -6
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case -5
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case -4
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case -2
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                    response("setClosed") = 0
                                Case -1
                                    appendError(db.ReturnValue.ToString, "", projectKey, "updateProjectMulti")
                                Case Else

                            End Select
                            ' The readable row-size message is added as its own error entry,
                            ' separate from any return-code entry.
                            If Len(errorMessage) > 0 Then : appendError(errorMessage, "row", "", "")
                            End If
                            ' Removal matches the key's exact string form, so "11" leaves
                            ' "10,11,12" as "10,12". A key sent as " 11" or "011" would not match
                            ' and would stay in the list.
                            updateprojects.Remove(projectKey.ToString)
                        Else
                            ' Success path: the close is logged, then optional status-code and
                            ' billed-date entries, then optional task completion. After that the
                            ' notification is sent and the status and Active flag are written.
                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Closed", projectKey, "Project was closed by " & rights.FullName, projectNumber, "", 0)
                            addChangeValue(notifyUserList, "Change Closed Status", f.GetUserName(userKey), "Project was closed")

                            ' The status-name change is logged only when the client sends a
                            ' non-empty InactiveProjectStatus name. The old name comes from the
                            ' snapshot row.
                            If OverrideBlank(options("InactiveProjectStatus"), "") <> "" Then
                                f.LogEvent(companyKey, userKey, "Project", projectKey, "Inactive Project Status Code Changed", projectKey, "Inactive Project Status Code was changed from '" & closingProjectStatus & "' to '" & options("InactiveProjectStatus") & "'", "", "", 0)
                                addChangeValue(notifyUserList, "Inactive Project Status Code", f.GetUserName(userKey), "Inactive Project Status Code was changed from '" & closingProjectStatus & "' to '" & options("InactiveProjectStatus") & "'")
                            End If

                            If OverrideBlank(options("MarkAsBilledDate"), "") <> "" Then
                                f.LogEvent(companyKey, userKey, "Project", projectKey, "Mark As Billed Date Changed", projectKey, "Mark As Billed Date was changed to '" & options("MarkAsBilledDate") & "'", "", "", 0)
                                addChangeValue(notifyUserList, "Mark As Billed Date", f.GetUserName(userKey), "Mark As Billed Date changed to '" & options("MarkAsBilledDate") & "'")
                            End If

                            ' Completing open tasks: each task under 100 percent complete is
                            ' marked complete through sptTaskSetComplete. Example: tasks at 40 and
                            ' 100 percent give one completion call, for the first task only.
                            If completeOpenTasks = 1 Then
                                'Complete All Tasks in the Project
                                db.RemoveParameters(False)
                                db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
                                Dim dtTasks As DataTable = db.ExecuteDataTable("sptTaskGetList")
                                For Each tRow As Object In dtTasks.Rows
                                    If OverrideBlank(tRow("PercComp"), 0, "") < 100 Then
                                        db.RemoveParameters(False)
                                        db.AddParameter("@TaskKey", DBValue(tRow("TaskKey"), 0), Nothing, Nothing)
                                        db.AddParameter("@UserKey", userKey, Nothing, Nothing)
                                        ' The completion date given to each task is the
                                        ' MarkAsBilledDate option, not the current date.
                                        db.AddParameter("@CompleteDate", DBDateValue(options("MarkAsBilledDate"), False), Nothing, Nothing)
                                        db.AddParameter("@ServiceKey", 0, 0, 0)
                                        db.AddParameter("@ForcePercCompSeparateOff", 1, Nothing, Nothing)
                                        ' @ProjectKey and @PercComp are registered as outputs
                                        ' because sptTaskSetComplete returns them. Their values
                                        ' are not read.
                                        db.AddParameter("@ProjectKey", SqlDbType.Int, ParameterDirection.Output)
                                        db.AddParameter("@PercComp", SqlDbType.Int, ParameterDirection.Output)
                                        db.ExecNonQuery("sptTaskSetComplete")
                                    End If
                                Next

                                'Check task dependencies
                                db.RemoveParameters(False)
                                db.AddParameter("@ProjectKey", projectKey, Nothing, Nothing)
                                db.AddParameter("@ForceToBottom", 0, 0, 0)
                                db.AddParameter("@ScheduleLock", 0, 0, 0)

                                db.ExecNonQuery("sptCrossProjectPredsQueueUpdate")
                            End If

                            ' Sends this project's notification list before the status write
                            ' below.
                            notifyUsersOfChanges(projectKey, notifyUserList)
                            projectsClosed = True
                            ' The status written here is re-read from the options, so it can
                            ' differ from the one sent to the setup procedure when the chosen
                            ' status is active. Active is forced to 0 for a closed project.
                            updateProjectStatusKey = OverrideBlank(options("ProjectStatusKey"), 0, "")
                            sql = ""
                            sql &= "ProjectStatusKey = " & updateProjectStatusKey
                            db.ExecNonQuery(CommandType.Text, "Update tProject Set " & sql & ", Active = 0  Where ProjectKey in (" & CStr(projectKey) & ")", True)

                            ' For template projects, TemplateActive is written back from the
                            ' snapshot.
                            If OverrideBlank(row("Template"), 0, "") = 1 Then
                                db.RemoveParameters(False)
                                db.ExecNonQuery(CommandType.Text, "Update tProject Set TemplateActive = " & OverrideBlank(row("TemplateActive"), 0, "") & " Where ProjectKey = " & CStr(projectKey), True)

                                ' When the ShowICTSetup preference is 1, the template's GL company
                                ' access is replaced. The existing rows are deleted, then one row
                                ' is inserted per comma-separated value in TemplateGLCompanyKey.
                                ' Example: "3,7" gives two inserts, for 3 and 7.
                                If OverrideBlank(f.GetPreference(companyKey, "ShowICTSetup"), 0, "") = 1 Then
                                    db.RemoveParameters(False)
                                    db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
                                    db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                                    db.ExecNonQuery("sptTemplateGLCompanyAccessDelete")
                                    Dim arrGLCompanyKeys As Array
                                    arrGLCompanyKeys = row("TemplateGLCompanyKey").ToString.Split(",")
                                    If Not arrGLCompanyKeys Is Nothing Then
                                        For i As Integer = 0 To arrGLCompanyKeys.Length - 1
                                            db.RemoveParameters(False)
                                            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                                            db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
                                            ' Each list entry goes through CInt, so the column is
                                            ' expected to hold only integer keys separated by
                                            ' commas.
                                            db.AddParameter("@GLCompanyKey", SqlDbType.Int, CInt(arrGLCompanyKeys.GetValue(i)))
                                            db.ExecNonQuery("sptTemplateGLCompanyAccessInsert")
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' The surviving keys become the new key list, and keyTable is regenerated.
                    ' Later bulk statements that join #tProjectKeys then leave out projects that
                    ' failed to close.
                    updatedKeys = updateprojects.ToArray(Type.GetType("System.String"))
                    keys = String.Join(",", updatedKeys)
                    keyTable = buildKeyTable(keys)
                End If

                'Reopen the selected projects
                If closeStatus = 1 And changeCloseProject = 0 Then
                    For Each row In projectsTable.Rows
                        projectKey = OverrideBlank(row("ProjectKey"), 0, "")
                        projectNumber = OverrideNull(row("ProjectNumber"), "")
                        closedFlag = OverrideNull(row("Closed"), 0)
                        notifyUserList = New ArrayList()
                        sql = ""

                        db.RemoveParameters(False)
                        ' Only projects whose snapshot Closed flag is 1 have Closed and
                        ' ProjectCloseDate cleared, but the reopen is logged and notified for
                        ' every row.
                        If closedFlag = 1 Then : db.ExecNonQuery(CommandType.Text, "Update tProject Set Closed = 0, ProjectCloseDate = Null Where ProjectKey = " & projectKey, True)
                        End If
                        f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Reopened", projectKey, "Project was reopened by " & rights.FullName, projectNumber, "", 0)
                        addChangeValue(notifyUserList, "Project Reopened", f.GetUserName(userKey), "Project was reopened")
                        notifyUsersOfChanges(projectKey, notifyUserList)


                        'Change Project Status Key
                        If options("changeProjectStatus") Then
                            Dim isOpen As Integer = 0
                            updateProjectStatusKey = SQLValue(options("ProjectStatusKey"), False)
                            db.RemoveParameters(False)
                            db.AddParameter("@ProjectStatusKey", updateProjectStatusKey, Nothing, Nothing)
                            Dim dr As DataRow = db.ExecuteDataRow("sptProjectStatusGet")
                            If db.Populated Then
                                isOpen = SQLValue(dr("IsActive"), False)
                            End If


                            sql &= "ProjectStatusKey = " & updateProjectStatusKey
                            db.ExecNonQuery(CommandType.Text, "Update tProject Set " & sql & ", Active = " & isOpen & " Where ProjectKey in (" & CStr(projectKey) & ")", True)
                        End If
                    Next
                End If

                ' Field-update phase. It runs when no close or reopen was requested, or after a
                ' close in which at least one project succeeded.
                If closeStatus = 0 Or projectsClosed Then
                    Dim isOpen As Integer = 0
                    Dim errorStatus As Boolean = True
                    Dim updatedKeyList As String = ""

                    ' Status changes are applied one project at a time, unlike most other fields,
                    ' which go into a single bulk SET clause at the end.
                    If options("changeProjectStatus") Then
                        Dim statusSql As String = ""
                        updateProjectStatusKey = SQLValue(options("ProjectStatusKey"), False)
                        statusSql &= "ProjectStatusKey = " & updateProjectStatusKey

                        For Each row In projectsTable.Rows
                            notifyUserList = New ArrayList()
                            Dim updatedRow As DataRow
                            Dim tmpsql As String
                            Dim projStatus As String
                            Dim oldProjectStatusKey As Long
                            Dim disallowUpdate As Integer = 0

                            ' VB's And binds tighter than Or, so this reads as Closed Or (Locked
                            ' And Not right). A closed project is refused regardless of rights,
                            ' and a locked-status project is refused only when the user lacks the
                            ' prjEditLocked right.
                            If OverrideNull(row("Closed"), 0) Or OverrideNull(row("Locked"), 0) And Not hasRight("prjEditLocked", True) Then
                                disallowUpdate = 1
                            End If

                            If Not disallowUpdate = 1 Then
                                projectKey = OverrideBlank(row("ProjectKey"), 0, "")
                                projStatus = OverrideBlank(row("ProjectStatus"))
                                oldProjectStatusKey = OverrideBlank(row("ProjectStatusKey"), 0, "")

                                db.RemoveParameters(False)
                                db.AddParameter("@ProjectStatusKey", updateProjectStatusKey, Nothing, Nothing)
                                ' Looks up the new status on every pass. isOpen is declared
                                ' outside the loop, so if a lookup returns nothing the value from
                                ' an earlier pass remains.
                                Dim dr As DataRow = db.ExecuteDataRow("sptProjectStatusGet")
                                If db.Populated Then
                                    isOpen = SQLValue(dr("IsActive"), False)
                                End If
                                ' DateUpdated is written from DateTime.UtcNow converted with
                                ' ToString, so its text format follows the server's current
                                ' culture.
                                tmpsql = "Update tProject Set " & statusSql & ", Active = " & isOpen & ", DateUpdated = '" & DateTime.UtcNow.ToString() & "' Where ProjectKey  = " & CStr(projectKey)

                                db.ExecNonQuery(CommandType.Text, tmpsql, True)

                                'Check if project updated
                                tmpsql = "Select p.*, ps.ProjectStatus from tProject p (nolock) inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey Where ProjectKey = " & CStr(projectKey)
                                updatedRow = db.ExecuteDataRow(CommandType.Text, tmpsql)

                                ' Records this project's old and new status keys into the shared
                                ' delayed-notification list that goes back to the caller.
                                notifyUsersDelay(notifyUserDelayList, projectKey, oldProjectStatusKey, updateProjectStatusKey, userEmail)

                                ' Builds the list of projects whose status was changed, separated
                                ' by ", ". Example: keys 10 then 12 give "10, 12".
                                If updatedKeyList.Length > 0 Then
                                    updatedKeyList = updatedKeyList & ", " & projectKey.ToString
                                Else
                                    updatedKeyList = projectKey.ToString
                                End If
                            Else
                                ' One refused project clears allAvailable. That skips the final
                                ' bulk SET update for the whole selection, not just for this
                                ' project.
                                allAvailable = False
                                errorStatus = False

                                projectKey = OverrideBlank(row("ProjectKey"), 0, "")
                                appendError("Status was not changed. Project is either closed or in locked status.", "row", projectKey, "updateProjectMulti")
                            End If
                        Next
                    End If

                    ' When some project was refused, keyTable is narrowed to the projects whose
                    ' status did change. Because allAvailable is then False, the narrowed table
                    ' only affects the billing-group GL company query below.
                    If Not errorStatus Then
                        keyTable = buildKeyTable(updatedKeyList)
                    End If

                    ' Second pass over the snapshot. It builds the bulk SET clause and logs every
                    ' requested change per project. sql is reset at the start of each pass, so the
                    ' bulk update after the loop uses the clause left by the final project.
                    For Each projectItem As Object In projectsTable.Rows
                        sql = ""
                        ' A fresh read of the project through GetProjectRow. The before-values for
                        ' logging come from here rather than from the snapshot.
                        Dim projectRow As DataRow = f.GetProjectRow(projectItem("ProjectKey"))
                        Dim thisProjectNumber As String
                        notifyUserList = New ArrayList()

                        ' Change billing status
                        If options("changeProjectBillingStatus") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "ProjectBillingStatusKey = " & SQLValue(options("ProjectBillingStatusKey"), False)
                        End If

                        'Change GL Office
                        If options("changeOffice") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "OfficeKey = " & SQLValue(options("OfficeKey"), False)
                        End If

                        'Change Project Type
                        If options("changeProjectType") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "ProjectTypeKey = " & SQLValue(options("ProjectTypeKey"), False)
                        End If

                        'Change Acct Mngr.
                        If options("changeAccountManager") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            ' A positive manager key is both written into the SET clause and
                            ' assigned to every selected project through sptAssignmentInsert with
                            ' a null hourly rate. A zero or missing key clears the column to NULL
                            ' instead.
                            If OverrideBlank(options("AccountManagerKey"), 0, "") > 0 Then
                                sql &= "AccountManager = " & SQLValue(options("AccountManagerKey"), False)
                                ' This inner loop runs inside the outer per-project loop and
                                ' reuses row and projectKey. With three projects it makes nine
                                ' assignment calls, and afterwards projectKey holds the last table
                                ' row's key.
                                For Each row In projectsTable.Rows
                                    db.RemoveParameters(False)
                                    projectKey = OverrideBlank(row("ProjectKey"), 0, "")
                                    db.AddParameter("@ProjectKey", projectKey, Nothing, Nothing)
                                    db.AddParameter("@UserKey", SQLValue(options("AccountManagerKey"), False), Nothing, Nothing)
                                    db.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
                                    db.ExecNonQuery("sptAssignmentInsert")
                                Next
                            Else : sql &= "AccountManager = NULL"
                            End If
                        End If

                        'Change Proj. Mngr.
                        If options("changeProjectManager") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            ' Same rule as the account manager: a positive key sets the column and
                            ' adds an assignment on every selected project, otherwise the column
                            ' is set to NULL.
                            If OverrideBlank(options("ProjectManagerKey"), 0, "") > 0 Then
                                sql &= "ProjectManager = " & SQLValue(options("ProjectManagerKey"), False)
                                For Each row In projectsTable.Rows
                                    db.RemoveParameters(False)
                                    projectKey = OverrideBlank(row("ProjectKey"), 0, "")
                                    db.AddParameter("@ProjectKey", projectKey, Nothing, Nothing)
                                    db.AddParameter("@UserKey", SQLValue(options("ProjectManagerKey"), False), Nothing, Nothing)
                                    db.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
                                    db.ExecNonQuery("sptAssignmentInsert")
                                Next
                            Else
                                sql &= "ProjectManager = NULL"
                            End If
                        End If

                        'Change Billing Manager
                        If options("changeBillingManager") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            ' A positive key sets the billing manager; anything else clears it to
                            ' NULL. No assignment rows are added for this role.
                            If OverrideBlank(options("BillingManagerKey"), 0, "") > 0 Then
                                sql &= "BillingManagerKey = " & SQLValue(options("BillingManagerKey"), False)
                            Else
                                sql &= "BillingManagerKey = NULL"
                            End If
                        End If
                        'Change Key People 1
                        If options("changeKeyPeople1") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "KeyPeople1 = " & SQLValue(options("KeyPeople1"), False)
                        End If
                        'Change Key People 2
                        If options("changeKeyPeople2") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "KeyPeople2 = " & SQLValue(options("KeyPeople2"), False)
                        End If
                        'Change Key People 3
                        If options("changeKeyPeople3") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "KeyPeople3 = " & SQLValue(options("KeyPeople3"), False)
                        End If
                        'Change Key People 4
                        If options("changeKeyPeople4") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "KeyPeople4 = " & SQLValue(options("KeyPeople4"), False)
                        End If
                        'Change Key People 5
                        If options("changeKeyPeople5") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "KeyPeople5 = " & SQLValue(options("KeyPeople5"), False)
                        End If
                        'Change Key People 6
                        If options("changeKeyPeople6") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "KeyPeople6 = " & SQLValue(options("KeyPeople6"), False)
                        End If
                        'Change Color
                        If options("changeColor") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "ProjectColor = " & SQLValue(options("ProjectColor"), False)
                        End If
                        If options("changeStatusNote") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "StatusNotes = " & SQLValue(options("StatusNote"), False)
                        End If
                        If options("changeNextSteps") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "DetailedNotes = " & SQLValue(options("NextSteps"), False)
                        End If
                        If options("changeClientNotes") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "ClientNotes = " & SQLValue(options("ClientNotes"), False)
                        End If
                        ' The billing group is applied only when the selected projects and the
                        ' group belong to the same GL company, unless the group is being cleared
                        ' with key 0.
                        If options("changeProjectBillingGroup") Then
                            db.RemoveParameters(False)
                            ' Collects the distinct GL companies of the projects in keyTable, with
                            ' NULL read as 0. Exactly one distinct value means all projects share
                            ' a company; two or more leave GLCompanyKey unchanged.
                            Dim dt As DataTable = db.ExecuteDataTable(CommandType.Text, keyTable & " SELECT DISTINCT ISNULL(GLCompanyKey, 0) AS GLCompanyKey FROM tProject p (nolock) INNER JOIN #tProjectKeys tmp ON (tmp.ProjectKey = p.ProjectKey)")
                            If dt.Rows.Count = 1 Then
                                GLCompanyKey = dt.Rows(0)("GLCompanyKey")
                            End If

                            ' Example: all projects in company 4 and the group in company 4 sets
                            ' the group. The same projects with a group in company 6 record an
                            ' error. Projects spread over companies 4 and 6 leave GLCompanyKey at
                            ' -1 and also record an error, unless the group key is 0.
                            If GLCompanyKey >= 0 Or options("BillingGroupKey") = 0 Then

                                ' For a group key of 0 no lookup happens, so the empty object
                                ' stays, and the "= 0" test on the group key accepts the change.
                                Dim row1 As New ASObject
                                If options("BillingGroupKey") > 0 Then
                                    db.RemoveParameters(False)
                                    row1 = db.ExecuteASObject(CommandType.Text, "SELECT ISNULL(GLCompanyKey, 0) AS GLCompanyKey FROM tBillingGroup (nolock) WHERE BillingGroupKey = " & SQLValue(options("BillingGroupKey"), False), "")
                                End If
                                If row1("GLCompanyKey") = GLCompanyKey Or options("BillingGroupKey") = 0 Then
                                    If sql.Length > 0 Then : sql &= ", "
                                    End If
                                    sql &= "BillingGroupKey = " & SQLValue(options("BillingGroupKey"), False)
                                Else
                                    ' A group whose GL company comes back as -1 is accepted
                                    ' without a match.
                                    If row1("GLCompanyKey") = -1 Then
                                        If sql.Length > 0 Then : sql &= ", "
                                        End If
                                        sql &= "BillingGroupKey = " & SQLValue(options("BillingGroupKey"), False)
                                    Else
                                        ' The error carries whatever projectKey was last set,
                                        ' which may be the key from the manager-assignment loop
                                        ' rather than the current project.
                                        appendError("Billing Group was not changed. Not all Projects selected were from the same GL Company as the selected Billing Group.", "", projectKey, "updateProjectMulti")
                                    End If
                                End If
                            Else
                                appendError("Billing Group was not changed. Not all Projects selected were from the same GL Company as the selected Billing Group.", "", projectKey, "updateProjectMulti")
                            End If
                        End If

                        'Change Client Project Number
                        If options("changeClientProjectNumber") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "ClientProjectNumber = " & SQLValue(options("ClientProjectNumber"), False)
                        End If

                        If options("changeDoNotPostWIP") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "DoNotPostWIP = " & SQLValue(options("DoNotPostWIP"), False)
                        End If

                        If options("changeRequireCommentsOnTimePj") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "RequireCommentsOnTimePj = " & SQLValue(options("RequireCommentsOnTimePj"), False)
                        End If

                        If options("changeAvalaraTaxCode") Then
                            If sql.Length > 0 Then : sql &= ", "
                            End If
                            sql &= "AvalaraTaxCodeKey = " & SQLValue(options("AvalaraTaxCodeKey"), False)
                        End If

                        'Change Billing Method
                        Dim canChangeBillingMethod As Boolean = True

                        If options("changeBillingMethod") Then

                            ' Billing method rules for non-planning projects. Method 1 clears
                            ' ExpensesNotIncluded and the retainer. Method 2 takes
                            ' ExpensesNotIncluded from the options and clears the retainer. Any
                            ' other method needs a retainer whose client matches the project's
                            ' client.
                            If OverrideBlank(projectRow("PlanningProject"), 0, "") = 0 Then


                                If sql.Length > 0 Then : sql &= ", "
                                End If
                                If options("BillingMethod") = 1 Then
                                    sql &= "BillingMethod = " & SQLValue(options("BillingMethod"), False) & ", ExpensesNotIncluded = 0, RetainerKey = null"
                                ElseIf options("BillingMethod") = 2 Then
                                    sql &= "BillingMethod = " & SQLValue(options("BillingMethod"), False) & ", ExpensesNotIncluded = " & SQLValue(OverrideBlank(options("ExpensesNotIncluded"), 0, ""), False) & ", RetainerKey = null"
                                Else
                                    db.RemoveParameters(False)
                                    db.AddParameter("@RetainerKey", OverrideBlank(options("RetainerKey"), 0, ""), Nothing, Nothing)
                                    ' The retainer is looked up by RetainerKey, and its ClientKey
                                    ' is compared with the project's ClientKey from GetProjectRow.
                                    ' Example: project client 20 with retainer client 20 links the
                                    ' retainer; retainer client 21 records an error for this
                                    ' project.
                                    Dim row2 As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptRetainerGet")
                                    If projectRow("ClientKey") = row2("ClientKey") Then
                                        sql &= "BillingMethod = " & SQLValue(options("BillingMethod"), False) & ", ExpensesNotIncluded = 0, RetainerKey = " & SQLValue(OverrideBlank(options("RetainerKey"), 0, ""), False)
                                    Else
                                        canChangeBillingMethod = False
                                        projectKey = OverrideBlank(projectItem("ProjectKey"), 0, "")
                                        appendError("Billing method not changed. Project client does not match selected retainers client.", "row", projectKey, "updateProjectMulti")
                                    End If
                                End If

                            Else
                                ' Planning projects accept only methods 1 and 2 with the same
                                ' column rules. A retainer-based method is refused with an error.
                                If sql.Length > 0 Then : sql &= ", "
                                End If
                                If options("BillingMethod") = 1 Then
                                    sql &= "BillingMethod = " & SQLValue(options("BillingMethod"), False) & ", ExpensesNotIncluded = 0, RetainerKey = null"
                                ElseIf options("BillingMethod") = 2 Then
                                    sql &= "BillingMethod = " & SQLValue(options("BillingMethod"), False) & ", ExpensesNotIncluded = " & SQLValue(OverrideBlank(options("ExpensesNotIncluded"), 0, ""), False) & ", RetainerKey = null"
                                Else
                                    canChangeBillingMethod = False
                                    projectKey = OverrideBlank(projectItem("ProjectKey"), 0, "")
                                    appendError("Billing method not changed. Project is planning project.", "row", projectKey, "updateProjectMulti")
                                End If
                            End If

                        End If

                        Dim thisProjectKey As Object = projectItem("ProjectKey")
                        ' A second GetProjectRow read. It gives the project number used in the log
                        ' entries and the rate and markup lock flags checked below.
                        Dim rowData As DataRow = f.GetProjectRow(thisProjectKey)
                        thisProjectNumber = OverrideNull(rowData("ProjectNumber"), "")


                        ' A billing status change is passed to the dashboard's notifier with the
                        ' old key from the project row and the new key from the options.
                        If options("changeProjectBillingStatus") Then
                            Dim oldProjectBillingStatusKey As Long = OverrideBlank(projectRow("ProjectBillingStatusKey"), 0, "")
                            Dim newProjectBillingStatusKey As Long = options("ProjectBillingStatusKey")

                            Dim dash0 As New Dashboard()
                            dash0.companyKey = companyKey
                            dash0.userKey = userKey
                            dash0.NotifyUsers2(thisProjectKey, oldProjectBillingStatusKey, newProjectBillingStatusKey, companyKey, userKey, userEmail, Nothing)
                        End If


                        ' The logging blocks below share one pattern. When the old value is
                        ' non-empty and differs from the new one, the entry reads "changed from
                        ' old to new"; otherwise it reads "updated to new". Example: old office
                        ' "East" with new "West" gives "Office was changed from 'East' to 'West'".
                        If options("changeOffice") Then
                            Dim oldOfficeName As String = OverrideNull(projectRow("OfficeName"))
                            If oldOfficeName.Length > 0 And oldOfficeName <> OverrideBlank(options("OfficeName"), "") Then
                                changeValue = "Office was changed from '" & oldOfficeName & "' to '" & OverrideBlank(options("OfficeName"), "") & "'"
                            Else
                                changeValue = "Office was updated to '" & OverrideBlank(options("OfficeName"), "") & "'"
                            End If

                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Office Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Office", f.GetUserName(userKey), changeValue)
                        End If
                        ' The tax code entry uses the tax code name from the options in its text.
                        ' It is queued under the notification label "Product".
                        If options("changeAvalaraTaxCode") Then
                            Dim oldCode As String = OverrideNull(projectRow("AvalaraTaxCode"))
                            If oldCode.Length > 0 And oldCode <> OverrideBlank(options("AvalaraTaxCodeKey"), "") Then
                                changeValue = "Avalara Tax Code was changed from '" & oldCode & "' to '" & OverrideBlank(options("AvalaraTaxCode"), "") & "'"
                            Else
                                changeValue = "Avalara Tax Code was updated to '" & OverrideBlank(options("AvalaraTaxCode"), "") & "'"
                            End If

                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Avalara Tax Code Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Product", f.GetUserName(userKey), changeValue)
                        End If

                        ' Unlike the other fields, a project type change is logged only when the
                        ' project already had a type name and the new name differs.
                        If options("changeProjectType") Then
                            Dim oldTypeName As String = OverrideNull(projectRow("ProjectTypeName"))
                            If oldTypeName.Length > 0 And oldTypeName <> OverrideNull(options("ProjectTypeName")) Then
                                changeValue = "Project Type was changed from '" & oldTypeName & "' to '" & OverrideNull(options("ProjectTypeName")) & "'"
                                f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Project Type Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                                addChangeValue(notifyUserList, "Project Type", f.GetUserName(userKey), changeValue)
                            End If
                        End If

                        If options("changeAccountManager") Then
                            Dim oldManagerName As String = OverrideNull(projectRow("AccountManagerName"))
                            If oldManagerName.Length > 0 And oldManagerName <> OverrideBlank(options("AccountManagerName"), "") Then
                                changeValue = "Account Manager was changed from '" & oldManagerName & "' to '" & OverrideBlank(options("AccountManagerName"), "") & "'"
                            Else
                                changeValue = "Account Manager was updated to '" & OverrideBlank(options("AccountManagerName"), "") & "'"
                            End If

                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Account Manager Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Account Manager", f.GetUserName(userKey), changeValue)
                        End If

                        If options("changeProjectManager") Then
                            Dim oldManagerName As String = OverrideNull(projectRow("ProjectManagerName"))
                            If oldManagerName.Length > 0 And oldManagerName <> OverrideBlank(options("ProjectManagerName"), "") Then
                                changeValue = "Project Manager was changed from '" & oldManagerName & "' to '" & OverrideBlank(options("ProjectManagerName"), "") & "'"
                            Else
                                changeValue = "Project Manager was updated to '" & OverrideBlank(options("ProjectManagerName"), "") & "'"
                            End If

                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Project Manager Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Project Manager", f.GetUserName(userKey), changeValue)
                        End If
                        If options("changeBillingManager") Then
                            Dim oldManagerName As String = OverrideNull(projectRow("BillingManagerName"))
                            If oldManagerName.Length > 0 And oldManagerName <> OverrideBlank(options("BillingManagerName"), "") Then
                                changeValue = "Billing Manager was changed from '" & oldManagerName & "' to '" & OverrideBlank(options("BillingManagerName"), "") & "'"
                            Else
                                changeValue = "Billing Manager was updated to '" & OverrideBlank(options("BillingManagerName"), "") & "'"
                            End If

                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Billing Manager Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Billing Manager", f.GetUserName(userKey), changeValue)
                        End If
                        If options("changeStatusNote") Then
                            Dim oldStatusNotes As String = OverrideNull(projectRow("StatusNotes"), "")
                            If oldStatusNotes.Length > 0 And oldStatusNotes <> OverrideBlank(options("StatusNote")) Then
                                changeValue = "Status Note was changed from '" & oldStatusNotes & "' to '" & OverrideNull(options("StatusNote"), "") & "'"
                            Else
                                changeValue = "Status Note was updated to '" & OverrideNull(options("StatusNote"), "") & "'"

                            End If
                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Project Status Notes Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)

                            addChangeValue(notifyUserList, "Status Notes", f.GetUserName(userKey), changeValue)
                        End If
                        ' Old next-steps and client-notes values are read with OverrideBlank,
                        ' while the status note uses OverrideNull. The texts being compared are
                        ' the same in each case.
                        If options("changeNextSteps") Then
                            Dim oldNextSteps As String = OverrideBlank(projectRow("DetailedNotes"))
                            If oldNextSteps.Length > 0 And oldNextSteps <> OverrideBlank(options("NextSteps")) Then
                                changeValue = "Next Steps changed from '" & oldNextSteps & "' to '" & OverrideBlank(options("NextSteps")) & "'"
                            Else
                                changeValue = "Next Steps were updated to '" & OverrideBlank(options("NextSteps")) & "'"
                            End If
                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Project Next Steps Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Next Steps", f.GetUserName(userKey), changeValue)
                        End If
                        If options("changeClientNotes") Then
                            Dim oldClientNotes As String = OverrideBlank(projectRow("ClientNotes"))
                            If oldClientNotes.Length > 0 And oldClientNotes <> OverrideBlank(options("ClientNotes")) Then
                                changeValue = "Client Notes changed from '" & oldClientNotes & "' to '" & OverrideBlank(options("ClientNotes")) & "'"
                            Else
                                changeValue = "Client Notes were updated to '" & OverrideBlank(options("ClientNotes")) & "'"
                            End If
                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Project Client Notes Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Client Notes", f.GetUserName(userKey), changeValue)
                        End If
                        If options("changeColor") Then
                            Dim oldProjectColor As String = OverrideNull(projectRow("ProjectColor"), "")
                            If oldProjectColor.Length > 0 And oldProjectColor <> OverrideNull(options("ProjectColor"), "") Then
                                changeValue = "Color was changed from '" & oldProjectColor & "' to '" & OverrideNull(options("ProjectColor"), "") & "'"
                            Else
                                changeValue = "Color was updated to '" & OverrideNull(options("ProjectColor"), "") & "'"

                            End If
                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Project Color Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)

                            addChangeValue(notifyUserList, "Color", f.GetUserName(userKey), changeValue)
                        End If

                        If options("changeClientProjectNumber") Then
                            Dim newPN As String = OverrideNull(options("ClientProjectNumber"), "")
                            Dim origPN As String = OverrideNull(projectRow("ClientProjectNumber"), "")
                            ' For the client project number, only the presence of an old value
                            ' decides the wording. An unchanged value is still logged as "changed
                            ' from X to X".
                            If origPN.Length > 0 Then
                                changeValue = "Client Project Number was changed from '" & origPN & "' to '" & newPN & "'"
                            Else
                                changeValue = "Client Project Number was updated to '" & newPN & "'"
                            End If
                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Client Project Number Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Client Project Number", f.GetUserName(userKey), changeValue)
                        End If

                        ' Billing group codes for the log text are resolved from the old and new
                        ' keys. An old key of 0 gives the "updated to" form.
                        If options("changeProjectBillingGroup") Then
                            Dim newBGKey As Long = OverrideBlank(options("BillingGroupKey"), 0, "")
                            Dim originalBGKey As Long = OverrideBlank(projectRow("BillingGroupKey"), 0, "")
                            If originalBGKey > 0 And originalBGKey <> newBGKey Then
                                changeValue = "Billing Group was changed from '" & f.GetBillingGroupCode(originalBGKey) & "' to '" & f.GetBillingGroupCode(newBGKey) & "'"
                            Else : changeValue = "Billing Group was updated to '" & f.GetBillingGroupCode(newBGKey) & "'"
                            End If
                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Billing Group Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Billing Group", f.GetUserName(userKey), changeValue)
                        End If

                        ' Logs and queues a Do Not Post to WIP entry with a Yes or No message for
                        ' the project.
                        If options("changeDoNotPostWIP") Then
                            Dim oldDoNotPostWIP As String = OverrideBlank(projectRow("DoNotPostWIP"), "")
                            If oldDoNotPostWIP.Length > 0 And oldDoNotPostWIP <> OverrideNull(projectRow("ProjectTypeName")) Then
                                changeValue = "Do Not Post to WIP was changed to 'Yes'"
                            Else
                                changeValue = "Do Not Post to WIP was changed to 'No'"
                            End If
                            f.LogEvent(companyKey, userKey, "Project", thisProjectKey, "Do Not Post to WIP Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                            addChangeValue(notifyUserList, "Do Not Post to WIP", f.GetUserName(userKey), changeValue)
                        End If

                        ' The billing method change is logged only for non-planning projects whose
                        ' request was not refused, and only when the new method is positive.
                        If options("changeBillingMethod") AndAlso OverrideBlank(projectRow("PlanningProject"), 0, "") = 0 AndAlso canChangeBillingMethod Then
                            Dim origBM As Integer = OverrideBlank(projectRow("BillingMethod"), 0, "")
                            Dim newBM As Integer = OverrideBlank(options("BillingMethod"), 0, "")
                            If newBM > 0 Then
                                changeValue = "Billing Method was changed to " & OverrideBlank(options("BillingMethodName"), "")
                                f.LogEvent(companyKey, userKey, "Project", projectKey, "Billing Method Changed", thisProjectKey, changeValue, thisProjectNumber, "", 0)
                                addChangeValue(notifyUserList, "Billing Method", f.GetUserName(userKey), changeValue)
                            End If

                        End If

                        ' Update project labor rate fields
                        If options("changeGetLaborRateFrom") Then

                            Dim lockLaborRate As Long = OverrideNull(rowData("LockLaborRate"), 0)
                            If lockLaborRate <> 1 Or permissions.Admin Then
                                ' Add the data to the project row for the notification
                                ' and update the project fields.
                                projectNumber = OverrideBlank(rowData("ProjectNumber"))
                                projectKey = OverrideBlank(rowData("ProjectKey"), 0, "")
                                Dim origGetLaborRateFrom As Long = OverrideNull(projectRow("GetRateFrom"), 0)
                                Dim origTimeRateSheetKey As Long = OverrideBlank(projectRow("TimeRateSheetKey"), 0, "")
                                Dim origTitleRateSheetKey As Long = OverrideBlank(projectRow("TitleRateSheetKey"), 0, "")
                                ' HourlyRate and OverrideRate are converted directly with CDec and
                                ' CLng, so they must be non-null in the project row, or the
                                ' conversion throws and the outer Catch ends the request.
                                Dim origHourlyRate As Decimal = CDec(projectRow("HourlyRate"))
                                Dim origOverrideRate As Long = CLng(projectRow("OverrideRate"))
                                Dim newLaborRateSql As String = ""

                                ' All five labor columns are written together from the options
                                ' whatever rate source is chosen. Choosing a rate source therefore
                                ' also overwrites the hourly rate, both rate sheet keys and the
                                ' override flag.
                                newLaborRateSql &= "GetRateFrom = " & SQLValue(options("GetRateFrom"), False)
                                newLaborRateSql &= ", HourlyRate = " & SQLValue(OverrideNull(options("HourlyRate"), 0.0, 2), False)
                                newLaborRateSql &= ", TimeRateSheetKey = " & SQLValue(options("TimeRateSheetKey"), False)
                                newLaborRateSql &= ", OverrideRate = " & SQLValue(OverrideNull(options("OverrideRate"), 0), False)
                                newLaborRateSql &= ", TitleRateSheetKey = " & SQLValue(options("TitleRateSheetKey"), False)

                                Dim newLaborRateSqlFull As String = "Update tProject Set " & newLaborRateSql & " Where ProjectKey  = " & CStr(projectKey)

                                db.ExecNonQuery(CommandType.Text, newLaborRateSqlFull, True)

                                ' The Select on the new rate source only decides what is logged.
                                ' Sources 2, 3, 5, 6, 9 and 10 log the fields that apply to them
                                ' when they differ, source 4 logs the source unconditionally, and
                                ' any other value logs nothing although the columns were still
                                ' updated.
                                Select Case OverrideBlank(options("GetRateFrom"), 0, "")
                                    Case 2 ' Effective - Project
                                        If origGetLaborRateFrom <> OverrideBlank(options("GetRateFrom"), 0, "") Then
                                            If origGetLaborRateFrom > 0 Then
                                                changeValue = "Get Labor Rate From was changed from '" & getLaborFromName(origGetLaborRateFrom) & "' to 'Project'"
                                            Else
                                                changeValue = "Get Labor Rate From was updated to 'Project'"
                                            End If

                                            addChangeValue(notifyUserList, "Get Labor Rate From", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If

                                        ' Only the Project source compares and logs the hourly
                                        ' rate. Example: stored 100 and new 120 gives "Hourly Rate
                                        ' was changed from '100' to '120'", and a stored rate of 0
                                        ' gives the "updated to" form.
                                        If CDbl(origHourlyRate) <> OverrideNull(options("HourlyRate")) Then
                                            If origHourlyRate > 0 Then

                                                changeValue = "Hourly Rate was changed from '" & CStr(origHourlyRate) & "' to '" & OverrideNull(options("HourlyRate"), 0.0, 2).ToString & "'"
                                            Else
                                                changeValue = "Hourly Rate was updated to '" & OverrideNull(options("HourlyRate"), 0.0, 2).ToString & "'"
                                            End If

                                            addChangeValue(notifyUserList, "Project Hourly Rate", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If

                                        ' The override flag is logged as a toggle. A stored 0 that
                                        ' differs becomes "Yes", and any other stored value
                                        ' becomes "No".
                                        If origOverrideRate <> OverrideNull(options("OverrideRate"), 0) Then
                                            If origOverrideRate = 0 Then
                                                changeValue = "Override Rate For Non Billable Services was changed to 'Yes'"
                                            Else
                                                changeValue = "Override Rate For Non Billable Services was changed to 'No'"
                                            End If
                                            addChangeValue(notifyUserList, "Override Rate For Non Billable Services", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If
                                    Case 3 ' Effective - Project/User
                                        If origGetLaborRateFrom <> OverrideBlank(options("GetRateFrom"), 0, "") Then
                                            If origGetLaborRateFrom > 0 Then
                                                changeValue = "Get Labor Rate From was changed from '" & getLaborFromName(origGetLaborRateFrom) & "' to 'Project/User'"
                                            Else
                                                changeValue = "Get Labor Rate From was updated to 'Project/User'"
                                            End If

                                            addChangeValue(notifyUserList, "Get Labor Rate From", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If

                                        If origOverrideRate <> OverrideNull(options("OverrideRate"), 0) Then
                                            If origOverrideRate = 0 Then
                                                changeValue = "Override Rate For Non Billable Services was changed to 'Yes'"
                                            Else
                                                changeValue = "Override Rate For Non Billable Services was changed to 'No'"
                                            End If
                                            addChangeValue(notifyUserList, "Override Rate For Non Billable Services", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If
                                    Case 4 ' Effective - Service
                                        If origGetLaborRateFrom > 0 Then
                                            changeValue = "Get Labor Rate From changed from '" & getLaborFromName(origGetLaborRateFrom) & "' to 'Service'"
                                        Else
                                            changeValue = "Get Labor Rate From updated to 'Service'"
                                        End If
                                        addChangeValue(notifyUserList, "Get Labor Rate From", f.GetUserName(userKey), changeValue)
                                        f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                    Case 5 ' Effective - Rate Sheet
                                        If origGetLaborRateFrom <> OverrideBlank(options("GetRateFrom"), 0, "") Then
                                            If origGetLaborRateFrom > 0 Then
                                                changeValue = "Get Labor Rate From was changed from '" & getLaborFromName(origGetLaborRateFrom) & "' to 'Service Rate Sheet'"
                                            Else
                                                changeValue = "Get Labor Rate From was updated to 'Service Rate Sheet'"
                                            End If

                                            addChangeValue(notifyUserList, "Get Labor Rate From", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If

                                        ' The rate sheet name is logged only for source 5, when
                                        ' the stored time rate sheet key differs from the option's
                                        ' key.
                                        If origTimeRateSheetKey <> options("TimeRateSheetKey") Then
                                            If origTimeRateSheetKey > 0 Then
                                                changeValue = "Rate Sheet was changed from '" & f.GetTimeRateSheetName(origTimeRateSheetKey) & "' to '" & f.GetTimeRateSheetName(OverrideBlank(options("TimeRateSheetKey"), 0, "")) & "'"
                                            Else
                                                changeValue = "Rate Sheet was updated to '" & f.GetTimeRateSheetName(OverrideBlank(options("TimeRateSheetKey"), 0, "")) & "'"
                                            End If
                                            addChangeValue(notifyUserList, "Rate Sheet", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If
                                    Case 6 ' Effective - Task
                                        If origGetLaborRateFrom <> OverrideBlank(options("GetRateFrom"), 0, "") Then
                                            If origGetLaborRateFrom > 0 Then
                                                changeValue = "Get Labor Rate From was changed from '" & getLaborFromName(origGetLaborRateFrom) & "' to 'Task'"
                                            Else
                                                changeValue = "Get Labor Rate From was updated to 'Task'"
                                            End If

                                            addChangeValue(notifyUserList, "Get Labor Rate From", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If

                                        If origOverrideRate <> OverrideNull(options("OverrideRate"), 0) Then
                                            If origOverrideRate = 0 Then
                                                changeValue = "Override Rate For Non Billable Services was changed to 'Yes'"
                                            Else
                                                changeValue = "Override Rate For Non Billable Services was changed to 'No'"
                                            End If
                                            addChangeValue(notifyUserList, "Override Rate For Non Billable Services", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If
                                    Case 9 ' Effective - Billing Title
                                        If origGetLaborRateFrom <> OverrideBlank(options("GetRateFrom"), 0, "") Then
                                            If origGetLaborRateFrom > 0 Then
                                                changeValue = "Get Labor Rate From was changed from '" & getLaborFromName(origGetLaborRateFrom) & "' to 'Billing Title'"
                                            Else
                                                changeValue = "Get Labor Rate From was updated to 'Billing Title'"
                                            End If

                                            addChangeValue(notifyUserList, "Get Labor Rate From", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If

                                        If origOverrideRate <> OverrideNull(options("OverrideRate"), 0) Then
                                            If origOverrideRate = 0 Then
                                                changeValue = "Override Rate For Non Billable Services was changed to 'Yes'"
                                            Else
                                                changeValue = "Override Rate For Non Billable Services was changed to 'No'"
                                            End If
                                            addChangeValue(notifyUserList, "Override Rate For Non Billable Services", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If
                                    Case 10 ' Effective - Billing Title Rate Sheet
                                        If origGetLaborRateFrom <> OverrideBlank(options("GetRateFrom"), 0, "") Then
                                            If origGetLaborRateFrom > 0 Then
                                                changeValue = "Get Labor Rate From changed from '" & getLaborFromName(origGetLaborRateFrom) & "' to 'Billing Title Rate Sheet'"
                                            Else
                                                changeValue = "Get Labor Rate From updated to 'Billing Title Rate Sheet'"
                                            End If
                                            addChangeValue(notifyUserList, "Get Labor Rate From", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If

                                        ' Source 10 compares the title rate sheet key and logs
                                        ' both names through GetTitleRateSheetName.
                                        If origTitleRateSheetKey <> OverrideBlank(options("TitleRateSheetKey"), 0, "") Then
                                            If origTitleRateSheetKey > 0 Then
                                                changeValue = "Title Rate Sheet was changed from '" & f.GetTitleRateSheetName(origTitleRateSheetKey) & "' to '" & f.GetTitleRateSheetName(OverrideBlank(options("TitleRateSheetKey"), 0, "")) & "'"
                                            Else
                                                changeValue = "Title Rate Sheet was update to '" & f.GetTitleRateSheetName(OverrideBlank(options("TitleRateSheetKey"), 0, "")) & "'"
                                            End If
                                            addChangeValue(notifyUserList, "Title Rate Sheet", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If

                                        If origOverrideRate <> OverrideNull(options("OverrideRate"), 0) Then
                                            If origOverrideRate = 0 Then
                                                changeValue = "Override Rate For Non Billable Services was changed to 'Yes'"
                                            Else
                                                changeValue = "Override Rate For Non Billable Services was changed to 'No'"
                                            End If
                                            addChangeValue(notifyUserList, "Override Rate For Non Billable Services", f.GetUserName(userKey), changeValue)
                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Labor Rate Changed", projectKey, changeValue, projectNumber, "", 0)
                                        End If
                                End Select
                            End If
                        End If

                        ' Markup settings follow the labor-rate pattern. They are skipped when the
                        ' client locks the markup and the user is not an admin; otherwise all five
                        ' markup columns are written at once from the options.
                        If options("changeGetMarkupFrom") Then

                            Dim lockMarkupFrom As Long = OverrideNull(rowData("LockMarkupFrom"), 0)
                            If lockMarkupFrom <> 1 Or permissions.Admin Then
                                projectNumber = OverrideBlank(rowData("ProjectNumber"))
                                projectKey = OverrideBlank(rowData("ProjectKey"), 0, "")
                                Dim origGetMarkupFrom As Long = OverrideNull(projectRow("GetMarkupFrom"), 0)
                                Dim origGetMarkupFromName As String = getMarkupFromName(origGetMarkupFrom)
                                Dim origItemRateSheetKey As Long = OverrideBlank(projectRow("ItemRateSheetKey"), 0, "")
                                ' The before-values are read with a 0.0 fallback, so a project
                                ' with no stored markup counts as 0 and is logged with the
                                ' "updated to" wording.
                                Dim origItemMarkup As Decimal = CDec(OverrideNull(projectRow("ItemMarkup"), 0.0, 2))
                                Dim origIOCommission As Decimal = CDec(OverrideNull(projectRow("IOCommission"), 0.0, 2))
                                Dim origBCCommission As Decimal = CDec(OverrideNull(projectRow("BCCommission"), 0.0, 2))
                                Dim newMarkupSql As String = ""

                                newMarkupSql &= "GetMarkupFrom = " & SQLValue(options("GetMarkupFrom"), False)
                                newMarkupSql &= ", ItemRateSheetKey = " & SQLValue(options("ItemRateSheetKey"), False)
                                newMarkupSql &= ", ItemMarkup = " & SQLValue(OverrideNull(options("ItemMarkup"), 0.0, 2), False)
                                newMarkupSql &= ", IOCommission = " & SQLValue(OverrideNull(options("IOCommission"), 0.0, 2), False)
                                newMarkupSql &= ", BCCommission = " & SQLValue(OverrideNull(options("BCCommission"), 0.0, 2), False)

                                Dim newMarkupSqlFull As String = "Update tProject Set " & newMarkupSql & " Where ProjectKey  = " & CStr(projectKey)

                                db.ExecNonQuery(CommandType.Text, newMarkupSqlFull, True)

                                ' Source 2 logs the source change when it differs. It then logs
                                ' the item markup and both commissions every time, even when their
                                ' values did not change. Sources 3 and 5 log only the source
                                ' switch, source 4 logs the source and item rate sheet when they
                                ' differ, and other values log nothing.
                                Select Case OverrideBlank(options("GetMarkupFrom"), 0, "")
                                    Case 2 ' Effective - Project
                                        If origGetMarkupFrom <> OverrideBlank(options("GetMarkupFrom"), 0, "") Then
                                            If origGetMarkupFrom > 0 Then
                                                changeValue = "Get Markup From was changed from '" & getMarkupFromName(origGetMarkupFrom) & "' to ' " & getMarkupFromName(CLng(options("GetMarkupFrom"))) & "'"
                                            Else
                                                changeValue = "Get Markup From was updated to '" & getMarkupFromName(CLng(options("GetMarkupFrom"))) & "'"
                                            End If

                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Purchasing Markups Changed", projectKey, changeValue, projectNumber, "", 0)
                                            addChangeValue(notifyUserList, "Get Markups From Changed", f.GetUserName(userKey), changeValue)
                                        End If

                                        If origItemMarkup > 0 Then
                                            changeValue = "Purchasing Markup was changed from '" & CStr(origItemMarkup) & "' to '" & OverrideBlank(options("ItemMarkup"), "") & "'"
                                        Else
                                            changeValue = "Purchasing Markup was updated to '" & OverrideBlank(options("ItemMarkup"), "") & "'"
                                        End If

                                        f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Purchasing Markups Changed", projectKey, changeValue, projectNumber, "", 0)
                                        addChangeValue(notifyUserList, "Get Markups From Changed", f.GetUserName(userKey), changeValue)
                                        If origIOCommission > 0 Then
                                            changeValue = "IO % Commission was changed from '" & CStr(origIOCommission) & "' to '" & CStr(OverrideNull(options("IOCommission"), 0.0, 2))
                                        Else
                                            changeValue = "IO % Commission was updated to '" & CStr(OverrideNull(options("IOCommission"), 0.0, 2)) & "'"
                                        End If
                                        f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Purchasing Markups Changed", projectKey, changeValue, projectNumber, "", 0)
                                        addChangeValue(notifyUserList, "IO % Commission", f.GetUserName(userKey), changeValue)
                                        If origBCCommission > 0 Then
                                            changeValue = "BO % Commission was changed from '" & CStr(origBCCommission) & "' to '" & CStr(OverrideNull(options("BCCommission"), 0.0, 2))
                                        Else
                                            changeValue = "BO % Commission was updated to '" & CStr(OverrideNull(options("BCCommission"), 0.0, 2)) & "'"
                                        End If
                                        f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Purchasing Markups Changed", projectKey, changeValue, projectNumber, "", 0)
                                        addChangeValue(notifyUserList, "BO % Commission", f.GetUserName(userKey), changeValue)
                                    Case 3 ' Effective - Item
                                        changeValue = "Get Markup From was changed from '" & origGetMarkupFromName & "' to Item'"
                                        f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Purchasing Markups Changed", projectKey, changeValue, projectNumber, "", 0)
                                        addChangeValue(notifyUserList, "Get Markup From", f.GetUserName(userKey), changeValue)
                                    Case 4
                                        If origGetMarkupFrom <> OverrideBlank(options("GetMarkupFrom"), 0, "") Then
                                            If origGetMarkupFrom > 0 Then
                                                changeValue = "Get Markup From was changed from '" & getMarkupFromName(origGetMarkupFrom) & "' to ' " & getMarkupFromName(CLng(options("GetMarkupFrom"))) & "'"
                                            Else
                                                changeValue = "Get Markup From was updated to '" & getMarkupFromName(CLng(options("GetMarkupFrom"))) & "'"
                                            End If

                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Purchasing Markups Changed", projectKey, changeValue, projectNumber, "", 0)
                                            addChangeValue(notifyUserList, "Get Markup From", f.GetUserName(userKey), changeValue)
                                        End If

                                        If origItemRateSheetKey <> OverrideBlank(options("ItemRateSheetKey"), 0, "") Then
                                            If origItemRateSheetKey > 0 Then
                                                changeValue = "Rate Sheet was changed from '" & f.GetItemRateSheetName(origItemRateSheetKey) & "' to '" & f.GetItemRateSheetName(OverrideBlank(options("ItemRateSheetKey"), 0, "")) & "'"
                                            Else
                                                changeValue = "Rate Sheet was updated to '" & f.GetItemRateSheetName(OverrideBlank(options("ItemRateSheetKey"), 0, "")) & "'"
                                            End If

                                            f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Purchasing Markups Changed", projectKey, changeValue, projectNumber, "", 0)
                                            addChangeValue(notifyUserList, "Rate Sheet", f.GetUserName(userKey), changeValue)
                                        End If
                                    Case 5
                                        changeValue = "Get Markup From was changed from '" & origGetMarkupFromName & "' to Task'"
                                        f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Purchasing Markups Changed", projectKey, changeValue, projectNumber, "", 0)
                                        addChangeValue(notifyUserList, "Get Markup From", f.GetUserName(userKey), changeValue)
                                End Select
                            End If
                        End If

                        ' changeValue is declared outside the loop and keeps its text from earlier
                        ' projects. In practice the non-empty notification list for this project
                        ' decides whether it is sent.
                        If changeValue.Length > 0 And notifyUserList.Count > 0 Then
                            notifyUsersOfChanges(thisProjectKey, notifyUserList)
                        End If
                    Next

                    ' The accumulated SET clause runs once against every project in keyTable, with
                    ' DateUpdated added. It is skipped when any project was refused a status
                    ' change or when no bulk field was requested.
                    If allAvailable Then
                        If sql.Length > 0 Then
                            sql &= ",  DateUpdated = GETUTCDATE()"
                            db.RemoveParameters(False)
                            ' keyTable is prepended so that #tProjectKeys exists for the join.
                            ' After a partial close, or a narrowed status change, only the
                            ' projects still in the key list are updated.
                            db.ExecNonQuery(CommandType.Text, keyTable & " Update p set " & sql & " from tProject p INNER JOIN #tProjectKeys tmp ON (tmp.ProjectKey = p.ProjectKey)", True)
                        End If
                    End If
                End If

                ' The delayed status notifications gathered across all projects go back to the
                ' caller in data.
                data("notifyUserDelayList") = notifyUserDelayList
            Catch ex As Exception
                ' Any exception lands here as a single error entry. Database changes made before
                ' it in this request are not undone by this handler.
                appendError(ex.Message, "row", "", "")
            End Try

            ' Builds the reply from data and any collected errors, whether or not individual
            ' projects failed.
            Return setResponse()
        End Function

    End Class
End Namespace
