' Deletes contacts (tUser rows) with permission checks and merges duplicate contacts into one
' surviving record. deleteContact and deleteAllContactsForACompany load the caller's
' deleteContacts and editOtherContacts rights into the shared fields canDeleteContacts and
' canEditOtherContacts, then call deleteContactsByKey, which reads those fields, so the rights
' must be set before it runs. Both merge entry points query the candidate contacts ordered by
' [User Date Updated] and treat the first row as the target. They copy empty fields into the
' target through mergeContact, save it with updateContact, and then call sptUserMergeContact once
' for each source contact. Merge results go back to the UI as text in each row's "status" field
' rather than as request-level errors.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Namespace sales
Partial Public Class Contact : Inherits GALTEVIO.Framework.RemoteObjectHandler : Implements IValidation

#Region "Actions"


#Region "Delete Contact"

    ''' <summary>
    ''' Parameters are removed first so that values left over from an earlier call are not sent with
    ''' sptActivityLinkUpdate. The "insert" action adds the link, and updateEntityLatest is then
    ''' called for the same entity and key.
    ''' </summary>
    Private Sub addActivityLink(ByVal activityKey As Long, ByVal entity As String, ByVal entityKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", activityKey, 0, 0)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        d.AddParameter("@Action", "insert", 0, 0)
        d.ExecNonQuery("sptActivityLinkUpdate")

        Dim act As New Activity
        act.updateEntityLatest(entity, entityKey)

    End Sub


    ''' <summary>
    ''' initRequest fills parms, userKey and companyKey, and this method returns the bare response
    ''' if it fails. The contact to delete is parms "UserKey". The Boolean result of
    ''' deleteContactsByKey is not checked here, so the caller only learns of a refused delete
    ''' through any errors that were appended to the response.
    ''' </summary>
    Public Function deleteContact(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        Dim f As New GALTEVIO.Framework.Functions
        ' These rights must be loaded before deleteContactsByKey, which reads the two fields but
        ' never sets them.
        canDeleteContacts = f.GetUserRight(userKey, "deleteContacts")
        canEditOtherContacts = f.GetUserRight(userKey, "editOtherContacts")

        deleteContactsByKey(parms.Item("UserKey"), userKey, companyKey)

        setEndTime()
        Return response
    End Function


    ''' <summary>
    ''' No request is involved here, so the shared userKey and companyKey are set from the arguments
    ''' before anything runs. Every contact linked to LinkedCompanyKey is attempted with the "UI"
    ''' application tag.
    ''' </summary>
    Public Function deleteAllContactsForACompany(ByVal LinkedCompanyKey As Long, ByVal lUserKey As Long, ByVal lCompanyKey As Long)
        userKey = lUserKey
        companyKey = lCompanyKey
        Dim row As DataRow
        Dim f As New GALTEVIO.Framework.Functions
        canDeleteContacts = f.GetUserRight(userKey, "deleteContacts")
        canEditOtherContacts = f.GetUserRight(userKey, "editOtherContacts")

        d.RemoveParameters(False)
        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, "Select UserKey from tUser (nolock) Where CompanyKey = " & LinkedCompanyKey)
        ' The loop runs only when the query returned rows. A contact that cannot be deleted is
        ' skipped, and the loop carries on with the others.
        If d.Populated Then
            For Each row In dt.Rows
                deleteContactsByKey(row("UserKey"), lUserKey, lCompanyKey, "UI")
            Next
        End If

        'delete the references in the contacts
        d.RemoveParameters(False)
        ' Contacts whose delete was refused still point at the company, so their CompanyKey is
        ' cleared to unlink them.
        d.ExecNonQuery(CommandType.Text, "Update tUser Set CompanyKey = NULL Where CompanyKey = " & LinkedCompanyKey, True)
    End Function


    ''' <summary>
    ''' Permission rule: a contact in the caller's own folder (FolderUserKey = caller) can always be
    ''' deleted. A top-level contact (FolderUserKey 0 or null) needs the deleteContacts right, plus
    ''' either ownership or editOtherContacts. Example: caller 17, contact with FolderUserKey 0 and
    ''' OwnerKey 42, deleteContacts True, editOtherContacts False, so okToDelete stays False.
    ''' </summary>
    Public Function deleteContactsByKey(ByVal DeleteUserKey As Long, ByVal lUserKey As Long, ByVal lCompanyKey As Long, Optional ByVal application As String = "UI") As Boolean

        userKey = lUserKey
        companyKey = lCompanyKey

        Dim f As New GALTEVIO.Framework.Functions
        Dim session As New GALTEVIO.Framework.DBSession
        ' The caller's session is loaded here because LogEvent needs it after a successful delete.
        session.Load("user", userKey, False)
        Dim userRow As DataRow = f.GetUserRow(DeleteUserKey)
        Dim okToDelete As Boolean = False
        Dim deleteUserName As String = f.GetUserName(DeleteUserKey)
        Dim OwnerName As String = ""
        ' The owner's name is looked up only when OwnerKey is positive, and it goes into the log
        ' entry.
        If u.OverrideNull(userRow("OwnerKey"), 0) > 0 Then OwnerName = f.GetUserName(userRow("OwnerKey"))

        'if the contact belong to any user then that user is able to delete the contact
        If u.OverrideNull(userRow("FolderUserKey"), 0) = userKey Then
            okToDelete = True
        End If

        ' This check is separate from the folder check above, so either branch alone can allow the
        ' delete.
        If u.OverrideNull(userRow("FolderUserKey"), 0) = 0 And canDeleteContacts = True Then 'top level contact
            If u.OverrideNull(userRow("OwnerKey"), 0) = userKey Then
                okToDelete = True
            Else
                If canEditOtherContacts = True Then
                    okToDelete = True
                End If
            End If
        End If

        If okToDelete = True Then
            'Do the delete
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", DeleteUserKey, 0, 0)
            d.AddParameter("@ModifiedByKey", userKey, 0, 0)
            d.AddParameter("@Application", application, 0, 0)
            d.ExecNonQuery("sptUserDeleteContact")
            ' A negative return code means the procedure refused the delete, and each known code
            ' maps to a user-facing reason. For example, -9 reports existing expense reports. A
            ' negative code not listed here still returns False but appends no message.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -2
                        appendError("This person can not be deleted because they are on an approval list for project files", "row", "", "")
                    Case -5
                        appendError("This person can not be deleted because they have calendar events that they have created", "row", "", "")
                    Case -6
                        appendError("This person can not be deleted because they are listed as an attendee on meeting(s)", "row", "", "")
                    Case -7
                        appendError("This person can not be deleted because they are listed as the approver on a change order", "row", "", "")
                    Case -8
                        appendError("This person can not be deleted because they have contact activities tied to them", "row", "", "")
                    Case -9
                        appendError("This person can not be deleted because they have existing expense reports", "row", "", "")
                    Case -10
                        appendError("This person can not be deleted because they added or have files checked out of the digital asset system", "row", "", "")
                    Case -11
                        appendError("This person can not be deleted because they have added revisions to files", "row", "", "")
                    Case -12
                        appendError("This person can not be deleted because they have added forms to the system", "row", "", "")
                    Case -13
                        appendError("This person can not be deleted because they have attached files to a tracking form", "row", "", "")
                    Case -14
                        appendError("This person can not be deleted because they are listed as the approver or primary contact on an invoice", "row", "", "")
                    Case -15
                        appendError("This person can not be deleted because they are either the contact or the account manager on a opportunity", "row", "", "")
                    Case -16
                        appendError("This person can not be deleted because they have added links to the system", "row", "", "")
                    Case -17
                        appendError("This person can not be deleted because they have added questions or replies to the system", "row", "", "")
                    Case -18
                        appendError("This person can not be deleted because they have been sent questions to answer", "row", "", "")
                    Case -19
                        appendError("This person can not be deleted because they are listed as the approver on purchase orders", "row", "", "")
                    Case -20
                        appendError("This person can not be deleted because they have created custom reports", "row", "", "")
                    Case -21
                        appendError("This person can not be deleted because they have existing timesheets", "row", "", "")
                    Case -22
                        appendError("This person can not be deleted because they are listed as the approver on a vendor invoice.", "row", "", "")
                    Case -23
                        appendError("This person can not be deleted because they are listed as the primary contact on an estimate.", "row", "", "")
                    Case -24
                        appendError("This person can not be deleted because they are listed as the internal approver on an estimate.", "row", "", "")
                End Select
                Return False
            End If

            ' The log entry is written only after the procedure has succeeded, using the names
            ' looked up before the delete.
            f.LogEvent(session, "Contact", DeleteUserKey, "Deleted", 0, "Contact " & deleteUserName & " was deleted", OwnerName, "", 0)


            Dim act As New Activity
            ' Removes the activity records for the deleted contact, keyed as entity "tUser".
            act.deleteAllForAnEntity("tUser", DeleteUserKey, userKey, companyKey)

            Return True

        Else
            ' A permission refusal appends no error, so the caller sees only False.
            Return False
        End If

    End Function

