Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Admin

    Public Class SecurityGroup

        Inherits GridEntryBase

        Public Sub New()
            MyBase.New()
            primaryKeyField = "SecurityGroupKey"
            idField = "GroupName"
            dataItemParm = "data"

        End Sub

        Public Overrides Function deleteData(ByVal key As Long) As Boolean

            ' This function overrides the default deleteData so we can check 
            ' for a security violation before we attempt the delete

            ' first, get the data table for our key value
            d.RemoveParameters()
            ' The group name is read before the delete because the row may be gone afterwards, and
            ' the WebDav delete needs the name.
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "select * from tSecurityGroup (nolock) where CompanyKey = " & Me.companyKey & " and SecurityGroupKey = " & CStr(key))

            If Not dr Is Nothing Then
                Dim groupname As String = u.OverrideNull(dr("GroupName"))
                ' ok, try to delete
                d.RemoveParameters()
                d.AddParameter("@UserKey", Me.userKey)
                d.AddParameter("@SecurityGroupKey", key)
                d.AddParameter("@SetActive", 1)
                d.ExecNonQuery("sptSecurityGroupDelete")
                If d.ReturnValue < 0 Then
                    ' the return value is a negative one, that means the delete failed
                    appendError("This Security Group could not be deleted.", "delete", CStr(key))
                    Return False
                Else
                    ' The share group is removed only after the security group delete succeeds. A
                    ' failure here adds a message, but the method still returns True.
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", Me.companyKey)
                    d.AddParameter("@UserKey", Me.userKey)
                    d.AddParameter("@GroupName", groupname)
                    d.AddParameter("@SecurityGroupKey", key)
                    d.ExecNonQuery("sptWebDavSecurityGroupDelete")
                    If d.ReturnValue < 0 Then
                        Select Case d.ReturnValue
                            Case -1
                                appendError("The WebDav Security Group was not deleted because the Security Group exists", "row")
                        End Select
                    End If
                    Return True
                End If

            Else
                ' if the datarow is nothing, then there is no data in the tSecurityGroup
                ' table that matches the supplied key!
                Return True
            End If

        End Function

        Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As System.Data.DataTable
            d.RemoveParameters()
            d.AddParameter("@SecurityGroupKey", key)
            ' Only the key is sent. The id argument is not used.
            Return d.ExecuteDataTable("sptSecurityGroupGet")
        End Function

        Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet
            Dim ds As New DataSet
            Dim tl As New ArrayList

            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                ds = d.ExecuteDataset("sptSecurityGroupGetAllDetails")
                ' The names are matched to the result sets by position, so this order must follow
                ' the order in which sptSecurityGroupGetAllDetails returns its tables.
                tl.Add("groups")
                tl.Add("users")
                tl.Add("datasets")
                tl.Add("rights")
                tl.Add("assignedrights")
                tl.Add("passwordsettings")
                tl.Add("projectrequests")
                tl.Add("assignedprojectrequests")
                tl.Add("trackingforms")
                tl.Add("assignedtrackingforms")
                tables = tl.ToArray

            Catch e As Exception
                ' On failure an empty DataSet is returned, and tables stays unset if the error
                ' came before its assignment.
                appendError(e.Message, "row")

            End Try
            Return ds

        End Function

        Public Overrides Function updateAll(ByVal request As ASObject) As ASObject
            ' in this function we try to handle the new groups that happen to 
            ' have a temporary negative key assigned to them. We need to make
            ' sure that references to these keys is consistent between all the 
            ' different tables that save negative key values. If we create a new 
            ' Security Group with the key of -1, and a new detail record in some 
            ' other table (say tSecurityAccess) with an owning group key of -1, we 
            ' will need to adjust that to the new key value for the group on the server.
            Dim response As ASObject = MyBase.updateAll(request)

            ' because we need to do some additional processing, get a keymap to hold all the
            ' new negative keys
            Dim kMap As New KeyMap(response("keyMap"))

            ' get some special arrays supplied by the client:
            Dim aGroups As Array = parms("groups")
            Dim aPasswordSettings As Array = parms("passwordsettings")

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CompanyKey", companyKey)
            ' Only the first row of passwordsettings is read. An empty array throws here, after
            ' the base save has already run.
            d.AddParameter("@PwdRequireNumbers", u.OverrideBlank(aPasswordSettings(0)("PwdRequireNumbers"), 0, ""))
            d.AddParameter("@PwdRequireLetters", u.OverrideBlank(aPasswordSettings(0)("PwdRequireLetters"), 0, ""))
            d.AddParameter("@PwdRequireSpecialChars", u.OverrideBlank(aPasswordSettings(0)("PwdRequireSpecialChars"), 0, ""))
            d.AddParameter("@PwdRequireCapital", u.OverrideBlank(aPasswordSettings(0)("PwdRequireCapital"), 0, ""))
            d.AddParameter("@PwdRequireLowerCase", u.OverrideBlank(aPasswordSettings(0)("PwdRequireLowerCase"), 0, ""))

            d.AddParameter("@PwdNotSimilarToUserID", u.OverrideBlank(aPasswordSettings(0)("PwdNotSimilarToUserID"), 0, ""))
            d.AddParameter("@PwdChangeOnFirstLogin", u.OverrideBlank(aPasswordSettings(0)("PwdChangeOnFirstLogin"), 0, ""))
            d.AddParameter("@PwdMinLength", u.OverrideBlank(aPasswordSettings(0)("PwdMinLength"), 0, ""))
            d.AddParameter("@PwdRememberLast", u.OverrideBlank(aPasswordSettings(0)("PwdRememberLast"), 0, ""))
            d.AddParameter("@PwdBadLoginLockout", u.OverrideBlank(aPasswordSettings(0)("PwdBadLoginLockout"), 0, ""))
            d.AddParameter("@PwdDaysBetweenChanges", u.OverrideBlank(aPasswordSettings(0)("PwdDaysBetweenChanges"), 0, ""))
            d.AddParameter("@RestrictToGLCompany", u.OverrideBlank(aPasswordSettings(0)("RestrictToGLCompany"), 0, ""))
            d.AddParameter("@ShowICTSetup", u.OverrideBlank(aPasswordSettings(0)("ShowICTSetup"), 0, ""))
            d.AddParameter("@CustomReportAssignedProjectOnly", u.OverrideBlank(aPasswordSettings(0)("CustomReportAssignedProjectOnly"), 0, ""))
            d.AddParameter("@IdleLogout", u.OverrideBlank(aPasswordSettings(0)("IdleLogout"), 0, ""))
            d.AddParameter("@ShowInactiveInCriteria", u.OverrideBlank(aPasswordSettings(0)("ShowInactiveInCriteria"), 0, ""))


            d.ExecNonQuery("sptPreferenceUpdateSecurity")

            ' now we need to go through all the rights, making sure that we have the actual key
            ' of the group for which we are assigning rights. If d.key is less than zero, then
            ' it means this is a new group with a negative key and we need to pass the Security Group
            ' key instead
            d.AutoCloseConnection = False


            ' This must run before the per-group loop, because the snapshot has to capture rights,
            ' datasets, requests and forms before the loop deletes and re-inserts them.
            Me.CreateTablesForLogging()

            ' new rights
            d.RemoveParameters()

            ' create the temp table we need for rights saving
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tRightAssigned (RightKey INT NULL, EntityKey INT NULL)", True)
            Dim aGroup As ASObject

            Dim i As Short

            Dim lEntityKey As Long = 0

            For i = 0 To aGroups.Length - 1
                aGroup = aGroups(i)

                ' get the real key of the security group for assigning rights:
                If u.OverrideBlank(aGroup("SecurityGroupKey"), 0, "") < 0 Then
                    ' Detail rows still carry the client's temporary key. For example, a new group
                    ' sent as -1 and saved by the server as 57 has its detail rows matched on -1
                    ' and written with 57.
                    lEntityKey = kMap.findKey(aGroup("SecurityGroupKey"))
                Else
                    lEntityKey = aGroup("SecurityGroupKey")
                End If

                ' we need to re-write the assigned datasets and rights for each group
                ' because we don't have the appropriate key from the server to consider
                ' new group rights
                updateDatasets(aGroup("SecurityGroupKey"), lEntityKey)
                updateAssignedRights(aGroup("SecurityGroupKey"), lEntityKey)
                updateProjectRequests(companyKey, aGroup("SecurityGroupKey"), lEntityKey)
                updateTrackingForms(companyKey, aGroup("SecurityGroupKey"), lEntityKey)
            Next i

            ' special call to fix the rights records. Since our sptSecurityGroupRights proc
            ' passes back the entire list of rights records for the security group, we need
            ' to take those rights records and save them back to the db so they show in the list

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", Me.companyKey)
            ' This runs once after the loop, so it sees the rights of all groups gathered in
            ' #tRightAssigned.
            d.ExecNonQuery("sptSecurityGroupUpdateRights")

            d.RemoveParameters()
            d.AddParameter("@UserKey", Me.userKey)
            d.AddParameter("@CompanyKey", Me.companyKey)
            Try
                ' This runs after every change, so it can compare the final state with the before
                ' snapshot. A failure here only adds a message and does not undo the saved
                ' changes.
                d.ExecNonQuery("sptSecurityLogActivity")
            Catch ex As Exception
                Me.appendError("Logging for Security Changes failed - " & ex.Message)
            End Try

            ' set the response and we are done!
            Return setResponse()

        End Function

        Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
            ' overrides so we can get the key back from the database
            Dim key As Long = -1
            Dim WebDAVKey As Long = 0
            Dim origkey As Long = u.OverrideBlank(dataItem("SecurityGroupKey"), 0, "")
            Try
                d.RemoveParameters()
                d.AddParameter("@SecurityGroupKey", u.OverrideBlank(dataItem("SecurityGroupKey"), 0, ""))
                d.AddParameter("@GroupName", u.DBValue(dataItem("GroupName")))
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0, ""))
                d.AddParameter("@ChangeLayout", u.DBValue(dataItem("ChangeLayout")))
                d.AddParameter("@ChangeDesktop", u.DBValue(dataItem("ChangeDesktop")))
                d.AddParameter("@ChangeWindow", u.DBValue(dataItem("ChangeWindow")))
                d.AddParameter("@CopySecurityGroupKey", u.DBValue(dataItem("CopySecurityGroupKey")))
                ' A blank security level is saved as 1, while the other blank flags become 0.
                d.AddParameter("@SecurityLevel", u.OverrideBlank(dataItem("SecurityLevel"), 1, ""))

                d.ExecNonQuery("sptSecurityGroupUpdate")
                key = d.ReturnValue

                ' now handle a little internal error checking for the case when we are trying to 
                ' do a second insert on a record that only allows one
                If key < 0 Then
                    Select Case key
                        Case -1
                            appendError("There is already a Security Group with the same Group Name")
                    End Select
                Else
                    ' Copy the WebDav Security Group
                    If origkey < 0 Then
                        d.RemoveParameters()
                        d.AddParameter("@CompanyKey", Me.companyKey)
                        d.AddParameter("@UserKey", Me.userKey)
                        d.AddParameter("@CopySecurityGroupKey", u.DBValue(dataItem("CopySecurityGroupKey")))
                        d.AddParameter("@NewSecurityGroupKey", key)
                        d.ExecNonQuery("sptWebDavSecurityGroupCopy")
                        WebDAVKey = d.ReturnValue
                        If WebDAVKey < 0 Then
                            Select Case WebDAVKey
                                Case -1
                                    appendError("The WebDav Security Group was not created because the Security Group does not exist", "row")
                            End Select
                        End If
                    End If

                End If

                ' now set the primary key field so that the client can get access to the server value
                data(primaryKeyField) = key

                updateData = key
            Catch e As Exception
                appendError(e.Message)
                ' -1 is returned on any exception, the same value as a duplicate name.
                updateData = -1
            End Try
        End Function

        Private Sub updateDatasets(ByVal origKey As Long, ByVal key As Long)
            ' get the data array of detailed datasets
            Dim data As Array = parms("datasets")

            ' and finally the rights
            Dim sql As String
            Dim viewKey As Long
            ' Only existing groups can have stored views. New groups carry a negative origKey, and
            ' a key of 0 also skips the delete.
            If origKey > 0 Then
                sql = "Delete tViewSecurityGroup Where SecurityGroupKey = " & CStr(key)
                Try
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Catch e As Exception
                    appendError("There was an error adding the datasets to the Security Group (1.1)")
                End Try
            End If

            Dim i As Long

            For i = 0 To data.Length - 1
                ' Rows that belong to other groups in the same request are skipped here and
                ' handled on their own pass of the loop.
                If data(i)("SecurityGroupKey") = origKey Then
                    viewKey = u.OverrideBlank(data(i)("ViewKey"), 0, "")
                    sql = "Insert Into tViewSecurityGroup (ViewKey, SecurityGroupKey) values(" & viewKey & "," & CStr(key) & ")"
                    Try
                        d.ExecNonQuery(CommandType.Text, sql, True)
                    Catch e As Exception
                        appendError("There was an error adding the datasets to the Security Group (1.2)")
                    End Try
                End If
            Next i

        End Sub

        Private Sub updateAssignedRights(ByVal origKey As Long, ByVal key As Long)
            ' get the data array of detailed assignedrights
            Dim data As Array = parms("assignedrights")

            Dim i As Long
            Dim sql As String
            Dim rightKey As Long
            ' NOTE: this procedure has been modified to simply add the new rights
            ' to a temp table. The permissions deletion and restorations has been
            ' taken out of the loop in the calling procedure since we rely on the
            ' use of the grouping query in the tRightTaskAssigned table that gets 
            ' built up in this procedure.

            For i = 0 To data.Length - 1
                If data(i)("SecurityGroupKey") = origKey Then
                    rightKey = u.OverrideBlank(data(i)("RightKey"), 0, "")
                    sql = "Insert #tRightAssigned (RightKey, EntityKey) values(" & rightKey & "," & CStr(key) & ")"
                    Try
                        d.ExecNonQuery(CommandType.Text, sql, True)
                    Catch e As Exception
                        appendError("There was an error adding the rights to the Security Group")
                    End Try
                End If
            Next i

        End Sub

        ''' <summary>
        ''' The companyKey parameter hides the class member of the same name, so the value passed in
        ''' is the one used inside.
        ''' </summary>
        Private Sub updateProjectRequests(ByVal companyKey As Long, ByVal origKey As Long, ByVal key As Long)
            ' get the data array of detailed datasets
            Dim data As Array = parms("projectrequests")

            ' Add New Project Request Access
            Dim sql As String
            Dim requestKey As Long
            Dim entity As String

            ' The delete is limited to the 'tRequestDef' entity, so tracking-form rows for the
            ' same group stay in place.
            If origKey > 0 Then
                sql = "Delete tSecurityAccess Where Entity = 'tRequestDef' and CompanyKey = " & CStr(companyKey) & " and SecurityGroupKey = " & CStr(key)
                Try
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Catch e As Exception
                    appendError("There was an error adding the project requests to the Security Group (1.1)")
                End Try
            End If

            Dim i As Long

            For i = 0 To data.Length - 1
                If data(i)("SecurityGroupKey") = origKey Then
                    requestKey = u.OverrideBlank(data(i)("RequestDefKey"), 0, "")
                    entity = "tRequestDef"
                    ' The entity text must match the delete above and the 'REQUESTDEF' snapshot
                    ' filter, otherwise rows would pile up or be left out of the log.
                    sql = "Insert Into tSecurityAccess (CompanyKey, EntityKey, Entity, SecurityGroupKey) values(" & CStr(companyKey) & "," & requestKey & ",'" & entity & "'," & CStr(key) & ")"
                    Try
                        d.ExecNonQuery(CommandType.Text, sql, True)
                    Catch e As Exception
                        appendError("There was an error adding the project requests to the Security Group (1.2)")
                    End Try
                End If
            Next i

        End Sub

        Private Sub updateTrackingForms(ByVal companyKey As Long, ByVal origKey As Long, ByVal key As Long)
            ' get the data array of detailed datasets
            Dim data As Array = parms("trackingforms")

            ' Add New Form Access
            Dim sql As String
            Dim formKey As Long
            Dim entity As String
            ' The delete is limited to the 'tFormDef' entity, so project-request rows for the same
            ' group stay in place.
            If origKey > 0 Then
                sql = "Delete tSecurityAccess Where Entity = 'tFormDef' and CompanyKey = " & CStr(companyKey) & " and SecurityGroupKey = " & CStr(key)
                Try
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Catch e As Exception
                    appendError("There was an error adding the tracking forms to the Security Group (1.1)")
                End Try
            End If

            Dim i As Long

            For i = 0 To data.Length - 1
                If data(i)("SecurityGroupKey") = origKey Then
                    formKey = u.OverrideBlank(data(i)("FormDefKey"), 0, "")
                    entity = "tFormDef"
                    ' The entity text must match the delete above and the 'FORMDEF' snapshot
                    ' filter.
                    sql = "Insert Into tSecurityAccess (CompanyKey, EntityKey, Entity, SecurityGroupKey) values(" & CStr(companyKey) & "," & formKey & ",'" & entity & "'," & CStr(key) & ")"
                    Try
                        d.ExecNonQuery(CommandType.Text, sql, True)
                    Catch e As Exception
                        appendError("There was an error adding the tracking forms to the Security Group (1.2)")
                    End Try
                End If
            Next i

        End Sub


        Private Sub CreateTablesForLogging()
            Dim dataStp As Array = parms("datasetlist")
            Dim hDataStp As New Hashtable
            Dim sSql As String = ""

            ' Any failure stops the remaining snapshot steps, and only one general error is
            ' reported.
            Try

                ' Create the Before Table

                d.RemoveParameters()
                ' COLLATE DATABASE_DEFAULT lets Description be compared with columns of the
                ' application database even when tempdb has a different collation.
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #DataSetDesc (EntityKey int NULL, Description varchar(1000) COLLATE DATABASE_DEFAULT null)", True)

                d.RemoveParameters()

                For idx As Long = 0 To dataStp.Length - 1
                    Dim viewKey As Long = CLng(u.OverrideBlank(dataStp(idx)("ViewKey"), 0, ""))
                    ' Single quotes are doubled so that a description containing an apostrophe
                    ' still forms a valid string literal.
                    d.ExecNonQuery(CommandType.Text, "INSERT INTO #DataSetDesc SELECT " & CStr(viewKey) & ",'" & Replace(u.OverrideBlank(dataStp(idx)("description"), ""), "'", "''") & "'", True)
                Next


                ' Create the Security Group Settings tmp table
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #SecurityBeforeChanges (Type varchar(10) NULL, GroupKey INT NULL, EntityKey INT NULL)", True)

                sSql = "INSERT INTO #SecurityBeforeChanges (Type, GroupKey, EntityKey) "
                sSql += " SELECT 'RIGHT', ra.EntityKey, ra.RightKey FROM tRightAssigned ra (nolock) "
                sSql += " inner join tRight r on ra.RightKey = r.RightKey "
                sSql += " inner join tSecurityGroup sg on ra.EntityKey = sg.SecurityGroupKey "
                sSql += " where ra.EntityType = 'Security Group' and sg.CompanyKey = " & companyKey

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, sSql, True)

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #SecurityBeforeChanges SELECT 'DATASET', SecurityGroupKey, ViewKey FROM tViewSecurityGroup", True)

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #SecurityBeforeChanges SELECT 'REQUESTDEF', SecurityGroupKey, EntityKey FROM tSecurityAccess WHERE Entity = 'tRequestDef' AND CompanyKey = " & CStr(companyKey), True)

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #SecurityBeforeChanges SELECT 'FORMDEF', SecurityGroupKey, EntityKey from tSecurityAccess WHERE Entity = 'tFormDef' AND CompanyKey = " & CStr(companyKey), True)

            Catch e As Exception
                appendError("There was an error generating the logging tables")
            End Try
        End Sub

    End Class

End Namespace
