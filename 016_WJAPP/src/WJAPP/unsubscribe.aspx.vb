' Handles the confirm button of an unsubscribe page: the QS request value is decrypted and split
' on '|' into activity key, user key and unsubscribe flag. When both keys are positive, the flag
' is passed to sptActivitySubscribeDiary and a success message and flag are set.
Imports GALTEVIO.Framework
Namespace WJAPP
Public Class unsubscribe
    Inherits System.Web.UI.Page

    Protected u As New Utilities
    ''' <summary>
    ''' Set only by the click handler, so both keep their defaults on the first load.
    ''' </summary>
    Protected unsubscribeSuccessful As Boolean = False
    Protected unsubscribeMessage As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
    Protected Sub btnConfirmUnsubscribe_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConfirmUnsubscribe.Click
        Dim QS As String = u.Decrypt(u.OverrideBlank(Request("QS")))
        If QS.Length > 0 Then
            Dim arrQS() As String = QS.Split("|"c)
            ' Needs at least three parts and ignores any extra, e.g. "15|7|1" gives activity 15,
            ' user 7, flag 1; with fewer parts the error message is set, while an empty decrypted
            ' value or non-positive keys leave no message at all.
            If arrQS.Length > 2 Then
                Dim dal As New GALTEVIO.Framework.DAL
                Dim activityKey As Long = u.OverrideBlank(arrQS(0), 0)
                Dim userKey As Long = u.OverrideBlank(arrQS(1), 0)
                Dim unsubscribe As Short = u.OverrideBlank(arrQS(2), 0)
                If activityKey > 0 And userKey > 0 Then
                    dal.RemoveParameters()
                    dal.AddParameter("@ActivityKey", activityKey)
                    dal.AddParameter("@UserKey", userKey)
                    dal.AddParameter("@Unsubscribe", unsubscribe)
                    dal.ExecNonQuery("sptActivitySubscribeDiary")
                    unsubscribeMessage = "You have been successfully unsubscribed"
                    unsubscribeSuccessful = True
                End If
            Else
                unsubscribeMessage = "Something went wrong with unsubscribe"
            End If
        End If
    End Sub

End Class
End Namespace
