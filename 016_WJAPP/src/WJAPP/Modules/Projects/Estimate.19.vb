' Handles the import of estimates through IValidation. prepImport checks the header and line
' fields, resolves entered values to keys and fills in defaults. validateData then enforces which
' fields are required, depending on the estimate type and the line type. convertImportLines loads
' the import lines into a session temp table, one stored-procedure call per line, and calls the
' same procedure once more to convert them. It then splits the five result sets into the task,
' service, user and expense arrays. The temp table only lives on the connection, so the connection
' is kept open from the create until the conversion call.
Imports System.Math
Imports System.Web
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports MELVOTRO.Helpers
Imports Google.Dfa
Imports System.Net.Mail
Imports WJAPI.Models
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Estimate
    Inherits TransactionEntryBase
    Implements IValidation

    ''' <summary>
    ''' Filled by convertImportLines only when the estimate type is 3, from the second result set.
    ''' </summary>
    Dim taskUser As Array
    ''' <summary>
    ''' Import line records that convertImportLines loops over; each element is read by column name,
    ''' such as line("TaskKey").
    ''' </summary>
    Dim lines As Array

#Region " Import "

    ''' <summary>
    ''' prepare import - validate header and line fields
    ''' </summary>
    Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim projectKey As Long = 0
        Dim estimateKey As Long = 0
        Dim estType As Integer = 0
        Dim lineType As String = ""
        Dim bRestrict As Boolean = False

        With validation

            ' Read once here but only used in the line branch, to decide whether item lookups are
            ' limited to the project's GL company.
            bRestrict = .s.RestrictToGLCompany

            ' The same method serves both scopes: header fields are checked in the first branch
            ' and each detail row in the second.
            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.HeaderFieldsOnly Then ' header level

                .validDate("EstimateDate")
                .validDate("InternalDate")
                .validBoolean("ChangeOrder", False)
                .validBoolean("Approved", False)

                ' A positive key from ValidEstimate means the number already exists for the
                ' company, so the row is rejected as a duplicate. The check is skipped when the
                ' column is not in the import.
                If .columnExists("EstimateNumber") Then
                    estimateKey = ValidEstimate(.companyKey, .getFieldValue("EstimateNumber"))
                    If estimateKey > 0 Then
                        .addRowError("This Estimate Number has already been used")
                    End If
                End If

                estType = ValidEstimateType(.companyKey, .getFieldValue("EstType"))
                .setEntityKey("EstType", estType)

                ' The project lookup also receives the importing user's key, unlike the other
                ' lookups here.
                projectKey = ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey)
                .setEntityKey("ProjectKey", projectKey)

                .setEntityKey("PrimaryContactKey", validUser(.companyKey, .getFieldValue("PrimaryContactKey")), False)
                .setEntityKey("InternalApprover", validUser(.companyKey, .getFieldValue("InternalApprover")), False)
                .validDate("InternalApproval")
                .setEntityKey("SalesTaxKey", ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")))
                .setEntityKey("SalesTax2Key", ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key")))
                .setEntityKey("EstimateTemplateKey", ValidEstimateTemplate(.companyKey, .getFieldValue("EstimateTemplateKey")))
                .setEntityKey("LayoutKey", ValidLayout(.companyKey, .getFieldValue("LayoutKey"), "billing"))

                ' validNumber runs first, and a blank Revision is then stored as 0 so later steps
                ' never see an empty value.
                .validNumber("Revision", 0, False)
                If .getFieldValue("Revision").length = 0 Then
                    .setFieldValue("Revision", 0)
                End If

                .validNumber("Contingency", 0, False)
                If .getFieldValue("Contingency").length = 0 Then
                    .setFieldValue("Contingency", 0)
                End If

                .setEntityKey("PurchaseOrderTypeKey", validPurchaseOrderType(.companyKey, .getFieldValue("PurchaseOrderTypeKey")))
                .setListEntityKey("LaborTaxable", ValidLaborTaxable(.getFieldValue("LaborTaxable")))

                ' default the project key and est type on all the rows ...
                .setValueOnEveryDetailRow("ProjectKey", projectKey)
                ' The line branch reads ProjectKey and EstType back from each row, so these header
                ' values are what drive line-level lookups and line-type rules.
                .setValueOnEveryDetailRow("EstType", estType)

            Else ' line level

                ' A blank ProjectKey becomes 0. The project row is then not loaded, and
                ' gCompanyKey stays 0, which sends the item lookup below down the unrestricted
                ' path.
                projectKey = OverrideBlank(.row("ProjectKey"), 0)
                Dim gCompanyKey As Long

                If projectKey > 0 Then
                    Dim projectRow As DataRow = GetProjectRow(projectKey)
                    gCompanyKey = OverrideBlank(projectRow("GLCompanyKey"), 0)
                End If

                ' Upper-cased so the later comparisons accept any casing, for example "Expense"
                ' matches "EXPENSE".
                lineType = UCase(.getFieldValue("LineType"))
                estType = .getFieldValue("EstType", 0)

                .setEntityKey("TaskKey", ValidTask(projectKey, .getFieldValue("TaskKey"), TaskRestriction.none))
                .setEntityKey("ServiceKey", validService(.companyKey, .getFieldValue("ServiceKey")))
                .setEntityKey("UserKey", validUser(.companyKey, .getFieldValue("UserKey")), False)
                .validNumber("Hours", 0, False)
                ' Hours, LaborNet and LaborGross are defaulted to 0 only when the column is absent
                ' from the import. The rate and expense fields below are defaulted when their
                ' value is blank.
                If Not .columnExists("Hours") Then
                    .setFieldValue("Hours", 0)
                End If
                .validNumber("LaborNet", 0, False)
                If Not .columnExists("LaborNet") Then
                    .setFieldValue("LaborNet", 0)
                End If
                .validNumber("LaborGross", 0, False)
                If Not .columnExists("LaborGross") Then
                    .setFieldValue("LaborGross", 0)
                End If
                .validNumber("LaborRateNet", 0, False)
                If .getFieldValue("LaborRateNet").Length = 0 Then
                    .setFieldValue("LaborRateNet", 0)
                End If
                .validNumber("LaborRateGross", 0, False)
                If .getFieldValue("LaborRateGross").Length = 0 Then
                    .setFieldValue("LaborRateGross", 0)
                End If

                .validNumber("Markup", 0, False)
                If .getFieldValue("Markup").length = 0 Then
                    .setFieldValue("Markup", 0)
                End If
                .validNumber("ExpenseNet", 0, False)
                If .getFieldValue("ExpenseNet").length = 0 Then
                    .setFieldValue("ExpenseNet", 0)
                End If
                .validNumber("ExpenseGross", 0, False)
                If .getFieldValue("ExpenseGross").length = 0 Then
                    .setFieldValue("ExpenseGross", 0)
                End If

                .setEntityKey("ClassKey", ValidClassID(.companyKey, .getFieldValue("ClassKey")))
                ' Both conditions are needed. For example, with the company setting on but a
                ' project whose GLCompanyKey is blank (0), ValidItem is used instead of the
                ' restricted lookup.
                If bRestrict And gCompanyKey > 0 Then
                    .setEntityKey("ItemKey", ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), , , gCompanyKey, , "transactions"))
                Else
                    .setEntityKey("ItemKey", ValidItem(.companyKey, .getFieldValue("ItemKey")))
                End If
                .setEntityKey("VendorKey", ValidVendor(.companyKey, .getFieldValue("VendorKey")))
                .validNumber("Quantity", 0, False)
                .validNumber("UnitCost", 0, False)
                .validNumber("UnitRate", 0, False)
                .validNumber("DisplayOrder", 0, False)
                .validBoolean("Billable", True)
                .validBoolean("Taxable", False)
                .validBoolean("Taxable2", False)

                ' validate the estimate type and line type ...
                If estType <> 1 Then ' not by task only
                ' For any type other than 1, only LABOR or EXPENSE is accepted. For example,
                ' estType 2 with "SERVICE" adds a row error.
                If Not (lineType = "LABOR" Or lineType = "EXPENSE") Then
                        .addRowError("The value for Line Type can only be Labor or Expense if the Estimate Type is not By Task Only")
                    End If
                End If
                If estType = 1 Then ' by task only
                ' With type 1, any value other than EXPENSE, including blank, is rewritten to
                ' LABOR, so this type never raises a line-type error. For example, "task" becomes
                ' "LABOR".
                If lineType <> "EXPENSE" Then
                        .setFieldValue("LineType", "LABOR")
                    End If
                End If

            End If

        End With

        ' Succeeds only when the validation object holds no row errors after the checks above.
        Return Not validation.rowErrorsExist

    End Function

    ''' <summary>
    ''' estimate import - validate lines after conversion
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

        Dim estType As Long
        Dim LineType As String = ""

        With validation

            ' Header rows only need their key fields present; the lookups and defaults were
            ' already applied in prepImport.
            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.HeaderFieldsOnly Then ' header level
                .required("EstimateNumber")
                .required("ProjectKey")
                .required("EstimateName")
                .required("InternalApprover")
                .required("EstType")
            Else ' line level
                LineType = UCase(.getFieldValue("LineType"))
                estType = .getFieldValue("EstType", 0)

                ' Labor requirements by estimate type: 1 needs TaskKey, 2 needs TaskKey and
                ' ServiceKey, 3 needs TaskKey and UserKey, and 4 needs ServiceKey. Any other type
                ' adds no requirement.
                If LineType = "LABOR" Then
                    Select Case estType
                        Case Is = 1
                            .required("TaskKey")
                        Case Is = 2
                            .required("TaskKey")
                            .required("ServiceKey")
                        Case Is = 3
                            .required("TaskKey")
                            .required("UserKey")
                        Case Is = 4
                            .required("ServiceKey")
                    End Select
                End If

                ' Expense lines always need a Description. ItemKey is required only when both
                ' UseItems and RequireItems are set, and ClassKey only when RequireClasses is set.
                If LineType = "EXPENSE" Then
                    If .s.RequireClasses Then .required("ClassKey")
                    If .s.UseItems Then
                        If .s.RequireItems Then .required("ItemKey")
                    End If
                    .required("Description")
                End If

            End If

        End With

        Return Not validation.rowErrorsExist

    End Function

    ''' <summary>
    ''' convert import lines
    ''' </summary>
    Protected Sub convertImportLines()
        Dim sql As String = ""
        Dim line As Object
        Dim ds As DataSet
        Dim tbl1 As DataTable
        Dim tbl2 As DataTable
        Dim tbl3 As DataTable
        Dim tbl4 As DataTable
        Dim tbl5 As DataTable

        ' A blank EstType is treated as 2, and a blank ProjectKey as 0. Both values are passed to
        ' every procedure call below.
        estType = OverrideBlank(estimate("EstType"), 2)
        projectKey = OverrideBlank(estimate("ProjectKey"), 0)

        ' build temp table ...
        ' using table structure for estimateTaskSheet...

        sql = "create table #import( "

        ' The columns match the per-line parameters passed to sptEstimateConvertImportLines. The
        ' #import temp table exists only on this connection.
        sql &= "LineType varchar(50) null "
        sql &= ",Comments text null "
        sql &= ",TaskKey int null "
        sql &= ",ServiceKey int null "
        sql &= ",UserKey int null "
        sql &= ",Hours decimal(24, 4) null "
        sql &= ",LaborNet money null "
        sql &= ",LaborGross money null "
        sql &= ",LaborRateNet money null "
        sql &= ",LaborRateGross money null "
        sql &= ",Markup decimal(24,4) null "
        sql &= ",ExpenseNet money	null	"
        sql &= ",ExpenseGross money	 null "
        sql &= ",ItemKey int null"
        sql &= ",ClassKey int null"
        sql &= ",VendorKey int null"
        sql &= ",Quantity decimal(24,4) null "
        sql &= ",UnitCost decimal(24,4) null "
        sql &= ",UnitRate decimal(24,4) null "
        sql &= ",UnitDescription varchar(30) null "
        sql &= ",Billable int null "
        sql &= ",Taxable int null "
        sql &= ",Taxable2 int null "
        sql &= ",DisplayOrder int null "
        sql &= ",Description text null "
        sql &= ")"

        ' Auto-close is turned off so the #import table survives across the create, insert and
        ' convert calls. Each exit path below turns it back on.
        dbData.AutoCloseConnection = False
        dbData.RemoveParameters()
        Try
            dbData.ExecNonQuery(CommandType.Text, sql)
        Catch ex As Exception
            ' A failure here is only recorded, and the loop still runs. Each insert would then
            ' fail and be recorded in turn.
            appendError("Error converting table for import lines", "row")
        End Try

        ' line level ...

        ' populate table ...
        For Each line In lines

            ' Parameters are cleared for every line, so no value carries over from the previous
            ' row. Blank numeric fields are sent as 0 and blank text as an empty string.
            dbData.RemoveParameters()
            dbData.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            dbData.AddParameter("@EstType", SqlDbType.Int, estType)
            ' The flag is 0 for each line (populate) and 1 for the single call after the loop
            ' (convert), matching the surrounding step comments.
            dbData.AddParameter("@PerformConversion", SqlDbType.Int, 0)

            dbData.AddParameter("@Comments", DBValue(OverrideBlank(line("Comments"), "")))
            dbData.AddParameter("@LineType", SqlDbType.VarChar, 50, OverrideBlank(line("LineType"), ""))
            dbData.AddParameter("@TaskKey", SqlDbType.Int, OverrideBlank(line("TaskKey"), 0))
            dbData.AddParameter("@ServiceKey", SqlDbType.Int, OverrideBlank(line("ServiceKey"), 0))
            dbData.AddParameter("@UserKey", SqlDbType.Int, OverrideBlank(line("UserKey"), 0))
            dbData.AddParameterDec("@Hours", OverrideBlank(line("Hours"), 0, , 4))

            dbData.AddParameter("@LaborNet", SqlDbType.Money, OverrideBlank(line("LaborNet"), 0, , 2))
            dbData.AddParameter("@LaborGross", SqlDbType.Money, OverrideBlank(line("LaborGross"), 0, , 2))
            dbData.AddParameter("@LaborRateNet", SqlDbType.Money, OverrideBlank(line("LaborRateNet"), 0, , 5))
            dbData.AddParameter("@LaborRateGross", SqlDbType.Money, OverrideBlank(line("LaborRateGross"), 0, , 5))

            dbData.AddParameterDec("@Markup", OverrideBlank(line("Markup"), 0, , 5))
            dbData.AddParameter("@ExpenseNet", SqlDbType.Money, OverrideBlank(line("ExpenseNet"), 0, , 2))
            dbData.AddParameter("@ExpenseGross", OverrideBlank(line("ExpenseGross"), 0, , 2))
            dbData.AddParameter("@ItemKey", SqlDbType.Int, OverrideBlank(line("ItemKey"), 0))
            dbData.AddParameter("@ClassKey", SqlDbType.Int, OverrideBlank(line("ClassKey"), 0))
            dbData.AddParameter("@VendorKey", SqlDbType.Int, OverrideBlank(line("VendorKey"), 0))
            dbData.AddParameterDec("@Quantity", OverrideBlank(line("Quantity"), 0, , 5))
            dbData.AddParameter("@UnitCost", SqlDbType.Money, OverrideBlank(line("UnitCost"), 0, , 5))
            dbData.AddParameter("@UnitRate", SqlDbType.Money, OverrideBlank(line("UnitRate"), 0, , 5))

            ' Cut to 30 characters to fit the varchar(30) parameter and the UnitDescription
            ' column.
            dbData.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, Left(OverrideBlank(line("UnitDescription"), ""), 30))
            dbData.AddParameter("@Billable", SqlDbType.Int, OverrideBlank(line("Billable"), 0))
            dbData.AddParameter("@Taxable", SqlDbType.Int, OverrideBlank(line("Taxable"), 0))
            dbData.AddParameter("@Taxable2", SqlDbType.Int, OverrideBlank(line("Taxable2"), 0))
            dbData.AddParameter("@DisplayOrder", SqlDbType.Int, OverrideBlank(line("DisplayOrder"), 0))

            ' The text parameter's size is taken from the description's own length, so an empty
            ' description gives size 0.
            dbData.AddParameter("@Description", SqlDbType.Text, Len(OverrideBlank(line("Description"), "")), DBValue(OverrideBlank(line("Description"), "")))

            Try
                dbData.ExecNonQuery("sptEstimateConvertImportLines")
            Catch ex2 As Exception
                ' A failed insert is recorded and the loop moves on, so one bad line does not stop
                ' the remaining lines from loading.
                appendError("Error inserting import lines", "row")
            End Try

        Next

        ' convert lines ...

        dbData.RemoveParameters()
        ' The project and type are sent again because the conversion call works from the loaded
        ' #import rows plus these two values.
        dbData.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
        dbData.AddParameter("@EstType", SqlDbType.Int, estType)
        dbData.AddParameter("@PerformConversion", SqlDbType.Int, 1)

        Try
            ds = dbData.ExecuteDataset("sptEstimateConvertImportLines")
        Catch ex3 As Exception
            appendError("Error converting import lines", "row")
            ' Auto-close is restored before leaving so the connection is not held open. ds is
            ' never read on this path.
            dbData.AutoCloseConnection = True
            Exit Sub
        End Try
        dbData.AutoCloseConnection = True

        ' The procedure must return five result sets in this fixed order; indexing a missing table
        ' would throw.
        tbl1 = ds.Tables(0) ' tasks
        tbl2 = ds.Tables(1) ' service or users (depending on estType) under tasks
        tbl3 = ds.Tables(2) ' task services
        tbl4 = ds.Tables(3) ' task users
        tbl5 = ds.Tables(4) ' task expense

        estimateTask = tableToArray(tbl1)
        estimateService = tableToArray(tbl3)
        estimateUser = tableToArray(tbl4)
        estimateTaskExpense = tableToArray(tbl5)

        ' The second result set goes to a different array depending on the type. For type 1 (task
        ' only), it is not used at all.
        If estType = 2 Then ' by task and service
            taskService = tableToArray(tbl2)
        End If
        If estType = 3 Then ' by task and user
            taskUser = tableToArray(tbl2)
        End If
        If estType = 4 Then ' by service only
            service = tableToArray(tbl2)
        End If

    End Sub

    ''' <summary>
    ''' Turns each DataRow into an ASObject keyed by column name, copying values as they are, so
    ''' database nulls arrive as DBNull. A table with no rows yields an empty array rather than
    ''' Nothing.
    ''' </summary>
    Private Function tableToArray(ByVal tbl As DataTable) As Array
        Dim tblRows As DataRowCollection
        Dim tblCols As DataColumnCollection
        Dim row As DataRow
        Dim lineCol As String
        Dim line As ASObject
        Dim tArray As New ArrayList
        Dim i As Int16, j As Int16

        If tbl.Rows.Count > 0 Then

            tblRows = tbl.Rows
            tblCols = tbl.Columns

            For i = 0 To tbl.Rows.Count - 1

                row = tblRows(i)
                line = New ASObject

                For j = 0 To tbl.Columns.Count - 1
                    lineCol = tblCols(j).ColumnName
                    ' Columns are copied by name, so the resulting objects carry exactly the
                    ' columns the procedure returned.
                    line(lineCol) = row(lineCol)
                Next

                tArray.Add(line)

            Next

        End If

        Return tArray.ToArray()

    End Function

#End Region

End Class
End Namespace
