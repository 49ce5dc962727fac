Option Strict On
Option Explicit On


Namespace WJAPP.Emails
Partial Public Class ReviewApprovePlat

    Protected mlRequestKey As Long

    Protected mlCompanyKey As Long

    Protected msRequestID As String

    Protected msSubject As String

    Protected msMessageType As String

    Protected allPages As Global.System.Collections.ArrayList

    Protected mlApprovalStepKey As Long

    Protected mlUserKey As Long

    Protected comments As Global.System.Data.DataView

    Protected reviewers As Global.System.Data.DataView

    Protected approves As Global.System.Data.DataTable

    Protected rejects As Global.System.Data.DataTable

    Protected nodecision As Global.System.Data.DataTable
End Class
End Namespace
