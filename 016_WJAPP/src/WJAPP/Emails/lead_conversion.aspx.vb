' Builds the body of a lead conversion email from query-string keys for the user, contact,
' company, opportunity and activity. Page_Load reads the keys and creates Rights for the user.
' GetData then fills the name, company, activity and opportunity fields for each key above zero.
' msSubject comes from the first of contact, company, activity and opportunity that is present,
' and later keys only add detail fields.
Imports System.Data
Imports GALTEVIO.Framework

Namespace WJAPP.Emails
Public Class lead_conversion
    Inherits Framework.MobilePage

    Protected mlCompanyKey As Long = 0
    Protected msSubject As String = ""
    Protected msMessageType As String = ""
    Protected msConvertedLeadUserName As String = ""
    Protected msUserName As String = ""
    Protected mlContactKey As Long = 0
    Protected mlOpportunityKey As Long = 0
    Protected mlActivityKey As Long = 0
    Protected msContactCreatedDate As String = ""
    Protected msCompanyName As String = ""
    Protected msOpportunitySubject As String = ""
    Protected msOpportunityStatus As String = ""
    Protected msActivitySubject As String = ""
    Protected msActivityAssignTo As String = ""
    Protected mlUserKey As Long = 0
    Protected msEditLink As String = ""
    Protected msMessage As String = ""

    Protected rRight As GALTEVIO.Framework.Rights

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
        mlContactKey = u.OverrideBlank(QS("ContactKey", False), 0, "")
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
        mlOpportunityKey = u.OverrideBlank(QS("OpportunityKey", False), 0, "")
        mlActivityKey = u.OverrideBlank(QS("ActivityKey", False), 0, "")
        ' GetData takes msUserName from this Rights object, so it must be created before GetData
        ' runs.
        rRight = New GALTEVIO.Framework.Rights(mlUserKey, True)
        GetData()
    End Sub

    Private Sub GetData()
        msUserName = rRight.FullName
        Dim dr As DataRow
        ' Each block runs only for a key above zero, so a key that fell back to 0 in Page_Load is
        ' skipped.
        If mlContactKey > 0 Then
            dr = bi.GetUserRow(mlContactKey)
            msConvertedLeadUserName = u.OverrideBlank(dr("FirstName"), "") & " " & u.OverrideBlank(dr("LastName"), "")
            msContactCreatedDate = u.ShortDate(dr("DateConverted"), "MM/dd/yyyy")
            msSubject = "A lead was converted to a contact by "
        End If
        If mlCompanyKey > 0 Then
            msCompanyName = bi.GetCompanyName(mlCompanyKey)
            ' The subject keeps the first value set: when both ContactKey and CompanyKey are above
            ' zero, the contact subject stays and only msCompanyName is filled.
            If msSubject.Length = 0 Then msSubject = "A lead was converted to a company by "
        End If
        If mlActivityKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", mlActivityKey, 0, 0)
            dr = d.ExecuteDataRow("sptActivityGet")
            ' A missing activity row leaves the subject and assignee fields empty, but the subject
            ' line below is still set.
            If dr IsNot Nothing Then
                msActivitySubject = u.OverrideBlank(dr("Subject"), "")
                msActivityAssignTo = u.OverrideBlank(dr("AssignedUserName"), "")
            End If
            If msSubject.Length = 0 Then msSubject = "A lead was converted to a activity by "
        End If
        If mlOpportunityKey > 0 Then
            d.RemoveParameters(False)
            ' The opportunity key is passed to sptLeadGet as @LeadKey.
            d.AddParameter("@LeadKey", mlOpportunityKey, 0, 0)
            dr = d.ExecuteDataRow("sptLeadGet")
            If dr IsNot Nothing Then msOpportunitySubject = u.OverrideBlank(dr("Subject"), "")
            If msSubject.Length = 0 Then msSubject = "A lead was converted to a opportunity by "
        End If
    End Sub

End Class
End Namespace
