' The second part of VCard, holding the UID and PRODID values.
Namespace Sync.vCard

    Partial Public Class VCard
        Public Property Uid As String = ""
        Public Property ProdId As String = ""
    End Class

End Namespace
