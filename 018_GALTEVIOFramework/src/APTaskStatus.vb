''' <summary>
''' Status of an approval-process task such as a project request; the numbers are those of the
''' request status (0 = not yet sent for approval).
''' </summary>
Public Enum APTaskStatus
    AwaitingSubmission = 0
End Enum
