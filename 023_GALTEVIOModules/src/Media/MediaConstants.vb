' Defines shared constants for media purchase orders: numeric kind codes, short string tags for
' order line types, and names for premium cost types and bases.
Namespace Media
	Friend Class MediaConstants
		''' <summary>
		''' Each member has an explicit value and none equals 3, so the values cannot be used as a
		''' contiguous range.
		''' </summary>
		Enum POKind
			PRINT = 1
			TV = 2
			INTERACTIVE = 4
			OOH = 5
			RADIO = 6
		End Enum

		Public Const PO_LINE_TYPE_ORDER As String = "order"
		Public Const PO_LINE_TYPE_REVISION As String = "rev"
		Public Const PO_LINE_TYPE_PREMIUM As String = "prem"
		Public Const PO_LINE_TYPE_OUTSIDE_COST As String = "oc"

		Public Const PREMIUM_COST_TYPE_AMOUNT As String = "Amount"
		Public Const PREMIUM_COST_TYPE_PERCENT As String = "Percent"
		Public Const PREMIUM_COST_BASIS_NET As String = "Net"
		Public Const PREMIUM_COST_BASIS_GROSS As String = "Gross"
	End Class
End Namespace
