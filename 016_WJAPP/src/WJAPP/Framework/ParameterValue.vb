Namespace WJAPP.Framework
    ''' <summary>
    ''' Scale passed to DAL.AddParameter for a parameter's value: a whole number has none.
    ''' </summary>
    Public Enum ParameterValue
        Number = 0
    End Enum
End Namespace
