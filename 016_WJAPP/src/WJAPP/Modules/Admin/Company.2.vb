' Serves admin client requests for editing the current company's security groups. It can switch
' rights per group, reload current right and entity assignments, save a group with its dataset,
' project request, tracking form and widget access, and list calendar folder rights. Every public
' handler starts with initRequest, reads input from parms, adds output through data or addTable
' and ends with setResponse. updateSecurity drives the private helpers in a fixed order: save the
' group, snapshot prior access into temp tables, replace each assignment set by
' delete-then-insert, then call the logging procedure while AutoCloseConnection is off.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Box
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO
Imports System.Web
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Utilities
Imports com.paypal.wsdl.core
Imports nsoftware.InEBank
Imports com.paypal.sdk.util
Imports com.paypal.sdk.services
Imports com.paypal.sdk.profiles
Imports GALTEVIO.Framework.Widgets

Namespace WJAPP.Modules.Admin
Partial Public Class Company
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Sets or clears one right for one security group through sptSecurityGroupUpdateRight, passing
    ''' Selected as given. The three inputs are echoed back in data so the reply names the pair that
    ''' changed.
    ''' </summary>
    Public Function updateAssignedRight(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the prepared response is returned at once and no procedure runs.
        If Not initRequest(request, True, False) Then Return response

        Dim securityGroupKey As Long = u.OverrideBlank(parms("SecurityGroupKey"))
        Dim rightKey As Long = u.OverrideBlank(parms("RightKey"))
        Dim selected As Integer = u.OverrideBlank(parms("Selected"))

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@SecurityGroupKey", securityGroupKey)
        d.AddParameter("@RightKey", rightKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Selected", selected)
        d.ExecNonQuery("sptSecurityGroupUpdateRight")

        data.Add("securityGroupKey", securityGroupKey)
        data.Add("rightKey", rightKey)
        data.Add("selected", selected)

        Return setResponse()

    End Function

    Public Function updateAllAssignedRights(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        ' Retrieve the array lists 
        Dim groupList As Array = parms("GroupList")
        Dim rightKey As Long = u.OverrideBlank(parms("RightKey"))

        ' Parameters are rebuilt on every pass so each call carries exactly the five values of its
        ' own element, with company and user taken from the request context.
        For Each o In groupList
            Dim securityGroupKey As Long = u.OverrideBlank(o("SecurityGroupKey"))
            Dim selected As Integer = u.OverrideBlank(o("tagged"))

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@SecurityGroupKey", securityGroupKey)
            d.AddParameter("@RightKey", rightKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Selected", selected)
            d.ExecNonQuery("sptSecurityGroupUpdateRight")
        Next

        Return setResponse()

    End Function

    ''' <summary>
    ''' Same as updateAllAssignedRights with the roles swapped: the group is fixed by
    ''' SecurityGroupKey, and each RightList element supplies the right key and its tagged flag.
    ''' </summary>
    Public Function updateAllAssignedRightsByGroup(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        ' Retrieve the array lists 
        Dim rightList As Array = parms("RightList")
        Dim securityGroupKey As Long = u.OverrideBlank(parms("SecurityGroupKey"))

        For Each o In rightList
            Dim rightKey As Long = u.OverrideBlank(o("RightKey"))
            Dim selected As Integer = u.OverrideBlank(o("tagged"))

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@SecurityGroupKey", securityGroupKey)
            d.AddParameter("@RightKey", rightKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Selected", selected)
            d.ExecNonQuery("sptSecurityGroupUpdateRight")
        Next
        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns every group-to-right assignment for the company as "assignedrights", one row per
    ''' pair, so the client can rebuild its whole rights grid.
    ''' </summary>
    Public Function reloadAssignedRights(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim cmd As String = ""
        Dim dt As DataTable

        d.RemoveParameters()
        d.AddParameter("@companyKey", companyKey)

        ' Company scope comes from the joined security group, because tRightAssigned is filtered
        ' only by EntityType. The inner join to tRight drops assignments whose right row no longer
        ' exists.
        cmd = "Select tRightAssigned.EntityKey As SecurityGroupKey, tRightAssigned.RightKey "
        cmd &= " from tRightAssigned (NOLOCK) "
        cmd &= " Inner Join tSecurityGroup (NOLOCK) on tSecurityGroup.SecurityGroupKey = tRightAssigned.EntityKey"
        cmd &= " Inner Join tRight (NOLOCK) on tRight.RightKey = tRightAssigned.RightKey"
        cmd &= " Where tRightAssigned.EntityType = 'Security Group' "
        cmd &= " And tSecurityGroup.CompanyKey = @companyKey"

        dt = d.ExecuteDataTable(CommandType.Text, cmd)
        addTable(dt, "assignedrights")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns four tables in one reply: dataset links per group, then project request, tracking
    ''' form and widget access from the three GetAllAccess procedures.
    ''' </summary>
    Public Function reloadAssignedEntities(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim cmd As String = ""
        Dim dt As DataTable

        d.RemoveParameters()
        d.AddParameter("@companyKey", companyKey)

        cmd = "SELECT	vsg.ViewKey, vsg.SecurityGroupKey "
        cmd &= " FROM	tViewSecurityGroup vsg(NOLOCK) "
        cmd &= " Inner Join tSecurityGroup sg (NOLOCK) on sg.SecurityGroupKey = vsg.SecurityGroupKey "
        cmd &= " And sg.CompanyKey = @companyKey"

        dt = d.ExecuteDataTable(CommandType.Text, cmd)
        addTable(dt, "assigneddatasets")

        ' The three procedure calls below share this single @CompanyKey, since parameters are not
        ' cleared between them. A parameter added here would be sent to all three.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)

        dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptRequestDefGetAllAccess")
        addTable(dt, "assignedprojectrequests")

        dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptFormDefGetAllAccess")
        addTable(dt, "assignedtrackingforms")

        dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptWidgetDefGetAllAccess")
        addTable(dt, "assignedwidgets")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Replaces a group's dataset links with the rows whose tagged flag is 1. Untagged rows are
    ''' simply left out after the delete, so an empty array leaves the group with no datasets.
    ''' </summary>
    Private Sub updateDatasets(ByVal key As Long, ByVal updates As Array)

        Dim cmd As String

        ' The delete runs first so the inserts produce the full new set instead of adding to the
        ' old one. Unlike the tSecurityAccess helpers, it is filtered only by the group key.
        d.RemoveParameters()
        d.AddParameter("key", SqlDbType.Int, key)
        cmd = "Delete tViewSecurityGroup Where SecurityGroupKey = @key"
        Try
            d.ExecNonQuery(CommandType.Text, cmd, True)
        Catch ex As Exception
            appendError("There was an error adding the datasets to the Security Group (1.1)", "row")
        End Try

        ' Example: three rows tagged 1, 0 and 1 insert two links. A failed insert adds a "(1.2)"
        ' error but the loop goes on with the next row, while "(1.1)" marks a failed delete.
        For i As Long = 0 To updates.Length - 1

            Dim viewKey As Long = u.OverrideBlank(updates(i)("ViewKey"), 0)
            Dim updated As Integer = CType(u.OverrideBlank(updates(i)("tagged"), 0), Integer)

            If updated = 1 Then

                d.RemoveParameters()
                d.AddParameter("viewKey", SqlDbType.Int, viewKey)
                d.AddParameter("key", SqlDbType.Int, key)
                cmd = "Insert Into tViewSecurityGroup (ViewKey, SecurityGroupKey) values(@viewKey , @key)"
                Try
                    d.ExecNonQuery(CommandType.Text, cmd, True)
                Catch ex As Exception
                    appendError("There was an error adding the datasets to the Security Group (1.2)", "row")
                End Try
            End If

        Next

    End Sub

    ''' <summary>
    ''' Project request version of the replace pattern, writing tSecurityAccess rows with Entity
    ''' 'tRequestDef'. The companyKey argument hides the class-level value inside this method;
    ''' updateSecurity passes that same value.
    ''' </summary>
    Private Sub updateProjectRequests(ByVal companyKey As Long, ByVal key As Long, ByVal updates As Array)

        Dim cmd As String

        d.RemoveParameters()
        d.AddParameter("@companyKey", companyKey)
        d.AddParameter("@key", key)
        ' Entity, company and group together bound the delete, so rows for forms, widgets or other
        ' groups in the same table survive.
        cmd = "Delete tSecurityAccess Where Entity = 'tRequestDef' and CompanyKey = @companyKey and SecurityGroupKey = @key"
        Try
            d.ExecNonQuery(CommandType.Text, cmd, True)
        Catch ex As Exception
            appendError("There was an error adding the project requests to the Security Group (1.1)", "row")
        End Try

        For i As Long = 0 To updates.Length - 1

            Dim requestDefKey As Long = u.OverrideBlank(updates(i)("RequestDefKey"), 0)
            Dim entity As String = "tRequestDef"
            Dim updated As Integer = CType(u.OverrideBlank(updates(i)("tagged"), 0), Integer)

            If updated = 1 Then

                d.RemoveParameters()
                d.AddParameter("@companyKey", companyKey)
                d.AddParameter("@entityKey", requestDefKey)
                d.AddParameter("@entity", SqlDbType.VarChar, 200, entity)
                d.AddParameter("@key", key)
                cmd = "Insert Into tSecurityAccess (CompanyKey, EntityKey, Entity, SecurityGroupKey) values(@companyKey,@entityKey,@entity,@key)"
                Try
                    d.ExecNonQuery(CommandType.Text, cmd, True)
                Catch ex As Exception
                    appendError("There was an error adding the project requests to the Security Group (1.2)", "row")
                End Try
            End If

        Next

    End Sub

    ''' <summary>
    ''' Tracking form version of the same pattern, keyed by FormDefKey with Entity 'tFormDef'. Its
    ''' delete touches only tFormDef rows for this company and group.
    ''' </summary>
    Private Sub updateTrackingForms(ByVal companyKey As Long, ByVal key As Long, ByVal updates As Array)

        Dim cmd As String

        d.RemoveParameters()
        d.AddParameter("@companyKey", companyKey)
        d.AddParameter("@key", key)
        cmd = "Delete tSecurityAccess Where Entity = 'tFormDef' and CompanyKey = @companyKey and SecurityGroupKey = @key"
        Try
            d.ExecNonQuery(CommandType.Text, cmd, True)
        Catch ex As Exception
            appendError("There was an error adding the tracking forms to the Security Group (1.1)", "row")
        End Try

        For i As Long = 0 To updates.Length - 1

            Dim formDefKey As Long = u.OverrideBlank(updates(i)("FormDefKey"), 0)
            Dim entity As String = "tFormDef"
            Dim updated As Integer = CType(u.OverrideBlank(updates(i)("tagged"), 0), Integer)

            If updated = 1 Then

                d.RemoveParameters()
                d.AddParameter("@companyKey", companyKey)
                d.AddParameter("@entityKey", formDefKey)
                d.AddParameter("@entity", SqlDbType.VarChar, 200, entity)
                d.AddParameter("@key", key)
                cmd = "Insert Into tSecurityAccess (CompanyKey, EntityKey, Entity, SecurityGroupKey) values(@companyKey,@entityKey,@entity,@key)"
                Try
                    d.ExecNonQuery(CommandType.Text, cmd, True)
                Catch ex As Exception
                    appendError("There was an error adding the tracking forms to the Security Group (1.2)", "row")
                End Try
            End If

        Next

    End Sub

    ''' <summary>
    ''' Widget version of the same pattern, keyed by WidgetDefKey. The entity name is held once in a
    ''' local for the inserts, while the delete text repeats it as a literal, so both must change
    ''' together.
    ''' </summary>
    Private Sub updateWidgets(ByVal companyKey As Long, ByVal key As Long, ByVal updates As Array)

        Dim cmd As String

        Dim entity As String = "tWidgetDef"

        d.RemoveParameters()
        d.AddParameter("@companyKey", companyKey)
        d.AddParameter("@key", key)
        cmd = "Delete tSecurityAccess Where Entity = 'tWidgetDef' and CompanyKey = @companyKey and SecurityGroupKey = @key"
        Try
            d.ExecNonQuery(CommandType.Text, cmd, True)
        Catch ex As Exception
            appendError("There was an error adding the Widgets to the Security Group (1.1)", "row")
        End Try

        For i As Long = 0 To updates.Length - 1

            Dim widgetDefKey As Long = u.OverrideBlank(updates(i)("WidgetDefKey"), 0)
            Dim updated As Integer = CType(u.OverrideBlank(updates(i)("tagged"), 0), Integer)

            If updated = 1 Then

                d.RemoveParameters()
                d.AddParameter("@companyKey", companyKey)
                d.AddParameter("@entityKey", widgetDefKey)
                d.AddParameter("@entity", SqlDbType.VarChar, 200, entity)
                d.AddParameter("@key", key)
                cmd = "Insert Into tSecurityAccess (CompanyKey, EntityKey, Entity, SecurityGroupKey) values(@companyKey,@entityKey,@entity,@key)"
                Try
                    d.ExecNonQuery(CommandType.Text, cmd, True)
                Catch ex As Exception
                    appendError("There was an error adding the Widgets to the Security Group (1.2)", "row")
                End Try
            End If

        Next

    End Sub
	
	''' <summary>
	''' Builds the session temp tables that sptSecurityLogActivity reads after the changes: dataset
	''' descriptions from the client, and the group's access as it stood before the update. It reads
	''' assignedDataSets from parms directly rather than taking it as an argument.
	''' </summary>
	Private Sub CreateTablesForLogging(ByVal securityGroupKey As Long)
        Dim views = CType(parms("assignedDataSets"), Array)

        Dim viewNames As New Hashtable
        Dim cmd As String = ""

        Try

            ' create a temp table that will be used in our sp to display views' names instead of view IDs
            d.RemoveParameters()
            ' COLLATE DATABASE_DEFAULT gives the temp column the current database's collation
            ' instead of tempdb's. Without it, comparing it with text columns in that database can
            ' raise a collation conflict.
            Dim descTableSql As String = "CREATE TABLE #DataSetDesc " & _
                                         "(" & _
                                            "EntityKey int NULL, " & _
                                            "Description varchar(1000) COLLATE DATABASE_DEFAULT null" & _
                                         ")"
            d.ExecNonQuery(CommandType.Text, descTableSql, True)

            ' fill the table with all the views that are passed in (after the user made changes)
            d.RemoveParameters()
            ' Each view is inserted with its own statement and fresh parameters, one round trip
            ' per row. An empty array leaves #DataSetDesc empty but still created.
            For i As Long = 0 To views.Length - 1
                d.RemoveParameters()
                d.AddParameter("@viewKey", u.OverrideBlank(views(i)("ViewKey"), 0))
                d.AddParameter("@description", u.OverrideBlank(views(i)("Description"), ""))
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #DataSetDesc SELECT @viewKey ,@description", True)
            Next

            ' create a table for security prior to any changes
            ' this will contain datasets and requests
            d.RemoveParameters()
            ' Type holds the labels 'DATASET', 'REQUESTDEF' and 'FORMDEF'. 'REQUESTDEF' is exactly
            ' 10 characters, so a longer label would not fit the column.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #SecurityBeforeChanges (Type varchar(10) NULL, GroupKey INT NULL, EntityKey INT NULL)", True)

            ' now fill that table with ALL currently assigned datasets/requests to that group
            d.RemoveParameters()
            d.AddParameter("@securityGroupKey", securityGroupKey)

            ' This snapshot must be taken before the update helpers delete the current rows, or
            ' the logging procedure would have no prior state to compare with. All three inserts
            ' reuse the single @securityGroupKey added above.
            cmd = "INSERT INTO #SecurityBeforeChanges "
            cmd += "SELECT 'DATASET', SecurityGroupKey, ViewKey FROM tViewSecurityGroup (nolock) "
            cmd += "WHERE SecurityGroupKey = @securityGroupKey "
            d.ExecNonQuery(CommandType.Text, cmd, True)

            cmd = "INSERT INTO #SecurityBeforeChanges "
            cmd += "SELECT 'REQUESTDEF', SecurityGroupKey, EntityKey FROM tSecurityAccess (nolock) WHERE Entity = 'tRequestDef' AND SecurityGroupKey = @securityGroupKey "
            d.ExecNonQuery(CommandType.Text, cmd, True)

            cmd = "INSERT INTO #SecurityBeforeChanges "
            cmd += "SELECT 'FORMDEF', SecurityGroupKey, EntityKey from tSecurityAccess WHERE Entity = 'tFormDef' AND SecurityGroupKey = @securityGroupKey "
            d.ExecNonQuery(CommandType.Text, cmd, True)

        Catch ex As Exception
            ' Any failure stops the remaining setup steps with one error. updateSecurity still
            ' goes on with the updates afterwards.
            appendError("There was an error generating the logging tables")
        End Try

    End Sub

    ''' <summary>
    ''' Saves the group settings first, then replaces all four access sets and logs the change.
    ''' Optional fields use DBValue, while Active defaults to 0 and SecurityLevel to 1 when blank.
    ''' </summary>
    Public Function updateSecurity(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim group = CType(parms("group"), ASObject)
        Dim securityGroupKey As Long = u.OverrideBlank(group("SecurityGroupKey"), 0)
        Dim assignedDataSets = CType(parms("assignedDataSets"), Array)
        Dim assignedProjectRequests = CType(parms("assignedProjectRequests"), Array)
        Dim assignedTrackingForms = CType(parms("assignedTrackingForms"), Array)
        Dim assignedWidgets = CType(parms("assignedWidgets"), Array)

        d.RemoveParameters()
        d.AddParameter("@SecurityGroupKey", u.OverrideBlank(group("SecurityGroupKey"), 0))
        d.AddParameter("@GroupName", u.DBValue(group("GroupName")))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Active", u.OverrideBlank(group("Active"), 0))
        d.AddParameter("@ChangeLayout", u.DBValue(group("ChangeLayout")))
        d.AddParameter("@ChangeDesktop", u.DBValue(group("ChangeDesktop")))
        d.AddParameter("@ChangeWindow", u.DBValue(group("ChangeWindow")))
        d.AddParameter("@CopySecurityGroupKey", u.DBValue(group("CopySecurityGroupKey")))
        d.AddParameter("@SecurityLevel", u.OverrideBlank(group("SecurityLevel"), 1))
        d.AddParameter("@DefaultActionID", u.DBValue(group("DefaultActionID")))
        d.AddParameter("@DefaultActionName", u.OverrideBlank(group("DefaultActionName"), ""))
        d.ExecNonQuery("sptSecurityGroupUpdate")
        ' A return value of -1 from the save procedure marks a duplicate group name. The handler
        ' stops before any temp tables or access rows are touched.
        If d.ReturnValue = -1 Then
            appendError("There is already a Security Group with the same Group Name")
            Return setResponse()
        End If

        ' Temp tables last only as long as their SQL Server session. Keeping the connection open
        ' lets the tables made in CreateTablesForLogging still exist when sptSecurityLogActivity
        ' runs.
        d.AutoCloseConnection = False

        ' The snapshot must come before the four update helpers. The helpers are independent of
        ' each other, and each reports its own errors without stopping the rest.
        CreateTablesForLogging(securityGroupKey)

        updateDatasets(securityGroupKey, assignedDataSets)
        updateProjectRequests(companyKey, securityGroupKey, assignedProjectRequests)
        updateTrackingForms(companyKey, securityGroupKey, assignedTrackingForms)
        updateWidgets(companyKey, securityGroupKey, assignedWidgets)

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@SecurityGroupKey", securityGroupKey)
        ' A logging failure is reported with its message, but the access changes already written
        ' stay in place and the normal response is returned.
        Try
            d.ExecNonQuery("sptSecurityLogActivity")
        Catch ex As Exception
            appendError("Logging for Security Changes failed - " & ex.Message)
        End Try

        ' Restores automatic closing once the temp tables are no longer needed, so later calls
        ' behave as in the other handlers.
        d.AutoCloseConnection = True

        Return setResponse()

    End Function

    ''' <summary>
    ''' Get the rights that this security group has for calendars.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Public Function getCalendarRights(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        ' Lists one row per calendar folder of each active user in the company, with this group's
        ' view and add rights on that folder. A missing group key becomes 0 and matches no
        ' security rows.
        Dim securitygroupkey As Long = u.OverrideBlank(parms("SecurityGroupKey"), 0)
        Dim cmd As String = "select u.UserKey " & vbCrLf
        cmd += ",vu.UserName + ' (' +  f.FolderName + ')' as UserName " & vbCrLf
        cmd += ",isnull(d.DepartmentName, 'No Department') as DepartmentName " & vbCrLf
        cmd += ",case when d.DepartmentKey is null then 0 else 1 end as HasDepartment " & vbCrLf
        cmd += ",f.CMFolderKey " & vbCrLf
        cmd += ",fsec.EntityKey " & vbCrLf
        cmd += ",isnull(fsec.CanView, 0) as CanView " & vbCrLf
        cmd += ",isnull(fsec.CanAdd, 0) as CanAdd  " & vbCrLf
        cmd += "from   tUser u (nolock) " & vbCrLf
        cmd += "inner join vUserName vu (nolock) on u.UserKey = vu.UserKey " & vbCrLf
        cmd += "left outer join tDepartment d (nolock) on u.DepartmentKey = d.DepartmentKey " & vbCrLf
        cmd += "inner join tCMFolder f (nolock) on u.UserKey = f.UserKey and f.Entity = 'tCalendar' " & vbCrLf
        cmd += "left outer join tCMFolderSecurity fsec (nolock) on f.CMFolderKey = fsec.CMFolderKey " & vbCrLf
        ' The group filter sits in the outer join condition, not the WHERE clause, so folders
        ' without a security row for the group still appear, with CanView and CanAdd shown as 0.
        ' Both keys are Long values, so only digits are concatenated into the text.
        cmd += "    and fsec.Entity = 'tSecurityGroup' and fsec.EntityKey = " & securitygroupkey & " " & vbCrLf
        cmd += "where u.CompanyKey = " & companyKey & " " & vbCrLf
        cmd += "and   u.Active = 1 " & vbCrLf
        ' Users with a department come first, grouped by department name, and users without one
        ' follow under 'No Department'; names sort within each group.
        cmd += "order by HasDepartment desc, d.DepartmentName, vu.UserName " & vbCrLf

        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, cmd)
        addTable(dt, "calendars")

        Return setResponse()

    End Function


End Class
End Namespace
