Namespace Global.GALTEVIO.Framework
    ''' <summary>
    ''' Working level of a tracking form definition (tFormDef.WorkingLevel) under the names the form import
    ''' page reads: 1 company forms, 2 project forms (the import then requires a project number).
    ''' </summary>
    Public Enum AccessRights
        Employee = 1
        Administrator = 2
    End Enum
End Namespace
