Namespace Reports.StandardReports

    ''' <summary>The media cost base (CostBase option): 1 gross, 2 net, any other the client cost.</summary>
    Public Enum WJMediaPrintCostBases
        gross = 1
        net = 2
        client = 3
    End Enum

    ''' <summary>A media invoice's Paid mark: 1 when the client has paid it.</summary>
    Public Enum PaidByClient
        Paid = 1
    End Enum

    ''' <summary>A media invoice's InvoiceType: 0 (and null) is gross, 1 net.</summary>
    Public Enum EdiInvoiceType
        NET = 1
    End Enum

    ''' <summary>Task types of a timeline row (TaskType): 1 is a summary task, 2 a task.</summary>
    Public Enum GeminiTaskType
        gtSummaryTask = 1
    End Enum

    ''' <summary>A timeline row's duration in days; 0 is unknown, drawn as one day.</summary>
    Public Enum GeminiDurationType
        gdtUnknown = 0
    End Enum

End Namespace
