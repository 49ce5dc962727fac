Namespace Media
    ''' <summary>
    ''' One save of a media buy from the worksheet: the order header, the lines to write (each tagged with its
    ''' line type: order, prem, oc), the lines to delete, and the monthly bucket rows a buy is spreading.
    ''' </summary>
    Public Class POUpdateRequest
        Public ws As ASObject
        Public header As ASObject
        Public updatedLines As New ArrayList
        Public deletedLines As New ArrayList
        Public bucketItems As New ArrayList

        Public Sub New(ByVal ws As ASObject)
            Me.ws = ws
        End Sub

        Public Sub addUpdatedLine(ByVal item As ASObject, ByVal lineType As String)
            item("LineType") = lineType
            updatedLines.Add(item)
        End Sub

        Public Sub addDeletedLine(ByVal item As ASObject)
            deletedLines.Add(item)
        End Sub

        Public Sub addBucketItems(ByVal item As ASObject)
            bucketItems.Add(item)
        End Sub

        Public Sub clearBucketItems()
            bucketItems.Clear()
        End Sub
    End Class
End Namespace
