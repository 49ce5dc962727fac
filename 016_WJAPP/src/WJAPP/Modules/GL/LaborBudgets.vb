' Serves a remote client's labor budget screens: each public function takes an ASObject request,
' returns early unless initRequest succeeds, usually checks the laborbud_edit right, calls one or
' more stored procedures, and hands back what setResponse or response holds. A budget is a header
' row plus per-user detail rows, each carrying twelve numbered columns of AvailableHours,
' TargetHours and TargetDollars. insertBudget writes the header, then sptLaborBudgetGenerate
' builds the details from yearly totals. UpdateEDI chains insertBudget with one updateData call
' per imported line, rewriting the shared request between calls. prepImport and validateData check
' imported rows at two scopes: budget fields and user lines.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports MELVOTRO

Namespace WJAPP.Modules.GL
    ''' <summary>
    ''' Handles labor budget requests and implements IValidation, so the same class supplies both
    ''' the request handlers and the import checks in prepImport and validateData.
    ''' </summary>
    Public Class LaborBudgets
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

#Region "Initialization and Package Setup"

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The companyKey and userKey passed here are the values the handlers below read when they
        ''' scope procedures to a company or log events against a user.
        ''' </summary>
        Public Sub New(ByVal companyKey As Integer, ByVal userKey As Integer)
            MyBase.New(companyKey, userKey)
        End Sub

#End Region

