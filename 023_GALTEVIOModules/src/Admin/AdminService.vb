' Saves, loads and deletes admin lookup records for project types, opportunity statuses,
' opportunity stages and media markets. Each class fills in, in its constructor, the table and key
' names that GridEntryBase works from, and overrides its data hooks with calls to named stored
' procedures, most of them passing companyKey. Only ProjectType handles child rows: getDataSet
' returns project types with their services, master tasks and selected users, and updateAll lets
' the base save the parent rows first, then uses the returned key map to rewrite each parent's
' children under its final key. ProjectType and MediaMarket also supply field length, number,
' boolean and required checks through IValidation.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Admin
Public Class ProjectType
    Inherits GridEntryBase
    Implements IValidation

    Public Sub New()

        ' primaryKeyField is reused by updateData below as the entry of data that receives the
        ' saved row's key.
        tableName = "tProjectType"
        primaryKeyField = "ProjectTypeKey"
        idField = "ProjectTypeName"
        dataItemParm = "ProjectType"

    End Sub

    ''' <summary>
    ''' The outcome rests on sptProjectTypeDelete's ReturnValue: any negative value, such as -1,
    ''' records an error tagged with "delete" and the key and returns False, while zero or a
    ''' positive value counts as success.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@ProjectTypeKey", key)

        d.ExecNonQuery("sptProjectTypeDelete")

        If d.ReturnValue < 0 Then
            appendError("This Project Type could not be deleted.", "delete", key)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Both the key and the name are sent with companyKey, and the defaults 0 and "" are passed
    ''' unchanged when omitted; which filter applies is left to sptProjectTypeGet.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
        d.RemoveParameters()
        d.AddParameter("@ProjectTypeKey", key)
        d.AddParameter("@ProjectTypeName", id)
        d.AddParameter("@CompanyKey", companyKey)

        Return d.ExecuteDataTable("sptProjectTypeGet")
    End Function
    ''' <summary>
    ''' The key argument is not used; the company's project types come back in one DataSet, and
    ''' tables receives the names projectTypes, services, masterTasks and selectedUsers in this
    ''' order, the same names that updateAll and its child updaters read from parms. If the call
    ''' throws, the message is recorded, tables keeps its old value and the function returns
    ''' Nothing.
    ''' </summary>
    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As Array) As DataSet
        Dim hash As New ArrayList
        Try
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            getDataSet = d.ExecuteDataset("sptProjectTypeGetAllDetails")
            hash.Add("projectTypes")
            hash.Add("services")
            hash.Add("masterTasks")
            hash.Add("selectedUsers")
            tables = hash.ToArray
        Catch ex As Exception
            appendError(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The base call must come first, because the keyMap entry in its response is what turns a new
    ''' row's negative client key into the key it was saved under before any child rows are written.
    ''' </summary>
    Public Overrides Function updateAll(ByVal request As ASObject) As ASObject
        Dim response As ASObject = MyBase.updateAll(request)

        Dim keyMap As New KeyMap(CType(response, Hashtable)("keyMap"))

        Dim dataItems As Array = parms("projectTypes")
        Dim dataItem As ASObject
        Dim rowKey As Long = 0

        ' Worked case: a new row sent with ProjectTypeKey -3 gets rowKey from keyMap.findKey(-3),
        ' say 57, while an existing row with key 12 keeps 12; its children are then matched on the
        ' original -3 or 12 and written under 57 or 12.
        For i As Short = 0 To dataItems.Length - 1
            dataItem = dataItems(i)

            'check if we need to override the rowKey because it is a new row (new rowKey has negative value)
            If u.OverrideBlank(dataItem("ProjectTypeKey"), 0, "") < 0 Then
                rowKey = keyMap.findKey(dataItem("ProjectTypeKey"))
            Else
                rowKey = dataItem("ProjectTypeKey")
            End If


            'update children
            updateServices(dataItem("ProjectTypeKey"), rowKey)
            updateMasterTasks(dataItem("ProjectTypeKey"), rowKey)
            updateSelectedUsers(dataItem("ProjectTypeKey"), rowKey)
        Next

        ' The response returned is the one built by setResponse after all child updates, not the
        ' base response captured at the top.
        Return setResponse()
    End Function

    ''' <summary>
    ''' ReturnValue from sptProjectTypeUpdate is taken as the saved row's key. -1 is read as a
    ''' duplicate: an error is recorded and -1 returned before data is touched. Any other negative
    ''' value falls through with no message, so it is written into data(primaryKeyField) and
    ''' returned like a key; an exception records its message and returns -1.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Dim rowID As Long = -1
        Dim key As Long = u.OverrideBlank(dataItem("ProjectTypeKey"), 0, "")

        Try
            d.RemoveParameters()
            d.AddParameter("@ProjectTypeKey", u.OverrideBlank(dataItem("ProjectTypeKey"), 0, ""))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectTypeColor", u.DBValue(dataItem("ProjectTypeColor")))
            d.AddParameter("@ProjectTypeName", u.DBValue(dataItem("ProjectTypeName")))
            d.AddParameter("@Description", u.DBValue(dataItem("Description")))
            d.AddParameter("@Subject1", u.DBValue(dataItem("Subject1")))
            d.AddParameter("@Subject2", u.DBValue(dataItem("Subject2")))
            d.AddParameter("@Subject3", u.DBValue(dataItem("Subject3")))
            d.AddParameter("@Subject4", u.DBValue(dataItem("Subject4")))
            d.AddParameter("@Subject5", u.DBValue(dataItem("Subject5")))
            d.AddParameter("@Subject6", u.DBValue(dataItem("Subject6")))
            d.AddParameter("@Subject7", u.DBValue(dataItem("Subject7")))
            d.AddParameter("@Subject8", u.DBValue(dataItem("Subject8")))
            d.AddParameter("@Subject9", u.DBValue(dataItem("Subject9")))
            d.AddParameter("@Subject10", u.DBValue(dataItem("Subject10")))
            d.AddParameter("@Subject11", u.DBValue(dataItem("Subject11")))
            d.AddParameter("@Subject12", u.DBValue(dataItem("Subject12")))
            d.AddParameter("@ProjectNumPrefix", u.DBValue(dataItem("ProjectNumPrefix")))
            d.AddParameter("@NextProjectNum", u.OverrideBlank(dataItem("NextProjectNum"), 0, ""))
            d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0, ""))
            d.ExecNonQuery("sptProjectTypeUpdate")
            rowID = d.ReturnValue
            If rowID < 0 Then
                If rowID = -1 Then
                    appendError("A duplicate Project Type is preventing this record from being saved.")
                    Return rowID
                Else
                    'other error
                End If
            End If

            data(primaryKeyField) = rowID
            updateData = rowID
        Catch ex As Exception
            appendError(ex.Message)
            updateData = -1
        End Try
    End Function

    ''' <summary>
    ''' Replaces the children rather than comparing them: for an existing parent (origKey &gt; 0)
    ''' every tProjectTypeService row under key is deleted, then each item whose ProjectTypeKey
    ''' equals origKey is inserted under key. A new parent with a negative origKey has nothing to
    ''' delete. No transaction is begun here, so a failed insert is recorded and the loop moves on,
    ''' keeping the rows inserted so far.
    ''' </summary>
    Private Sub updateServices(ByVal origKey As Long, ByVal key As Long)
        Dim items As Array = parms("services")

        'delete all the child rows for the PArent if this Parent is being edited or its ID has changed (children have Parent's PK)
        If origKey > 0 Then
            ' key is a Long, so the text built is plain digits, for example "Delete
            ' tProjectTypeService Where ProjectTypeKey = 57".
            Dim deleteSQL As String = "Delete tProjectTypeService Where ProjectTypeKey = " & key

            Try
                d.ExecNonQuery(CommandType.Text, deleteSQL, True)
            Catch ex As Exception
                appendError("There was an error adding Project Type Services")
            End Try
        End If

        For r As Long = 0 To items.Length - 1
            ' Items for every parent arrive in one flat array, so this match on the original key
            ' picks out those belonging to the parent being processed.
            If items(r)("ProjectTypeKey") = origKey Then
                d.RemoveParameters()
                d.AddParameter("@ProjectTypeKey", key)
                d.AddParameter("@ServiceKey", items(r)("ServiceKey"))
                d.ExecNonQuery("sptProjectTypeServiceInsert")
                If d.ReturnValue < 0 Then
                    appendError("There was an error adding the Team member")
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uses the same delete-then-reinsert pattern as updateServices against tProjectTypeMasterTask,
    ''' also sending each item's DisplayOrder with the link.
    ''' </summary>
    Private Sub updateMasterTasks(ByVal origKey As Long, ByVal key As Long)
        Dim items As Array = parms("masterTasks")

        'delete all the child rows for the PArent if this Parent is being edited or its ID has changed (children have Parent's PK)
        If origKey > 0 Then
            Dim deleteSQL As String = "Delete tProjectTypeMasterTask Where ProjectTypeKey = " & key

            Try
                d.ExecNonQuery(CommandType.Text, deleteSQL, True)
            Catch ex As Exception
                appendError("There was an error adding the Project Type Master Task(s)")
            End Try
        End If

        For r As Long = 0 To items.Length - 1
            If items(r)("ProjectTypeKey") = origKey Then
                d.RemoveParameters()
                d.AddParameter("@ProjectTypeKey", key)
                d.AddParameter("@MasterTaskKey", items(r)("MasterTaskKey"))
                d.AddParameter("@DisplayOrder", u.OverrideBlank(items(r)("DisplayOrder"), 0, ""))
                d.ExecNonQuery("sptProjectTypeMasterTaskInsert")
                If d.ReturnValue < 0 Then
                    appendError("There was an error adding the Project Type Master Task(s)")
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Unlike the other two child updaters, the delete and the inserts share one transaction, with
    ''' AutoCloseConnection turned off while it is open and set back to True on both the normal and
    ''' the exception path. The whole batch commits only when errorsExist is false.
    ''' </summary>
    Private Sub updateSelectedUsers(ByVal origKey As Long, ByVal key As Long)
        Dim items As Array = parms("selectedUsers")
        ' Records each UserKey inserted for this parent, so a user listed twice is inserted only
        ' once.
        Dim added As New Hashtable()


        Try
            d.AutoCloseConnection = False
            d.BeginTransaction()
            'delete all the child rows for the PArent if this Parent is being edited or its ID has changed (children have Parent's PK)
            If origKey > 0 Then
                Dim deleteSQL As String = "DELETE tProjectTypeUser WHERE ProjectTypeKey = " & key

                d.ExecNonQuery(CommandType.Text, deleteSQL, True)

            End If

            For r As Integer = 0 To items.Length - 1
                ' VB's And evaluates both sides, so ContainsKey also runs for items of other
                ' parents; it only changes the outcome once the parent keys match.
                If items(r)("ProjectTypeKey") = origKey And Not added.ContainsKey(items(r)("UserKey")) Then
                    d.RemoveParameters()
                    d.AddParameter("@ProjectTypeKey", key)
                    d.AddParameter("@UserKey", u.OverrideBlank(items(r)("UserKey"), 0, ""))

                    d.ExecNonQuery("sptProjectTypeUserInsert")
                    If d.ReturnValue < 0 Then
                        appendError("There was an error adding the Project Type Selected User(s)")
                        ' The first failed insert stops the loop, and the recorded error then
                        ' sends the batch to rollback below.
                        Exit For
                    Else
                        added.Add(items(r)("UserKey"), items(r)("UserKey"))
                    End If
                End If
            Next
            If Not errorsExist Then
                d.CommitTransaction()
            Else
                d.RollbackTransaction()
            End If
            d.AutoCloseConnection = True
        Catch ex As Exception
            appendError("There was an error adding the Project Type Selected User(s)")
            d.RollbackTransaction()
            d.AutoCloseConnection = True
        End Try
    End Sub

    ''' <summary>
    ''' Limits ProjectTypeName to 100 characters, Description to 500, ProjectNumPrefix to 20 and
    ''' each of the twelve subjects to 200, checks that NextProjectNum is numeric and Active
    ''' boolean, then reports success from rowErrorsExist.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        With validation
            .validLength("ProjectTypeName", 100)
            .validLength("Description", 500)
            .validLength("ProjectNumPrefix", 20)
            .validLength("Subject1", 200)
            .validLength("Subject2", 200)
            .validLength("Subject3", 200)
            .validLength("Subject4", 200)
            .validLength("Subject5", 200)
            .validLength("Subject6", 200)
            .validLength("Subject7", 200)
            .validLength("Subject8", 200)
            .validLength("Subject9", 200)
            .validLength("Subject10", 200)
            .validLength("Subject11", 200)
            .validLength("Subject12", 200)
            .validNumber("NextProjectNum")
            .validBoolean("Active", True)

            Return Not .rowErrorsExist
        End With
    End Function
    ''' <summary>
    ''' ProjectTypeName is the only required field; the result again comes from rowErrorsExist on
    ''' the same Validation object passed by reference.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("ProjectTypeName")

            Return Not .rowErrorsExist
        End With
    End Function

