' Applies one bulk edit to many contacts in tUser for a remote client request. The comma-separated
' keys in the options object are first normalised to integers and checked against the caller's
' rights. They then feed one dynamically built UPDATE, plus per-key stored-procedure calls for
' mailing lists, GL company access and custom fields. The inherited response and db helper are
' shared across every step, so each block clears db parameters before reusing it. Failures become
' error entries on the response instead of propagating.
Imports GALTEVIO.Framework
Imports WJFramework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports GALTEVIO.Framework.ControlArray

Namespace sales
Partial Public Class Contact
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    Public Function updateMultiple(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' initRequest must succeed before parms, db and response are used; when it fails, the
        ' response it already prepared is returned unchanged.
        If Not Me.initRequest(request, True, False) Then
            Return response
        End If
        Try
            Dim options As ASObject = parms.Item("options")

            Dim userKeys As String = options("UserKeys")
            ' Each key is parsed with CLng and written back, so " 12, 7" becomes "12,7". A
            ' non-numeric key throws into the Catch, so only integer text reaches the IN lists
            ' concatenated below.
            userKeys = String.Join(",", Array.ConvertAll(userKeys.Split(","), Function(key) CLng(key).ToString))
            Dim folderKey As Long = 0
            Dim sSQLQuery As String = "Select UserKey, OwnerKey, CMFolderKey from tUser (nolock) Where UserKey in (" & userKeys & ")"
            Dim dv As DataView = db.ExecuteDataView(CommandType.Text, sSQLQuery)

            ' Without editOtherContacts the caller may only edit contacts they own. The filter
            ' keeps rows owned by anyone else, and one such row rejects the whole batch before any
            ' write.
            If Not f.GetUserRight(Me.userKey, "editOtherContacts") Then
                dv.RowFilter = "OwnerKey <> " & Me.userKey
                If dv.Count > 0 Then
                    appendError("You do not have the right to update all of the selected users", "row", "", "")
                    Return response
                End If
            End If

            Dim toPrivate As Boolean = False
            Dim folder As ASObject = Nothing
            ' folderKey and toPrivate are only set when a folder update is requested. The folder
            ' is looked up in parms("folders") by its key as text (key 42 → "42"), and a positive
            ' UserKey marks it private.
            If OverrideBlank(options("updateFolder"), False, "") Then
                If options.ContainsKey("Folder") Then
                    folderKey = OverrideBlank(options("Folder")("CMFolderKey"), 0L, "")
                    folder = parms.Item("folders")(folderKey.ToString)
                    If Not (IsNothing(folder)) Then
                        If folder("UserKey") > 0 Then
                            toPrivate = True
                        End If
                    End If
                End If
                ' When the caller may not move contacts to private folders, picking a private
                ' folder is refused only if some selected contact currently sits in a public
                ' folder, meaning one whose UserKey is null or 0.
                If parms.Item("moveToPrivate") = False Then
                    If Not (IsNothing(folder)) AndAlso OverrideNull(folder("UserKey"), 0L) > 0 Then
                        'they were trying to move to a private folder but didn't have the right
                        db.RemoveParameters(False)
                        dv = db.ExecuteDataView(CommandType.Text, "Select CMFolderKey from tCMFolder (nolock) Where ISNULL(UserKey, 0) = 0 and CMFolderKey in (Select CMFolderKey from tUser (nolock) Where UserKey in (" & userKeys & "))")
                        If db.Populated Then 'invalid folders were selected
                            appendError("You do not have the right to move public contacts to a private folder", "row", "", "")
                            Return response
                        End If
                    End If
                End If
            End If

            ' Each block below prepends ", " only when a clause already exists. For example, owner
            ' plus time zone yields "OwnerKey = 5, TimeZoneIndex = 3".
            Dim sUpdateList As String = ""
            If options("updateOwnerKey") Then
                ' A move into a private folder overrides the requested OwnerKey and makes the
                ' caller the owner.
                If toPrivate Then
                    sUpdateList &= "OwnerKey = " & Me.userKey
                Else
                    sUpdateList &= "OwnerKey = " & SQLValue(options("OwnerKey"), False)
                End If
            End If
            If options("updateLinkedCompany") Then
                If sUpdateList.Length > 0 Then
                    sUpdateList &= ", "
                End If
                sUpdateList &= " CompanyKey = " & SQLValue(options("LinkedCompanyKey"), 0L)
            End If
            If options("updateCompanyName") Then
                If sUpdateList.Length > 0 Then
                    sUpdateList &= ", "
                End If
                sUpdateList &= "UserCompanyName = " & SQLValueSafe(options("CompanyName"), True)
            End If
            If options("updateContactMethod") Then
                If sUpdateList.Length > 0 Then
                    sUpdateList &= ", "
                End If
                ' The four DoNot flags are always written together with ContactMethod, so they are
                ' overwritten even when the client left them untouched.
                sUpdateList &= "ContactMethod = " & SQLValue(options("ContactMethod"), 0L)
                sUpdateList &= ", DoNotCall = " & SQLValueB(options("DoNotCall"))
                sUpdateList &= ", DoNotEmail = " & SQLValueB(options("DoNotEmail"))
                sUpdateList &= ", DoNotFax = " & SQLValueB(options("DoNotFax"))
                sUpdateList &= ", DoNotMail = " & SQLValueB(options("DoNotMail"))
            End If
            If options("updateFolder") Then
                If sUpdateList.Length > 0 Then
                    sUpdateList &= ", "
                End If
                sUpdateList &= "CMFolderKey = " & SQLValue(folderKey, 0L)
            End If
            ' A missing or zero time zone index adds no clause even when the update flag is set.
            If options("updateTimezone") And OverrideNull(options("TimeZoneIndex"), 0L) > 0 Then
                If sUpdateList.Length > 0 Then
                    sUpdateList &= ", "
                End If
                sUpdateList &= "TimeZoneIndex = " & SQLValue(options("TimeZoneIndex"), 0L)
            End If
            If options("forcePwdChangeOnNextLogin") Then
                If sUpdateList.Length > 0 Then
                    sUpdateList &= ", "
                End If
                ' The flag can only be turned on here, never cleared.
                sUpdateList &= "ForcePwdChangeOnNextLogin = 1"
            End If

            ' A nonzero length converts to True; when no option was chosen, no UPDATE is sent.
            If sUpdateList.Length Then
                db.RemoveParameters(False)
                db.ExecNonQuery(CommandType.Text, "Update tUser Set " & sUpdateList & " Where UserKey in (" & userKeys & ")", True)
            End If

            If options("updateMailingList") And OverrideNull(options("MailingListKey"), 0L) > 0 Then
                Dim mailingListAction As Short = options("MailingListAction")
                Dim mailingListKey As Long = options("MailingListKey")
                Dim addDate As String = Now.ToShortDateString
                ' Action 1 adds the contacts to the list and any other value removes them. The
                ' insert skips contacts already on the list, and the same batch stamps
                ' DateUpdated; addDate is today's date formatted by the server culture.
                If mailingListAction = 1 Then
                    sSQLQuery = "Insert tMarketingListList (DateAdded, Entity, EntityKey, MarketingListKey) Select '" & addDate & "', 'tUser', UserKey, " & mailingListKey & " from tUser Where UserKey in (" & userKeys & ") "
                    sSQLQuery &= " and UserKey not in (Select EntityKey from tMarketingListList Where Entity = 'tUser' and MarketingListKey = " & mailingListKey & ")"
                    sSQLQuery &= " UPDATE tUser SET DateUpdated = GETUTCDATE() WHERE UserKey IN (" & userKeys & ") "
                Else
                    Dim userKeyA As String() = userKeys.Split(",")
                    ' Each contact gets a deletion log entry stamped with the caller's key before
                    ' the single DELETE, whether or not it was actually on the list.
                    For i As Integer = 0 To userKeyA.Length - 1
                        db.RemoveParameters(False)
                        db.AddParameter("@UserKey", Me.userKey, 0, 0)
                        db.AddParameter("@EntityKey", userKeyA(i), 0, 0)
                        db.AddParameter("@Entity", "tUser", 0, 0)
                        db.AddParameter("@StoredProc", "Contact.vb class - Update Multiple Method", 0, 0)
                        db.AddParameter("@ParameterList", "EntityKey = " & userKeyA(i), 0, 0)
                        db.AddParameter("@Application", "UI", 0, 0)
                        db.ExecNonQuery("sptMarketingListListDeleteLogInsert")
                    Next
                    sSQLQuery = "Delete tMarketingListList Where Entity = 'tUser' and MarketingListKey = " & mailingListKey & " and EntityKey in (" & userKeys & ")"
                End If
                ' Clears the parameters left by the logging loop so the plain-text command runs
                ' without them.
                db.RemoveParameters(False)
                db.ExecNonQuery(CommandType.Text, sSQLQuery, True)

            End If

            If options("updateGLCompany") Then
                If OverrideBlank(options("GLCompanyKey"), 0L, "") > 0 Then
                    Dim userKeyA As Array = userKeys.Split(",")
                    ' The loop variable userKey is a local Long that shadows Me.userKey inside the
                    ' loop; each key string is converted to Long on iteration.
                    For Each userKey As Long In userKeyA

                        db.RemoveParameters(False)

                        db.AddParameter("@Entity", "tUser", 0, 0)
                        db.AddParameter("@EntityKey", userKey, 0, 0)
                        db.AddParameter("@GLCompanyKey", options.Item("GLCompanyKey"), 0, 0)

                        db.ExecNonQuery(CommandType.StoredProcedure, "sptGLCompanyAccessInsert", True)

                    Next

                End If

            End If


            ' Custom Fields..
            Dim newFields As ASObject = options("CustomFields")
            Dim noneSelectedData As ASObject = options("CustomFieldData")

            ' The field set key is read from the "-1" entry of CustomFieldData, and every field in
            ' CustomFields is written under it.
            Dim optionCustomFields As ASObject = noneSelectedData.Item("-1")

            If newFields.Count > 0 Then
                Dim fieldSetKey As Long = optionCustomFields("fieldSetKey")
                Dim entityKey As Long
                Dim fieldDefKey As Object
                Dim userKeysA As String() = userKeys.Split(",")

                ' Makes one stored-procedure call per contact per field, so 3 contacts with 2
                ' fields give 6 calls. Each value passes through DBValue before being bound.
                For idx As Long = 0 To userKeysA.Length - 1
                    entityKey = userKeysA.GetValue(idx)
                    If newFields.Count > 0 Then
                        For Each fieldDefKey In newFields.Keys
                            db.RemoveParameters(False)

                            db.AddParameter("@Entity", "tUser", 0, 0)
                            db.AddParameter("@EntityKey", entityKey, 0, 0)
                            db.AddParameter("@FieldSetKey", fieldSetKey, 0, 0)
                            db.AddParameter("@FieldDefKey", fieldDefKey, 0, 0)
                            db.AddParameter("@FieldValue", DBValue(newFields.Item(fieldDefKey)), 0, 0)
                            db.AddParameter("@UserKey", Me.userKey, 0, 0)

                            db.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                        Next
                    End If
                Next
            End If

        Catch ex As Exception
            ' Only the exception message reaches the client. Statements that completed before the
            ' failure are not undone by this method.
            appendError(ex.Message, "row", "", "")
        End Try
        ' The early returns above skip setEndTime, so only runs that complete or are caught reach
        ' it.
        setEndTime()
        Return response
    End Function

End Class
End Namespace
