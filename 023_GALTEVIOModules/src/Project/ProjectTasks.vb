Namespace Project

    ''' <summary>
    ''' Where a new project's tasks come from (the project's CopyTasksFrom value): 0 none, 1 a copy of
    ''' another project (CopyProjectNumber), 2 a template (TemplateProjectNumber).
    ''' </summary>
    Public Class ProjectTasks

        Public Enum TaskCopySource
            TaskNonCopy = 0
            TaskCopyOrTitles = 1
            TaskTemplate = 2
        End Enum

    End Class

End Namespace
