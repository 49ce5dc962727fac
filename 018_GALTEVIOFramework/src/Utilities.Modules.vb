' Utilities members the GALTEVIO site (023) calls.
Partial Public Class Utilities

    ''' <summary>
    ''' OverrideBlank for text with an error message slot, as the Long/Date/Boolean forms take: the
    ''' message is only for values that fail a conversion, and text never fails one.
    ''' </summary>
    Public Overloads Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As String, ByVal sErrMsg As String) As String
        Return OverrideBlank(sValue, sOverride)
    End Function

End Class
