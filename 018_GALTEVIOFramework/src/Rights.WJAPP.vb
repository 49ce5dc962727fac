' Rights members the WJAPP site (016) reads.
Partial Public Class Rights

    ''' <summary>The company preference that limits users to the GL companies they are given, as DBSession reads it.</summary>
    Public ReadOnly Property RestrictToGLCompany As Boolean
        Get
            Dim util As New Utilities
            Return util.DBBool(util.OverrideNull(Pref.Item("RestrictToGLCompany"), 0))
        End Get
    End Property

End Class
