' Turns typed-in names, numbers and IDs into numeric keys or codes. Most methods do this by
' sending parameters to a named stored procedure through the shared d and reading back either
' d.ReturnValue or a key column of the returned row. A few methods, such as the estimate type,
' labor taxable and billing base ones, map fixed text labels to codes with no query. Most methods
' first check for a blank input and return OverrideIfBlank (default -1), so a caller can tell a
' blank value (-1) from one that was not found (usually 0). Every query method except
' getLayoutName calls d.RemoveParameters(False) and then adds only its own parameters, so
' parameters built by one call are set up again by the next.
Partial Public Class Functions

    ''' <summary>
    ''' Checks whether a task's percent complete is valid for one entity row. A blank or Nothing
    ''' Entity returns OverrideIfBlank before any query; Len treats Nothing as 0, so Entity.Trim is
    ''' never reached on Nothing. The stored procedure's return value is passed back as it is,
    ''' including zero or negative values, with no clamping to 0.
    ''' </summary>
    Public Function ValidTaskPercentComplete(ByVal Entity As String, ByVal EntityKey As Long, ByVal EntityGUID As String, ByVal TaskKey As Long, ByVal UserKey As Long, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(Entity) = 0 Then
            Return OverrideIfBlank
        End If

        d.RemoveParameters(False)
        ' Trims the entity name and then keeps at most its first 50 characters, so "  Project  "
        ' is sent as "Project".
        d.AddParameter("@Entity", Left(Entity.Trim, 50))
        d.AddParameter("@EntityKey", u.DBValue(EntityKey))
        ' A blank GUID goes as a typed UniqueIdentifier null instead of an empty string. Only
        ' non-blank text reaches u.cGUID.
        If Len(EntityGUID) = 0 Then
            d.AddParameter("@EntityGUID", SqlDbType.UniqueIdentifier, DBNull.Value)
        Else
            d.AddParameter("@EntityGUID", SqlDbType.UniqueIdentifier, u.cGUID(EntityGUID))
        End If
        ' The project key and task ID are sent as null, and only the task key carries the task
        ' being checked.
        d.AddParameter("@NewProjectKey", DBNull.Value)
        d.AddParameter("@NewTaskID", DBNull.Value)
        d.AddParameter("@NewTaskKey", TaskKey)
        d.AddParameter("@UserKey", UserKey)
        d.ExecNonQuery("spTaskValidatePercComp")
        Return d.ReturnValue
    End Function

    ''' <summary>
    ''' Same entity, key and GUID handling as ValidTaskPercentComplete, but with no task key, for
    ''' the delete check. The procedure's return value is returned unclamped.
    ''' </summary>
    Public Function ValidTaskPercentCompleteDelete(ByVal Entity As String, ByVal EntityKey As Long, ByVal EntityGUID As String, ByVal UserKey As Long, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(Entity) = 0 Then
            Return OverrideIfBlank
        End If

        d.RemoveParameters(False)
        d.AddParameter("@Entity", Left(Entity.Trim, 50))
        d.AddParameter("@EntityKey", u.DBValue(EntityKey))
        If Len(EntityGUID) = 0 Then
            d.AddParameter("@EntityGUID", SqlDbType.UniqueIdentifier, DBNull.Value)
        Else
            d.AddParameter("@EntityGUID", SqlDbType.UniqueIdentifier, u.cGUID(EntityGUID))
        End If
        d.AddParameter("@UserKey", UserKey)
        d.ExecNonQuery("spTaskValidatePercCompDelete")
        Return d.ReturnValue
    End Function

    ''' <summary>
    ''' Header-level delete check: sends only entity, entity key and user. Unlike the two methods
    ''' above, it has no GUID parameter.
    ''' </summary>
    Public Function ValidTaskPercentCompleteDeleteHeader(ByVal Entity As String, ByVal EntityKey As Long, ByVal UserKey As Long, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(Entity) = 0 Then
            Return OverrideIfBlank
        End If

        d.RemoveParameters(False)
        d.AddParameter("@Entity", Left(Entity.Trim, 50))
        d.AddParameter("@EntityKey", u.DBValue(EntityKey))
        d.AddParameter("@UserKey", UserKey)
        d.ExecNonQuery("spTaskValidatePercCompDeleteHeader")
        Return d.ReturnValue
    End Function

    ''' <summary>
    ''' Looks up a deliverable by name within a company. Unlike most lookups here, the name is
    ''' neither trimmed nor truncated before it is sent.
    ''' </summary>
    Public Function ValidDeliverableName(ByVal CompanyKey As Long, ByVal DeliverableName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(DeliverableName) = 0 Then
            Return OverrideIfBlank
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@DeliverableName", DeliverableName)
        d.ExecNonQuery("sptReviewDeliverableGetByName")
        ' Only a positive return value counts as a found key. Zero or any negative result becomes
        ' 0.
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Checks a task ID for a project and user. An empty TaskID returns OverrideIfBlank, while a
    ''' spaces-only TaskID goes on to the query as an empty string after Trim.
    ''' </summary>
    Public Function ValidUserTask(ByVal ProjectKey As Long, ByVal TaskID As String, ByVal UserKey As Long,
                        Optional ByVal OverrideIfBlank As Long = -1) As Long

        If Len(TaskID) = 0 Then
            ValidUserTask = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        ' Task IDs are cut to 30 characters after trimming.
        d.AddParameter("@TaskID", Left(TaskID.Trim, 30))
        d.AddParameter("@ProjectKey", ProjectKey)
        d.AddParameter("@UserKey", UserKey)
        d.ExecNonQuery("spTaskIDUserValidate")

        ' A positive return value is the key; anything else falls through to 0.
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        ValidUserTask = 0
    End Function

    ''' <summary>
    ''' Validates a project number for a company and user, filtered by active status and accounting
    ''' type.
    ''' </summary>
    Public Function ValidProject(ByVal CompanyKey As Long, ByVal ProjectNumber As String, ByVal UserKey As Long,
                        Optional ByVal ActiveOnly As ProjectActiveStatus = ProjectActiveStatus.ActiveOnly,
                        Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal AccountingType As Long = 1, Optional ByVal ValidateProjectKey As Long = 0) As Long

        ' The blank shortcut applies only when no ValidateProjectKey is given. With ProjectNumber
        ' "" and ValidateProjectKey 5, the query still runs, sending an empty project number and
        ' the key 5.
        If Len(ProjectNumber) = 0 And ValidateProjectKey = 0 Then
            Return OverrideIfBlank
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@ProjectNumber", Left(ProjectNumber.Trim, 100))
        d.AddParameter("@UserKey", UserKey)
        ' The enum is converted to Long before it is sent.
        d.AddParameter("@ActiveOnly", CLng(ActiveOnly))
        d.AddParameter("@AccountingType", AccountingType)
        d.AddParameter("@ValidateProjectKey", ValidateProjectKey)
        d.ExecNonQuery("sptProjectValidNumber")
        ' Zero or negative results from the procedure all become 0.
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Function which checks whether project and task are valid for a given user, returning a dataset 
    ''' and entity value or an error
    ''' </summary>
    ''' <param name="CompanyKey">the company key</param>
    ''' <param name="ProjectNumber">the project number</param>
    ''' <param name="ProjectRestriction">the project status to restrict on</param>
    ''' <param name="UserKey">the user key to check task security on</param>
    ''' <param name="TaskID">the task id to check</param>
    ''' <param name="TaskRestriction">the task restriction status to restrict on</param>
    ''' <param name="ErrorMsg">error msg generated here</param>
    ''' <param name="ReturnData">the dataset or dataview to return data in (byref object)</param>
    ''' <param name="UseDataSet">whether or not to return a view or a set</param>
    ''' <returns>true / false</returns>
    Public Function ValidProjectTask(ByVal CompanyKey As Long, ByVal ProjectNumber As String, ByVal ProjectRestriction As ProjectActiveStatus, ByVal UserKey As Long, ByVal TaskID As String, ByVal TaskRestriction As TaskRestriction, ByRef ErrorMsg As String, ByRef ReturnData As Object, Optional ByVal UseDataSet As Boolean = False) As Boolean
        ' No blank check here. ProjectNumber and TaskID are sent untrimmed and at full length, and
        ' the restriction enums are passed as they are.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@ProjectNumber", ProjectNumber)
        d.AddParameter("@ProjectRestriction", ProjectRestriction)
        d.AddParameter("@UserKey", UserKey)
        d.AddParameter("@TaskID", TaskID)
        d.AddParameter("@TaskRestriction", TaskRestriction)
        ' ReturnData is replaced on every call, with a DataSet when UseDataSet is True and
        ' otherwise a DataView, whether or not the check succeeds.
        If UseDataSet Then
            ReturnData = d.ExecuteDataset("spValidateProjectAndTask")
        Else
            ReturnData = d.ExecuteDataView("spValidateProjectAndTask")
        End If
        ' Success is judged by d.Populated, not by the return value.
        If d.Populated = True Then
            Return True
        Else
            ' Only -1 and -2 set a message. Any other failing return value leaves ErrorMsg as the
            ' caller passed it, yet the method still returns False.
            Select Case d.ReturnValue
                Case -1
                    ErrorMsg = "Invalid Project Number"
                Case -2
                    ErrorMsg = "Invalid Task ID"
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Validates a project number limited to a GL company. GLCompanyKey defaults to 0.
    ''' </summary>
    Public Function ValidProjectGLCompany(ByVal CompanyKey As Long, ByVal ProjectNumber As String, ByVal UserKey As Long, _
                        Optional ByVal ActiveOnly As ProjectActiveStatus = ProjectActiveStatus.ActiveOnly, Optional ByVal GLCompanyKey As Long = 0, _
                        Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal AccountingType As Long = 1) As Long

        If Len(ProjectNumber) = 0 Then
            ValidProjectGLCompany = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@ProjectNumber", Left(ProjectNumber.Trim, 100))
        d.AddParameter("@UserKey", UserKey)
        ' Unlike ValidProject, the enum is passed without CLng.
        d.AddParameter("@ActiveOnly", ActiveOnly)
        d.AddParameter("@GLCompanyKey", GLCompanyKey)
        d.AddParameter("@AccountingType", AccountingType)
        d.ExecNonQuery("sptProjectValidNumberGLCompany")

        ' Here the test is d.ErrorCount rather than a positive return value. With no errors,
        ' whatever d.ReturnValue holds is returned, including 0 or negatives. Only when errors
        ' were counted is 0 forced.
        If d.ErrorCount = 0 Then
            ValidProjectGLCompany = d.ReturnValue
            Exit Function
        End If
        ValidProjectGLCompany = 0
    End Function

    ''' <summary>
    ''' Looks up an invoice number within a company. A spaces-only number passes the blank check and
    ''' is sent as "".
    ''' </summary>
    Public Function ValidInvoice(ByVal CompanyKey As Long, ByVal InvoiceNumber As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(InvoiceNumber) = 0 Then
            ValidInvoice = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        ' Invoice numbers are cut to 35 characters after trimming.
        d.AddParameter("@InvoiceNumber", Left(InvoiceNumber.Trim, 35))
        d.ExecNonQuery("sptInvoiceValidNumber")
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        ValidInvoice = 0
    End Function


    ''' <summary>
    ''' Looks up an estimate number, trimmed and cut to 50 characters. A positive result is the key,
    ''' anything else is 0.
    ''' </summary>
    Public Function ValidEstimate(ByVal CompanyKey As Long, ByVal EstimateNumber As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(EstimateNumber) = 0 Then
            ValidEstimate = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@EstimateNumber", Left(EstimateNumber.Trim, 50))
        d.ExecNonQuery("sptEstimateValidNumber")
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        ValidEstimate = 0
    End Function

    ''' <summary>
    ''' Maps an estimate type label to a code with no query; CompanyKey takes no part in it. Length
    ''' is read directly, so a Nothing argument raises NullReferenceException instead of returning
    ''' OverrideIfBlank.
    ''' </summary>
    Public Function ValidEstimateType(ByVal CompanyKey As Long, ByVal EstimateType As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If EstimateType.Length = 0 Then
            ValidEstimateType = OverrideIfBlank
            Exit Function
        End If

        ' The match ignores case but not spaces: "by task only" gives 1, " By Task Only" gives 0.
        Select Case EstimateType.ToUpper
            Case "BY TASK ONLY"
                Return 1
            Case "BY TASK AND SERVICE"
                Return 2
            Case "BY TASK AND PERSON"
                Return 3
            Case "BY SERVICE ONLY"
                Return 4
            Case Else
                Return 0
        End Select

    End Function
    ''' <summary>
    ''' Maps a labor taxable label to a code. Both "Not Taxable" and an empty string give 0, so a
    ''' blank value counts as not taxable. There is no OverrideIfBlank on this method.
    ''' </summary>
    Public Function ValidLaborTaxable(ByVal LaborTaxable As String) As Integer

        Select Case LaborTaxable.ToUpper
            Case "NOT TAXABLE"
                Return 0
            Case ""
                Return 0
            Case "TAXABLE BY TASK"
                Return 1
            Case "TAXABLE BY PROJECT"
                Return 2
            Case "TAXABLE BY SERVICE"
                Return 3
            ' -2 marks an unrecognised label, kept apart from the valid 0, so "Taxable" alone
            ' gives -2.
            Case Else
                Return -2
        End Select
    End Function

    ''' <summary>
    ''' String overload: finds a voucher by the vendor's invoice number, trimmed and cut to 100
    ''' characters.
    ''' </summary>
    Public Function ValidVoucher(ByVal CompanyKey As Long, ByVal VendorKey As Long, ByVal InvoiceNumber As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(InvoiceNumber) = 0 Then
            ValidVoucher = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@VendorKey", VendorKey)
        d.AddParameter("@InvoiceNumber", Left(InvoiceNumber.Trim, 100))
        d.ExecNonQuery("sptVoucherValidateNumber")
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        ValidVoucher = 0
    End Function
    ''' <summary>
    ''' Long overload: finds a voucher by numeric ID. Zero or negative IDs count as blank, so 0 and
    ''' -3 both return OverrideIfBlank.
    ''' </summary>
    Public Function ValidVoucher(ByVal CompanyKey As Long, ByVal VendorKey As Long, ByVal VoucherID As Long, Optional ByVal OverrideIfBlank As Long = -1) As Long

        If VoucherID <= 0 Then
            ValidVoucher = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@VendorKey", VendorKey)
        d.AddParameter("@VoucherID", VoucherID)
        d.ExecNonQuery("sptVoucherValidID")
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        ValidVoucher = 0
    End Function

    ''' <summary>
    ''' The blank test trims first, so "   " returns OverrideIfBlank here, unlike the invoice and
    ''' voucher lookups that test the raw length.
    ''' </summary>
    Public Function ValidMediaPlan(ByVal CompanyKey As Long, ByVal PlanID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(PlanID.Trim) = 0 Then
            ValidMediaPlan = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@PlanID", Left(PlanID.Trim, 50))
        d.ExecNonQuery("sptMediaPlanValidID")
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        ValidMediaPlan = 0
    End Function

    ''' <summary>
    ''' Same pattern as ValidMediaPlan, keyed by SpotLinkID, trimmed and cut to 50 characters.
    ''' </summary>
    Public Function ValidMediaPlanDetail(ByVal CompanyKey As Long, ByVal SpotLinkID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(SpotLinkID.Trim) = 0 Then
            ValidMediaPlanDetail = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@SpotLinkID", Left(SpotLinkID.Trim, 50))
        d.ExecNonQuery("sptMediaPlanDetailValidID")
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        ValidMediaPlanDetail = 0
    End Function

    ''' <summary>
    ''' Validates a media plan voucher by vendor and invoice number. The link ID is optional, and an
    ''' empty one goes as null.
    ''' </summary>
    Public Function ValidMediaPlanVoucher(ByVal CompanyKey As Long, ByVal VendorKey As Long, ByVal InvoiceNumber As String, ByVal invoiceLinkID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(InvoiceNumber.Trim) = 0 Then
            ValidMediaPlanVoucher = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@VendorKey", VendorKey)
        d.AddParameter("@InvoiceNumber", Left(InvoiceNumber.Trim, 50))
        ' The null test uses the untrimmed length, so "  " is not null: it is trimmed to "" and
        ' sent as an empty string rather than DBNull.
        If invoiceLinkID.Length = 0 Then
            d.AddParameter("@LinkID", DBNull.Value)
        Else
            d.AddParameter("@LinkID", Left(invoiceLinkID.Trim, 50))
        End If
        d.ExecNonQuery("sptMediaPlanVoucherValidID")
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        ValidMediaPlanVoucher = 0
    End Function


    ''' <summary>
    ''' Looks up a voucher detail by link ID; a spaces-only ID counts as blank.
    ''' </summary>
    Public Function ValidMediaPlanVoucherDetail(ByVal CompanyKey As Long, ByVal LinkID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(LinkID.Trim) = 0 Then
            ValidMediaPlanVoucherDetail = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@LinkID", Left(LinkID.Trim, 50))
        d.ExecNonQuery("sptMediaPlanVoucherDetailValidID")
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        End If
        ValidMediaPlanVoucherDetail = 0
    End Function

    ''' <summary>
    ''' Resolves a team name to its key by reading the TeamKey column of the returned row. If no row
    ''' comes back, the result is 0.
    ''' </summary>
    Public Function ValidTeamName(ByVal CompanyKey As Long, ByVal TeamName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(TeamName) = 0 Then
            ValidTeamName = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@TeamName", Left(TeamName.Trim, 200))
        Dim dr As DataRow = d.ExecuteDataRow("sptTeamGetByTeamName")

        If dr Is Nothing Then
            Return 0
        Else
            ' The key column goes through u.OverrideNull before it is returned as Long.
            Return u.OverrideNull(dr("TeamKey"))
        End If
    End Function

    ''' <summary>
    ''' The sales tax ID is sent exactly as given, neither trimmed nor truncated, and the
    ''' SalesTaxKey column is read from the row.
    ''' </summary>
    Public Function ValidSalesTax(ByVal CompanyKey As Long, ByVal SalesTaxID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(SalesTaxID) = 0 Then
            ValidSalesTax = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@SalesTaxID", SalesTaxID)
        Dim dr As DataRow = d.ExecuteDataRow("sptSalesTaxGet")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("SalesTaxKey"))
        End If
    End Function


    ''' <summary>
    ''' Resolves a payment terms description, trimmed and cut to 100 characters, to PaymentTermsKey.
    ''' If no row comes back, the result is 0.
    ''' </summary>
    Public Function ValidPaymentTerms(ByVal CompanyKey As Long, ByVal TermsDescription As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(TermsDescription) = 0 Then
            ValidPaymentTerms = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@TermsDescription", Left(TermsDescription.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptPaymentTermsGetByDescription")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("PaymentTermsKey"))
        End If
    End Function

    ''' <summary>
    ''' Maps a billing base label to a code with no query; CompanyKey takes no part in it. A Nothing
    ''' argument raises NullReferenceException at Length.
    ''' </summary>
    Public Function ValidBillingBase(ByVal CompanyKey As Long, ByVal BillingBaseName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If BillingBaseName.Length = 0 Then
            ValidBillingBase = OverrideIfBlank
            Exit Function
        End If

        ' The match ignores case but needs exact spacing: "net plus" gives 3, "NETPLUS" gives 0.
        Select Case BillingBaseName.ToUpper
            Case "GROSS PLUS"
                Return 1
            Case "GROSS MINUS"
                Return 2
            Case "NET PLUS"
                Return 3
            Case "NET MINUS"
                Return 4
            Case Else
                Return 0
        End Select


    End Function

    ''' <summary>
    ''' Maps an adjustment base label: "Net" gives 1, "Gross" gives 2, anything else gives 0. Length
    ''' is read directly, so the argument must not be Nothing.
    ''' </summary>
    Public Function ValidBillingBaseAdjBase(ByVal CompanyKey As Long, ByVal BillingBaseAdjBaseName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If BillingBaseAdjBaseName.Length = 0 Then
            ValidBillingBaseAdjBase = OverrideIfBlank
            Exit Function
        End If

        Select Case BillingBaseAdjBaseName.ToUpper
            Case "NET"
                Return 1
            Case "GROSS"
                Return 2
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Validates a layout name for an entity, which defaults to "billing". The return value is
    ''' passed back unclamped, so a 0 or negative result reaches the caller.
    ''' </summary>
    Public Function ValidLayout(ByVal CompanyKey As Long, ByVal LayoutName As String, Optional ByVal Entity As String = "billing",
                              Optional ByVal OverrideIfBlank As Long = -1) As Long

        If Len(LayoutName) = 0 Then
            ValidLayout = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@LayoutName", Left(LayoutName.Trim, 500))
        d.AddParameter("@Entity", Entity)
        d.ExecNonQuery("sptLayoutValidName")
        Return d.ReturnValue
    End Function
    ''' <summary>
    ''' Fetches a layout's name by key, with "Unknown" when no data is found. It declares its own
    ''' local d as a new DAL, so it works apart from the d every other method here reuses, and it
    ''' needs no RemoveParameters.
    ''' </summary>
    Public Function getLayoutName(ByVal layoutKey As Long) As String
        Dim d As New DAL
        d.AddParameter("@LayoutKey", SqlDbType.Int, layoutKey)
        Dim dr As DataRow = d.ExecuteDataRow("sptLayoutGet")
        ' The name column is read only when d.Populated is True, and it is returned as a string.
        If d.Populated Then
            Return dr("LayoutName")
        Else
            Return "Unknown"
        End If
    End Function
    ''' <summary>
    ''' Resolves an estimate template name, trimmed and cut to 100 characters, to
    ''' EstimateTemplateKey. A missing row gives 0.
    ''' </summary>
    Public Function ValidEstimateTemplate(ByVal CompanyKey As Long, ByVal TemplateName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(TemplateName) = 0 Then
            ValidEstimateTemplate = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@TemplateName", Left(TemplateName.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptEstimateTemplateGetByTemplateName")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("EstimateTemplateKey"))
        End If
    End Function
    ''' <summary>
    ''' Same pattern for invoice templates, reading InvoiceTemplateKey.
    ''' </summary>
    Public Function ValidInvoiceTemplate(ByVal CompanyKey As Long, ByVal TemplateName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(TemplateName) = 0 Then
            ValidInvoiceTemplate = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@TemplateName", Left(TemplateName.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptInvoiceTemplateByTemplateName")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("InvoiceTemplateKey"))
        End If
    End Function

    ''' <summary>
    ''' Returns the invoice row for a key with no blank or range check, passing back whatever
    ''' ExecuteDataRow gives.
    ''' </summary>
    Public Function GetInvoiceRow(ByVal InvoiceKey As Long) As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", InvoiceKey)
        Return d.ExecuteDataRow("sptInvoiceGet")
    End Function

    ''' <summary>
    ''' Accepts either a GL company name or ID and returns GLCompanyKey. The text is trimmed but not
    ''' truncated. Length is read directly, so Nothing is not treated as blank.
    ''' </summary>
    Public Function ValidGLCompany(ByVal CompanyKey As Long, ByVal GLCompanyNameOrID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If GLCompanyNameOrID.Length = 0 Then
            ValidGLCompany = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@GLCompanyNameOrID", GLCompanyNameOrID.Trim)
        Dim dr As DataRow = d.ExecuteDataRow("sptGLCompanyValid")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("GLCompanyKey"))
        End If
    End Function

    ''' <summary>
    ''' Like ValidGLCompany but also sends UserKey, so the procedure can limit the result by user.
    ''' No row gives 0.
    ''' </summary>
    Public Function ValidGLCompanyRestrict(ByVal CompanyKey As Long, ByVal GLCompanyNameOrID As String, ByVal UserKey As Long, _
                                                Optional ByVal OverrideIfBlank As Long = -1) As Long
        If GLCompanyNameOrID.Length = 0 Then
            ValidGLCompanyRestrict = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@GLCompanyNameOrID", GLCompanyNameOrID.Trim)
        d.AddParameter("@UserKey", UserKey)
        Dim dr As DataRow = d.ExecuteDataRow("sptGLCompanyRestrictValid")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("GLCompanyKey"))
        End If
    End Function


    ''' <summary>
    ''' Matches by GL company name only, trimmed and cut to 100 characters, unlike ValidGLCompany,
    ''' which takes a name or an ID.
    ''' </summary>
    Public Function ValidGLCompanyName(ByVal CompanyKey As Long, ByVal GLCompanyName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(GLCompanyName) = 0 Then
            ValidGLCompanyName = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@GLCompanyName", Left(GLCompanyName.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptGLCompanyGetByGLCompanyName")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("GLCompanyKey"))
        End If
    End Function


    ''' <summary>
    ''' Item rate sheet lookup by name, trimmed and cut to 100 characters, returning
    ''' ItemRateSheetKey or 0.
    ''' </summary>
    Public Function ValidItemRateSheet(ByVal CompanyKey As Long, ByVal RateSheetName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(RateSheetName) = 0 Then
            ValidItemRateSheet = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@RateSheetName", Left(RateSheetName.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptItemRateSheetGetByRateSheetName")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("ItemRateSheetKey"))
        End If
    End Function

    ''' <summary>
    ''' Service rate sheets are looked up through the time rate sheet procedure, and
    ''' TimeRateSheetKey is returned.
    ''' </summary>
    Public Function ValidServiceRateSheet(ByVal CompanyKey As Long, ByVal RateSheetName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(RateSheetName) = 0 Then
            ValidServiceRateSheet = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@RateSheetName", Left(RateSheetName.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptTimeRateSheetGetByRateSheetName")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("TimeRateSheetKey"))
        End If
    End Function

    ''' <summary>
    ''' Title rate sheet lookup by name, returning TitleRateSheetKey or 0 when no row is found.
    ''' </summary>
    Public Function ValidTitleRateSheet(ByVal CompanyKey As Long, ByVal RateSheetName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(RateSheetName) = 0 Then
            ValidTitleRateSheet = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@RateSheetName", Left(RateSheetName.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptTitleRateSheetGetByRateSheetName")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("TitleRateSheetKey"))
        End If
    End Function


    ''' <summary>
    ''' Resolves a GL account name, trimmed and cut to 200 characters, to GLAccountKey. A missing
    ''' row gives 0.
    ''' </summary>
    Public Function ValidGLAccountIncAccountName(ByVal CompanyKey As Long, ByVal AccountName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(AccountName) = 0 Then
            ValidGLAccountIncAccountName = OverrideIfBlank
            Exit Function
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@AccountName", Left(AccountName.Trim, 200))
        Dim dr As DataRow = d.ExecuteDataRow("sptGLAccountIncGetbyAccountName")

        If dr Is Nothing Then
            Return 0
        Else
            Return u.OverrideNull(dr("GLAccountKey"))
        End If
    End Function


End Class
