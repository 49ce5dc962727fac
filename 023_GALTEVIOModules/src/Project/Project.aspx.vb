' Serves project request records to ASObject callers and copies a request together with its custom
' field values, spec sheets and approval steps. Each public entry point first calls initRequest,
' returns early with the prepared response if that fails, and ends with setResponse. All database
' work goes through the inherited d helper, whose parameter list is cleared before each stored
' procedure call. copyRequest reuses the private getData overload and GetRequestDefInfo, runs
' every write on one open connection inside a transaction, and commits only when no error has been
' appended.
Imports GALTEVIO.Modules.Project
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Contexts
Imports System
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports ABCUpload

Namespace Project
Public Class ProjectRequest
    Inherits TransactionEntryBase

    ''' <summary>
    ''' Reads RequestKey from the parameters, using 0 when it is blank. It then returns the rows
    ''' from sptRequestGet under the name "table".
    ''' </summary>
    Public Overrides Function getData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim requestKey As Int64 = u.OverrideBlank(parms("RequestKey"), CLng(0), "")

        addTable(getData(requestKey), "table", "")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Shared by the public getData and copyRequest. Clearing the parameters first keeps those left
    ''' by an earlier call from being sent with this procedure.
    ''' </summary>
    Private Overloads Function getData(ByVal requestKey As Int64) As DataTable

        d.RemoveParameters(False)
        d.AddParameter("@RequestKey", requestKey, 0, 0)

        Return d.ExecuteDataTable("sptRequestGet")
    End Function
    Private Function GetRequestDefInfo(ByVal requestDefKey As Int64) As DataTable

        d.RemoveParameters(False)
        d.AddParameter("@RequestDefKey", requestDefKey, 0, 0)

        Return d.ExecuteDataTable("sptRequestDefGet")
    End Function

    ''' <summary>
    ''' Fills data with header values from the request definition, then returns a one-column table
    ''' of FieldDefKey values. These come from the request's own custom field data when
    ''' CustomFieldKey is set, and otherwise from the definition's field set.
    ''' </summary>
    Public Function getCustomFieldDefinitions(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim customFieldKey As Int64 = u.OverrideBlank(parms("CustomFieldKey"), CLng(0), "")
        Dim requestDefKey As Int64 = u.OverrideBlank(parms("RequestDefKey"), CLng(0), "")
        Dim dtCustomFieldDefs As New DataTable()

        d.RemoveParameters(False)
        d.AddParameter("@RequestDefKey", requestDefKey, 0, 0)

        Dim row As DataRow = d.ExecuteDataRow("sptRequestDefGet")

        data("RequestName") = u.OverrideBlank(row("RequestName"))
        ' The value returned is one more than the stored count, so a stored 2 gives 3, and a blank
        ' count gives 1.
        data("SpecCount") = u.OverrideBlank(row("SpecCount"), CLng(0), "") + 1
        data("FieldSetKey") = u.OverrideBlank(row("FieldSetKey"), CLng(0), "")
        data("RequestPrefix") = u.OverrideBlank(row("RequestPrefix"))
        data("NextRequestNum") = u.OverrideBlank(row("NextRequestNum"), CLng(0), "")

        ' A positive CustomFieldKey means the request already has field data, so its definitions
        ' are read from that data. Zero or blank falls back to the field set named on the request
        ' definition.
        If customFieldKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ObjectFieldSetKey", customFieldKey, 0, 0)
            dt = d.ExecuteDataTable("spCF_GetFieldData")
        Else
            d.RemoveParameters(False)
            d.AddParameter("@RequestDefKey", requestDefKey, 0, 0)

            row = d.ExecuteDataRow("sptRequestDefGet")

            ' A blank FieldSetKey becomes 0, which is passed on as is.
            Dim fieldSetKey As Int64 = u.OverrideBlank(row("FieldSetKey"), CLng(0), "")

            d.RemoveParameters(False)
            d.AddParameter("@FieldSetKey", fieldSetKey, 0, 0)

            dt = d.ExecuteDataTable("spCF_GetFieldSetFields")
        End If

        ' Only FieldDefKey is kept, typed Int32, so any other columns in dt are dropped from the
        ' response.
        dtCustomFieldDefs.Columns.Add("FieldDefKey", Type.GetType("System.Int32"))

        ' The row variable is reused here as the loop variable, so each row of dt is copied in
        ' turn.
        For Each row In dt.Rows
            dtCustomFieldDefs.Rows.Add(New Object() {row("FieldDefKey")})
        Next

        addTable(dtCustomFieldDefs, "table", "")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Does no data work: it only validates the request and returns the response.
    ''' </summary>
    Public Overrides Function updateData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Return setResponse()
    End Function
    ''' <summary>
    ''' Like updateData, it only validates the request and returns the response.
    ''' </summary>
    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Return setResponse()
    End Function

    Public Function copyRequest(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim requestKey As Int64 = u.OverrideBlank(parms("RequestKey"), CLng(0), "")
        ' requestKey is overwritten with the new identity after the insert. The source key is kept
        ' here because the spec sheet and approval step reads below must still use the original
        ' request.
        Dim originalRequestKey = requestKey

        ' Loaded for the current user so that HasCustomization can choose how approval steps are
        ' created.
        Dim dbs As New DBSession
        dbs.Load("user", userKey, False)

        ' Keeps the connection open so that every call below runs in the same transaction. The
        ' setting is restored to True after the commit or rollback.
        d.AutoCloseConnection = False
        d.BeginTransaction()
        Try
            ' Rows(0) throws if the request or its definition is missing. The Catch turns that
            ' into an error, so the transaction is rolled back.
            Dim row As DataRow = getData(requestKey).Rows(0)
            Dim rowReqDef = GetRequestDefInfo(CType(row("RequestDefKey"), Int64)).Rows(0)

            ' Custom field values are duplicated through cf.Copy, which returns the new key.
            ' Setting DAL to d makes the copy go through the same data helper as the rest of this
            ' method.
            Dim customFieldKey As Int64 = u.OverrideNull(row("CustomFieldKey"), CLng(0))
            If customFieldKey > 0 Then
                Dim cf As New Framework.Controls.CustomFields(customFieldKey)
                cf.DAL = d
                customFieldKey = cf.Copy(customFieldKey)
            End If

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ClientKey", u.DBValue(row("ClientKey")), 0, 0)
            d.AddParameter("@RequestDefKey", u.DBValue(row("RequestDefKey")), 0, 0)
            d.AddParameter("@CustomFieldKey", customFieldKey, 0, 0)
            d.AddParameter("@Prefix", u.OverrideNull(rowReqDef("RequestPrefix")), 0, 0)
            ' The new request number is the stored NextRequestNum plus one, so 41 gives 42 and a
            ' null gives 1.
            d.AddParameter("@NextNumber", u.OverrideNull(rowReqDef("NextRequestNum"), CLng(0)) + 1, 0, 0)
            d.AddParameter("@EnteredByKey", userKey, 0, 0)
            d.AddParameter("@RequestedBy", u.DBValue(row("RequestedBy")), 0, 0)
            d.AddParameter("@NotifyEmail", u.DBValue(row("NotifyEmail")), 0, 0)
            d.AddParameter("@DateAdded", Now.ToShortDateString, 0, 0)
            d.AddParameter("@Subject", u.DBValue(row("Subject")), 0, 0)
            d.AddParameter("@ClientProjectNumber", u.DBValue(row("ClientProjectNumber")), 0, 0)
            d.AddParameter("@DueDate", u.DBDateValue(u.OverrideBlank(row("DueDate")), False), 0, 0)
            d.AddParameter("@ProjectDescription", u.DBValue(row("ProjectDescription")), 0, 0)
            d.AddParameter("@CampaignID", u.DBValue(row("CampaignID")), 0, 0)
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

            d.ExecNonQuery("sptRequestInsert")

            ' A negative return value means the insert failed. -1 is reported as an invalid
            ' request type, and any other negative value gets the generic message.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("The Project Request Type was not valid", "row", "", "")
                    Case Else
                        appendError("There was a problem copying this request", "row", "", "")
                End Select
            Else
                requestKey = d.GetIdentity("@oIdentity")
            End If

            ' Spec sheets are read from the original request and reinserted under the new key,
            ' each with its own copied custom fields. The first failed insert appends an error and
            ' stops the loop.
            If Not errorsExist Then
                d.RemoveParameters(False)
                d.AddParameter("@Entity", "ProjectRequest", 0, 0)
                d.AddParameter("@EntityKey", originalRequestKey, 0, 0)

                dt = d.ExecuteDataTable("sptSpecSheetGetList")

                For Each saveRow As DataRow In dt.Rows

                    customFieldKey = u.OverrideNull(saveRow("CustomFieldKey"), CLng(0))
                    If customFieldKey > 0 Then
                        Dim cf As New Framework.Controls.CustomFields(customFieldKey)
                        cf.DAL = d
                        customFieldKey = cf.Copy(customFieldKey)
                    End If

                    d.RemoveParameters(False)
                    d.AddParameter("@Entity", "ProjectRequest", 0, 0)
                    d.AddParameter("@EntityKey", requestKey, 0, 0)
                    d.AddParameter("@FieldSetKey", u.DBValue(saveRow("FieldSetKey")), 0, 0)
                    d.AddParameter("@CustomFieldKey", u.DBValue(customFieldKey), 0, 0)
                    d.AddParameter("@Subject", u.DBValue(saveRow("Subject")), 0, 0)
                    d.AddParameter("@Description", u.DBValue(saveRow("Description")), 0, 0)
                    d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                    d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

                    d.ExecNonQuery("sptSpecSheetInsert")

                    If d.ReturnValue < 0 Then
                        appendError("There was a problem copying the Specifications on this request", "row", "", "")
                        Exit For
                    End If
                Next
            End If


            If Not errorsExist Then
                ' With this customization, approval steps are built fresh from the request
                ' definition. Otherwise the original request's steps and their assigned users are
                ' copied.
                If dbs.HasCustomization("bribelia") Then
                    d.RemoveParameters(False)
                    d.AddParameter("@DefEntity", "ProjectRequest", 0, 0)
                    d.AddParameter("@DefEntityKey", row("RequestDefKey"), 0, 0)
                    d.AddParameter("@Entity", "ProjectRequest", 0, 0)
                    d.AddParameter("@EntityKey", requestKey, 0, 0)
                    d.AddParameter("@UserKey", userKey, 0, 0)
                    d.AddParameter("@UpdateStatus", 0, 0, 0)

                    d.ExecNonQuery("sptApprovalStepCreateFromDef")
                Else
                    d.RemoveParameters(False)
                    d.AddParameter("@Entity", "ProjectRequest", 0, 0)
                    d.AddParameter("@EntityKey", originalRequestKey, 0, 0)

                    dt = d.ExecuteDataTable("sptApprovalStepGetList")

                    For Each saveRow As DataRow In dt.Rows
                        d.RemoveParameters(False)
                        d.AddParameter("@CompanyKey", companyKey, 0, 0)
                        d.AddParameter("@Entity", "ProjectRequest", 0, 0)
                        d.AddParameter("@EntityKey", requestKey, 0, 0)

                        d.AddParameter("@Subject", u.DBValue(saveRow("Subject")), 0, 0)
                        d.AddParameter("@Action", u.DBValue(saveRow("Action")), 0, 0)
                        d.AddParameter("@Instructions", u.DBValue(saveRow("Instructions")), 0, 0)
                        d.AddParameter("@EnableRouting", u.DBValue(saveRow("EnableRouting")), 0, 0)
                        d.AddParameter("@AllApprove", u.DBValue(saveRow("AllApprove")), 0, 0)
                        d.AddParameter("@DaysToApprove", u.DBValue(saveRow("DaysToApprove")), 0, 0)
                        ' These four flags are always set to 0 on the copy instead of being taken
                        ' from the source step.
                        d.AddParameter("@Internal", 0, 0, 0)
                        d.AddParameter("@Pause", 0, 0, 0)
                        d.AddParameter("@LoginRequired", 0, 0, 0)
                        d.AddParameter("@SendReminder", 0, 0, 0)

                        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

                        d.ExecNonQuery("sptApprovalStepInsert")

                        ' The new step's key comes from the output parameter. If it is not
                        ' positive, or d reports errors, the copy stops with an error.
                        Dim approvalStepKey As Int64 = CLng(d.GetParameterValue("@oIdentity"))

                        If d.ErrorCount = 0 And approvalStepKey > 0 Then
                            d.RemoveParameters(False)
                            ' The users are read from the source step and inserted against the new
                            ' step, keeping their DisplayOrder.
                            d.AddParameter("@ApprovalStepKey", saveRow("ApprovalStepKey"), 0, 0)

                            For Each userRow As Object In d.ExecuteDataTable("sptApprovalStepUserGetList").Rows
                                d.RemoveParameters(False)
                                d.AddParameter("@ApprovalStepKey", approvalStepKey, 0, 0)
                                d.AddParameter("@AssignedUserKey", userRow("AssignedUserKey"), 0, 0)
                                d.AddParameter("@DisplayOrder", userRow("DisplayOrder"), 0, 0)

                                d.ExecNonQuery("sptApprovalStepUserInsert")
                            Next
                        Else
                            appendError("There was a problem copying the Approval Process on this request", "row", "", "")
                            Exit For
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            ' Any exception becomes an appended error, so the rollback branch below runs instead
            ' of the commit.
            appendError(ex.Message, "row", "", "")
        End Try


        ' Everything written through d since BeginTransaction is committed only if every step
        ' succeeded. Otherwise it is all rolled back.
        If Not errorsExist Then
            d.CommitTransaction()
        Else
            d.RollbackTransaction()
        End If
        d.AutoCloseConnection = True

        ' On success this is the new request's key. It is still the original key if the failure
        ' came before the identity was read, and it is the rolled-back new key if a later step
        ' failed.
        response.Add("key", requestKey)

        Return setResponse()
    End Function
End Class
End Namespace
