Namespace Framework

    ''' <summary>
    ''' The kind of value a nullable field holds. rptCheck passes DBDataTypeEnum.Number where
    ''' OverrideNull takes its decimal places, so Number stands for the usual two places.
    ''' </summary>
    Friend Enum DBDataTypeEnum
        Number = 2
    End Enum

End Namespace