End Class
''' <summary>
''' Edits lead status rows in tLeadStatus; it has no child rows and implements no validation.
''' </summary>
Public Class OpportunityStatus
    Inherits GridEntryBase

    Public Sub New()
        tableName = "tLeadStatus"
        primaryKeyField = "LeadStatusKey"
        idField = "LeadStatusName"
        dataItemParm = "LeadStatusName"
    End Sub
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@LeadStatusKey", key)

        d.ExecNonQuery("sptLeadStatusDelete")

        If d.ReturnValue < 0 Then
            appendError("This Status could not be deleted.", "delete", key)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' key and id are ignored, and the company's whole list from sptLeadStatusGetList is returned.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        Return d.ExecuteDataTable("sptLeadStatusGetList")
    End Function


    ''' <summary>
    ''' The body is empty, so it returns Nothing and leaves tables unchanged.
    ''' </summary>
    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet
    End Function

    ''' <summary>
    ''' No negative check is made: whatever ReturnValue sptLeadStatusUpdate gives, negative or not,
    ''' is written into data(primaryKeyField) and returned. Only an exception records an error and
    ''' returns -1.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Dim rowID As Long

        Try
            d.RemoveParameters()
            d.AddParameter("@LeadStatusKey", u.OverrideBlank(dataItem("LeadStatusKey"), 0, ""))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@LeadStatusName", u.DBValue(dataItem("LeadStatusName")))
            d.AddParameter("@DisplayOrder", u.OverrideBlank(dataItem("DisplayOrder"), 0, ""))
            d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0, ""))
            d.ExecNonQuery("sptLeadStatusUpdate")
            rowID = d.ReturnValue

            data(primaryKeyField) = rowID
            updateData = rowID
        Catch ex As Exception
            appendError(ex.Message)
            updateData = -1
        End Try
    End Function
