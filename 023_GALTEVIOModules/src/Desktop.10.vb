' Serves desktop dashboard requests from a client that talks through Fluorine's ASObject remoting,
' using the RemoteObjectHandler base members (initRequest, parms, dao, data, response). Every
' method begins with initRequest and returns response unchanged when it fails. Otherwise it reads
' inputs from parms, loads parameters on dao, runs a stored procedure or SQL text, and writes
' results to data or through addTable. The two activity methods share one pattern: filter keys go
' into the session temp table #activity_params on a connection held open. All-entity flags then
' tell the procedure which filters to ignore. globalSearch reshapes a multi-table result into
' labelled sections under a row budget.
#Region " Namespaces "

Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports GALTEVIO.Framework

#End Region

Partial Public Class Desktop
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Public Methods "

    ''' <summary>
    ''' Returns open and completed activity counts for year, quarter, month and week to date, plus
    ''' the start and end date of each span, as computed by sptActivityGetCounts as of today.
    ''' </summary>
    Public Function activityCounts(ByVal request As ASObject) As ASObject

        ' A failed initRequest ends the call here, before any temp table is created or the
        ' connection is left open.
        If Not initRequest(request) Then Return response

        Dim query As String
        Dim activityTable As DataView
        Dim stmt As String
        Dim yearToDateOpen As Long
        Dim yearToDateClosed As Long
        Dim quarterToDateOpen As Long
        Dim quarterToDateClosed As Long
        Dim monthToDateOpen As Long
        Dim monthToDateClosed As Long
        Dim weekToDateOpen As Long
        Dim weekToDateClosed As Long
        Dim yearToDateStartDate As String
        Dim yearToDateEndDate As String
        Dim quarterToDateStartDate As String
        Dim quarterToDateEndDate As String
        Dim monthToDateStartDate As String
        Dim monthToDateEndDate As String
        Dim weekToDateStartDate As String
        Dim weekToDateEndDate As String

        'Local variables for filter items
        Dim ActivityTypeKeys As String
        Dim AssignedUserKeys As String
        Dim CMFolderKeys As String
        Dim activityTypes() As String
        Dim assignedUsers() As String
        Dim cmFolders() As String

        'Flags that indicate no filter items - are all entities
        Dim intAllActivityTypes As Integer = 1
        ' Each flag stays 1 when the client sent no keys for that entity, and drops to 0 once at
        ' least one key is inserted.
        Dim intAllAssignedUsers As Integer = 1
        Dim inAllCMFolders As Integer = 1

        'Retreive filter items (if any) passed in the parameter collection
        ActivityTypeKeys = OverrideBlank(parms("activityTypeKeys"), "")
        ' Keys arrive as pipe-delimited strings such as "12|40|7", one list per entity kind.
        AssignedUserKeys = OverrideBlank(parms("assignedUserKeys"), "")
        CMFolderKeys = OverrideBlank(parms("CMFolderKeys"), "")

        ' The connection must stay open from the temp-table statements through the stored
        ' procedure call, because a #table exists only for the session that created it.
        dao.AutoCloseConnection = False
        dao.RemoveParameters()

        'Put filter items (if any) in #activity_params for use by stored proc 
        stmt = "create table #activity_params (Entity varchar(20) null, EntityKey int null) "
        ' Each filter row carries an entity tag ('tActivityType', 'tUser' or 'tCMFolder') and a
        ' key, so one table holds all three filter lists.
        dao.ExecNonQuery(CommandType.Text, stmt)
        stmt = "truncate table #activity_params"
        dao.ExecNonQuery(CommandType.Text, stmt)

        ' An empty list inserts nothing and leaves its flag at 1.
        If Len(ActivityTypeKeys) > 0 Then

            ' "12|40|7" becomes three rows tagged 'tActivityType'.
            activityTypes = ActivityTypeKeys.Split("|")

            For i As Integer = 0 To activityTypes.Length - 1
                stmt = "insert #activity_params (Entity, EntityKey) "
                ' CLng turns each piece into a number before it is concatenated into SQL; a
                ' non-numeric or empty piece, as in "3||4", throws partway through the inserts.
                stmt &= " values ('tActivityType', " & CLng(activityTypes(i)) & ") "
                dao.ExecNonQuery(CommandType.Text, stmt)
            Next

            intAllActivityTypes = 0

        End If

        If Len(AssignedUserKeys) > 0 Then
            assignedUsers = AssignedUserKeys.Split("|")

            For i As Integer = 0 To assignedUsers.Length - 1
                stmt = "insert #activity_params (Entity, EntityKey) "
                stmt &= " values ('tUser', " & CLng(assignedUsers(i)) & ") "
                dao.ExecNonQuery(CommandType.Text, stmt)
            Next

            intAllAssignedUsers = 0

        End If

        If Len(CMFolderKeys) > 0 Then
            cmFolders = CMFolderKeys.Split("|")

            For i As Integer = 0 To cmFolders.Length - 1
                stmt = "insert #activity_params (Entity, EntityKey) "
                stmt &= " values ('tCMFolder', " & CLng(cmFolders(i)) & ") "
                dao.ExecNonQuery(CommandType.Text, stmt)
            Next

            inAllCMFolders = 0

        End If

        'Get activity counts
        dao.RemoveParameters()
        ' The earlier RemoveParameters cleared nothing the inserts needed, since they used plain
        ' SQL text; this call leaves only the procedure's parameters.
        dao.AddParameter("@CompanyKey", companyKey)
        ' The reference date is today's date as a short date string, formatted in the server's
        ' culture.
        dao.AddParameter("@AsOfDate", Now.ToShortDateString)
        dao.AddParameter("@AllActivityTypes", intAllActivityTypes)
        dao.AddParameter("@AllAssignedUsers", intAllAssignedUsers)
        dao.AddParameter("@AllFolders", inAllCMFolders)
        dao.AddParameter("@UserKey", userKey)

        ' The procedure reads #activity_params together with the three flags, so it must run on
        ' the same open connection.
        activityTable = dao.ExecuteDataView("sptActivityGetCounts")

        ' Restores normal connection handling for later dao calls.
        dao.AutoCloseConnection = True

        ' When nothing was returned, every count stays at its default of 0 and every date string
        ' stays Nothing, and those values are still sent to the client.
        If dao.Populated Then
            ' Only the first row is read; it carries all eight counts and eight dates as columns.
            yearToDateOpen = OverrideNull(activityTable.Item(0).Item("YTDOpen"), 0)
            yearToDateClosed = OverrideNull(activityTable.Item(0).Item("YTDComplete"), 0)
            quarterToDateOpen = OverrideNull(activityTable.Item(0).Item("QTDOpen"), 0)
            quarterToDateClosed = OverrideNull(activityTable.Item(0).Item("QTDComplete"), 0)
            monthToDateOpen = OverrideNull(activityTable.Item(0).Item("MTDOpen"), 0)
            monthToDateClosed = OverrideNull(activityTable.Item(0).Item("MTDComplete"), 0)
            weekToDateOpen = OverrideNull(activityTable.Item(0).Item("WTDOpen"), 0)
            weekToDateClosed = OverrideNull(activityTable.Item(0).Item("WTDComplete"), 0)
            ' Dates are reduced to short-date strings, without a time part, before being sent.
            yearToDateStartDate = FormatDateTime(OverrideNull(activityTable.Item(0).Item("YTDStartDate"), ""), DateFormat.ShortDate)
            yearToDateEndDate = FormatDateTime(OverrideNull(activityTable.Item(0).Item("YTDEndDate"), ""), DateFormat.ShortDate)
            quarterToDateStartDate = FormatDateTime(OverrideNull(activityTable.Item(0).Item("QTDStartDate"), ""), DateFormat.ShortDate)
            quarterToDateEndDate = FormatDateTime(OverrideNull(activityTable.Item(0).Item("QTDEndDate"), ""), DateFormat.ShortDate)
            monthToDateStartDate = FormatDateTime(OverrideNull(activityTable.Item(0).Item("MTDStartDate"), ""), DateFormat.ShortDate)
            monthToDateEndDate = FormatDateTime(OverrideNull(activityTable.Item(0).Item("MTDEndDate"), ""), DateFormat.ShortDate)
            weekToDateStartDate = FormatDateTime(OverrideNull(activityTable.Item(0).Item("WTDStartDate"), ""), DateFormat.ShortDate)
            weekToDateEndDate = FormatDateTime(OverrideNull(activityTable.Item(0).Item("WTDEndDate"), ""), DateFormat.ShortDate)

        End If

        'Pubish YTD, QTD, MTD, and WTD counts back to client
        data("YTDOpen") = yearToDateOpen
        data("YTDComplete") = yearToDateClosed
        data("QTDOpen") = quarterToDateOpen
        data("QTDComplete") = quarterToDateClosed
        data("MTDOpen") = monthToDateOpen
        data("MTDComplete") = monthToDateClosed
        data("WTDOpen") = weekToDateOpen
        data("WTDComplete") = weekToDateClosed

        data("YTDStartDate") = yearToDateStartDate
        data("YTDEndDate") = yearToDateEndDate
        data("QTDStartDate") = quarterToDateStartDate
        data("QTDEndDate") = quarterToDateEndDate
        data("MTDStartDate") = monthToDateStartDate
        data("MTDEndDate") = monthToDateEndDate
        data("WTDStartDate") = weekToDateStartDate
        data("WTDEndDate") = weekToDateEndDate

        ' The counts and dates travel back in data, which the response carries.
        Return response

    End Function

    ''' <summary>
    ''' Lists the activities behind one count cell, using the client's date range, its open or
    ''' completed choice and the same three filter lists as activityCounts.
    ''' </summary>
    Public Function activityCountsDrillDown(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim cmd As String
        Dim dt As DataTable
        Dim openActivities As Short
        Dim startDate As String
        Dim endDate As String
        Dim activityTypeKeys As String
        Dim assignedUserKeys As String
        Dim cmFolderKeys As String
        Dim activityTypes() As String
        Dim assignedUsers() As String
        Dim cmFolders() As String

        'Flags that indicate no filter items - are all entities
        Dim intAllActivityTypes As Integer = 1
        Dim intAllAssignedUsers As Integer = 1
        Dim inAllCMFolders As Integer = 1

        'Retreive filter items (if any) passed in the parameter collection
        openActivities = OverrideNull(parms("openActivities"), 1) 'showing open activities
        ' With no dates sent, both ends default to today, so the range covers a single day.
        startDate = OverrideNull(parms("startDate"), Now.ToShortDateString)
        endDate = OverrideNull(parms("endDate"), Now.ToShortDateString)
        activityTypeKeys = OverrideBlank(parms("activityTypeKeys"), "")
        assignedUserKeys = OverrideBlank(parms("assignedUserKeys"), "")
        cmFolderKeys = OverrideBlank(parms("CMFolderKeys"), "")

        ' Kept open for the same reason as in activityCounts: the procedure must see this
        ' session's #activity_params.
        dao.AutoCloseConnection = False
        dao.RemoveParameters()

        'Put filter items (if any) in #activity_params for use by stored proc 
        cmd = "create table #activity_params (Entity varchar(20) null, EntityKey int null) "
        dao.ExecNonQuery(CommandType.Text, cmd)
        cmd = "truncate table #activity_params"
        dao.ExecNonQuery(CommandType.Text, cmd)

        ' The filter-loading blocks match activityCounts: one tagged row per key, and a flag
        ' cleared to 0 for each list that was sent.
        If Len(activityTypeKeys) > 0 Then

            activityTypes = activityTypeKeys.Split("|")

            For i As Integer = 0 To activityTypes.Length - 1
                cmd = "insert #activity_params (Entity, EntityKey) "
                cmd &= " values ('tActivityType', " & CLng(activityTypes(i)) & ") "
                dao.ExecNonQuery(CommandType.Text, cmd)
            Next

            intAllActivityTypes = 0

        End If

        If Len(assignedUserKeys) > 0 Then
            assignedUsers = assignedUserKeys.Split("|")

            For i As Integer = 0 To assignedUsers.Length - 1
                cmd = "insert #activity_params (Entity, EntityKey) "
                cmd &= " values ('tUser', " & CLng(assignedUsers(i)) & ") "
                dao.ExecNonQuery(CommandType.Text, cmd)
            Next

            intAllAssignedUsers = 0

        End If

        If Len(cmFolderKeys) > 0 Then
            cmFolders = cmFolderKeys.Split("|")

            For i As Integer = 0 To cmFolders.Length - 1
                cmd = "insert #activity_params (Entity, EntityKey) "
                cmd &= " values ('tCMFolder', " & CLng(cmFolders(i)) & ") "
                dao.ExecNonQuery(CommandType.Text, cmd)
            Next

            inAllCMFolders = 0

        End If

        'Get activity counts
        dao.RemoveParameters()
        dao.AddParameter("@CompanyKey", companyKey)
        dao.AddParameter("@StartDate", startDate)
        dao.AddParameter("@EndDate", endDate)
        ' Defaults to 1 when the client omits it; the value is passed through as a Short.
        dao.AddParameter("@OpenActivities", openActivities)
        dao.AddParameter("@AllActivityTypes", intAllActivityTypes)
        dao.AddParameter("@AllAssignedUsers", intAllAssignedUsers)
        dao.AddParameter("@AllFolders", inAllCMFolders)
        dao.AddParameter("@UserKey", userKey)

        ' The same open connection carries the temp table into sptActivityGetCountList.
        dt = dao.ExecuteDataTable("sptActivityGetCountList")

        dao.AutoCloseConnection = True

        ' The whole result table is returned under "tActivity", with no row limit applied here.
        data("tActivity") = dt

        Return response

    End Function

    ''' <summary>
    ''' Runs spGlobalSearch over many record kinds and returns one labelled section per result
    ''' table, trimming sections when the combined row count reaches maxRows.
    ''' </summary>
    Public Function globalSearch(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim settings As ASObject = parms("settings")
        Dim filter As ASObject = parms("filter")
        Dim totalRows As Long = 0
        ' maxRows defaults to 250 and sectionRows to 10, though sectionRows is always recalculated
        ' below.
        Dim maxRows As Long = OverrideBlank(parms("maxRows"), 250, "")
        Dim sectionRows As Long = OverrideBlank(parms("sectionRows"), 10, "")
        Dim totalSections As Long = 0
        Dim dt As DataTable
        Dim ds As DataSet
        Dim dr As DataRow
        Dim i As Short
        Dim j As Long
        Dim rows As ArrayList = New ArrayList()
        Dim row As ASObject
        Dim section As ASObject
        Dim a As ArrayList

        dao.RemoveParameters()
        dao.AddParameter("@CompanyKey", companyKey)
        dao.AddParameter("@UserKey", userKey)
        ' settings and filter are read as ASObjects from parms; each filter entry switches one
        ' record kind on or off.
        dao.AddParameter("@SearchText", OverrideBlank(settings("searchText")))
        ' Most kinds default to 1 (included) when the client leaves them blank.
        dao.AddParameter("@ActiveProjects", OverrideBlank(filter("Active Projects"), 1, ""))
        dao.AddParameter("@InactiveProjects", OverrideBlank(filter("Inactive Projects"), 1, ""))
        dao.AddParameter("@Invoices", OverrideBlank(filter("Invoices"), 1, ""))
        dao.AddParameter("@Receipts", OverrideBlank(filter("Receipts"), 1, ""))
        dao.AddParameter("@PurchaseOrders", OverrideBlank(filter("Purchase Orders"), 1, ""))
        dao.AddParameter("@VendorInvoices", OverrideBlank(filter("Vendor Invoices"), 1, ""))
        dao.AddParameter("@VendorPayments", OverrideBlank(filter("Vendor Payments"), 1, ""))
        dao.AddParameter("@BroadcastOrders", OverrideBlank(filter("Broadcast Orders"), 1, ""))
        dao.AddParameter("@InsertionOrders", OverrideBlank(filter("Insertion Orders"), 1, ""))
        dao.AddParameter("@Meetings", OverrideBlank(filter("Meetings"), 1, ""))
        dao.AddParameter("@Companies", OverrideBlank(filter("Companies"), 1, ""))
        dao.AddParameter("@Contacts", OverrideBlank(filter("Contacts"), 1, ""))
        dao.AddParameter("@Opportunities", OverrideBlank(filter("Opportunities"), 1, ""))
        dao.AddParameter("@Leads", OverrideBlank(filter("Leads"), 1, ""))
        dao.AddParameter("@Activities", OverrideBlank(filter("Activities"), 1, ""))
        dao.AddParameter("@ActivityNotes", OverrideBlank(filter("Add Activity Notes"), 1, ""))
        dao.AddParameter("@TrackingForms", OverrideBlank(filter("Tracking Forms"), 1, ""))
        dao.AddParameter("@CreditCardCharges", OverrideBlank(filter("Credit Card Charges"), 1, ""))
        dao.AddParameter("@ActiveCampaigns", OverrideBlank(filter("Active Campaigns"), 1, ""))
        dao.AddParameter("@InactiveCampaigns", OverrideBlank(filter("Inactive Campaigns"), 1, ""))
        ' These four kinds default to 0, so they are searched only when the client asks for them.
        dao.AddParameter("@ProjectRequests", OverrideBlank(filter("ProjectRequests"), 0, ""))
        dao.AddParameter("@Employees", OverrideBlank(filter("Employees"), 0, ""))
        dao.AddParameter("@RequestQuotes", OverrideBlank(filter("RequestQuotes"), 0, ""))
        dao.AddParameter("@MediaEstimates", OverrideBlank(filter("MediaEstimates"), 0, ""))

        ' Each table in the dataset is treated as one section; its Entity column supplies the
        ' label.
        ds = dao.ExecuteDataset("spGlobalSearch")

        totalSections = ds.Tables.Count

        Dim table As ASObject

        ' Rows are summed across all tables to decide whether trimming is needed.
        For i = 0 To ds.Tables.Count - 1
            totalRows += ds.Tables(i).Rows.Count
        Next

        ' Under budget, sectionRows becomes maxRows, which keeps every row of each table of up to
        ' 251 rows.
        If totalRows < maxRows Then
            sectionRows = maxRows
        Else
            If totalSections > 0 Then
                ' Over budget, the limit is split evenly: with maxRows 250 and 3 tables it is 250
                ' / 3 = 83.33, stored in the Long as 83.
                sectionRows = maxRows / totalSections
            End If
        End If

        For i = 0 To ds.Tables.Count - 1

            dt = ds.Tables(i)

            a = New ArrayList()

            For j = 0 To dt.Rows.Count - 1

                dr = dt.Rows(j)

                row = New ASObject()

                ' The section object and its label come from the first row; an empty table creates
                ' no section.
                If j = 0 Then
                    section = New ASObject()
                    section("GroupLabel") = dr("Entity")
                End If

                ' Every column is copied by name, so the client sees the procedure's columns
                ' unchanged.
                For k As Integer = 0 To dt.Columns.Count - 1
                    row(dt.Columns(k).ColumnName) = dr(dt.Columns(k).ColumnName)
                Next

                a.Add(row)

                ' The row is added before this test, so the loop stops after index sectionRows +
                ' 1. With sectionRows 83, rows 0 to 84 are kept, 85 in all.
                If j > sectionRows Then
                    Exit For
                End If

            Next

            ' Tables with no rows add no section, so the section count can be smaller than
            ' totalSections.
            If a.Count > 0 Then
                section("children") = a.ToArray
                rows.Add(section)
            End If

        Next

        ' The client receives a tree: table.rows holds sections, and each section's children holds
        ' its rows.
        table = New ASObject()
        table.Add("rows", rows.ToArray)
        data.Add("table", table)

        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Deletes the saved 'userDashboard' session rows of every user in the given security group.
    ''' </summary>
    Public Function clearGroupSession(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim securityGroupKey As Long = OverrideBlank(parms("SecurityGroupKey"), 0, "")
        Dim stmt As String
        Dim dt As DataTable

        ' The numeric key is concatenated into the SQL text; a blank value becomes 0.
        stmt = "Delete tSession Where Entity = 'userDashboard' and EntityKey in (Select UserKey from tUser (nolock) Where SecurityGroupKey = " & securityGroupKey & ")"

        dao.RemoveParameters()
        dt = dao.ExecuteDataTable(CommandType.Text, stmt)

        ' Whatever table the delete statement produces is passed on through addTable.
        addTable(dt)

        Return response

    End Function

    ''' <summary>
    ''' Returns the users tied to a GL company through spDBGLCompanyUsers, narrowed to the requested
    ''' user keys when any are sent.
    ''' </summary>
    Public Function getUserGLCompany(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim userKeys As String = OverrideBlank(parms("userKeys"))
        ' A blank GLCompanyKey becomes 0 before it reaches the procedure.
        Dim GLComp As Long = OverrideBlank(parms("GLCompanyKey"), 0, "")

        dao.RemoveParameters()
        dao.AddParameter("@UserKey", userKey)
        dao.AddParameter("@GLCompanyKey", GLComp)
        Dim dv As DataView = dao.ExecuteDataView("spDBGLCompanyUsers")

        ' filter by userKeys
        If userKeys.Length > 0 Then
            ' userKeys is a comma-separated list such as "5,9,14", producing the filter "UserKey
            ' IN (5,9,14)". An empty string skips filtering and returns every row.
            dv.RowFilter = "UserKey IN (" & userKeys & ")"
        End If
        addTable(dv.ToTable)
        ' Unlike the other methods, this one finishes through setResponse instead of returning
        ' response directly.
        Return setResponse()

    End Function

#End Region

End Class
