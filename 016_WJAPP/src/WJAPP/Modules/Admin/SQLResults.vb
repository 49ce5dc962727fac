Namespace WJAPP.Modules.Admin
    ''' <summary>
    ''' Return values of the setup procedures read by Company: zero or above is success (or the new key),
    ''' below zero names the dependency that stopped the change.
    ''' </summary>
    Public Enum SQLResults
        Successful = 0
        InvalidPrimaryDependency = -1
        InvalidForeignDependency = -2
    End Enum
End Namespace
