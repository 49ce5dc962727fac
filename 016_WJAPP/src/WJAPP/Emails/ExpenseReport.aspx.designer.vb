Option Strict On
Option Explicit On


Namespace WJAPP.Emails
Partial Public Class ExpenseReport

    '''<summary>
    '''tblReceipts control.
    '''</summary>
    Protected tblReceipts As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
End Namespace
