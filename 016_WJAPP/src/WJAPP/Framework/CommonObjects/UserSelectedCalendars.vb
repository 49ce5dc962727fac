Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Common
Imports GALTEVIO.Common.Data

Namespace WJAPP.Framework.CommonObjects

''' <summary>
''' Splits a user's calendar list by its "Type" value into five kinds. Lookup tables and per-owner
''' groups are built from the selected ones (Display = 1).
''' </summary>
Public Class UserSelectedCalendars
    Public Const MY_CALENDARS As String = "my"
    Public Const OTHER_CALENDARS As String = "other"
    Public Const PUBLIC_CALENDARS As String = "public"
    Public Const RESOURCE_CALENDARS As String = "resource"
    Public Const PUBLISH_CALENDARS As String = "publish"

    ''' <summary>
    ''' Added to publish calendar keys so they get their own range in the shared key tables:
    ''' EntityKey 42 becomes 9000000042. The value is too big for Integer, hence Long.
    ''' </summary>
    Public Const CUSTOM_FOLDER_KEY As Long = 9000000000

    'Copy of the full list passed to the constructor. This should contain both "calendar" and "cAlendar" factory types.
    Public rawList As Array

    'The constructor puts the list into these arrays. They're broken up into
    'the types of calendars. Also, the keys are used so "calendar" is used for everything
    'except for disabled resources, which have a cAlendar factory.
    Private _myCalendars As New ArrayList
    Private _otherCalendars As New ArrayList
    Private _publicCalendars As New ArrayList
    Private _resourceCalendars As New ArrayList
    Private _publishCalendars As New ArrayList

    'Everytime nextDefaultColor is called, the color is added here so
    'it is not used again until all other pre-defined colors have been
    'exhausted.
    Private _addedColors As New ArrayList

    Public ReadOnly Property myCalendars() As Array
        Get
            Return _myCalendars.ToArray()
        End Get
    End Property

    Public ReadOnly Property otherCalendars() As Array
        Get
            Return _otherCalendars.ToArray()
        End Get
    End Property

    Public ReadOnly Property publicCalendars() As Array
        Get
            Return _publicCalendars.ToArray()
        End Get
    End Property

    Public ReadOnly Property resourceCalendars() As Array
        Get
            Return _resourceCalendars.ToArray()
        End Get
    End Property

    Public ReadOnly Property publishCalendars() As Array
        Get
            Return _publishCalendars.ToArray()
        End Get
    End Property

    Public ReadOnly Property addedColors() As Array
        Get
            Return _addedColors.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Returns a hashtable of all of the currently selected (display = 1) calendars 
    ''' in the order my, other, public, resource, publish.  Also, if the resource is selected, the key is negative
    ''' </summary>
    Public ReadOnly Property currentSelectedCalendars() As ASObject
        Get
            Dim ht As New ASObject
            Dim u As New GALTEVIO.Framework.Utilities
            For Each calendar As ASObject In _myCalendars
                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then
                    ' A key selected in more than one list gives a single entry.
                    ht(u.OverrideBlank(calendar("EntityKey"), 0, "")) = True
                End If
            Next

            For Each calendar As ASObject In _otherCalendars
                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then
                    ht(u.OverrideBlank(calendar("EntityKey"), 0, "")) = True
                End If
            Next

            For Each calendar As ASObject In _publicCalendars
                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then
                    ht(u.OverrideBlank(calendar("EntityKey"), 0, "")) = True
                End If
            Next

            For Each calendar As ASObject In _resourceCalendars
                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then
                    ' Resource keys are negated to keep them apart from other calendar keys, so
                    ' resource 15 is stored as -15.
                    ht(u.OverrideBlank(calendar("EntityKey"), 0, "") * -1) = True
                End If
            Next

            For Each calendar As ASObject In _publishCalendars
                ' This runs for every publish calendar, selected or not, so reading this property
                ' writes CustomFolderKey onto the stored objects.
                calendar("CustomFolderKey") = u.OverrideBlank(calendar("EntityKey"), 0, "") + CUSTOM_FOLDER_KEY

                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then
                    ht(calendar("CustomFolderKey")) = True
                End If
            Next

            Return ht
        End Get
    End Property

    ''' <summary>
    ''' Look through the user's currently selected calendars, and returns
    ''' an array that has a node for each user, with an array of all calendars
    ''' currently selected for that user, and some other sundry items
    ''' </summary>
    Public ReadOnly Property currentCalendarUserGroups() As ArrayList
        Get

            Dim usersHashtable As New ASObject
            Dim currentUserKey As Long
            Dim currentCalendarKey As Long
            Dim currentScreenUserKey As Long
            Dim u As New GALTEVIO.Framework.Utilities

            '1st -- Get the logged in user's calendars
            For Each calendar As ASObject In _myCalendars
                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then

                    currentUserKey = u.OverrideBlank(calendar("OwnerUserKey"), 0, "")
                    ' Rights checks for shared and public calendars use this key. They therefore
                    ' run as the owner of the last selected "my" calendar, or as 0 when none is
                    ' selected.
                    currentScreenUserKey = currentUserKey   'Same as currentUserKey for the logged in user

                    'no node for this user, create one
                    If usersHashtable(currentUserKey) Is Nothing Then
                        usersHashtable(currentUserKey) = New ASObject
                        usersHashtable(currentUserKey)("userKey") = currentUserKey
                        usersHashtable(currentUserKey)("name") = "My Calendars" 'hack, but working
                        ' The user's own node gets 0. Later nodes are numbered from 1 in the order
                        ' they are first met: shared, public, resources, publish.
                        usersHashtable(currentUserKey)("sortOrder") = 0
                        usersHashtable(currentUserKey)("canEdit") = True    'same for all
                        usersHashtable(currentUserKey)("cals") = New ArrayList
                    End If
                    'add the calendar key to the user's list
                    usersHashtable(currentUserKey)("cals").Add(u.OverrideBlank(calendar("EntityKey"), 0, ""))
                End If
            Next

            '2nd -- Add shared calendars
            Dim currentSortOrder As Integer = 1
            For Each calendar As ASObject In _otherCalendars
                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then

                    currentUserKey = u.OverrideBlank(calendar("OwnerUserKey"), 0, "")
                    'no node for this user, create one
                    If usersHashtable(currentUserKey) Is Nothing Then
                        ' This only runs for an owner with no node yet. An owner already grouped
                        ' from the "my" list keeps the name "My Calendars" and sortOrder 0.
                        usersHashtable(currentUserKey) = New ASObject
                        usersHashtable(currentUserKey)("userKey") = currentUserKey
                        usersHashtable(currentUserKey)("name") = u.OverrideBlank(calendar("OwnerName"))
                        usersHashtable(currentUserKey)("sortOrder") = currentSortOrder
                        currentSortOrder += 1
                        usersHashtable(currentUserKey)("cals") = New ArrayList
                    End If

                    'set canEdit if applicable
                    currentCalendarKey = u.OverrideBlank(calendar("EntityKey"), 0, "")
                    ' canEdit is only ever set to True here. A node with no editable calendar has
                    ' no canEdit entry at all.
                    If CalendarRights.CAN_EDIT = GALTEVIO.Framework.MobileCalendarManager.getCalendarRights(currentScreenUserKey, currentCalendarKey) Then
                        usersHashtable(currentUserKey)("canEdit") = True
                    End If

                    'add the calendar key to the user's list
                    usersHashtable(currentUserKey)("cals").Add(currentCalendarKey)
                End If
            Next

            '3rd -- Add public calendars
            For Each calendar As ASObject In _publicCalendars
                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then
                    ' All public calendars share one node keyed 0.
                    If usersHashtable(0) Is Nothing Then
                        usersHashtable(0) = New ASObject
                        usersHashtable(0)("userKey") = 0
                        usersHashtable(0)("name") = "Public Calendars"
                        usersHashtable(0)("sortOrder") = currentSortOrder
                        currentSortOrder += 1
                        usersHashtable(0)("cals") = New ArrayList
                    End If

                    'set canEdit if applicable
                    currentCalendarKey = u.OverrideBlank(calendar("EntityKey"), 0, "")
                    If CalendarRights.CAN_EDIT = GALTEVIO.Framework.MobileCalendarManager.getCalendarRights(currentScreenUserKey, currentCalendarKey) Then
                        usersHashtable(0)("canEdit") = True
                    End If

                    'add the calendar key to the user's list
                    usersHashtable(0)("cals").Add(currentCalendarKey)

                End If
            Next

            '4th -- Add disabled resources
            For Each calendar As ASObject In _resourceCalendars
                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then
                    ' Each resource gets its own node keyed by its negated key. That same key is
                    ' the only entry in cals, matching currentSelectedCalendars: resource 15 gives
                    ' node -15 with cals {-15}.
                    currentUserKey = u.OverrideBlank(calendar("EntityKey"), 0, "") * -1
                    If usersHashtable(currentUserKey) Is Nothing Then
                        usersHashtable(currentUserKey) = New ASObject
                        usersHashtable(currentUserKey)("userKey") = currentUserKey
                        usersHashtable(currentUserKey)("name") = u.OverrideBlank(calendar("CalendarName"))
                        usersHashtable(currentUserKey)("sortOrder") = currentSortOrder
                        usersHashtable(currentUserKey)("canEdit") = True
                        currentSortOrder += 1
                        usersHashtable(currentUserKey)("cals") = New ArrayList
                    End If
                    usersHashtable(currentUserKey)("cals").Add(currentUserKey)
                End If
            Next

            For Each calendar As ASObject In _publishCalendars
                If u.OverrideBlank(calendar("Display"), 0, "") = 1 Then
                    ' This is the same offset key as CustomFolderKey in currentSelectedCalendars.
                    ' It is used both as the node key and as the only calendar entry.
                    currentUserKey = u.OverrideBlank(calendar("EntityKey"), 0, "") + CUSTOM_FOLDER_KEY
                    If usersHashtable(currentUserKey) Is Nothing Then
                        usersHashtable(currentUserKey) = New ASObject
                        usersHashtable(currentUserKey)("userKey") = currentUserKey
                        usersHashtable(currentUserKey)("name") = u.OverrideBlank(calendar("CalendarName"))
                        usersHashtable(currentUserKey)("sortOrder") = currentSortOrder
                        usersHashtable(currentUserKey)("canEdit") = True
                        currentSortOrder += 1
                        usersHashtable(currentUserKey)("cals") = New ArrayList
                    End If
                    usersHashtable(currentUserKey)("cals").Add(currentUserKey)
                End If
            Next

            'Convert usersHashTable into an array list and return it.
            Dim usersList As New ArrayList
            Dim key As DictionaryEntry
            ' List order follows the table's enumeration, not insertion order. Display order is
            ' carried by sortOrder.
            For Each key In usersHashtable
                usersList.Add(key.Value)
            Next

            Return usersList
        End Get
    End Property

    Public Sub New(ByVal list As Array)
        rawList = list
        ' list must not be Nothing. Entries whose Type matches none of the constants are kept only
        ' in rawList.
        For Each calendar As ASObject In list
            Dim type As Object = calendar("Type")
            Select Case type
                Case MY_CALENDARS
                    _myCalendars.Add(calendar)
                Case OTHER_CALENDARS
                    _otherCalendars.Add(calendar)
                Case PUBLIC_CALENDARS
                    _publicCalendars.Add(calendar)
                Case RESOURCE_CALENDARS
                    _resourceCalendars.Add(calendar)
                Case PUBLISH_CALENDARS
                    _publishCalendars.Add(calendar)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Looks through the passed array of colors, and returns the first one that is
    ''' not currently in use by any calendars.  If all the colors are currently being
    ''' used, then the first color of the array is returned.
    ''' </summary>
    Public Function nextDefaultColor(defaultColorList() As String, Optional ByVal addThisColorToExisting As Boolean = True) As String

        'Create a list of all the calendars and then get an hashtable of colors
        Dim calendarList As New ArrayList(_myCalendars)
        ' Publish calendars are left out, so their colours count as unused.
        calendarList.AddRange(_otherCalendars)
        calendarList.AddRange(_publicCalendars)
        calendarList.AddRange(_resourceCalendars)
        Dim u As New GALTEVIO.Framework.Utilities
        Dim colorHT As New Hashtable  '<color, True>

        Dim currentColor As String
        For Each calendar As ASObject In calendarList
            ' Colours are compared upper-cased, and the result is always upper-cased. With
            ' "#FF0000" in use, {"#ff0000", "#00ff00"} gives "#00FF00".
            currentColor = u.OverrideBlank(calendar("CalendarColor")).ToUpper()
            If False = colorHT.Contains(currentColor) Then colorHT.Add(currentColor, True)
        Next

        For Each hexcolor As String In _addedColors
            If False = colorHT.Contains(hexcolor) Then colorHT.Add(hexcolor, True)
        Next

        'Now look through the passed colorList, and return the first one not in the
        'hashtable. Also add this color to the set when addThisColorToExisting is True.

        For Each defaultColor As String In defaultColorList
            If False = colorHT.Contains(defaultColor.ToUpper) Then
                If addThisColorToExisting Then _addedColors.Add(defaultColor.ToUpper)
                Return defaultColor.ToUpper
            End If
        Next

        ' Reached when every colour is in use. The list must hold at least one entry, or this
        ' throws. Nothing is added to addedColors on this path.
        Return defaultColorList(0).ToUpper
    End Function

End Class
End Namespace
