Namespace Global.GALTEVIO.Framework
    ''' <summary>
    ''' The value helpers the media buys call on the type (Imports WjUtility = GALTEVIO.Framework.Utility):
    ''' each hands on to the Utilities member of that name, as the plain-name helpers do.
    ''' </summary>
    Public NotInheritable Class Utility

        <ThreadStatic> Private Shared _utilities As Utilities

        Private Sub New()
        End Sub

        Private Shared Function Forward(ByVal name As String, ByVal args() As Object) As Object
            If _utilities Is Nothing Then _utilities = New Utilities
            Return CallByName(_utilities, name, CallType.Method, args)
        End Function

        Public Shared Function OverrideBlank(ByVal ParamArray args() As Object) As Object
            Return Forward("OverrideBlank", args)
        End Function

        Public Shared Function DBValue(ByVal ParamArray args() As Object) As Object
            Return Forward("DBValue", args)
        End Function

    End Class
End Namespace
