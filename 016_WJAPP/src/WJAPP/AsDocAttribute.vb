Namespace WJAPP
    ''' <summary>
    ''' Describes a remoting service method for the API documentation (PurchaseOrderBase marks its methods with it).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method Or AttributeTargets.Property, AllowMultiple:=False)>
    Public Class AsDocAttribute
        Inherits Attribute

        Public Property Description As String = ""
        Public Property Returns As String = ""
    End Class
End Namespace
