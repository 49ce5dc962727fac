''' <summary>
''' Names the WJAPP site (016) gives DAL.AddParameter's input form: AddParameter(name, value, ParameterDirecton._input)
''' adds a plain input parameter (the third argument is the precision, and zero keeps the one SqlClient infers).
''' </summary>
Public Class Database
    Public Enum ParameterDirecton
        _input = 0
    End Enum
End Class
