' Builds an email about a client, vendor, opportunity or campaign that was added, or a client or
' vendor that was deleted. The type request value selects the case: added records are looked up by
' key and converted into row, while deleted ones take row from emailData. A second pass over added
' types sets which row fields and headings the email uses for its ID and name columns, then
' composes an added-by heading with the current user and date.
Namespace WJAPP.EmailDesigns
Public Class new_cm_item
    Inherits EmailBase

    Protected Const TYPE_NEW_CLIENT As String = "NEWCLIENT"
    Protected Const TYPE_NEW_VENDOR As String = "NEWVENDOR"
    Protected Const TYPE_NEW_OPPORTUNITY As String = "NEWOPPORTUNITY"
    Protected Const TYPE_NEW_CAMPAIGN As String = "NEWCAMPAIGN"
    Protected Const TYPE_DELETE_CLIENT As String = "DELETECLIENT"
    Protected Const TYPE_DELETE_VENDOR As String = "DELETEVENDOR"

    Protected type As String
    Protected nameHeading As String = "|37074|Name|"
    Protected idHeading As String
    Protected idField As String
    Protected nameField As String = "CompanyName"
    Protected projectTypeName As String = ""
    Protected projectTypeField As String = ""

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.initRequest Then setResponseAccessDenied()

        Dim sType As String = ""
        Dim r As DataRow

        ' A type matching none of the six constants sets no record, so r stays Nothing, reaches
        ' the check below and ends the response.
        type = u.OverrideBlank(io.Item("type"))

        Select Case type
            Case TYPE_NEW_CLIENT, TYPE_NEW_VENDOR
                r = f.GetCompanyRow(key)

            Case TYPE_NEW_OPPORTUNITY
                r = f.GetLeadRow(key)

            Case TYPE_NEW_CAMPAIGN
                r = f.GetCampaignRow(key)

            Case TYPE_DELETE_CLIENT
                idHeading = "Client ID"
                idField = "CustomerID"
                emailHeading = "|43507|The following client was deleted by |" & userName & "|37084| on |" & Me.formatDate(Now(), EmailBase.DateFormat.ShortFormat)
                row = emailData("r")

            Case TYPE_DELETE_VENDOR
                idHeading = "Vendor ID"
                idField = "VendorID"
                emailHeading = "|43508|The following vendor was deleted by |" & userName & "|37084| on |" & Me.formatDate(Now(), EmailBase.DateFormat.ShortFormat)
                row = emailData("r")

        End Select

        ' Delete cases already built their heading and row, so only add cases need the lookup
        ' result and field mapping.
        If type <> TYPE_DELETE_CLIENT And type <> TYPE_DELETE_VENDOR Then
            If r Is Nothing Then responseEnd()

            row = u.getASObjectFromDataRow(r, False)


            Select Case type
                Case TYPE_NEW_CLIENT
                    ' The client label can be renamed by the request; without one it is Client,
                    ' giving an ID heading such as Client ID.
                    sType = u.OverrideBlank(io.Item("clientLabel"), "Client")
                    idHeading = sType & " ID"
                    idField = "CustomerID"

                Case TYPE_NEW_VENDOR
                    sType = "|37075|Vendor|"
                    idHeading = "|37076|Vendor ID|"
                    idField = "VendorID"

                Case TYPE_NEW_OPPORTUNITY
                    sType = "|37077|Opportunity|"
                    nameHeading = "|37078|Company|"
                    idHeading = "|37079|Subject|"
                    idField = "Subject"
                    projectTypeName = "|41335|Project Type|"
                    projectTypeField = "ProjectTypeName"

                Case TYPE_NEW_CAMPAIGN
                    sType = "|37080|Campaign|"
                    idHeading = "|37081|Client|"
                    idField = "CompanyName"
                    nameHeading = "|37080|Campaign|"
                    nameField = "CampaignIDName"
                    ' Campaigns show a combined column of CampaignID, a dash, then CampaignName,
                    ' so ID C1 and name Spring give C1 - Spring.
                    row("CampaignIDName") = u.OverrideBlank(row("CampaignID")) + " - " + u.OverrideBlank(row("CampaignName"))

            End Select

            emailHeading = "|37082|The following |" & sType.ToLower() & "|37083| was added by |" & userName & "|37084| on |" & Me.formatDate(Now(), EmailBase.DateFormat.ShortFormat)
        End If


    End Sub

End Class
End Namespace
