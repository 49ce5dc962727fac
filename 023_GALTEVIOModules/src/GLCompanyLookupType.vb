''' <summary>
''' The @Active lookup value the GL company drop-down (Functions.GetGLCompanyDD) passes to
''' sptGLCompanyGetList. Check selection lists the active GL companies, the value every other page passes.
''' </summary>
Public Enum GLCompanyLookupType
    MultiCompanyProcessing = 1
End Enum
