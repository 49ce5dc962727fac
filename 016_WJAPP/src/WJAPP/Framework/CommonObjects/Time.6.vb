' Handles two client requests for time entries: counting a user's open to-dos on a task, and
' saving a batch of edited time lines. The save path first works out whose time is being written
' (from the request, from the timesheet's owner, or from the caller). It then runs access and
' company checks, any of which ends the request early with an error or access-denied response.
' Finally it applies updated, inserted and deleted lines in that order. Results go back through
' the shared response object: touched project keys under otherData, and old/new key pairs built by
' createMapItem under keyMap.
Imports GALTEVIO.Framework
Imports WJState = GALTEVIO.Framework.State
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.CommonObjects
Imports WJAPP.Framework
Imports WJAPP.API
Imports MELVOTRO.Framework.CommonObjects

Namespace WJAPP.Framework.CommonObjects
    Partial Public Class Time
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation
#Region "Methods"
        Public Function getToDoCount(ByVal request As ASObject) As ASObject
            ' Both request methods return the response untouched when initRequest fails, before
            ' any parms or d access.
            If Not initRequest(request) Then
                Return response
            End If

            ' Clears parameters left on d by earlier calls; TaskUserKey is always sent as 0 here.
            d.RemoveParameters(False)
            d.AddParameter("@TaskUserKey", 0L)
            d.AddParameter("@TaskKey", parms("TaskKey"))
            d.AddParameter("@UserKey", parms("UserKey"))
            Dim openToDoRow As DataRow = d.ExecuteDataRow("sptTaskUserGetOpenToDos")
            ' Reads the OpenToDos column from the single row the procedure returns.
            Dim ToDoCount As Integer = openToDoRow("OpenToDos")
            response("openToDoCount") = ToDoCount
            Return setResponse()

        End Function
        Public Overrides Function updateData(request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If

            ' meLongKey is taken from timeEntryUserKey in the request, falling back to the
            ' signed-in userKey when that is blank.
            Dim meLongKey As Long = u.OverrideBlank(parms("timeEntryUserKey"), userKey)
            Dim timeUserKey As Long = u.OverrideBlank(parms("userKey"), 0L)
            Dim timeSheetKey As Long = u.OverrideBlank(parms("timesheetKey"), 0L)
            Dim removeOldTimeEntry As Boolean = u.OverrideBlank(parms("removeOldTimeEntry"), False)
            Dim source As String = setSource()
            APIBase.writeToFileLog("Calling check access")
            If Not checkAccess("tUser_Employee", meLongKey) Then
                Return setResponseAccessDenied()
            End If
            APIBase.writeToFileLog("Getting timeuserkey")
            ' With a timesheet, the caller needs timesheet access, and a missing timeUserKey comes
            ' from the timesheet's owner. Without one, the time defaults to meLongKey.
            If timeSheetKey > 0 Then
                If Not checkAccess("tTimesheet", timeSheetKey) Then
                    Return setResponseAccessDenied()
                End If
                If timeUserKey = 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@TimeSheetKey", timeSheetKey)
                    Dim tsObj As ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptTimeSheetGet"))
                    If tsObj Is Nothing Then
                        appendError("-407", "row", timeSheetKey, "time")
                        Return setResponse()
                    End If
                    ' A timesheet that is not found and one from another company both return the
                    ' same -407 error.
                    If tsObj("CompanyKey") <> companyKey Then
                        appendError("-407", "row", timeSheetKey, "time")
                        Return setResponse()
                    End If
                    timeUserKey = u.OverrideBlank(tsObj("UserKey"), 0L, "")
                End If
            Else
                If timeUserKey = 0 Then
                    timeUserKey = meLongKey
                End If
            End If
            ' Writing time for a different user needs employee access to that user, unless the
            ' apiInactiveTimeAdd customization is on.
            If timeUserKey <> meLongKey Then
                If Not hasCustomization("apiInactiveTimeAdd") Then
                    APIBase.writeToFileLog("Calling check access - does not have inactive time customization")
                    If Not checkAccess("tUser_Employee", timeUserKey) Then
                        Return setResponseAccessDenied()
                    End If
                End If
            End If
            APIBase.writeToFileLog("Check if user can access time")
            If Not userCanAccessTime(timeUserKey) Then
                appendError("-906", "row", timeSheetKey, "time")
                Return setResponse()
            End If

            Dim insertedItems As Array = parms("lines")("insertedItems")
            Dim updatedItems As Array = parms("lines")("updatedItems")
            Dim deletedItems As Array = parms("lines")("deletedItems")
            ' Permissions are rebuilt for the signed-in userKey before the line handlers run.
            permissions = New GALTEVIO.Framework.Rights(userKey)
            Dim i As Long
            Dim keyMap As New ArrayList
            Dim lines As Array
            Dim new_key As String
            Dim otherData As New ASObject
            If updatedItems IsNot Nothing Then
                lines = updatedItems
                For i = 0 To lines.Length - 1
                    APIBase.writeToFileLog("calling updateline from updated items")
                    ' otherData works as a set: each ProjectKey seen in updated or inserted lines
                    ' is stored once as a key with value True.
                    otherData(u.OverrideBlank(lines(i)("ProjectKey"), 0L, "")) = True
                    new_key = updateLine(lines(i), timeUserKey, timeSheetKey, source)
                    ' Only a returned key longer than five characters is added to keyMap; shorter
                    ' results leave the client's TimeKey unmapped.
                    If new_key.Length > 5 Then
                        keyMap.Add(createMapItem(u.OverrideBlank(lines(i)("TimeKey")), new_key))
                    End If
                Next
            End If
            If insertedItems IsNot Nothing Then
                lines = insertedItems
                For i = 0 To lines.Length - 1
                    Dim sql As String = ""
                    APIBase.writeToFileLog("calling update line from inserted items")
                    otherData(u.OverrideBlank(lines(i)("ProjectKey"), 0L, "")) = True
                    new_key = updateLine(lines(i), timeUserKey, timeSheetKey, source)
                    If new_key.Length > 5 Then
                        keyMap.Add(createMapItem(u.OverrideBlank(lines(i)("TimeKey")), new_key))
                        ' After a successful insert, this optionally removes the matching
                        ' tTime_DELETED row, limited to timeUserKey's own rows.
                        If removeOldTimeEntry Then
                            Dim timeDeletedKey As Long = u.OverrideBlank(lines(i)("TimeDeletedKey"), 0L, "")
                            sql = " DELETE tTime_DELETED WHERE Time_DELETED_Key  =  @TimeDeletedKey AND UserKey = @UserKey"
                            d.RemoveParameters(False)
                            d.AddParameter("@TimeDeletedKey", timeDeletedKey)
                            d.AddParameter("@UserKey", timeUserKey)
                            d.ExecNonQuery(CommandType.Text, sql)
                        End If
                    End If
                Next
            End If
            If deletedItems IsNot Nothing Then
                lines = deletedItems
                For i = 0 To lines.Length - 1
                    APIBase.writeToFileLog("calling delete line from deleted items")
                    deleteLine(lines(i))
                    If Not IsNothing(lines(i)("WorkDate")) Then
                        ' diff is one more than the day offset from today, folded to a weekday
                        ' index. For WorkDate three days ago, DateDiff is -3, so diff is -2, then
                        ' 7 - 2 = 5 and the key is "-5". For ten days ahead, 11 Mod 7 gives "-4".
                        Dim diff As Short = DateDiff(DateInterval.Day, Today, CDate(lines(i)("WorkDate"))) + 1L
                        If diff < 0 Then
                            diff = CShort(7 - ((diff * -1) Mod 7))
                        Else
                            diff = CShort(diff Mod 7)
                        End If
                        ' Deleted lines get a negative, day-based key in place of a database key,
                        ' and only when WorkDate is present.
                        new_key = "-" + diff.ToString()
                        keyMap.Add(createMapItem(u.OverrideBlank(lines(i)("TimeKey")), new_key))
                    End If
                Next
            End If
            response("otherData") = otherData
            response("keyMap") = keyMap.ToArray
            Return setResponse()
        End Function
        ''' <summary>
        ''' Builds one keyMap entry tagged with table "lines", pairing the client's old TimeKey with
        ''' the key to use from now on.
        ''' </summary>
        Private Function createMapItem(ByVal oldKey As String, ByVal newKey As String) As ASObject
            Dim returnObject As New ASObject
            returnObject("table") = "lines"
            returnObject("NewKey") = newKey
            returnObject("OldKey") = oldKey
            Return returnObject
        End Function
#End Region

    End Class

End Namespace
