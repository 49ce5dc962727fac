Namespace Billing
    ''' <summary>
    ''' The date layouts the worksheet pages pass to FormatDate as iDateFormat: None keeps the
    ''' culture's short date (0).
    ''' </summary>
    Friend Enum FormatCodes
        None = 0
    End Enum
End Namespace
