' Builds the values for a spec sheet notification email page from query-string keys: the project's
' number, name, start and due dates, and a link to edit the spec sheet. Page_Load reads the keys
' and stops early when the user or company key is zero. Otherwise it creates the user's Rights
' object and then calls GetData, which needs that object's Culture to format the dates. The link
' stays "#" unless a positive spec key was supplied.
Option Explicit On
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports System.Data
Imports System.Math
Namespace WJAPP.Emails
    Public Class SpecSheetNotify
        Inherits Framework.MobilePage

        Protected mlUserKey As Long
        Protected mlCompanyKey As Long
        Protected mlProjectKey As Long
        Protected msSpecName As String
        Protected mlSpecSheetKey As Long
        Protected msProjectNumber As String
        Protected msProjectName As String
        Protected msProjectStartDate As String
        Protected msProjectCompleteDate As String
        ''' <summary>
        ''' Placeholder href that the page keeps when no spec sheet key is given, so the email still
        ''' renders a link element.
        ''' </summary>
        Protected threadLink As String = "#"
        Protected rRight As Rights


        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
            mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
            mlProjectKey = u.OverrideBlank(QS("ProjectKey"), 0)
            msSpecName = u.OverrideBlank(QS("SpecName"))
            mlSpecSheetKey = u.OverrideBlank(QS("SpecKey"), 0)

            If mlUserKey = 0 Or mlCompanyKey = 0 Then
                u.logDebug("[SPECSHEET NOTIFY EMAIL] Missing UserKey or CompanyKey")
                Exit Sub
            End If
            ' Must be created before GetData, because the date formatting there reads
            ' rRight.Culture.
            rRight = New Rights(mlUserKey, True)
            GetData()
        End Sub

        Private Sub GetData()
            Dim drProject As dataRow = bi.GetProjectRow(mlProjectKey)

            msProjectNumber = u.OverrideNull(drProject.Item("ProjectNumber"), String.Empty)
            msProjectName = u.OverrideNull(drProject.Item("ProjectName"), String.Empty)
            ' A blank or missing date falls through ToLocalDate to the outer OverrideBlank, which
            ' substitutes the readable "No Start Date" text.
            msProjectStartDate = u.OverrideBlank(u.ToLocalDate(u.OverrideBlank(drProject.Item("StartDate")), rRight.Culture), "No Start Date")
            msProjectCompleteDate = u.OverrideBlank(u.ToLocalDate(u.OverrideBlank(drProject.Item("CompleteDate")), rRight.Culture), "No Due Date")

            Dim baseUrl As String
            ' Development installs point at localhost; other installs build the link from the
            ' configured public site address, with a trailing slash ensured.
            If (u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT") Then
                baseUrl = "http://localhost/WJAPP/default.aspx"
            Else
                baseUrl = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/default.aspx"
            End If

            If mlSpecSheetKey > 0 Then threadLink = baseUrl & "?aid=projects.specs.editSingle&k=" & mlSpecSheetKey.ToString

        End Sub


    End Class
End Namespace
