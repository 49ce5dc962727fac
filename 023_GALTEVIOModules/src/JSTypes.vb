''' <summary>Enums the dashboard pages share with their scripts.</summary>
Public Class JSTypes

    ''' <summary>A dashboard module's display status; Base, for a module with none saved, is DashPart's maximized default.</summary>
    Public Enum enumDisplayStatus
        Base = GALTEVIO.Framework.DisplayStatus.Maximized
    End Enum

End Class
