Namespace Global.GALTEVIO.Framework
    ''' <summary>
    ''' The refusals Functions.ValidTaskPercentComplete / ValidTaskIDPercentComplete hand back from
    ''' spTaskValidatePercComp, as the other callers number them.
    ''' </summary>
    Public Enum ValidTaskPercentCompleteStatus
        TaskInvalid = -1
        TaskIsCompleteNotRights = -2
        PriorTaskIsCompleteNotRights = -3
    End Enum
End Namespace
