' Server-side handlers for admin grids and settings. Team, TimelineSegment and UserRole extend
' GridEntryBase: each constructor sets the table, key and id field names, and each class overrides
' the data methods around its own stored procedures. Team also overrides updateAll so that, after
' the base save, it rewrites team membership and translates new team keys through the returned key
' map. It also supplies import validation. TimelineSegment.assign sets a segment on many tasks at
' once, matching them by ID or name through a temp table. VisualAppearance returns culture and
' font lists and writes style, diary font and logo settings into tPreference.
Imports System.Web

Namespace Admin

    ''' <summary>
    ''' Team passback object.
    ''' </summary>
    Public Class Team
        Inherits GridEntryBase
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' The names set here are used by the base class. primaryKeyField is also the key under
        ''' which updateData stores the saved key in data.
        ''' </summary>
        Public Sub New()
            tableName = "tTeam"
            primaryKeyField = "TeamKey"
            idField = "TeamName"
            dataItemParm = "Team"
        End Sub

#Region " Data Source Interface "

        Public Overrides Function deleteData(ByVal key As Long) As Boolean
            d.RemoveParameters()

            d.AddParameter("@TeamKey", key)
            d.AddParameter("@SetActive", DBNull.Value)
            d.ExecNonQuery("sptTeamDelete")

            If Me.d.ReturnValue < 0 Then
                Me.appendError("This Team could not be deleted.", "delete", key)
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Filters by key, name and the current company. The defaults 0 and empty string are sent
        ''' as they are, so sptTeamGet decides what they mean.
        ''' </summary>
        Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
            d.RemoveParameters()

            d.AddParameter("@TeamKey", key)
            d.AddParameter("@TeamName", id)
            d.AddParameter("@CompanyKey", companyKey)
            Return d.ExecuteDataTable("sptTeamGet")
        End Function

        ''' <summary>
        ''' The key argument is not sent; details are fetched for the whole company. tables receives
        ''' the names teams and users, in that order, for the result tables. On an exception the
        ''' message is appended and tables keeps its incoming value.
        ''' </summary>
        Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet
            Dim ds As DataSet
            Dim arrTables As New ArrayList

            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                ds = d.ExecuteDataset("sptTeamGetAllDetails")
                arrTables.Add("teams")
                arrTables.Add("users")
                tables = arrTables.ToArray
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            Return ds
        End Function

        Public Overrides Function updateAll(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            Dim response As com.TheSilentGroup.Fluorine.ASObject
            Dim km As Framework.KeyMap
            Dim arrTeams As System.Array
            Dim objTeam As com.TheSilentGroup.Fluorine.ASObject
            Dim i As Int16
            Dim key As Long = 0

            ' The base save runs first so that new teams have stored keys. Its response carries
            ' the keyMap used below to translate client keys.
            response = MyBase.updateAll(request)
            km = New Framework.KeyMap(DirectCast(DirectCast(response, Hashtable)("keyMap"), Array))

            arrTeams = DirectCast(DirectCast(parms, Hashtable)("teams"), Array)
            ' For each team, a negative client TeamKey is looked up in the key map, and a
            ' non-negative one is used directly. For example, a new team sent as -2 and saved as
            ' 41 resolves to 41.
            For i = 0 To arrTeams.Length - 1
                objTeam = arrTeams(i)
                If u.OverrideBlank(DirectCast(objTeam, Hashtable)("TeamKey"), 0, "") < 0 Then
                    key = km.findKey(DirectCast(objTeam, Hashtable)("TeamKey"))
                Else
                    key = DirectCast(objTeam, Hashtable)("TeamKey")
                End If
                ' The client TeamKey is passed as origKey because teamUsers rows refer to teams by
                ' the key the client sent. For the example above the call is (-2, 41); an existing
                ' team 12 gives (12, 12).
                updateTeamUsers(DirectCast(objTeam, Hashtable)("TeamKey"), key)
            Next

            ' The reply is built with setResponse rather than by returning the base response
            ' object.
            Return setResponse()

        End Function


        ''' <summary>
        ''' sptTeamUpdate return codes: -1 means a duplicate name, any other negative value is a
        ''' save error, and a positive value is the saved key.
        ''' </summary>
        Public Overrides Function updateData(ByVal dataItem As com.TheSilentGroup.Fluorine.ASObject) As Long
            Dim key As Long = -1
            Dim origKey As Long
            origKey = u.OverrideBlank(DirectCast(dataItem, Hashtable)("TeamKey"), 0, "")
            Try
                d.RemoveParameters()

                d.AddParameter("@TeamKey", u.OverrideBlank(DirectCast(dataItem, Hashtable)("TeamKey"), 0, ""))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@TeamName", u.DBValue(DirectCast(dataItem, Hashtable)("TeamName")))
                d.AddParameter("@Active", u.OverrideBlank(DirectCast(dataItem, Hashtable)("Active"), 0, ""))
                d.ExecNonQuery("sptTeamUpdate")
                key = d.ReturnValue

                If key = -1 Then
                    Me.appendError("A duplicate Team Name is preventing this record from being saved.")
                    Return key
                ElseIf key < 0 Then
                    ''this is an error, not a business rule violation
                    Me.appendError("There was an error saving this Team.")
                    Return key

                ElseIf key > 0 And Len(DirectCast(dataItem, Hashtable)("UserKey")) > 0 Then
                    'the add timesheet will always try to add a Team.  But we don't want this here.
                    'may need to modify for pers team
                    d.RemoveParameters()
                    ' This runs only for a positive key with a non-empty UserKey. A failed member
                    ' insert only appends an error, and the team key is still returned.
                    d.AddParameter("@TeamKey", key)
                    d.AddParameter("@UserKey", u.DBValue(DirectCast(dataItem, Hashtable)("UserKey")))
                    d.ExecNonQuery("sptTeamUserInsert")
                    If Me.d.ReturnValue < 0 Then
                        Me.appendError("There was an error adding the Team member")
                    End If

                End If

                ' Stores the saved key in data under TeamKey before returning it.
                data(primaryKeyField) = key
                Return key

            Catch ex As Exception
                appendError(ex.Message)
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Replaces the member list of one team using the teamUsers array from the request
        ''' parameters. origKey selects the rows, and key is the stored team key they are inserted
        ''' under.
        ''' </summary>
        Private Sub updateTeamUsers(ByVal origKey As Long, ByVal key As Long)
            Dim arrUsers As System.Array
            arrUsers = DirectCast(DirectCast(parms, Hashtable)("teamUsers"), Array)
            Dim sSQL As String
            ' Only teams with a positive client key can already have members. Those members are
            ' all deleted first, so the inserts below replace the list instead of merging with it.
            ' New teams such as -2 skip the delete.
            If origKey > 0 Then
                sSQL = "Delete tTeamUser Where TeamKey = " & key

                Try
                    d.ExecNonQuery(CommandType.Text, sSQL, True)
                Catch ex As Exception
                    Me.appendError("There was an error adding the Team member")
                End Try
            End If
            Dim i As Long
            For i = 0 To arrUsers.Length - 1
                ' Rows are matched on the client key. Members tagged -2 are therefore inserted
                ' under 41, and rows for other teams are left to their own call.
                If arrUsers(i)("TeamKey") = origKey Then
                    d.RemoveParameters()
                    d.AddParameter("@TeamKey", key)
                    d.AddParameter("@UserKey", arrUsers(i)("UserKey"))
                    d.ExecNonQuery("sptTeamUserInsert")
                    If Me.d.ReturnValue < 0 Then
                        Me.appendError("There was an error adding the Team member")
                    End If

                End If
            Next
        End Sub
#End Region

#Region " Import Methods "
        Private f As New Framework.Functions
        ''' <summary>
        ''' Import pass: TeamName is limited to 200 characters and Active must be a boolean. The
        ''' UserKey entity key is set from a user lookup scoped to the import's company. Returns
        ''' False when the row has errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            With validation
                .validLength("TeamName", 200)
                .validBoolean("Active")
                .setEntityKey("UserKey", f.validUserID(.companyKey, .getFieldValue("UserKey")))
            End With
            Return Not validation.rowErrorsExist
        End Function

        ''' <summary>
        ''' The second validation pass only requires TeamName.
        ''' </summary>
        Public Function validateData(ByRef validation As Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            With validation
                .required("TeamName")
            End With
            Return Not validation.rowErrorsExist
        End Function
#End Region

    End Class

#Region "TimelineSegment"
    ''' <summary>
    ''' Unlike Team and UserRole, this constructor sets no dataItemParm.
    ''' </summary>
    Public Class TimelineSegment
        Inherits GridEntryBase

        Public Sub New()
            tableName = "tTimelineSegment"
            primaryKeyField = "TimelineSegmentKey"
            idField = "SegmentName"
        End Sub

        ''' <summary>
        ''' Always returns True; the return value of sptTimelineSegmentDelete is not checked.
        ''' </summary>
        Public Overrides Function deleteData(ByVal key As Long) As Boolean
            d.RemoveParameters()
            d.AddParameter("@TimelineSegmentKey", key)
            d.ExecNonQuery("sptTimelineSegmentDelete")
            Return True
        End Function

        Public Overrides Function updateData(ByVal dataItem As com.TheSilentGroup.Fluorine.ASObject) As Long
            Try
                ' Names that fail the special-character check are rejected before any database
                ' call. The error is tagged insert for a negative key and update otherwise, and -1
                ' is returned.
                If u.SpecialCharacters(u.OverrideBlank(DirectCast(dataItem, Hashtable)("SegmentName"))) Then
                    If u.OverrideBlank(DirectCast(dataItem, Hashtable)("TimelineSegmentKey"), 0, "") < 0 Then
                        Me.appendError("The Segment Name cannot contain any special characters '@#$%^&*(){}[];?", "insert", DirectCast(dataItem, Hashtable)("TimelineSegmentKey"))
                    Else
                        Me.appendError("The Segment Name cannot contain any special characters '@#$%^&*(){}[];?", "update", DirectCast(dataItem, Hashtable)("TimelineSegmentKey"))
                    End If
                    Return -1

                End If
                d.RemoveParameters()
                d.AddParameter("@TimelineSegmentKey", u.OverrideBlank(DirectCast(dataItem, Hashtable)("TimelineSegmentKey"), 0, ""))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@SegmentName", u.DBValue(u.OverrideBlank(DirectCast(dataItem, Hashtable)("SegmentName"))))
                d.AddParameter("@SegmentColor", u.DBValue(u.OverrideBlank(DirectCast(dataItem, Hashtable)("SegmentColor"), 0, "")))
                d.AddParameter("@DisplayName", u.DBValue(u.OverrideBlank(DirectCast(dataItem, Hashtable)("DisplayName"))))
                d.AddParameter("@Description", u.DBValue(u.OverrideBlank(DirectCast(dataItem, Hashtable)("Description"))))
                d.ExecNonQuery("sptTimelineSegmentUpdate")
                ' Unlike Team, whatever the procedure returns, negative values included, is stored
                ' in data and returned as the key.
                Dim key As Long = d.ReturnValue
                data(primaryKeyField) = key
                Return key
            Catch ex As Exception
                appendError(ex.Message)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Sets one segment on every company task whose ID or name matches the criteria in the item
        ''' parameter, and returns the number of matched tasks in count.
        ''' </summary>
        Public Function assign(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True) Then Return setResponse()
            Dim f As com.TheSilentGroup.Fluorine.ASObject
            f = DirectCast(parms, Hashtable)("item")
            ' The connection stays open across the following commands because a # temp table lives
            ' only for its session. Closing the connection between steps would drop #TaskKeys.
            d.AutoCloseConnection = False
            Try
            d.RemoveParameters()

            Try
                ' If the create fails, for example because #TaskKeys already exists on this
                ' connection, the table is emptied instead. If that also fails, the method stops
                ' with an error; the Finally block still resets AutoCloseConnection.
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #TaskKeys (TaskKey int null)", True)
            Catch ex As Exception

                Try
                    d.ExecNonQuery(CommandType.Text, "DELETE #TaskKeys", True)
                Catch ex2 As Exception
                    appendError("Error assigning timeline segments")
                    Return setResponse()
                End Try
            End Try

            Dim sSQL As String
            sSQL = "INSERT #TaskKeys SELECT t.TaskKey FROM tTask t (nolock) INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey WHERE p.CompanyKey = " & companyKey.ToString
            ' AssignTo 1, which is also the default, matches on TaskID; any other value matches on
            ' TaskName. Both sides are uppercased, so matching ignores case.
            If u.OverrideBlank(DirectCast(f, Hashtable)("AssignTo"), 1, "") = 1 Then
                sSQL &= " AND UPPER(t.TaskID)"
            Else
                sSQL &= " AND UPPER(t.TaskName)"
            End If
            ' The criteria are uppercased and single quotes are doubled. For example, o'brien
            ' becomes O''BRIEN inside the literal.
            Dim sCriteria As String = u.OverrideBlank(DirectCast(f, Hashtable)("Criteria")).ToUpper.Replace("'", "''")
            ' With criteria AB: SearchType 1 gives = 'AB', 2 gives LIKE 'AB%' (prefix), and 3
            ' gives LIKE '%AB%' (contains).
            Select Case u.OverrideBlank(DirectCast(f, Hashtable)("SearchType"), 1, "")

                Case 1
                    sSQL &= " = '" & sCriteria & "'"

                Case 2
                    sSQL &= " LIKE '" & sCriteria & "%'"

                Case 3
                    sSQL &= " LIKE '%" & sCriteria & "%'"

            End Select
            d.ExecNonQuery(CommandType.Text, sSQL, True)

            Dim taskCount As Long = 0
            Dim row As DataRow
            ' The count is taken from the temp table before the update, so it reports matched
            ' tasks rather than changed rows.
            row = d.ExecuteDataRow(CommandType.Text, "SELECT COUNT(*) AS TaskCount FROM #TaskKeys")
            If d.Populated Then taskCount = u.OverrideNull(row("TaskCount"), 0)
            response("count") = taskCount

            ' The segment key is converted with CLng before it is concatenated, so only a number
            ' enters the statement.
            sSQL = "UPDATE tTask SET TimelineSegmentKey = " & CLng(u.OverrideBlank(DirectCast(f, Hashtable)("TimelineSegmentKey"), 0, "")).ToString & " WHERE TaskKey IN (SELECT TaskKey FROM #TaskKeys)"
            d.ExecNonQuery(CommandType.Text, sSQL, True)

            Finally
                ' Restores automatic closing even when an inner step returns early or throws.
                d.AutoCloseConnection = True
            End Try
            Return setResponse()
        End Function

    End Class
#End Region

    ''' <summary>
    ''' Grid handler for user roles with the same update and delete pattern as Team, without
    ''' membership handling.
    ''' </summary>
    Public Class UserRole
        Inherits GridEntryBase

        Public Sub New()
            tableName = "tUserRole"
            primaryKeyField = "UserRoleKey"
            idField = "UserRole"
            dataItemParm = "UserRole"
        End Sub

#Region " Data Source Interface "

        ''' <summary>
        ''' A negative return value from sptUserRoleDelete is recorded as a delete error and gives
        ''' False.
        ''' </summary>
        Public Overrides Function deleteData(ByVal key As Long) As Boolean
            d.RemoveParameters()

            d.AddParameter("@UserRoleKey", key)
            d.ExecNonQuery("sptUserRoleDelete")

            If Me.d.ReturnValue < 0 Then
                Me.appendError("This User Role could not be deleted.", "delete", key)
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Only the key is sent; the id argument and companyKey are not passed to sptUserRoleGet.
        ''' </summary>
        Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
            d.RemoveParameters()

            d.AddParameter("@UserRoleKey", key)
            Return d.ExecuteDataTable("sptUserRoleGet")
        End Function

        Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet
            Dim ds As DataSet

            Return ds

        End Function

        ''' <summary>
        ''' The returned value is stored in data under UserRoleKey and returned as is, including
        ''' negative values. On an exception, -1 is returned.
        ''' </summary>
        Public Overrides Function updateData(ByVal dataItem As com.TheSilentGroup.Fluorine.ASObject) As Long

            Try

                d.RemoveParameters()
                d.AddParameter("@UserRoleKey", u.OverrideBlank(DirectCast(dataItem, Hashtable)("UserRoleKey"), 0, ""))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserRole", u.DBValue(DirectCast(dataItem, Hashtable)("UserRole")))
                d.ExecNonQuery("sptUserRoleUpdate")
                Dim key As Long = d.ReturnValue
                data(primaryKeyField) = key
                Return key
            Catch ex As Exception
                appendError(ex.Message)
                Return -1
            End Try
        End Function

#End Region

    End Class

    ''' <Summary>
    ''' Business object for additional elements of the Visual Appearance page
    ''' </Summary>
    Public Class VisualAppearance
        Inherits Framework.RemoteObjectHandler

        ''' <summary>
        ''' Returns two tables, culture and font, for the appearance page's pick lists.
        ''' </summary>
        Public Function getLists(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim f As New Framework.Functions

            addTable(f.getCultureList, "culture")
            addTable(f.getFontList, "font")

            Return setResponse()
        End Function
        ''' <Summary>
        ''' Save the general style options.
        ''' </Summary>
        Public Function saveStyle(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            ' The culture is written to two places: the company's style DBSession and the
            ' tPreference row.
            If Not initRequest(request) Then Return response
            Dim ds As New Framework.DBSession
            ds.Load("style", companyKey)

            ds.SetValue("Culture", u.OverrideBlank(DirectCast(parms, Hashtable)("culture"), u.OverrideBlank(u.GetAppSetting("SystemCulture"), 1033)))

            ds.Save()

            ' The culture passes through CLng. The application name has single quotes doubled, the
            ' same way assign handles its criteria.
            d.ExecNonQuery(CommandType.Text, "Update tPreference Set Culture = " & CLng(u.OverrideBlank(DirectCast(parms, Hashtable)("culture"), 1033)) _
                & ", ApplicationName = '" & Replace(u.OverrideBlank(DirectCast(parms, Hashtable)("applicationName")), "'", "''") & "' Where CompanyKey = " & companyKey, True)

            Return setResponse()
        End Function

        ''' <summary>
        ''' The company is taken from the request's CompanyKey parameter, not from the companyKey
        ''' used by the grid classes. An empty value converts to 0.
        ''' </summary>
        Public Function saveDiaryFontInfo(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim sSQL As String
            sSQL = "Update tPreference Set DiaryFont = " & u.SQLValue(DirectCast(parms, Hashtable)("DiaryFont"))
            sSQL &= ", DiaryFontSize = " & u.SQLValue(DirectCast(parms, Hashtable)("DiaryFontSize"), 0)

            sSQL = sSQL & " Where CompanyKey = " & CLng(u.OverrideBlank(DirectCast(parms, Hashtable)("CompanyKey"), 0, ""))

            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sSQL, True)
            Return setResponse()
        End Function

        ''' <Summary>
        ''' Save the report logo or the large logo.
        ''' </Summary>
        Public Function saveLogos(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim sSQL As String

            ' LogoType 1 writes ReportLogo; any other value writes LargeLogo. The LogoSave value
            ' is stored as a quoted string with single quotes doubled.
            If DirectCast(parms, Hashtable)("LogoType") = 1 Then
                sSQL = "Update tPreference Set ReportLogo = '"

                sSQL = sSQL & Replace(CStr(DirectCast(parms, Hashtable)("LogoSave")), "'", "''") & "' "

                sSQL = sSQL & "Where CompanyKey = " & CLng(u.OverrideBlank(DirectCast(parms, Hashtable)("CompanyKey"), 0, ""))
            Else
                sSQL = "Update tPreference Set LargeLogo = '"

                sSQL = sSQL & Replace(CStr(DirectCast(parms, Hashtable)("LogoSave")), "'", "''") & "' "

                sSQL = sSQL & "Where CompanyKey = " & CLng(u.OverrideBlank(DirectCast(parms, Hashtable)("CompanyKey"), 0, ""))
            End If


            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sSQL, True)


            Return setResponse()
        End Function

        Public Function deleteLogo(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim sSQL As String

            ' Uses the same LogoType choice as saveLogos, but sets the chosen column to null.
            If DirectCast(parms, Hashtable)("LogoType") = 1 Then
                sSQL = "Update tPreference Set ReportLogo = null "

                sSQL = sSQL & "Where CompanyKey = " & CLng(u.OverrideBlank(DirectCast(parms, Hashtable)("CompanyKey"), 0, ""))
            Else
                sSQL = "Update tPreference Set LargeLogo = null "

                sSQL = sSQL & "Where CompanyKey = " & CLng(u.OverrideBlank(DirectCast(parms, Hashtable)("CompanyKey"), 0, ""))
            End If


            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sSQL, True)


            Return setResponse()
        End Function

    End Class

End Namespace
