''' <summary>
''' A time zone given by its standard offset and, where it keeps daylight time, the yearly rule of
''' its two changes (the Windows registry form). Win32TimeZone adds the Windows index and display
''' name.
''' </summary>
<Serializable>
Public Class SimpleTimeZone
    Inherits TimeZone

    Private ReadOnly _standardOffset As TimeSpan
    Private ReadOnly _standardName As String
    Private ReadOnly _standardAbbreviation As String
    Private ReadOnly _daylightDelta As TimeSpan
    Private ReadOnly _daylightName As String
    Private ReadOnly _daylightAbbreviation As String
    Private ReadOnly _daylightTimeChangeStart As DaylightTimeChange
    Private ReadOnly _daylightTimeChangeEnd As DaylightTimeChange

    ''' <summary>
    ''' A zone that stays on standard time all year.
    ''' </summary>
    Public Sub New(standardOffset As TimeSpan, standardName As String, standardAbbreviation As String)
        _standardOffset = standardOffset
        _standardName = standardName
        _standardAbbreviation = standardAbbreviation
        _daylightName = standardName
        _daylightAbbreviation = standardAbbreviation
    End Sub

    Public Sub New(standardOffset As TimeSpan, standardName As String, standardAbbreviation As String, daylightDelta As TimeSpan, daylightName As String, daylightAbbreviation As String, daylightTimeChangeStart As DaylightTimeChange, daylightTimeChangeEnd As DaylightTimeChange)
        Me.New(standardOffset, standardName, standardAbbreviation)
        If daylightTimeChangeStart IsNot Nothing AndAlso daylightTimeChangeEnd IsNot Nothing AndAlso daylightDelta <> TimeSpan.Zero Then
            _daylightDelta = daylightDelta
            _daylightName = daylightName
            _daylightAbbreviation = daylightAbbreviation
            _daylightTimeChangeStart = daylightTimeChangeStart
            _daylightTimeChangeEnd = daylightTimeChangeEnd
        End If
    End Sub

    Public ReadOnly Property StandardOffset As TimeSpan
        Get
            Return _standardOffset
        End Get
    End Property

    ''' <summary>
    ''' The offset from UTC while daylight time is on; equal to StandardOffset for a zone without.
    ''' </summary>
    Public ReadOnly Property DaylightOffset As TimeSpan
        Get
            Return _standardOffset + _daylightDelta
        End Get
    End Property

    Public Overrides ReadOnly Property StandardName As String
        Get
            Return _standardName
        End Get
    End Property

    Public ReadOnly Property StandardAbbreviation As String
        Get
            Return _standardAbbreviation
        End Get
    End Property

    Public Overrides ReadOnly Property DaylightName As String
        Get
            Return _daylightName
        End Get
    End Property

    Public ReadOnly Property DaylightAbbreviation As String
        Get
            Return _daylightAbbreviation
        End Get
    End Property

    ''' <summary>
    ''' True when the zone never changes to daylight time.
    ''' </summary>
    Public ReadOnly Property standardAlways As Boolean
        Get
            Return _daylightTimeChangeStart Is Nothing
        End Get
    End Property

    Public ReadOnly Property daylightTimeChangeStart As DaylightTimeChange
        Get
            Return _daylightTimeChangeStart
        End Get
    End Property

    Public ReadOnly Property daylightTimeChangeEnd As DaylightTimeChange
        Get
            Return _daylightTimeChangeEnd
        End Get
    End Property

    ''' <summary>
    ''' The local times at which daylight time starts and ends in the year; Nothing for a zone
    ''' that stays on standard time.
    ''' </summary>
    Public Overrides Function GetDaylightChanges(year As Integer) As DaylightTime
        If standardAlways Then Return Nothing
        Return New DaylightTime(_daylightTimeChangeStart.GetDate(year), _daylightTimeChangeEnd.GetDate(year), _daylightDelta)
    End Function

    ''' <summary>
    ''' Whether a local time falls in daylight time. Where the start comes after the end in the
    ''' year (southern hemisphere), daylight time runs over the new year.
    ''' </summary>
    Public Overrides Function IsDaylightSavingTime(time As Date) As Boolean
        Dim changes As DaylightTime = GetDaylightChanges(time.Year)
        If changes Is Nothing Then Return False
        If changes.Start < changes.End Then
            Return time >= changes.Start AndAlso time < changes.End
        Else
            Return time >= changes.Start OrElse time < changes.End
        End If
    End Function

    ''' <summary>
    ''' The offset from UTC of a local time.
    ''' </summary>
    Public Overrides Function GetUtcOffset(time As Date) As TimeSpan
        If IsDaylightSavingTime(time) Then Return DaylightOffset
        Return _standardOffset
    End Function

    ''' <summary>
    ''' The local time of a UTC time: standard time is tried first, then daylight time.
    ''' </summary>
    Public Overrides Function ToLocalTime(time As Date) As Date
        Dim utc As Date = DateTime.SpecifyKind(time, DateTimeKind.Unspecified)
        Dim standardTime As Date = utc + _standardOffset
        If Not standardAlways AndAlso IsDaylightSavingTime(utc + DaylightOffset) AndAlso IsDaylightSavingTime(standardTime + _daylightDelta) Then
            Return utc + DaylightOffset
        End If
        Return standardTime
    End Function

    Public Overrides Function ToUniversalTime(time As Date) As Date
        Return ToUniversalTime(time, IsDaylightSavingTime(time))
    End Function

    ''' <summary>
    ''' The UTC time of a local time, the caller saying whether daylight time applies.
    ''' </summary>
    Public Overloads Function ToUniversalTime(time As Date, daylightSaving As Boolean) As Date
        Dim local As Date = DateTime.SpecifyKind(time, DateTimeKind.Unspecified)
        If daylightSaving Then Return local - DaylightOffset
        Return local - _standardOffset
    End Function

    ''' <summary>
    ''' The standard or daylight name that applies at the local time.
    ''' </summary>
    Public Function GetNameLocalTime(time As Date) As String
        If IsDaylightSavingTime(time) Then Return _daylightName
        Return _standardName
    End Function

End Class
