Namespace Reports
    ''' <summary>The number names the report pages use for defaults and parameter precision.</summary>
    Friend Module NumberConstants
        Public Const NEG_ONE As Integer = -1
        Public Const ZERO As Integer = 0
        Public Const ONE As Integer = 1
        Public Const TWO As Integer = 2
    End Module
End Namespace
