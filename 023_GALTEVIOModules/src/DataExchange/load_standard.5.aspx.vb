' Copies setup data from the tables of the shared DataSet gDS into the database for the current
' company through insert helpers, and appends one HTML status or error line per loader to
' msbStatus. Loaders that create parent records store old-to-new key pairs in the shared maps
' mhProjects, mhTasks, mhFieldDefs and mhFieldSets so that later loaders can translate keys from
' the source data. This sets the call order: LoadProjects before LoadTaskPredecessors and
' RescheduleProjects, LoadFieldDef before LoadFieldSet, and LoadFieldSet before LoadPOTypes. Most
' loaders catch any exception, record its message, and skip the remaining rows of that table while
' keeping the rows already inserted. The lower helpers build stored-procedure parameters on
' moDBUtility and, where they return a value, read the new identity back.
Imports System.Text


Namespace DataExchange
	Partial Public Class load_standard
    Inherits GALTEVIO.Framework.Page

		''' <summary>
		''' Sends each GLAccount row to InsertGLAccount, with missing values replaced by empty text
		''' or 0 through OverrideNull. The returned value is ignored, so an account the insert
		''' rejects produces no status line.
		''' </summary>
		Protected Sub LoadGLAccounts()
			Dim dt As DataTable
			Dim dr As DataRow

			dt = gDS.Tables("GLAccount")

			Try
				For Each dr In dt.Rows


                    ' The parent is passed as an account number, not as a key, so no old-to-new
                    ' key map is needed for GL accounts.
                    InsertGLAccount(OverrideNull(dr.Item("AccountNumber"), ""), _
                              OverrideNull(dr.Item("AccountName"), ""), _
                              OverrideNull(dr.Item("AccountType"), ""), _
                              OverrideNull(dr.Item("Rollup"), 0), _
                              OverrideNull(dr.Item("ParentAccountNumber"), ""))

				Next
				' Reached only when no row threw; otherwise the catch writes the error line
				' instead, and rows after the failing one are not loaded.
				msbStatus.Append("<br>Loaded GL Accounts")
            Catch ex As Exception
                With msbStatus
                    .Append("<br>Gl Accounts Error:")
                    .Append(ex.Message)
                End With
            End Try
		End Sub
		''' <summary>
		''' Creates one rate sheet per TimeRateSheet row by name, then fills its details through
		''' InsertTimeRateSheetDetail using only the new key. A key of 0 or less skips the details
		''' without any message.
		''' </summary>
		Protected Sub LoadServiceRateSheet()
			Dim dt As DataTable
            Dim dr As DataRow
            Dim lRatesheetKey As Long

			dt = gDS.Tables("TimeRateSheet")

			Try
				For Each dr In dt.Rows

                    lRatesheetKey = InsertTimeRateSheet(OverrideNull(dr.Item("RateSheetName"), ""))
                    If lRatesheetKey > 0 Then
                        InsertTimeRateSheetDetail(lRatesheetKey)
                    End If
                Next
                msbStatus.Append("<br>Loaded Service rate Sheet")
            Catch ex As Exception
                With msbStatus
                    .Append("<br>Loaded service rate Sheet Error:")
                    .Append(ex.Message)
                End With
            End Try
		End Sub
		''' <summary>
		''' Two-level load: for each Project row it inserts the project and maps the old ProjectKey
		''' to the new one in mhProjects. It then selects that project's rows from the Task table by
		''' the old key and inserts them, mapping old TaskKey values into mhTasks for
		''' LoadTaskPredecessors. A rejected project gets a status line explaining the return code,
		''' and its tasks are skipped.
		''' </summary>
		Protected Sub LoadProjects()
			Dim sFilter As String
			Dim dt As DataTable
            Dim dtTask As DataTable
			Dim dr As DataRow
            Dim drTask() As DataRow
			Dim drTaskItem As DataRow
			Dim lProjectKey As Long
			Dim lTaskKey As Long
			Dim lProjectKeyOld As Long
			Dim lTaskKeyOld As Long
			
			dt = gDS.Tables("Project")
            dtTask = gDS.Tables("Task")

            Try
                For Each dr In dt.Rows
                    ' Assigned straight from the row without OverrideNull, so a null ProjectKey
                    ' throws, and the catch below then ends the whole project and task load.
                    lProjectKeyOld = dr.Item("ProjectKey")

                    ' The ninth argument is always an empty string, and the seven Work flags
                    ' default to 0 when the column is missing or null.
                    lProjectKey = InsertProject( _
                                OverrideNull(GetField(dr, "ProjectName", True), ""), _
                                OverrideNull(GetField(dr, "ProjectNumber", True), ""), _
                                OverrideNull(GetField(dr, "ProjectTypeName", True), ""), _
                                OverrideNull(GetField(dr, "GetRateFrom", False), 0), _
                                OverrideNull(GetField(dr, "HourlyRate", True), 0.0, 2), _
                                OverrideNull(GetField(dr, "OverrideRate", True), 0), _
                                OverrideNull(GetField(dr, "NonBillable", False), 0), _
                                OverrideNull(GetField(dr, "StartDate", True), ""), _
                                "", _
                                OverrideNull(GetField(dr, "WorkMon", False), 0), _
                                OverrideNull(GetField(dr, "WorkTue", False), 0), _
                                OverrideNull(GetField(dr, "WorkWed", False), 0), _
                                OverrideNull(GetField(dr, "WorkThur", False), 0), _
                                OverrideNull(GetField(dr, "WorkFri", False), 0), _
                                OverrideNull(GetField(dr, "WorkSat", False), 0), _
                                OverrideNull(GetField(dr, "WorkSun", False), 0))


                    If lProjectKey > 0 Then
                        'store key so tasks can use it
                        mhProjects.Add(lProjectKeyOld, lProjectKey)

                        ' The old key is concatenated into the filter text, so an old key of 42
                        ' gives "ProjectKey = 42".
                        sFilter = "ProjectKey = " & lProjectKeyOld
                        ' Sorting on SummaryTaskKey and then TaskKey fixes the order in which the
                        ' tasks are inserted. Each task names its summary by the text
                        ' SummaryTaskID rather than by a mapped key.
                        drTask = dtTask.Select(sFilter, " SummaryTaskKey, TaskKey")


                        For Each drTaskItem In drTask
                            lTaskKeyOld = drTaskItem.Item("TaskKey")
                            ' Tasks are tied to their project by the ProjectNumber of the parent
                            ' row dr, not by the new project key. The fourth argument is always an
                            ' empty string.
                            lTaskKey = InsertTask( _
                                OverrideNull(GetField(dr, "ProjectNumber", True), ""), _
                                OverrideNull(GetField(drTaskItem, "TaskID", True), ""), _
                                OverrideNull(GetField(drTaskItem, "TaskName", True), ""), _
                                "", _
                                OverrideNull(GetField(drTaskItem, "TaskType", False), 0), _
                                OverrideNull(GetField(drTaskItem, "SummaryTaskID", True), ""), _
                                OverrideNull(GetField(drTaskItem, "HourlyRate", True), 0), _
                                OverrideNull(GetField(drTaskItem, "Markup", False), 0), _
                                OverrideNull(GetField(drTaskItem, "ShowDescOnEst", False), 0), _
                                OverrideNull(GetField(drTaskItem, "Taxable", False), 0), _
                                OverrideNull(GetField(drTaskItem, "Taxable2", False), 0), _
                                OverrideNull(GetField(drTaskItem, "WorkTypeID", True), ""), _
                                OverrideNull(GetField(drTaskItem, "BaseStart", True), ""), _
                                OverrideNull(GetField(drTaskItem, "BaseComplete", True), ""), _
                                OverrideNull(GetField(drTaskItem, "PlanStart", True), ""), _
                                OverrideNull(GetField(drTaskItem, "PlanComplete", True), ""), _
                                OverrideNull(GetField(drTaskItem, "PlanDuration", True), 0), _
                                OverrideNull(GetField(drTaskItem, "ActStart", True), ""), _
                                OverrideNull(GetField(drTaskItem, "ActComplete", True), ""), _
                                OverrideNull(GetField(drTaskItem, "PercComp", False), 0), _
                                OverrideNull(GetField(drTaskItem, "TaskConstraint", False), 0), _
                                OverrideNull(GetField(drTaskItem, "ScheduleTask", False), 0), _
                                OverrideNull(GetField(drTaskItem, "MoneyTask", False), 0), _
                                OverrideNull(GetField(drTaskItem, "BudgetTaskID", True), ""), _
                                OverrideNull(GetField(drTaskItem, "TrackBudget", False), 0), _
                                OverrideNull(GetField(drTaskItem, "HideFromClient", False), 0), _
                                OverrideNull(GetField(drTaskItem, "AllowAnyone", False), 0), _
                                OverrideNull(GetField(drTaskItem, "ConstraintDate", False), ""), _
                                OverrideNull(GetField(drTaskItem, "WorkAnyDay", False), 0), _
                                OverrideNull(GetField(drTaskItem, "ProjectOrder", False), 0), _
                                OverrideNull(GetField(drTaskItem, "DisplayOrder", False), 0), _
                                OverrideNull(GetField(drTaskItem, "TaskLevel", False), 0), _
                                OverrideNull(GetField(drTaskItem, "Priority", False), 0), _
                                OverrideNull(GetField(drTaskItem, "PercCompSeparate", False), 0))

                            ' Only tasks that were inserted get a mapping, so later predecessor
                            ' rows that point at a rejected task are dropped. A repeated old
                            ' TaskKey makes Add throw.
                            If lTaskKey > 0 Then
                                'store key so tasks can use it
                                mhTasks.Add(lTaskKeyOld, lTaskKey)
                            End If
                        Next

                    Else
                        ' there is a problem with this project
                        Select Case lProjectKey
                            ' Codes -8, -7, -2 and -1 have their own messages. Any other value of
                            ' 0 or less, such as -3, goes to Case Else and is shown as a number.
                            Case -8
                                msbStatus.Append("<br>A project could not be imported because the project type could not be found")
                            Case -7
                                msbStatus.Append("<br>A project could not be imported because the project billing status could not be found")
                            Case -2
                                msbStatus.Append("<br>A project could not be imported because the project status could not be found")
                            Case -1
                                msbStatus.Append("<br>A project could not be imported because the project number already exists")
                            Case Else
                                msbStatus.Append("<br>A project could not be imported, error: " & lProjectKey)
                        End Select

                    End If
                Next
                ' Appended even when some projects were rejected; their messages come before this
                ' line.
                msbStatus.Append("<br>Loaded Projects, Tasks")
            Catch ex As Exception
                With msbStatus
                    .Append("<br>Projects Error:")
                    .Append(ex.Message)
                End With
            End Try
        End Sub
		''' <summary>
		''' Translates both ends of each TaskPredecessor row through mhTasks and inserts the link
		''' only when both old keys map to new keys. For example, if TaskKey 10 maps to 501 but
		''' PredecessorKey 9 is not in the map, nothing is inserted. Depends on LoadProjects having
		''' filled mhTasks earlier in the same request.
		''' </summary>
		Protected Sub LoadTaskPredecessors()
			Dim dt As DataTable
			Dim dr As DataRow
            Dim lTaskKey As Long
            Dim lPredecessorKey As Long
            Dim lTaskKeyActual As Long
            Dim lPredecessorKeyActual As Long


            dt = gDS.Tables("TaskPredecessor")

			Try
                For Each dr In dt.Rows
                    lTaskKey = dr.Item("TaskKey")
                    lPredecessorKey = dr.Item("PredecessorKey")
                    ' Reset on every row so that a key found for the previous row cannot carry
                    ' over when this row's lookup fails.
                    lTaskKeyActual = 0
                    lPredecessorKeyActual = 0

                    If mhTasks.ContainsKey(lTaskKey) Then
                        lTaskKeyActual = mhTasks(lTaskKey)
                    End If

                    If mhTasks.ContainsKey(lPredecessorKey) Then
                        lPredecessorKeyActual = mhTasks(lPredecessorKey)
                    End If

                    ' Both comparisons are plain values, so And evaluating both sides has no side
                    ' effects here.
                    If (lTaskKeyActual > 0) And (lPredecessorKeyActual > 0) Then
                        InsertTaskPredecessor(lTaskKeyActual, lPredecessorKeyActual, OverrideNull(dr.Item("Type"), ""), OverrideNull(dr.Item("Lag"), 0))
                    End If
                Next
                msbStatus.Append("<br>Loaded Task Predecessors")
            Catch ex As Exception
                With msbStatus
                    .Append("<br>Task Predecessors Error:")
                    .Append(ex.Message)
                End With
            End Try
		End Sub
		''' <summary>
		''' Passes each new project key (the map's Value, not the old Key) to f.RescheduleProject,
		''' in the map's enumeration order. There is no Try here, so an exception reaches the
		''' caller.
		''' </summary>
		Protected Sub RescheduleProjects()
			Dim oEnumerator As IDictionaryEnumerator
			Dim lProjectKey As Long

			oEnumerator = mhProjects.GetEnumerator

			If mhProjects.Count = 0 Then
				Exit Sub
			End If

			Do While oEnumerator.MoveNext
				lProjectKey = oEnumerator.Value
                f.RescheduleProject(lProjectKey, s, False, False)
            Loop
        End Sub
		''' <summary>
		''' Expects rows grouped by SkillName: a skill is inserted only when the name differs from
		''' the previous row's, and each row then adds its specialty under the current skill key.
		''' The table is not sorted here, so the rows (A,x), (A,y), (B,z), (A,w) insert skill A
		''' twice.
		''' </summary>
		Protected Sub LoadSkills()
			Dim dt As DataTable
            Dim dr As DataRow
            Dim sSkill As String = ""
            Dim lSkillKey As Long

			dt = gDS.Tables("Skill")

            Try
                For Each dr In dt.Rows

                    ' sSkill starts empty, so a leading row with an empty SkillName inserts no
                    ' skill, and lSkillKey keeps its default of 0.
                    If sSkill <> OverrideNull(dr.Item("SkillName"), "") Then
                        sSkill = OverrideNull(dr.Item("SkillName"), "")
                        lSkillKey = InsertSkill(sSkill)
                    End If

                    ' When the skill insert returns 0 or less, every specialty in that group is
                    ' skipped.
                    If lSkillKey > 0 Then
                        InsertSpecialty(lSkillKey, OverrideNull(dr.Item("SpecialtyName"), ""))
                    End If

                Next
                msbStatus.Append("<br>Loaded Skills")
            Catch ex As Exception
                With msbStatus
                    .Append("<br>Skills Error: ")
                    .Append(ex.Message)
                End With
            End Try
        End Sub
		''' <summary>
		''' Reads the table whose name is "FieldDef" followed by the entity, so entity "X" reads
		''' "FieldDefX". It inserts each definition for mlCompanyKey and records old FieldDefKey to
		''' new key in mhFieldDefs for LoadFieldSet.
		''' </summary>
		Protected Sub LoadFieldDef(ByVal sAssociatedEntity As String)
			Dim dt As DataTable
			Dim dr As DataRow
			Dim lFieldDefKeyOld As Long
            Dim lFieldDefKeyNew As Long

            dt = gDS.Tables("FieldDef" & sAssociatedEntity)

            Try
                For Each dr In dt.Rows

                    lFieldDefKeyNew = InsertFieldDef(mlCompanyKey, sAssociatedEntity, OverrideNull(dr.Item("FieldName"), ""), _
                                                        OverrideNull(dr.Item("Description"), ""), _
                                                        OverrideNull(dr.Item("DisplayType"), 0), _
                                                        OverrideNull(dr.Item("Caption"), ""), _
                                                        OverrideNull(dr.Item("Hint"), ""), _
                                                        OverrideNull(dr.Item("Size"), 0), _
                                                        OverrideNull(dr.Item("MinSize"), 0), _
                                                        OverrideNull(dr.Item("MaxSize"), 0), _
                                                        OverrideNull(dr.Item("TextRows"), 0), _
                                                        OverrideNull(dr.Item("ValueList"), ""), _
                                                        OverrideNull(dr.Item("Required"), 0), _
                                                        OverrideNull(dr.Item("Active"), 0), _
                                                        OverrideNull(dr.Item("OnlyAuthorEdit"), 0))

                    lFieldDefKeyOld = OverrideNull(dr.Item("FieldDefKey"), 0)
                    ' The map is shared by every entity's call, so when an old key repeats, even
                    ' across entities, the first new key is kept. A null old key becomes 0 and is
                    ' mapped like any other key.
                    If mhFieldDefs.ContainsKey(lFieldDefKeyOld) = False And lFieldDefKeyNew > 0 Then
                        'store key so that Field Set Field can use it
                        mhFieldDefs.Add(lFieldDefKeyOld, lFieldDefKeyNew)
                    End If

                Next
                msbStatus.Append("<br>Loaded Field Definitions for " & sAssociatedEntity)
            Catch ex As Exception
                With msbStatus
                    .Append("<br>Field Definitions for " & sAssociatedEntity & " Error: ")
                    .Append(ex.Message)
                End With
            End Try
        End Sub
		''' <summary>
		''' Each row links one field definition to one field set. Rows are sorted by FieldSetKey so
		''' that the rows of a set are adjacent, and a new set is inserted whenever that key
		''' changes. Each row's field is then added to the current set through the mhFieldDefs
		''' translation, so LoadFieldDef for the same entity must run first.
		''' </summary>
		Protected Sub LoadFieldSet(ByVal sAssociatedEntity As String)
			Dim dt As DataTable
			Dim dr As DataRow
			Dim lFieldSetKeyOld As Long
			Dim lFieldSetKeyNew As Long
			Dim lFieldDefKeyOld As Long
			Dim lFieldDefKeyNew As Long
			Dim dv As DataView

			dt = gDS.Tables("FieldSet" & sAssociatedEntity)

			' Setting Sort only orders the view, not dt.Rows. ToTable copies the rows in sorted
			' order so that the loop below sees them grouped.
			dv = dt.DefaultView
			dv.Sort = "FieldSetKey"
			dt = dv.ToTable

			' Starting at -1 makes the first row always start a new set unless its own key is -1.
			lFieldSetKeyOld = -1

            Try
                For Each dr In dt.Rows

                    If lFieldSetKeyOld <> OverrideNull(dr.Item("FieldSetKey"), 0) Then
                        lFieldSetKeyOld = OverrideNull(dr.Item("FieldSetKey"), 0)
                        lFieldSetKeyNew = InsertFieldSet(mlCompanyKey, sAssociatedEntity, OverrideNull(dr.Item("FieldSetName"), ""))
                        ' The first new key is kept for a repeated old set key, and mhFieldSets is
                        ' shared across entities for LoadPOTypes.
                        If mhFieldSets.ContainsKey(lFieldSetKeyOld) = False And lFieldSetKeyNew > 0 Then
                            'store key so that PO types can use it
                            mhFieldSets.Add(lFieldSetKeyOld, lFieldSetKeyNew)
                        End If
                    End If

                    lFieldDefKeyOld = OverrideNull(dr.Item("FieldDefKey"), 0)
                    lFieldDefKeyNew = mhFieldDefs.Item(lFieldDefKeyOld)
                    ' When the set insert failed, lFieldSetKeyNew stays 0 or less for all of that
                    ' set's rows, so none of its fields are linked.
                    If (lFieldSetKeyNew > 0) And (lFieldDefKeyNew > 0) Then
                        InsertFieldSetField(lFieldSetKeyNew, lFieldDefKeyNew, OverrideNull(dr.Item("DisplayOrder"), 0))
                    End If
                Next
                msbStatus.Append("<br>Loaded Field Sets for " & sAssociatedEntity)
            Catch ex As Exception
                With msbStatus
                    .Append("<br>Field Sets for " & sAssociatedEntity & " Error: ")
                    .Append(ex.Message)
                End With
            End Try
        End Sub
		''' <summary>
		''' Translates the header and detail field set keys through mhFieldSets before inserting
		''' each PO type. An old key of 0 or null becomes 0, meaning no set. InsertPOType's result
		''' is ignored.
		''' </summary>
		Protected Sub LoadPOTypes()
			Dim dt As DataTable
			Dim dr As DataRow

			Dim lFieldSetKeyHeaderOld As Long
			Dim lFieldSetKeyHeader As Long
			Dim lFieldSetKeyDetailOld As Long
			Dim lFieldSetKeyDetail As Long
			Dim sTypeName As String
			Dim sDesc As String

			dt = gDS.Tables("POTypes")

			Try
				For Each dr In dt.Rows

                    lFieldSetKeyHeaderOld = OverrideNull(dr.Item("HeaderFieldSetKey"), 0)
                    If lFieldSetKeyHeaderOld > 0 Then
                        lFieldSetKeyHeader = mhFieldSets.Item(lFieldSetKeyHeaderOld)
                    Else
                        lFieldSetKeyHeader = 0
                    End If

                    lFieldSetKeyDetailOld = OverrideNull(dr.Item("DetailFieldSetKey"), 0)
                    If lFieldSetKeyDetailOld > 0 Then
                        lFieldSetKeyDetail = mhFieldSets.Item(lFieldSetKeyDetailOld)
                    Else
                        lFieldSetKeyDetail = 0
                    End If

                    sTypeName = OverrideNull(dr.Item("PurchaseOrderTypeName"), "")
                    sDesc = OverrideNull(dr.Item("Description"), "")
                    InsertPOType(mlCompanyKey, sTypeName, sDesc, lFieldSetKeyHeader, lFieldSetKeyDetail)


                Next
                msbStatus.Append("<br>Loaded PO Types ")
            Catch ex As Exception
                With msbStatus
                    .Append("<br>PO Types Error: ")
                    .Append(ex.Message)
                End With
            End Try
        End Sub
		''' <summary>
		''' Replaces the company's customized terms: all existing rows are deleted first, then each
		''' StringCompany row is inserted.
		''' </summary>
		Protected Sub LoadStringCompany()
			Dim dt As DataTable
			Dim dr As DataRow
			Dim sID As String
			Dim sSingular As String
			Dim sPlural As String
			Dim sDropDown As String

			dt = gDS.Tables("StringCompany")

			moDBUtility.RemoveParameters(False)
            d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)

			' Runs outside the Try, so a failing delete reaches the caller. If an insert fails
			' later, the delete stays in effect and only the rows before the failure are present.
			moDBUtility.ExecNonQuery("sptStringCompanyDeleteAll")


			Try
				For Each dr In dt.Rows
                    sID = OverrideNull(dr.Item("StringID"), "")
                    sSingular = OverrideNull(dr.Item("StringSingular"), "")
                    sPlural = OverrideNull(dr.Item("StringPlural"), "")
                    sDropDown = OverrideNull(dr.Item("StringDropDown"), "")

                    InsertStringCompany(mlCompanyKey, sID, sSingular, sPlural, sDropDown)


                Next
                msbStatus.Append("<br>Loaded Customized Terms")
            Catch ex As Exception
                With msbStatus
                    .Append("<br> Customized Terms Error: ")
                    .Append(ex.Message)
                End With
            End Try
        End Sub
		Private Function InsertSecurityGroup(ByVal sGroupName As String, ByVal sStandardDesktop As String, ByVal iChangeLayout As Integer, ByVal iChangeDesktop As Integer, ByVal iChangeWindow As Integer) As Long


			moDBUtility.RemoveParameters(False)
            moDBUtility.AddParameter("@GroupName", SqlDbType.VarChar, 100, sGroupName, 0, 0)
            moDBUtility.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
            ' The parameter size is the string's own length, which is 0 for an empty or Nothing
            ' desktop.
            moDBUtility.AddParameter("@StandardDesktop", SqlDbType.Text, Len(sStandardDesktop), sStandardDesktop, 0, 0)
            moDBUtility.AddParameter("@ChangeLayout", SqlDbType.Int, 16, iChangeLayout, 0, 0)
            moDBUtility.AddParameter("@ChangeDesktop", SqlDbType.Int, 16, iChangeDesktop, 0, 0)
            moDBUtility.AddParameter("@ChangeWindow", SqlDbType.Int, 16, iChangeWindow, 0, 0)

            moDBUtility.AddIdentity("@oIdentity")
            moDBUtility.ExecNonQuery("spLoadStandardSecurityGroup")
            Return moDBUtility.GetIdentity("@oIdentity")

        End Function
		''' <summary>
		''' Assigns one right to a security group, with the entity type fixed to "Security Group".
		''' The numeric right key is sent as a VarChar parameter, and the identity output is
		''' registered but not read.
		''' </summary>
		Protected Sub InsertRights(ByVal mlSecurityGroupKey As Long, ByVal mlRightKey As Long)


			moDBUtility.RemoveParameters(False)
            moDBUtility.AddParameter("@EntityType", SqlDbType.VarChar, 100, "Security Group", 0, 0)
            moDBUtility.AddParameter("@EntityKey", SqlDbType.Int, 16, mlSecurityGroupKey, 0, 0)
            moDBUtility.AddParameter("@RightKey", SqlDbType.VarChar, 100, mlRightKey, 0, 0)

            moDBUtility.AddIdentity("@oIdentity")
            moDBUtility.ExecNonQuery("sptRightAssignedInsert")
        End Sub
		Protected Function InsertFormField(ByVal sEntity As String, ByVal sFieldName As String, ByVal lType As Int32, ByVal sCaption As String, ByVal lSize As Integer, ByVal lMinSize As Long, ByVal lMaxSize As Long, ByVal lTextRows As Long, ByVal sValues As String, ByVal lRequired As Long, ByVal lOnlyAuthorEdit As Long) As Long
			moDBUtility.RemoveParameters(False)
            moDBUtility.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
            moDBUtility.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sEntity, 0, 0)
            moDBUtility.AddParameter("@FieldName", SqlDbType.VarChar, 75, sFieldName, 0, 0)
            moDBUtility.AddParameter("@Description", SqlDbType.VarChar, 300, System.DBNull.Value, 0, 0)
            moDBUtility.AddParameter("@DisplayType", SqlDbType.Int, 16, lType, 0, 0)
            moDBUtility.AddParameter("@Caption", SqlDbType.VarChar, 75, sCaption, 0, 0)
            moDBUtility.AddParameter("@Hint", SqlDbType.VarChar, 300, System.DBNull.Value, 0, 0)
            moDBUtility.AddParameter("@Size", SqlDbType.Int, 16, lSize, 0, 0)
            moDBUtility.AddParameter("@MinSize", SqlDbType.Int, 16, lMinSize, 0, 0)
            moDBUtility.AddParameter("@MaxSize", SqlDbType.Int, 16, lMaxSize, 0, 0)
            moDBUtility.AddParameter("@TextRows", SqlDbType.Int, 16, lTextRows, 0, 0)
            moDBUtility.AddParameter("@ValueList", SqlDbType.VarChar, 3000, sValues, 0, 0)
            moDBUtility.AddParameter("@Required", SqlDbType.Int, 16, lRequired, 0, 0)
            moDBUtility.AddParameter("@Active", SqlDbType.Int, 16, 1, 0, 0)
            moDBUtility.AddParameter("@OnlyAuthorEdit", SqlDbType.Int, 16, lOnlyAuthorEdit, 0, 0)
            moDBUtility.AddParameter("@MapTo", SqlDbType.Int, 16, System.DBNull.Value, 0, 0)
            moDBUtility.AddParameter("@DisplayViewMode", SqlDbType.TinyInt, 16, 1, 0, 0)
            moDBUtility.AddParameter("@DisplayWhen", SqlDbType.TinyInt, 16, System.DBNull.Value, 0, 0)
            moDBUtility.AddParameter("@DisplayWhenFieldDefKey", SqlDbType.TinyInt, 16, System.DBNull.Value, 0, 0)
            moDBUtility.AddParameter("@DisplayWhenValue", SqlDbType.VarChar, 1000, System.DBNull.Value, 0, 0)
            moDBUtility.AddIdentity("@oIdentity")
            moDBUtility.ExecNonQuery("spCF_tFieldDefInsert")
            Return moDBUtility.GetIdentity("@oIdentity")

        End Function

        ''' <summary>
        ''' Adds one field to a form layout at the given display order. The field is matched by name
        ''' rather than by key, and the identity output is not returned.
        ''' </summary>
        Protected Sub InsertFormLayoutDetail(ByVal lFormLayoutKey As Long, ByVal sFieldName As String, ByVal lDisplayOrder As Long)


            moDBUtility.RemoveParameters(False)
            moDBUtility.AddParameter("@FormLayoutKey", SqlDbType.Int, 16, lFormLayoutKey, 0, 0)
            moDBUtility.AddParameter("@FieldName", SqlDbType.VarChar, 75, sFieldName, 0, 0)
            moDBUtility.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder, 0, 0)

            moDBUtility.AddIdentity("@oIdentity")
            moDBUtility.ExecNonQuery("sptFormLayoutDetailInsert")
        End Sub

    End Class
End Namespace
