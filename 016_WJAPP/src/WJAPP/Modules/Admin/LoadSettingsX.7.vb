' Copies named tables of imported settings into the current company by calling insert helpers.
' Each Load method reads one array of ASObject rows from the shared tables collection and passes
' each row's fields, with null defaults, to an insert helper. It then appends a success line, or
' the caught exception's message, to msbStatus. Projects, tasks, field definitions and field sets
' record old-to-new key pairs in shared maps, so LoadProjects must run before LoadTaskPredecessors
' and RescheduleProjects, and LoadFieldDef before LoadFieldSet for the same entity.
Imports GALTEVIO.Framework
Imports System.Text
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Partial Public Class LoadSettingsX
    Inherits RemoteObjectHandler


#Region "Global Variables to be used"


#End Region

    'Lead Stage
    Protected Sub LoadLeadStage()
        ' The table lookup sits outside the Try, so an exception thrown by the lookup itself
        ' reaches the caller instead of being written to msbStatus.
        Dim dtLeadSource As Array = tables.Item("LeadStage")
        Dim row As ASObject
        Dim lRet As Long
        Try

            Dim i As System.Collections.IEnumerator = dtLeadSource.GetEnumerator()
            While i.MoveNext
                row = i.Current
                ' A null Name becomes "" and a null DisplayOrder becomes 0 before the insert.
                InsertLeadStage(OverrideNull(row.Item("Name"), ""), OverrideNull(row.Item("DisplayOrder"), 0))

            End While
            ' This is reached only when every row inserted without throwing; the first failing row
            ' ends the loop, and the Catch reports the error instead.
            msbStatus.Append("<br>Loaded Lead Stage")

        Catch ex As Exception
            msbStatus.Append("<br>Lead Stage Error:")
            msbStatus.Append(ex.Message)
        End Try

    End Sub
    'Custom menu
    Protected Sub LoadMenu()
        Dim dtMenu As Array = tables.Item("menu")
        Dim row As ASObject
        Try


            Dim i As System.Collections.IEnumerator = dtMenu.GetEnumerator()
            While i.MoveNext
                row = i.Current
                ' The same myCompany command object is reused for every row, so its parameter list
                ' is reset before the row's parameters are added.
                myCompany.RemoveParameters(False)
                ' The row's own keys are not sent: the key parameters are fixed at 0, and the
                ' entity is always SecurityGroup.
                myCompany.AddParameter("@AppMenuKey", 0, 0, 0)
                myCompany.AddParameter("@CompanyKey", companyKey, 0, 0)
                myCompany.AddParameter("@Label", OverrideBlank(row.Item("AltLabel")), 0, 0)
                ' A blank DisplayOrder falls back to 1, and a blank Icon falls back to i-projects
                ' below.
                myCompany.AddParameter("@DisplayOrder", OverrideBlank(row.Item("DisplayOrder"), 1, ""), 0, 0)
                myCompany.AddParameter("@FolderKey", OverrideBlank(row.Item("FolderKey")), 0, 0)
                myCompany.AddParameter("@Entity", "SecurityGroup", 0, 0)
                myCompany.AddParameter("@EntityKey", 0, 0, 0)
                myCompany.AddParameter("@CopyAppMenuKey", 0, 0, 0)
                myCompany.AddParameter("@Icon", OverrideBlank(row.Item("Icon"), "i-projects"), 0, 0)
                ' The action, URL and colour fields go through DBValue instead of OverrideBlank,
                ' so they get no substituted default here.
                myCompany.AddParameter("@ActionID", DBValue(row.Item("ActionID")), 0, 0)
                myCompany.AddParameter("@ActionOptions", DBValue(row.Item("ActionOptions")), 0, 0)
                myCompany.AddParameter("@Url", DBValue(row.Item("Url")), 0, 0)
                myCompany.AddParameter("@IconBGColor", DBValue(row.Item("IconBGColor")), 0, 0)
                myCompany.AddParameter("@IconColor", DBValue(row.Item("IconColor")), 0, 0)
                Dim lMenuKey As Long = myCompany.ExecNonQuery("sptAppMenuUpdate")
            End While
            msbStatus.Append("<br>Loaded Menus")

        Catch ex As Exception
            msbStatus.Append("<br>Menu Error:")
            msbStatus.Append(ex.Message)
        End Try

    End Sub
    '---------------ReportGroup---------
    Protected Sub LoadReportGroups()
        Dim dtReport As Array = tables.Item("ReportGroup")
        Dim row As ASObject
        Dim lRet As Long
        Try

            Dim i As System.Collections.IEnumerator = dtReport.GetEnumerator()
            While i.MoveNext
                row = i.Current
                ' Unlike menus, the source ReportGroupKey is passed on to the insert, with 0 when
                ' it is null.
                InsertReportGroups(OverrideNull(row.Item("ReportGroupKey"), 0), OverrideNull(row.Item("Name"), ""), OverrideNull(row.Item("DisplayOrder"), 0))

            End While
            msbStatus.Append("<br>Loaded Report Groups")

        Catch ex As Exception
            msbStatus.Append("<br>Report Groups Error:")
            msbStatus.Append(ex.Message)
        End Try

    End Sub
    'GL Accounts
    Protected Sub LoadGLAccounts()
        Dim dtAccount As Array = tables.Item("GLAccount")
        Dim row As ASObject
        Dim lRet As Long
        Try

            Dim i As System.Collections.IEnumerator = dtAccount.GetEnumerator()
            While i.MoveNext
                row = i.Current
                ' AccountType is converted with CLng after defaulting to "". A null AccountType
                ' therefore reaches CLng as an empty string, which throws and ends the GL section
                ' in the Catch.
                InsertGLAccount(OverrideNull(row.Item("AccountNumber"), ""), OverrideNull(row.Item("AccountName"), ""), CLng(OverrideNull(row.Item("AccountType"), "")), CInt(OverrideNull(row.Item("Rollup"), 0)), OverrideNull(row.Item("ParentAccountNumber"), ""))

            End While
            msbStatus.Append("<br>Loaded GL Accounts")

        Catch ex As Exception
            msbStatus.Append("<br>Gl Accounts Error:")
            msbStatus.Append(ex.Message)
        End Try

    End Sub

    'TimeRateSheet
    Protected Sub LoadServiceRateSheet()
        Dim dtTimeRate As Array = tables.Item("TimeRateSheet")
        Dim row As ASObject
        Dim lTimeRateSheet As Long
        Try

            Dim i As System.Collections.IEnumerator = dtTimeRate.GetEnumerator()
            While i.MoveNext
                row = i.Current
                ' The insert returns the new rate sheet key. Detail rows are created only for a
                ' positive key and receive only that key, not any field of the row.
                lTimeRateSheet = InsertTimeRateSheet(OverrideNull(row.Item("RateSheetName"), ""))
                If lTimeRateSheet > 0 Then
                    InsertTimeRateSheetDetail(lTimeRateSheet)
                End If
            End While
            msbStatus.Append("<br>Loaded Service rate Sheet")

        Catch ex As Exception
            msbStatus.Append("<br>Loaded service rate Sheet Error:")
            msbStatus.Append(ex.Message)
        End Try

    End Sub


    'Projects
    Protected Sub LoadProjects()

        'adds projects to import project tasks

        Dim dtProjects As Array = tables.Item("Project")
        ' The whole Task table is scanned again for each project, picking out the rows whose
        ' ProjectKey matches the current project.
        Dim dtTasks As Array = tables.Item("Task")
        Dim row As ASObject
        Dim lProjectKey As Long
        Dim lNewProjectKey As Long
        Dim lNewTaskKey As Long
        Dim lOldTaskKey As Long
        Dim rowTasks As ASObject
        Dim sProjecName As String = ""
        Try

            Dim i As System.Collections.IEnumerator = dtProjects.GetEnumerator()
            While i.MoveNext
                row = i.Current
                ' The source ProjectKey is kept so that tasks can be matched to this project and
                ' the old key mapped to the new one.
                lProjectKey = CLng(row("ProjectKey"))
                ' The name is kept only for the final status line, which therefore names the last
                ' project read, whether or not it imported.
                sProjecName = OverrideNull(GetField(row, "ProjectName", True), "")
                lNewProjectKey = InsertProject(OverrideNull(GetField(row, "ProjectName", True), ""), OverrideNull(GetField(row, "ProjectNumber", True), ""), OverrideNull(GetField(row, "ProjectTypeName", True), ""), CInt(OverrideNull(GetField(row, "GetRateFrom", False), 0)), OverrideNull(GetField(row, "HourlyRate", True), 0, 2), CInt(OverrideNull(GetField(row, "OverrideRate", True), 0)), CInt(OverrideNull(GetField(row, "NonBillable", False), 0)), OverrideNull(GetField(row, "StartDate", True), ""), "", CInt(OverrideNull(GetField(row, "WorkMon", False), 0)), CInt(OverrideNull(GetField(row, "WorkTue", False), 0)), CInt(OverrideNull(GetField(row, "WorkWed", False), 0)), CInt(OverrideNull(GetField(row, "WorkThur", False), 0)), CInt(OverrideNull(GetField(row, "WorkFri", False), 0)), CInt(OverrideNull(GetField(row, "WorkSat", False), 0)), CInt(OverrideNull(GetField(row, "WorkSun", False), 0)))
                If lNewProjectKey > 0 Then
                    ' This records the old-to-new project key for RescheduleProjects. A duplicate
                    ' source ProjectKey makes Add throw, which ends the section.
                    mhProjects.Add(lProjectKey, lNewProjectKey)
                    Dim j As System.Collections.IEnumerator = dtTasks.GetEnumerator()
                    While j.MoveNext
                        rowTasks = j.Current
                        ' Tasks are matched to the project by the old key. Tasks of a project
                        ' whose insert returned a non-positive key are never inserted.
                        If rowTasks("ProjectKey") = lProjectKey Then
                            lOldTaskKey = CLng(rowTasks("TaskKey"))
                            'add support for hourly rate, markup, showdescon est, taxable, taxable2
                            'also add new fields that cant be add during impor
                            lNewTaskKey = InsertTask(OverrideNull(GetField(row, "ProjectNumber", True), ""), OverrideNull(GetField(rowTasks, "TaskID", True), ""), OverrideNull(GetField(rowTasks, "TaskName", True), ""), "", CInt(OverrideNull(GetField(rowTasks, "TaskType", False), 0)), OverrideNull(GetField(rowTasks, "SummaryTaskID", True), ""), OverrideNull(GetField(rowTasks, "HourlyRate", True), 0), OverrideNull(GetField(rowTasks, "Markup", False), 0), CInt(OverrideNull(GetField(rowTasks, "ShowDescOnEst", False), 0)), CInt(OverrideNull(GetField(rowTasks, "Taxable", False), 0)), CInt(OverrideNull(GetField(rowTasks, "Taxable2", False), 0)), OverrideNull(GetField(rowTasks, "WorkTypeID", True), ""), OverrideNull(GetField(rowTasks, "BaseStart", True), ""), OverrideNull(GetField(rowTasks, "BaseComplete", True), ""), OverrideNull(GetField(rowTasks, "PlanStart", True), ""), OverrideNull(GetField(rowTasks, "PlanComplete", True), ""), OverrideNull(GetField(rowTasks, "PlanDuration", True), 0), OverrideNull(GetField(rowTasks, "ActStart", True), ""), OverrideNull(GetField(rowTasks, "ActComplete", True), ""), CInt(OverrideNull(GetField(rowTasks, "PercComp", False), 0)), CInt(OverrideNull(GetField(rowTasks, "TaskConstraint", False), 0)), CInt(OverrideNull(GetField(rowTasks, "ScheduleTask", False), 0)), CInt(OverrideNull(GetField(rowTasks, "MoneyTask", False), 0)), OverrideNull(GetField(rowTasks, "BudgetTaskID", True), ""), CInt(OverrideNull(GetField(rowTasks, "TrackBudget", False), 0)), CInt(OverrideNull(GetField(rowTasks, "HideFromClient", False), 0)), CInt(OverrideNull(GetField(rowTasks, "AllowAnyone", False), 0)), OverrideNull(GetField(rowTasks, "ConstraintDate", False), ""), CInt(OverrideNull(GetField(rowTasks, "WorkAnyDay", False), 0)), CInt(OverrideNull(GetField(rowTasks, "ProjectOrder", False), 0)), CInt(OverrideNull(GetField(rowTasks, "DisplayOrder", False), 0)), CInt(OverrideNull(GetField(rowTasks, "TaskLevel", False), 0)), OverrideNull(GetField(rowTasks, "TaskPriorityKey", False), 0), CInt(OverrideNull(GetField(rowTasks, "PercCompSeparate", False), 0)))
                            If lNewTaskKey > 0 Then
                                ' The old-to-new task map is what LoadTaskPredecessors uses to
                                ' translate both ends of each link.
                                mhTasks.Add(lOldTaskKey, lNewTaskKey)
                            End If
                        End If
                    End While
                Else
                    'if lNewProjectKey is not > 0 then error found
                    Select Case lNewProjectKey
                        Case -1
                            msbStatus.Append("<br>A project could not be imported because the project number already exists")
                        Case -2
                            msbStatus.Append("<br>A project could not be imported because the project status could not be found")
                        Case -7
                            msbStatus.Append("<br>A project could not be imported because the project billing status could not be found")
                        Case -8
                            msbStatus.Append("<br>A project could not be imported because the project type could not be found")
                        Case Else
                            msbStatus.Append("<br>A project could not be imported, error: " & lNewProjectKey)
                    End Select
                End If
            End While
            ' This runs once, after all projects, not once per project.
            msbStatus.Append("<br>Loaded Project " & sProjecName)

        Catch ex As Exception
            msbStatus.Append("<br>Projects Error:")
            msbStatus.Append(ex.Message)
        End Try

    End Sub

    'Task predecssors
    Protected Sub LoadTaskPredecessors()
        Dim dtPred As Array = tables.Item("TaskPredecessor")
        Dim row As ASObject
        Dim lOldTaskKey As Long
        Dim lNewTaskKey As Long
        Dim lPredecessorKey As Long
        Dim ltmpKey As Long
        Try

            Dim i As System.Collections.IEnumerator = dtPred.GetEnumerator()
            While i.MoveNext
                row = i.Current
                lOldTaskKey = CLng(row.Item("TaskKey"))
                lPredecessorKey = CLng(row.Item("PredecessorKey"))
                ' Both keys are reset on each row so that an unmapped key cannot reuse the value
                ' from the previous row.
                lNewTaskKey = 0
                ltmpKey = 0
                If mhTasks.ContainsKey(lOldTaskKey) Then lNewTaskKey = mhTasks.Item(lOldTaskKey)
                If mhTasks.ContainsKey(lPredecessorKey) Then ltmpKey = mhTasks.Item(lPredecessorKey)
                ' A link is inserted only when both tasks were imported. For example, TaskKey 10
                ' and PredecessorKey 7 with mhTasks holding 10→501 and 7→498 gives
                ' InsertTaskPredecessor(501, 498, Type, Lag). If either key is missing, the row is
                ' skipped without any message.
                If lNewTaskKey > 0 And ltmpKey > 0 Then
                    InsertTaskPredecessor(lNewTaskKey, ltmpKey, OverrideNull(row.Item("Type"), ""), OverrideNull(row.Item("Lag"), 0))
                End If
            End While
            msbStatus.Append("<br>Loaded Task Predecessors")

        Catch ex As Exception
            msbStatus.Append("<br>Task Predecessors Error:")
            msbStatus.Append(ex.Message)
        End Try
    End Sub
    'Reschedule all projects
    Protected Sub RescheduleProjects()
        Dim di As IDictionaryEnumerator = mhProjects.GetEnumerator()

        ' With no imported projects there is nothing to reschedule, so the method returns before
        ' walking the map.
        If mhProjects.Count = 0 Then
            Exit Sub
        End If
        Dim _lNewProjectKey As Long
        While di.MoveNext
            _lNewProjectKey = CLng(di.Value)
            ' Each new project key is rescheduled with the shared automationList. There is no Try
            ' here, so an exception from RescheduleProject reaches the caller and stops the
            ' remaining projects.
            RescheduleProject(_lNewProjectKey, 0, automationList, False)
        End While

    End Sub
    '---------------Skills---------
    Protected Sub LoadSkills()
        Dim dtSkills As Array = tables.Item("Skill")
        Dim row As ASObject
        Dim lRet As Long
        Dim sSkill As String = ""
        Dim lSkillKey As Long
        Try

            Dim i As System.Collections.IEnumerator = dtSkills.GetEnumerator()
            While i.MoveNext
                row = i.Current
                ' Skill rows are expected to be grouped by SkillName. Consecutive rows with the
                ' same name share one InsertSkill call, and a name that reappears later is
                ' inserted again. For example, rows (A,x),(A,y),(B,z) call InsertSkill twice. A
                ' blank name on the first row matches the initial "", so no skill is inserted and
                ' lSkillKey stays 0.
                If Not sSkill = OverrideNull(row.Item("SkillName"), "") Then
                    sSkill = OverrideNull(row.Item("SkillName"), "")
                    lSkillKey = InsertSkill(sSkill)
                End If
                ' lSkillKey carries over from the last inserted skill, so specialties are skipped
                ' for every row in a group whose skill insert returned a non-positive key.
                If lSkillKey > 0 Then InsertSpecialty(lSkillKey, OverrideNull(row.Item("SpecialtyName"), ""))
            End While
            msbStatus.Append("<br>Loaded Skills")

        Catch ex As Exception
            msbStatus.Append("<br>Skills Error: ")
            msbStatus.Append(ex.Message)
        End Try

    End Sub

    '---------------Fielddefs---------
    Protected Sub LoadFieldDef(ByVal sAssociatedEntity As String)
        ' The table name is built from the entity. For example, an entity of Project reads the
        ' table FieldDefProject.
        Dim dtFieldDef As Array = tables.Item("FieldDef" & sAssociatedEntity)
        Dim row As ASObject
        Dim lNewFieldDefKey As Long
        Dim lFieldDefKey As Long
        Try

            Dim i As System.Collections.IEnumerator = dtFieldDef.GetEnumerator()
            While i.MoveNext
                row = i.Current
                lNewFieldDefKey = InsertFieldDef(companyKey, sAssociatedEntity, OverrideNull(row.Item("FieldName"), ""), OverrideNull(row.Item("Description"), ""), CInt(OverrideNull(row.Item("DisplayType"), 0)), OverrideNull(row.Item("Caption"), ""), OverrideNull(row.Item("Hint"), ""), OverrideNull(row.Item("Size"), 0), OverrideNull(row.Item("MinSize"), 0), OverrideNull(row.Item("MaxSize"), 0), OverrideNull(row.Item("TextRows"), 0), OverrideNull(row.Item("ValueList"), ""), CInt(OverrideNull(row.Item("Required"), 0)), CInt(OverrideNull(row.Item("Active"), 0)), CInt(OverrideNull(row.Item("OnlyAuthorEdit"), 0)))
                ' The source FieldDefKey is read after the insert. A null key becomes 0.
                lFieldDefKey = OverrideNull(row.Item("FieldDefKey"), 0)
                'add the fields to dictionary
                If Not mhFieldDefs.ContainsKey(lFieldDefKey) And lNewFieldDefKey > 0 Then
                    mhFieldDefs.Add(lFieldDefKey, lNewFieldDefKey)
                End If
            End While
            msbStatus.Append("<br>Loaded Field Definitions for " & sAssociatedEntity)

        Catch ex As Exception
            msbStatus.Append("<br>Field Definitions for " & sAssociatedEntity & " Error: ")
            msbStatus.Append(ex.Message)
        End Try
    End Sub
    '---------------Fieldsets---------
    Protected Sub LoadFieldSet(ByVal sAssociatedEntity As String)
        Dim dtFieldSet As Array = tables.Item("FieldSet" & sAssociatedEntity)
        Dim row As ASObject
        Dim lNewFieldDefKey As Long
        Dim lFieldDefKey As Long
        ' The key starts at -1, so the first row always differs from it and creates a field set,
        ' unless its key is itself -1.
        Dim lFieldSetKey As Long = -1
        Dim lNewFieldSetKey As Long = 0
        Try

            'read field sets
            Dim i As System.Collections.IEnumerator = dtFieldSet.GetEnumerator()
            While i.MoveNext
                row = i.Current
                'insert the parent fieldset if a different fieldsetkey
                'fieldsets are ordered in the array so the field sets for each field rset come just one after the other
                If lFieldSetKey <> OverrideNull(row.Item("FieldSetKey"), 0) Then
                    lFieldSetKey = OverrideNull(row.Item("FieldSetKey"), 0)
                    lNewFieldSetKey = InsertFieldSet(companyKey, sAssociatedEntity, OverrideNull(row.Item("FieldSetName"), ""))
                    If Not mhFieldSets.ContainsKey(lFieldSetKey) And lNewFieldSetKey > 0 Then
                        mhFieldSets.Add(lFieldSetKey, lNewFieldSetKey)
                    End If
                End If
                lFieldDefKey = OverrideNull(row.Item("FieldDefKey"), 0)
                ' This depends on LoadFieldDef having already run for this entity, so that the old
                ' definition key has a mapped new key.
                lNewFieldDefKey = mhFieldDefs.Item(lFieldDefKey)
                ' A field is attached only when both the current set and the mapped definition
                ' have positive new keys. Rows under a set whose insert failed are skipped.
                If lNewFieldSetKey > 0 And lNewFieldDefKey > 0 Then
                    InsertFieldSetField(lNewFieldSetKey, lNewFieldDefKey, OverrideNull(row.Item("DisplayOrder"), 0))
                End If

            End While
            msbStatus.Append("<br>Loaded Field Sets for " & sAssociatedEntity)

        Catch ex As Exception
            msbStatus.Append("<br>Field Sets for " & sAssociatedEntity & " Error: ")
            msbStatus.Append(ex.Message)
        End Try
    End Sub
End Class
End Namespace