#End Region

#Region "Merge Contact Duplicates"

    ''' <summary>
    ''' Each element of parms "rows" describes one duplicate group by its values for the columns
    ''' named in parms "fieldList". The group is re-queried and merged, and the outcome is written
    ''' to that row's status.
    ''' </summary>
    Public Function mergeHeaderDupes(ByVal request As ASObject) As ASObject

        Dim row As ASObject
        Dim i As Integer
        Dim j As Integer
        Dim sql As String
        Dim where As New System.Text.StringBuilder
        Dim orderBy As String = ""
        Dim fields As System.Array
        Dim field As ASObject
        Dim fieldName As String
        Dim ds As DataSet
        Dim userKeyInt As Integer = 0
        Dim fromUserRow As ASObject
        Dim toUserRow As ASObject
        Dim rows As System.Array
        Dim rowsRequest As New RemoteObjectRequest(companyKey, userKey)
        If initRequest(request) = False Then Return response

        Dim session As New GALTEVIO.Framework.DBSession
        session.Load("user", userKey, False)
        ' The folderKeys text is appended directly after the company filter below, so it must
        ' already be a SQL fragment that IsFolderFilter has accepted.
        If Not IsFolderFilter(parms.Item("folderKeys")) Then Return response

        Try
            Dim child As Object
            Dim userObj As ASObject
            Dim userKeyDouble As Long
            Dim deleteList As New ArrayList
            ' The two arrays from the request drive the loops below. Rows are the groups, and
            ' fields are the match columns applied to every group.
            rows = parms.Item("rows")
            fields = parms.Item("fieldList")

            For i = 0 To rows.Length - 1
                'Get the header contacts info for owner and folder key and any fields being updated
                row = rows(i)
                where.Clear()
                ' deleteList and the where clause are rebuilt for each group, so keys from one
                ' group never reach the merge calls of another.
                deleteList.Clear()
                ' FullUser counts the contact's tActivationLog rows, and checkForFullUsers uses it
                ' to refuse the merge.
                sql = "select UserKey, isnull((select count(*) from tActivationLog where UserKey = vListing_Contact.UserKey), 0) as FullUser from vListing_Contact (nolock) where OwnerCompanyKey = " & companyKey.ToString

                'criteria based upon the fields selected for matching like email, last name, first name, address, phone, fax etc
                For j = 0 To fields.Length - 1
                    field = fields(j)

                    fieldName = field.Item("field")
                    ' Brackets are stripped so that the name can be used as the key into the row
                    ' and then rewrapped as [name] in the SQL.
                    fieldName = fieldName.Replace("[", "")
                    fieldName = fieldName.Replace("]", "")

                    ' A missing value matches only null columns. Otherwise single quotes are
                    ' doubled, so a value of O'Neil becomes 'O''Neil'.
                    If row(fieldName) Is Nothing Then
                        where.Append(" and [" & fieldName & "] is null ")
                    Else
                        where.Append(" and [" & fieldName & "] = '" & Replace(row(fieldName), "'", "''") & "'")
                    End If
                Next

                ' mergeDirection 1 makes the least recently updated contact the target. Any other
                ' value makes the most recently updated one the target.
                If parms.Item("mergeDirection") = 1 Then 'ascending
                    orderBy = " order by [User Date Updated] asc"
                Else
                    orderBy = " order by [User Date Updated] desc" 'descending
                End If

                sql = sql & parms.Item("folderKeys") & where.ToString
                ' When the session is restricted to GL companies, only contacts sharing a GL
                ' company with the caller can be merged.
                If session.RestrictToGLCompany = True Then
                    sql = sql & vbCrLf & " And UserKey in ( " & vbCrLf
                    sql = sql & " select distinct contact.EntityKey " & vbCrLf
                    sql = sql & " from            tGLCompanyAccess contact (nolock) " & vbCrLf
                    sql = sql & " inner join      tUserGLCompanyAccess me (nolock) on contact.GLCompanyKey = me.GLCompanyKey " & vbCrLf
                    sql = sql & " where           me.UserKey = " & userKey & vbCrLf
                    sql = sql & " and             contact.Entity = 'tUser' " & vbCrLf
                    sql = sql & " ) " & vbCrLf
                End If
                sql = sql & orderBy

                ds = d.ExecuteDataset(CommandType.Text, sql)

                If d.Populated Then
                    ' Only the sources are checked, so the target itself may be a full user.
                    If checkForFullUsers(d, ds) = False Then
                        addRowError(row, "One or more of the contacts you are tring to merge from is or has been a full user, the contacts cannot be merged")
                    Else
                        userKeyInt = 0
                        For Each child In ds.Tables(0).Rows
                            ' userKeyInt counts the rows handled so far, and 0 means this row is
                            ' the target.
                            If userKeyInt = 0 Then 'First one so it is the one to update

                                userKeyDouble = child("UserKey")
                                userObj = getUserBasic(child("UserKey"))
                                toUserRow = RemoteObjectRequest.getASObjectFromFirstRow(userObj, "contact")
                                ' Continue For skips the increment below, so if the target cannot
                                ' be loaded, the next candidate is tried as the target.
                                If toUserRow.Item("UserKey") Is Nothing Then
                                    addRowError(row, "The contact to merge to could not be found, please refresh your list using the 'Find Duplicates' button")
                                    Continue For
                                End If

                            Else 'merging from it to the first one so don't update

                                userObj = getUserBasic(child("UserKey"))
                                fromUserRow = RemoteObjectRequest.getASObjectFromFirstRow(userObj, "contact")
                                ' A source that cannot be loaded is not added to deleteList, so it
                                ' is neither merged nor deleted.
                                If fromUserRow.Item("UserKey") Is Nothing Then
                                    addRowError(row, "The contact to merge from could not be found, please refresh your list using the 'Find Duplicates' button")
                                    Continue For
                                End If
                                ' Keys are collected here and merged only after the target has
                                ' been saved successfully.
                                deleteList.Add(child("UserKey"))

                                'cycle through all the fields in the from contact and if any are null in the to contact 
                                'then move them over, fields already populated will be left as they are despite which is better
                                mergeContact(fromUserRow, toUserRow)

                            End If
                            ' The counter moves past the target here, so every later row is
                            ' handled as a source.
                            userKeyInt += 1
                        Next

                        'Do the update of the to record
                        If toUserRow.Item("UserKey") IsNot Nothing Then updateContact(toUserRow)

                        'Cycle through the deleteList and move all the related data for each one into the up item
                        If response.ContainsKey("errors") Then
                            ' Errors now in the response, such as those raised while saving the
                            ' target, are copied onto this group's status and removed. The request
                            ' then does not fail as a whole, and later groups start clean. The
                            ' merge procedure is skipped for this group.
                            Dim errList As ArrayList = response("errors")
                            For k As Integer = 0 To errList.Count - 1
                                addRowError(row, errList(k).item("message"))
                            Next
                            response.Remove("errors")
                        Else
                            For k As Integer = 0 To deleteList.Count - 1
                                ' Parameters are cleared for each source so that the previous
                                ' call's keys are not sent again.
                                d.Parameters.Clear()
                                d.AddParameter("@OldUserKey", deleteList(k))
                                d.AddParameter("@NewUserKey", userKeyDouble)
                                d.AddParameter("@MergedBy", userKey)
                                d.ExecNonQuery("sptUserMergeContact")
                                ' Any return other than 1 counts as failure and stops merging the
                                ' remaining sources of this group.
                                If d.ReturnValue <> 1 Then

                                    'BUG #60-002
                                    addRowError(row, "Ther were some errors trying to merge some of the duplicate contacts")
                                    Exit For
                                End If
                            Next
                            ' "merged" is written only when the status is still blank, so any
                            ' error recorded on this row keeps its text instead.
                            If u.OverrideBlank(row("status")).Length = 0 Then
                                row("status") = "merged"
                            End If

                        End If
                    End If 'checked for full users
                Else
                    ' An empty result means the group no longer matches the current data.
                    addRowError(row, "No contacts were found to merge, please refresh your list using the 'Find Duplicates' button")
                End If 'dataset populated
            Next

            ' The rows are returned with their updated status fields so the grid can show the
            ' result for each group.
            response.Add("rows", rows)
            d.CloseConnection()
        Catch ex As Exception
            ' An exception ends the whole loop and is reported at request level, and the rows are
            ' not added to the response.
            appendError(ex.Message, "row")
        Finally
            ' d is disposed in every path, including after the exception.
            If (d IsNot Nothing) Then
                d.Dispose()
            End If
        End Try
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' All selected rows that are not already merged form a single group, picked by UserKey instead
    ''' of by field matching. One failure marks every row, and success marks only the selected ones.
    ''' </summary>
    Public Function mergeDetailDupes(ByVal request As ASObject) As ASObject

        Dim row As ASObject
        Dim i As Integer
        Dim j As Integer
        Dim sql As String
        Dim where As New System.Text.StringBuilder
        Dim orderBy As String = ""
        Dim fields As System.Array
        Dim field As ASObject
        Dim fieldName As String
        Dim ds As DataSet
        Dim userKeyInt As Integer = 0
        Dim fromUserRow As ASObject
        Dim toUserRow As ASObject
        Dim rows As System.Array
        Dim rowsRequest As New RemoteObjectRequest(companyKey, userKey)
        Dim userKeys As String = ""
        ' abort records any failure so that the rows are not marked merged at the end.
        Dim abort As Boolean = False
        If initRequest(request) = False Then Return response

        Try
            Dim child As Object
            Dim userObj As ASObject
            Dim userKeyDouble As Long
            Dim deleteList As New ArrayList
            rows = parms.Item("rows")

            For i = 0 To rows.Length - 1
                'find all the selected rows to see what folders need to be affected
                row = rows(i)
                ' A row counts when "selected" is 1 and its status is not already "merged".
                ' setStatusAllRows uses the same test later.
                If u.OverrideBlank(row("selected"), 0) = 1 And u.OverrideBlank(row("status")) <> "merged" Then
                    If userKeys.Length > 0 Then
                        ' CLng converts each key to a number before it is joined into the IN list.
                        ' For example, keys 5 and 9 give "5,9".
                        userKeys = userKeys & "," & CLng(row("UserKey")).ToString
                    Else
                        userKeys = CLng(row("UserKey")).ToString
                    End If
                End If
            Next

            ' Unlike the header merge, this query applies no folder filter and no GL company
            ' restriction, only the owner company.
            sql = "select UserKey, isnull((select count(*) from tActivationLog where UserKey = vListing_Contact.UserKey), 0) as FullUser from vListing_Contact (nolock) where OwnerCompanyKey = " & companyKey.ToString & " and UserKey in (" & userKeys & ")"

            If parms.Item("mergeDirection") = 1 Then 'ascending
                orderBy = " order by [User Date Updated] asc"
            Else
                orderBy = " order by [User Date Updated] desc" 'descending
            End If

            sql = sql & orderBy

            ds = d.ExecuteDataset(CommandType.Text, sql)
            If d.Populated Then
                ' A full user among the sources stops the whole group and writes the message onto
                ' every row.
                If checkForFullUsers(d, ds) = False Then
                    abort = True
                    addDetailErrors(rows, "One or more of the contacts you are tring to merge from is or has been a full user, the contacts cannot be merged")
                Else
                    userKeyInt = 0

                    For Each child In ds.Tables(0).Rows
                        If userKeyInt = 0 Then 'First one so it is the one to update

                            userKeyDouble = child("UserKey")
                            userObj = getUserBasic(child("UserKey"))
                            toUserRow = RemoteObjectRequest.getASObjectFromFirstRow(userObj, "contact")
                            If toUserRow.Item("UserKey") Is Nothing Then
                                abort = True
                                addDetailErrors(rows, "The contact to merge to could not be found, please refresh your list using the 'Find Duplicates' button")
                                ' Unlike the header merge, a missing target ends the loop. The
                                ' target key is then Nothing, so the update and merge steps below
                                ' are skipped.
                                Exit For
                            End If

                        Else 'merging from it to the first one so don't update

                            userObj = getUserBasic(child("UserKey"))
                            fromUserRow = RemoteObjectRequest.getASObjectFromFirstRow(userObj, "contact")
                            If fromUserRow.Item("UserKey") Is Nothing Then
                                abort = True
                                addDetailErrors(rows, "The contact to merge from could not be found, please refresh your list using the 'Find Duplicates' button")
                                ' The missing source is skipped and abort is set, but the other
                                ' sources still merge.
                                Continue For
                            End If
                            deleteList.Add(child("UserKey"))

                            'cycle through all the fields in the from contact and if any are null in the to contact 
                            'then move them over, fields already populated will be left as they are despite which is better
                            mergeContact(fromUserRow, toUserRow)

                        End If
                        userKeyInt += 1
                    Next

                    'Do the update of the to record
                    If toUserRow.Item("UserKey") IsNot Nothing Then updateContact(toUserRow)

                    'Cycle through the deleteList and move all the related data for each one into the up item
                    If response.ContainsKey("errors") Then
                        ' Errors from saving the target are spread to every row and then removed
                        ' from the response, so the request itself does not report them.
                        abort = True
                        Dim errList As ArrayList = response("errors")
                        For k As Integer = 0 To errList.Count - 1
                            addDetailErrors(rows, errList(k).item("message"))
                        Next
                        response.Remove("errors")
                    Else
                        ' The loop counter i is reused here. This is possible because the row scan
                        ' above has already finished.
                        For i = 0 To deleteList.Count - 1
                            d.Parameters.Clear()
                            d.AddParameter("@OldUserKey", deleteList(i))
                            d.AddParameter("@NewUserKey", userKeyDouble)
                            d.AddParameter("@MergedBy", userKey)
                            d.ExecNonQuery("sptUserMergeContact")
                            If d.ReturnValue <> 1 Then

                                'BUG #60-002
                                abort = True
                                addDetailErrors(rows, "There were some errors trying to merge some of the duplicate contacts")
                                Exit For

                            End If
                        Next
                    End If

                    'set the selected rows that are not merged yet to merged for the UI
                    If abort = False Then
                        ' Only a fully successful run marks the selected rows as merged.
                        setStatusAllRows(rows, "merged")
                    End If
                End If 'checked for full users
            Else
                abort = True
                addDetailErrors(rows, "No contacts were found to merge, please refresh your list using the 'Find Duplicates' button")
            End If

            ' The rows are returned even after an abort, carrying the error text in their status.
            response.Add("rows", rows)

        Catch ex As Exception
            appendError(ex.Message, "row")
        Finally
            If (d IsNot Nothing) Then
                d.Dispose()
            End If
        End Try
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' The test matches the one used to build the key list, so exactly the rows that were merged
    ''' receive the new status.
    ''' </summary>
    Private Sub setStatusAllRows(ByRef rows As System.Array, ByVal status As String)
        Dim k As Integer
        Dim row As ASObject
        For k = 0 To rows.Length - 1
            row = rows(k)
            If u.OverrideBlank(row("selected"), 0, "") = 1 And u.OverrideBlank(row("status")) <> "merged" Then
                row("status") = status
            End If
        Next
    End Sub

    ''' <summary>
    ''' The same message is added to every row, whether or not it is selected, because the detail
    ''' merge treats all rows as one group.
    ''' </summary>
    Private Sub addDetailErrors(ByRef rows As System.Array, ByVal err As String)
        Dim k As Integer
        Dim row As ASObject
        For k = 0 To rows.Length - 1
            row = rows(k)
            addRowError(row, err)
        Next
    End Sub
    'BUG #60-002
    Private Function checkForFullUsers(ByRef d As GALTEVIO.Framework.DAL, ByRef ds As DataSet) As Boolean
        ' Returns False when any row after the first has FullUser above 0, and skips the first row
        ' because it is the target. Example: FullUser values 3,0,0 give True, while 0,0,1 give
        ' False. A result that is not populated gives True.
        Dim child As Object
        Dim cnt As Integer = 0
        If d.Populated Then
            For Each child In ds.Tables(0).Rows
                If cnt > 0 Then
                    If child("FullUser") > 0 Then
                        Return False
                    End If
                End If
                cnt += 1
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fields are copied only where the target holds DBNull, and a key missing from the target is
    ''' left alone. With several sources, the first in query order fills a field and later sources
    ''' find it already set. For example, if the target's Fax is null and two sources have faxes,
    ''' the first source's fax is kept.
    ''' </summary>
    Private Sub mergeContact(ByRef fromContact As ASObject, ByRef toContact As ASObject)
        'cycle through all the fields in the from contact and if any are null in the to contact 
        '(and they are the same type of field and not the address keys - the addresses need to be moved later)
        'then move them over, fields already populated will be left as they are despite which is better 
        Dim item As DictionaryEntry
        ' Each entry is read from the source object and looked up by the same key in the target.
        For Each item In fromContact
            Select Case item.Key
                ' These keys are excluded so that the target keeps its own address and custom
                ' field records. Each source's linked data is moved later by sptUserMergeContact.
                Case "AddressKey", "HomeAddressKey", "OtherAddressKey", "CustomFieldKey"
                    'do nothing because the addressStuff is going to be moved later
                Case Else 'everything else is moved over if the destination is empty and the from field is populated
                    ' Only DBNull counts as empty, so a blank string in the target is not
                    ' overwritten.
                    If IsDBNull(toContact.Item(item.Key)) Then
                        toContact.Item(item.Key) = fromContact.Item(item.Key)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Status text is cumulative. A second error is added on a new line, and the earlier text
    ''' stays, so a status that is not blank also stops the header merge from writing "merged".
    ''' </summary>
    Private Sub addRowError(ByRef row As ASObject, ByVal err As String)
        'add records to the status field of the ui grid
        If u.OverrideBlank(row("status")).Length > 0 Then
            row("status") = row("status") + vbCrLf + err
        Else
            row("status") = err
        End If
    End Sub

#End Region


#End Region
End Class
End Namespace
