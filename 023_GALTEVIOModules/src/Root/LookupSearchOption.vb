Namespace Root
    ''' <summary>
    ''' The search options of the client and company lookups (mlSearchOption: 1 searches by ID, 2 by name).
    ''' </summary>
    Friend Module LookupSearchOption
        Public Const lkpSO_CLIENTID As Short = 1
        Public Const lkpSO_CLIENTNAME As Short = 2
    End Module
End Namespace
