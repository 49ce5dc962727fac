Option Strict On
Option Explicit On

Namespace WJAPP.HTMLToPDFReports
Partial Public Class conversation

	Protected showOriginalPostLast As Integer 'if "1" the show the post below replies
	Protected thread As Array
	Protected projectNumberName As String
	Protected clientName As String
	Protected showRepliesLabel As Boolean = False

End Class
End Namespace
