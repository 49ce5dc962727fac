Namespace Purchasing
    ''' <summary>Return code of spProcessWIPUndoMarkBilled: -2 the project is closed (as Voucher.8 reads it).</summary>
    Public Enum ProcessWipReturn
        ProjectClosed = -2
    End Enum
End Namespace
