' Provides server-side handlers that read and write session values, per-user settings, company
' preferences, user details and favorites through stored procedures. Each class inherits
' RemoteObjectHandler and shares its d object. Every query clears d's parameters, adds its own and
' runs one procedure, so queries on one instance must not interleave. Request-based methods call
' initRequest first and return response early if it fails; otherwise they finish with setResponse.
' AppSession keeps entity and entityKey as state that scopes getValue, getValues and setValue.
Imports F = com.TheSilentGroup.Fluorine

''' <summary>
''' Base for request handlers that must supply updateData and deleteData; getData is optional.
''' </summary>
Public MustInherit Class TransactionEntryBase
    Inherits RemoteObjectHandler

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal companyKey As Long, ByVal userKey As Long)
        MyBase.New(companyKey, userKey)
    End Sub

#Region " Abstract Functions "
    ''' <summary>
    ''' Returns Nothing unless a subclass overrides it.
    ''' </summary>
    Public Overridable Function getData(ByVal request As F.ASObject) As F.ASObject
        Return Nothing
    End Function
    Public MustOverride Function updateData(ByVal request As F.ASObject) As F.ASObject
    Public MustOverride Function deleteData(ByVal request As F.ASObject) As F.ASObject
#End Region

End Class

''' <summary>
''' Holds session values scoped by an entity type and key, plus a cached preference row and user
''' record, which its properties read.
''' </summary>
Public Class AppSession
    Inherits RemoteObjectHandler

    Public Const ENTITY_SYSTEM As String = "system"
    Public Const ENTITY_COMPANY As String = "company"
    Public Const ENTITY_SECURITYGROUP As String = "securitygroup"
    Public Const ENTITY_USER As String = "user"
    ''' <summary>
    ''' Together with entityKey, this is passed to every value procedure. It stays empty when the
    ''' parameterless constructor is used, until saveSession sets it.
    ''' </summary>
    Dim entity As String = ""
    Dim entityKey As Long = 0
    ''' <summary>
    ''' Set only by getPreferenceRow. It must be loaded before culture is read.
    ''' </summary>
    Public pref As DataRow
    Public user As New F.ASObject
    Public Sub New(ByVal entity As String, ByVal entityKey As String)
        MyBase.New()
        Me.entity = entity
        Me.entityKey = entityKey
    End Sub
    Public Sub New(ByVal userKey As String)
        entity = ENTITY_USER
        Me.entityKey = userKey
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Returns override when d.Populated is false after the call, and also when the Value column is
    ''' null.
    ''' </summary>
    Public Function getValue(ByVal id As String, Optional ByVal override As String = "", Optional ByVal groupID As String = "") As String
        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        d.AddParameter("@SessionID", id)
        d.AddParameter("@GroupID", groupID)
        Dim row As DataRow = d.ExecuteDataRow("sptAppSessionGetValue")
        If d.Populated Then
            Return u.OverrideNull(row("Value"), override)
        Else
            Return override
        End If
    End Function
    ''' <summary>
    ''' Reads the value as a string through getValue with no override. The numeric override and
    ''' decimals apply only in the conversion step.
    ''' </summary>
    Public Function getValueN(ByVal id As String, Optional ByVal override As Long = 0, Optional ByVal decimals As Int32 = 0) As Decimal
        Dim val As String = getValue(id)
        getValueN = u.OverrideBlank(val, override, , decimals)
    End Function
    ''' <summary>
    ''' ids is passed to the procedure as a single string. Each returned row becomes one key of the
    ''' result, named by its SessionID.
    ''' </summary>
    Public Function getValues(ByVal ids As String, Optional ByVal groupID As String = "") As F.ASObject
        Dim sessions As New F.ASObject
        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        d.AddParameter("@SessionIDs", ids)
        d.AddParameter("@GroupID", groupID)
        Dim rows As DataTable = d.ExecuteDataTable("sptAppSessionGetValues")
        If d.Populated Then
            For Each row As DataRow In rows.Rows
                ' The comma test runs before IsNumeric, so a value such as "1,234" is kept as raw
                ' text and is never converted. A value of "12.5" takes the numeric branch; "a,b"
                ' is kept as text.
                If u.OverrideNull(row("Value")).Contains(",") Then
                    sessions(row("SessionID")) = row("Value")
                Else
                    If IsNumeric(u.OverrideNull(row("Value"))) Then
                        sessions(row("SessionID")) = u.OverrideNull(row("Value"), 0, 2)
                    Else
                        sessions(row("SessionID")) = row("Value")
                    End If
                End If
            Next
        End If
        Return sessions
    End Function
    ''' <summary>
    ''' Runs one query per group. For "grid|filters" it makes two calls and returns settings("grid")
    ''' and settings("filters").
    ''' </summary>
    Public Function getSettings(ByVal userKey As Long, ByVal groups As String) As F.ASObject
        Dim settings As New F.ASObject
        ' An empty groups string still splits into one empty element. That gives one query with an
        ' empty GroupID, and its result is stored under the key "".
        For Each groupID As String In groups.Split("|"c)
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@GroupID", groupID)
            Dim rows As DataTable = d.ExecuteDataTable("sptAppSessionGetUserSettings")
            Dim data As New F.ASObject
            If d.Populated Then
                For Each row As DataRow In rows.Rows
                    If u.OverrideNull(row("Value")).Contains(",") Then
                        data(row("SessionID")) = row("Value")
                    Else
                        If IsNumeric(u.OverrideNull(row("Value"))) Then
                            data(row("SessionID")) = u.OverrideNull(row("Value"), 0, 2)
                        Else
                            data(row("SessionID")) = row("Value")
                        End If
                    End If
                Next
            End If
            If groupID.Length > 0 Then
                settings(groupID) = data
            Else
                settings("") = data
            End If

        Next
        Return settings
    End Function
    ''' <summary>
    ''' Builds data, data("init") and data("init")("session") one level at a time before merging.
    ''' Indexing a level that was never created would fail on Nothing.
    ''' </summary>
    Public Sub getSettings(ByVal userKey As Long, ByVal groups As String, ByRef data As F.ASObject)
        If data Is Nothing Then data = New F.ASObject
        If data("init") Is Nothing Then data("init") = New F.ASObject
        If data("init")("session") Is Nothing Then data("init")("session") = New F.ASObject
        u.mergeASObjects(Me.getSettings(userKey, groups), data("init")("session"))
    End Sub
    ''' <summary>
    ''' parms("root") becomes the group ID for every property written.
    ''' </summary>
    Public Function saveSession(ByVal request As F.ASObject) As F.ASObject
        If Not initRequest(request) Then Return response
        Dim root As String = u.OverrideBlank(parms("root"))
        ' Overwrites this instance's scope with the current user. Later getValue and setValue
        ' calls on the same instance use the user scope too.
        entity = ENTITY_USER
        entityKey = userKey
        ' Each entry of parms("props") is written separately, one procedure call per property.
        For Each prop As Object In parms("props")
            setValue(prop.Key, u.OverrideBlank(prop.Value), root)
        Next
        Return setResponse()
    End Function
    ''' <summary>
    ''' Errors are caught and passed to appendError, so a request-based caller reports them in its
    ''' response instead of throwing.
    ''' </summary>
    Public Sub setValue(ByVal id As String, ByVal value As String, Optional ByVal groupID As String = "")
        Try
            d.RemoveParameters(False)
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)
            d.AddParameter("@SessionID", id)
            d.AddParameter("@GroupID", u.OverrideBlank(groupID))
            d.AddParameter("@Value", u.DBValue(value))
            d.ExecNonQuery("sptAppSessionSetValue")
        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine(ex.Message)
            appendError(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes the object to JSON text and stores it through the string overload, so it shares
    ''' that overload's error handling.
    ''' </summary>
    Public Sub setValue(ByVal id As String, ByVal value As F.ASObject, Optional ByVal groupID As String = "")
        Dim serializer As New Converters.WJsonSerializer
        Dim str As String = serializer.SerializeASObject(value, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        setValue(id, str, groupID)
    End Sub
    ''' <summary>
    ''' Formats the date as text and stores it through the string overload.
    ''' </summary>
    Public Sub setValue(ByVal id As String, ByVal value As Date, Optional ByVal groupID As String = "")
        Dim str As String = value.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ssZ")
        setValue(id, str, groupID)
    End Sub
    ''' <summary>
    ''' Runs the same procedure as getPreferenceRow and returns only the column named by setting. It
    ''' does not update pref.
    ''' </summary>
    Public Function getPreference(ByVal companyKey As Long, ByVal setting As String) As String
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        Dim row As DataRow = d.ExecuteDataRow("sptPreferenceGet")
        getPreference = u.OverrideNull(row(setting))
    End Function
    Public Function getPreferenceRow(ByVal companyKey As Long) As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        pref = d.ExecuteDataRow("sptPreferenceGet")
        Return pref
    End Function
    ''' <summary>
    ''' Reads pref, so getPreferenceRow must have run. 1033 is passed as the override for a null
    ''' Culture.
    ''' </summary>
    Public ReadOnly Property culture() As Long
        Get
            Return u.OverrideNull(pref("Culture"), 1033)
        End Get
    End Property
    ''' <summary>
    ''' Uses its own DAL rather than d, so d's parameters are left untouched. The result replaces
    ''' user, which FullName, Email, Admin and ClientLogin read.
    ''' </summary>
    Public Sub GetUserRow(ByVal userKey As Long)
        Dim data As New DAL
        data.AddParameter("@UserKey", SqlDbType.Int, userKey)
        Dim row As DataRow = data.ExecuteDataRow("sptUserGet")
        user = u.getASObjectFromDataRow(row, False)
    End Sub
    ''' <summary>
    ''' Until GetUserRow runs, user is an empty object, so these properties read missing keys.
    ''' </summary>
    Public ReadOnly Property FullName() As String
        Get
            Return u.OverrideNull(user("FullName"))
        End Get
    End Property
    Public ReadOnly Property Email() As String
        Get
            Return u.OverrideNull(user("Email"))
        End Get
    End Property
    Public ReadOnly Property Admin() As Boolean
        Get
            Return u.DBBool(user("Administrator"))
        End Get
    End Property
    Public ReadOnly Property ClientLogin() As Boolean
        Get
            Return u.DBBool(user("ClientVendorLogin"))
        End Get
    End Property
#Region " Methods for loading old (dead) DBSession "
    Dim oldSession As DBSession
    ''' <summary>
    ''' oldSessionValue depends on this having run first; otherwise oldSession is Nothing.
    ''' </summary>
    Public Sub oldSessionLoad(ByVal userKey As Long)
        oldSession = New DBSession
        oldSession.LoadUser(userKey, False)
    End Sub
    Public Function oldSessionValue(ByVal val As String) As String
        Return oldSession.Session(val)
    End Function
#End Region

End Class

''' <summary>
''' Manages a user's favorites and read marks. Each request method wraps a direct overload that
''' server code can call without a request.
''' </summary>
Public Class AppFavorite
    Inherits RemoteObjectHandler

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The result table is added to the response under the key "favorites".
    ''' </summary>
    Public Function getList(ByVal request As F.ASObject) As F.ASObject
        If Not initRequest(request) Then Return response
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ActionID", parms("actionID"))
        d.AddParameter("@OnlyYourOpenAssignments", u.OverrideBlank(parms("OnlyYourOpenAssignments")))
        addTable(d.ExecuteDataTable("sptAppFavoriteGetList"), "favorites")
        Return setResponse()
    End Function
    Public Function add(ByVal request As F.ASObject) As F.ASObject
        If Not initRequest(request) Then Return response
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ActionID", parms("actionID"))
        d.AddParameter("@ActionKey", parms("actionKey"))
        d.AddParameter("@ActionName", u.DBValue(u.OverrideBlank(parms("actionName"), "")))
        d.AddParameter("@ActionGroup", u.DBValue(u.OverrideBlank(parms("actionGroup"), "")))
        d.ExecNonQuery("sptAppFavoriteInsert")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Deletes by user, action ID and action key, using the current userKey from the request.
    ''' </summary>
    Public Function remove(ByVal request As F.ASObject) As F.ASObject
        If Not initRequest(request) Then Return response
        remove(userKey, parms("actionID"), parms("actionKey"))
        Return setResponse()
    End Function
    Public Sub remove(ByVal userKey As Integer, ByVal actionID As String, ByVal actionKey As String)
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ActionID", actionID)
        d.AddParameter("@ActionKey", actionKey)
        d.ExecNonQuery("sptAppFavoriteDelete")
    End Sub
    Public Function markRead(ByVal request As F.ASObject) As F.ASObject
        If Not initRequest(request) Then Return response
        markRead(parms("Entity"), parms("EntityKey"), userKey)
        Return setResponse()
    End Function
    ''' <summary>
    ''' Records a read mark for the entity and user. It always returns 1 once the procedure
    ''' completes.
    ''' </summary>
    Public Function markRead(ByVal Entity As String, ByVal EntityKey As String, ByVal UserKey As Long) As Long
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", UserKey)
        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        d.ExecNonQuery("sptAppReadMarkRead")
        Return 1
    End Function
End Class
