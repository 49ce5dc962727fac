' Wraps one reusable SqlCommand and SqlConnection so callers add parameters, run a stored
' procedure or text command through one of the Exec methods, and then read output and return
' values back. Every execution passes through PrepareCommand, which opens the connection and
' attaches any transaction begun here, and then FinishCommand, which closes the connection unless
' auto-close has been turned off. BeginTransaction turns auto-close off so that later calls share
' one open connection until CommitTransaction or RollbackTransaction turns it back on. Parameters
' stay on the command across executions until RemoveParameters clears them. Validation, dataset
' and bulk-copy failures are collected in an error list instead of being thrown.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web
Imports System.Xml
Imports com.TheSilentGroup.Fluorine


Partial Public Class DAL

    ''' <summary>
    ''' Kind of value passed where OverrideNull takes its rounding; a number keeps two decimals,
    ''' the default.
    ''' </summary>
    Public Enum DbType
        DBNumber = 2
    End Enum

    ''' <summary>
    ''' The one command behind every execution. Its Parameters collection survives each call, so the
    ''' parameters from one call are sent again on the next unless RemoveParameters clears them
    ''' first.
    ''' </summary>
    Private moCommand As New System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Created without a connection string. The constructors or SetConnection fill it in, or
    ''' replace it with a connection supplied by the caller.
    ''' </summary>
    Private moConnection As New System.Data.SqlClient.SqlConnection

    ''' <summary>
    ''' Assigned only by BeginTransaction. PrepareCommand attaches it to the command only while
    ''' mbTransactionStarted is True.
    ''' </summary>
    Private moTransaction As SqlTransaction

    'SP Errors
    Private mcolErrors As New ArrayList

    Private moConnectionOwnership As SqlConnectionOwnership
    ''' <summary>
    ''' Seconds. PrepareCommand converts it with CInt, so a value above Integer.MaxValue overflows
    ''' at that point.
    ''' </summary>
    Private mlCommandTimeOut As Long = 180
    Private mbConnectionSet As Boolean
    ''' <summary>
    ''' Holds the count returned by ExecuteNonQuery. This is not the stored procedure's
    ''' RETURN_VALUE, which the ReturnValue property reads from the parameter.
    ''' </summary>
    Private mlReturnValue As Long
    ''' <summary>
    ''' Set by ExecuteDataset from the row count of the first table only. RemoveParameters(True)
    ''' resets it.
    ''' </summary>
    Private mbPopulated As Boolean
    Private mbTransactionStarted As Boolean
    ''' <summary>
    ''' When True, FinishCommand closes the connection after every execution. BeginTransaction sets
    ''' it False so that its transaction's connection stays open between calls.
    ''' </summary>
    Private mbAutoCloseConnection As Boolean = True
    Private u As New Utilities
    'Sometimes you need a zero for a db parameter.

    Public ZeroValue As Integer = 0

    'Special Enumerators
    'The owner of the Connection - permits Command Objects with external connections
    'to invoke specific methods
    Private Enum SqlConnectionOwnership
        ''' <summary>
        ''' Internal is the enum's default value. An instance built with the parameterless
        ''' constructor never assigns ownership, so it counts as Internal, which ExecuteReader
        ''' relies on.
        ''' </summary>
        Internal
        External
    End Enum

    'Parameter Routines

    Private Sub AddReturnValue()

        ' Adds a RETURN_VALUE parameter to the command's parameter collection
        'used to control the Return value of a Stored Procedure

        If Not moCommand.Parameters.Contains("RETURN_VALUE") Then

            ' The Contains check above means the parameter is added once however many inputs are
            ' added. Only the input AddParameter overloads call this; the output and direction
            ' overloads do not.
            Dim oRetVal As New SqlParameter

            oRetVal.ParameterName = "RETURN_VALUE"
            oRetVal.SqlDbType = SqlDbType.Int
            oRetVal.Direction = ParameterDirection.ReturnValue

            ' Read through the ReturnValue property after the command has executed.
            moCommand.Parameters.Add(oRetVal)

        End If

    End Sub
    ''' <summary>
    ''' On failure the message goes to mcolErrors and callers skip adding the parameter. The command
    ''' then runs without that parameter rather than throwing, so callers should check ErrorCount.
    ''' </summary>
    Private Function ValidateValue(ByVal ParamName As String,
                                    ByVal Value As Object,
                                    ByVal dbType As SqlDbType) As Boolean

        ' Validates a Key and Value entry for the ProcParam Class

        If IsDBNull(Value) Then
            'Null values are always accepted
            Return True
        End If

        ' Numeric Types
        Select Case dbType
            Case SqlDbType.BigInt, SqlDbType.Decimal,
                  SqlDbType.Float, SqlDbType.Int, SqlDbType.Money,
                  SqlDbType.Real, SqlDbType.SmallInt, SqlDbType.SmallMoney,
                  SqlDbType.TinyInt
                ' IsNumeric accepts numeric strings such as "12.5" even for Int. Conversion to the
                ' SQL type happens only when the command executes.
                If Not IsNumeric(Value) Then
                    mcolErrors.Add("The parameter value " & _
                    ParamName & " is not numeric")
                    Return False
                End If

            Case SqlDbType.DateTime, SqlDbType.SmallDateTime

                ' IsDate accepts date strings that parse under the current culture as well as Date
                ' values.
                If Not IsDate(Value) Then
                    mcolErrors.Add("The parameter value " & _
                    ParamName & " is not a valid date")
                    Return False
                End If

            Case Else
                ' All other types are assumed to be character
                ' based and are not validated

        End Select

        ' Validation successful
        Return True

    End Function

    ''' <summary>
    ''' Must run before each execution. It opens a closed connection, attaches the transaction begun
    ''' here, prepares parameterised text commands, then sets timeout, connection, text and type.
    ''' </summary>
    Private Sub PrepareCommand(ByVal oCommandType As CommandType, ByVal sCommandText As String)

        'Set Command Properties
        If Not moConnection.State = ConnectionState.Open Then moConnection.Open()
        ' A transaction set through SetTransaction is already on the command and is left in place,
        ' because mbTransactionStarted is only set by BeginTransaction.
        If mbTransactionStarted And Not moTransaction Is Nothing Then moCommand.Transaction = moTransaction
        Try
            If oCommandType = CommandType.Text Then
                If moCommand.Parameters.Count > 0 Then
                    moCommand.Prepare()
                End If
            End If
        Catch e As Exception

        End Try
        ' Re-read on every execution, so a change to CommandTimeOut applies to the next call.
        moCommand.CommandTimeout = CInt(mlCommandTimeOut)
        moCommand.Connection = moConnection
        moCommand.CommandText = sCommandText
        moCommand.CommandType = oCommandType

    End Sub
    ''' <summary>
    ''' Called from the Finally blocks of the Exec methods. When auto-close is off inside a
    ''' transaction, the connection is left open for the next call to reuse.
    ''' </summary>
    Private Sub FinishCommand()

        ' Connections are closed "after" the transaction has executed
        ' IOC if we are not part of a transaction
        If mbAutoCloseConnection Then CloseConnection()

    End Sub
    'Dispose
    Public Sub Dispose()

        ' The check skips Close on a connection that is already closed.
        If Not moConnection.State = ConnectionState.Closed Then
            moConnection.Close()
        End If

        moCommand.Dispose()
        If Not moTransaction Is Nothing Then moTransaction.Dispose()
        ' After this all four fields are Nothing, so any later call on this instance throws
        ' NullReferenceException.
        moConnection.Dispose()

        ' Release the references to these objects

        moCommand = Nothing
        moTransaction = Nothing
        mcolErrors = Nothing
        moConnection = Nothing

    End Sub

    'Modifiers
    Public Sub SetConnection(ByVal ConnectionString As String)

        ' SqlConnection only accepts a new ConnectionString while closed; changing it on an open
        ' connection throws InvalidOperationException.
        moConnection.ConnectionString = ConnectionString
        moConnectionOwnership = SqlConnectionOwnership.Internal
        mbConnectionSet = True

    End Sub

    Public Sub CloseConnection()

        ' Connections must be explicitly closed
        ' after an update has been performed
        ' or you may get concurrency problems

        ' Will be reopened automatically when used
        Try
            ' Failures only reach debug output, so callers never see an exception from closing.
            moConnection.Close()
        Catch e As Exception
            Debug.Write(e.Message)
        End Try


    End Sub

    Public Sub SetConnection(ByRef oConnection As SqlConnection)

        ' Instantiate a class option against an externally
        ' generated ADO connection. This feature allows
        ' this class to contribute to DTC transactions
        ' without formal enlistment

        moConnection = oConnection
        ' The connection object is shared with the caller. FinishCommand still closes it after
        ' each execution while auto-close is on.
        moConnectionOwnership = SqlConnectionOwnership.External
        mbConnectionSet = True

    End Sub

    Public Sub SetTransaction(ByVal oTransaction As SqlTransaction)

        ' SetTransaction should ONLY be used when 
        ' the Connection is external.
        If moConnectionOwnership = SqlConnectionOwnership.External Then
            ' Goes straight onto the command; PrepareCommand will not replace it unless
            ' BeginTransaction has also been called on this instance.
            moCommand.Transaction = oTransaction
        End If

    End Sub


    'Transactions
    Public Sub BeginTransaction()

        ' Used explicitly for singleton instances
        ' that need to share a transaction

        mbAutoCloseConnection = False
        ' A repeated call while a transaction is open does nothing more. Nested callers therefore
        ' join the same ReadCommitted transaction, and a single Commit or Rollback ends it for all
        ' of them.
        If Not mbTransactionStarted Then
            If Not moConnection.State = ConnectionState.Open Then moConnection.Open()
            moTransaction = moConnection.BeginTransaction(
                            IsolationLevel.ReadCommitted)
            mbTransactionStarted = True
        End If

    End Sub
    Public Sub RollbackTransaction()

        If mbTransactionStarted Then
            ' After rolling back, auto-close is restored and FinishCommand closes the connection.
            ' moTransaction keeps its reference until the next BeginTransaction or Dispose.
            moTransaction.Rollback()
            mbTransactionStarted = False
            mbAutoCloseConnection = True
            FinishCommand()
        End If

    End Sub

    Public Sub CommitTransaction()

        If mbTransactionStarted Then
            ' Same ending as RollbackTransaction: the flag is cleared, auto-close is restored and
            ' the connection is closed.
            moTransaction.Commit()
            mbTransactionStarted = False
            mbAutoCloseConnection = True
            FinishCommand()
        End If

    End Sub

    'Parameters

    Public ReadOnly Property Parameters() As SqlParameterCollection
        Get
            ' The live collection, so additions or removals made through it affect the next
            ' execution directly.
            Return moCommand.Parameters
        End Get
    End Property


    Public Sub AddParameter(ByVal Name As String,
                              ByVal Value As Long, Optional ByVal Precision As Integer = 0, Optional ByVal Scale As Integer = 0)

        ' Creates and appends a new SQLParameter to the Command 
        ' parameter collection. 

        AddReturnValue()

        ' With a Long value the SqlParameter constructor infers BigInt. Precision and Scale are
        ' applied only when positive, so 0 keeps the inferred values.
        Dim oParam As New SqlParameter(Name, Value)
        oParam.Direction = ParameterDirection.Input

        If Precision > 0 Then oParam.Precision = Precision
        If Scale > 0 Then oParam.Scale = Scale

        moCommand.Parameters.Add(oParam)

    End Sub

    Public Sub AddParameter(ByVal Name As String,
                              ByVal Value As Object, Optional ByVal Precision As Integer = 0, Optional ByVal Scale As Integer = 0)

        ' Creates and appends a new SQLParameter to the Command 
        ' parameter collection. 

        AddReturnValue()

        ' The SQL type is inferred from the runtime type of Value.
        Dim oParam As New SqlParameter(Name, Value)
        oParam.Direction = ParameterDirection.Input

        If Precision > 0 Then oParam.Precision = Precision
        If Scale > 0 Then oParam.Scale = Scale

        moCommand.Parameters.Add(oParam)

    End Sub

    Public Sub AddParameter(ByVal Name As String,
                            ByVal Type As SqlDbType,
                            ByVal Value As Object)

        ' Creates and appends a new SQLParameter to the Command 
        ' parameter collection. 

        AddReturnValue()

        ' Values that fail validation are not added; the message is left in Errors.
        If ValidateValue(Name, Value, Type) Then

            Dim oParam As New SqlParameter(Name, Value)

            oParam.SqlDbType = Type
            oParam.Direction = ParameterDirection.Input

            moCommand.Parameters.Add(oParam)

        End If

    End Sub

    Public Sub AddParameter(ByVal Name As String,
                            ByVal Type As SqlDbType,
                            Optional ByVal Size As Integer = 0,
                            Optional ByVal Value As Object = Nothing, Optional ByVal Precision As Short = 0, Optional ByVal Scale As Short = 0)

        AddReturnValue()

        If ValidateValue(Name, Value, Type) Then

            Dim oParam As New SqlParameter(Name, Value)

            oParam.SqlDbType = Type
            oParam.Direction = ParameterDirection.Input
            ' A Size of 0 lets the provider infer the size of variable-length types from the
            ' value.
            oParam.Size = Size

            If Precision > 0 Then oParam.Precision = Precision
            If Scale > 0 Then oParam.Scale = Scale

            moCommand.Parameters.Add(oParam)

        End If

    End Sub

    ''' <summary>
    ''' A typed parameter with an Integer value, as in AddParameter("@Mode", SqlDbType.Int, 16, 1);
    ''' without it such a call would match the (Name, Value, Precision, Scale) form as well.
    ''' </summary>
    Public Sub AddParameter(ByVal Name As String,
                            ByVal Type As SqlDbType,
                            ByVal Size As Integer,
                            ByVal Value As Integer)
        ' CObj sends the call to the six-argument Object overload, so this method does not call
        ' itself.
        AddParameter(Name, Type, Size, CObj(Value), 0, 0)
    End Sub

    ''' <summary>
    ''' A sized parameter with a precision given as an Integer, as in AddParameter("@EntityKey", SqlDbType.Int, 16, value, 0).
    ''' </summary>
    Public Sub AddParameter(ByVal Name As String,
                            ByVal Type As SqlDbType,
                            ByVal Size As Integer,
                            ByVal Value As Object,
                            ByVal Precision As Integer)
        ' Passes a Scale of 0, which the target overload ignores, so the inferred scale is kept.
        AddParameter(Name, Type, Size, Value, CShort(Precision), 0S)
    End Sub

    ''' <summary>
    ''' A typed parameter with an Integer value and no size, as in AddParameter("@Active", SqlDbType.TinyInt, 1).
    ''' </summary>
    Public Sub AddParameter(ByVal Name As String,
                            ByVal Type As SqlDbType,
                            ByVal Value As Integer)
        ' CObj sends the call to the validating (Name, Type, Object) overload.
        AddParameter(Name, Type, CObj(Value))
    End Sub

    Public Sub AddParameter(ByVal Name As String,
                           ByVal Type As SqlDbType,
                           ByVal Direction As ParameterDirection)

        ' Creates and appends a new SQLParameter to the Command 
        ' parameter collection. 
        ' This version is used for OUTPUT and RETURN parameters 
        ' and assumes zero length.

        Dim oParam As New SqlParameter
        oParam.ParameterName = Name
        oParam.SqlDbType = Type
        oParam.Direction = Direction

        ' No value and no RETURN_VALUE parameter. The Value stays Nothing until the command
        ' executes and fills it.
        moCommand.Parameters.Add(oParam)

    End Sub

    Public Sub AddParameter(ByVal Name As String,
                            ByVal Direction As ParameterDirection)

        ' Creates and appends a new SQLParameter to the Command 
        ' parameter collection. 
        ' This version is used for OUTPUT and RETURN parameters 
        ' and assumes zero length.

        Dim oParam As New SqlParameter
        oParam.ParameterName = Name
        ' No SqlDbType is set, so the parameter keeps SqlParameter's default type, NVarChar.
        oParam.Direction = Direction

        moCommand.Parameters.Add(oParam)

    End Sub

    Public Sub AddParameter(ByVal Name As String,
                           ByVal Type As SqlDbType,
                           ByVal Direction As ParameterDirection, ByVal Size As Integer)

        ' Creates and appends a new SQLParameter to the Command 
        ' parameter collection. 
        ' This version is used for OUTPUT and RETURN parameters 
        ' and requires the size to be nominated.

        Dim oParam As New SqlParameter

        oParam.ParameterName = Name
        oParam.SqlDbType = Type
        oParam.Direction = Direction
        ' Size limits how long a variable-length value returned through the parameter can be.
        oParam.Size = Size

        moCommand.Parameters.Add(oParam)

    End Sub

    Public Sub AddParameter(ByVal Name As String,
                            ByVal Type As SqlDbType,
                            ByVal Direction As ParameterDirection,
                            ByVal Size As Integer,
                            ByVal Value As Object)

        ' Creates and appends a new SQLParameter AddParameter to the Command 
        ' parameter collection. This version is used for OUTPUT and 
        ' RETURN parameters that require a value.

        If ValidateValue(Name, Value, Type) Then

            Dim oParam As New SqlParameter(Name, Value)

            oParam.SqlDbType = Type
            oParam.Direction = Direction
            oParam.Size = Size

            moCommand.Parameters.Add(oParam)

        End If

    End Sub

    Public Sub AddParameter(ByVal Name As String,
                            ByVal Type As SqlDbType,
                            ByVal Direction As ParameterDirection,
                            ByVal Size As Integer,
                            ByVal Value As Object,
                            ByVal Precision As Integer,
                            ByVal Scale As Integer)

        ' Creates and appends a new SQLParameter AddParameter to the Command 
        ' parameter collection. This version is used for OUTPUT and 
        ' RETURN parameters that require a value.

        If ValidateValue(Name, Value, Type) Then

            Dim oParam As New SqlParameter(Name, Value)

            oParam.SqlDbType = Type
            oParam.Direction = Direction
            oParam.Size = Size
            ' Precision and Scale are set even when 0, unlike the input overloads, which skip
            ' zero.
            oParam.Precision = Precision
            oParam.Scale = Scale

            moCommand.Parameters.Add(oParam)

        End If

    End Sub
    Public Sub AddParameterInt(ByVal Name As String,
                             ByVal Value As Long)
        ' The Long is passed as Object to the typed overload, so it goes through ValidateValue and
        ' is sent as Int.
        AddParameter(Name, SqlDbType.Int,
                    Value)
    End Sub
    Public Sub AddParameterDec(ByVal Name As String, ByVal Value As Object)
        ' Decimal(24,4) gives twenty digits before the point and four after.
        AddParameter(Name, SqlDbType.Decimal, 16,
                    Value, 24, 4)
    End Sub
    Public Sub AddParameterVC(ByVal Name As String,
                           ByVal Value As Object, ByVal Size As Integer)
        ' A VarChar parameter of the given size, with precision and scale left at 0 so they are
        ' skipped.
        AddParameter(Name, SqlDbType.VarChar, Size,
                    Value, 0, 0)
    End Sub
    Public Sub AddIdentity(Optional ByVal ParamName As String = "@oIdentity")
        ' Pairs with GetIdentity, which uses the same default name. The procedure must assign this
        ' output parameter for GetIdentity to return anything other than 0.
        AddParameter(ParamName, SqlDbType.Int, ParameterDirection.Output)
    End Sub
    Public Sub RemoveParameters(Optional reset As Boolean = False)
        'Clears Parameter Collection
        mcolErrors.Clear()
        ' Clearing also removes RETURN_VALUE, so the next input AddParameter adds it back. The
        ' error list is cleared as well, while mbPopulated is kept unless reset is True.
        moCommand.Parameters.Clear()
        If reset = True Then
            mbPopulated = False
        End If

    End Sub
    Public Sub RemoveParameters(ByVal ParamName As String)

        ' Removes a Specific Parameter from the collection
        moCommand.Parameters.RemoveAt(ParamName)

    End Sub
    Public Function GetParameterValue(ByVal sParamName As String) As Object
        'Get the value from a parameter. Read after execute non-query

        If moCommand.Parameters.Contains(sParamName) Then
            Return moCommand.Parameters.Item(sParamName).Value
        Else
            ' Returning DBNull for a missing name lets callers handle "absent" and "null" with a
            ' single IsDBNull test.
            Return System.DBNull.Value
        End If

    End Function
    Public Function GetIdentity(Optional sParamName As String = "@oIdentity") As Long
        'Get the value from the Identity parameter. Read after execute non-query

        If moCommand.Parameters.Contains(sParamName) Then
            If IsDBNull(moCommand.Parameters.Item(sParamName).Value) Then
                Return 0
            Else
                ' Len measures the value as a string, so an empty string also gives 0. Otherwise
                ' the value is converted to Long on return.
                If Len(moCommand.Parameters.Item(sParamName).Value) = 0 Then
                    Return 0
                Else
                    Return moCommand.Parameters.Item(sParamName).Value
                End If
            End If
        Else
            Return 0
        End If

    End Function


    'Properties / Accessors

    Public ReadOnly Property CommandText() As String
        Get
            ' Guards the case where Dispose has already set the command to Nothing.
            If Not IsNothing(moCommand) Then
                Return moCommand.CommandText
            Else
                Return ""
            End If

        End Get
    End Property
    Public ReadOnly Property ReturnValue() As Long
        Get
            If moCommand.Parameters.Contains("RETURN_VALUE") Then
                ' Before any execution the Value is Nothing, which converts to 0 as a Long.
                Return moCommand.Parameters("RETURN_VALUE").Value
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property Populated() As Boolean
        Get
            Return mbPopulated
        End Get
    End Property
    Public Property CommandTimeOut() As Long
        Get
            Return mlCommandTimeOut
        End Get
        Set(ByVal Value As Long)
            mlCommandTimeOut = Value
        End Set
    End Property
    Public Property AutoCloseConnection() As Boolean
        Get
            Return mbAutoCloseConnection
        End Get
        Set(ByVal bUseConnection As Boolean)
            ' Setting True closes the connection straight away. Setting False leaves it open after
            ' each following execution.
            mbAutoCloseConnection = bUseConnection
            If mbAutoCloseConnection Then CloseConnection()
        End Set
    End Property
    Public Property Connection() As SqlConnection
        Get
            Return moConnection
        End Get
        Set(ByVal Value As SqlConnection)
            ' Replaces the connection without changing the ownership recorded by the constructors
            ' or SetConnection.
            moConnection = Value
        End Set
    End Property
    Public ReadOnly Property DebugString() As String
        Get

            Dim Stmt As String = String.Empty
            Dim ExecStmt As String = String.Empty
            Dim bHasOutputParam As Boolean = False
            ' Chr(97) is "a", and each output parameter moves one letter on, giving @a, @b, @c.
            Dim iTempVar As Integer = 97
            Dim sTempVar As String = String.Empty
            Dim sDeclare As String = String.Empty
            Dim CRLF As String = Environment.NewLine
            Dim SelectStmt As String = String.Empty

            ExecStmt = "exec "
            Stmt = moCommand.CommandText.ToString & " "

            For Each oParameter As SqlParameter In moCommand.Parameters

                'We do not want to capture the return value
                If oParameter.ToString = "RETURN_VALUE" Then

                Else

                    Stmt &= oParameter.ParameterName & " = "

                    If oParameter.Direction = ParameterDirection.Output Then

                        bHasOutputParam = True
                        sTempVar = Chr(iTempVar).ToString

                        ' Both branches declare the temporary variable as INT, whatever the
                        ' parameter's actual type.
                        Select Case oParameter.SqlDbType
                            Case SqlDbType.BigInt
                                sDeclare &= "DECLARE @" & sTempVar & " INT " & CRLF
                                Stmt &= "@" & sTempVar & " output, "
                            Case Else
                                sDeclare &= "DECLARE @" & sTempVar & " INT " & CRLF
                                Stmt &= "@" & sTempVar & " output, "
                        End Select

                        SelectStmt &= "SELECT @" & sTempVar & CRLF


                        iTempVar += 1

                    Else

                        Select Case oParameter.SqlDbType
                            Case SqlDbType.Int, SqlDbType.SmallInt, SqlDbType.TinyInt,
                                    SqlDbType.BigInt, SqlDbType.Bit

                                ' Integer-like parameters with no SqlValue print as 0, not NULL.
                                If IsNothing(oParameter.SqlValue) Then
                                    Stmt &= "0, "
                                Else
                                    Stmt &= oParameter.SqlValue.ToString & ", "
                                End If

                            Case Else

                                If IsNothing(oParameter.SqlValue) Then
                                    Stmt &= "NULL, "
                                ElseIf oParameter.SqlValue.ToString = "Null" Then
                                    Stmt &= oParameter.SqlValue.ToString & ", "
                                Else
                                    Stmt &= "'" & oParameter.SqlValue.ToString & "', "
                                End If

                        End Select
                    End If
                End If

            Next

            ' The DECLARE lines and the exec keyword are added only when an output variable has to
            ' be declared first.
            If bHasOutputParam Then Stmt = sDeclare & ExecStmt & Stmt
            ' After parameters the text ends with ", " and both characters are dropped. With no
            ' parameters it ends with the single space after CommandText, and only that space is
            ' dropped.
            If Strings.Right(Stmt, 2).Contains(",") Then
                Stmt = Stmt.Substring(0, Stmt.Length - 2) & CRLF
            Else
                Stmt = Stmt.Substring(0, Stmt.Length - 1) & CRLF
            End If

            If bHasOutputParam Then Stmt &= SelectStmt

            DebugString = Stmt

        End Get
    End Property
    'Execution Methods
    Public Function ExecNonQuery(ByVal sCommandText As String) As Long
        'Uses a stored procedure to avoid injection attack
        'Execute a Non Query Command and return the return value
        mlReturnValue = ExecNonQuery(CommandType.StoredProcedure, sCommandText, True)
        Return mlReturnValue
    End Function
    ''' <summary>
    ''' With retryDeadlock True, a deadlock (error 1205) reruns the procedure up to retryCount more
    ''' times after random pauses, logging each attempt. Any other error propagates at once.
    ''' </summary>
    Public Function ExecNonQueryForAPI(ByVal sCommandText As String, Optional retryDeadlock As Boolean = True, Optional retryCount As Integer = 10) As Long
        'Execute a Non Query Command and return the return value

        If retryDeadlock = False Then
            Try
                PrepareCommand(CommandType.StoredProcedure, sCommandText)
                mlReturnValue = moCommand.ExecuteNonQuery()
            Finally
                FinishCommand()
            End Try
        Else
            Dim f As New Functions
            Try
                Try

                    PrepareCommand(CommandType.StoredProcedure, sCommandText)
                    mlReturnValue = moCommand.ExecuteNonQuery()

                Catch ex As SqlException When ex.Number = 1205

                    'Error 1205: Transaction (Process ID n) was deadlocked on lock resources with another process
                    'and has been chosen as the deadlock victim. Rerun the transaction.

                    For retry = 1 To retryCount

                        Try
                            ' Closes the connection left by the failed attempt, when auto-close is
                            ' on, before PrepareCommand reopens it.
                            FinishCommand()

                            f.LogEvent(0, "DORLEMEX-Private", 0, retry.ToString & " - Database lock for " & sCommandText & ": " & ex.Message, 0, "", "", "", 0)

                            Dim random = New Random()
                            Dim delay = random.Next(0, 5) * 1000 ' A random number of whole seconds between 0 and 4000Ms
                            Threading.Thread.Sleep(delay)

                            PrepareCommand(CommandType.StoredProcedure, sCommandText)
                            mlReturnValue = moCommand.ExecuteNonQuery()

                            ' Moving the loop counter to its upper bound ends the For loop after
                            ' this successful pass.
                            retry = retryCount

                            f.LogEvent(0, "DORLEMEX-Private", 0, sCommandText & " WORKED ", 0, "", "", "", 0)

                        Catch exc As SqlException When exc.Number = 1205
                            ' Earlier deadlocked retries fall through to the next pass; only a
                            ' deadlock on the final retry is rethrown. With retryCount 10, the
                            ' procedure runs at most eleven times.
                            If retry = retryCount Then
                                Throw (exc)
                            End If
                        End Try

                    Next

                End Try

            Finally
                ' Runs whether the call succeeded or is rethrowing.
                FinishCommand()
            End Try
        End If

        Return mlReturnValue

    End Function

    Public Function ExecNonQuery(ByVal oCommandType As CommandType, ByVal sCommandText As String, Optional SkipSQLInjectionTest As Boolean = True) As Long
        'Deprecated: use the overload above.
        'Execute a Non Query Command and return the return value
        Try
            PrepareCommand(oCommandType, sCommandText)
            ' For stored procedures ExecuteNonQuery gives rows affected, which is -1 when the
            ' procedure sets NOCOUNT on. Exceptions propagate to the caller after FinishCommand
            ' runs.
            mlReturnValue = moCommand.ExecuteNonQuery()
        Finally
            FinishCommand()
        End Try
        Return mlReturnValue

    End Function

    Public Function ExecuteDataset(ByVal sCommandText As String) As DataSet
        Return ExecuteDataset(CommandType.StoredProcedure, sCommandText)
    End Function
    ''' <summary>
    ''' Errors are caught and recorded with AddError, and an empty DataSet is returned, so callers
    ''' detect failure through ErrorCount rather than an exception.
    ''' </summary>
    Public Function ExecuteDataset(ByVal oCommandType As CommandType, ByVal sCommandText As String) As DataSet

        Dim oDataSet As New DataSet
        Dim oDataAdapter As New SqlDataAdapter

        Try
            PrepareCommand(oCommandType, sCommandText)
            oDataAdapter.SelectCommand = moCommand

            ' Fill leaves the connection in the state it found it, which is open after
            ' PrepareCommand. FinishCommand is what closes it.
            oDataAdapter.Fill(oDataSet)

            If oDataSet.Tables.Count > 0 Then
                If oDataSet.Tables(0).Rows.Count > 0 Then
                    mbPopulated = True
                Else
                    mbPopulated = False
                End If
            Else
                mbPopulated = False
            End If
        Catch ex As Exception
            ' On an error mbPopulated keeps whatever value the previous call gave it.
            AddError(ex.Message)
        Finally
            FinishCommand()
        End Try

        Return oDataSet

    End Function
    Public Function ExecuteDataView(ByVal sCommandText As String) As DataView
        Return ExecuteDataView(CommandType.StoredProcedure, sCommandText)
    End Function
    Public Function ExecuteDataView(ByVal oCommandType As CommandType, ByVal sCommandText As String) As DataView

        'Execute the procedure and return the default view of the first table

        Dim oDataSet As DataSet = ExecuteDataset(oCommandType, sCommandText)

        ' An empty DataSet, including one returned after an error, gives Nothing.
        If oDataSet.Tables.Count > 0 Then
            Return oDataSet.Tables(0).DefaultView
        Else
            Return Nothing
        End If


    End Function
    Public Function ExecuteDataTable(ByVal sCommandText As String) As DataTable
        Return ExecuteDataTable(CommandType.StoredProcedure, sCommandText)
    End Function
    Public Function ExecuteDataTable(ByVal oCommandType As CommandType, ByVal sCommandText As String) As DataTable

        Dim oDataSet As DataSet = ExecuteDataset(oCommandType, sCommandText)

        ' Only the first result set is returned; any later tables are dropped.
        If oDataSet.Tables.Count > 0 Then
            Return oDataSet.Tables(0)
        Else
            Return Nothing
        End If

    End Function

    Public Function ExecuteDataRow(ByVal sCommandText As String) As DataRow
        Return ExecuteDataRow(CommandType.StoredProcedure, sCommandText)
    End Function
    Public Function ExecuteDataRow(ByVal oCommandType As CommandType, ByVal sCommandText As String) As DataRow


        Dim oDataSet As DataSet = ExecuteDataset(oCommandType, sCommandText)

        If oDataSet.Tables.Count > 0 Then
            ' Only the first row of the first table is returned. No table or no rows gives
            ' Nothing.
            If oDataSet.Tables(0).Rows.Count > 0 Then
                Return oDataSet.Tables(0).Rows(0)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If

    End Function

    Public Function ExecuteASObject(ByVal oCommandType As CommandType, ByVal sCommandText As String, Optional ByVal fields As String = "") As ASObject

        Dim dr As DataRow
        dr = ExecuteDataRow(oCommandType, sCommandText)
        Dim serializer As New Converters.WJsonSerializer
        ' fields is passed through unchanged. dr can be Nothing when the query returned no rows.
        Return serializer.getASObjectFromDataRow(dr, fields)

    End Function

    Public Function ExecuteASObject(ByVal sCommandText As String) As ASObject
        Return ExecuteASObject(CommandType.StoredProcedure, sCommandText)
    End Function

    Public Function ExecuteASObject(ByVal sCommandText As String, ByVal fields As String) As ASObject
        Return ExecuteASObject(CommandType.StoredProcedure, sCommandText, fields)
    End Function


    Public Function ExecuteArrayList(ByVal sCommandText As String) As ArrayList
        Return ExecuteArrayList(CommandType.StoredProcedure, sCommandText)
    End Function
    Public Function ExecuteArrayList(ByVal oCommandType As CommandType, ByVal sCommandText As String) As ArrayList

        Dim oTable As DataTable = ExecuteDataTable(oCommandType, sCommandText)
        Dim arr As New ArrayList
        ' A failed query or one with no result set gives an empty list rather than Nothing.
        If oTable Is Nothing Then Return arr
        Dim ht As ASObject

        For Each _row As DataRow In oTable.Rows

            ht = New ASObject
            For Each dc As DataColumn In oTable.Columns
                ' Each row becomes an ASObject keyed by column name, with DBNull values copied as
                ' they are.
                ht(dc.ColumnName) = _row.Item(dc.ColumnName)
            Next
            arr.Add(ht)
        Next

        Return arr

    End Function
    Public Function ExecuteReader(ByVal sCommandText As String) As SqlDataReader
        Return ExecuteReader(CommandType.StoredProcedure, sCommandText)
    End Function
    Public Function ExecuteReader(ByVal oCommandType As CommandType, ByVal sCommandText As String) As SqlDataReader

        Dim oReader As SqlDataReader
        Dim oDataAdapter As New SqlDataAdapter

        ' FinishCommand is not called, because the connection must stay open while the caller
        ' reads the returned reader.
        PrepareCommand(oCommandType, sCommandText)

        If Not moConnectionOwnership = SqlConnectionOwnership.External Then
            ' CONNECTION.CLOSE called automatically when Reader closes 
            ' if the connection is under the Control of this class 
            ' (Internal)
            oReader = moCommand.ExecuteReader(CommandBehavior.CloseConnection)
        Else
            ' A connection owned by the caller stays open after the reader closes; closing it is
            ' left to the caller.
            oReader = moCommand.ExecuteReader()
        End If

        Return oReader

    End Function
    Public Function ExecScalar(ByVal sCommandText As String) As Object
        Return ExecScalar(CommandType.StoredProcedure, sCommandText)
    End Function
    Public Function ExecScalar(ByVal oCommandType As CommandType, ByVal sCommandText As String) As Object

        Dim oValue As Object

        ' AT Function completion the recordset and associated
        ' connection is implicitly scoped for destruction
        Try
            PrepareCommand(oCommandType, sCommandText)
            ' ExecuteScalar returns the first column of the first row, Nothing when there are no
            ' rows, and DBNull for a SQL null.
            oValue = moCommand.ExecuteScalar()
        Finally
            FinishCommand()
        End Try
        Return oValue

    End Function
    Public Function ExecXMLReader(ByVal sCommandText As String) As XmlReader
        Return ExecXMLReader(CommandType.StoredProcedure, sCommandText)
    End Function
    Public Function ExecXMLReader(ByVal oCommandType As CommandType, ByVal sCommandText As String) As XmlReader

        Dim oReader As XmlReader
        PrepareCommand(oCommandType, sCommandText)
        ' ExecuteXmlReader reads the result as a single XML stream, which fits queries using FOR
        ' XML.
        oReader = moCommand.ExecuteXmlReader()
        FinishCommand()
        Return oReader

    End Function

    ''' <summary>
    ''' Writes an array of ASObject rows into a table and returns False on any error, with the
    ''' message in Errors. For columnMappings "src|dest,Other", column dest is filled from key src
    ''' and column Other from key Other.
    ''' </summary>
    Public Function bulkCopyFromArray(ByVal sourceArray As Array, ByVal destinationTableName As String, Optional columnMappings As String = "") As Boolean

        ' A name with no schema gets the dbo schema. A qualified name is kept as given.
        If destinationTableName.Contains(".") = False Then destinationTableName = "dbo." & destinationTableName

        Try

            Dim bulk As SqlBulkCopy = New SqlBulkCopy(Connection)
            With bulk
                ' Split on an empty string gives one empty entry, which is why the loop is guarded
                ' by the Length test.
                Dim colMap As String() = columnMappings.Split(",")
                Dim colMapHash As New ASObject

                If columnMappings.Length > 0 Then
                    For Each s As String In colMap
                        If s.IndexOf("|") >= 0 Then
                            Dim ss As String() = s.Split("|")
                            ' An entry with more than one "|" splits into over two parts and is
                            ' ignored.
                            If ss.Length = 2 Then
                                .ColumnMappings.Add(ss(1), ss(1))
                                colMapHash(ss(1)) = ss(0)
                            End If
                        Else
                            .ColumnMappings.Add(s, s)
                        End If
                    Next
                End If

                'Quote each part of the table name so it cannot carry other SQL
                Dim quotedTableName As String = String.Join(".", destinationTableName.Split("."c).Select(Function(p) "[" & p.Replace("]", "]]") & "]"))
                ' Gives destTable the target's columns. If the query fails, ExecuteDataTable
                ' returns Nothing, and NewRow below throws into the Catch.
                Dim destTable As DataTable = ExecuteDataTable(CommandType.Text, "SELECT * FROM " & quotedTableName)

                Dim newRow As DataRow
                Dim colName As String
                ' Every element must be an ASObject; any other type throws InvalidCastException,
                ' which the Catch records.
                For Each sRow As ASObject In sourceArray
                    newRow = destTable.NewRow
                    For Each dc As DataColumn In destTable.Columns
                        ' A column named as a mapping target reads the source key given before its
                        ' "|". Any other column reads the key equal to its own name.
                        If Not colMapHash(dc.ColumnName) Is Nothing Then
                            colName = colMapHash(dc.ColumnName)
                        Else
                            colName = dc.ColumnName
                        End If
                        newRow(dc) = u.DBValue(sRow(colName))
                    Next dc
                    destTable.Rows.Add(newRow)
                Next sRow

                .DestinationTableName = destinationTableName
                ' ExecuteDataTable's FinishCommand may have closed the connection, so it is
                ' reopened before the copy.
                If Not moConnection.State = ConnectionState.Open Then moConnection.Open()
                ' Rows fetched by the SELECT are Unchanged, so the Added filter sends only the
                ' rows built in the loop above.
                .WriteToServer(destTable, DataRowState.Added)

            End With
            Return True
        Catch ex As Exception
            AddError(ex.Message)
            Return False
        Finally
            FinishCommand()
        End Try

    End Function

    Public Function Errors() As ArrayList

        ' Returns the live list, which RemoveParameters clears.
        Return mcolErrors

    End Function
    Public Function ErrorsHTML() As String
        Dim sRet As String = ""

        For Each err As String In mcolErrors
            If sRet.Length > 0 Then sRet &= "<br />"
            ' Each message is HTML-encoded before joining, so "a<b" and "c" become "a&lt;b<br
            ' />c".
            sRet &= HttpUtility.HtmlEncode(err)
        Next

        Return sRet
    End Function
    Public ReadOnly Property ErrorCount As String
        Get
            ' The Integer count is converted to String implicitly.
            Return mcolErrors.Count
        End Get
    End Property
    Private Sub AddError(err As String)

        mcolErrors.Add(err)

    End Sub

    'Constructors
    Public Sub New()

        mbConnectionSet = False
        'If no connection string is defined use the current default
        moConnection.ConnectionString = u.GetConnectionString()
        mbConnectionSet = True

        mbPopulated = False

    End Sub

    Public Sub New(ByVal ConnectionString As String)

        moConnection.ConnectionString = ConnectionString
        moConnectionOwnership = SqlConnectionOwnership.Internal
        mbConnectionSet = True
        mbPopulated = False

    End Sub

    Public Sub New(ByRef oConnection As SqlConnection)

        moConnection = oConnection
        ' Same as SetConnection(SqlConnection): the caller's connection is shared and marked
        ' External, which changes how ExecuteReader and SetTransaction behave.
        moConnectionOwnership = SqlConnectionOwnership.External
        mbConnectionSet = True
        mbPopulated = False

    End Sub

End Class
