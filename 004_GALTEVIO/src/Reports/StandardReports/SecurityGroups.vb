' Builds the security group report: run reads the group's settings from the request, turns three
' permission flags into Yes/No text, and makes two stored-procedure calls, one for the group's
' users and one for the report rows. getUserNames turns the user list into one comma-separated
' string for the report header. Both calls share one parameter list, so it is cleared before each,
' and the report renders only when no error was appended.
Imports GALTEVIO.Framework
Imports GALTEVIO.Functions
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data
Imports GALTEVIO.Enumerations

Namespace Reports.StandardReports
    Public Class SecurityGroups
        Inherits StandardReportBase
        Private db As GALTEVIO.Framework.DAL = d

        Public Sub New()
            MyBase.New()

        End Sub

        Public Overrides Function run(ByVal request As ASObject) As ASObject
            If Not initReport(request, False, False) Then
                Return response
            End If
            reportName = "SecurityGroups"
            rpt = New rptSecurityGroups
            Dim f As New GALTEVIO.Framework.Functions
            Dim dbc As New DBSession
            dbc.Load("user", userKey, False)
            ' All group settings come from the nested "data" object rather than from the top level
            ' of parms, as the other reports use.
            Dim data As ASObject = DirectCast(parms("data"), ASObject)

            Dim securityGroupKey As Long = OverrideBlank(data("SecurityGroupKey"), 0L, "")
            Dim securityGroupName As String = OverrideBlank(data("GroupName"))

            Dim changeLayout As String
            Dim changeDesktop As String
            Dim changeWindow As String

            ' The security level uses 1, not 0, as its fallback.
            Dim securityLevel As Integer = OverrideBlank(data("SecurityLevel"), 1L, "")
            Dim assignedUsers As String = ""

            ' Only a value of exactly 1 prints Yes; 0 or any other number prints No.
            If OverrideBlank(data("ChangeLayout"), 0L, "") = 1 Then
                changeLayout = "Yes"
            Else
                changeLayout = "No"
            End If
            If OverrideBlank(data("ChangeDesktop"), 0L, "") = 1 Then
                changeDesktop = "Yes"
            Else
                changeDesktop = "No"
            End If
            If OverrideBlank(data("ChangeWindow"), 0L, "") = 1 Then
                changeWindow = "Yes"
            Else
                changeWindow = "No"
            End If

            Dim dtResults As DataTable

            ' Clears parameters left from earlier calls so only the group and company keys are
            ' sent.
            db.RemoveParameters(False)
            db.AddParameter("@SecurityGroupKey", securityGroupKey, 0, 0)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            dtResults = db.ExecuteDataTable("sptSecurityGroupGetUserList")

            ' A group with no users shows "None" in the header instead of an empty field.
            If db.Populated Then
                assignedUsers = Me.getUserNames(dtResults)
            Else
                assignedUsers = "None"
            End If
            ' Cleared again so the second call does not receive the keys twice.
            db.RemoveParameters(False)

            db.AddParameter("@SecurityGroupKey", securityGroupKey, 0, 0)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            dv = db.ExecuteDataView("spRptSecurityGroup")
            If db.Populated Then
                rpt.DataSource = dv
                rpt.txtSecurityGroupName.Text = securityGroupName
                rpt.txtAssignedUsers.text = assignedUsers
                rpt.TextBox8.text = changeLayout
                rpt.TextBox7.text = changeDesktop
                rpt.TextBox9.text = changeWindow
                rpt.TextBox5.Value = securityLevel
            Else
                ' With no report rows the error is recorded, so runReport below is skipped, but
                ' setEndTime still runs and the response is returned.
                appendError("No Data Found", "row", "", "")
            End If

            If Not errorsExist Then runReport()

            setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Joins the UserName of each row with ", ", e.g. rows Ann and Bob give "Ann, Bob"; a
        ''' Nothing table returns an empty string. The separator depends on whether the string is
        ''' still empty, so a null first name (turned into "") lets the next name start the list
        ''' with no leading comma.
        ''' </summary>
        Protected Function getUserNames(ByRef dtSecurityGroupUsers As DataTable) As String

            Dim userNames As String = ""
            Dim dr As DataRow

            If dtSecurityGroupUsers Is Nothing Then Return userNames

            For Each dr In dtSecurityGroupUsers.Rows()
                If Len(userNames) = 0 Then
                    userNames = OverrideNull(dr.Item("UserName"), "")
                Else
                    userNames = userNames & ", " & OverrideNull(dr.Item("UserName"), "")
                End If
            Next

            Return userNames

        End Function


    End Class
End Namespace
