''' <summary>
''' TransactionEntryBase members the WJAPP estimate screens (016) use.
''' </summary>
Partial Public MustInherit Class TransactionEntryBase

    ''' <summary>
    ''' The @Entity value a temporary Avalara tax row is kept under (sptAvalaraTempTaxInsert/Get);
    ''' estimates write 2, next to GLTran_EntityType.Billing = 1.
    ''' </summary>
    Public Enum AvalaraCalculationLevel
        EstimateLevel = 2
    End Enum

End Class
