' Serves remote calls that load, save and clear application settings for a named settings group,
' at company level and per security group, and that resolve display labels for project filter ids.
' loadSettings runs one setup procedure and reads its result tables by position: 0 security
' groups, 1 a header row with title and rights key, 2 setting definitions, 3 company values, 4
' group values, 5 preferences. Company defaults are layered under stored company values, and each
' group starts from the company result before its own rows are applied. updateSettings and
' clearSettings first pass hasSettingsRight, which reruns the same setup procedure. Every method
' begins with initRequest and ends with setResponse, and all database calls share the command
' object d, so parameters are cleared before each call.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.Common.u

Namespace WJAPP.Modules.Common
Partial Public Class Common
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " GET CALLS "
    ''' <summary>
    ''' Builds the response as a title, a reset flag, a groups array, the visible definitions, the
    ''' preferences and the custom field name lists. The groups array holds a company entry with
    ''' GroupKey 0 first, then one entry per security group. If the header names a right the user
    ''' lacks, only an error is returned.
    ''' </summary>
    Function loadSettings(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GroupID", parms("group"))
        Dim SettingsDS As DataSet = d.ExecuteDataset("sptAppSettingGetSetup")
        Dim groups As New ArrayList
        Dim companySettings As New ASObject
        ' Set only for the financialGLDrillDown group. Together with the MiroNix flag set further
        ' down, it narrows the custom field lists built at the end.
        Dim custAppFinancialsBankRec As Boolean = False
        Dim custAppFinancialsBankRecMiroNix As Boolean = False
        If parms("group") = "financialGLDrillDown" Then
            custAppFinancialsBankRec = True
        End If
        'Company Settings
        Dim settingDT As DataTable
        Dim companyDefault As New ASObject
        ' The header is read from Rows(0), so the procedure must return at least one row in table
        ' 1 or this line throws.
        Dim tempRow As DataRow = SettingsDS.Tables(1).Rows(0)
        data("Title") = tempRow.Item("Title")
        data("ResetSettings") = tempRow.Item("ResetSettings")
        Dim rightsKey As String = OverrideNull(tempRow.Item("Rights"))
        ' An empty rights key means no right is needed to view this group.
        If rightsKey.Length > 0 Then
            Dim rights As New GALTEVIO.Framework.Rights(userKey)
            If Not rights.getRight(rightsKey) Then
                appendError("-1", "row")
                Return setResponse()
            End If
        End If
        ' Without the useABALab customization, the printCheck group's showABA definition is
        ' filtered out of the definitions view. That view feeds the defaults loop and the settings
        ' and custom field output below.
        If Not hasCustomization("useABALab") Then
            SettingsDS.Tables(2).DefaultView.RowFilter = "GroupID <> 'printCheck' OR (GroupID = 'printCheck' AND SessionID <> 'showABA')"
            SettingsDS.Tables(3).DefaultView.RowFilter = "GroupID <> 'printCheck' OR (GroupID = 'printCheck' AND SessionID <> 'showABA')"
        End If
        For Each settingRow As DataRowView In SettingsDS.Tables(2).DefaultView
            ' Null defaults are skipped, so that key is absent rather than null. A default label
            ' is stored under the SessionID plus "_label", the same key form used for stored
            ' labels.
            If Not IsDBNull(settingRow.Item("DefaultValue")) Then
                companyDefault(settingRow.Item("SessionID")) = settingRow.Item("DefaultValue")
            End If
            If Not IsDBNull(settingRow.Item("DefaultLabel")) Then
                companyDefault(settingRow.Item("SessionID") & "_label") = settingRow.Item("DefaultLabel")
            End If
        Next
        ' companySettings starts from the defaults, so a stored company value below replaces its
        ' default and an unset setting keeps it.
        mergeASObjects(companyDefault, companySettings)
        settingDT = SettingsDS.Tables(3)
        Dim tempKey As String = ""
        For Each settingRow As DataRow In settingDT.Rows
            tempKey = settingRow("SessionID")
            ' For productionDash and myTasks, CheckAnyOf handles the project filter fields and
            ' their labels itself, writing both into companySettings, so a True result means this
            ' row must not be stored again here.
            If CheckAnyOf(parms("group"), companySettings, settingRow("SessionID"), settingRow("Value")) Then
                'Do nothing
            Else
                If tempKey.Contains("_label") Then
                    companySettings(settingRow("SessionID")) = settingRow("Value")
                Else
                    Dim tmpValue As String = settingRow("Value")
                    ' Commas become "|" only for the numeric test. A list such as "3,7" becomes
                    ' "3|7", which is not numeric and stays text, while "12.5" is stored as the
                    ' Double 12.5.
                    tmpValue = tmpValue.Replace(",", "|")
                    If IsNumeric(tmpValue) Then
                        companySettings(settingRow("SessionID")) = CDbl(settingRow("Value"))
                    Else
                        companySettings(settingRow("SessionID")) = settingRow("Value")
                    End If
                End If
            End If
        Next
        ' GroupKey 0 marks the company entry; updateSettings treats any GroupKey above zero as a
        ' security group.
        companySettings("GroupKey") = 0
        companySettings("Label") = "Company Defaults"
        groups.Add(companySettings)
        'Group Settings
        settingDT = SettingsDS.Tables(0)
        Dim groupSettingRow As DataRowView
        Dim groupSettingsDV As DataView = SettingsDS.Tables(4).DefaultView
        For Each securityGroup As DataRow In settingDT.Rows
            Dim groupSettings As New ASObject
            ' Each group begins as a copy of the company result, so it inherits every company
            ' value it does not override. GroupKey and Label are overwritten below.
            mergeASObjects(companySettings, groupSettings)
            ' The one view is refiltered for each group by its SecurityGroupKey.
            groupSettingsDV.RowFilter = "EntityKey = " & securityGroup("SecurityGroupKey")
            If groupSettingsDV.Count > 0 Then
                ' OverrideCompany is 1 only when the group has stored rows of its own.
                ' updateSettings deletes a group's rows when it gets back 0.
                groupSettings("OverrideCompany") = 1
                For Each groupSettingRow In groupSettingsDV
                    tempKey = groupSettingRow("SessionID")
                    ' Group rows get the same numeric conversion as company rows but are not
                    ' passed through CheckAnyOf, so stored labels are used as they are.
                    If tempKey.Contains("_label") Then
                        groupSettings(groupSettingRow("SessionID")) = groupSettingRow("Value")
                    Else
                        Dim tmpValue As String = groupSettingRow("Value")
                        tmpValue = tmpValue.Replace(",", "|")
                        If IsNumeric(tmpValue) Then
                            groupSettings(groupSettingRow("SessionID")) = CDbl(groupSettingRow("Value"))
                        Else
                            groupSettings(groupSettingRow("SessionID")) = groupSettingRow("Value")
                        End If
                    End If
                Next
            End If
            groupSettings("GroupKey") = securityGroup("SecurityGroupKey")
            groupSettings("Label") = securityGroup("GroupName")
            groups.Add(groupSettings)
        Next
        data("groups") = groups.ToArray
        ' Returns the definitions after the useABALab filter, so a hidden setting is not offered
        ' to the client.
        data("settings") = SettingsDS.Tables(2).DefaultView.ToTable()
        ' Preferences also need at least one row in table 5.
        data("preference") = getASObjectFromDataRow(SettingsDS.Tables(5).Rows(0))
        'Custom Settings
        If hasCustomization("MiroNixmonthWorked") Then
            data("hasMiroNixMonthWorked") = True
            custAppFinancialsBankRecMiroNix = True
        Else
            data("hasMiroNixMonthWorked") = False
        End If

        Dim cflists As New ASObject
        data("CFLists") = cflists
        Dim cfdt As DataTable = SettingsDS.Tables(2).DefaultView.ToTable()
        ' For each definition naming a custom field entity, lists its field names as "CF_", an
        ' optional prefix with "_", then the field name. Prefix "PO" with field "Color" gives
        ' "CF_PO_Color"; with no prefix it gives "CF_Color".
        For Each cfRow As DataRow In cfdt.Rows

            If OverrideNull(cfRow("CFEntity1")).Length > 0 Then
                Dim fields As DataTable
                ' Spec and RequestDef fields are read through a separate procedure limited to
                ' active fields; every other entity uses spCF_GetFieldDefs.
                If cfRow("CFEntity1") = "Spec" Or
                   cfRow("CFEntity1") = "RequestDef" Then
                    d.RemoveParameters()
                    d.AddParameter("@OwnerEntityKey", companyKey)
                    d.AddParameter("@AssociatedEntity", cfRow("CFEntity1"))
                    d.AddParameter("@Active", 1)
                    fields = d.ExecuteDataTable("spCF_tFieldDefGetListModified")
                Else
                    d.RemoveParameters()
                    d.AddParameter("@Entity", cfRow("CFEntity1"))
                    d.AddParameter("@EntityKey", companyKey)
                    fields = d.ExecuteDataTable("spCF_GetFieldDefs")
                End If

                Dim list As New ArrayList
                Dim tableName As String = ""
                For Each fieldRow As DataRow In fields.Rows
                    If OverrideNull(cfRow("CFPrefix1")).Length > 0 Then
                        tableName = cfRow("CFPrefix1") & "_"
                    End If
                    ' Duplicate names are added once.
                    If Not list.Contains("CF_" & tableName & fieldRow("FieldName")) Then
                        ' financialGLDrillDown with the MiroNix customization keeps only the Month
                        ' field. financialGLDrillDown without it keeps nothing. Every other group
                        ' keeps all fields.
                        If custAppFinancialsBankRecMiroNix And custAppFinancialsBankRec Then
                            If fieldRow("FieldName") = "Month" Then
                                list.Add("CF_" & tableName & fieldRow("FieldName"))
                            End If
                        Else
                            If Not custAppFinancialsBankRec Then
                                list.Add("CF_" & tableName & fieldRow("FieldName"))
                            End If
                        End If
                    End If

                Next
                ' Keyed by the definition's SessionID; a definition whose fields were all filtered
                ' out still gets an empty list.
                cflists(cfRow("SessionID")) = list
            End If

        Next
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the field definitions and the data type map for PO_Detail custom fields.
    ''' parms("columns") must be present, since IndexOf is called on it.
    ''' </summary>
    Function loadVoucherDataCF(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim selectedColumns As String = parms("columns")
        Dim cfSelected As Boolean = selectedColumns.IndexOf("CF_") > -1

        Dim cm As New GALTEVIO.Framework.CFManager

        'Get Field Metadata
        data("fieldList") = cm.loadFieldDefs("PO_Detail", companyKey)

        'Build the datatype map
        data("fieldMap") = cm.loadFieldDefTypeMap("PO_Detail", companyKey)

        Dim fieldSetKey As Long
        Dim fieldList As New ArrayList
        'Get the field set key
        fieldSetKey = cm.getFieldSetKey("PO_Detail", companyKey)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns True when it has handled the field: the three project filter fields, their label
    ''' fields, or any other field of productionDash or myTasks. It returns False for other groups
    ''' and for other fields of these two groups. For a filter field it writes the value and a
    ''' "|"-joined label into company.
    ''' </summary>
    Function CheckAnyOf(ByVal groupID As String, ByVal company As ASObject, ByVal field As String, ByVal value As String) As Boolean
        Dim device As String = String.Empty
        Dim functionReturnValue As Boolean = True
        Select Case groupID
            Case "productionDash", "myTasks"
                Dim tempValues As ArrayList = Nothing
                Dim tempText As String = String.Empty
                ' The value is scrubbed first, and safeIdList reduces it to numeric ids before it
                ' is joined into the queries below.
                Dim CheckVal As String = scrubFreeSQLParameter(value)
                Dim idList As String = safeIdList(CheckVal)
                Select Case field
                    Case "ProjectStatus_label", "ProjectBillingStatus_label", "ProjectType_label"
                        'do nothing
                    Case Else
                        Select Case field
                            Case "ProjectStatus"
                                If Split(CheckVal, ",").Length > 1 Then
                                    'this is an array of ids
                                    d.RemoveParameters()
                                    tempValues = d.ExecuteArrayList(CommandType.Text, "Select ProjectStatus from tProjectStatus where CompanyKey = " & companyKey & " And ProjectStatusKey In (" & idList & ")")
                                Else
                                    'this is a single id
                                    If CInt(OverrideBlank(CheckVal, "-1")) > 0 Then
                                        'There is a specific status selected so look up its name and value
                                        d.RemoveParameters()
                                        tempValues = d.ExecuteArrayList(CommandType.Text, "Select ProjectStatus from tProjectStatus where CompanyKey = " & companyKey & " And ProjectStatusKey In (" & idList & ")")
                                    Else
                                        'the value is 0 which is all active
                                        tempText = "All Active"
                                    End If
                                End If
                                Exit Select
                            Case "ProjectBillingStatus"
                                If Split(CheckVal, ",").Length > 1 Then
                                    'this is an array of ids
                                    d.RemoveParameters()
                                    tempValues = d.ExecuteArrayList(CommandType.Text, "Select ProjectBillingStatus from tProjectBillingStatus where CompanyKey = " & companyKey & " And ProjectBillingStatusKey In (" & idList & ")")
                                Else
                                    'this is a single id
                                    If CInt(OverrideBlank(CheckVal, "0")) > 0 Then
                                        'There is a specific status selected so look up its name and value
                                        d.RemoveParameters()
                                        tempValues = d.ExecuteArrayList(CommandType.Text, "Select ProjectBillingStatus from tProjectBillingStatus where CompanyKey = " & companyKey & " And ProjectBillingStatusKey In (" & idList & ")")
                                    Else
                                        'the value is 0 which is all active
                                        tempText = "All"
                                    End If
                                End If
                                Exit Select
                            Case "ProjectType"
                                If Split(CheckVal, ",").Length > 1 Then
                                    'this is an array of ids
                                    d.RemoveParameters()
                                    ' The alias makes the result column ProjectType, matching the
                                    ' field name read back in the loop below.
                                    tempValues = d.ExecuteArrayList(CommandType.Text, "Select ProjectTypeName as ProjectType from tProjectType where CompanyKey = " & companyKey & " And ProjectTypeKey In (" & idList & ")")
                                Else
                                    'this is a single id
                                    If CInt(OverrideBlank(CheckVal, "-1")) > 0 Then
                                        'There is a specific status selected so look up its name and value
                                        d.RemoveParameters()
                                        tempValues = d.ExecuteArrayList(CommandType.Text, "Select ProjectTypeName as ProjectType from tProjectType where CompanyKey = " & companyKey & " And ProjectTypeKey In (" & idList & ")")
                                    Else
                                        'the value is 0 which is all active
                                        tempText = "All Active"
                                    End If
                                End If
                            Case Else
                                functionReturnValue = False
                        End Select
                        If Not tempValues Is Nothing Then
                            Dim temp As Object
                            For Each temp In tempValues
                                ' Each row's column named like the field is appended. Ids 3 and 7
                                ' returning "Open" and "Closed" give the label "Open|Closed".
                                tempText = tempText + device + temp(field)
                                device = "|"
                            Next
                        End If
                        ' A lookup that ran still writes, even with no rows, leaving an empty
                        ' label. For unhandled fields nothing ran, so nothing is written and the
                        ' caller stores the value.
                        If Not tempValues Is Nothing OrElse tempText.Length > 0 Then
                            company(field) = CheckVal
                            company(field & "_label") = tempText
                        End If
                End Select

            Case Else
                functionReturnValue = False
        End Select
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Keeps only the comma-separated parts that parse as Long after trimming, in their plain
    ''' number form. "abc, 007" gives "7". If none parse it returns "NULL", so an IN (NULL) query
    ''' matches no rows.
    ''' </summary>
    Private Function safeIdList(ByVal ids As String) As String
        Dim safeIds As New List(Of String)
        Dim id As Long
        For Each part As String In Split(ids, ",")
            If Long.TryParse(Trim(part), id) Then safeIds.Add(id.ToString())
        Next
        If safeIds.Count = 0 Then Return "NULL"
        Return String.Join(",", safeIds)
    End Function
#End Region

#Region " UPDATE CALLS "
    ''' <summary>
    ''' Writes one group's settings at company level, or for a security group when GroupKey is above
    ''' zero. At company level GroupKey is replaced by companyKey and used as the entity key.
    ''' Returns the user's settings for the group as they now stand.
    ''' </summary>
    Function updateSettings(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasSettingsRight(parms("groupID")) Then
            appendError("-1", "row")
            Return setResponse()
        End If
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GroupID", parms("groupID"))
        d.AddParameter("@SettingsOnly", 1)
        ' SettingsOnly asks for the definitions alone, and their SessionIDs decide which incoming
        ' values are saved.
        Dim settingDT As DataTable = d.ExecuteDataTable("sptAppSettingGetSetup")


        Dim settings As ASObject = parms("values")
        Dim level As String = "company"
        If settings("GroupKey") > 0 Then
            level = "securitygroup"
        Else
            settings("GroupKey") = companyKey
        End If
        ' resetUserSettings of 1 first deletes the user-level values for this group.
        If OverrideNull(settings("resetUserSettings"), 0) = 1 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Entity", "user")
            d.AddParameter("@EntityKey", 0)
            d.AddParameter("@GroupID", parms("groupID"))
            d.ExecNonQuery("sptAppSessionDeleteGroup")
        End If
        ' A security group that no longer overrides has its stored values deleted, so loadSettings
        ' will show it inheriting company values. Otherwise every definition's value is written.
        If level = "securitygroup" And OverrideNull(settings("OverrideCompany"), 0) = 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Entity", level)
            d.AddParameter("@EntityKey", settings("GroupKey"))
            d.AddParameter("@GroupID", parms("groupID"))
            d.ExecNonQuery("sptAppSessionDeleteGroup")
        Else
            For Each setting As DataRow In settingDT.Rows
                d.RemoveParameters()
                d.AddParameter("@Entity", level)
                d.AddParameter("@EntityKey", settings("GroupKey"))
                d.AddParameter("@SessionID", setting("SessionID"))
                d.AddParameter("@GroupID", parms("groupID"))
                ' A value missing from the request is still written for each definition, in the
                ' form DBValue gives it.
                d.AddParameter("@Value", DBValue(settings(setting("SessionID"))))
                d.ExecNonQuery("sptAppSessionSetValue")
                Dim valueList As String = OverrideNull(setting("ValueList"))
                ' A definition with a value list containing ":" or a lookup id also has its
                ' "_label" value saved, unless its editor is a grid.
                If (valueList.IndexOf(":") > -1 Or OverrideNull(setting("LookupID")).Length > 0) And OverrideNull(setting("EditorType")) <> "grid" Then
                    d.RemoveParameters()
                    d.AddParameter("@Entity", level)
                    d.AddParameter("@EntityKey", settings("GroupKey"))
                    d.AddParameter("@SessionID", setting("SessionID") & "_label")
                    d.AddParameter("@GroupID", parms("groupID"))
                    d.AddParameter("@Value", DBValue(settings(setting("SessionID") & "_label")))
                    d.ExecNonQuery("sptAppSessionSetValue")
                End If
            Next
        End If
        Dim appSess As New GALTEVIO.Framework.AppSession
        data("settings") = appSess.getSettings(userKey, parms("groupID"))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes a group's stored values for one entity. The entity defaults to securitygroup and the
    ''' key to 0 when they are blank.
    ''' </summary>
    Function clearSettings(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasSettingsRight(parms("groupID")) Then
            appendError("-1", "row")
            Return setResponse()
        End If
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Entity", OverrideBlank(parms("entity"), "securitygroup"))
        d.AddParameter("@EntityKey", OverrideBlank(parms("entityKey"), 0, ""))
        d.AddParameter("@GroupID", parms("groupID"))
        d.ExecNonQuery("sptAppSessionDeleteGroup")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Applies the same rights rule as loadSettings: an empty rights key allows access, otherwise
    ''' the user must hold that right. It runs the full setup procedure only to read the header row.
    ''' </summary>
    Private Function hasSettingsRight(ByVal groupID As Object) As Boolean
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GroupID", groupID)
        Dim rightsKey As String = OverrideNull(d.ExecuteDataset("sptAppSettingGetSetup").Tables(1).Rows(0).Item("Rights"))
        If rightsKey.Length = 0 Then Return True
        Dim rights As New GALTEVIO.Framework.Rights(userKey)
        Return rights.getRight(rightsKey)
    End Function
#End Region

End Class
End Namespace
