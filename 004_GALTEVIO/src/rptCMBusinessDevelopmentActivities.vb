''' <summary>
''' Introduces the class name only; this declaration adds no members or behavior.
''' </summary>
Public Class rptCMBusinessDevelopmentActivities

End Class
