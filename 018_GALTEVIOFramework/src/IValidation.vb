''' <summary>
''' Both methods take a Validation ByRef, so implementations may replace the caller's instance.
''' </summary>
Public Interface IValidation
#Region " Methods "
    Function prepImport(ByRef validation As Validation) As Boolean
    Function validateData(ByRef validation As Validation) As Boolean
#End Region

End Interface
