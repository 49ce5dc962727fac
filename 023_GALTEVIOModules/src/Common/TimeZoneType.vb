Namespace Common
    ''' <summary>
    ''' Windows time zone indexes the traffic schedules fall back on when neither the user nor the
    ''' TimeZoneIndex setting gives one (10 is Mountain Standard Time).
    ''' </summary>
    Friend Enum TimeZoneType
        MountainTime = 10
    End Enum
End Namespace
