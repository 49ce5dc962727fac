' Adapts the buy base class for print insertion orders. It supplies the rollup field list, the
' transaction type "IO" and PO kind 1. It also colours each PO row by its state, and builds update
' requests that carry the order line plus its premium special line. `updateLine` assembles a
' `POUpdateRequest` and hands it to the base's `updatePO`, while `customUpdateLine` lets premium
' lines be adjusted before they are added.
Imports com.TheSilentGroup.Fluorine
Imports WjUtility = GALTEVIO.Framework.Utility

Namespace Media
Public Class PrintBuy : Inherits BuyBase

    Public Sub New(ByVal companyKey As Long, ByVal userKey As Long, ByVal ws As Worksheet)
        MyBase.New(companyKey, userKey, ws)
    End Sub

    Public Overrides ReadOnly Property rollupFields() As String
        Get
            ' A pipe-delimited list of the amount and quantity fields.
            Return "Quantity|Quantity1|Quantity2|GrossAmount|TotalCost|BillableCost|SalesTax1Amount|SalesTax2Amount"
        End Get
    End Property

    Public Overrides ReadOnly Property tranType() As String
        Get
            Return "IO"
        End Get
    End Property

    Public Overrides ReadOnly Property poKind() As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides Function getData(ByVal mediaWorksheetKey As Long) As System.Array

        'Get standard PO data which will build line grid data from spot insertions

        Dim poData As Array = getPOData(mediaWorksheetKey, False)

        ' `StatusColor` rules: a cancelled PO gets 3 whatever its status. An approved PO (status
        ' 4) gets 1 if printed plus emailed is above 0, otherwise 2 if its revision is above 0,
        ' otherwise 0. Every other status gets 0. For example, status 4 with Printed 0, Emailed 0
        ' and Revision 2 gives 2.
        For Each po As ASObject In poData
            If WjUtility.OverrideBlank(po("Cancelled"), 0, "") = 1 Then
                po("StatusColor") = 3

            Else

                ' A blank status defaults to 1, which falls in the draft branch.
                Select Case CShort(WjUtility.OverrideBlank(po("Status"), 1, ""))
                    Case 1
                        'draft
                        po("StatusColor") = 0
                    Case 4
                        'approved
                        If WjUtility.OverrideBlank(po("Printed"), 0, "") + WjUtility.OverrideBlank(po("Emailed"), 0, "") > 0 Then
                            po("StatusColor") = 1

                        ElseIf WjUtility.OverrideBlank(po("Revision"), 0, "") > 0 Then
                            po("StatusColor") = 2

                        Else
                            po("StatusColor") = 0
                        End If
                    Case Else
                        'other status
                        po("StatusColor") = 0
                End Select

            End If

        Next

        Return poData

    End Function

    Public Overrides Function updateLine(item As ASObject, ws As ASObject) As POUpdateResponse

        ' The request is built from the worksheet, and the item itself is used as the header.
        Dim dataItem As New POUpdateRequest(ws)

        'add order line
        With dataItem
            .header = item
            .addUpdatedLine(item, "order")

            'add specials
            Me.addSpecialLine(dataItem, item("prem"), item("origPrem"), "prem", True)
        End With

        Return updatePO(dataItem)

    End Function

    Protected Overrides Sub customUpdateLine(dataItem As POUpdateRequest, item As ASObject, Optional ByVal lineType As String = "order")

        If lineType = "prem" Then

            ' When a premium line has no `MediaPremiumKey` (blank or 0), its `ShortDescription` is
            ' filled from `PremiumID`.
            If WjUtility.OverrideBlank(item("MediaPremiumKey"), 0, "") = 0 Then

                item("ShortDescription") = WjUtility.OverrideBlank(item("PremiumID"))

            End If
        End If

        ' Lines of every type are added, whether or not they were adjusted above.
        dataItem.addUpdatedLine(item, lineType)

    End Sub

End Class
End Namespace