#Region "Primary Methods"

        Public Function loadModule(ByVal request As ASObject) As ASObject
            If initRequest(request) = False Then Return response
            If hasRight("laborbud_edit") = False Then Return setResponseAccessDenied()
            ' VB's And does not short-circuit, so loaded and isSynchronous are both evaluated;
            ' packageSetup runs only when the package is not yet marked loaded and the call is not
            ' synchronous.
            If loaded("loaded") = False And isSynchronous = False Then packageSetup(data)
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ActiveOnly", 0)
            addTable(d.ExecuteDataTable("sptLaborBudgetGetList"), "budgets")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Fills data with defaults for an add form: MonthName, the name of the month held in the
        ''' FirstMonth preference, and Year, the current year.
        ''' </summary>
        Public Function loadAdd(ByVal request As ASObject) As ASObject
            If initRequest(request) = False Then Return response
            If hasRight("laborbud_edit") = False Then Return setResponseAccessDenied()
            If loaded("loaded") = False And isSynchronous = False Then packageSetup(data)

            Dim PrefRow As DataRow = f.GetPreferenceRow(companyKey)
            ' The second argument to OverrideBlank is 1, which is the value FirstMonth gets when
            ' the preference is blank.
            Dim FirstMonth As Integer = u.OverrideBlank(PrefRow("FirstMonth"), 1)
            Dim sqlText As String = ""
            Dim MonthName As String = ""
            Dim DateYear As Integer = 0

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@FirstMonth", FirstMonth)
            ' Day 0 in SQL Server is 1900-01-01, so adding @FirstMonth - 1 months lands in month
            ' @FirstMonth; with FirstMonth 4 the date is 1900-04-01 and DATENAME returns April
            ' under an English session language. The month does not depend on tPreference's
            ' columns; the FROM and WHERE clauses only make a row come back when the company has a
            ' preference row.
            sqlText = "SELECT DATENAME(MONTH,DATEADD(MONTH, @FirstMonth - 1, 0)) AS monthName"
            sqlText &= " FROM tPreference"
            sqlText &= " WHERE CompanyKey = @CompanyKey"
            MonthName = CStr(d.ExecScalar(CommandType.Text, sqlText))

            ' Year(Now()) reads the web server's clock, not the database server's.
            DateYear = Year(Now())
            data.Add("MonthName", MonthName)
            data.Add("Year", DateYear)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns one budget for editing: the header as an ASObject under budget, its detail rows
        ''' as the budgetdetails table, and the calling user's OfficeKey and DepartmentKey. This
        ''' packageSetup call also requests two view rights and four preferences that the plain
        ''' calls in the other handlers do not.
        ''' </summary>
        Public Function loadBudget(ByVal request As ASObject) As ASObject
            Dim budgetKey As Long
            Dim budget As ASObject
            Dim OfficeKey As Long
            Dim DepartmentKey As Long

            If initRequest(request) = False Then Return response
            If hasRight("laborbud_edit") = False Then Return setResponseAccessDenied()
            If loaded("loaded") = False And isSynchronous = False Then packageSetup(data, "", "laborbud_viewanyoffice,laborbud_viewanydept", "UseGLCompany,UseOffice,UseDepartment,FirstMonth")

            budgetKey = u.OverrideBlank(parms("LaborBudgetKey"))

            d.RemoveParameters()
            d.AddParameter("@LaborBudgetKey", budgetKey)
            budget = d.ExecuteASObject(CommandType.StoredProcedure, "sptLaborBudgetGet")
            data("budget") = budget

            d.RemoveParameters()
            d.AddParameter("@LaborBudgetKey", budgetKey)
            addTable(d.ExecuteDataTable("sptLaborBudgetDetailGetList"), "budgetdetails")

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            Dim user As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptUserGetBasicInfo")
            ' Populated is checked before user is indexed, so a user with no basic-info row gets 0
            ' for both keys instead of a failure on the missing row.
            If d.Populated() Then
                OfficeKey = u.OverrideNull(user("OfficeKey"), 0)
                DepartmentKey = u.OverrideNull(user("DepartmentKey"), 0)
            Else
                OfficeKey = 0
                DepartmentKey = 0
            End If
            data("OfficeKey") = OfficeKey
            data("DepartmentKey") = DepartmentKey

            Return setResponse()

        End Function

        ''' <summary>
        ''' Creates a budget header from the item's yearly figures and then calls
        ''' sptLaborBudgetGenerate for the new key to produce detail rows. It logs an Inserted event
        ''' and returns the new key as LaborBudgetKey. That key stays 0 when the insert fails, which
        ''' UpdateEDI depends on.
        ''' </summary>
        Public Function insertBudget(ByVal request As ASObject) As ASObject
            Dim budget As ASObject
            Dim availableHrsByMonth As Long
            Dim hoursPerDay As Long
            Dim availableHours As Long
            Dim targetHours As Long
            Dim currentYear As Long
            Dim budgetKey As Long

            If initRequest(request) = False Then Return response
            If hasRight("laborbud_edit") = False Then Return setResponseAccessDenied()

            budget = parms("item")
            availableHrsByMonth = u.OverrideBlank(budget("HrsByMonth"), 0)
            hoursPerDay = u.OverrideBlank(budget("HrsPerDay"), 0)
            availableHours = u.OverrideBlank(budget("AvailableHours"), 0)
            ' The yearly target is spread over twelve months. For example, AvailableHours 2000 and
            ' TargetPercent 85 give 2000 * 85 / 100 / 12 = 141.67, which CLng rounds to 142. CLng
            ' rounds exact halves to even, so 30 / 12 = 2.5 becomes 2.
            targetHours = CLng(availableHours * u.OverrideBlank(budget("TargetPercent"), 0, "", 2) / 100 / 12)
            currentYear = u.OverrideBlank(budget("Year"), 0)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, , companyKey)
            d.AddParameter("@BudgetName", SqlDbType.VarChar, 200, u.DBValue(budget("BudgetName")))
            ' @Active is always sent as 1, so every new budget starts active whatever the item
            ' holds.
            d.AddParameter("@Active", SqlDbType.TinyInt, 0, 1)
            d.AddParameter("@Year", SqlDbType.Int, , currentYear)
            ' @oIdentity returns the new header's key. It is read only on the success branch
            ' below.
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptLaborBudgetInsert")
            ' A header is created only when there are no errors and the return value is not
            ' negative. A return of -1 adds a message. Other negative values, or errors from the
            ' call itself, leave budgetKey at 0 with no message added here.
            If d.ErrorCount() = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This budget could not be added")
                    End If
                Else
                    budgetKey = d.GetParameterValue("@oIdentity")

                    d.RemoveParameters()
                    d.AddParameter("@LaborBudgetKey", SqlDbType.Int, , budgetKey)
                    ' This sends the monthly share of available hours, rounded the same way: 2000
                    ' / 12 = 166.67 becomes 167, and 2010 / 12 = 167.5 becomes 168.
                    d.AddParameter("@AvailableHours", SqlDbType.Int, , CLng(availableHours / 12))
                    d.AddParameter("@TargetHours", SqlDbType.Int, , targetHours)
                    ' Unlike @AvailableHours, this passes the yearly total unchanged.
                    d.AddParameter("@TotalDesiredAvailableHours", SqlDbType.Int, , u.OverrideBlank(budget("AvailableHours"), 0))
                    d.AddParameter("@TargetPercent", SqlDbType.Decimal, , u.OverrideBlank(budget("TargetPercent"), 0, "", 2), 24, 4)
                    d.AddParameter("@AvailableHrsByMonth", SqlDbType.Int, , availableHrsByMonth)
                    d.AddParameter("@HoursPerDay", SqlDbType.Int, , hoursPerDay)
                    ' sptLaborBudgetGenerate's result is not checked, so the header insert is
                    ' still logged and its key returned even if generation produced no detail
                    ' rows.
                    d.ExecNonQuery("sptLaborBudgetGenerate")

                    Dim text As String = "Labor Budget " & u.OverrideBlank(budget("BudgetName"), "") & " was inserted"

                    f.LogEvent(userKey, "Labor Budget", budgetKey, "Inserted", 0, text, u.OverrideBlank(budget("BudgetName"), ""))

                End If

            End If

            ' Written to response directly, not to data, so a caller such as UpdateEDI can read it
            ' back from the returned object.
            response("LaborBudgetKey") = budgetKey

            Return setResponse()

        End Function

        ''' <summary>
        ''' Saves a budget header's name and active flag. It writes no event log; logUpdate is a
        ''' separate handler that does.
        ''' </summary>
        Public Function updateBudget(ByVal request As ASObject) As ASObject
            Dim budget As ASObject

            If initRequest(request) = False Then Return response
            If hasRight("laborbud_edit") = False Then Return setResponseAccessDenied()

            budget = parms("item")


            d.RemoveParameters()
            d.AddParameter("@LaborBudgetKey", SqlDbType.Int, , u.OverrideBlank(budget("LaborBudgetKey"), 0))
            d.AddParameter("@CompanyKey", SqlDbType.Int, , companyKey)
            d.AddParameter("@BudgetName", SqlDbType.VarChar, 200, u.DBValue(budget("BudgetName")))
            ' Active takes the fallback 1 when the item does not supply it, so leaving it out
            ' keeps or makes the budget active.
            d.AddParameter("@Active", SqlDbType.TinyInt, , u.OverrideBlank(budget("Active"), 1))
            d.ExecNonQuery("sptLaborBudgetUpdate")
            If d.ErrorCount() = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This budget could not be updated")
                    End If
                End If
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Copies an existing budget under a new name and year, and returns the copy's key as key
        ''' in response.
        ''' </summary>
        Public Function copyBudget(ByVal request As ASObject) As ASObject
            Dim budgetKey As Long
            Dim newbudgetName As String
            Dim currentYear As Long

            If initRequest(request) = False Then Return response

            budgetKey = u.OverrideBlank(parms("LaborBudgetKey"), 0)
            newbudgetName = u.OverrideBlank(parms("NewBudgetName"), "")
            currentYear = u.OverrideBlank(parms("Year"), 0)

            d.RemoveParameters()
            d.AddParameter("@LaborBudgetKey", budgetKey)
            d.AddParameter("@NewBudgetName", newbudgetName)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Year", SqlDbType.Int, , currentYear)
            d.ExecNonQuery("sptLaborBudgetCopy")

            ' The procedure's return value is the new budget's key when it is zero or more. A
            ' negative value, or an error during the call, makes key 0, so the caller can test for
            ' 0 to detect failure.
            If d.ErrorCount() = 0 Then
                If d.ReturnValue < 0 Then
                    appendError("This budget could not be copied", "row")
                    budgetKey = 0
                Else
                    budgetKey = d.ReturnValue
                End If
            Else
                budgetKey = 0
            End If

            response("key") = budgetKey

            Return setResponse()

        End Function

        ''' <summary>
        ''' Only writes an Updated event for a budget, using the name from the supplied budget
        ''' object; it saves no data.
        ''' </summary>
        Public Function logUpdate(ByVal request As ASObject) As ASObject
            Dim budgetKey As Long
            Dim budget As ASObject
            Dim text As String

            If initRequest(request) = False Then Return response

            budgetKey = u.OverrideBlank(parms("LaborBudgetKey"), 0)
            budget = parms("budget")

            text = "Labor Budget " & u.OverrideBlank(budget("BudgetName"), "") & " was updated"

            f.LogEvent(userKey, "Labor Budget", budgetKey, "Updated", 0, text, u.OverrideBlank(budget("BudgetName"), ""))

            Return setResponse()

        End Function

        ''' <summary>
        ''' Adds one user's detail line to a budget with twelve months each of available hours,
        ''' target hours and target dollars. Months the item leaves out are sent as 0.
        ''' </summary>
        Public Function insertData(ByVal request As ASObject) As ASObject
            Dim item As ASObject

            If initRequest(request) = False Then Return response
            If hasRight("laborbud_edit") = False Then Return setResponseAccessDenied()

            item = parms("item")


            d.RemoveParameters()
            d.AddParameter("@LaborBudgetKey", SqlDbType.Int, , u.OverrideBlank(item("LaborBudgetKey"), 0))
            d.AddParameter("@UserKey", SqlDbType.Int, , u.OverrideBlank(item("UserKey"), 0))
            d.AddParameter("@Locked", SqlDbType.TinyInt, , u.OverrideBlank(item("Locked"), 0))
            d.AddParameter("@UserReviewed", SqlDbType.TinyInt, , u.OverrideBlank(item("UserReviewed"), 0))
            ' EditComments is sized at 4000 characters here, in updateData, and nowhere else in
            ' this class.
            d.AddParameter("@EditComments", SqlDbType.VarChar, 4000, u.DBValue(item("EditComments")))

            d.AddParameter("@AvailableHours1", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours1"), 0))
            d.AddParameter("@TargetHours1", SqlDbType.Int, , u.OverrideBlank(item("TargetHours1"), 0))
            ' Dollar values go out as Money. The extra OverrideBlank arguments (an empty string
            ' and 2) differ from those used for the hour fields.
            d.AddParameter("@TargetDollars1", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars1"), 0, "", 2))
            d.AddParameter("@AvailableHours2", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours2"), 0))
            d.AddParameter("@TargetHours2", SqlDbType.Int, , u.OverrideBlank(item("TargetHours2"), 0))
            d.AddParameter("@TargetDollars2", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars2"), 0, "", 2))
            d.AddParameter("@AvailableHours3", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours3"), 0))
            d.AddParameter("@TargetHours3", SqlDbType.Int, , u.OverrideBlank(item("TargetHours3"), 0))
            d.AddParameter("@TargetDollars3", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars3"), 0, "", 2))
            d.AddParameter("@AvailableHours4", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours4"), 0))
            d.AddParameter("@TargetHours4", SqlDbType.Int, , u.OverrideBlank(item("TargetHours4"), 0))
            d.AddParameter("@TargetDollars4", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars4"), 0, "", 2))
            d.AddParameter("@AvailableHours5", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours5"), 0))
            d.AddParameter("@TargetHours5", SqlDbType.Int, , u.OverrideBlank(item("TargetHours5"), 0))
            d.AddParameter("@TargetDollars5", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars5"), 0, "", 2))
            d.AddParameter("@AvailableHours6", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours6"), 0))
            d.AddParameter("@TargetHours6", SqlDbType.Int, , u.OverrideBlank(item("TargetHours6"), 0))
            d.AddParameter("@TargetDollars6", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars6"), 0, "", 2))
            d.AddParameter("@AvailableHours7", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours7"), 0))
            d.AddParameter("@TargetHours7", SqlDbType.Int, , u.OverrideBlank(item("TargetHours7"), 0))
            d.AddParameter("@TargetDollars7", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars7"), 0, "", 2))
            d.AddParameter("@AvailableHours8", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours8"), 0))
            d.AddParameter("@TargetHours8", SqlDbType.Int, , u.OverrideBlank(item("TargetHours8"), 0))
            d.AddParameter("@TargetDollars8", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars8"), 0, "", 2))
            d.AddParameter("@AvailableHours9", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours9"), 0))
            d.AddParameter("@TargetHours9", SqlDbType.Int, , u.OverrideBlank(item("TargetHours9"), 0))
            d.AddParameter("@TargetDollars9", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars9"), 0, "", 2))
            d.AddParameter("@AvailableHours10", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours10"), 0))
            d.AddParameter("@TargetHours10", SqlDbType.Int, , u.OverrideBlank(item("TargetHours10"), 0))
            d.AddParameter("@TargetDollars10", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars10"), 0, "", 2))
            d.AddParameter("@AvailableHours11", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours11"), 0))
            d.AddParameter("@TargetHours11", SqlDbType.Int, , u.OverrideBlank(item("TargetHours11"), 0))
            d.AddParameter("@TargetDollars11", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars11"), 0, "", 2))
            d.AddParameter("@AvailableHours12", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours12"), 0))
            d.AddParameter("@TargetHours12", SqlDbType.Int, , u.OverrideBlank(item("TargetHours12"), 0))
            d.AddParameter("@TargetDollars12", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars12"), 0, "", 2))

            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptLaborBudgetDetailInsert")
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    appendError("This value could not be updated", "row")
                End If
            End If

            Return setResponse()

        End Function


        ''' <summary>
        ''' Overwrites an existing detail line, found by LaborBudgetDetailKey, with the item's
        ''' flags, comments and all thirty-six monthly values. UpdateEDI calls this once per
        ''' imported line after putting that line into request's parameters as item.
        ''' </summary>
        Public Function updateData(ByVal request As ASObject) As ASObject
            Dim lastData As Long
            Dim item As ASObject

            If initRequest(request) = False Then Return response

            If hasRight("laborbud_edit") = False Then Return setResponseAccessDenied()
            item = parms("item")
            ' LastData comes from parms, not the item, and is returned unchanged in data.
            lastData = u.OverrideBlank(parms("LastData"), 0)


            d.RemoveParameters()
            d.AddParameter("@LaborBudgetDetailKey", SqlDbType.Int, , u.OverrideBlank(item("LaborBudgetDetailKey"), 0))
            d.AddParameter("@LaborBudgetKey", SqlDbType.Int, , u.OverrideBlank(item("LaborBudgetKey"), 0))
            d.AddParameter("@UserKey", SqlDbType.Int, , u.OverrideBlank(item("UserKey"), 0))
            d.AddParameter("@Locked", SqlDbType.TinyInt, , u.OverrideBlank(item("Locked"), 0))
            d.AddParameter("@UserReviewed", SqlDbType.TinyInt, , u.OverrideBlank(item("UserReviewed"), 0))
            d.AddParameter("@EditComments", SqlDbType.VarChar, 4000, u.DBValue(item("EditComments")))

            d.AddParameter("@AvailableHours1", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours1"), 0))
            d.AddParameter("@TargetHours1", SqlDbType.Int, , u.OverrideBlank(item("TargetHours1"), 0))
            d.AddParameter("@TargetDollars1", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars1"), 0, "", 2))
            d.AddParameter("@AvailableHours2", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours2"), 0))
            d.AddParameter("@TargetHours2", SqlDbType.Int, , u.OverrideBlank(item("TargetHours2"), 0))
            d.AddParameter("@TargetDollars2", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars2"), 0, "", 2))
            d.AddParameter("@AvailableHours3", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours3"), 0))
            d.AddParameter("@TargetHours3", SqlDbType.Int, , u.OverrideBlank(item("TargetHours3"), 0))
            d.AddParameter("@TargetDollars3", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars3"), 0, "", 2))
            d.AddParameter("@AvailableHours4", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours4"), 0))
            d.AddParameter("@TargetHours4", SqlDbType.Int, , u.OverrideBlank(item("TargetHours4"), 0))
            d.AddParameter("@TargetDollars4", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars4"), 0, "", 2))
            d.AddParameter("@AvailableHours5", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours5"), 0))
            d.AddParameter("@TargetHours5", SqlDbType.Int, , u.OverrideBlank(item("TargetHours5"), 0))
            d.AddParameter("@TargetDollars5", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars5"), 0, "", 2))
            d.AddParameter("@AvailableHours6", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours6"), 0))
            d.AddParameter("@TargetHours6", SqlDbType.Int, , u.OverrideBlank(item("TargetHours6"), 0))
            d.AddParameter("@TargetDollars6", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars6"), 0, "", 2))
            d.AddParameter("@AvailableHours7", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours7"), 0))
            d.AddParameter("@TargetHours7", SqlDbType.Int, , u.OverrideBlank(item("TargetHours7"), 0))
            d.AddParameter("@TargetDollars7", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars7"), 0, "", 2))
            d.AddParameter("@AvailableHours8", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours8"), 0))
            d.AddParameter("@TargetHours8", SqlDbType.Int, , u.OverrideBlank(item("TargetHours8"), 0))
            d.AddParameter("@TargetDollars8", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars8"), 0, "", 2))
            d.AddParameter("@AvailableHours9", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours9"), 0))
            d.AddParameter("@TargetHours9", SqlDbType.Int, , u.OverrideBlank(item("TargetHours9"), 0))
            d.AddParameter("@TargetDollars9", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars9"), 0, "", 2))
            d.AddParameter("@AvailableHours10", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours10"), 0))
            d.AddParameter("@TargetHours10", SqlDbType.Int, , u.OverrideBlank(item("TargetHours10"), 0))
            d.AddParameter("@TargetDollars10", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars10"), 0, "", 2))
            d.AddParameter("@AvailableHours11", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours11"), 0))
            d.AddParameter("@TargetHours11", SqlDbType.Int, , u.OverrideBlank(item("TargetHours11"), 0))
            d.AddParameter("@TargetDollars11", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars11"), 0, "", 2))
            d.AddParameter("@AvailableHours12", SqlDbType.Int, , u.OverrideBlank(item("AvailableHours12"), 0))
            d.AddParameter("@TargetHours12", SqlDbType.Int, , u.OverrideBlank(item("TargetHours12"), 0))
            d.AddParameter("@TargetDollars12", SqlDbType.Money, 16, u.OverrideBlank(item("TargetDollars12"), 0, "", 2))

            ' Only a return value of -1 adds a row error. Other negative values pass silently, and
            ' the response is built either way.
            d.ExecNonQuery("sptLaborBudgetDetailUpdate")
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    appendError("This value could not be updated", "row")
                End If
            End If

            data.Add("LastData", lastData)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Deletes one detail line by key. Like updateData, it sends the request's LastData back
        ''' unchanged.
        ''' </summary>
        Public Function deleteData(ByVal request As ASObject) As ASObject
            Dim laborBudgetDetailKey As Long
            Dim lastData As Long

            If initRequest(request) = False Then Return response

            If hasRight("laborbud_edit") = False Then Return setResponseAccessDenied()
            laborBudgetDetailKey = u.OverrideBlank(parms("LaborBudgetDetailKey"), 0)
            lastData = u.OverrideBlank(parms("LastData"), 0)

            d.RemoveParameters()
            d.AddParameter("@LaborBudgetDetailKey", SqlDbType.Int, , laborBudgetDetailKey)
            d.ExecNonQuery("sptLaborBudgetDetailDelete")

            If d.ErrorCount() = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be deleted")
                    End If
                End If
            End If

            data.Add("LastData", lastData)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Deletes a budget by key and logs a Deleted event only on success. The event text takes
        ''' its name from the separate budget object in parms, not from the database.
        ''' </summary>
        Public Function deleteBudget(ByVal request As ASObject) As ASObject
            Dim budgetKey As Long
            Dim budget As ASObject
            Dim text As String

            If initRequest(request) = False Then Return response

            If hasRight("laborbud_edit") = False Then Return setResponseAccessDenied()
            budgetKey = u.OverrideBlank(parms("LaborBudgetKey"), 0)
            budget = parms("budget")

            d.RemoveParameters()
            d.AddParameter("@LaborBudgetKey", SqlDbType.Int, , budgetKey)
            d.ExecNonQuery("sptLaborBudgetDelete")
            If d.ErrorCount() = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be deleted")
                    End If
                Else
                    text = "Labor Budget " & u.OverrideBlank(budget("BudgetName"), "") & " was deleted"

                    f.LogEvent(userKey, "Labor Budget", budgetKey, "Deleted", 0, text, u.OverrideBlank(budget("BudgetName"), ""))

                End If
            End If

            Return setResponse()

        End Function

        Public Function getNewUserList(ByVal request As ASObject) As ASObject
            Dim budgetKey As Long
            Dim newusers As DataTable

            If initRequest(request) = False Then Return response

            budgetKey = u.OverrideBlank(parms("LaborBudgetKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, , companyKey)
            d.AddParameter("@LaborBudgetKey", SqlDbType.Int, , budgetKey)
            d.AddParameter("@Active", 0)
            newusers = d.ExecuteDataTable("sptLaborBudgetGetNewUserList")

            data.Add("newusers", newusers)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Imports a whole budget in one request. insertBudget creates the header and its generated
        ''' detail rows, then each inserted line is matched by UserKey to a generated row and saved
        ''' through updateData. Lines with no matching row are skipped and reported once at the end.
        ''' </summary>
        Public Function UpdateEDI(ByVal request As ASObject) As ASObject
            Dim result As ASObject
            Dim budgetKey As Long
            Dim dr As DataRow
            Dim skipped As Boolean

            If initRequest(request) = False Then Return response

            ' insertBudget receives the same request and runs its own initRequest and rights
            ' check. If it fails, budgetKey is 0, the lookups below find no rows, and every line
            ' is skipped.
            result = insertBudget(request)
            budgetKey = u.OverrideBlank(result("LaborBudgetKey"), 0)

            ' The lines are read straight from request, not from parms, because each pass below
            ' writes a new item into the same request.
            For Each item As ASObject In request("parameters")("lines")("insertedItems")
                d.RemoveParameters()
                d.AddParameter("@LaborBudgetKey", budgetKey)
                d.AddParameter("@UserKey", item("UserKey"))
                ' The lookup is by budget and user, so only users for whom detail rows exist after
                ' generation can be imported.
                dr = d.ExecuteDataRow("sptLaborBudgetDetailGet")
                If IsNothing(dr) Then
                    skipped = True
                    Continue For
                End If
                item("LaborBudgetKey") = budgetKey
                item("LaborBudgetDetailKey") = dr("LaborBudgetDetailKey")
                ' updateData reads parms("item"), so this assignment must happen before the call.
                ' Each pass replaces the item the previous pass set.
                request("parameters")("item") = item

                ' updateData's return value is not kept. A failed line adds its own row error but
                ' does not set skipped.
                updateData(request)

            Next

            If skipped Then appendError("Some budget lines could not be imported", "row")
            response("LaborBudgetKey") = budgetKey

            ' Returns response itself rather than calling setResponse again; LaborBudgetKey is set
            ' just before so it reaches the client.
            Return response

        End Function

        ''' <summary>
        ''' Normalises and checks one imported row before validateData. At field scope it checks
        ''' budget fields. Otherwise it resolves the line's user, rejects inactive users and checks
        ''' that all thirty-six monthly values are numeric. The result is true only when no row
        ''' errors have been recorded.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport

            Dim prepared As Boolean = False
            With validation

                Dim restrictToGLCompany As Boolean = u.convertBoolean(.rights.Pref("RestrictToGLCompany"))
                ' Field scope covers the budget header fields (BudgetName, Active). The other
                ' branch handles per-user detail lines.
                If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.field Then
                    .validLength("BudgetName", 100)
                    .validBoolean("Active", True)
                Else
                    Dim fns As New GALTEVIO.Framework.Functions
                    ' validUser's result is stored as the entity key for UserKey. The raw field
                    ' value is then read again below for the active check.
                    .setEntityKey("UserKey", fns.validUser(.companyKey, .getFieldValue("UserKey")))

                    ' The active check runs only for a positive UserKey, and only when GetUserRow
                    ' finds a row, so unknown users pass here and are left to later checks.
                    If u.OverrideBlank(.getFieldValue("UserKey"), 0) > 0 Then
                        Dim user As DataRow = fns.GetUserRow(.getFieldValue("UserKey"))
                        If Not IsNothing(user) Then
                            If user("Active") = 0 Then .addRowError("The user must be active")
                        End If
                    End If

                    ' Every monthly AvailableHours, TargetHours and TargetDollars field, 1 through
                    ' 12, must be numeric, matching the parameters insertData and updateData send.
                    .validNumber("AvailableHours1")
                    .validNumber("AvailableHours2")
                    .validNumber("AvailableHours3")
                    .validNumber("AvailableHours4")
                    .validNumber("AvailableHours5")
                    .validNumber("AvailableHours6")
                    .validNumber("AvailableHours7")
                    .validNumber("AvailableHours8")
                    .validNumber("AvailableHours9")
                    .validNumber("AvailableHours10")
                    .validNumber("AvailableHours11")
                    .validNumber("AvailableHours12")
                    .validNumber("TargetHours1")
                    .validNumber("TargetHours2")
                    .validNumber("TargetHours3")
                    .validNumber("TargetHours4")
                    .validNumber("TargetHours5")
                    .validNumber("TargetHours6")
                    .validNumber("TargetHours7")
                    .validNumber("TargetHours8")
                    .validNumber("TargetHours9")
                    .validNumber("TargetHours10")
                    .validNumber("TargetHours11")
                    .validNumber("TargetHours12")
                    .validNumber("TargetDollars1")
                    .validNumber("TargetDollars2")
                    .validNumber("TargetDollars3")
                    .validNumber("TargetDollars4")
                    .validNumber("TargetDollars5")
                    .validNumber("TargetDollars6")
                    .validNumber("TargetDollars7")
                    .validNumber("TargetDollars8")
                    .validNumber("TargetDollars9")
                    .validNumber("TargetDollars10")
                    .validNumber("TargetDollars11")
                    .validNumber("TargetDollars12")

                End If

                ' Errors from any earlier check, at either scope, make prepared false.
                prepared = Not .rowErrorsExist

            End With

            Return prepared

        End Function

        ''' <summary>
        ''' Runs after prepImport and only checks required fields: BudgetName at field scope and
        ''' UserKey for detail lines. It returns false when any row error, including one from
        ''' prepImport, exists.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            With validation
                If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.field Then
                    .required("BudgetName")
                Else
                    .required("UserKey")
                End If

                Return Not .rowErrorsExist
            End With

        End Function

#End Region


    End Class
End Namespace
