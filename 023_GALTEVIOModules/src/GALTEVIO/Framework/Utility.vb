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

        ''' <summary>
        ''' The third argument of OverrideNull as the check printing page passes it (Utilities takes it
        ''' as RoundTo): ShortInteger keeps two decimals, so a grid height of 3.4 stays 3.4.
        ''' </summary>
        Public Enum OverrideNullType As Short
            ShortInteger = 2
        End Enum

    End Class
End Namespace
