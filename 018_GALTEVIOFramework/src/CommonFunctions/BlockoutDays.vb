' Holds blockout data in a public table with a status flag, and reports the cache usable only when
' the table exists, has rows, and its status is current or out of date.
Imports log4net

Namespace CommonFunctions
Public Class BlockoutDays
    ''' <summary>
    ''' Callers set this table and cacheStatus themselves; cacheExists reads both together.
    ''' </summary>
    Public blockoutCache As DataTable
    Public cacheStatus As BlockoutCacheStatus

    Public Enum BlockoutCacheStatus
        Current = 1
        OutOfDate = -1
        NotExists = -2
        ErrorOccurred = -3
    End Enum


    Public ReadOnly Property cacheExists As Boolean
        Get
            If blockoutCache Is Nothing Then Return False
            If blockoutCache.Rows.Count = 0 Then Return False
            ' Relies on enum values: Current (1) and OutOfDate (-1) pass, NotExists and
            ' ErrorOccurred fail.
            Return cacheStatus >= -1
        End Get

    End Property

End Class
End Namespace
