Namespace Library
    ''' <summary>
    ''' The date layouts Utilities.FormatDate takes as iDateFormat: the display mask is the
    ''' culture's short date (0).
    ''' </summary>
    Public Enum enumDateFormatting
        DSPMskDate = 0
    End Enum
End Namespace
