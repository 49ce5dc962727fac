' Synchronizes an application's contacts or calendar events with an external data store one folder
' at a time, using tSyncItem rows as the record of each pairing. After init and startSync,
' syncFolderBegin builds a truth table from those rows, the caller's data-store items and the
' application's items. It gives each side a verdict, and mingleItems reduces each pair to one
' update action. Application changes are written through the dorlemex methods and committed at
' once. Data-store changes go back to the caller as add, update and delete lists and are committed
' by syncFolderClientCommit.
Namespace Sync
    Partial Public Class Core
        Private appComm As New Communications
        ''' <summary>
        ''' Table handed back by the public methods; initRequest replaces it with a new table on
        ''' each call, and addResult and setResult fill it.
        ''' </summary>
        Private result As Hashtable
        ''' <summary>
        ''' Holds the table returned by the most recent nested call (configuration, application
        ''' items or application updates), so returnErrors and the fatalErrors checks can read that
        ''' reply.
        ''' </summary>
        Private returnResult As Hashtable
        ''' <summary>
        ''' One list shared by all steps of a call. clearErrors empties this same instance, so a
        ''' list handed out earlier through setResult is emptied by the next initRequest too.
        ''' </summary>
        Private errors As New ArrayList
        Private userKey As Long
        ''' <summary>
        ''' Preferred over timeZoneIndex by assignDate whenever it is non-zero.
        ''' </summary>
        Private userTimeZoneIndex As Long = 0
        Private companyKey As Long
        Private timeZoneIndex As Integer
        Private d As DAL
        Private d2 As DAL
        Private f As New Functions
        Private u As New Utilities
        Private application As String
        ''' <summary>
        ''' Set only by init; initRequest refuses the guarded public calls until it is True.
        ''' </summary>
        Private initialized As Boolean
        Private connectInfo As DataView
        ''' <summary>
        ''' Deletion preferences loaded by startSync. When False, items missing on one side are
        ''' marked deleted in tSyncItem instead of being removed on the other side, and
        ''' dorlemexDeleteContact and dorlemexDeleteEvent do nothing.
        ''' </summary>
        Private syncDeleteContacts As Boolean
        Private syncDeleteEvents As Boolean
        ''' <summary>
        ''' Reset by syncFolderBegin; when the flag is set, setResult adds fatalErrors = True to the
        ''' result and the messages from syncFatalErrors are copied into the error list.
        ''' </summary>
        Private syncHasFatalErrors As Boolean
        Private syncFatalErrors As ArrayList
        Private syncCurrentFolder As Folder
        Private syncDSFolderDeleted As Boolean
        ''' <summary>
        ''' Items the caller sent from the data store for the current folder; syncItems attaches
        ''' each one to a truth pairing.
        ''' </summary>
        Private syncDataStoreItems As ArrayList
        ''' <summary>
        ''' Optional lookup keyed by data-store item ID of what still exists in the data store. When
        ''' Nothing, syncItems detects no data-store deletions.
        ''' </summary>
        Private syncDataStoreCheckItems As Hashtable
        ''' <summary>
        ''' Application items read under the items key of getApplicationItems for the current
        ''' folder.
        ''' </summary>
        Private syncApplicationItems As ArrayList
        ''' <summary>
        ''' Truth table keyed by integer index, one TruthItem per pairing of an application item and
        ''' a data-store item.
        ''' </summary>
        Private syncTruthItems As Hashtable
        ''' <summary>
        ''' Last index handed out; it is incremented before each Add, so the first pairing gets key
        ''' 1.
        ''' </summary>
        Private syncTruthItemsIdx As Integer
        ''' <summary>
        ''' For both maps the first pairing seen for a key wins; a later pairing with the same key
        ''' is reachable only by enumerating the table.
        ''' </summary>
        Private syncAppKey As Hashtable ' Hashtable of keys to syncTruthItems indexes
        Private syncDSID As Hashtable ' Hashtable of keys to syncTruthItems indexes
        Private syncUserKey As Long = -1
        ''' <summary>
        ''' Replies from sendApplicationUpdates, each mapping data-store item ID to application item
        ''' key for items written to the application.
        ''' </summary>
        Private syncAppAdd As Hashtable
        Private syncAppUpdate As Hashtable
        Private syncAppDelete As Hashtable
        ''' <summary>
        ''' Each holds one ArrayList under the key add, update or delete; sendClientDSUpdates fills
        ''' them and syncFolderBegin returns them to the caller.
        ''' </summary>
        Private syncDSAdd As Hashtable
        Private syncDSUpdate As Hashtable
        Private syncDSDelete As Hashtable
        ''' <summary>
        ''' Pairings keyed 0, 1, 2 and so on, in the order sendClientDSUpdates collected them;
        ''' syncFolderAppCommit writes these to tSyncItem.
        ''' </summary>
        Private syncCommit As Hashtable

        ''' <summary>
        ''' Maps an event UID to the application key of its master event, so later occurrences with
        ''' the same UID inserted by dorlemexAddEvent attach to that master. It lasts as long as the
        ''' instance.
        ''' </summary>
        Private eventParentChild As New Hashtable
        ''' <summary>
        ''' syncExceptionCleanup skips any queued calendar key present here.
        ''' </summary>
        Private exceptionEventParentChild As New Hashtable
        ''' <summary>
        ''' Calendar keys queued by dorlemexUpdateEvent whose exceptions syncExceptionCleanup
        ''' removes after the commit.
        ''' </summary>
        Private exceptionCleanup As New Hashtable
        Private con As Object
        ''' <summary>
        ''' Late-bound address helper; addAddress, updateAddress and deleteAddress set its entityKey
        ''' and call insertAddress, updateAddress and deleteAddress on it.
        ''' </summary>
        Private add As Object
        ''' <summary>
        ''' Copied from the folder in syncItems. On a first sync, items missing from a side are
        ''' deleted or marked without the date window tests.
        ''' </summary>
        Private mbFirstSync As Boolean = False

        ''' <summary>
        ''' Per-side verdicts stored in applicationSyncAction and dataStoreSyncAction; 0 means no
        ''' verdict has been set yet in this pass.
        ''' </summary>
        Public Const ACTION_FOLDER_DELETE As Integer = 1
        Public Const ACTION_ITEM_UPDATE As Integer = 2
        Public Const ACTION_ITEM_ADD As Integer = 3
        Public Const ACTION_ITEM_DELETE As Integer = 4
        Public Const ACTION_ITEM_MARK_DELETE As Integer = 5
        Public Const ACTION_ITEM_PROCESSED As Integer = 6


        ''' <summary>
        ''' The single decision mingleItems stores in updateAction, which the senders and both
        ''' commit methods switch on.
        ''' </summary>
        Public Const UPDATE_FOLDER_DELETE As Integer = 1
        Public Const UPDATE_APP_ITEM_UPDATE As Integer = 2
        Public Const UPDATE_DS_ITEM_UPDATE As Integer = 3
        Public Const UPDATE_APP_ITEM_ADD As Integer = 5
        Public Const UPDATE_DS_ITEM_ADD As Integer = 6
        Public Const UPDATE_APP_ITEM_DELETE As Integer = 7
        Public Const UPDATE_DS_ITEM_DELETE As Integer = 8
        Public Const UPDATE_APP_ITEM_MARK_DELETE As Integer = 9
        Public Const UPDATE_DS_ITEM_MARK_DELETE As Integer = 10
        Public Const UPDATE_NONE As Integer = 11

        ''' <summary>
        ''' Folder syncDirection values; mingleItems applies a different rule table for each one.
        ''' </summary>
        Public Const SYNC_DIRECTION_BOTH As Integer = 1
        Public Const SYNC_DIRECTION_APP_TO_DATASTORE As Integer = 2
        Public Const SYNC_DIRECTION_DATASTORE_TO_APP As Integer = 3

        ' Folder Types
        Public Const FOLDER_TYPE_CONTACTS As Integer = 1
        Public Const FOLDER_TYPE_EVENTS As Integer = 2

        ''' <summary>
        ''' Application names compared against the application field and the mode argument of
        ''' syncFolderBegin.
        ''' </summary>
        Public Const MODE_GOOGLE As String = "Google"
        Public Const MODE_GOOGLECONTACTS As String = "GoogleContacts"

        ''' <summary>
        ''' Address slots passed as mode to addAddress, updateAddress and deleteAddress; each one
        ''' selects one address key column of tUser.
        ''' </summary>
        Public Const MODE_ADDRESS_BIZ As Integer = 1
        Public Const MODE_ADDRESS_HOME As Integer = 2
        Public Const MODE_ADDRESS_OTHER As Integer = 3


        ''' <summary>
        ''' Must run before the guarded public calls. It creates a new DAL in d, clears errors and
        ''' records identity and time zone settings, but it leaves eventParentChild,
        ''' exceptionCleanup and the per-folder fields untouched, so a reused instance keeps them.
        ''' </summary>
        Public Sub init(ByVal userKey As Long, ByVal companyKey As Long, Optional ByVal timeZoneIndex As Integer = 0, Optional ByVal application As String = "", Optional ByVal con As Object = Nothing, Optional ByVal add As Object = Nothing, Optional ByVal userTZIndx As Long = 0)
            d = New DAL
            clearErrors()

            Me.userKey = userKey
            Me.companyKey = companyKey
            Me.timeZoneIndex = timeZoneIndex
            Me.application = application
            Me.userTimeZoneIndex = userTZIndx
            Me.con = con
            Me.add = add
            Me.initialized = True

        End Sub

        ''' <summary>
        ''' Loads the deletion preferences. getConfiguration records its failure in the shared error
        ''' list and not under an errors key, so returnErrors does not stop here. The flag keys are
        ''' then absent, both flags become False, and the failure still reaches the caller through
        ''' setResult.
        ''' </summary>
        Public Function startSync() As Hashtable
            If Not (initRequest()) Then
                Return setResult()
            End If

            returnResult = getConfiguration()
            If returnErrors() Then
                Return setResult()
            End If

            'Set delete flags
            If CType(returnResult("syncDeleteContacts"), String) = "1" Then
                syncDeleteContacts = True
            Else
                syncDeleteContacts = False
            End If

            ' As for contacts above, only the text "1" turns the flag on; "0", an empty string or
            ' a missing key leave it off.
            If CType(returnResult("syncDeleteEvents"), String) = "1" Then
                syncDeleteEvents = True
            Else
                syncDeleteEvents = False
            End If

            Return setResult()

        End Function


#Region "Core Sync Functions"
        ''' <summary>
        ''' Entry point for one folder. folder supplies keys, type, direction and time windows;
        ''' folderDeleted says the data-store folder is gone; items are the data-store items;
        ''' checkItems, keyed by data-store ID, lists what still exists there. Only the two Google
        ''' modes run syncItems. The result carries the add, update and delete lists for the caller
        ''' to apply to the data store, plus any errors.
        ''' </summary>
        Public Function syncFolderBegin(ByRef folder As Folder, ByVal folderDeleted As Boolean, ByRef items As ArrayList, Optional ByVal mode As String = MODE_GOOGLE, Optional ByRef checkItems As Hashtable = Nothing) As Hashtable
            If Not (initRequest()) Then
                Return setResult()
            End If

            ' Lists left by an earlier folder are cleared, so sendClientDSUpdates does not merge
            ' another folder's items into this one.
            If Not IsNothing(syncDSAdd) Then syncDSAdd.Clear()
            If Not IsNothing(syncDSUpdate) Then syncDSUpdate.Clear()
            If Not IsNothing(syncDSDelete) Then syncDSDelete.Clear()
            If Not IsNothing(syncCommit) Then syncCommit.Clear()
            ' Per-folder state is rebuilt from scratch, so no truth pairing or index map entry
            ' from a previous folder carries over.
            syncHasFatalErrors = False
            syncFatalErrors = New ArrayList
            syncCurrentFolder = folder
            syncDSFolderDeleted = folderDeleted
            syncDataStoreItems = items
            syncApplicationItems = New ArrayList
            syncTruthItems = New Hashtable
            syncTruthItemsIdx = 0
            syncAppKey = New Hashtable
            syncDSID = New Hashtable
            syncDataStoreCheckItems = checkItems

            Select Case mode
                Case MODE_GOOGLE, MODE_GOOGLECONTACTS
                    syncItems()
            End Select

            ' syncItems runs nested public methods whose initRequest swaps result for a new table.
            ' These lines write into whichever table is current, and setResult returns that one.
            addResult("add", syncDSAdd("add"))
            addResult("update", syncDSUpdate("update"))
            addResult("delete", syncDSDelete("delete"))

            Return setResult()

        End Function

        ''' <summary>
        ''' Writes the application-side outcome to tSyncItem. syncCommit holds the pairings that
        ''' sendClientDSUpdates did not put into the data-store add, update or delete lists, so
        ''' these can be recorded now; the rest wait for the caller's report in
        ''' syncFolderClientCommit. syncItems calls this method and saves its errors around the
        ''' call, because initRequest here clears the shared list.
        ''' </summary>
        Public Function syncFolderAppCommit() As Hashtable
            If Not (initRequest()) Then
                Return setResult()
            End If

            ' The truth table becomes a shallow copy of syncCommit, so its TruthItem objects are
            ' the same instances the earlier steps changed.
            syncTruthItems = syncCommit.Clone

            ' Here returnResult is the field, last set by sendContactAppUpdates or
            ' getApplicationItems inside syncItems; a fatalErrors key there stops the commit
            ' before any row is written.
            If returnResult.ContainsKey("fatalErrors") Then
                syncHasFatalErrors = True
                addError("The local folder could not be synced due to the following errors:")
                For idx As Integer = 0 To syncFatalErrors.Count - 1
                    addError(syncFatalErrors(idx))
                Next
                Return setResult()
            End If

            ' Hashtable enumeration order is unspecified, so rows are written in no fixed item
            ' order.
            Dim tItemsWE As IDictionaryEnumerator = syncTruthItems.GetEnumerator
            Dim tItem As TruthItem
            While tItemsWE.MoveNext()
                tItem = tItemsWE.Value
                Select Case tItem.updateAction
                    Case UPDATE_FOLDER_DELETE
                        ' Folder deletion removes the tSyncItem pairing row instead of flagging
                        ' it.
                        execUserData("delete tSyncItem where ApplicationFolderKey = " & tItem.applicationFolderKey.ToString & " and ApplicationItemKey = " & tItem.applicationItemKey.ToString)
                    Case UPDATE_APP_ITEM_UPDATE
                        ' Same stored procedure and parameters as updateSyncItem, written inline.
                        d.RemoveParameters()
                        d.AddParameter("companyKey", companyKey)
                        d.AddParameter("applicationItemKey", tItem.applicationItemKey)
                        d.AddParameter("applicationFolderKey", tItem.applicationFolderKey)
                        d.AddParameter("dataStoreItemID", tItem.dataStoreItemID)
                        d.AddParameter("dataStoreFolderID", tItem.dataStoreFolderID)
                        d.AddParameter("dataStoreDeletion", tItem.dataStoreDeletion)
                        d.AddParameter("applicationDeletion", tItem.applicationDeletion)
                        ' LastSync is stamped with the current UTC time. The next run compares
                        ' each item's lastSync against this stamp to choose ACTION_ITEM_UPDATE or
                        ' ACTION_ITEM_PROCESSED.
                        d.AddParameter("lastSync", System.DateTime.UtcNow)
                        d.AddParameter("uid", tItem.uid)
                        d.ExecNonQuery("sptSyncItemUpdate")
                    Case UPDATE_DS_ITEM_UPDATE
                        ' A data-store update only refreshes LastSync on the existing row; keys
                        ' and flags stay as they were.
                        execUserData("update tSyncItem set LastSync = '" & System.DateTime.UtcNow & "' where ApplicationFolderKey = " & tItem.applicationFolderKey.ToString & " and ApplicationItemKey = " & tItem.applicationItemKey.ToString & " and DataStoreItemID = '" & sqlText(tItem.dataStoreItemID) & "'")
                    Case UPDATE_APP_ITEM_ADD, UPDATE_DS_ITEM_ADD
                        ' An add without an application key cannot form a pairing row, so it is
                        ' written to the error log with all its keys and skipped.
                        If tItem.applicationItemKey = 0 Then
                            u.logError("ERROR (syncFolderAppCommit) : trying to insert an ApplicationItemKey of 0 (zero) [[parms --> CompanyKey: " & companyKey & " ApplicationItemKey: " & tItem.applicationItemKey.ToString & " ApplicationFolderKey: " & tItem.applicationFolderKey.ToString & " DataStoreItemID: " & tItem.dataStoreItemID & " " & tItem.dataStoreFolderID & " DataStoreDeletion: " & tItem.dataStoreDeletion.ToString & " ApplicationDeletion: " & tItem.applicationDeletion.ToString & " ]]")
                        Else
                            updateSyncItem(companyKey, tItem.applicationItemKey, tItem.applicationFolderKey, tItem.dataStoreItemID, tItem.dataStoreFolderID, tItem.dataStoreDeletion, tItem.applicationDeletion, tItem.uid.ToString)
                        End If
                    Case UPDATE_DS_ITEM_DELETE, UPDATE_APP_ITEM_MARK_DELETE
                        ' Data-store deletes and application mark-deletes set ApplicationDeletion
                        ' = 1. On the next run, a pairing with that flag gets
                        ' ACTION_ITEM_PROCESSED on the application side.
                        execUserData("update tSyncItem set ApplicationDeletion = 1, LastSync = '" & System.DateTime.UtcNow & "' where ApplicationFolderKey = " & tItem.applicationFolderKey.ToString & " and ApplicationItemKey = " & tItem.applicationItemKey.ToString & " and DataStoreItemID = '" & sqlText(tItem.dataStoreItemID) & "' and CompanyKey = " & companyKey.ToString)
                    Case UPDATE_APP_ITEM_DELETE, UPDATE_DS_ITEM_MARK_DELETE
                        ' Application deletes and data-store mark-deletes set DataStoreDeletion =
                        ' 1. On the next run, a pairing with that flag gets ACTION_ITEM_PROCESSED
                        ' on the data-store side.
                        execUserData("update tSyncItem set DataStoreDeletion = 1, LastSync = '" & System.DateTime.UtcNow & "' where ApplicationFolderKey = " & tItem.applicationFolderKey.ToString & " and ApplicationItemKey = " & tItem.applicationItemKey.ToString & " and DataStoreItemID = '" & sqlText(tItem.dataStoreItemID) & "' and CompanyKey = " & companyKey.ToString)
                    Case UPDATE_NONE

                End Select
            End While

            Return setResult()

        End Function

        ''' <summary>
        ''' Passes one pairing to sptSyncItemUpdate with the current UTC time as lastSync; both
        ''' commit methods use it for adds and updates.
        ''' </summary>
        Private Sub updateSyncItem(ByVal cKey As Long, ByVal itemKey As Long, ByVal folderKey As Long, ByVal dsItemID As String, ByVal dsFolderID As String, ByVal dsDeletion As Integer, ByVal appDeletion As Integer, ByVal UID As String)
            d.RemoveParameters()
            d.AddParameter("companyKey", cKey)
            d.AddParameter("applicationItemKey", itemKey)
            d.AddParameter("applicationFolderKey", folderKey)
            d.AddParameter("dataStoreItemID", dsItemID)
            d.AddParameter("dataStoreFolderID", dsFolderID)
            d.AddParameter("dataStoreDeletion", dsDeletion)
            d.AddParameter("applicationDeletion", appDeletion)
            d.AddParameter("lastSync", System.DateTime.UtcNow)
            d.AddParameter("uid", UID)
            d.ExecNonQuery("sptSyncItemUpdate")
        End Sub

        ''' <summary>
        ''' Records the caller's report after it applied the data-store changes. The ByRef parameter
        ''' returnResult shadows the field of the same name, so every read here, including the
        ''' fatalErrors test, uses the caller's table. The caller's add, update and delete entries
        ''' replace the DS tables, and its addErrors, updateErrors and deleteErrors lists are copied
        ''' into the error list before any row is written.
        ''' </summary>
        Public Function syncFolderClientCommit(ByRef returnResult As Hashtable) As Hashtable
            If Not (initRequest()) Then
                Return setResult()
            End If

            syncDSAdd = returnResult("add")
            syncDSUpdate = returnResult("update")
            syncDSDelete = returnResult("delete")

            If returnResult.ContainsKey("addErrors") Then
                appendErrors(returnResult("addErrors"))
            End If
            If returnResult.ContainsKey("updateErrors") Then
                appendErrors(returnResult("updateErrors"))
            End If
            If returnResult.ContainsKey("deleteErrors") Then
                appendErrors(returnResult("deleteErrors"))
            End If

            ' The pairings are taken from the values of a shallow copy of the caller's table and
            ' dispatched below on their updateAction.
            syncTruthItems = returnResult.Clone()

            If returnResult.ContainsKey("fatalErrors") Then
                syncHasFatalErrors = True
                addError("The local folder could not be synced due to the following errors:")
                For idx As Integer = 0 To syncFatalErrors.Count - 1
                    addError(syncFatalErrors(idx))
                Next
                Return setResult()
            End If

            Dim tItemsWE As IDictionaryEnumerator = syncTruthItems.GetEnumerator
            Dim tItem As TruthItem
            While tItemsWE.MoveNext()
                tItem = tItemsWE.Value
                Select Case tItem.updateAction
                    Case UPDATE_FOLDER_DELETE
                        ' This delete is also limited to the current company.
                        execUserData("delete tSyncItem where ApplicationFolderKey = " & tItem.applicationFolderKey.ToString & " and ApplicationItemKey = " & tItem.applicationItemKey.ToString & " and CompanyKey = " & companyKey.ToString)
                    Case UPDATE_APP_ITEM_UPDATE
                        updateSyncItem(companyKey, tItem.applicationItemKey, tItem.applicationFolderKey, tItem.dataStoreItemID, tItem.dataStoreFolderID, tItem.dataStoreDeletion, tItem.applicationDeletion, tItem.uid.ToString)
                    Case UPDATE_DS_ITEM_UPDATE
                        updateSyncItem(companyKey, tItem.applicationItemKey, tItem.applicationFolderKey, tItem.dataStoreItemID, tItem.dataStoreFolderID, tItem.dataStoreDeletion, tItem.applicationDeletion, tItem.uid.ToString)
                    Case UPDATE_APP_ITEM_ADD, UPDATE_DS_ITEM_ADD
                        If tItem.applicationItemKey = 0 Then
                            u.logError("ERROR (syncFolderClientCommit): trying to insert an ApplicationItemKey of 0 (zero) [[parms --> CompanyKey: " & companyKey & " ApplicationItemKey: " & tItem.applicationItemKey.ToString & " ApplicationFolderKey: " & tItem.applicationFolderKey.ToString & " DataStoreItemID: " & tItem.dataStoreItemID & " " & tItem.dataStoreFolderID & " DataStoreDeletion: " & tItem.dataStoreDeletion.ToString & " ApplicationDeletion: " & tItem.applicationDeletion.ToString & " ]]")
                        Else
                            ' For Google calendars the pairing's UID is also stored as GoogleUID
                            ' on the tCalendar row, which getApplicationItems reads back on later
                            ' runs.
                            Select Case application
                                Case MODE_GOOGLE
                                    execUserData("update tCalendar set GoogleUID = '" & sqlText(tItem.uid.ToString) & "' where CompanyKey = " & companyKey.ToString & " and CalendarKey = " & tItem.applicationItemKey.ToString)
                            End Select
                            updateSyncItem(companyKey, tItem.applicationItemKey, tItem.applicationFolderKey, tItem.dataStoreItemID, tItem.dataStoreFolderID, tItem.dataStoreDeletion, tItem.applicationDeletion, tItem.uid.ToString)
                        End If
                    Case UPDATE_DS_ITEM_DELETE, UPDATE_APP_ITEM_MARK_DELETE
                        ' Deletion flags are set here without changing LastSync.
                        execUserData("update tSyncItem set ApplicationDeletion = 1 where ApplicationFolderKey = " & tItem.applicationFolderKey.ToString & " and ApplicationItemKey = " & tItem.applicationItemKey.ToString & " and DataStoreItemID = '" & sqlText(tItem.dataStoreItemID) & "'  and CompanyKey = " & companyKey.ToString)
                    Case UPDATE_APP_ITEM_DELETE, UPDATE_DS_ITEM_MARK_DELETE
                        execUserData("update tSyncItem set DataStoreDeletion = 1 where ApplicationFolderKey = " & tItem.applicationFolderKey.ToString & " and ApplicationItemKey = " & tItem.applicationItemKey.ToString & " and DataStoreItemID = '" & sqlText(tItem.dataStoreItemID) & "'  and CompanyKey = " & companyKey.ToString)
                    Case UPDATE_NONE

                End Select
            End While

            Return setResult()

        End Function

        ''' <summary>
        ''' Marks the given folders' tSyncItem rows inactive for this company, using bound
        ''' parameters. A failure on one folder is recorded and the loop moves on to the next
        ''' folder. Nothing happens when folders is Nothing.
        ''' </summary>
        Public Sub endSync(ByRef folders As ArrayList, Optional ByVal userKey As Long = 0)

            If folders IsNot Nothing Then
                For Each fld As Folder In folders
                    Try
                        d.RemoveParameters()
                        d.AddParameter("@CompanyKey", companyKey)
                        d.AddParameter("@ApplicationFolderKey", fld.applicationCMFolderKey)
                        d.ExecNonQuery(CommandType.Text, "update tSyncItem set Active = 0 where CompanyKey = @CompanyKey and ApplicationFolderKey = @ApplicationFolderKey", True)
                    Catch ex As Exception
                        addError("User database error executing 'update tSyncItem set Active = 0'. Details: " & ex.Message)
                    End Try
                Next
            End If

        End Sub

        ''' <summary>
        ''' initRequest runs first so that setResult reports from a fresh result table and an
        ''' emptied error list.
        ''' </summary>
        Public Function dispose() As Hashtable
            initRequest()
            closeConfigDB()
            closeUserDB()
            Return setResult()
        End Function
#End Region

#Region "Private Functions - Core Sync"

#Region "Create branch definition"
        ''' <summary>
        ''' Gives a pairing that has no data-store item a placeholder Contact carrying only the two
        ''' keys, so later steps that read dataStoreItem have an object to work on. The slot is
        ''' found through syncDSID by the pairing's data-store ID, so that ID must be in the map.
        ''' The syncTruthItems parameter refers to the same table as the field.
        ''' </summary>
        Private Sub createDSItemContact(ByVal tItem As TruthItem, ByRef syncTruthItems As Hashtable)
            Dim item As New Contact
            Dim tIdx As Integer

            item.applicationItemKey = tItem.applicationItemKey
            item.dataStoreItemID = tItem.dataStoreItemID
            tIdx = syncDSID(tItem.dataStoreItemID)
            syncTruthItems(tIdx).dataStoreItem = CType(item, ISyncItem)
        End Sub

        ''' <summary>
        ''' Event counterpart of createDSItemContact, using an icsParserEventProperties placeholder.
        ''' </summary>
        Private Sub createDSItemEvent(ByVal tItem As TruthItem, ByRef syncTruthItems As Hashtable)
            Dim item As New icsParserEventProperties
            Dim tIdx As Integer

            item.applicationItemKey = tItem.applicationItemKey
            item.dataStoreItemID = tItem.dataStoreItemID
            tIdx = syncDSID(tItem.dataStoreItemID)
            syncTruthItems(tIdx).dataStoreItem = CType(item, ISyncItem)

        End Sub

        ''' <summary>
        ''' Fills the application side of a pairing with a Contact holding only the keys, so a
        ''' data-store deletion can still be sent to the application with the record's key.
        ''' </summary>
        Private Sub createAppItemContact(ByVal tItem As TruthItem, ByRef syncTruthItems As Hashtable)
            Dim item As New Contact
            Dim tIdx As Integer

            item.applicationItemKey = tItem.applicationItemKey
            item.dataStoreItemID = tItem.dataStoreItemID
            tIdx = syncDSID(tItem.dataStoreItemID)
            syncTruthItems(tIdx).applicationItem = CType(item, ISyncItem)

        End Sub

        ''' <summary>
        ''' Event counterpart of createAppItemContact.
        ''' </summary>
        Private Sub createAppItemEvent(ByVal tItem As TruthItem, ByRef syncTruthItems As Hashtable)
            Dim item As New icsParserEventProperties
            Dim tIdx As Integer

            item.applicationItemKey = tItem.applicationItemKey
            item.dataStoreItemID = tItem.dataStoreItemID
            tIdx = syncDSID(tItem.dataStoreItemID)
            syncTruthItems(tIdx).applicationItem = CType(item, ISyncItem)

        End Sub
#End Region

#Region "Sync Type Functions"

        ''' <summary>
        ''' Core pass for one folder, in fixed order: load pairings from tSyncItem, classify
        ''' data-store items, detect data-store deletions, load and classify application items,
        ''' detect application deletions, decide one action per pairing in mingleItems, write
        ''' application changes, build the data-store lists, and commit. Each step reads verdicts
        ''' set by the earlier ones, so reordering changes the outcome. Any exception ends the pass
        ''' and is recorded as an error.
        ''' </summary>
        Private Sub syncItems()
            Dim tItemsWE As IDictionaryEnumerator
            Dim idx As Integer
            Dim dsItem As ISyncItem = Nothing
            Dim appItem As ISyncItem = Nothing
            Dim tItem As TruthItem = Nothing

            Dim tSyncItems As New Hashtable
            ' CONSTRUCT TRUTH TABLE
            Try
                u.logToFile("   > Run truth database query ", 2, "logfile.wjlog")

                ' Pairings are the tSyncItem rows for this application folder whose
                ' DataStoreFolderID contains the data-store folder ID anywhere in the text. The
                ' left join adds the start of the paired tCalendar row, which is null when no
                ' calendar row matches.
                Dim tData As DataView = Me.d.ExecuteDataView(CommandType.Text, "SELECT s.*, c.EventStart AS ApplicationItemEventStart FROM tSyncItem s (NOLOCK) LEFT JOIN tCalendar c (NOLOCK) ON s.ApplicationItemKey = c.CalendarKey WHERE DataStoreFolderID like '%" & sqlText(u.OverrideBlank(syncCurrentFolder.dataStoreFolderID.ToString, "")) & "%' AND ApplicationFolderKey = " & syncCurrentFolder.applicationCMFolderKey.ToString)
                ' Copied once per folder; both deletion checks below read it.
                Me.mbFirstSync = syncCurrentFolder.firstSync
                Dim tRow As DataRowView

                If Not IsNothing(tData) Then
                    u.logToFile("   > Truth database has results ", 2, "logfile.wjlog")
                    For Each tRow In tData
                        tItem = New TruthItem
                        ' The one-argument OverrideNull returns an empty string for null columns;
                        ' the assignments then convert to the TruthItem field types.
                        tItem.applicationItemKey = OverrideNull(tRow("ApplicationItemKey"))
                        tItem.applicationFolderKey = OverrideNull(tRow("ApplicationFolderKey"))
                        tItem.applicationDeletion = OverrideNull(tRow("ApplicationDeletion"))
                        ' A missing event start defaults to a hundred years back, so it falls
                        ' before the three-month cutoff in the application-side check and before
                        ' any month-based cutoff in the data-store check.
                        tItem.applicationItemEventStart = OverrideNull(tRow("ApplicationItemEventStart"), Now.AddYears(-100))
                        tItem.applicationSyncAction = 0
                        tItem.dataStoreItemID = OverrideNull(tRow("DataStoreItemID"))
                        tItem.dataStoreFolderID = OverrideNull(tRow("DataStoreFolderID"))
                        tItem.dataStoreDeletion = OverrideNull(tRow("DataStoreDeletion"))
                        tItem.dataStoreSyncAction = 0
                        tItem.lastSync = CType(OverrideNull(tRow("LastSync")), System.DateTime)
                        ' The index is incremented before Add, so keys start at 1. The ContainsKey
                        ' guards keep the first index seen for each application key and data-store
                        ' ID.
                        syncTruthItemsIdx += 1
                        syncTruthItems.Add(syncTruthItemsIdx, tItem)
                        If Not syncAppKey.ContainsKey(tItem.applicationItemKey) Then syncAppKey.Add(tItem.applicationItemKey, syncTruthItemsIdx)
                        If Not syncDSID.ContainsKey(tItem.dataStoreItemID) Then syncDSID.Add(tItem.dataStoreItemID, syncTruthItemsIdx)
                    Next
                Else
                    u.logToFile("   > No results from truth database ", 2, "logfile.wjlog")
                End If

                ' SET UP DATA STORE FOLDER ITEMS iN TRUTH TABLE
                If syncDSFolderDeleted Then
                    ' When the data-store folder is gone, every pairing is flagged
                    ' ACTION_FOLDER_DELETE and the incoming items are not examined; mingleItems
                    ' turns this into UPDATE_FOLDER_DELETE.
                    tItemsWE = syncTruthItems.GetEnumerator
                    While tItemsWE.MoveNext
                        tItem = tItemsWE.Value
                        tItem.dataStoreSyncAction = ACTION_FOLDER_DELETE

                    End While
                Else
                    u.logToFile("   > Process data store for folder items -> " & syncDataStoreItems.Count, 2, "logfile.wjlog")
                    ' Each data-store item is attached to its known pairing or, when its ID is
                    ' unknown, matched by content to an existing item or added as a new pairing.
                    For idx = 0 To syncDataStoreItems.Count - 1
                        dsItem = syncDataStoreItems(idx)
                        If syncDSID.ContainsKey(dsItem.dataStoreItemID) Then
                            tItem = syncTruthItems(syncDSID(dsItem.dataStoreItemID))
                            ' The data-store item takes the application key from the pairing, so
                            ' later steps that send it to the application know which record it is.
                            dsItem.applicationItemKey = tItem.applicationItemKey
                            tItem.dataStoreItem = dsItem
                            ' A pairing already flagged as deleted in the data store is left
                            ' alone. Otherwise the item counts as changed only if its lastSync is
                            ' later than the stamp written at the last commit.
                            If tItem.dataStoreDeletion = 1 Then
                                tItem.dataStoreSyncAction = ACTION_ITEM_PROCESSED
                            Else
                                ' Example: stamp 10:00 and item lastSync 10:05 give
                                ' ACTION_ITEM_UPDATE; an item lastSync of 10:00 gives
                                ' ACTION_ITEM_PROCESSED.
                                If dsItem.lastSync > tItem.lastSync Then
                                    tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE
                                Else
                                    tItem.dataStoreSyncAction = ACTION_ITEM_PROCESSED
                                End If
                            End If
                        Else
                            ' Contacts are matched against data-store items already in the truth
                            ' table, while events are matched against the application calendar
                            ' through matchEventDS. Only when nothing matches is a new pairing
                            ' added with ACTION_ITEM_ADD; addDSTruthItem replaces tItem through
                            ' ByRef.
                            Select Case syncCurrentFolder.folderType
                                Case FOLDER_TYPE_CONTACTS
                                    If Not matchContact(dsItem) Then
                                        addDSTruthItem(tItem, dsItem)
                                    End If
                                Case FOLDER_TYPE_EVENTS
                                    If Not matchEventDS(dsItem) Then
                                        addDSTruthItem(tItem, dsItem)
                                    End If
                            End Select
                        End If

                    Next
                    ' CHECK FOR DATA STORE FOLDER ITEMS THAT ARE NO LONGER PRESENT
                    tItemsWE = syncTruthItems.GetEnumerator
                    While tItemsWE.MoveNext
                        tItem = tItemsWE.Value
                        ' Pairings whose data-store ID is not in syncDataStoreCheckItems have
                        ' disappeared from the data store. When no check table was supplied, every
                        ' pairing takes the Else branch, so no data-store deletion is detected.
                        If syncDataStoreCheckItems IsNot Nothing AndAlso syncDataStoreCheckItems.ContainsKey(tItem.dataStoreItemID) = False Then
                            ' Pairings already flagged as deleted in the data store are not
                            ' deleted again.
                            If tItem.dataStoreDeletion = 0 Then
                                Select Case syncCurrentFolder.folderType
                                    Case FOLDER_TYPE_CONTACTS
                                        ' A placeholder application item is created when the
                                        ' application side was not loaded, so the deletion can be
                                        ' sent with the record's key.
                                        If tItem.applicationItem Is Nothing Then
                                            createAppItemContact(tItem, syncTruthItems)
                                        End If
                                        ' With contact deletes enabled, the application record is
                                        ' deleted; otherwise the pairing is only marked.
                                        If syncDeleteContacts Then
                                            tItem.dataStoreSyncAction = ACTION_ITEM_DELETE
                                        Else
                                            tItem.dataStoreSyncAction = ACTION_ITEM_MARK_DELETE
                                        End If
                                    Case FOLDER_TYPE_EVENTS
                                        If tItem.applicationItem Is Nothing Then
                                            createAppItemEvent(tItem, syncTruthItems)
                                        End If
                                        ' Outside a first sync, a cutoff is computed first. In
                                        ' Days mode it is Now plus deleteTimeframe days. In months
                                        ' mode deleteTimeframe is used when it is greater than -4
                                        ' and is otherwise held at -3 months. Example:
                                        ' deleteTimeframe -2 gives two months back, while -6 gives
                                        ' three months back.
                                        If Not mbFirstSync Then
                                            Dim item As icsParserEventProperties = tItem.dataStoreItem

                                            Dim syncStartTime As DateTime
                                            If syncCurrentFolder.deleteMonthsOrDays = "Days" Then
                                                syncStartTime = Now.AddDays(syncCurrentFolder.deleteTimeframe)
                                            Else
                                                If syncCurrentFolder.deleteTimeframe > -4 Then
                                                    syncStartTime = Now.AddMonths(syncCurrentFolder.deleteTimeframe)
                                                Else
                                                    syncStartTime = Now.AddMonths(-3)
                                                End If
                                            End If

                                            ' Either condition is enough: a data-store item
                                            ' attached to the pairing, or an application start
                                            ' after the cutoff. Example: with a three-month
                                            ' cutoff, a pairing with no data-store item whose
                                            ' event started a year ago gets ACTION_ITEM_PROCESSED
                                            ' and stays in place.
                                            If (Not IsNothing(item)) Or tItem.applicationItemEventStart > syncStartTime Then
                                                If syncDeleteEvents Then
                                                    ' An ADD or UPDATE verdict already set in this pass
                                                    ' is kept, so a change seen earlier is not replaced
                                                    ' by a deletion.
                                                    If Not (tItem.dataStoreSyncAction = ACTION_ITEM_ADD) And Not (tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE) Then

                                                        tItem.dataStoreSyncAction = ACTION_ITEM_DELETE
                                                    End If
                                                Else
                                                    If Not (tItem.dataStoreSyncAction = ACTION_ITEM_ADD) And Not (tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE) Then

                                                        tItem.dataStoreSyncAction = ACTION_ITEM_MARK_DELETE
                                                    End If
                                                End If
                                            Else
                                                tItem.dataStoreSyncAction = ACTION_ITEM_PROCESSED
                                            End If
                                        Else
                                            ' On a first sync the date window is skipped, and a
                                            ' missing event pairing is deleted or marked
                                            ' regardless of its dates, again keeping ADD and
                                            ' UPDATE verdicts.
                                            If syncDeleteEvents Then
                                                If Not (tItem.dataStoreSyncAction = ACTION_ITEM_ADD) And Not (tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE) Then

                                                    tItem.dataStoreSyncAction = ACTION_ITEM_DELETE
                                                End If
                                            Else
                                                If Not (tItem.dataStoreSyncAction = ACTION_ITEM_ADD) And Not (tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE) Then

                                                    tItem.dataStoreSyncAction = ACTION_ITEM_MARK_DELETE
                                                End If
                                            End If
                                        End If
                                End Select
                            End If
                        Else
                            ' In VB, And binds tighter than Or, so this reads (has a data-store ID
                            ' And no verdict yet) Or already deleted in the data store. Example: a
                            ' pairing with ID x1 still in the check table and no verdict becomes
                            ' ACTION_ITEM_PROCESSED, while one with an empty ID and no verdict
                            ' stays at 0.
                            If tItem.dataStoreItemID.Length > 0 And tItem.dataStoreSyncAction = 0 Or tItem.dataStoreDeletion = 1 Then
                                tItem.dataStoreSyncAction = ACTION_ITEM_PROCESSED
                            End If
                        End If
                    End While
                End If
                u.logToFile("   > Get application items ", 2, "logfile.wjlog")
                returnResult = getApplicationItems(syncCurrentFolder)
                If returnErrors() Then
                    Exit Sub
                End If
                syncApplicationItems = returnResult("items")

                ' An empty table means getApplicationItems caught an exception before adding its
                ' items list; every pairing then gets ACTION_ITEM_ADD on the application side.
                If returnResult.Count = 0 Then
                    tItemsWE = syncTruthItems.GetEnumerator()
                    While tItemsWE.MoveNext()
                        tItem = tItemsWE.Value
                        tItem.applicationSyncAction = ACTION_ITEM_ADD
                    End While
                Else
                    If returnResult("folderDeleted") = True Then
                        tItemsWE = syncTruthItems.GetEnumerator()
                        While tItemsWE.MoveNext()
                            tItem = tItemsWE.Value
                            tItem.applicationSyncAction = ACTION_FOLDER_DELETE
                        End While
                    Else
                        u.logToFile("   > Process application items -> " & syncApplicationItems.Count, 2, "logfile.wjlog")
                        ' Each application item is attached to its pairing by application key,
                        ' matched by content, or turned into a new pairing.
                        For idx = 0 To syncApplicationItems.Count - 1
                            appItem = syncApplicationItems(idx)
                            If syncAppKey.ContainsKey(appItem.applicationItemKey) Then
                                tItem = syncTruthItems(syncAppKey(appItem.applicationItemKey))
                                tItem.applicationItem = appItem
                                ' Mirrors the data-store rules: a pairing flagged as deleted in
                                ' the application is left alone; otherwise the item is an update
                                ' only if its lastSync is later than the commit stamp.
                                If tItem.applicationDeletion = 1 Then
                                    tItem.applicationSyncAction = ACTION_ITEM_PROCESSED
                                Else
                                    If appItem.lastSync > tItem.lastSync Then
                                        tItem.applicationSyncAction = ACTION_ITEM_UPDATE
                                    Else
                                        tItem.applicationSyncAction = ACTION_ITEM_PROCESSED
                                    End If
                                End If
                            Else
                                ' TO HANDLE DUPLICATE ITEM tItemsWE CHECK TO SEE IF THERE IS A MATCHING ITEM
                                If Not matchItem(appItem, False) Then
                                    ' No match gives a new pairing with an empty data-store ID and
                                    ' the 1901 sentinel as lastSync. In the two-way and
                                    ' application-to-data-store directions, mingleItems turns
                                    ' ACTION_ITEM_ADD with a non-zero key into UPDATE_DS_ITEM_ADD,
                                    ' so the item is sent to the data store.
                                    tItem = New TruthItem
                                    tItem.applicationItemKey = appItem.applicationItemKey
                                    tItem.applicationFolderKey = syncCurrentFolder.applicationCMFolderKey
                                    tItem.applicationDeletion = 0
                                    tItem.applicationSyncAction = ACTION_ITEM_ADD
                                    tItem.applicationItem = appItem

                                    tItem.dataStoreItemID = ""
                                    tItem.dataStoreFolderID = syncCurrentFolder.dataStoreFolderID
                                    tItem.dataStoreDeletion = 0
                                    tItem.dataStoreSyncAction = 0
                                    tItem.lastSync = New Date(1901, 1, 1)
                                    syncTruthItemsIdx += 1
                                    syncTruthItems.Add(syncTruthItemsIdx, tItem)
                                    syncAppKey.Add(tItem.applicationItemKey, syncTruthItemsIdx)
                                End If
                            End If
                        Next

                        ' CHECK FOR APPLICATION FOLDER ITEMS THAT ARE NO LONGER PRESENT
                        Dim errorCountBefore As Integer = errors.Count
                        ' getAppItemsCheckForDeletes reports failure only by adding to the shared
                        ' error list, so a rise in the count shows the lookup failed. The pass
                        ' stops then, because an empty or partial lookup would make present items
                        ' look deleted.
                        Dim appItemsDeleted As Hashtable = getAppItemsCheckForDeletes(syncCurrentFolder)
                        If errors.Count > errorCountBefore Then
                            Exit Sub
                        End If
                        tItemsWE = syncTruthItems.GetEnumerator
                        While tItemsWE.MoveNext
                            tItem = tItemsWE.Value
                            ' A pairing whose application key is absent from the lookup has
                            ' disappeared from the application. A key that resolves to 0 marks a
                            ' pairing known only on the data-store side; it gets
                            ' ACTION_ITEM_PROCESSED instead.
                            If appItemsDeleted.ContainsKey(tItem.applicationItemKey) = False Then
                                If u.OverrideBlank(tItem.applicationItemKey, CType(0, Long), "") <> 0 Then
                                    If tItem.applicationDeletion = 0 Then
                                        Select Case syncCurrentFolder.folderType
                                            Case FOLDER_TYPE_CONTACTS
                                                ' Contacts follow the same delete-or-mark rule as
                                                ' the data-store side, and a placeholder data-store
                                                ' item is created when none is attached.
                                                If tItem.dataStoreItem Is Nothing Then
                                                    createDSItemContact(tItem, syncTruthItems)
                                                End If
                                                If syncDeleteContacts Then
                                                    tItem.applicationSyncAction = ACTION_ITEM_DELETE
                                                Else
                                                    tItem.applicationSyncAction = ACTION_ITEM_MARK_DELETE
                                                End If
                                            Case FOLDER_TYPE_EVENTS
                                                ' Events count as deleted only if the pairing was
                                                ' committed before, meaning lastSync is later than
                                                ' the 1901 sentinel given to new pairings; a pairing
                                                ' created in this pass is skipped.
                                                If u.OverrideBlank(tItem.lastSync, New Date(1901, 1, 1), "") > New Date(1901, 1, 1) Then
                                                    If tItem.dataStoreItem Is Nothing Then
                                                        createDSItemEvent(tItem, syncTruthItems)
                                                    End If
                                                    If Not mbFirstSync Then
                                                        Dim item As icsParserEventProperties = tItem.dataStoreItem

                                                        ' Here the cutoff is fixed at three months back,
                                                        ' whatever the folder's deleteTimeframe is.
                                                        If (Not IsNothing(item)) Or tItem.applicationItemEventStart > Now.AddMonths(-3) Then
                                                            If syncDeleteEvents Then
                                                                tItem.applicationSyncAction = ACTION_ITEM_DELETE
                                                            Else
                                                                tItem.applicationSyncAction = ACTION_ITEM_MARK_DELETE
                                                            End If
                                                        Else
                                                            tItem.applicationSyncAction = ACTION_ITEM_PROCESSED
                                                        End If
                                                    Else
                                                        If syncDeleteEvents Then
                                                            If Not (tItem.dataStoreSyncAction = ACTION_ITEM_ADD) And Not (tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE) Then
                                                                tItem.dataStoreSyncAction = ACTION_ITEM_DELETE
                                                            End If
                                                        Else
                                                            If Not (tItem.dataStoreSyncAction = ACTION_ITEM_ADD) And Not (tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE) Then
                                                                tItem.dataStoreSyncAction = ACTION_ITEM_MARK_DELETE
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                        End Select
                                    ElseIf tItem.applicationDeletion = 1 Then
                                        ' A pairing already flagged as deleted in the application
                                        ' is not deleted again.
                                        tItem.applicationSyncAction = ACTION_ITEM_PROCESSED
                                    End If
                                Else
                                    tItem.applicationSyncAction = ACTION_ITEM_PROCESSED
                                End If
                            Else
                                ' The item is still present in the application. Example: key 42 is
                                ' in the lookup but was not in the application item list, so its
                                ' verdict is still 0 and it becomes ACTION_ITEM_PROCESSED; a
                                ' pairing already flagged as deleted in the application does too.
                                If ((tItem.applicationItemKey > 0) And (tItem.applicationSyncAction = 0)) Or (tItem.applicationDeletion = 1) Then
                                    tItem.applicationSyncAction = ACTION_ITEM_PROCESSED
                                End If
                            End If
                        End While
                    End If
                End If

                ' Confirm syncAppItems was set and display message
                If syncApplicationItems Is Nothing Then
                    u.logToFile("   > before mingle.  syncAppItems 0 ", 2, "logfile.wjlog")
                Else
                    u.logToFile("   > Process mingle items " & syncApplicationItems.Count, 2, "logfile.wjlog")
                End If

                ' ENFORCE SYNC RULES
                mingleItems()
                u.logToFile("   > Process send contact app updates ", 2, "logfile.wjlog")
                ' Application writes happen only when the folder lets data-store changes flow into
                ' the application. A fatal error there ends the pass before anything is sent to
                ' the data store or committed.
                If syncCurrentFolder.syncDirection = SYNC_DIRECTION_BOTH Or syncCurrentFolder.syncDirection = SYNC_DIRECTION_DATASTORE_TO_APP Then
                    sendContactAppUpdates()
                    If syncHasFatalErrors Then
                        Exit Sub
                    End If
                End If

                u.logToFile("   > Process send client ds updates ", 2, "logfile.wjlog")

                ' The data-store lists and syncCommit are built for every direction; mingleItems
                ' has already chosen actions that fit the direction.
                sendClientDSUpdates()

                u.logToFile("   > Process folder app commits ", 2, "logfile.wjlog")
                ' TO HANDLE DUPLICATE ITEMS CALL syncFolderAppCommit AFTER tItemsWE CHECK FOR POSSIBLE DUPLICATE ITEMS
                Dim priorErrors As ArrayList = CType(errors.Clone(), ArrayList)
                syncFolderAppCommit()
                errors.InsertRange(0, priorErrors)

                ' Exception cleanup runs after the commit and only for the Google application.
                If application = MODE_GOOGLE Then syncExceptionCleanup()

            Catch ex As Exception
                ' The last data-store and application items touched are logged to help locate the
                ' item that failed.
                u.logToFile("Core.syncItems exception -->" & ex.Message, 1, "logfile.wjlog")
                addError(ex.Message)
                If dsItem IsNot Nothing Then u.logToFile("dsItem -->" & dsItem.dataStoreItemID, 1, "logfile.wjlog")
                If appItem IsNot Nothing Then u.logToFile("appItem -->" & appItem.applicationItemKey, 1, "logfile.wjlog")

            End Try

        End Sub

        ''' <summary>
        ''' Runs sptCalendarDeleteExceptions with the user and application for each calendar key
        ''' queued in exceptionCleanup, skipping keys present in exceptionEventParentChild. The
        ''' queue is not cleared here.
        ''' </summary>
        Private Sub syncExceptionCleanup()
            Dim ienum As System.Collections.IDictionaryEnumerator = exceptionCleanup.GetEnumerator
            Dim calkey As Long
            While ienum.MoveNext
                calkey = ienum.Value
                If Not exceptionEventParentChild.ContainsKey(calkey) Then
                    d.RemoveParameters()
                    d.AddParameter("@CalendarKey", calkey)
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@Application", application)
                    d.ExecNonQuery("sptCalendarDeleteExceptions")
                End If
            End While

        End Sub

        ''' <summary>
        ''' Creates a pairing for a data-store item that has no application record yet: application
        ''' key 0, data-store verdict ACTION_ITEM_ADD and the 1901 sentinel as lastSync. The new
        ''' pairing is returned through the ByRef truthItem and registered in syncDSID only.
        ''' syncDSID.Add throws if the ID is already mapped, so syncItems calls this only for
        ''' unknown IDs.
        ''' </summary>
        Private Sub addDSTruthItem(ByRef truthItem As TruthItem, ByRef dsItem As ISyncItem)
            truthItem = New TruthItem
            truthItem.applicationItemKey = 0
            truthItem.applicationFolderKey = syncCurrentFolder.applicationCMFolderKey
            truthItem.applicationDeletion = 0
            truthItem.applicationSyncAction = 0
            truthItem.dataStoreItemID = dsItem.dataStoreItemID
            truthItem.dataStoreFolderID = syncCurrentFolder.dataStoreFolderID
            truthItem.dataStoreDeletion = 0
            truthItem.dataStoreSyncAction = ACTION_ITEM_ADD
            truthItem.dataStoreItem = dsItem
            truthItem.lastSync = New Date(1901, 1, 1)
            syncTruthItemsIdx += 1
            syncTruthItems.Add(syncTruthItemsIdx, truthItem)
            syncDSID.Add(truthItem.dataStoreItemID, syncTruthItemsIdx)

        End Sub

        ''' <summary>
        ''' Dispatches on folder type 1 or 2, the values of FOLDER_TYPE_CONTACTS and
        ''' FOLDER_TYPE_EVENTS. Events use matchEventDS for data-store items and matchEvent for
        ''' application items; any other folder type returns False.
        ''' </summary>
        Private Function matchItem(ByRef item As ISyncItem, Optional ByVal isDataStoreCheck As Boolean = False) As Boolean
            Select Case syncCurrentFolder.folderType
                Case 1
                    Return matchContact(item)
                Case 2
                    If isDataStoreCheck Then
                        Return matchEventDS(item)
                    Else
                        Return matchEvent(item)
                    End If
            End Select

            Return False

        End Function


        ''' <summary>
        ''' Looks for exactly one pairing whose data-store contact is the same person. If one is
        ''' found, this contact is linked as its application side and both verdicts are set to
        ''' ACTION_ITEM_UPDATE. Names are compared trimmed and case-insensitive. With no name match
        ''' a non-empty e-mail decides; with several name matches, the e-mail narrows them and then
        ''' the business phone does. Any remaining ambiguity returns False, so a new pairing is made
        ''' instead.
        ''' </summary>
        Private Function matchContact(ByRef contact As Contact) As Boolean
            Dim appItem As Contact
            Dim tItemsWE As IDictionaryEnumerator
            Dim tItem As TruthItem

            Dim lastNameNameMatch As New ArrayList
            Dim firstNameMatch As New ArrayList
            Dim busniessPhoneMatch As New ArrayList

            tItemsWE = syncTruthItems.GetEnumerator

            While tItemsWE.MoveNext
                tItem = tItemsWE.Value
                appItem = tItem.dataStoreItem
                If appItem IsNot Nothing Then
                    If contact.lastName.Trim.ToLower = u.OverrideBlank(appItem.lastName).Trim.ToLower And contact.firstName.Trim.ToLower = u.OverrideBlank(appItem.firstName).Trim.ToLower Then
                        lastNameNameMatch.Add(tItem)
                    End If
                End If
            End While

            Select Case lastNameNameMatch.Count
                Case 0
                    tItemsWE = syncTruthItems.GetEnumerator

                    While tItemsWE.MoveNext
                        tItem = tItemsWE.Value
                        appItem = tItem.dataStoreItem
                        If appItem IsNot Nothing Then
                            ' In this branch the e-mail must be non-empty, so two contacts with
                            ' blank e-mails and no name match are not paired.
                            If contact.email.Trim.ToLower = appItem.email.Trim.ToLower And contact.email <> "" Then
                                firstNameMatch.Add(tItem)
                            End If
                        End If
                    End While

                    Select Case firstNameMatch.Count
                        Case 0
                            Return False
                        Case 1
                            ' WE HAVE FOUND AN ITEM WITHOUT A NAME SO UPDATE THE APP ITEM
                            tItem = firstNameMatch(0)
                            tItem.applicationItemKey = contact.applicationItemKey
                            tItem.applicationFolderKey = syncCurrentFolder.applicationCMFolderKey
                            tItem.applicationDeletion = 0
                            tItem.applicationSyncAction = ACTION_ITEM_UPDATE
                            tItem.applicationItem = contact
                            tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE
                            Return True
                    End Select

                Case 1
                    ' Linking sets both verdicts to ACTION_ITEM_UPDATE; in the two-way direction
                    ' mingleItems resolves this by comparing the two lastSync values.
                    tItem = lastNameNameMatch(0)
                    tItem.applicationItemKey = contact.applicationItemKey
                    tItem.applicationFolderKey = syncCurrentFolder.applicationCMFolderKey
                    tItem.applicationDeletion = 0
                    tItem.applicationSyncAction = ACTION_ITEM_UPDATE
                    tItem.applicationItem = contact
                    tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE
                    Return True

                Case Else
                    ' IF THERE ARE MANY WE MUST CHECK TO SEE IF THE EMAIL MATCHES
                    For idx As Short = 0 To lastNameNameMatch.Count - 1
                        tItem = lastNameNameMatch(idx)
                        appItem = tItem.dataStoreItem
                        If appItem IsNot Nothing Then
                            ' Unlike the no-name-match branch, an empty e-mail on both sides
                            ' counts as a match here.
                            If contact.email.Trim.ToLower = appItem.email.Trim.ToLower Then
                                firstNameMatch.Add(tItem)
                            End If
                        End If
                    Next

                    Select Case firstNameMatch.Count
                        Case 0
                            Return False
                        Case 1
                            tItem = firstNameMatch(0)
                            tItem.applicationItemKey = contact.applicationItemKey
                            tItem.applicationFolderKey = syncCurrentFolder.applicationCMFolderKey
                            tItem.applicationDeletion = 0
                            tItem.applicationSyncAction = ACTION_ITEM_UPDATE
                            tItem.applicationItem = contact
                            tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE
                            Return True
                    End Select

                    For idx As Short = 0 To firstNameMatch.Count - 1
                        tItem = firstNameMatch(idx)
                        appItem = tItem.dataStoreItem
                        If appItem IsNot Nothing Then
                            ' The business phone is compared exactly, with no trimming or case
                            ' folding. Example: three name matches, two of them with the same
                            ' e-mail, and one of those two with the same phone give a single link.
                            If contact.businessPhone = appItem.businessPhone Then
                                busniessPhoneMatch.Add(tItem)
                            End If
                        End If
                    Next

                    Select Case busniessPhoneMatch.Count
                        Case 0
                            Return False
                        Case 1
                            tItem = busniessPhoneMatch(0)
                            tItem.applicationItemKey = contact.applicationItemKey
                            tItem.applicationFolderKey = syncCurrentFolder.applicationCMFolderKey
                            tItem.applicationDeletion = 0
                            tItem.applicationSyncAction = ACTION_ITEM_UPDATE
                            tItem.applicationItem = contact
                            tItem.dataStoreSyncAction = ACTION_ITEM_UPDATE
                            Return True
                    End Select
            End Select

            ' WE HAVE NOT FOUND A MATCHING ITEM
            Return False
        End Function

        ''' <summary>
        ''' For a data-store event with no known pairing, asks CalendarSync.getEventByParms for an
        ''' application event with matching parameters. If one exists and already has a tSyncItem
        ''' row in this folder whose data-store ID is absent from the check table and differs from
        ''' this event's ID, the match is refused. Otherwise a new pairing links that application
        ''' key to this data-store event and is registered in syncDSID.
        ''' </summary>
        Private Function matchEventDS(ByRef calendarEvent As icsParserEventProperties) As Boolean

            Dim tItem As TruthItem
            Dim manyMatch As New ArrayList
            Dim firstMatch As New ArrayList
            Dim endMatch As New ArrayList

            Dim calendar As New CalendarSync(userKey, companyKey, application, 35)
            ' A missing folder key on the incoming event is filled with the current application
            ' folder before the lookup.
            If calendarEvent.userCMFolderKey = 0 Then
                calendarEvent.userCMFolderKey = syncCurrentFolder.applicationCMFolderKey
            End If
            Dim appEvent As CalendarSyncEvent = calendar.getEventByParms(calendarEvent)
            If appEvent.eventData.Count > 0 Then
                d.RemoveParameters()
                ' Reads the existing pairing row, if any, for the found calendar key in this
                ' folder.
                Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tSyncItem (NOLOCK) WHERE ApplicationFolderKey = " & syncCurrentFolder.applicationCMFolderKey & " AND ApplicationItemKey = " & u.OverrideBlank(appEvent.calendarKey, CType(0, Long), ""))
                If d.Populated Then
                    If row.Table.Rows.Count > 0 Then
                        If syncDataStoreCheckItems IsNot Nothing AndAlso syncDataStoreCheckItems.ContainsKey(row("DataStoreItemID")) = False Then
                            If calendarEvent.dataStoreItemID <> row("DataStoreItemID") Then
                                Return False
                            End If
                        End If
                    End If
                End If

                tItem = New TruthItem
                tItem.applicationItemKey = u.OverrideBlank(appEvent.calendarKey, CType(0, Long), "")
                tItem.applicationFolderKey = syncCurrentFolder.applicationCMFolderKey
                tItem.applicationDeletion = 0
                tItem.dataStoreItemID = calendarEvent.dataStoreItemID
                tItem.dataStoreFolderID = syncCurrentFolder.dataStoreFolderID
                tItem.dataStoreDeletion = 0
                tItem.dataStoreSyncAction = 0
                tItem.dataStoreItem = calendarEvent
                ' UPDATE_APP_ITEM_UPDATE has the value 2, the same as ACTION_ITEM_UPDATE, so
                ' mingleItems reads this data-store verdict as an update; lastSync is the 1901
                ' sentinel.
                tItem.dataStoreSyncAction = UPDATE_APP_ITEM_UPDATE
                tItem.lastSync = New Date(1901, 1, 1)
                syncTruthItemsIdx += 1
                syncTruthItems.Add(syncTruthItemsIdx, tItem)
                syncDSID.Add(tItem.dataStoreItemID, syncTruthItemsIdx)

                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Pairs an application event with exactly one pairing whose data-store event has the same
        ''' trimmed, case-insensitive subject and either the same start and end, or is all-day on
        ''' both sides with the same start. The update is written through the table key saved
        ''' alongside each candidate. Zero or several candidates return False.
        ''' </summary>
        Private Function matchEvent(ByRef calendarEvent As icsParserEventProperties) As Boolean
            Dim appEvent As icsParserEventProperties
            Dim tItemsWE As IDictionaryEnumerator
            Dim tItem As TruthItem

            Dim manyMatch As New ArrayList
            Dim manyMatchKey As New ArrayList
            Dim firstMatch As New ArrayList
            Dim endMatch As New ArrayList

            tItemsWE = syncTruthItems.GetEnumerator
            While tItemsWE.MoveNext
                tItem = tItemsWE.Value
                appEvent = tItem.dataStoreItem
                If appEvent IsNot Nothing Then
                    ' Example: a subject of "Review " from 9:00 to 9:15 matches "review" from 9:00
                    ' to 9:15, and two all-day events match on their start alone even if their
                    ' ends differ.
                    If calendarEvent.subject.Trim.ToLower() = appEvent.subject.Trim.ToLower() _
                      And ((calendarEvent.eventStart = appEvent.eventStart And calendarEvent.eventEnd = appEvent.eventEnd) Or _
                           (calendarEvent.allDay = 1 And appEvent.allDay = 1 And calendarEvent.eventStart = appEvent.eventStart)) Then
                        manyMatch.Add(tItem)
                        manyMatchKey.Add(tItemsWE.Key)
                    End If
                End If
            End While

            Select Case manyMatch.Count
                Case 0
                    Return False
                Case 1
                    syncTruthItems(manyMatchKey(0)).applicationItemKey = calendarEvent.applicationItemKey
                    syncTruthItems(manyMatchKey(0)).applicationFolderKey = syncCurrentFolder.applicationCMFolderKey
                    syncTruthItems(manyMatchKey(0)).applicationDeletion = 0
                    syncTruthItems(manyMatchKey(0)).applicationSyncAction = ACTION_ITEM_UPDATE
                    syncTruthItems(manyMatchKey(0)).applicationItem = calendarEvent
                    syncTruthItems(manyMatchKey(0)).dataStoreSyncAction = ACTION_ITEM_UPDATE
                    Return True
            End Select

            Return False
        End Function

        ''' <summary>
        ''' Turns each pairing's two verdicts into one updateAction according to the folder's sync
        ''' direction, and copies fields between the two items where one side wins. Folder deletion
        ''' on either side overrides the direction rules. Combinations that are not listed leave
        ''' updateAction as it was. Each pairing has its own Try, so a failure on one is logged and
        ''' recorded while the others are still decided.
        ''' </summary>
        Private Sub mingleItems()
            Dim idx As Integer
            Dim dsItem As ISyncItem = Nothing
            Dim appItem As ISyncItem = Nothing
            Dim tItem As TruthItem = Nothing
                ' ENFORCE SYNC RULES ON EACH ITEM
                Dim tItemsWE As IDictionaryEnumerator = syncTruthItems.GetEnumerator
                While tItemsWE.MoveNext()
                    Try
                    tItem = tItemsWE.Value
                    dsItem = tItem.dataStoreItem
                    appItem = tItem.applicationItem
                    If tItem.applicationSyncAction = ACTION_FOLDER_DELETE Or tItem.dataStoreSyncAction = ACTION_FOLDER_DELETE Then
                        tItem.updateAction = UPDATE_FOLDER_DELETE
                    Else
                        Select Case syncCurrentFolder.syncDirection
                            ' Two-way: the application verdict is read first, and the data-store
                            ' verdict decides the cases where the application item changed or was
                            ' untouched.
                            Case SYNC_DIRECTION_BOTH
                                Select Case tItem.applicationSyncAction
                                    Case ACTION_ITEM_DELETE
                                        tItem.updateAction = UPDATE_DS_ITEM_DELETE
                                    Case ACTION_ITEM_MARK_DELETE
                                        tItem.updateAction = UPDATE_APP_ITEM_MARK_DELETE
                                    Case ACTION_ITEM_ADD
                                        ' Key 0 means there is no application record yet, so the
                                        ' application is written; otherwise the item goes to the
                                        ' data store.
                                        If tItem.applicationItemKey = 0 Then
                                            tItem.updateAction = UPDATE_APP_ITEM_ADD
                                        Else
                                            tItem.updateAction = UPDATE_DS_ITEM_ADD
                                        End If
                                    Case ACTION_ITEM_UPDATE
                                        Select Case tItem.dataStoreSyncAction
                                            Case ACTION_ITEM_DELETE
                                                tItem.updateAction = UPDATE_APP_ITEM_DELETE
                                            Case ACTION_ITEM_MARK_DELETE
                                                tItem.updateAction = UPDATE_DS_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_ADD
                                                ' Both sides report a new item, and the newer
                                                ' lastSync decides the direction. Example: data
                                                ' store 10:05 and application 10:00 give
                                                ' UPDATE_APP_ITEM_UPDATE, and syncItemFields then
                                                ' copies the data-store values into the application
                                                ' item.
                                                If dsItem.lastSync >= appItem.lastSync Then
                                                    tItem.updateAction = UPDATE_APP_ITEM_UPDATE
                                                Else
                                                    tItem.updateAction = UPDATE_DS_ITEM_UPDATE
                                                End If
                                                syncItemFields(tItem)
                                            Case ACTION_ITEM_UPDATE
                                                ' Both sides changed. A strictly newer application
                                                ' item pushes all its fields into the data-store
                                                ' item; otherwise the data store wins, and
                                                ' preserveData first fills its blank fields from the
                                                ' application item. syncItemFields runs either way.
                                                ' Example: application 10:05 and data store 10:00
                                                ' give UPDATE_DS_ITEM_UPDATE.
                                                If appItem.lastSync > dsItem.lastSync Then
                                                    tItem.updateAction = UPDATE_DS_ITEM_UPDATE
                                                    pushItemFieldsAppDS(tItem)
                                                Else
                                                    tItem.updateAction = UPDATE_APP_ITEM_UPDATE
                                                    preserveData(tItem)

                                                End If
                                                syncItemFields(tItem)
                                            Case ACTION_ITEM_PROCESSED
                                                ' The application changed and the data store is
                                                ' untouched, so the application fields are pushed
                                                ' into the data-store item.
                                                tItem.updateAction = UPDATE_DS_ITEM_UPDATE
                                                pushItemFieldsAppDS(tItem)
                                        End Select
                                    ' The application is untouched, so the data-store verdict
                                    ' alone decides, and new or changed data-store items are
                                    ' copied into the application item.
                                    Case ACTION_ITEM_PROCESSED
                                        Select Case tItem.dataStoreSyncAction
                                            Case ACTION_ITEM_DELETE
                                                tItem.updateAction = UPDATE_APP_ITEM_DELETE
                                            Case ACTION_ITEM_MARK_DELETE
                                                tItem.updateAction = UPDATE_DS_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_ADD
                                                ' Example: a pairing made by addDSTruthItem has
                                                ' application verdict PROCESSED (key 0) and
                                                ' data-store verdict ADD, so it lands here as
                                                ' UPDATE_APP_ITEM_ADD.
                                                tItem.updateAction = UPDATE_APP_ITEM_ADD
                                                pushItemFieldsDSApp(tItem)
                                            Case ACTION_ITEM_UPDATE
                                                tItem.updateAction = UPDATE_APP_ITEM_UPDATE
                                                pushItemFieldsDSApp(tItem)
                                            Case ACTION_ITEM_PROCESSED
                                                tItem.updateAction = UPDATE_NONE
                                        End Select
                                    ' A pairing with no application verdict at all falls back to
                                    ' an application add.
                                    Case 0
                                        tItem.updateAction = UPDATE_APP_ITEM_ADD
                                End Select
                            ' Application to data store only: data-store deletes become
                            ' mark-deletes, and data-store updates or adds against an untouched
                            ' application item become UPDATE_NONE.
                            Case SYNC_DIRECTION_APP_TO_DATASTORE ' APPLICATION TO DATASTORE SYNCS
                                Select Case tItem.applicationSyncAction
                                    Case ACTION_ITEM_DELETE
                                        tItem.updateAction = UPDATE_DS_ITEM_DELETE
                                    Case ACTION_ITEM_MARK_DELETE
                                        tItem.updateAction = UPDATE_APP_ITEM_MARK_DELETE
                                    Case ACTION_ITEM_ADD
                                        tItem.updateAction = UPDATE_DS_ITEM_ADD
                                    Case ACTION_ITEM_UPDATE
                                        Select Case tItem.dataStoreSyncAction
                                            Case ACTION_ITEM_DELETE
                                                tItem.updateAction = UPDATE_DS_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_MARK_DELETE
                                                tItem.updateAction = UPDATE_DS_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_UPDATE, ACTION_ITEM_ADD, ACTION_ITEM_PROCESSED
                                                tItem.updateAction = UPDATE_DS_ITEM_UPDATE
                                                pushItemFieldsAppDS(tItem)
                                        End Select
                                    Case ACTION_ITEM_PROCESSED

                                        Select Case tItem.dataStoreSyncAction
                                            Case ACTION_ITEM_DELETE
                                                tItem.updateAction = UPDATE_DS_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_MARK_DELETE
                                                tItem.updateAction = UPDATE_DS_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_UPDATE, ACTION_ITEM_ADD, ACTION_ITEM_PROCESSED
                                                tItem.updateAction = UPDATE_NONE
                                        End Select
                                End Select
                            ' Data store to application only: the mirror image of the branch
                            ' above, reading the data-store verdict first; application deletions
                            ' become mark-deletes.
                            Case SYNC_DIRECTION_DATASTORE_TO_APP ' DATASTORE TO APPLICATION SYNCS
                                Select Case tItem.dataStoreSyncAction
                                    Case ACTION_ITEM_DELETE
                                        tItem.updateAction = UPDATE_APP_ITEM_DELETE
                                    Case ACTION_ITEM_MARK_DELETE
                                        tItem.updateAction = UPDATE_DS_ITEM_MARK_DELETE
                                    Case ACTION_ITEM_ADD
                                        tItem.updateAction = UPDATE_APP_ITEM_ADD
                                    Case ACTION_ITEM_UPDATE
                                        Select Case tItem.applicationSyncAction
                                            Case ACTION_ITEM_DELETE
                                                tItem.updateAction = UPDATE_APP_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_MARK_DELETE
                                                tItem.updateAction = UPDATE_APP_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_UPDATE, ACTION_ITEM_ADD, ACTION_ITEM_PROCESSED
                                                tItem.updateAction = UPDATE_APP_ITEM_UPDATE
                                                pushItemFieldsDSApp(tItem)
                                        End Select
                                    Case ACTION_ITEM_PROCESSED

                                        Select Case tItem.dataStoreSyncAction
                                            Case ACTION_ITEM_DELETE
                                                tItem.updateAction = UPDATE_APP_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_MARK_DELETE
                                                tItem.updateAction = UPDATE_APP_ITEM_MARK_DELETE
                                            Case ACTION_ITEM_UPDATE, ACTION_ITEM_ADD, ACTION_ITEM_PROCESSED
                                                tItem.updateAction = UPDATE_NONE
                                        End Select
                                End Select
                        End Select
                    End If
                    Catch ex As Exception
                        u.logToFile("Core.mingleItems exception -->" & ex.Message, 1, "logfile.wjlog")
                        addError(ex.Message)
                        If dsItem IsNot Nothing Then u.logToFile("dsItem -->" & dsItem.dataStoreItemID, 1, "logfile.wjlog")
                        If appItem IsNot Nothing Then u.logToFile("appItem -->" & appItem.applicationItemKey, 1, "logfile.wjlog")
                        If tItem IsNot Nothing Then u.logToFile("truthItem -->" & tItem.applicationItemKey & "--" & tItem.updateAction, 1, "logfile.wjlog")
                    End Try
                End While

        End Sub

        ''' <summary>
        ''' Runs when the data store wins an update conflict. For each application property other
        ''' than the keys, lastSync and attendees, it copies the application value into the
        ''' data-store item only where the data-store value is empty and the application value is
        ''' not. String properties receive text and others the original value. The GoogleContacts
        ''' application skips the copy. The data-store item must have a property of the same name.
        ''' </summary>
        Private Sub preserveData(ByVal truthItem As TruthItem)
            Dim source As ISyncItem = truthItem.applicationItem
            Dim target As ISyncItem = truthItem.dataStoreItem
            Dim sVal As String
            Dim tVal As String

            For Each pInfo As System.Reflection.PropertyInfo In source.GetType.GetProperties
                Select Case pInfo.Name
                    Case "applicationItemKey", "dataStoreItemID", "lastSync", "attendees"
                    Case Else
                        If application <> MODE_GOOGLECONTACTS Then
                            ' Values are compared through their string form. Example: a blank
                            ' data-store title and an application title of Manager copy Manager
                            ' across.
                            sVal = Convert.ChangeType(pInfo.GetValue(source, Nothing), pInfo.PropertyType).ToString
                            tVal = Convert.ChangeType(pInfo.GetValue(target, Nothing), pInfo.PropertyType).ToString
                            If target.GetType.GetProperty(pInfo.Name).CanWrite Then
                                If sVal <> "" And tVal = "" Then
                                    If target.GetType.GetProperty(pInfo.Name).PropertyType.Name.ToLower = "string" Then
                                        target.GetType.GetProperty(pInfo.Name).SetValue(target, sVal, Nothing)
                                    Else
                                        target.GetType.GetProperty(pInfo.Name).SetValue(target, pInfo.GetValue(source, Nothing), Nothing)
                                    End If
                                End If
                            End If
                        End If
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Makes the two items agree field by field. It copies each property except the keys,
        ''' lastSync and attendees from the item with the later lastSync onto the other, and on
        ''' equal lastSync the application item is the source. Only writable properties on the
        ''' receiving side are set; string properties receive text and others the raw value.
        ''' </summary>
        Private Sub syncItemFields(ByRef truthItem As TruthItem)
            Dim source As ISyncItem = truthItem.applicationItem
            Dim target As ISyncItem = truthItem.dataStoreItem
            Dim sVal As String
            Dim tVal As String


            For Each pInfo As System.Reflection.PropertyInfo In source.GetType.GetProperties
                Select Case pInfo.Name
                    Case "applicationItemKey", "dataStoreItemID", "lastSync", "attendees"
                    Case Else
                        sVal = Convert.ChangeType(pInfo.GetValue(source, Nothing), pInfo.PropertyType).ToString
                        tVal = Convert.ChangeType(pInfo.GetValue(target, Nothing), pInfo.PropertyType).ToString
                        ' The direction is tested again for each property, but neither lastSync is
                        ' copied, so it stays the same for the whole loop.
                        If source.lastSync >= target.lastSync Then
                            If target.GetType.GetProperty(pInfo.Name).CanWrite Then
                                If target.GetType.GetProperty(pInfo.Name).PropertyType.Name.ToLower = "string" Then
                                    target.GetType.GetProperty(pInfo.Name).SetValue(target, sVal, Nothing)
                                Else
                                    target.GetType.GetProperty(pInfo.Name).SetValue(target, pInfo.GetValue(source, Nothing), Nothing)
                                End If
                            End If
                        Else
                            If source.GetType.GetProperty(pInfo.Name).CanWrite Then
                                If source.GetType.GetProperty(pInfo.Name).PropertyType.Name.ToLower = "string" Then
                                    source.GetType.GetProperty(pInfo.Name).SetValue(source, tVal, Nothing)
                                Else
                                    source.GetType.GetProperty(pInfo.Name).SetValue(source, pInfo.GetValue(target, Nothing), Nothing)
                                End If
                            End If
                        End If
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Overwrites the data-store item's fields with the application item's writable properties,
        ''' skipping the keys, lastSync, href and attendees, so the data store receives the
        ''' application's version.
        ''' </summary>
        Private Sub pushItemFieldsAppDS(ByRef truthItem As TruthItem)
            Dim source As ISyncItem = truthItem.applicationItem
            Dim target As ISyncItem = truthItem.dataStoreItem
            Dim sVal As String 'source

            For Each pInfo As System.Reflection.PropertyInfo In source.GetType.GetProperties
                Select Case pInfo.Name
                    Case "applicationItemKey", "lastSync", "dataStoreItemID", "href", "attendees"
                    Case Else
                        If pInfo.CanWrite Then
                            sVal = Convert.ChangeType(pInfo.GetValue(source, Nothing), pInfo.PropertyType).ToString
                            If target Is Nothing Then
                                target = source
                            Else
                                If target.GetType.GetProperty(pInfo.Name).PropertyType.Name.ToLower = "string" Then
                                    target.GetType.GetProperty(pInfo.Name).SetValue(target, sVal, Nothing)
                                Else
                                    target.GetType.GetProperty(pInfo.Name).SetValue(target, pInfo.GetValue(source, Nothing), Nothing)
                                End If
                            End If
                        End If

                End Select
            Next

        End Sub

        ''' <summary>
        ''' Copies the data-store item's writable properties, except the keys, lastSync and
        ''' attendees, onto the application item. When there is no application item, it returns at
        ''' the first writable property without copying anything.
        ''' </summary>
        Private Sub pushItemFieldsDSApp(ByRef truthItem As TruthItem)
            Dim source As ISyncItem = truthItem.applicationItem
            Dim target As ISyncItem = truthItem.dataStoreItem
            Dim sVal As Object 'source

            For Each pInfo As System.Reflection.PropertyInfo In target.GetType.GetProperties
                Select Case pInfo.Name
                    Case "applicationItemKey", "dataStoreItemID", "lastSync", "attendees"
                    Case Else
                        If pInfo.CanWrite Then
                            If source Is Nothing Then
                                source = target
                                Exit Sub
                            Else
                                ' String properties receive the text form; other types take the
                                ' raw value.
                                sVal = Convert.ChangeType(pInfo.GetValue(target, Nothing), pInfo.PropertyType).ToString
                                If source.GetType.GetProperty(pInfo.Name).PropertyType.Name.ToLower = "string" Then
                                    source.GetType.GetProperty(pInfo.Name).SetValue(source, sVal, Nothing)
                                Else
                                    source.GetType.GetProperty(pInfo.Name).SetValue(source, pInfo.GetValue(target, Nothing), Nothing)
                                End If
                            End If
                        End If
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Collects the pairings whose updateAction changes the application into add, update and
        ''' delete lists and sends them with the folder to sendApplicationUpdates. Adds and updates
        ''' send the data-store item, and the add methods fill its applicationItemKey, so
        ''' sendClientDSUpdates later reads the new key from it. Deletes send the application item.
        ''' The reply's maps of data-store ID to application key are kept in syncAppAdd,
        ''' syncAppUpdate and syncAppDelete.
        ''' </summary>
        Private Sub sendContactAppUpdates()
            Dim request As New Hashtable
            Dim items1 As New ArrayList
            Dim items2 As New ArrayList
            Dim items3 As New ArrayList
            Dim items As IDictionaryEnumerator = syncTruthItems.GetEnumerator
            Dim tItem As TruthItem

            While items.MoveNext
                tItem = items.Value
                Select Case tItem.updateAction
                    Case UPDATE_APP_ITEM_UPDATE     ' 2
                        ' Before an update the data-store item must carry the application key. For
                        ' contacts it is copied only when the pairing has a positive key and the
                        ' item has none; for events it is copied whenever the item has none.
                        If syncCurrentFolder.folderType = FOLDER_TYPE_CONTACTS Then
                            If u.OverrideBlank(tItem.applicationItemKey, CType(0, Long), "") > 0 And u.OverrideBlank(tItem.dataStoreItem.applicationItemKey, CType(0, Long), "") = 0 Then
                                tItem.dataStoreItem.applicationItemKey = tItem.applicationItemKey
                            End If
                        Else
                            If u.OverrideBlank(tItem.dataStoreItem.applicationItemKey, CType(0, Long), "") = 0 Then
                                tItem.dataStoreItem.applicationItemKey = tItem.applicationItemKey
                            End If
                        End If
                        items2.Add(tItem.dataStoreItem)
                    Case UPDATE_APP_ITEM_ADD       ' 5
                        ' Inserting at the front sends adds in the reverse of the enumeration
                        ' order.
                        items1.Insert(0, tItem.dataStoreItem)
                    Case UPDATE_APP_ITEM_DELETE     ' 7
                        items3.Add(tItem.applicationItem)
                    ' A data-store mark-delete also sends the application item for deletion;
                    ' whether it is removed depends on the preference checked in
                    ' dorlemexDeleteContact and dorlemexDeleteEvent.
                    Case UPDATE_DS_ITEM_MARK_DELETE      ' 10
                        items3.Add(tItem.applicationItem)
                End Select
            End While

            request.Add("folder", syncCurrentFolder)
            request.Add("add", items1)
            request.Add("update", items2)
            request.Add("delete", items3)
            u.logToFile("   > sendApplicationUpdates (Adds) -> " & items1.Count, 2, "logfile.wjlog")
            u.logToFile("   > sendApplicationUpdates (Update) -> " & items2.Count, 2, "logfile.wjlog")
            u.logToFile("   > sendApplicationUpdates (Delete) -> " & items3.Count, 2, "logfile.wjlog")
            returnResult = sendApplicationUpdates(request)

            ' A fatalErrors key in the reply sets the fatal flag, copies syncFatalErrors into the
            ' error list and skips storing the reply.
            If returnResult.ContainsKey("fatalErrors") Then
                syncHasFatalErrors = True
                addError("The application folder could not be synced due to the following errors:")
                For idx As Integer = 0 To syncFatalErrors.Count - 1
                    addError(syncFatalErrors(idx))
                Next
                Exit Sub
            End If

            syncAppAdd = returnResult("add")
            syncAppUpdate = returnResult("update")
            syncAppDelete = returnResult("delete")

            If returnResult.ContainsKey("addErrors") Then
                appendErrors(returnResult("addErrors"))
            End If
            If returnResult.ContainsKey("updateErrors") Then
                appendErrors(returnResult("updateErrors"))
            End If
            If returnResult.ContainsKey("deleteErrors") Then
                appendErrors(returnResult("deleteErrors"))
            End If

        End Sub

#End Region

#End Region

#Region "Get Application Items"

        Public Function getApplicationItems(ByVal folder As Folder) As Hashtable
            Dim data As New DataView
            Dim row As DataRowView
            Dim [event] As icsParserEventProperties
            Dim appItem As Contact
            Dim result As New Hashtable
            Dim items As New ArrayList

            Try

                If folder.folderType = 1 Then
                    d.RemoveParameters()
                    d.AddParameter("@userKey", userKey)
                    d.AddParameter("@companyKey", companyKey)
                    d.AddParameter("@cmFolderKey", folder.applicationCMFolderKey)
                    d.AddParameter("@lastModifiedDate", u.DBValue(folder.lastSync))
                    d.AddParameter("@application", application.ToLower)
                    data = d.ExecuteDataView("sptCMFolderItemsGet")

                    If data IsNot Nothing Then
                        For Each row In data
                            appItem = New Contact
                            appItem.anniversary = u.OverrideNull(row("Anniversary"))
                            ' The contact's application key is its UserKey, and lastSync comes
                            ' from LastModified, which syncItems compares against the commit
                            ' stamp.
                            appItem.applicationItemKey = u.OverrideNull(row("UserKey"))
                            appItem.assistantsName = u.OverrideNull(row("Assistant"))
                            appItem.assistantsPhone = u.OverrideNull(row("AssistantPhone"))
                            appItem.birthday = u.OverrideNull(row("Birthday"))
                            appItem.businessAddressCity = u.OverrideNull(row("BusinessCity"))
                            appItem.businessAddressCountry = u.OverrideNull(row("BusinessCountry"))
                            appItem.businessAddressPostalCode = u.OverrideNull(row("BusinessPostalCode"))
                            appItem.businessAddressState = u.OverrideNull(row("BusinessState"))
                            appItem.businessAddressStreet = u.OverrideNull(row("BusinessStreet"))
                            appItem.businessAddressStreet2 = u.OverrideNull(row("BusinessStreet2"))
                            appItem.businessAddressStreet3 = u.OverrideNull(row("BusinessStreet3"))
                            appItem.businessFax = u.OverrideNull(row("Fax"))
                            appItem.businessPhone = u.OverrideNull(row("Phone1"))
                            appItem.children = u.OverrideNull(row("Children"))
                            appItem.company = u.OverrideNull(row("UserCompanyName"))
                            appItem.email = u.OverrideNull(row("Email"))
                            appItem.firstName = u.OverrideNull(row("FirstName"))
                            appItem.hobbies = u.OverrideNull(row("Hobbies"))
                            appItem.homeAddressCity = u.OverrideNull(row("HomeCity"))
                            appItem.homeAddressCountry = u.OverrideNull(row("HomeCountry"))
                            appItem.homeAddressPostalCode = u.OverrideNull(row("HomePostalCode"))
                            appItem.homeAddressState = u.OverrideNull(row("HomeState"))
                            appItem.homeAddressStreet = u.OverrideNull(row("HomeStreet"))
                            appItem.homeAddressStreet2 = u.OverrideNull(row("HomeStreet2"))
                            appItem.homeAddressStreet3 = u.OverrideNull(row("HomeStreet3"))
                            appItem.homePhone = u.OverrideNull(row("Phone2"))
                            appItem.title = u.OverrideNull(row("Title"))
                            appItem.lastName = u.OverrideNull(row("LastName"))
                            appItem.middleName = u.OverrideNull(row("MiddleName"))
                            appItem.mobilePhone = u.OverrideNull(row("Cell"))
                            appItem.notes = u.OverrideNull(row("Comments"))
                            appItem.otherAddressCity = u.OverrideNull(row("OtherCity"))
                            appItem.otherAddressCountry = u.OverrideNull(row("OtherCountry"))
                            appItem.otherAddressPostalCode = u.OverrideNull(row("OtherPostalCode"))
                            appItem.otherAddressState = u.OverrideNull(row("OtherState"))
                            appItem.otherAddressStreet = u.OverrideNull(row("OtherStreet"))
                            appItem.otherAddressStreet2 = u.OverrideNull(row("OtherStreet2"))
                            appItem.otherAddressStreet3 = u.OverrideNull(row("OtherStreet3"))
                            appItem.salutation = u.OverrideNull(row("Salutation"))
                            appItem.spouse = u.OverrideNull(row("SpouseName"))
                            appItem.lastSync = u.OverrideNull(row("LastModified"))
                            appItem.pager = u.OverrideNull(row("Pager"))
                            appItem.department = u.OverrideNull(row("Department"))
                            items.Add(appItem)
                        Next

                    End If
                Else
                    Dim c As New CalendarSync(userKey, companyKey, application, 35)
                    Dim f As CalendarSyncFolder = c.getFolder(folder.applicationCMFolderKey)
                    ' A folder that loads without view rights aborts the read; a folder that does
                    ' not load is read anyway.
                    If f.folderLoaded Then
                        If Not f.canView Then
                            Throw New Exception("NO RIGHTS TO VIEW FOLDER")
                        End If
                    End If
                    ' Events are read from today moved by startMonth months up to the far-future
                    ' end date, with the folder's last sync as the last argument. Example:
                    ' startMonth -2 starts two months before today.
                    data = c.getEvents(folder.applicationCMFolderKey, Today.AddMonths(folder.startMonth), New Date(2079, 1, 1), False, Nothing, folder.lastSync)

                    If data IsNot Nothing Then
                        ' Sorting by CalendarKey and then ParentKey, both descending, fixes the
                        ' order of the items list.
                        data.Sort = "CalendarKey DESC, ParentKey DESC"

                        For Each row In data
                            [event] = New icsParserEventProperties
                            [event].applicationItemKey = u.OverrideNull(row("CalendarKey"))
                            [event].subject = u.OverrideNull(row("Subject"))
                            [event].description = u.OverrideNull(row("Description"))
                            [event].location = u.OverrideNull(row("Location"))
                            If u.OverrideNull(row("AllDayEvent"), CType(0, Long)) = 1 Then
                                [event].eventStart = CType(row("EventStart"), DateTime)
                                [event].eventEnd = CType(row("EventEnd"), DateTime)
                                [event].recurringEndDate = row("RecurringEndDate")
                            Else
                                [event].eventStart = CType(row("EventStart"), DateTime)
                                [event].eventEnd = CType(row("EventEnd"), DateTime)
                                [event].recurringEndDate = row("RecurringEndDate")
                            End If

                            [event].isPrivate = u.OverrideNull(row("Private"), CType(0, Long))
                            [event].showTimeAs = u.OverrideNull(row("ShowTimeAs"))
                            [event].allDay = u.OverrideNull(row("AllDayEvent"))
                            [event].recurringCount = u.OverrideNull(row("RecurringCount"), CType(0, Long))


                            [event].freq = u.OverrideNull(row("Freq"))
                            [event].interval = u.OverrideNull(row("Interval"), CType(0, Long))
                            [event].bySetPos = u.OverrideNull(row("BySetPos"), CType(0, Long))
                            [event].byMonthDay = u.OverrideNull(row("ByMonthDay"), CType(0, Long))
                            [event].byMonth = u.OverrideNull(row("ByMonth"), CType(0, Long))
                            [event].su = u.OverrideNull(row("SU"), CType(0, Long))
                            [event].mo = u.OverrideNull(row("MO"), CType(0, Long))
                            [event].tu = u.OverrideNull(row("TU"), CType(0, Long))
                            [event].we = u.OverrideNull(row("WE"), CType(0, Long))
                            [event].th = u.OverrideNull(row("TH"), CType(0, Long))
                            [event].fr = u.OverrideNull(row("FR"), CType(0, Long))
                            [event].sa = u.OverrideNull(row("SA"), CType(0, Long))

                            [event].recurring = u.OverrideNull(row("Recurring"))
                            [event].recurringEndType = u.OverrideNull(row("RecurringEndType"))

                            [event].reminderTime = u.OverrideNull(row("ReminderTime"), CType(0, Long))
                            [event].lastSync = u.OverrideNull(row("LastModified"))

                            [event].originalStart = u.OverrideNull(row("OriginalStart"))
                            [event].originalEnd = u.OverrideNull(row("OriginalEnd"))

                            [event].parentApplicationItemKey = u.OverrideNull(row("ParentKey"), CType(0, Long))
                            [event].deleted = u.OverrideNull(row("Deleted"), CType(0, Long))

                            [event].showTimeAs = u.OverrideNull(row("ShowTimeAs"), CType(0, Long))
                            [event].sequence = u.OverrideNull(row("Sequence"), CType(0, Long))
                            [event].UID = u.OverrideNull(row("UID"))

                            ' A positive ParentKey marks the row as an occurrence of another
                            ' event; 3 is the exchangeInstanceType value that dorlemexAddEvent
                            ' checks before looking up a parent by UID.
                            If u.OverrideNull(row("ParentKey"), CType(0, Long)) > 0 Then
                                [event].exchangeInstanceType = 3
                            Else
                                [event].exchangeInstanceType = -1
                            End If

                            '>>> Google
                            If application = MODE_GOOGLE Then
                                ' Google-only fields: GoogleUID, organizer time zone, attendee
                                ' flag and organizer key.
                                [event].GoogleUID = u.OverrideNull(row("GoogleUID"))
                                [event].organizerTimeZoneIndex = u.OverrideNull(row("TimeZoneIndex"))
                                [event].isAttendee = u.OverrideNull(row("IsAttendee"), CType(0, Long))
                                [event].organizerKey = u.OverrideNull(row("OrganizerKey"))
                            End If

                            items.Add([event])
                        Next
                    End If
                End If
                result.Add("items", items)


            Catch ex As Exception
                addError(ex.Message)
            End Try

            Return result

        End Function

        ''' <summary>
        ''' Builds a lookup, keyed by application item key, of the items currently in the folder,
        ''' with LastModified as the value. syncItems treats a pairing whose key is missing here as
        ''' deleted in the application. It passes the fixed 1901 date where getApplicationItems
        ''' passes the folder's last sync. Failures are only added to the shared error list.
        ''' </summary>
        Public Function getAppItemsCheckForDeletes(ByVal folder As Folder) As Hashtable
            Dim data As New DataView
            Dim row As DataRowView
            Dim result As New Hashtable
            Dim lastModifiedDate As String = "01/01/1901"
            Try

                If folder.folderType = 1 Then
                    d.RemoveParameters()
                    d.AddParameter("@userKey", userKey)
                    d.AddParameter("@companyKey", companyKey)
                    d.AddParameter("@cmFolderKey", folder.applicationCMFolderKey)
                    d.AddParameter("@lastModifiedDate", lastModifiedDate)
                    d.AddParameter("@application", application.ToLower)
                    data = d.ExecuteDataView("sptCMFolderItemsGet")

                    If data IsNot Nothing Then
                        For Each row In data
                            ' Contacts are added without a duplicate check, so a repeated UserKey
                            ' raises an exception. The Catch turns it into an error, and syncItems
                            ' then stops.
                            result.Add(CType(u.OverrideNull(row("UserKey")), Long), u.OverrideNull(row("LastModified")))
                        Next
                    End If
                Else
                    Dim c As New CalendarSync(userKey, companyKey, application, 35)
                    Dim f As CalendarSyncFolder = c.getFolder(folder.applicationCMFolderKey)
                    If f.folderLoaded Then
                        If Not f.canView Then
                            Throw New Exception("NO RIGHTS TO VIEW FOLDER")
                        End If
                    End If
                    ' Events are read with True as the fourth argument, unlike
                    ' getApplicationItems, and the filter then drops rows with Deleted = 1 or
                    ' AttendeeStatus = 3.
                    data = c.getEvents(folder.applicationCMFolderKey, CDate(lastModifiedDate), New Date(2079, 1, 1), True, Nothing, New Date(1901, 1, 1))

                    If data IsNot Nothing Then
                        data.RowFilter = "Deleted <> 1 AND AttendeeStatus <> 3"
                        For Each row In data
                            ' Several rows can share a CalendarKey; only the first one is kept.
                            If Not result.ContainsKey(u.OverrideNull(row("CalendarKey"), CType(0, Long))) Then
                                result.Add(u.OverrideNull(row("CalendarKey"), CType(0, Long)), u.OverrideNull(row("LastModified")))
                            End If
                        Next
                    End If
                End If

            Catch ex As Exception
                addError(ex.Message)
            End Try

            Return result

        End Function

#End Region

#Region "Send Application Updates"

        ''' <summary>
        ''' Prepares what the caller must apply to the data store. Each pairing's item is stamped
        ''' with its updateAction as itemAction and with the pairing's lastSync and data-store ID,
        ''' and the pairing picks up any application key assigned by sendContactAppUpdates. Pairings
        ''' are then placed in the local add, update or delete lists or in syncCommit. The lists are
        ''' stored in syncDSAdd, syncDSUpdate and syncDSDelete, ahead of any items already there.
        ''' </summary>
        Private Sub sendClientDSUpdates()
            Dim add As New ArrayList
            Dim update As New ArrayList
            Dim delete As New ArrayList
            Dim deleteFinal As New ArrayList
            Dim items As IDictionaryEnumerator
            Dim tItem As TruthItem
            Dim dsItemObj As Object

            ' These tables stay Nothing until first assigned, so they are created here on demand.
            If syncDSAdd Is Nothing Then syncDSAdd = New Hashtable
            If syncDSUpdate Is Nothing Then syncDSUpdate = New Hashtable
            If syncDSDelete Is Nothing Then syncDSDelete = New Hashtable
            If syncCommit Is Nothing Then syncCommit = New Hashtable

            items = syncTruthItems.GetEnumerator

            While items.MoveNext
                tItem = items.Value
                If tItem.applicationItem IsNot Nothing Then
                    tItem.applicationItem.itemAction = tItem.updateAction
                    tItem.applicationItem.lastSync = tItem.lastSync
                    tItem.applicationItem.dataStoreItemID = tItem.dataStoreItemID
                    ' A pairing with key 0 whose data-store item was just added to the application
                    ' takes the new key from that item.
                    If tItem.applicationItemKey = 0 And Not tItem.dataStoreItem Is Nothing Then
                        tItem.applicationItemKey = tItem.dataStoreItem.applicationItemKey
                    End If
                ElseIf tItem.dataStoreItem IsNot Nothing Then
                    dsItemObj = tItem.dataStoreItem
                    tItem.dataStoreItem.itemAction = tItem.updateAction
                    tItem.dataStoreItem.lastSync = tItem.lastSync
                    tItem.applicationItemKey = tItem.dataStoreItem.applicationItemKey
                    tItem.uid = dsItemObj.UID
                End If
                Select Case tItem.updateAction
                    Case UPDATE_APP_ITEM_UPDATE     '2
                    Case UPDATE_DS_ITEM_UPDATE      '3
                        update.Add(tItem.applicationItem)
                        Continue While
                    Case UPDATE_APP_ITEM_ADD        '5
                    Case UPDATE_DS_ITEM_ADD         '6
                        add.Add(tItem.applicationItem)
                        Continue While
                    Case UPDATE_APP_ITEM_DELETE     '7
                    Case UPDATE_DS_ITEM_DELETE      '8
                        If tItem.dataStoreItem IsNot Nothing AndAlso tItem.dataStoreItem.itemAction = "" Then tItem.dataStoreItem.itemAction = tItem.updateAction
                        delete.Add(tItem.dataStoreItem)
                        Continue While
                    Case UPDATE_APP_ITEM_MARK_DELETE    '9
                    Case UPDATE_DS_ITEM_MARK_DELETE     '10
                    Case Else
                        Continue While
                End Select
                ' syncCommit keys come from its count, so the pairings keep the order in which
                ' they were collected.
                syncCommit.Add(syncCommit.Count, tItem)
            End While


            ' Existing entries, such as those set from the caller's report in
            ' syncFolderClientCommit, are appended after this run's items, and the table is reset
            ' to hold the merged list under one key.
            If syncDSAdd.ContainsKey("add") Then
                Dim addit As ArrayList = CType(syncDSAdd("add"), ArrayList)
                For Each item As Object In addit
                    add.Add(item)
                Next
                syncDSAdd.Clear()
                syncDSAdd.Add("add", add)
            Else
                syncDSAdd.Add("add", add)
            End If
            If syncDSUpdate.ContainsKey("update") Then
                Dim updateit As ArrayList = CType(syncDSUpdate("update"), ArrayList)
                For Each item As Object In updateit
                    update.Add(item)
                Next
                syncDSUpdate.Clear()
                syncDSUpdate.Add("update", update)
            Else
                syncDSUpdate.Add("update", update)
            End If
            If syncDSDelete.ContainsKey("delete") Then
                Dim deleteit As ArrayList = CType(syncDSDelete("delete"), ArrayList)
                For Each item As Object In deleteit
                    delete.Add(item)
                Next
                syncDSDelete.Clear()
                syncDSDelete.Add("delete", delete)
            Else
                syncDSDelete.Add("delete", delete)
            End If
        End Sub

        ''' <summary>
        ''' Writes the request's add, update and delete lists to the application, dispatching on
        ''' folder type 1 for contacts and 2 for events. For each operation it returns a table
        ''' mapping data-store item ID to application item key. Any exception, such as an unknown
        ''' folder type or a repeated data-store ID within one list, stops the remaining work and is
        ''' added to the error list; the tables of the operations that finished are returned.
        ''' </summary>
        Public Function sendApplicationUpdates(ByVal request As Hashtable) As Hashtable
            Dim folder As Folder
            Dim result As New Hashtable
            Dim added As New Hashtable
            Dim updated As New Hashtable
            Dim deleted As New Hashtable

            Try
                folder = request("folder")
                If request.ContainsKey("add") Then
                    Select Case folder.folderType
                        Case 1
                            Dim cnt As Contact
                            For Each cnt In request("add")
                                ' dorlemexAddContact sets the new key on the contact object it
                                ' receives, so the map records the key the application assigned.
                                dorlemexAddContact(cnt, folder)
                                added.Add(cnt.dataStoreItemID, cnt.applicationItemKey)
                            Next

                        Case 2
                            Dim evt As icsParserEventProperties
                            For Each evt In request("add")
                                u.logToFile("   >>>   calendar add (start) -> " & evt.subject, 3, "logfile.wjlog")
                                dorlemexAddEvent(evt, folder, application)
                                added.Add(evt.dataStoreItemID, evt.applicationItemKey)
                                u.logToFile("   >>>   calendar add (end)   -> " & evt.applicationItemKey, 3, "logfile.wjlog")
                            Next

                        Case Else
                            Throw New Exception("COMMUNICATIONS: add - Folder type is invalid")
                    End Select
                    result.Add("add", added)
                End If


                If request.ContainsKey("update") Then
                    Select Case folder.folderType
                        Case 1
                            Dim cnt As Contact
                            For Each cnt In request("update")
                                dorlemexUpdateContact(cnt, folder)
                                updated.Add(cnt.dataStoreItemID, cnt.applicationItemKey)
                            Next

                        Case 2
                            Dim evt As icsParserEventProperties
                            For Each evt In request("update")
                                u.logToFile("   >>>   calendar update (start) -> " & evt.subject, 3, "logfile.wjlog")
                                ' Updates pass the application name but not the folder;
                                ' dorlemexUpdateEvent uses the current sync folder.
                                dorlemexUpdateEvent(evt, application)
                                updated.Add(evt.dataStoreItemID, evt.applicationItemKey)
                                u.logToFile("   >>>   calendar update (end)   -> " & evt.applicationItemKey, 3, "logfile.wjlog")
                            Next

                        Case Else
                            Throw New Exception("COMMUNICATIONS: update - Folder type is invalid")
                    End Select
                    result.Add("update", updated)
                End If


                If request.ContainsKey("delete") Then
                    Select Case folder.folderType
                        Case 1
                            Dim cnt As Contact
                            For Each cnt In request("delete")
                                ' Whether anything is removed depends on the delete preference
                                ' checked inside dorlemexDeleteContact and dorlemexDeleteEvent;
                                ' the map records the item either way.
                                dorlemexDeleteContact(cnt)
                                deleted.Add(cnt.dataStoreItemID, cnt.applicationItemKey)
                            Next

                        Case 2
                            Dim evt As icsParserEventProperties
                            For Each evt In request("delete")
                                u.logToFile("   >>>   calendar delete (start) -> " & evt.subject, 3, "logfile.wjlog")
                                dorlemexDeleteEvent(evt)
                                deleted.Add(evt.dataStoreItemID, evt.applicationItemKey)
                                u.logToFile("   >>>   calendar delete (end)   -> " & evt.applicationItemKey, 3, "logfile.wjlog")
                            Next


                        Case Else
                            Throw New Exception("COMMUNICATIONS: delete - Folder type is invalid")
                    End Select
                    result.Add("delete", deleted)
                End If

            Catch ex As Exception
                addError(ex.Message)
            End Try

            Return result

        End Function
#End Region



#Region "Add Item"
        Public Sub dorlemexAddContact(ByRef contactItem As Contact, ByVal folder As Folder)
            Dim strError As String
            Dim applicationItemKey As Long

            Try
                d.RemoveParameters()
                d.AddParameter("@ModifiedByKey", SqlDbType.Int, 16, userKey)
                d.AddParameter("@Application", SqlDbType.VarChar, 50, application)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, contactItem.applicationItemKey)
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, 0)
                d.AddParameter("@FirstName", u.DBValue(contactItem.firstName))
                d.AddParameter("@MiddleName", u.DBValue(contactItem.middleName))
                d.AddParameter("@LastName", u.DBValue(contactItem.lastName))
                d.AddParameter("@Salutation", SqlDbType.VarChar, 10, u.DBValue(contactItem.salutation))
                d.AddParameter("@Phone1", SqlDbType.VarChar, 50, u.DBValue(contactItem.businessPhone))
                d.AddParameter("@Phone2", SqlDbType.VarChar, 50, u.DBValue(contactItem.homePhone))
                d.AddParameter("@Cell", SqlDbType.VarChar, 50, u.DBValue(contactItem.mobilePhone))
                d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(contactItem.businessFax))
                d.AddParameter("@Pager", SqlDbType.VarChar, 50, u.DBValue(contactItem.pager))
                d.AddParameter("@Title", u.DBValue(contactItem.title))
                d.AddParameter("@Email", SqlDbType.VarChar, 100, u.DBValue(contactItem.email))
                d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey)
                d.AddParameter("@Department", SqlDbType.VarChar, 300, u.DBValue(contactItem.department))
                d.AddParameter("@Assistant", u.DBValue(contactItem.assistantsName))
                d.AddParameter("@AssistantPhone", SqlDbType.VarChar, 50, u.DBValue(contactItem.assistantsPhone))
                ' A birthday whose value reads as 1970-01-01 is sent as one minute past midnight
                ' on that day; any other value is passed as it is.
                If u.OverrideBlank(u.DBValue(contactItem.birthday)) = "1970-01-01" Then
                    d.AddParameter("@Birthday", SqlDbType.DateTime, "1970-01-01 00:01:00.000")
                Else
                    d.AddParameter("@Birthday", SqlDbType.DateTime, u.DBValue(contactItem.birthday))
                End If
                d.AddParameter("@SpouseName", u.DBValue(contactItem.spouse))
                d.AddParameter("@Children", 500, u.DBValue(contactItem.children))
                d.AddParameter("@Anniversary", SqlDbType.DateTime, u.DBValue(contactItem.anniversary))
                d.AddParameter("@Hobbies", 500, u.DBValue(contactItem.hobbies))
                d.AddParameter("@UserCompanyName", u.DBValue(contactItem.company))
                d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.DBValue(timeZoneIndex))
                d.AddParameter("@OwnerUserKey", SqlDbType.Int, 16, u.DBValue(userKey))
                d.AddParameter("@CMFolderKey", SqlDbType.Int, 16, folder.applicationCMFolderKey)
                d.AddParameter("@Comments", SqlDbType.Text, u.DBValue(contactItem.notes))
                d.AddParameter("@OriginalVCard", SqlDbType.Text, u.DBValue(contactItem.originalVCard))
                d.ExecNonQuery("sptUserContactSyncUpdate")

                ' Results are read only when ErrorCount is 0. Example: a return of -1 adds "Unable
                ' to insert event: Problem adding to databases.", while 1234 becomes the contact's
                ' key.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        strError = "Unable to insert event: "
                        If d.ReturnValue = -1 Then
                            strError += "Problem adding to databases."
                        End If
                        addError(strError)
                    Else
                        contactItem.applicationItemKey = d.ReturnValue
                        If Len(contactItem.businessAddressStreet) > 0 Then
                            ' Address modes 1, 2 and 3 select the business, home and other key
                            ' columns of tUser in addAddress.
                            addAddress(contactItem.applicationItemKey, contactItem.businessAddressStreet, contactItem.businessAddressStreet2, contactItem.businessAddressStreet3, contactItem.businessAddressCity, contactItem.businessAddressState, contactItem.businessAddressPostalCode, contactItem.businessAddressCountry, 1, 1, add, "Default Business")
                        End If

                        If Len(contactItem.homeAddressStreet) > 0 Then
                            addAddress(contactItem.applicationItemKey, contactItem.homeAddressStreet, contactItem.homeAddressStreet2, contactItem.homeAddressStreet3, contactItem.homeAddressCity, contactItem.homeAddressState, contactItem.homeAddressPostalCode, contactItem.homeAddressCountry, 1, 2, add, "Default Home")
                        End If

                        If Len(contactItem.otherAddressStreet) > 0 Then
                            addAddress(contactItem.applicationItemKey, contactItem.otherAddressStreet, contactItem.otherAddressStreet2, contactItem.otherAddressStreet3, contactItem.otherAddressCity, contactItem.otherAddressState, contactItem.otherAddressPostalCode, contactItem.otherAddressCountry, 1, 3, add, "Default Other")
                        End If
                    End If
                End If
            Catch ex As Exception
                u.EmailError("Error on Sync", ex.Message & ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Inserts a new address through the add parameter, which is used instead of the field of
        ''' the same name, and links it to the tUser row of entityKey. The helper receives a DataRow
        ''' with the tAddress columns, obtained by left-joining the constant key -1 to tAddress,
        ''' with AddressKey set to 0 for a new row. The key returned by insertAddress is written to
        ''' the column that mode selects.
        ''' </summary>
        Private Sub addAddress(ByVal entityKey As Long, ByVal street As String, ByVal street2 As String, ByVal street3 As String, ByVal city As String, ByVal state As String, ByVal postalCode As String, ByVal country As String, ByVal active As Integer, ByVal mode As Integer, ByVal add As Object, Optional ByVal addressName As String = "Default")
            add.entityKey = entityKey

            d.RemoveParameters()
            Dim r As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT a.* FROM (SELECT AddressKey = -1) b LEFT JOIN tAddress a (NOLOCK) ON a.AddressKey = b.AddressKey")

            r("Address1") = street
            r("Address2") = street2
            r("Address3") = street3
            r("AddressKey") = 0
            r("AddressName") = addressName
            r("City") = city
            r("Country") = country
            r("PostalCode") = postalCode
            r("State") = state
            Dim addressKey As Long = add.insertAddress(r)

            Dim sql As String = "UPDATE tUser SET "

            Select Case mode
                Case MODE_ADDRESS_BIZ
                    sql += "AddressKey"
                Case MODE_ADDRESS_HOME
                    sql += "HomeAddressKey"
                Case MODE_ADDRESS_OTHER
                    sql += "OtherAddressKey"
            End Select

            ' Example: mode 2, insertAddress returning 88 and user 15 give UPDATE tUser SET
            ' HomeAddressKey = 88 WHERE UserKey = 15.
            sql += " = " + addressKey.ToString
            sql += " WHERE UserKey = " + entityKey.ToString

            d.ExecNonQuery(CommandType.Text, sql, True)

        End Sub

        ''' <summary>
        ''' Reads the tUser address key for the slot that mode selects. A positive key is updated in
        ''' place through the helper with a freshly shaped row; a null or zero key falls back to
        ''' addAddress, which creates and links a new address.
        ''' </summary>
        Private Sub updateAddress(ByVal entityKey As Long, ByVal street As String, ByVal street2 As String, ByVal street3 As String, ByVal city As String, ByVal state As String, ByVal postalCode As String, ByVal country As String, ByVal active As Integer, ByVal mode As Integer, ByVal add As Object, Optional ByVal addressName As String = "Default")
            add.entityKey = entityKey
            Dim addressKey As Long

            Dim r As DataRow
            Select Case mode
                Case MODE_ADDRESS_BIZ
                    d.RemoveParameters()
                    r = d.ExecuteDataRow(CommandType.Text, "SELECT AddressKey FROM tUser WHERE UserKey = " + entityKey.ToString)
                    addressKey = u.OverrideNull(r("AddressKey"), CType(0, Long))
                Case MODE_ADDRESS_HOME
                    d.RemoveParameters()
                    r = d.ExecuteDataRow(CommandType.Text, "SELECT HomeAddressKey FROM tUser WHERE UserKey = " + entityKey.ToString)
                    addressKey = u.OverrideNull(r("HomeAddressKey"), CType(0, Long))
                Case MODE_ADDRESS_OTHER
                    d.RemoveParameters()
                    r = d.ExecuteDataRow(CommandType.Text, "SELECT OtherAddressKey FROM tUser WHERE UserKey = " + entityKey.ToString)
                    addressKey = u.OverrideNull(r("OtherAddressKey"), CType(0, Long))
            End Select

            If addressKey > 0 Then
                d.RemoveParameters()
                r = d.ExecuteDataRow(CommandType.Text, "SELECT a.* FROM (SELECT AddressKey = -1) b LEFT JOIN tAddress a (NOLOCK) ON a.AddressKey = b.AddressKey")

                r("Address1") = street
                r("Address2") = street2
                r("Address3") = street3
                r("AddressKey") = addressKey
                r("AddressName") = addressName
                r("City") = city
                r("Country") = country
                r("PostalCode") = postalCode
                r("State") = state
                add.updateAddress(r)
            Else
                addAddress(entityKey, street, street2, street3, city, state, postalCode, country, active, mode, add, addressName)
            End If

        End Sub

        ''' <summary>
        ''' Removes the address linked in the slot that mode selects, through the add field, when
        ''' the tUser key is positive; a null or zero key does nothing.
        ''' </summary>
        Private Sub deleteAddress(ByVal entityKey As Long, ByVal mode As Integer)
            add.entityKey = entityKey
            Dim addressKey As Long

            Dim r As DataRow
            Select Case mode
                Case MODE_ADDRESS_BIZ
                    d.RemoveParameters()
                    r = d.ExecuteDataRow(CommandType.Text, "SELECT AddressKey FROM tUser WHERE UserKey = " + entityKey.ToString)
                    addressKey = u.OverrideNull(r("AddressKey"), CType(0, Long))
                Case MODE_ADDRESS_HOME
                    d.RemoveParameters()
                    r = d.ExecuteDataRow(CommandType.Text, "SELECT HomeAddressKey FROM tUser WHERE UserKey = " + entityKey.ToString)
                    addressKey = u.OverrideNull(r("HomeAddressKey"), CType(0, Long))
                Case MODE_ADDRESS_OTHER
                    d.RemoveParameters()
                    r = d.ExecuteDataRow(CommandType.Text, "SELECT OtherAddressKey FROM tUser WHERE UserKey = " + entityKey.ToString)
                    addressKey = u.OverrideNull(r("OtherAddressKey"), CType(0, Long))
            End Select

            If addressKey > 0 Then
                add.deleteAddress(addressKey)
            End If

        End Sub
#End Region

#Region "Update Item"

        ''' <summary>
        ''' Deletes the device's contact from the application when contact deletes are synced.
        ''' </summary>
        Public Sub dorlemexDeleteContact(ByVal contactItem As Contact)
            Try
                ' Nothing is deleted unless contact deletes are enabled and the contact has a
                ' positive key; failures are passed to EmailError and do not stop the sync.
                If syncDeleteContacts AndAlso contactItem.applicationItemKey > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@UserKey", contactItem.applicationItemKey)
                    d.AddParameter("@ModifiedByKey", userKey)
                    d.AddParameter("@Application", application)
                    d.ExecNonQuery("sptUserDeleteContact")
                End If
            Catch ex As Exception
                u.EmailError("Error on Sync", ex.Message & ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Writes a data-store contact over its application record with the same stored procedure
        ''' and parameters as dorlemexAddContact, but the return value is not stored as the key.
        ''' Each address slot is updated or created when any of street, state or city is non-empty,
        ''' and its linked address is deleted when all three are empty.
        ''' </summary>
        Public Sub dorlemexUpdateContact(ByVal contactItem As Contact, ByVal folder As Folder)
            Dim strError As String

            Try

                d.RemoveParameters()
                d.AddParameter("@ModifiedByKey", SqlDbType.Int, 16, userKey)
                d.AddParameter("@Application", SqlDbType.VarChar, 50, application)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(contactItem.applicationItemKey))
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, 0)
                d.AddParameter("@FirstName", u.DBValue(contactItem.firstName))
                d.AddParameter("@MiddleName", u.DBValue(contactItem.middleName))
                d.AddParameter("@LastName", u.DBValue(contactItem.lastName))
                d.AddParameter("@Salutation", SqlDbType.VarChar, 10, u.DBValue(contactItem.salutation))
                d.AddParameter("@Phone1", SqlDbType.VarChar, 50, u.DBValue(contactItem.businessPhone))
                d.AddParameter("@Phone2", SqlDbType.VarChar, 50, u.DBValue(contactItem.homePhone))
                d.AddParameter("@Cell", SqlDbType.VarChar, 50, u.DBValue(contactItem.mobilePhone))
                d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(contactItem.businessFax))
                d.AddParameter("@Pager", SqlDbType.VarChar, 50, u.DBValue(contactItem.pager))
                d.AddParameter("@Title", u.DBValue(contactItem.title))
                d.AddParameter("@Email", SqlDbType.VarChar, 100, u.DBValue(contactItem.email))
                d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey)
                d.AddParameter("@Department", SqlDbType.VarChar, 300, u.DBValue(contactItem.department))
                d.AddParameter("@Assistant", u.DBValue(contactItem.assistantsName))
                d.AddParameter("@AssistantPhone", SqlDbType.VarChar, 50, u.DBValue(contactItem.assistantsPhone))
                If u.OverrideBlank(u.DBValue(contactItem.birthday)) = "1970-01-01" Then
                    d.AddParameter("@Birthday", SqlDbType.DateTime, "1970-01-01 00:01:00.000")
                Else
                    d.AddParameter("@Birthday", SqlDbType.DateTime, u.DBValue(contactItem.birthday))
                End If
                d.AddParameter("@SpouseName", u.DBValue(contactItem.spouse))
                d.AddParameter("@Children", u.DBValue(contactItem.children))
                d.AddParameter("@Anniversary", SqlDbType.DateTime, u.DBValue(contactItem.anniversary))
                d.AddParameter("@Hobbies", u.DBValue(contactItem.hobbies))
                d.AddParameter("@UserCompanyName", u.DBValue(contactItem.company))
                d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.DBValue(timeZoneIndex))
                d.AddParameter("@OwnerUserKey", SqlDbType.Int, 16, u.DBValue(userKey))
                d.AddParameter("@CMFolderKey", SqlDbType.Int, 16, u.DBValue(folder.applicationCMFolderKey))
                d.AddParameter("@Comments", u.DBValue(contactItem.notes))
                d.AddParameter("@OriginalVCard", SqlDbType.Text, u.DBValue(contactItem.originalVCard))
                d.ExecNonQuery("sptUserContactSyncUpdate")

                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        strError = "Unable to update event: "
                        If d.ReturnValue = -1 Then
                            strError += "Problem adding to databases."
                        End If
                        addError(strError)
                    Else
                        ' Example: a business address with only a city still updates the address,
                        ' while clearing street, state and city removes it.
                        If Len(contactItem.businessAddressStreet) > 0 Or Len(contactItem.businessAddressState) > 0 Or Len(contactItem.businessAddressCity) > 0 Then
                            updateAddress(contactItem.applicationItemKey, contactItem.businessAddressStreet, contactItem.businessAddressStreet2, contactItem.businessAddressStreet3, contactItem.businessAddressCity, contactItem.businessAddressState, contactItem.businessAddressPostalCode, contactItem.businessAddressCountry, 1, 1, add, "Default Business")
                        Else
                            deleteAddress(contactItem.applicationItemKey, 1)
                        End If

                        If Len(contactItem.homeAddressStreet) > 0 Or Len(contactItem.homeAddressState) > 0 Or Len(contactItem.homeAddressCity) > 0 Then
                            updateAddress(contactItem.applicationItemKey, contactItem.homeAddressStreet, contactItem.homeAddressStreet2, contactItem.homeAddressStreet3, contactItem.homeAddressCity, contactItem.homeAddressState, contactItem.homeAddressPostalCode, contactItem.homeAddressCountry, 1, 2, add, "Default Home")
                        Else
                            deleteAddress(contactItem.applicationItemKey, 2)
                        End If

                        If Len(contactItem.otherAddressStreet) > 0 Or Len(contactItem.otherAddressState) > 0 Or Len(contactItem.otherAddressCity) > 0 Then
                            updateAddress(contactItem.applicationItemKey, contactItem.otherAddressStreet, contactItem.otherAddressStreet2, contactItem.otherAddressStreet3, contactItem.otherAddressCity, contactItem.otherAddressState, contactItem.otherAddressPostalCode, contactItem.otherAddressCountry, 1, 3, add, "Default Other")
                        Else
                            deleteAddress(contactItem.applicationItemKey, 3)
                        End If

                    End If
                End If
            Catch ex As Exception
                u.EmailError("Error on Sync", ex.Message & ex.StackTrace)
            End Try

        End Sub
#End Region

#Region "Recurring Events"
        ''' <summary>
        ''' Inserts a data-store event into the application calendar after checking that the folder
        ''' loads and is editable; otherwise NOT_FOUND or FORBIDDEN is recorded and nothing is
        ''' inserted. For Google, an occurrence is tied to its master, first through
        ''' eventParentChild and then, for exchangeInstanceType 3, by looking up the master by UID
        ''' and inserting into the master's folder with its attendees. After a successful insert the
        ''' UID is remembered, and any exDate entries become exception events.
        ''' </summary>
        Private Sub dorlemexAddEvent(ByRef eventItem As icsParserEventProperties, ByVal folder As Folder, ByVal app As String)
            Try
                Dim parentEvent As CalendarSyncEvent
                Dim calendar As New CalendarSync(userKey, companyKey, app, 35)
                Dim cmFolder As CalendarSyncFolder = calendar.getFolder(folder.applicationCMFolderKey)
                If cmFolder.folderLoaded Then
                    If Not cmFolder.canEdit Then
                        addError(StatusCodes.FORBIDDEN)
                        Exit Sub
                    End If
                Else
                    addError(StatusCodes.NOT_FOUND)
                    Exit Sub
                End If

                Dim appFolderKey As Long = cmFolder.CMFolderKey

                If app = MODE_GOOGLE Then
                    ' A UID already seen by this instance reuses the stored master key without
                    ' another lookup.
                    If eventParentChild.ContainsKey(eventItem.UID) = True Then ' SET EXISTING PARENT
                        eventItem.parentApplicationItemKey = eventParentChild(eventItem.UID)
                    ElseIf (eventItem.exchangeInstanceType = 3) Then
                        parentEvent = calendar.getEventByUID(eventItem.UID, appFolderKey, False, "")
                        If parentEvent IsNot Nothing Then
                            eventItem.parentApplicationItemKey = parentEvent.calendarKey
                            eventItem.existingAttendees = parentEvent.attendeesArray
                            appFolderKey = parentEvent.actualFolderKey
                            eventItem.userCMFolderKey = cmFolder.CMFolderKey

                        End If
                    End If
                End If

                u.logToFile("   >>>    calling calsync insert  " & eventItem.subject, 3, "logfile.wjlog")
                If calendar.insertEvent(eventItem, appFolderKey, eventItem.UID, Nothing, True) Then

                    ' Comparing a Long with Nothing compares with 0, so an insert that left the
                    ' key at 0 is reported as a failure.
                    If eventItem.applicationItemKey = Nothing Then
                        addError("Cannot add calendar item to DORLEMEX")
                    Else


                        ' The first event stored for a UID sets the map entry: its master's key
                        ' when it has one, otherwise its own key, so later occurrences with that
                        ' UID attach to the master.
                        If Not eventParentChild.ContainsKey(eventItem.UID) Then
                            If eventItem.parentApplicationItemKey > 0 Then
                                eventParentChild.Add(eventItem.UID, eventItem.parentApplicationItemKey)
                            Else
                                eventParentChild.Add(eventItem.UID, eventItem.applicationItemKey)
                            End If
                        End If

                        ' Exception events are created only after the map entry exists, because
                        ' dorlemexExceptionEvents adds each child through dorlemexAddEvent with
                        ' the same UID.
                        If eventItem.exDate.Length > 0 Then
                            dorlemexExceptionEvents(eventItem, folder, app)
                        End If

                    End If
                Else
                    addError(StatusCodes.INTERNAL_SERVER_ERROR)
                End If
            Catch ex As Exception
                u.EmailError("Error on Sync", ex.Message & ex.StackTrace)
            End Try
        End Sub
        ''' <summary>
        ''' Turns each excluded date of a recurring event into a deleted occurrence in the
        ''' application. exDate is split on the pipe character. For each date with no existing child
        ''' row (same ParentKey and OriginalStart), a copy of the parent is added as a child,
        ''' deleted again with delRecurring True, and recorded in tSyncItem with both deletion flags
        ''' set. Later runs therefore treat that pairing as processed on both sides.
        ''' </summary>
        Public Sub dorlemexExceptionEvents(ByVal parentEvent As icsParserEventProperties, ByVal folder As Folder, ByVal app As String)
            Dim exEvent As icsParserEventProperties
            Dim exDates = parentEvent.exDate.Split(CType("|", Char))
            For idx As Integer = 0 To exDates.Length - 1
                d.RemoveParameters()
                Dim row As DataRow
                row = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tCalendar (NOLOCK) WHERE ParentKey = " & parentEvent.applicationItemKey & " AND OriginalStart = '" & sqlText(exDates(idx).ToString) & "'")
                If Not d.Populated Then

                    exEvent = New icsParserEventProperties
                    exEvent.originalStart = exDates(idx)
                    exEvent.parentApplicationItemKey = parentEvent.applicationItemKey
                    exEvent.eventEnd = parentEvent.eventEnd
                    exEvent.eventStart = parentEvent.eventStart
                    exEvent.subject = parentEvent.subject
                    exEvent.location = parentEvent.location
                    exEvent.description = parentEvent.description
                    exEvent.isPrivate = parentEvent.isPrivate
                    exEvent.showTimeAs = parentEvent.showTimeAs
                    exEvent.allDay = parentEvent.allDay
                    exEvent.UID = parentEvent.UID
                    exEvent.existingAttendees = parentEvent.existingAttendees

                    dorlemexAddEvent(exEvent, folder, app)
                    dorlemexDelEvent(exEvent, True)

                    ' The child's data-store ID is its new application key, a hyphen, and then the
                    ' parent's data-store ID. Example: key 812 and parent ID abc give 812-abc.
                    exEvent.dataStoreItemID = exEvent.applicationItemKey & "-" & parentEvent.dataStoreItemID
                    ' Both deletion flags are written as 1, and LastSync comes from the database's
                    ' GETDATE().
                    execUserData("insert tSyncItem (" _
                                 & "CompanyKey, " _
                                 & "ApplicationItemKey, " _
                                 & "ApplicationFolderKey, " _
                                 & "DataStoreItemID, " _
                                 & "DataStoreFolderID, " _
                                 & "DataStoreDeletion, " _
                                 & "ApplicationDeletion, " _
                                 & "LastSync " _
                                & ") Values ( " _
                                 & companyKey & "," _
                                 & exEvent.applicationItemKey.ToString & "," _
                                 & folder.applicationCMFolderKey.ToString & ",'" _
                                 & sqlText(exEvent.dataStoreItemID) & "','" _
                                 & sqlText(folder.dataStoreFolderID) & "'," _
                                 & "1,1, GETDATE()" _
                                 & ")")
                End If
            Next

        End Sub

#End Region


#Region "Update Folder"

        ''' <summary>
        ''' Updates an application event from its data-store version, only when the key is positive.
        ''' The incoming UID is replaced by the application's UID, and the event is reloaded by that
        ''' UID in the current sync folder. The update runs only when the event loads with editLevel
        ''' 2; otherwise FORBIDDEN is recorded, or nothing happens when it does not load. For
        ''' Google, a recurring event with no modified or deleted occurrences is queued for
        ''' syncExceptionCleanup.
        ''' </summary>
        Private Sub dorlemexUpdateEvent(ByVal eventItem As icsParserEventProperties, ByVal app As String)
            Try
                Dim calendar As New CalendarSync(userKey, companyKey, app, 35)
                Dim CMEvent As CalendarSyncEvent

                If eventItem.applicationItemKey > 0 Then
                    Dim changeEventStatus As Boolean = True
                    CMEvent = calendar.getEvent(eventItem.applicationItemKey)
                    eventItem.UID = CMEvent.UID
                    If application = MODE_GOOGLE Then
                        ' Don't allow Google to change a TIA 4 from Google to 0 and remove it from the calendar
                        If CMEvent.getEventData("ShowTimeAs", CType(2, Long)) = 4 Then eventItem.showTimeAs = 4
                    End If

                    CMEvent = calendar.getEventByUID(eventItem.UID, syncCurrentFolder.applicationCMFolderKey, True, "")
                    If CMEvent.eventLoaded Then
                        If CMEvent.editLevel = 2 Then
                            If application = MODE_GOOGLE Then
                                ' Only the first attendee row receives the status, and passing
                                ' changeEventStatus False keeps the event's own status.
                                CMEvent.attendees.Rows(0)("status") = eventItem.attendeeStatus
                                changeEventStatus = False
                            End If
                            u.logToFile("   >>>    calling calsync update  " & eventItem.subject, 3, "logfile.wjlog")
                            If calendar.updateEvent(eventItem, CMEvent, Nothing, changeEventStatus) Then
                                u.logToFile("   >>>    calsync update done  " & eventItem.subject, 3, "logfile.wjlog")
                            Else
                                addError(StatusCodes.INTERNAL_SERVER_ERROR)
                            End If
                            If eventItem.exDate.Length > 0 Then
                                ' The existing attendees are copied before the exception children
                                ' are added, so each child carries them.
                                eventItem.existingAttendees = CMEvent.attendeesArray ' before add get all the existing attendees for this event
                                dorlemexExceptionEvents(eventItem, syncCurrentFolder, app)
                            End If
                            If application = MODE_GOOGLE Then
                                If eventItem.recurring And (eventItem.modifiedOccurrences = 0 And eventItem.deletedOccurrences = 0) Then
                                    ' Queued keys are handled by syncExceptionCleanup after the
                                    ' folder's commit.
                                    exceptionCleanup.Add(eventItem.applicationItemKey, eventItem.applicationItemKey)
                                End If

                            End If
                        Else
                            addError(StatusCodes.FORBIDDEN)
                        End If
                    End If
                End If
            Catch ex As Exception
                u.EmailError("Error on Sync", ex.Message & ex.StackTrace)
            End Try
        End Sub
#End Region

#Region "Delete Item"

        ''' <summary>
        ''' Deletes only when event deletes are enabled, passing delRecurring False; failures are
        ''' passed to EmailError.
        ''' </summary>
        Private Sub dorlemexDeleteEvent(ByVal eventItem As icsParserEventProperties)
            Try
                If syncDeleteEvents Then
                    dorlemexDelEvent(eventItem, False)
                End If

            Catch ex As Exception
                u.EmailError("Error on Sync", ex.Message & ex.StackTrace)
            End Try

        End Sub

        ''' <summary>
        ''' Deletes one application event by key. A key of 0 or less records NOT_FOUND, an event
        ''' that does not load is ignored, and an editLevel other than 2 records FORBIDDEN.
        ''' delRecurring is passed on to CalendarSync.deleteEvent, and dorlemexExceptionEvents sets
        ''' it to True.
        ''' </summary>
        Private Sub dorlemexDelEvent(ByVal eventItem As icsParserEventProperties, Optional ByVal delRecurring As Boolean = False)
            Dim calendar As New CalendarSync(userKey, companyKey, application, 35)
            Dim CMEvent As CalendarSyncEvent

            If eventItem.applicationItemKey > 0 Then
                CMEvent = calendar.getEvent(eventItem.applicationItemKey)
                If CMEvent.eventLoaded Then
                    If CMEvent.editLevel = 2 Then
                        If Not calendar.deleteEvent(CMEvent, delRecurring, False) Then
                            addError(StatusCodes.INTERNAL_SERVER_ERROR)
                        End If
                    Else
                        addError(StatusCodes.FORBIDDEN)
                    End If
                End If
            Else
                addError(StatusCodes.NOT_FOUND)

            End If
        End Sub


#End Region

#Region "Data Access"
        Private Sub openConfigDB()
        End Sub

        Private Sub closeConfigDB()
        End Sub

        Private Sub execConfigData(ByVal sql As String)
        End Sub

        ''' <summary>
        ''' Reads the user's sync preferences from sptPreferenceSyncGet. The first row supplies
        ''' SyncDeletesContacts and SyncDeleteEvents as text under syncDeleteContacts and
        ''' syncDeleteEvents. With no rows an error is added and the table comes back empty.
        ''' </summary>
        Private Function getConfiguration() As Hashtable
            Dim data As New DataView
            Dim row As DataRow
            Dim config As Integer = 0
            Dim result As New Hashtable

            d.RemoveParameters()
            d.AddParameter("@userKey", userKey)
            data = d.ExecuteDataView("sptPreferenceSyncGet")

            If data.Count > 0 Then
                row = data.Table.Rows(0)
                result.Add("syncDeleteContacts", u.OverrideNull(row("SyncDeletesContacts")))
                result.Add("syncDeleteEvents", u.OverrideNull(row("SyncDeleteEvents")))

            Else
                addError("There was an error retrieving application configuration")
            End If

            Return result
        End Function

        Private Sub openUserDB(ByVal userKey As Long)
        End Sub

        Private Sub closeUserDB()
        End Sub

        Private Function getUserData(ByVal sql As String) As DataView
            Return Nothing
        End Function

        ''' <summary>
        ''' Runs a text SQL statement with no bound parameters; a failure is recorded with the
        ''' statement text, and the sync goes on.
        ''' </summary>
        Private Sub execUserData(ByVal sql As String)
            Try
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, sql, True)
            Catch ex As Exception
                addError("User database error executing '" & sql & "'. Details: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Doubles each single quote for the quoted literals that these SQL strings build. Example:
        ''' it's becomes it''s.
        ''' </summary>
        Private Function sqlText(ByVal value As String) As String
            Return Replace(value, "'", "''")
        End Function

#End Region

#Region "Overload Nulls"

        ''' <summary>
        ''' Returns an empty string for DBNull or Nothing; otherwise the value is converted to
        ''' String.
        ''' </summary>
        Public Function OverrideNull(ByVal oValue As Object) As String
            If IsDBNull(oValue) Then
                Return ""
            ElseIf IsNothing(oValue) Then
                Return ""
            Else
                Return oValue
            End If
        End Function

        ''' <summary>
        ''' Same as above, with the caller's text as the fallback.
        ''' </summary>
        Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As String) As String
            If IsDBNull(oValue) Then
                Return oOverride
            ElseIf IsNothing(oValue) Then
                Return oOverride
            Else
                Return oValue
            End If
        End Function

        ''' <summary>
        ''' Rounds non-null values to RoundTo decimals with Math.Round, which rounds halves to even
        ''' by default. Example: 2.5 with RoundTo 0 gives 2, and 3.14159 gives 3.14 with the
        ''' default.
        ''' </summary>
        Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Double, Optional ByVal RoundTo As Short = 2) As Double
            If IsDBNull(oValue) Then
                Return oOverride
            ElseIf IsNothing(oValue) Then
                Return oOverride
            Else
                Return Math.Round(CDbl(oValue), RoundTo)
            End If
        End Function

        Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Long) As Long
            If IsDBNull(oValue) Then
                Return oOverride
            ElseIf IsNothing(oValue) Then
                Return oOverride
            Else
                Return oValue
            End If
        End Function

        Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Date) As Date
            If IsDBNull(oValue) Then
                Return oOverride
            ElseIf IsNothing(oValue) Then
                Return oOverride
            Else
                Return oValue
            End If
        End Function

        ''' <summary>
        ''' VB picks the overload from the declared type of the fallback, so a Date fallback such as
        ''' Now.AddYears(-100) selects the Date version and not this one.
        ''' </summary>
        Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Object) As Object
            If IsDBNull(oValue) Then
                Return oOverride
            ElseIf IsNothing(oValue) Then
                Return oOverride
            Else
                Return oValue
            End If
        End Function

#End Region

#Region "Result and Error Handling"

        ''' <summary>
        ''' Guards the public sync calls. Without init it records an error and returns False,
        ''' leaving result as it was. Otherwise it gives result a new table and clears the shared
        ''' error list, so a nested public call resets both; this is why syncItems saves its errors
        ''' around syncFolderAppCommit.
        ''' </summary>
        Private Function initRequest() As Boolean
            If Not (initialized) Then
                addError("Core Services were not successfully initialized")
                Return False
            Else
                result = New Hashtable
                clearErrors()
                Return True
            End If
        End Function

        ''' <summary>
        ''' Adds one key to result or overwrites it if present.
        ''' </summary>
        Private Sub addResult(ByVal key As String, ByRef value As Object)
            If Not (result.ContainsKey(key)) Then
                result.Add(key, value)
            Else
                result(key) = value
            End If
        End Sub

        ''' <summary>
        ''' Adds fatalErrors = True when the fatal flag is set, and puts the errors list itself, not
        ''' a copy, under errors; the caller's view of that list is emptied by the next initRequest.
        ''' </summary>
        Private Function setResult() As Hashtable
            If syncHasFatalErrors Then
                result.Add("fatalErrors", True)
            End If
            If errorsExist() Then
                If result.ContainsKey("errors") Then
                    result("errors") = errors
                Else
                    result.Add("errors", errors)
                End If
            End If
            Return result
        End Function

        Private Sub addError(ByVal message As String)
            errors.Add(message)
        End Sub

        Private Sub clearErrors()
            errors.Clear()
        End Sub

        Private Function errorsExist() As Boolean
            If errors.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' True when the last nested reply carries an errors key; its entries are appended to this
        ''' instance's list.
        ''' </summary>
        Private Function returnErrors() As Boolean
            If returnResult.ContainsKey("errors") Then
                appendErrors(returnResult("errors"))
                Return True
            Else
                Return False
            End If
        End Function

        Private Sub appendErrors(ByRef returnErrors As ArrayList)
            For idx As Integer = 0 To returnErrors.Count - 1
                addError(returnErrors(idx))
            Next
        End Sub
