' Gathers the values for a lead-conversion email page: query-string keys choose the user session
' and the converted contact, company, activity and opportunity records. Page_Load reads the keys
' and loads the user before getData fills the module fields. The subject prefix comes from the
' first of contact, company, activity or opportunity with a positive key, since later checks set
' it only while it is still empty.
Namespace sales
Public Class leadUser_email
    Inherits GALTEVIO.Framework.Page

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' Missing or blank keys become 0, which makes getData skip that record.
        mlUserKey = oUtils.overrideBlank(QS("UserKey"), 0)
        mlContactKey = oUtils.overrideBlank(QS("ContactKey"), 0)
        mlCompanyKey = oUtils.overrideBlank(QS("CompanyKey"), 0)
        mlOpportunityKey = oUtils.overrideBlank(QS("OpportunityKey"), 0)
        mlActivityKey = oUtils.overrideBlank(QS("ActivityKey"), 0)


        oSession.Load("user", mlUserKey)
        getData()

    End Sub


    Private Sub getData()
        Dim oFunctions As New Framework.Functions

        msUserName = oSession.UserName

        ' The contact is read through GetUserRow with the contact key, and its name and conversion
        ' date (formatted MM/dd/yyyy) feed the message.
        If mlContactKey > 0 Then
            row = oFunctions.GetUserRow(mlContactKey)
            msConvertedLeadUserName = oUtils.overrideBlank(row("FirstName"), "") & " " & oUtils.overrideBlank(row("LastName"), "")
            msContactCreatedDate = oUtils.ShortDate(row("DateConverted"), "MM/dd/yyyy")
            msSubject = "A lead was converted to a contact by "
        End If

        If mlCompanyKey > 0 Then
            msCompanyName = oFunctions.GetCompanyName(mlCompanyKey)
            If Len(msSubject) = 0 Then
                msSubject = "A lead was converted to a company by "
            End If
        End If

        If mlActivityKey > 0 Then

            oData.RemoveParameters()
            oData.AddParameter("@ActivityKey", mlActivityKey)
            row = oData.ExecuteDataRow("sptActivityGet")
            ' A missing row leaves the activity fields unset, but the subject prefix is still
            ' chosen.
            If row IsNot Nothing Then
                msActivitySubject = oUtils.overrideBlank(row("Subject"), "")
                msActivityAssignTo = oUtils.overrideBlank(row("AssignedUserName"), "")
            End If
            If Len(msSubject) = 0 Then
                msSubject = "A lead was converted to a activity by "
            End If
        End If


        If mlOpportunityKey > 0 Then

            oData.RemoveParameters()
            ' The opportunity key is passed as @LeadKey to the lead procedure.
            oData.AddParameter("@LeadKey", mlOpportunityKey)
            row = oData.ExecuteDataRow("sptLeadGet")
            If row IsNot Nothing Then
                msOpportunitySubject = oUtils.overrideBlank(row("Subject"), "")
            End If
            If Len(msSubject) = 0 Then
                msSubject = "A lead was converted to a opportunity by "
            End If
        End If

    End Sub


End Class
End Namespace
