' Holds per-folder synchronization settings as plain properties, each reading and writing its own
' private field with no validation or side effects. CheckItems pairs a data-store item ID with a
' last-modified value, both kept as strings.
Namespace Sync
Public Class CheckItems
    Public dataStoreItemID As String
    Public lastModified As String
End Class
Public Class Folder
    Private _applicationCMFolderKey As Long
    ''' <summary>
    ''' Starts as an empty string, so dataStoreFolderID reads as "" rather than Nothing before any
    ''' assignment, unlike _folderName and _folderID, which stay Nothing until set.
    ''' </summary>
    Private _dataStoreFolderID As String = ""
    Private _folderType As Long
    ''' <summary>
    ''' Until assigned, this holds DateTime.MinValue, because DateTime is a value type.
    ''' </summary>
    Private _lastSync As DateTime
    Private _syncDirection As Long
    Private _folderName As String
    Private _folderID As String
    ''' <summary>
    ''' A new Folder starts with -24 here, and the setter accepts any integer in its place.
    ''' </summary>
    Private _startMonth As Integer = -24
    Private _clientVersion As Integer = 0
    Private _firstSync As Boolean = False
    ''' <summary>
    ''' Defaults to -3 alongside "Months" below; the setters take any integer and any string, so
    ''' nothing limits the unit to a fixed set of words.
    ''' </summary>
    Private _deleteTimeframe As Integer = -3
    Private _deleteMonthsOrDays As String = "Months"


    Public Property applicationCMFolderKey As Long
        Get
            Return _applicationCMFolderKey
        End Get

        Set(value As Long)
            _applicationCMFolderKey = value
        End Set
    End Property

    Public Property dataStoreFolderID As String
        Get
            Return _dataStoreFolderID
        End Get
        Set(value As String)
            _dataStoreFolderID = value
        End Set
    End Property

    Public Property folderType As Long
        Get
            Return _folderType
        End Get
        Set(value As Long)
            _folderType = value
        End Set
    End Property

    ''' <summary>
    ''' Date and DateTime are the same type in Visual Basic, so the property and its field match
    ''' exactly.
    ''' </summary>
    Public Property lastSync As Date
        Get
            Return _lastSync
        End Get
        Set(value As Date)
            _lastSync = value
        End Set
    End Property
    ''' <summary>
    ''' The field is a Long but the property is a Short, so the getter narrows it; because this
    ''' setter is the field's only writer and takes a Short, that narrowing cannot overflow.
    ''' </summary>
    Public Property syncDirection As Short
        Get
            Return _syncDirection
        End Get
        Set(value As Short)
            _syncDirection = value
        End Set
    End Property

    Public Property folderName As String
        Get
            Return _folderName
        End Get

        Set(value As String)
            _folderName = value
        End Set
    End Property

    Public Property folderID As String
        Get
            Return _folderID
        End Get

        Set(value As String)
            _folderID = value
        End Set
    End Property
    Public Property startMonth As Integer
        Get
            Return _startMonth
        End Get

        Set(value As Integer)
            _startMonth = value
        End Set
    End Property

    Public Property clientVersion As Integer
        Get
            Return _clientVersion
        End Get

        Set(value As Integer)
            _clientVersion = value
        End Set
    End Property

    Public Property firstSync As Boolean
        Get
            Return _firstSync
        End Get
        Set(value As Boolean)
            _firstSync = value
        End Set
    End Property

    Public Property deleteTimeframe As Integer
        Get
            Return _deleteTimeframe
        End Get

        Set(value As Integer)
            _deleteTimeframe = value
        End Set
    End Property

    Public Property deleteMonthsOrDays As String
        Get
            Return _deleteMonthsOrDays
        End Get

        Set(value As String)
            _deleteMonthsOrDays = value
        End Set
    End Property
End Class
End Namespace
