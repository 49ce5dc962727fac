''' <summary>
''' Pairs an application item key with a data-store ID, last sync time, action and exchange type.
''' </summary>
Public Interface ISyncItem

    ''' <summary>
    '''  application item key
    ''' </summary>
    Property applicationItemKey As Long

    Property dataStoreItemID As String
    Property lastSync As Date
    Property itemAction As String
    Property exchangeInstanceType As Integer
End Interface
