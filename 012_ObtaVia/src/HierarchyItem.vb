Imports ITHit.WebDAV.Server.Response

Imports System.IO
Imports System.Web
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Text
Imports ITHit.WebDAV.Server

' Represents an item in the shared collection.
'
' The file system implementation stores ActiveLock information in NTFS Alternate Data Streams:
'   <file file>:Locks
' During the LOCK request the server stores activelock information
' in ":Locks" NTFS Alternate Data Stream in the same order
' as it is returned in lock discovery property. The token for the shared lock
' is passed inside Lock-Token header.
'
' Properties are also stored in NTFS ADS
'   <file file>:Properties
Public MustInherit Class HierarchyItem
    Implements IHierarchyItem
    Implements ILock

    ' Gets or sets underlying FileSystemInfo.
    Protected fileSystemInfo As System.IO.FileSystemInfo

    Public Sub New(ByVal fileSystemInfo As FileSystemInfo, ByVal engine As WDEngine)
        Me.fileSystemInfo = fileSystemInfo
        Me.engine = engine
        ' The trailing backslash is trimmed so that length comparisons in Parent and
        ' GetHierarchyPath line up with FullName, which is trimmed the same way.
        Me.repositoryPath = DAVFilePath(engine.DORLEMEX).TrimEnd("\")
    End Sub
    Protected engine As WDEngine

    ' Root path of the repository.
    Private repositoryPath As String

    ' Buffer size for file Upload operations.
    Protected Shared bufSize As Integer = 1024 * 1024 ' 1MB

    ' Deletes current item.
    Public MustOverride Function Delete() As WebDAVResponse Implements IHierarchyItem.Delete

    ''' <summary>
    ''' The engine's DORLEMEX is passed when an engine exists; otherwise Nothing is passed.
    ''' </summary>
    Protected Sub writeMessage(ByVal message As String,
                               Optional ByVal level As ITHit.WebDAV.Logger.LogLevel = ITHit.WebDAV.Logger.LogLevel.Debug)
        If Not engine Is Nothing Then
            ObtaVia.writeMessage(message, engine.DORLEMEX, level)
        Else
            ObtaVia.writeMessage(message, Nothing, level)
        End If
    End Sub

    ' Gets the item name. Must be unique within a folder.
    Public ReadOnly Property Name As String Implements IHierarchyItem.Name
        Get
            Return fileSystemInfo.Name
        End Get
    End Property

    ' Gets date and time the item was created.
    Public ReadOnly Property Created As Date Implements IHierarchyItem.Created
        Get
            Return fileSystemInfo.CreationTimeUtc
        End Get
    End Property

    ' Get value indicating the last date and time the item was modified.
    Public ReadOnly Property Modified As Date Implements IHierarchyItem.Modified
        Get
            Return fileSystemInfo.LastWriteTimeUtc
        End Get
    End Property

    ' Gets parent folder of a current item, null for root folder.
    Public ReadOnly Property Parent As IFolder Implements IHierarchyItem.Parent
        Get
            ' Remove trailing "\" from path.
            Dim str As String = fileSystemInfo.FullName.TrimEnd("\")
            ' Root test: with repositoryPath "C:\dav" (length 6), "C:\dav\a.doc" has its last
            ' backslash at 6, which is above 5, so the parent is "C:\dav". "C:\dav" itself has its
            ' last backslash at 2, so the result is Nothing.
            Dim i As Integer = str.LastIndexOf("\"c)

            ' Check if item is root.
            If (i <= repositoryPath.Length - 1) Then
                Return Nothing
            End If

            ' A new Folder is built on every call; nothing is cached.
            Return New Folder(New System.IO.DirectoryInfo(str.Remove(i)), engine)

        End Get
    End Property

    ' Copies current item to another folder.
    ' <param name="folder">Destination folder.</param>
    ' <param name="destName">The new name of the destination item.</param>
    ' <param name="deep">Specifies whether folder content must be copied during the folder copy.</param>
    Public Overridable Function CopyTo(ByVal folder As IFolder, ByVal destName As String,
                                       ByVal deep As Boolean) As WebDAVResponse Implements IHierarchyItem.CopyTo
        ' The base class refuses copy and move; only subclasses that override these allow them.
        Return New NotAllowedResponse()
    End Function

    ' Moves current item to another location.
    Public Overridable Function MoveTo(ByVal folder As IFolder, ByVal destName As String) As WebDAVResponse Implements IHierarchyItem.MoveTo
        Return New NotAllowedResponse()
    End Function

    ' Retrieves values of the specified set of properties.
    ' <param name="props">Array of properties to get. 
    ' If this parameter equals to null, gets the values of all supported plus dead properties.
    ' If array contains non-existent properties they must be ignored.</param>
    Public Function GetProperties(ByRef props As [Property]()) As WebDAVResponse Implements IHierarchyItem.GetProperties
        writeMessage("HierarchyItem, GetProperties", ITHit.WebDAV.Logger.LogLevel.Debug)
        ' GetProperties() may be called from the folder if the Depth header is set to one.
        ' In this case Me.props array is not empty if we have already executed GetProperties()
        ' For this item.  We do not want to query the database multiple times so we will
        ' use the Me.props array on all but the first request once Me.props is populated.
        If props Is Nothing Then
            writeMessage("HierarchyItem, GetProperties: Props is nothing", ITHit.WebDAV.Logger.LogLevel.Debug)
            writeMessage("HierarchyItem, GetProperties: Path = " + Me.Path, ITHit.WebDAV.Logger.LogLevel.Debug)
            ' Properties have not yet been retrieved from the database.
            ' We must read properties to populate Me.props.
            ' Populate local props with the dead properties only
            If Me.Path = "" Or Me.Path = subFolderPath Then
                ' In VB, (1) is the upper bound, so this holds two slots: 0 for ServerOptions and
                ' 1 for ServerVersion. If either Try fails, its slot stays Nothing. For the root
                ' or subFolderPath item the ADS is never read.
                Dim ary As [Property]() = New [Property](1) {}
                Try
                    Dim fo As New FolderOptions
                    Dim p As New [Property]
                    p.Name = "ServerOptions"
                    p.Namespace = "DAV:"
                    p.Value = fo.optionsString
                    ary(0) = p
                    writeMessage("HierarchyItem, GetProperties: Property added: " + p.Name + "=" + p.Value, ITHit.WebDAV.Logger.LogLevel.Debug)
                Catch ex As Exception

                End Try
                Try
                    Dim p As New [Property]
                    p.Name = "ServerVersion"
                    p.Namespace = "DAV:"
                    ' IIf evaluates both arguments. The value is "Not applicable" whenever
                    ' subFolderPath is set.
                    p.Value = IIf(subFolderPath.Length > 0, "Not applicable", serverVersion)
                    ary(1) = p
                    writeMessage("HierarchyItem, GetProperties: Property added: " + p.Name + "=" + p.Value, ITHit.WebDAV.Logger.LogLevel.Debug)
                Catch ex As Exception

                End Try
                props = ary
                Return New OkResponse()
            End If
        End If

        ' Read dead properties stored in ADS.
        Dim strXml As String = GetAlternateStreamText("Properties")
        ' With no stream, or unreadable XML, the call still returns OK and leaves props as it was
        ' passed in.
        If String.IsNullOrEmpty(strXml) Then
            Return New OkResponse()
        End If

        Dim obj = Deserialize(strXml, GetType(List(Of [Property])))
        If obj Is Nothing Then
            Return New OkResponse()
        End If

        Dim properties As List(Of [Property]) = CType(obj, List(Of [Property]))
        If props Is Nothing Then
            props = properties.ToArray()
        Else
            ' Set value for queried dead properties only.
            For Each property1 As [Property] In properties
                ' Requested properties with no stored match are left as passed in. Exit For stops
                ' at the first match, so a name requested twice is filled only once.
                For i As Integer = 0 To props.Length - 1
                    If property1.Name = props(i).Name And property1.Namespace = props(i).Namespace Then
                        props(i) = property1
                        Exit For
                    End If
                Next i
            Next property1
        End If
        Return New OkResponse()
    End Function

    ' Retrieves list of all supported and dead property names.
    ' <param name="props">Array of all supported and dead properties for this item.</param>
    Public Function GetPropertyNames(ByRef props As [Property]()) As WebDAVResponse Implements IHierarchyItem.GetPropertyNames
        ' Read dead properties stored in ADS. All supported properties
        ' must be populated by GetProperties().
        Dim strXml As String = GetAlternateStreamText("Properties")
        ' This returns the stored properties with their values. With no stream, props is left
        ' unchanged.
        If String.IsNullOrEmpty(strXml) Then
            Return New OkResponse()
        End If

        Dim obj = Deserialize(strXml, GetType(List(Of [Property])))
        If obj Is Nothing Then
            Return New OkResponse()
        End If

        Dim properties As List(Of [Property]) = CType(obj, List(Of [Property]))
        props = properties.ToArray()
        Return New OkResponse()
    End Function

    ' Sets or removes the values of a specified set of properties.
    ' <param name="setProps">Array of properties to set or update. Since the WebDAVSharp supports dead properties
    ' only, it does not check if the Property.Name overrides supported property.</param>
    ' <param name="delProps">Array of properties to delete.</param>
    Public Overridable Function UpdateProperties(ByVal setProps As [Property](), ByVal delProps As [Property]()) As WebDAVResponse Implements IHierarchyItem.UpdateProperties
        ' The check passes when the item has no active locks, or when the client sends any one of
        ' its tokens, shared or exclusive.
        If Not ClientHasToken Then
            Return New LockedResponse()
        End If

        ' Read dead properties stored in ADS.
        Dim properties As List(Of [Property])
        Dim strXml As String = GetAlternateStreamText("Properties")
        If Not String.IsNullOrEmpty(strXml) Then
            Dim obj = Deserialize(strXml, GetType(List(Of [Property])))

            ' XML that cannot be read is treated as an empty list. The rewrite below then replaces
            ' it, so the unreadable content is discarded.
            properties = If(obj IsNot Nothing, CType(obj, List(Of [Property])), New List(Of [Property])())
        Else
            properties = New List(Of [Property])()
        End If

        ' Its allowed to include both properties to be set and properties to be removed in a single 
        ' WebDAV request. It is up to developer to decide whether such request must be processed or not.
        ' In this implementation if at least one property can not be set or removed, error is returned for all properties.
        ' In this case Properties collection will not be updated.
        ' If no errors occurred it is required to the write modified collection into the datastore (Properties file).
        Dim response = New MultipropResponse()

        ' Set properties value.
        If setProps IsNot Nothing Then
            For Each property1 As [Property] In setProps
                ' Check if property with such name already exists.                
                Dim exists = False
                ' A matching name and namespace is replaced in place and keeps its position; a new
                ' property is appended at the end.
                For j = 0 To properties.Count - 1
                    If properties(j).Name = property1.Name And properties(j).Namespace = property1.Namespace Then
                        properties(j) = property1
                        exists = True
                        Exit For
                    End If
                Next j

                If Not exists Then
                    properties.Add(property1)
                End If

                ' Remember change status for this property.
                response.AddResponses(New PropResponse() {New PropResponse(property1, New Response.OkResponse())})
            Next property1
        End If

        ' Remove properties.
        If delProps IsNot Nothing Then
            For Each property1 As [Property] In delProps
                ' Check if property exists.                
                Dim exists = False
                ' Only the first match is removed. The set loop replaces rather than adds on a
                ' match, so it never creates duplicates.
                Dim j = 0
                While j < properties.Count
                    If properties(j).Name = property1.Name And properties(j).Namespace = property1.Namespace Then
                        properties.RemoveAt(j)
                        response.AddResponses(New PropResponse() {New PropResponse(property1, New Response.OkResponse())})
                        exists = True
                        Exit While
                    End If
                    j += 1
                End While

                ' Property does not exist, but we are performing DELETE property so result is OK.
                If Not exists Then
                    ' A property that was not stored is reported OK as well.
                    response.AddResponses(New PropResponse() {New PropResponse(property1, New Response.OkResponse())})
                End If
            Next property1
        End If

        ' Write modified properties collection into the datastore.        
        If (setProps IsNot Nothing AndAlso setProps.Length > 0) OrElse (delProps IsNot Nothing AndAlso delProps.Length > 0) Then
            RewriteStream("Properties", Serialize(properties))
        End If

        Return response
    End Function

    ' Gets the path which uniquely identifies the item in the collection.
    Public Overridable ReadOnly Property Path As String Implements IHierarchyItem.Path
        Get
            Return GetHierarchyPath()
        End Get
    End Property

    ' Returns array of active locks.
    Public ReadOnly Property ActiveLocks As LockInfo() Implements ILock.ActiveLocks
        Get
            ' This reads the stream on every access; there is no cached lock list.
            Dim strXml As String = GetAlternateStreamText("Locks")
            If String.IsNullOrEmpty(strXml) Then
                Return New LockInfo() {}
            End If

            Dim objList = Deserialize(strXml, GetType(List(Of Pair)))
            If objList Is Nothing Then
                Return New LockInfo() {}
            End If

            Dim list As List(Of Pair) = CType(objList, List(Of Pair))

            ' Expired locks are dropped from the result only. The stream keeps them until a Lock
            ' or Unlock rewrites it.
            RemoveExpired(list)

            Dim r = New LockInfo(list.Count - 1) {}
            For i = 0 To r.Length - 1
                Dim rez = list(i).LockInfo
                If list(i).[DateTime] = DateTime.MaxValue Then
                    rez.Timeout = -1
                Else
                    ' The value is whole seconds left, at 10,000,000 ticks per second. For
                    ' example, 896,000,000 ticks gives 89.6, which CLng rounds to 90.
                    ' DateTime.MaxValue, stored for infinite locks, is reported as -1.
                    rez.Timeout = CLng((list(i).[DateTime].Ticks - DateTime.Now.Ticks) / 10000000)
                End If
                r(i) = rez
            Next i
            Return r
        End Get
    End Property

    ' Locks current item.
    Public Function Lock(ByRef lockInfo As LockInfo) As WebDAVResponse Implements ILock.Lock
        ' A shared request passes skipShared = True, so only an exclusive lock blocks it. An
        ' exclusive request is blocked by any active lock.
        If ItemHasLock(lockInfo.Shared) Then
            Return New LockedResponse()
        End If

        ' This is checked after the conflict test, so a locked folder answers Locked before
        ' NotImplemented.
        If lockInfo.Deep AndAlso TypeOf Me Is IFolder Then
            Return New NotImplementedResponse()
        End If

        ' Generate lock token.
        lockInfo.Token = Guid.NewGuid().ToString()

        Dim list As List(Of Pair)
        Dim strXml As String = GetAlternateStreamText("Locks")
        If Not String.IsNullOrEmpty(strXml) Then
            Dim obj = Deserialize(strXml, GetType(List(Of Pair)))
            list = If(obj IsNot Nothing, CType(obj, List(Of Pair)), New List(Of Pair)())
        Else
            list = New List(Of Pair)()
        End If

        ' Expired entries are pruned before the new lock is appended, so the stream does not keep
        ' stale locks.
        RemoveExpired(list)

        ' A negative Timeout means infinite and is stored as MaxValue. Otherwise the expiry is
        ' local time, for example Timeout 3600 gives now plus one hour.
        list.Add(New Pair(lockInfo, If(lockInfo.Timeout >= 0, DateTime.Now.AddSeconds(lockInfo.Timeout), DateTime.MaxValue)))

        RewriteStream("Locks", Serialize(list))

        Return New OkResponse()
    End Function

    ' Refreshes existing lock.
    Public Function RefreshLock(ByRef lockInfo As LockInfo) As WebDAVResponse Implements ILock.RefreshLock
        Dim list As List(Of Pair)
        Dim strXml As String = GetAlternateStreamText("Locks")
        If Not String.IsNullOrEmpty(strXml) Then
            Dim obj = Deserialize(strXml, GetType(List(Of Pair)))
            list = If(obj IsNot Nothing, CType(obj, List(Of Pair)), New List(Of Pair)())
        Else
            list = New List(Of Pair)()
        End If

        Dim activeLock = New LockInfo()
        ' Find current lock.
        Dim i = 0
        While i < list.Count
            If lockInfo.Token = list(i).LockInfo.Token Then
                activeLock = list(i).LockInfo
                Exit While
            End If
            i += 1
        End While

        ' i equals Count only when no stored lock has the request's token, which answers 412.
        If i = list.Count Then
            ' LockInfo not found.
            Return New PreconditionFailedResponse()
        End If

        ' Lock info must be updated with the token value from the header.
        lockInfo.Owner = activeLock.Owner
        ' Shared and Deep, like Owner above, come from the stored lock, so a refresh cannot change
        ' the lock's scope. Only Timeout takes effect from the request.
        lockInfo.Shared = activeLock.Shared
        lockInfo.Deep = activeLock.Deep

        ' Lock found.
        ' Remove it from list and insert it as the last element. 
        list.RemoveAt(i)

        ' Update lock expiration time.                        
        list.Add(New Pair(lockInfo, If(lockInfo.Timeout >= 0, DateTime.Now.AddSeconds(lockInfo.Timeout), DateTime.MaxValue)))

        ' Write back.
        RewriteStream("Locks", Serialize(list))

        Return New OkResponse()
    End Function

    ' Unlocks the item.
    ' <param name="lockToken">Lock token.</param>
    Public Function Unlock(ByVal lockToken As String) As WebDAVResponse Implements ILock.Unlock
        Dim list As List(Of Pair)
        Dim strXml As String = GetAlternateStreamText("Locks")
        If Not String.IsNullOrEmpty(strXml) Then
            Dim obj = Deserialize(strXml, GetType(List(Of Pair)))
            list = If(obj IsNot Nothing, CType(obj, List(Of Pair)), New List(Of Pair)())
        Else
            list = New List(Of Pair)()
        End If

        ' Find current lock.
        Dim i = 0
        While i < list.Count
            If list(i).LockInfo.Token = lockToken Then
                Exit While
            End If
            i += 1
        End While

        ' An unknown token answers 412, and the stream is left untouched.
        If i = list.Count Then
            Return New PreconditionFailedResponse()
        End If

        ' Remove it from list.
        list.RemoveAt(i)
        ' If the remaining locks have all expired, an empty list is written instead of the stream
        ' being deleted. ActiveLocks reports none in both cases.
        If list.Count > 0 Then
            ' Remove expired tokens from the list and write back.
            RemoveExpired(list)
            RewriteStream("Locks", Serialize(list))
        Else
            ' Remove empty stream.
            Dim asdi = New NtfsStreamsEngine.AlternateDataStreamInfo(fileSystemInfo.FullName, "Locks")
            asdi.Delete()
        End If

        Return New NoContentResponse()
    End Function

    ' Remove expired locks.
    Private Sub RemoveExpired(ByRef list As List(Of Pair))
        If list.Count = 0 Then
            Exit Sub
        End If
        ' Remove expired items.
        For i = list.Count - 1 To 0 Step -1
            ' The loop runs backwards so RemoveAt does not shift entries still to be checked. An
            ' entry expires at exactly its stored time, and MaxValue never expires.
            If list.Item(i).DateTime <= DateTime.Now Then
                list.RemoveAt(i)
            End If
        Next i
    End Sub

    Friend Function GetFullPath() As String

        ' Trimming makes folder and file paths end the same way as repositoryPath.
        Return fileSystemInfo.FullName.TrimEnd("\")
    End Function

    Friend Function GetHierarchyPath() As String
        ' For example, with repositoryPath "C:\dav", "C:\dav\Proj\a.doc" becomes "Proj/a.doc". The
        ' root itself becomes "", or subFolderPath if that is set, which is the case GetProperties
        ' tests for.
        Dim i As Integer = repositoryPath.Length
        If GetFullPath().Length > i Then
            ' The separator after the root is skipped only when there is text past the root.
            i += 1
        End If
        writeMessage("GetHierarchyPath Me.GetFullPath: " + GetFullPath(), ITHit.WebDAV.Logger.LogLevel.Debug)
        Dim str As String = GetFullPath().Remove(0, i).Replace("\"c, "/"c)
        Dim u As New Utilities
        If subFolderPath.Length > 0 Then
            If str.Length > 0 Then
                str = u.EndsWith(subFolderPath, "/") + str
            Else
                str = subFolderPath
            End If
        End If
        Return str
    End Function

    ' Serializes object into xml string in UTF-8 encoding.
    ' <param name="list">Object to serialize.</param>
    ' <returns>Xml string.</returns>
    Friend Shared Function Serialize(ByVal list As Object) As String

        If list Is Nothing Then
            Throw New ArgumentNullException("list")
        End If

        Dim s = New XmlSerializer(list.GetType())
        Dim sb = New StringBuilder()
        ' The invariant culture keeps numbers and dates written the same way whatever the server
        ' culture is.
        Using w = New StringWriter(sb, System.Globalization.CultureInfo.InvariantCulture)
            s.Serialize(w, list)
            Return sb.ToString()
        End Using
    End Function

    Public Class Pair
        Public LockInfo As LockInfo
        Public [DateTime] As DateTime

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor and public fields to rebuild Pair
        ''' from the Locks stream.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByVal li As LockInfo, ByVal dt As DateTime)
            LockInfo = li
            [DateTime] = dt
        End Sub
    End Class

    ' Deserializes object from xml string
    ' <param name="xmlString">String to deserialize from.</param>
    ' <param name="targetType">Type of the object to be deserialized.</param>
    ' <returns>Deserialized object.</returns>
    Friend Shared Function Deserialize(ByVal xmlString As String, ByVal targetType As Type) As Object

        ' Any failure returns Nothing, and every caller treats that as no stored data. The bad XML
        ' is logged only at Debug level.
        If String.IsNullOrEmpty(xmlString) Then
            Return Nothing
        End If

        Try
            Using r = New StringReader(xmlString)
                Dim s = New XmlSerializer(targetType)
                Return s.Deserialize(r)
            End Using
        Catch ex As Exception
            ObtaVia.writeMessage(ex.ToString(), Nothing, ITHit.WebDAV.Logger.LogLevel.Error)
            ObtaVia.writeMessage("Invalid XML from NTFS stream:", Nothing, ITHit.WebDAV.Logger.LogLevel.Debug)
            ObtaVia.writeMessage(xmlString, Nothing, ITHit.WebDAV.Logger.LogLevel.Debug)
            ObtaVia.writeMessage("End of XML", Nothing, ITHit.WebDAV.Logger.LogLevel.Debug)
            Return Nothing
        End Try
    End Function

    ' Gets the alternate streams text content.
    ' <param name="streamName">Stream name.</param>
    ' <returns>Alternate data stream contents, null if stream does not exist.</returns>
    Protected Function GetAlternateStreamText(ByVal streamName As String) As String
        Dim content As String = Nothing
        Try
            ' Only Win32Exception is swallowed, giving Nothing; any other exception from opening
            ' or reading reaches the caller.
            Dim asdi = New NtfsStreamsEngine.AlternateDataStreamInfo(fileSystemInfo.FullName, streamName)
            Using sr = asdi.OpenText()
                content = sr.ReadToEnd()
            End Using
        Catch ex As Win32Exception

        End Try
        Return content
    End Function

    ' Rewrites alternate stream content.
    ' <param name="filePath">Path to file.</param>
    ' <param name="streamName">Stream name.</param>
    ' <param name="newContent">New contents of ADS.</param>
    Protected Shared Sub RewriteStream(ByVal filePath As String, ByVal streamName As String, ByVal newContent As String)
        Dim asdi = New NtfsStreamsEngine.AlternateDataStreamInfo(filePath, streamName)
        ' Deleting first means the stream holds only the new bytes. Passing Nothing leaves the
        ' stream deleted.
        asdi.Delete()
        If newContent IsNot Nothing Then
            ' Only text streams are used. No need to use asdi.Create() 
            Using fs = asdi.OpenWrite()
                ' GetBytes emits no byte order mark.
                Dim bytes As [Byte]() = Encoding.UTF8.GetBytes(newContent)
                fs.Write(bytes, 0, bytes.Length)
            End Using
        End If
    End Sub

    ' Rewrites alternate stream content.
    ' <param name="streamName">Stream name.</param>
    ' <param name="newContent">New contents of ADS.</param>
    Protected Sub RewriteStream(ByVal streamName As String, ByVal newContent As String)
        RewriteStream(fileSystemInfo.FullName, streamName, newContent)
    End Sub

    ' Verify that the request URL contains a lock token.  This does not indicate that the lock token is
    ' valid.
    ' <returns>False if URL does not contain a lock token indicating that there is no lock on the item.
    ' True if a lock token is present in the URL.</returns>
    Friend ReadOnly Property ClientHasToken As Boolean
        Get
            ' Check if item is locked.
            Dim lcks = Me.ActiveLocks
            ' No locks means any client may write. Otherwise a single matching token is enough.
            If lcks.Length = 0 Then
                Return True
            End If

            ' Get client lock token header value.
            Dim tks = engine.Request.ClientLockTokens

            ' Check if client has a token.
            For i = 0 To tks.Count - 1
                For j = 0 To lcks.Length - 1
                    If tks(i) = lcks(j).Token Then
                        Return True
                    End If
                Next j
            Next i
            Return False
        End Get
    End Property

    ' Check if the item has at least one lock.
    ' <param name="skipShared">True if shared lock must not be considered as a lock.</param>
    ' <returns>True if current item or its ancestor has a lock, false otherwise.</returns>
    Protected Function ItemHasLock(ByVal skipShared As Boolean) As Boolean

        ' Check if item is locked.
        Dim lcks = Me.ActiveLocks
        ' With skipShared False, any lock counts. With True, only an exclusive lock counts. Only
        ' this item's own ActiveLocks are read.
        If lcks.Length = 0 Then
            Return False
        End If

        ' No need to verify client tokens since skipShared equals to true when the method is called from GetProps(); 
        ' skipShared equals to false when the method is called for the top folder in DELETE(). In this scenarion
        ' client will fail to delete locked folder without passing a token. In this case is this function returns 
        ' false reporting no locks and successfully deletes the folder, if true Locked result code is returned.
        Dim allShared = True
        For Each lck As LockInfo In lcks
            If Not lck.Shared Then
                allShared = False
                Exit For
            End If
        Next lck

        ' Check if client has a token.
        Return (Not skipShared) OrElse Not allShared
    End Function

End Class
