' Sorts attendee ASObjects by their "Entity" value into one organizer, a list of resources and a
' list of other attendees, and counts sign-up statuses along the way. The array constructor does
' both the sorting and the counting. The second constructor takes the three parts ready made and
' leaves every count at zero. The array properties return new arrays built from the internal
' lists, and getFullArray joins them as organizer, then attendees, then resources.
Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Common
Imports GALTEVIO.Common.Data

Namespace WJAPP.Framework.CommonObjects

Public Class AttendeeList
    Private u As New GALTEVIO.Framework.Utilities

    Private _organizer As ASObject
    Private _attendees As ArrayList
    Private _resources As New ArrayList
    Private _willAttend As Integer = 0
    Private _tentative As Integer = 0
    Private _cannotAttend As Integer = 0

    'Note: This should never be called with the organizer out of his/her position
    Public Sub New(ByVal list As Array)
        ' Both lists are created even when list is Nothing, so the array properties then return
        ' empty arrays.
        _attendees = New ArrayList
        _resources = New ArrayList
        If list Is Nothing = False Then
            'Else, if no list is passed, then it's a newly created event (will not have attendees anyway).
            For Each attendee As ASObject In list
                ' Anything other than Organizer or Resource is treated as an attendee. If several
                ' entries are Organizer, the last one is kept. Every entry, organizer and
                ' resources included, is counted for attendance.
                Select Case u.OverrideBlank(attendee.Item("Entity"))
                    Case "Organizer"
                        _organizer = attendee
                    Case "Resource"
                        _resources.Add(attendee)
                    Case Else
                        _attendees.Add(attendee)
                End Select
                'Attendance
                setAttendance(attendee)
            Next
        End If
    End Sub
    Public Sub New(ByVal organizer As ASObject, ByVal attendees As Array, ByVal resources As Array)
        _organizer = organizer
        _attendees = New ArrayList(attendees)
        _resources = New ArrayList(resources)
    End Sub

    Public ReadOnly Property organizer() As ASObject
        Get
            'Handling if there's no organizer for whatever reason.
            If _organizer Is Nothing = False Then
                Return _organizer
            Else
                ' Callers get an empty ASObject instead of Nothing, so reading its items does not
                ' throw.
                Return New ASObject
            End If
        End Get
    End Property

    Public ReadOnly Property attendees() As Array
        Get
            ' ToArray gives a new array, so replacing its slots leaves the stored list unchanged.
            Return _attendees.ToArray()
        End Get
    End Property

    Public ReadOnly Property resources() As Array
        Get
            Return _resources.ToArray()
        End Get
    End Property

    Public Function getFullArray() As Array
        Dim attendeeArray As New ArrayList
        ' With no organizer, this puts Nothing first, unlike the organizer property, which
        ' substitutes an empty object.
        attendeeArray.Add(_organizer)
        attendeeArray.AddRange(_attendees)
        attendeeArray.AddRange(_resources)
        Return attendeeArray.ToArray()
    End Function

    Private Sub setAttendance(ByVal item As ASObject)
        If item Is Nothing = False Then
            ' A status matching none of the three cases leaves every count unchanged.
            Select Case u.OverrideBlank(item.Item("Status"), 1, "")
                Case SignUpStatus.MAYBE_WILL_ATTEND
                    _tentative += 1
                Case SignUpStatus.GOING
                    _willAttend += 1
                Case SignUpStatus.CANNOT_ATTEND
                    _cannotAttend += 1
            End Select
        End If
    End Sub

    ''' <summary>
    ''' setAttendance is called only from the array constructor.
    ''' </summary>
    Public ReadOnly Property willAttend() As Integer
        Get
            Return _willAttend
        End Get
    End Property
    Public ReadOnly Property tentative() As Integer
        Get
            Return _tentative
        End Get
    End Property
    Public ReadOnly Property cannotAttend() As Integer
        Get
            Return _cannotAttend
        End Get
    End Property

End Class
End Namespace
