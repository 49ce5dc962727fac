Namespace WJAPP.Modules.Projects
    ''' <summary>
    ''' Estimate types (EstType) as the Estimate constants number them; ProjectBilling is a
    ''' campaign estimate made of project estimates (BY_PROJECT_ONLY).
    ''' </summary>
    Public Enum EstimateType
        ProjectBilling = 6
    End Enum

    ''' <summary>
    ''' Decimal places passed to OverrideBlank for money-like values: Currency is the four places
    ''' of a SQL money column, Currency2 and Currency3 round to two and three places.
    ''' </summary>
    Public Enum DataType
        Currency = 4
        Currency2 = 2
        Currency3 = 3
    End Enum
End Namespace