End Class
''' <summary>
''' Follows the same pattern as OpportunityStatus against tLeadStage, with probability and dashboard
''' flags among the saved fields.
''' </summary>
Public Class OpportunityStage
    Inherits GridEntryBase

    Public Sub New()
        tableName = "tLeadStage"
        primaryKeyField = "LeadStageKey"
        idField = "LeadStageName"
        dataItemParm = "LeadStageName"
    End Sub
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@LeadStageKey", key)

        d.ExecNonQuery("sptLeadStageDelete")

        If d.ReturnValue < 0 Then
            appendError("This Report Group could not be deleted.", "delete", key)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Like OpportunityStatus, this ignores key and id and returns the company's full stage list.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        Return d.ExecuteDataTable("sptLeadStageGetList")
    End Function


    ''' <summary>
    ''' The body is empty, so it returns Nothing and leaves tables unchanged.
    ''' </summary>
    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet
    End Function

    ''' <summary>
    ''' The three flag and probability fields go through OverrideBlank with 0 like DisplayOrder; as
    ''' in OpportunityStatus, a negative ReturnValue is stored and returned without an error
    ''' message.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Dim rowID As Long

        Try
            d.RemoveParameters()
            d.AddParameter("@LeadStageKey", u.OverrideBlank(dataItem("LeadStageKey"), 0, ""))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@LeadStageName", u.DBValue(dataItem("LeadStageName")))
            d.AddParameter("@DisplayOrder", u.OverrideBlank(dataItem("DisplayOrder"), 0, ""))
            d.AddParameter("@DefaultProbability", u.OverrideBlank(dataItem("DefaultProbability"), 0, ""))
            d.AddParameter("@DisplayOnDashboard", u.OverrideBlank(dataItem("DisplayOnDashboard"), 0, ""))
            d.AddParameter("@UseDefaultProbability", u.OverrideBlank(dataItem("UseDefaultProbability"), 0, ""))
            d.ExecNonQuery("sptLeadStageUpdate")
            rowID = d.ReturnValue

            data(primaryKeyField) = rowID
            updateData = rowID
        Catch ex As Exception
            appendError(ex.Message)
            updateData = -1
        End Try
    End Function
End Class
''' <summary>
''' Media markets are keyed by MediaMarketKey and identified by MarketID; POKind and Rank are saved
''' with each row.
''' </summary>
Public Class MediaMarket
    Inherits GridEntryBase
    Implements IValidation

    Public Sub New()
        tableName = "tMediaMarket"
        primaryKeyField = "MediaMarketKey"
        idField = "MarketID"
        dataItemParm = "MediaMarket"
    End Sub
    ''' <summary>
    ''' Before deleting, the key must appear in this company's list: the table from
    ''' sptMediaMarketGetList is filtered with a DataTable.Select expression such as "MediaMarketKey
    ''' = 12". No match records the same error as a failed delete, and sptMediaMarketDelete is not
    ''' called.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        If d.ExecuteDataTable("sptMediaMarketGetList").Select("MediaMarketKey = " & key.ToString).Length = 0 Then
            appendError("This Media Market could not be deleted.", "delete", key)
            Return False
        End If
        d.RemoveParameters()
        d.AddParameter("@MediaMarketKey", key)

        d.ExecNonQuery("sptMediaMarketDelete")

        If d.ReturnValue < 0 Then
            appendError("This Media Market could not be deleted.", "delete", key)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The lookup sends only the key; key 0 is passed unchanged when the caller omits it.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
        d.RemoveParameters()
        d.AddParameter("@MediaMarketKey", key)
        Return d.ExecuteDataTable("sptMediaMarketGet")
    End Function
    ''' <summary>
    ''' The body is empty, so it returns Nothing and leaves tables unchanged.
    ''' </summary>
    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet

    End Function
    ''' <summary>
    ''' A -1 ReturnValue records a duplicate error but, unlike ProjectType.updateData, does not
    ''' return early: -1 is still written into data(primaryKeyField) and returned.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Dim rowID As Long

        Try
            d.RemoveParameters()
            d.AddParameter("@MediaMarketKey", u.OverrideBlank(dataItem("MediaMarketKey"), 0, ""))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@POKind", u.OverrideBlank(dataItem("POKind"), 0, ""))
            d.AddParameter("@MarketID", u.DBValue(dataItem("MarketID")))
            d.AddParameter("@MarketName", u.DBValue(dataItem("MarketName")))
            d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0, ""))
            d.AddParameter("@Rank", u.DBValue(dataItem("Rank")))
            d.ExecNonQuery("sptMediaMarketUpdate")
            rowID = d.ReturnValue
            If rowID < 0 Then
                If rowID = -1 Then
                    appendError("A duplicate Media Market is preventing this record from being saved.")
                Else
                    'other error
                End If
            End If

            data(primaryKeyField) = rowID
            updateData = rowID
        Catch ex As Exception
            appendError(ex.Message)
            updateData = -1
        End Try
    End Function
    ''' <summary>
    ''' Active must be boolean, MarketName at most 200 characters and MarketID at most 50.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        With validation
            .validBoolean("Active", True)
            .validLength("MarketName", 200)
            .validLength("MarketID", 50)

            Return Not .rowErrorsExist
        End With
    End Function
    ''' <summary>
    ''' Both MarketName and MarketID must be present for the row to pass.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("MarketName")
            .required("MarketID")

            Return Not .rowErrorsExist
        End With
    End Function
End Class

End Namespace
