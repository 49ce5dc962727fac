Namespace WJAPP.Modules.Projects
    ''' <summary>
    ''' Outcome of a data-warehouse step; Billing passes NoError where no warehouse error applies.
    ''' </summary>
    Public Enum DBWarehouseError
        NoError = 0
    End Enum
End Namespace
