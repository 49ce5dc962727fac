' Loads one check by the request key and puts its amount, date and reference number into protected
' fields, along with the current company's name, and then sets a fixed heading. A zero key calls
' responseEnd before any query runs. The company row is fetched by companyKey, separately from the
' check.
Imports Core = MELVOTRO.MELVOTRO

Namespace WJAPP.EmailDesigns
    Public Class ach_auth
        Inherits WJAPP.EmailBase

        Protected checkAmount As Double
        Protected companyName As String
        Protected checkDate As DateTime
        Protected refNumber As String

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not initRequest(True) Then
                setResponseAccessDenied()
            End If
            If key = 0 Then
                responseEnd()
            End If

            d.RemoveParameters(False)
            d.AddParameter("@CheckKey", key, 0, 0)
            Dim drCheck As DataRow = d.ExecuteDataRow("sptCheckGet")
            Dim company As DataRow = f.GetCompanyRow(companyKey)
            ' When no check row comes back, all four fields keep their defaults, and the company
            ' name is read only inside this branch.
            If Not IsNothing(drCheck) Then
                checkAmount = u.OverrideNull(drCheck("CheckAmount"), 0, 2)
                companyName = u.OverrideBlank(company("CompanyName"), "")
                checkDate = u.OverrideNull(drCheck("CheckDate"), "")
                refNumber = u.OverrideBlank(drCheck("ReferenceNumber"), "")
            End If
            emailHeading = "|40897|Thank you for your payment|"
        End Sub

    End Class
End Namespace