#End Region

#Region "Time Zone"

        ''' <summary>
        ''' Uses the user's time zone index when it is set and the default index otherwise, and
        ''' converts non-empty values with ToLocalTime using that index; a value that OverrideNull
        ''' reports as empty is returned through that same call. Example: userTimeZoneIndex 0 and
        ''' timeZoneIndex 5 use 5.
        ''' </summary>
        Private Function assignDate(ByVal value) As String
            Dim useTZIndx As Long

            If userTimeZoneIndex = 0 Then
                useTZIndx = timeZoneIndex
            Else
                useTZIndx = userTimeZoneIndex
            End If

            If u.OverrideNull(value) = "" Then
                Return u.OverrideNull(value)
            Else
                Return u.ToLocalTime(CDate(value), useTZIndx, -1, New Date(1900, 1, 1), False)
            End If

        End Function
#End Region


        ''' <summary>
        ''' Codes passed to addError by the event methods; the values are the HTTP status codes of
        ''' the same names.
        ''' </summary>
        Private Enum StatusCodes
            MULTISTATUS = 207
            BAD_REQUEST = 400
            NOT_FOUND = 404
            FORBIDDEN = 403
            INTERNAL_SERVER_ERROR = 500
            METHOD_NOT_ALLOWED = 405
            NO_CONTENT = 204
            OK = 200
        End Enum


    End Class
End Namespace
