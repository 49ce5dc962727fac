' Loads the company's welcome message for the welcome email; a missing preference row leaves
' message as an empty string, and a denied request exits before the query.
Imports GALTEVIO.Framework

Namespace WJAPP.EmailDesigns
Public Class welcome_email : Inherits EmailBase
  Protected message As String = ""

  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    If Not (initRequest()) Then
      setResponseAccessDenied() 'user has no access to these settings
      Exit Sub
    End If

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)

    Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceWelcomeGet")
    If dr IsNot Nothing Then
      message = u.OverrideNull(dr("WelcomeMessage"))
    End If

  End Sub
End Class
End Namespace
