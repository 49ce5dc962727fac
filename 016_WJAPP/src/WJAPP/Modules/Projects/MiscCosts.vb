' Handles project miscellaneous cost transactions. It loads a project's costs along with a project
' header and exchange rate, saves costs through sptMiscCostUpdate, deletes them through
' sptMiscCostDelete, and checks imported rows. Every request entry point calls initRequest first
' and returns through setResponse or the response object. Batch saves (updateData) and EDI saves
' (updateEDI) share updateLine and deleteLine. updateDataForAddScreen repeats the same save with
' typed parameters. A successful save of a cost flagged Billed is followed by a direct update of
' tMiscCost that stamps billing details. For imports, prepImport resolves keys and checks formats
' before validateData applies the required-field rules.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Projects
Public Class MiscCosts
    Inherits TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Chooses which list procedure getData runs. It stays False when the parameterless constructor
    ''' is used.
    ''' </summary>
    Dim _forAPI As Boolean = False

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The parameter is untyped but is stored in a Boolean field. Passing True makes getData use
    ''' spApiMiscCostGetList instead of sptMiscCostGetList.
    ''' </summary>
    Public Sub New(forAPI)
        _forAPI = forAPI
    End Sub

    ''' <summary>
    ''' Rejects the request unless the user can access the given project. It then returns setup data
    ''' (on first load only), a project header with currency and exchange rate, and the project's
    ''' misc cost list.
    ''' </summary>
    Public Overrides Function getData(ByVal request As ASObject) As ASObject
        if not initRequest(request) then return response
        if not checkAccess("tProject", u.OverrideBlank(parms("ProjectKey"), 0, "")) then return setResponseAccessDenied()
        Dim projKey As Long = u.OverrideBlank(parms("ProjectKey"), 0, "")
        ' ExpenseDate defaults to today and is used only as the date for the exchange-rate lookup.
        Dim transDate As Date = u.OverrideBlank(parms("ExpenseDate"), Today(), "")
        Dim currency As String = ""
        Dim glComp As Long = 0
        ' These defaults reach the client unchanged when the project has no currency ID, so such a
        ' project reports ExchangeRate 1 and RateHistory 1.
        Dim exchangeRate As Double = 1
        Dim rateHistory As Integer = 1

        ' Setup is skipped once the client reports it has loaded. getAddData makes the same
        ' packageSetup call, so both screens receive the same rights and preference list.
        If not loaded("loaded") Then
            packageSetup(data, "", "prjMiscExpense,gl_currencyrates,adminUserSettings", "UseTasks,RequireTasks,RequireItems,UseDepartment,RequireDepartment,UseClass,RequireClasses,MultiCurrency,CurrencyID", "misccosts", "")
            data("userKey") = me.userKey
        End If

        Dim dr As DataRow = f.GetProjectRow(projKey)
        currency = u.OverrideNull(dr("CurrencyID"), "")
        glComp = u.OverrideNull(dr("GLCompanyKey"), 0)
        ' The rate is looked up only for a project with a currency. The lookup uses the project's
        ' GL company and the expense date.
        if currency.Length > 0 Then
            Dim oRates As New Framework.CommonObjects.CurrencyRates With {.userKey = userKey}
            exchangeRate = oRates.getRate(companyKey, glComp, currency, transDate, rateHistory)
        End If
        ' GLCompanyKey and CurrencyID come from the values normalized above, not straight from the
        ' row. The other fields are copied from the row as they are.
        Dim projObj As New ASObject
        projObj("ProjectKey") = dr("ProjectKey")
        projObj("ProjectNumber") = dr("ProjectNumber")
        projObj("ProjectName") = dr("ProjectName")
        projObj("ClientName") = dr("ClientName")
        projObj("CustomerID") = dr("CustomerID")
        projObj("ClientKey") = dr("ClientKey")
        projObj("GLCompanyKey") = glComp
        projObj("GLCompanyID") = dr("GLCompanyID")
        projObj("GLCompanyName") = dr("GLCompanyName")
        projObj("ClassKey") = dr("ClassKey")
        projObj("ClassID") = dr("ClassID")
        projObj("ClassName") = dr("ClassName")
        projObj("ExpenseActive") = dr("ExpenseActive")
        projObj("Closed") = dr("Closed")
        projObj("CurrencyID") = currency
        projObj("ExchangeRate") = exchangeRate
        projObj("RateHistory") = rateHistory
        data("Project") = projObj

        ' Parameters are cleared before the list call so that nothing left over from earlier calls
        ' is sent along with ProjectKey.
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", parms("ProjectKey"))
        if not _forAPI Then
            addTable(d.ExecuteDataTable("sptMiscCostGetList"),"miscCosts")
        Else
            addTable(d.ExecuteDataTable("spApiMiscCostGetList"),"miscCosts")
        End If
        return setResponse()
    End Function

    ''' <summary>
    ''' Counts recurring-transaction schedules in tRecurTran that point at this misc cost through
    ''' Entity 'MISCCOST'. A COUNT(*) without GROUP BY yields one row, so SchedCount is returned
    ''' even when it is 0.
    ''' </summary>
    Public Function getSched(ByVal request As ASObject) As ASObject
        if not initRequest(request) then return response

        Dim schedCount As Long = 0
        Dim miscCostKey As Long = u.OverrideBlank(parms("MiscCostKey"), 0, "")

        Dim sSQL As String
        sSQL = "select count(*) as SchedCount " & VBCRLF
        sSQL &= " from tRecurTran (nolock) " & VBCRLF
        sSQL &= " where EntityKey = " & miscCostKey & VBCRLF
        sSQL &= " and Entity = 'MISCCOST'"

        d.RemoveParameters()
        dt = d.ExecuteDataTable(CommandType.Text, sSQL)
        if dt.Rows.Count > 0 Then
            schedCount = u.OverrideNull(dt.Rows(0)("SchedCount"),0)
            data.Add("SchedCount",schedCount)
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the project's GL company key and currency ID. When no project row matches, both keys
    ''' are still sent, as 0 and an empty string.
    ''' </summary>
    Public Function getProjectData(ByVal request As ASObject) As ASObject
        if not initRequest(request) then return response

        Dim glCompKey As Long = 0
        Dim currencyID As String = ""
        Dim projKey As Long = u.OverrideBlank(parms("ProjectKey"), 0, "")
        Dim sSQL As String
        sSQL = "select GLCompanyKey, CurrencyID " & VBCRLF
        sSQL &= " from tProject (nolock) " & VBCRLF
        sSQL &= " where ProjectKey = " & projKey & VBCRLF

        d.RemoveParameters()
        dt = d.ExecuteDataTable(CommandType.Text, sSQL)
        if dt.Rows.Count > 0 Then
            glCompKey = u.OverrideNull(dt.rows(0)("GLCompanyKey"),0)
            currencyID = u.OverrideNull(dt.rows(0)("CurrencyID"),"")
        End If
        data.Add("GLCompanyKey", glCompKey)
        data.Add("CurrencyID", currencyID)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves one cost from the add screen, read from parms("miscCost"), passing each parameter with
    ''' an explicit SQL type and size. The resulting key is put on response("miscCostKey") rather
    ''' than in data.
    ''' </summary>
    Public Function updateDataForAddScreen(ByVal request As ASObject) As ASObject
        if not initRequest(request) then return response

        Dim oSession As New DBSession
        oSession.Load("user", userKey)

        Dim miscCost As ASObject = parms("miscCost")

        Dim projectKey As Long = u.OverrideBlank(miscCost("ProjectKey"), 0, "")
        Dim miscCostKey As Long = u.OverrideBlank(miscCost("MiscCostKey"), 0, "")

        Dim rate As Double
        try
            ' The exchange rate defaults to 1 when blank.
            rate = u.OverrideBlank(miscCost("ExchangeRate"), 1,"", 7)
            d.RemoveParameters()
            d.AddParameter("@MiscCostKey", SqlDbType.Int, 16, u.DBValue(miscCost("MiscCostKey")))
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(miscCost("ProjectKey")))
            d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(miscCost("TaskKey"),0))
            d.AddParameter("@ExpenseDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(miscCost("ExpenseDate"),true))
            d.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, u.DBValue(miscCost("ShortDescription")))
            d.AddParameter("@LongDescription", SqlDbType.VarChar, 1000, u.DBValue(miscCost("LongDescription")))
            d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(miscCost("ItemKey"),0))
            d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(miscCost("DepartmentKey"),0))
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(miscCost("ClassKey"),0))
            d.AddParameter("@Quantity", u.DBValue(miscCost("Quantity")))
            d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(miscCost("UnitCost")))
            d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(miscCost("UnitDescription")))
            d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(miscCost("TotalCost")))
            d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(miscCost("UnitRate")))
            d.AddParameter("@Markup", u.DBValue(miscCost("Markup")))
            d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miscCost("Billable")))
            d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(miscCost("BillableCost")))
            d.AddParameter("@EnteredByKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, rate, 24, 7)
            d.ExecNonQuery("sptMiscCostUpdate")
            ' The key is overwritten before the sign check, so a failed save returns the negative
            ' code as the key. For example, a return of -3 sends miscCostKey = -3 along with the
            ' "invoiced" error.
            miscCostKey = d.ReturnValue
            ' Codes -1 to -4 map to readable messages. Any other negative code adds no error,
            ' although the key is still negative.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    case -1
                        appendError("This project Is closed And can Not have transactions edited","row","","")
                    case -2
                        appendError("The project Is in a status that does Not allow New cost transactions","row","","")
                    case -3
                        appendError("The transaction has been invoiced","row","","")
                    case -4
                        appendError("The transaction has been posted to WIP","row","","")
                End Select
            ElseIf u.OverrideBlank(miscCost("Billed"),0,"") = 1 Then
                ' Mark this bill cost as billed
                Dim sql As String = "UPDATE tMiscCost SET DateBilled = '" & u.DBDateValue(u.OverrideBlank(miscCost("DateBilled"), Today, "")).ToString & "', AmountBilled = " & u.OverrideBlank(miscCost("AmountBilled"), 0.00, "", 2) &", InvoiceLineKey = 0 WHERE MiscCostKey = " & d.ReturnValue.ToString
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, sql)
            End If
        Catch ex as System.Exception
            ' An exception becomes a row error. The response still carries whatever key was last
            ' assigned.
            appendError(ex.Message,"row","","")
        End Try
        response("miscCostKey") = miscCostKey
        return setResponse()
    End Function

    ''' <summary>
    ''' Requires the prjMiscExpense right. It returns an empty miscCosts object for the new entry,
    ''' plus the recently entered costs whose keys the client passed.
    ''' </summary>
    Public Function getAddData(ByVal request As ASObject) As ASObject
        if not initRequest(request) then return response
        if not hasRight("prjMiscExpense") then return setResponseAccessDenied()

        Dim currency As String = ""
        Dim noRecentCurrency As String = ""
        Dim glComp As String = ""
        Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"))
        ' Defaults to "0", which matches no cost, so the recent list comes back empty.
        Dim recentMiscCostKeys As String = u.OverrideBlank(parms("recentMiscCostKeys"),"0")

        Dim miscCostObj As new ASObject

        if not loaded("loaded") Then
            packageSetup(data, "", "prjMiscExpense,gl_currencyrates,adminUserSettings", "UseTasks,RequireTasks,RequireItems,UseDepartment,RequireDepartment,UseClass,RequireClasses,MultiCurrency,CurrencyID", "misccosts", "")
            data("userKey") = me.userKey
        End If

        data.add("miscCosts", miscCostObj)
        data("recentMiscCosts") = getRecentMiscCostList(recentMiscCostKeys, projectKey)

        return setResponse()
    End Function

    ''' <summary>
    ''' Builds an IN list from a comma-separated key string and returns matching costs of the
    ''' current company, newest key first. For example, "12, abc, 7" becomes IN (12,7). An empty or
    ''' all-invalid string becomes IN (0), because an empty IN () would be a SQL syntax error.
    ''' </summary>
    Public Function getRecentMiscCostList(ByVal miscCostKeys As String, projectKey As Long) As DataTable
        Dim sSQL As String
        Dim miscCostKeyList As New List(Of String)()
        Dim dtData As DataTable

        Dim keyArray As String() = u.OverrideBlank(miscCostKeys, "").Split(New Char() {","c})
        For Each key As String In keyArray
            Dim miscCostKey As Long
            ' Only entries that parse as Long after trimming are kept, and they are written back
            ' in numeric form, so " 007" becomes 7.
            If Long.TryParse(key.Trim(), miscCostKey) Then
                miscCostKeyList.Add(miscCostKey.ToString())
            End If
        Next

        ' If no valid misccosts keys are found, default to '0'
        If miscCostKeyList.Count = 0 Then
            miscCostKeyList.Add("0")
        End If

        sSQL = "select m.MiscCostKey, m.ProjectKey, m.BillableCost, t.ProjectNumber + ' - ' + t.ProjectName AS ProjectFullName, m.ShortDescription " & vbCRLF
        sSQL &= " from tMiscCost m (nolock) " & vbCRLF
        sSQL &= " inner join tProject t (nolock) on m.ProjectKey = t.ProjectKey " & vbCRLF
        sSQL &= " where t.CompanyKey = @CompanyKey " & vbCRLF
        sSQL &= " and m.MiscCostKey In (" & String.Join(",", miscCostKeyList) + ")"
        sSQL &= " order by m.MiscCostKey desc "

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        dtData = d.ExecuteDataTable(CommandType.Text, sSQL)

        Return dtData
    End Function

    ''' <summary>
    ''' Saves a batch of lines. New and changed lines both go to updateLine, and removed lines go to
    ''' deleteLine. The returned keyMap lets the client match its rows to saved keys. Nothing is
    ''' saved when initRequest has already recorded errors.
    ''' </summary>
    Public Overrides Function updateData(ByVal request As ASObject) As ASObject
        if not initRequest(request) then return response
        try
            if not errorsExist Then
                Dim oDM As New DataManager(parms("lines"))
                response("keyMap") = updateDM(oDM, "lines", "MiscCostKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine, true)
            End If
        Catch ex as System.Exception
            appendError(ex.Message, "row")
        End Try
        return setResponse()
    End Function

    ''' <summary>
    ''' Saves one line with the same procedure as updateDataForAddScreen, but parameters are untyped
    ''' except for the exchange rate. On success it returns the new key. On a negative code it
    ''' returns the line's original key and records the code itself as the error text; for example,
    ''' -4 is recorded as "-4" against that key with entity "misccost".
    ''' </summary>
    Private Function updateLine(ByVal item As ASObject) As Long
        Dim miscCostKey As Long = u.OverrideBlank(item("MiscCostKey"), 0, "")
        Dim rate As Double
        try
            rate = u.OverrideBlank(item("ExchangeRate"), 1,"", 7)
            d.RemoveParameters()
            d.AddParameter("@MiscCostKey", u.DBValue(item("MiscCostKey")))
            d.AddParameter("@ProjectKey", u.DBValue(item("ProjectKey")))
            d.AddParameter("@TaskKey", u.DBValue(item("TaskKey"),0))
            d.AddParameter("@ExpenseDate",u.DBDateValue(item("ExpenseDate"),true))
            d.AddParameter("@ShortDescription", u.DBValue(item("ShortDescription")))
            d.AddParameter("@LongDescription", u.DBValue(item("LongDescription")))
            d.AddParameter("@ItemKey", u.DBValue(item("ItemKey"),0))
            d.AddParameter("@DepartmentKey", u.DBValue(item("DepartmentKey"),0))
            d.AddParameter("@ClassKey", u.DBValue(item("ClassKey"),0))
            d.AddParameterDec("@Quantity", u.DBValue(item("Quantity")))
            d.AddParameter("@UnitCost", u.DBValue(item("UnitCost")))
            d.AddParameter("@UnitDescription", u.DBValue(item("UnitDescription")))
            d.AddParameter("@TotalCost", u.DBValue(item("TotalCost")))
            d.AddParameter("@UnitRate", u.DBValue(item("UnitRate")))
            d.AddParameterDec("@Markup", u.DBValue(item("Markup")))
            ' Billable is passed as received, without the DBValue conversion applied to the other
            ' fields.
            d.AddParameter("@Billable", item("Billable"))
            d.AddParameter("@BillableCost", u.DBValue(item("BillableCost")))
            d.AddParameter("@EnteredByKey", userKey)
            d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, rate, 24, 7)
            d.ExecNonQuery("sptMiscCostUpdate")
            if d.ReturnValue < 0 Then
                appendError(d.ReturnValue.ToString(), "row", miscCostKey, "misccost")
            Else
                miscCostKey = d.ReturnValue
                ' The billing stamp is applied only after a successful save, using the key just
                ' returned.
                If u.OverrideBlank(item("Billed"),0,"") = 1 Then
                    ' Mark this bill cost as billed
                    Dim sql As String = "UPDATE tMiscCost Set DateBilled = '" & CDate(u.DBDateValue(u.OverrideBlank(item("DateBilled"), Today, ""))).ToString & "', AmountBilled = " & u.OverrideBlank(item("AmountBilled"), 0.00, "", 2) & ", InvoiceLineKey = 0 WHERE MiscCostKey = " & miscCostKey.ToString
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, sql)
                End If
            End If
        Catch ex as System.Exception
            ' An exception is recorded without a key, and the key returned is whichever was last
            ' assigned.
            appendError(ex.Message,"row","","")
        End Try
        return miscCostKey
    End Function

    ''' <summary>
    ''' Only initializes and responds. Deletions are carried out by deleteLine during updateData.
    ''' </summary>
    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
        if not initRequest(request) then return response
        return setResponse()
    End Function

    ''' <summary>
    ''' Lines with no positive key are skipped, because they were never saved. Delete codes -1 to -3
    ''' are shifted by 100 (-2 becomes "-102"), and any other negative code becomes "-110". A
    ''' success is logged using the line's ProjectKey, ItemName and ProjectNumber.
    ''' </summary>
    Private Sub deleteLine(ByVal item As ASObject)
        Dim miscCostKey As Long = u.OverrideBlank(item("MiscCostKey"), 0, "")
        if miscCostKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@MiscCostKey", miscCostKey)
            d.ExecNonQuery("sptMiscCostDelete")
            If d.returnvalue < 0 Then
                Select Case d.returnvalue
                    Case -1, -2, -3
                        appendError(  (d.returnvalue - 100).ToString(), "row", miscCostKey,"misccost")
                    Case Else
                        appendError("-110", "row", miscCostKey,"misccost")
                End Select
            Else
                ' Success!
                f.LogEvent(companyKey, userKey, "Misc Cost", miscCostKey, "Misc Cost Deleted", item("ProjectKey"), "Misc Cost " & item("ItemName") & " was deleted",item("ProjectNumber"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps the single cost in parms("misccost") as a one-item DataManager keyed by MiscCostKey.
    ''' It sends that through updateData under a new request for the same company and user, so EDI
    ''' saves follow the same line rules. MiscCostKey is then read from the first updated item, when
    ''' one exists.
    ''' </summary>
    Public Function updateEDI(ByVal request As ASObject) As ASObject
        if not initRequest(request) then return response

        Dim oDM As New DataManager
        Dim list As New List(Of ASObject)
        list.Add(parms("misccost"))
        oDM.loadFromListOfObject(list, "MiscCostKey")

        Dim req As New RemoteObjectRequest(companyKey, userKey)
        req.clearParams()
        req("parameters")("lines") = oDM.toASObject()

        response = updateData(req)
        if oDM.updatedItems.Length > 0 Then
            data("MiscCostKey") = u.OverrideBlank(oDM.updatedItems(0)("MiscCostKey"), 0, "")
        End If
        return response
    End Function

    ''' <summary>
    ''' Runs before validateData. It resolves IDs into keys and checks formats and lengths. The
    ''' project is resolved first because the task lookup and the item restriction depend on it.
    ''' When the user is restricted by GL company and the project has one, items are resolved only
    ''' within that GL company.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim f As New Functions
        Dim glActive As Boolean = False
        with validation
            glActive = .s.RestrictToGLCompany

            Dim glCompanyKey As Long = 0
            Dim projKey As Long = f.ValidProject(.s.companyKey, .getFieldValue("ProjectKey"), .s.UserKey)
            .validDate("ExpenseDate")
            .setEntityKey("ProjectKey", projKey)
            ' Runs after ProjectKey has been set, so the task is matched against the project field
            ' as it stands at this point.
            .setEntityKey("TaskKey", f.ValidTask(.getFieldValue("ProjectKey", 0), .getFieldValue("TaskKey")))
            If projKey > 0 Then
                Dim dr As DataRow = f.GetProjectRow(projKey)
                glCompanyKey = u.OverrideBlank(dr("GLCompanyKey"), 0, "")
            End If
            If glActive And glCompanyKey > 0 Then
                .setEntityKey("ItemKey", f.ValidItemRestrict(.s.companyKey, .getFieldValue("ItemKey"), , , glCompanyKey, ,"transactions"))
            Else
                .setEntityKey("ItemKey", f.ValidItem(.s.companyKey, .getFieldValue("ItemKey")))
            End If
            .setEntityKey("DepartmentKey", f.ValidDepartment(.s.companyKey, .getFieldValue("DepartmentKey")))
            .setEntityKey("ClassKey", f.ValidClassID(.s.companyKey, .getFieldValue("ClassKey")))
            .validLength("ShortDescription", 200)
            .validNumber("Quantity", 0, false)
            .validNumber("UnitCost", 0, false)
            .validLength("UnitDescription", 30)
            .validNumber("TotalCost", 0, false)
            .validBoolean("Billable", false)
            .validNumber("Markup", 0, false)
            .validNumber("UnitRate", 0, false)
            .validNumber("BillableCost", 0, false)
            .validLength("LongDescription", 1000)
            .validDate("DateBilled")
            .validNumber("AmountBilled", 0, false)
            ' The second argument to validBoolean becomes True when the import includes either
            ' billing column.
            If .columnExists("DateBilled") Or .columnExists("AmountBilled") Then
                .validBoolean("Billed", true)
            Else
                .validBoolean("Billed", false)
            End If

            ' When Billed is true, billing columns missing from the import are filled in.
            ' DateBilled is set to today and AmountBilled to BillableCost (0 when blank). For
            ' example, Billed=1 and BillableCost=250 with no AmountBilled column gives
            ' AmountBilled 250.
            If .validBoolean("Billed", false) Then
                If CBool(.getFieldValue("Billed")) Then
                    If not .columnExists("DateBilled") Then
                        .setFieldValue("DateBilled", Today)
                    End If
                    If not .columnExists("AmountBilled") Then
                        .setFieldValue("AmountBilled", .getFieldValue("BillableCost", 0R))
                    End If
                End If
            End If
            ' Succeeds only when none of the checks above recorded a row error.
            return (Not .rowErrorsExist)
        End With
    End Function

    ''' <summary>
    ''' Requires ExpenseDate, ProjectKey and ShortDescription. Task, item, department and class
    ''' become required only when their preference converts to true; a missing preference counts as
    ''' false.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        with validation
            .required("ExpenseDate")
            .required("ProjectKey")
            If CBool(u.convertBoolean(.rights.Pref("RequireTasks"), false)) Then
                .required("TaskKey")
            End If
            If CBool(u.convertBoolean(.rights.Pref("RequireItems"), false)) Then
                .required("ItemKey")
            End If
            If CBool(u.convertBoolean(.rights.Pref("RequireDepartment"), false)) Then
                .required("DepartmentKey")
            End If
            If CBool(u.convertBoolean(.rights.Pref("RequireClasses"), false)) Then
                .required("ClassKey")
            End If
            .required("ShortDescription")
            return (Not .rowErrorsExist)
        End With
    End Function

    ''' <summary>
    ''' Fetches one cost by key through sptMiscCostGet. It returns the row as an object directly,
    ''' not through setResponse.
    ''' </summary>
    Public Function getMiscCostByKey(ByVal request As ASObject, miscCostKey As Integer) As ASObject
        if not initRequest(request, True, True) then return response

        d.RemoveParameters()

        d.addParameter("@MiscCostKey", miscCostKey)

        Dim oRow As DataRow = d.ExecuteDataRow("sptMiscCostGet")
        Return getASObjectFromDataRow(oRow, false)
    End Function

End Class
End Namespace
