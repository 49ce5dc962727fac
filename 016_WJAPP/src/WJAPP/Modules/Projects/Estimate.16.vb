' Saves an estimate sent as a header record plus an array of inserted detail lines, then returns
' the reloaded estimate. The method checks that lines were sent and converts them. It builds and
' fills working tables on a connection held open, then calls sptEstimateSave with the header
' fields and turns its return code into errors. After a successful save it logs the link to any
' project, campaign or opportunity and calls estimateUpdatedRTN. When the header's Approved is 1
' it also submits the estimate for approval, and it ends by reading the key map and the estimate's
' details back into the response data.
Imports GALTEVIO.Framework
Imports MELVOTRO.Tools
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
    Partial Public Class Estimate
        Inherits TransactionEntryBase
        Implements IValidation

        Public Function updateEDI(ByVal request As ASObject) As ASObject
            ' When initRequest reports failure, the response it prepared is returned unchanged and
            ' no header or line parsing happens.
            If initRequest(request, True, False) = False Then Return response

            Dim errorString As String = ""


            ' The header and its key values are stored in fields of the partial class rather than
            ' in locals, and they are all assigned before the table-building calls further down.
            estimate = parms.Item("header")

            ' A request without a "lines" entry records an error instead of failing. That error
            ' makes errorsExist true, so the whole save block below is skipped and only the end
            ' time is stamped.
            If IsNothing(parms.Item("lines")) Then
                appendError("You Must include a details array", "row", "", "")
            Else
                ' Only the "insertedItems" array inside "lines" is read, so any other keys under
                ' "lines" are ignored here.
                lines = CType(parms.Item("lines")("insertedItems"), Array)
            End If



            If errorsExist.Equals(False) Then

                ' Line conversion runs before any database work. If it records errors, setResponse
                ' is returned at once, without touching the connection or temp tables.
                convertImportLines()
                If errorsExist Then Return setResponse()

                Dim dsMain As DataSet
                Dim updateEstimate As Boolean = True
                Dim hasError As Boolean
                Dim newKey As Int64
                ' Missing header values fall back to defaults through OverrideBlank. Approved
                ' becomes 0, which turns off the approval step, and EstType becomes 2.
                Dim approvedEstimate As Integer = OverrideBlank(estimate("Approved"), 0L, "")
                estType = CInt(OverrideBlank(estimate("EstType"), 2L, ""))
                estimateKey = OverrideBlank(estimate("EstimateKey"), 0L, "")
                projectKey = OverrideBlank(estimate("ProjectKey"), 0L, "")
                campaignKey = OverrideBlank(estimate("CampaignKey"), 0L, "")
                leadKey = OverrideBlank(estimate("LeadKey"), 0L, "")
                useTitle = OverrideBlank(estimate("UseTitle"), 0L, "")
                ' An array declared with upper bound -1 has zero length. Each list field left as
                ' Nothing by the request is given this empty array, so every one of them holds an
                ' array before the tables are built.
                Dim emptyList(-1) As String
                If estimateUser Is Nothing Then estimateUser = emptyList
                If estimateService Is Nothing Then estimateService = emptyList
                If estimateTask Is Nothing Then estimateTask = emptyList
                If estimateTaskExpense Is Nothing Then estimateTaskExpense = emptyList
                If estimateNotify Is Nothing Then estimateNotify = emptyList
                If estimateProject Is Nothing Then estimateProject = emptyList
                If taskService Is Nothing Then taskService = emptyList
                If taskUser Is Nothing Then taskUser = emptyList
                If segmentService Is Nothing Then segmentService = emptyList
                If service Is Nothing Then service = emptyList
                If tasks Is Nothing Then tasks = emptyList
                If estimateTaskLaborLevel Is Nothing Then estimateTaskLaborLevel = emptyList
                If estimateTaskLaborTitle Is Nothing Then estimateTaskLaborTitle = emptyList
                If estimateTitle Is Nothing Then estimateTitle = emptyList
                If titles Is Nothing Then titles = emptyList
                If segmentTitle Is Nothing Then segmentTitle = emptyList

                ' With auto close off, the same connection stays open for every call that follows
                ' until it is switched back on. SQL Server #temp tables such as #KeyMap exist only
                ' for the connection that created them, so this must happen before the tables are
                ' created.
                db.AutoCloseConnection = False

                ' If building or filling the working tables fails, auto close is turned back on
                ' and the end time is stamped before returning. This keeps the connection from
                ' being left in held-open mode.
                If updateDataCreateTables() = False Then
                    db.AutoCloseConnection = True
                    setEndTime()
                    Return response
                End If


                If updateDataFillTables() = False Then
                    db.AutoCloseConnection = True
                    setEndTime()
                    Return response
                End If


                ' Removing the parameters clears whatever the earlier table calls left behind, so
                ' sptEstimateSave receives only the list built below.
                db.RemoveParameters(False)
                db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)	'//ByVal@CompanyKey int
                db.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)	'//ByVal@EstimateKey int
                ' The project, campaign and lead keys go through DBValue with 0L. The company and
                ' estimate keys are passed as raw values.
                db.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(projectKey, 0L), 0, 0)	'//ByVal@ProjectKey int
                db.AddParameter("@CampaignKey", SqlDbType.Int, 16, DBValue(campaignKey, 0L), 0, 0)	'//ByVal@CampaignKey int
                db.AddParameter("@LeadKey", SqlDbType.Int, 16, DBValue(leadKey, 0L), 0, 0)	'//ByVal@LeadKey int
                db.AddParameter("@EstimateName", DBValue(OverrideBlank(estimate("EstimateName"), "")), 0, 0)	'//ByVal@EstimateName varchar(100)
                db.AddParameter("@EstimateNumber", SqlDbType.VarChar, 50, DBValue(OverrideBlank(estimate("EstimateNumber"), "")), 0, 0)	'//ByVal@EstimateNumber varchar(50)
                db.AddParameter("@EstimateDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(estimate("EstimateDate"), "")), 0, 0)	'//ByVal@EstimateDate smalldatetime
                db.AddParameter("@DeliveryDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(estimate("DeliveryDate"), "")), 0, 0)	'//ByVal@DeliveryDate smalldatetime
                db.AddParameter("@Revision", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("Revision"), 0L, "")), 0, 0)
                db.AddParameter("@EstType", SqlDbType.SmallInt, 16, estType, 0, 0)	'//ByVal@EstType smallint
                db.AddParameter("@EstDescription", DBValue(OverrideBlank(estimate("EstDescription"), "")), 0, 0)
                db.AddParameter("@InternalSubmitComments", DBValue(OverrideBlank(estimate("InternalSubmitComments"), "")), 0, 0)
                db.AddParameter("@EstimateTemplateKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("EstimateTemplateKey"), 0L, "")), 0, 0)	'//ByVal@EstimateTemplateKey int
                db.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("PrimaryContactKey"), 0L, "")), 0, 0)	'//ByVal@PrimaryContactKey int
                db.AddParameter("@AddressKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("AddressKey"), 0L, ""), 0L), 0, 0)	'//ByVal@AddressKey int
                db.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("SalesTaxKey"), 0L, ""), 0L), 0, 0)	'//ByVal@SalesTaxKey int
                db.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("SalesTax2Key"), 0L, ""), 0L), 0, 0)
                db.AddParameter("@LaborTaxable", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("LaborTaxable"), 0L, "")), 0, 0)
                db.AddParameter("@Contingency", DBValue(OverrideBlank(estimate("Contingency"), 0.0, "", 2)), 0, 0)
                db.AddParameter("@ChangeOrder", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(estimate("ChangeOrder"), 0L, "")), 0, 0)
                db.AddParameter("@InternalApprover", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("InternalApprover"), 0L, "")), 0, 0)
                db.AddParameter("@InternalDueDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(estimate("InternalDueDate"), "")), 0, 0)
                db.AddParameter("@ExternalApprover", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("ExternalApprover"), 0L, "")), 0, 0)
                db.AddParameter("@ExternalDueDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(estimate("ExternalDueDate"), "")), 0, 0)
                db.AddParameter("@MultipleQty", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(estimate("MultipleQty"), 0L, "")), 0, 0)	'//ByVal@MultipleQty tinyint
                ' ApprovedQty defaults to 1 and Expense1 defaults to the label "Option1". The
                ' other expense labels and the user-defined fields default to blank.
                db.AddParameter("@ApprovedQty", SqlDbType.SmallInt, 16, DBValue(OverrideBlank(estimate("ApprovedQty"), 1L, "")), 0, 0)
                db.AddParameter("@Expense1", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense1"), "Option1")), 0, 0)	'//ByVal@Expense1 varchar(100)
                db.AddParameter("@Expense2", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense2"), "")), 0, 0)	'//ByVal@Expense2 varchar(100)
                db.AddParameter("@Expense3", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense3"), "")), 0, 0)	'//ByVal@Expense3 varchar(100)
                db.AddParameter("@Expense4", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense4"), "")), 0, 0)	'//ByVal@Expense4 varchar(100)
                db.AddParameter("@Expense5", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense5"), "")), 0, 0)	'//ByVal@Expense5 varchar(100)
                db.AddParameter("@Expense6", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense6"), "")), 0, 0)	'//ByVal@Expense6 varchar(100)
                ' EnteredBy falls back to the current userKey, so a header without it is recorded
                ' against the calling user. Unlike its neighbours, it is not wrapped in DBValue.
                db.AddParameter("@EnteredBy", SqlDbType.Int, 16, OverrideBlank(estimate("EnteredBy"), userKey, ""), 0, 0)	'//ByVal@EnteredBy int
                db.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined1"), "")), 0, 0)	'//ByVal@UserDefined1 varchar(250)
                db.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined2"), "")), 0, 0)
                db.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined3"), "")), 0, 0)
                db.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined4"), "")), 0, 0)
                db.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined5"), "")), 0, 0)
                db.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined6"), "")), 0, 0)
                db.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined7"), "")), 0, 0)
                db.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined8"), "")), 0, 0)
                db.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined9"), "")), 0, 0)
                db.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined10"), "")), 0, 0)
                db.AddParameter("@LayoutKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("LayoutKey"), 0L, "")), 0, 0)
                db.AddParameter("@LineFormat", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("LineFormat"), 0L, "")), 0, 0)
                db.AddParameter("@HideZeroAmountServices", SqlDbType.TinyInt, 16, OverrideBlank(estimate("HideZeroAmountServices"), 0L, ""), 0, 0)
                db.AddParameter("@UseRateLevel", SqlDbType.TinyInt, 16, OverrideBlank(estimate("UseRateLevel"), 0L, ""), 0, 0)
                db.AddParameter("@IncludeInForecast", OverrideBlank(estimate("IncludeInForecast"), 0L, ""), 0, 0) 'NULL = not 0 = yes 1 = no
                db.AddParameter("@UseTitle", SqlDbType.TinyInt, 16, OverrideBlank(estimate("UseTitle"), 0L, ""), 0, 0)
                db.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, 16, DBValue(estimate("PurchaseOrderTypeKey"), 0L), 0, 0)

                ' This output parameter receives the identity of a newly inserted estimate. It is
                ' read back only when the header carried no key.
                db.AddIdentity("@oIdentity")	'//RetVal@oIdentity	int

                Try
                    ' Everything inside this Try runs under one handler: the save, the log lookups
                    ' and estimateUpdatedRTN. An exception in any of them is reported as a save
                    ' failure and sets hasError.
                    db.ExecNonQuery("sptEstimateSave")
                    If db.ErrorCount = 0 Then
                        ' Only a return value of 1 counts as success. For example, a return of 0
                        ' falls to Case Else and produces "an error 0 occurred". When
                        ' db.ErrorCount is not 0, none of this block runs, so newKey stays 0 and
                        ' hasError stays False.
                        Select Case db.ReturnValue
                            Case -1
                                appendError("The estimate could not be updated, an estimate number could not be obtained.", "row", "", "")
                                hasError = True
                            Case -2
                                appendError("The estimate could not be updated, the estimate number is already in use.", "row", "", "")
                                hasError = True
                            Case 1
                                'ignore
                            Case Else
                                appendError("The estimate could not be updated, an error " + CStr(db.ReturnValue) + " occurred while saving the estimate.", "row", "", "")
                                hasError = True
                        End Select


                        ' newKey is read from the identity output only for a new estimate. When
                        ' the header already carried a key, newKey takes that key, and the
                        ' logging, comment and status steps below receive it.
                        If estimateKey <= 0 Then
                            newKey = db.GetIdentity("@oIdentity")
                        Else
                            newKey = estimateKey
                        End If


                        If hasError = False Then

                            'get log entries.
                            Dim refNo As String = ""
                            Dim logMessage As String = ""


                            ' The reference text used in every log message is the estimate name,
                            ' not its number.
                            refNo = CStr(DBValue(OverrideBlank(estimate("EstimateName"), "")))

                            ' Each linked key above zero writes its own "Created" log entry, so an
                            ' estimate tied to a project and a campaign produces two entries.
                            ' Rows(0) expects the lookup to return a row; if it returns none, the
                            ' exception falls to the Catch below.
                            If projectKey > 0 Then

                                db.RemoveParameters(False)

                                Dim dtLog As DataTable = db.ExecuteDataTable(CommandType.Text, "Select ProjectNumber, ProjectName from tProject (NOLOCK) " & _
                                                                                          "Where ProjectKey = " & projectKey.ToString)
                                ' For a project, the project number is both the separate log value
                                ' and the name shown in the message text.
                                logMessage = OverrideBlank(dtLog.Rows(0).Item("ProjectNumber"), "")

                                f.LogEvent(companyKey, userKey, "Estimate", newKey, "Created", 0L, "Estimate: " & refNo & " was added to Project: " & logMessage, logMessage, "", 0L)

                            End If

                            If campaignKey > 0 Then
                                db.RemoveParameters(False)

                                Dim dtLog As DataTable = db.ExecuteDataTable(CommandType.Text, "Select CampaignID from tCampaign (NOLOCK) " & _
                                                                                          "Where CampaignKey = " & campaignKey.ToString)
                                ' For a campaign, the separate log value is the CampaignID, while
                                ' the message text uses the name from f.GetCampaignName.
                                logMessage = OverrideBlank(dtLog.Rows(0).Item("CampaignID"), "")

                                f.LogEvent(companyKey, userKey, "Estimate", newKey, "Created", 0L, "Estimate: " & refNo & " was added to Campaign: " & f.GetCampaignName(campaignKey), logMessage, "", 0L)
                            End If

                            If leadKey > 0 Then
                                db.RemoveParameters(False)

                                Dim dtLog As DataTable = db.ExecuteDataTable(CommandType.Text, "Select c.CompanyName " & _
                                                                                             "from tLead l (NOLOCK) left outer join tCompany c (nolock) on l.ContactKey = c.CompanyKey " & _
                                                                                             "Where l.LeadKey = " & leadKey.ToString)
                                ' For a lead, the left outer join can return a row with a null
                                ' CompanyName. OverrideBlank turns that into a blank log value,
                                ' while the message text uses f.GetLeadSubject.
                                logMessage = OverrideBlank(dtLog.Rows(0).Item("CompanyName"), "")

                                f.LogEvent(companyKey, userKey, "Estimate", newKey, "Created", 0L, "Estimate: " & refNo & " was added to Opportunity: " & f.GetLeadSubject(leadKey), logMessage, "", 0L)
                            End If

                            ' estimateUpdatedRTN is called only after a save that returned 1
                            ' without an exception in the log steps. It receives the new or
                            ' existing key.
                            estimateUpdatedRTN(newKey, False)
                        End If

                    End If


                Catch ex As Exception
                    ' The exception message is appended to a fixed prefix, so the caller sees
                    ' both. Setting hasError here also blocks the approval step below.
                    hasError = True
                    errorString = "The estimate could not be updated, an unexpected error occurred while saving the estimate."
                    errorString = errorString + " " + ex.Message
                    appendError(errorString, "row", "", "")
                End Try

                ' The key map rows for task expenses are read and returned whether or not the save
                ' succeeded. Because #KeyMap is a temp table, this read must come before auto
                ' close is turned back on.
                Dim selectCommand As String = "select * from #KeyMap where Entity = 'tEstimateTaskExpense' "
                db.RemoveParameters(False)
                Dim dtAll As DataTable = db.ExecuteDataTable(CommandType.Text, selectCommand)
                data.Add("keyMapExpense", dtAll)

                db.AutoCloseConnection = True

                ' The internal comments update runs whenever the header has non-blank
                ' InternalComments, regardless of hasError. It targets newKey, so it uses whatever
                ' key the save step left there.
                If Not Trim(OverrideBlank(estimate("InternalComments"), "")) = "" Then

                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", companyKey, 0, 0)
                    db.AddParameter("@EstimateKey", newKey, 0, 0)
                    db.AddParameter("@InternalSubmitComments", Trim(OverrideBlank(estimate("InternalComments"), "")), 0, 0)
                    db.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateUpdateInternalSubmitComments", True)

                End If

                'Submit for approval already?
                If updateEstimate = True And approvedEstimate = 1 And hasError = False And newKey > 0 Then


                    ' This only runs when the header's Approved is 1, because updateEstimate is
                    ' never set to anything but True. It is skipped when the save failed.
                    db.RemoveParameters(False)
                    db.AddParameter("@EstimateKey", SqlDbType.Int, 16, newKey, 0, 0)	'//ByVal@EstimateKey int
                    ' The estimate is moved to status 4 as an internal change with an approved
                    ' quantity of 1, and the same InternalComments text goes with it as the status
                    ' comment.
                    db.AddParameter("@Status", SqlDbType.Int, 16, 4, 0, 0)	'//ByVal@Status int
                    db.AddParameter("@Comments", Trim(OverrideBlank(estimate("InternalComments"), "")), 0, 0)	'//ByVal@Comments varchar(500)
                    db.AddParameter("@ApprovedQty", SqlDbType.Int, 16, 1, 0, 0)
                    db.AddParameter("@Internal", SqlDbType.Int, 16, 1, 0, 0)
                    db.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateChangeStatus", True)

                    'change approval
                    If db.ReturnValue >= 0 Then
                        'update due dates.
                        If OverrideBlank(estimate("InternalApproval"), "").Length > 0 Then
                            ' The header's InternalApproval string is converted to a Date. It is
                            ' then written back as a short date in the current culture's format,
                            ' inside a literal SQL update.
                            Dim approvalDate As Date = OverrideBlank(estimate("InternalApproval"), "")
                            selectCommand = "update tEstimate set InternalApproval = '" & approvalDate.ToShortDateString & "' " & _
                                               "where EstimateKey = " & CStr(newKey)
                            db.RemoveParameters(False)
                            db.ExecNonQuery(CommandType.Text, selectCommand, True)
                        End If

                        ' The email for status 4 is sent only after an accepted status change,
                        ' following any due-date update.
                        sendEmail(newKey, 4, "")
                    Else
                        Select Case db.ReturnValue
                            Case -1

                                appendError("There is no approver for this estimate", "row", "", "")

                            Case -2

                                appendError("This estimate cannot be unapproved because it is on an approved campaign estimate", "row", "", "")

                            Case -3

                                appendError("There is already an approved estimate for this Project", "row", "", "")

                            Case Else

                                appendError("This status of this estimate cannot be changed", "row", "", "")


                        End Select

                    End If
                End If

                ' Only a new estimate has its key reported back. For example, a header with
                ' EstimateKey 0 and an identity of 512 returns key 512, and the reload below uses
                ' 512. An existing estimate keeps its original key.
                If newKey > 0 And estimateKey <= 0 Then

                    response.Item("key") = newKey
                    estimateKey = newKey

                End If

                ' The details are reloaded with AllDetails set to 0 using the final estimateKey,
                ' even after a failed save. For a new estimate whose save failed, that key is
                ' still 0.
                db.RemoveParameters(False)
                db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)	'//ByVal@CompanyKey int
                db.AddParameter("@EstimateKey", estimateKey, 0, 0)	'//ByVal@EstimateKey int
                db.AddParameter("@ProjectKey", projectKey, 0, 0)
                db.AddParameter("@CampaignKey", campaignKey, 0, 0)
                db.AddParameter("@LeadKey", leadKey, 0, 0)
                db.AddParameter("@AllDetails", 0L, 0, 0)
                dsMain = db.ExecuteDataset("sptEstimateGetAllDetails")

                ' Only the first three result sets are returned: the estimate itself and two labor
                ' summary tables. Any further tables in the result are dropped.
                data.Add("estimate", dsMain.Tables(0))
                data.Add("estimateTaskLaborSummary", dsMain.Tables(1))
                data.Add("estimateTaskLaborSummary2", dsMain.Tables(2))

            End If

            ' The end time is stamped on every path that reaches here, including requests rejected
            ' for missing lines.
            setEndTime()
            Return response


        End Function

    End Class
End Namespace
