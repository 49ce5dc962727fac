' Wraps a shared DAL instance for app-history logging: logAppHistory loads named parameters onto
' the DAL and executes the sptAppHistoryInsert stored procedure, and Dispose releases that same
' DAL, so logging must happen before Dispose is called.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Clock
Imports IPWorksWeb
Imports GALTEVIO.Framework.Utilities

Partial Public Class Functions

    Public Const TWO_FACTOR_GRACE_LOGINS As Integer = 5

    Private tzs As Hashtable

    Public d As DAL = New DAL()
    Public MarkupMode As Short

    Private u As Utilities = New Utilities()


#Region "Class Management"

    Public Sub Dispose()

        Me.d.Dispose()

    End Sub

#End Region

#Region "Utility"

    Public Sub logAppHistory(ByVal companyKey As Long, ByVal userKey As Long, ByVal Section As String, ByVal ActionID As String, ByVal ActionKey As Long, ByVal Label As String, Optional ByVal Description As String = "", Optional ByVal Icon As String = "", Optional ByVal CustomHTML As Boolean = False, Optional ByVal io As String = "")

        ' Clears parameters left by any earlier call on the shared DAL before this insert's set is
        ' added.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@Section", u.DBValue(Section), 0, 0)
        d.AddParameter("@ActionID", u.DBValue(ActionID), 0, 0)
        d.AddParameter("@ActionKey", ActionKey, 0, 0)
        d.AddParameter("@Label", u.DBValue(Label), 0, 0)
        d.AddParameter("@IO", u.DBValue(io), 0, 0)
        If (CustomHTML) Then
            d.AddParameter("@Description", u.DBValue(Description), 0, 0)
        Else
            ' Unless CustomHTML is set, a non-blank description is wrapped in a muted div, while a
            ' blank one is passed as is, so no empty wrapper is stored.
            If u.OverrideBlank(Description).Length > 0 Then
                d.AddParameter("@Description", "<div class='muted'>" & u.DBValue(Description) & "</div>", 0, 0)
            Else
                d.AddParameter("@Description", u.DBValue(Description), 0, 0)
            End If
        End If
        d.AddParameter("@Icon", u.DBValue(Icon), 0, 0)
        d.ExecNonQuery("sptAppHistoryInsert")

    End Sub

#End Region

End Class
