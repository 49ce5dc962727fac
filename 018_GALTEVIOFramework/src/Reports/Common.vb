' Shared helpers for building report output: formatting dates and addresses, loading a company's
' report logo into a picture control, translating numeric group-by codes into a column name and a
' matching display label, and measuring or hiding the controls of a report section. All helpers
' use one Utilities instance held by the module. GroupByField and GroupByFieldDisplayName are
' keyed by the same codes, so a code added to one needs a matching entry in the other. The section
' helpers are late bound, so they accept any object that exposes a Controls collection.
Imports GALTEVIO.Framework.Reports
Namespace Reports
Public Module Common
    ''' <summary>
    ''' Shared by every function in the module for null checks, file checks and the logo folder.
    ''' </summary>
    Private u As New Utilities

    Public Function FormatDayDate(dte As Object) As String
        ' Missing values yield an empty string; otherwise the pattern gives the abbreviated
        ' weekday, the day without a leading zero and the abbreviated month, so the 5th of March
        ' on a Monday becomes "Mon 5-Mar".
        If u.ValueExists(dte) Then
            Return Format(dte, "ddd d-MMM")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Looks up the company's report logo file name and shows it in the picture control when the
    ''' file exists under the logo folder; otherwise it hides the control and collapses its height
    ''' to 0. The return value is the final visibility, so it is True only when an image was loaded.
    ''' </summary>
    Public Function SetImage(ByRef ctlImage As DataDynamics.ActiveReports.Picture, lCompanyKey As Long,
                             Optional ResizeImage As Boolean = False) As Boolean
        Dim da As New DAL
        da.RemoveParameters()
        da.AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)
        Dim dr As DataRow = da.ExecuteDataRow("sptPreferenceGetPhotos")
        Dim reportLogoFile As String
        ' Without a returned row the name stays empty, which leads to the hide branch below.
        If da.Populated Then
            reportLogoFile = u.OverrideNull(dr("ReportLogo"))
        Else
            reportLogoFile = ""
        End If
        ' Needs an active web request, because the logo folder is found from the site path one
        ' level above the current request.
        Dim sPath As String = System.Web.HttpContext.Current.Server.MapPath("../")
        Dim logoPath As String = u.LogoPath(sPath)
        If Len(reportLogoFile) > 0 Then
            If u.FileExists(logoPath & reportLogoFile) Then
                ctlImage.Image = System.Drawing.Image.FromFile(logoPath & reportLogoFile)
                If ResizeImage Then
                    ' Pixel size divided by the image DPI gives its printed size in inches, so a
                    ' 300 by 150 pixel logo at 150 DPI becomes 2 by 1.
                    ctlImage.Height = ctlImage.Image.Height / ctlImage.Image.VerticalResolution
                    ctlImage.Width = ctlImage.Image.Width / ctlImage.Image.HorizontalResolution
                End If
                ctlImage.Visible = True
                ' Clip with top-left alignment shows the image unscaled from the corner and cuts
                ' off any part beyond the control when it was not resized.
                ctlImage.SizeMode = DataDynamics.ActiveReports.SizeModes.Clip
                ctlImage.PictureAlignment = DataDynamics.ActiveReports.PictureAlignment.TopLeft
            Else
                ctlImage.Visible = False
                ctlImage.Height = 0
            End If
        Else
            ctlImage.Height = 0
            ctlImage.Visible = False
        End If
        Return ctlImage.Visible
    End Function

    ''' <summary>
    ''' Joins the non-blank street lines, each followed by a line break, then a "City, State Zip"
    ''' line and, if given, the country on its own line; for example city "Austin", state "TX" and
    ''' zip "78701" give "Austin, TX 78701". Every argument must be non-Nothing, since each is
    ''' converted with ToString.
    ''' </summary>
    Public Function FormatAddress(sAddr1 As Object, sAddr2 As Object, sAddr3 As Object, sCity As Object, sState As Object, SZip As Object, Optional sCountry As Object = "") As String
        Dim sHold1 As String
        ' When the first line is blank, sHold1 starts as Nothing, which concatenation treats as
        ' empty.
        If Len(sAddr1.ToString.Trim) > 0 Then sHold1 = sAddr1.ToString.Trim & vbCrLf
        If Len(sAddr2.ToString.Trim) > 0 Then sHold1 &= sAddr2.ToString.Trim & vbCrLf
        If Len(sAddr3.ToString.Trim) > 0 Then sHold1 &= sAddr3.ToString.Trim & vbCrLf
        sHold1 &= sCity.ToString.Trim
        ' The comma appears only if state or zip has text, but the space between them is always
        ' added, so when both are blank a trailing space follows the city.
        If Len(sState.ToString.Trim & SZip.ToString.Trim) > 0 Then sHold1 &= ", "
        sHold1 &= sState.ToString.Trim & " " & SZip.ToString.Trim
        ' The country is appended as passed, without trimming.
        If sCountry.ToString.Length > 0 Then
            sHold1 = sHold1 & vbCrLf & sCountry
        End If
        Return sHold1
    End Function

    ''' <summary>
    ''' Translates a group-by code into the data column to group on. Codes fall into blocks 1-10,
    ''' 101-108, 201-208 and 301-308, several map to the same column (5, 102 and 204 all give
    ''' AccountManagerName), and unknown codes return an empty string.
    ''' </summary>
    Public Function GroupByField(lGroupBy As Integer) As String
        Dim sRet As String
        Select Case lGroupBy
            Case 1 'Office
                sRet = "OfficeName"
            Case 2 'Department
                sRet = "DepartmentName"
            Case 3 'Staff Person
                sRet = "UserName"
            Case 4 'Client
                sRet = "CompanyName"
            Case 5 'AM
                sRet = "AccountManagerName"
            Case 6 'Service Code
                sRet = "ServiceCode"
            Case 7 'Service
                sRet = "ServiceDescription"
            Case 8 'Year
                sRet = "WorkYear"
            Case 9 'Month
                sRet = "WorkMonth"
            Case 10 'AccountName
                sRet = "AccountName"
            Case 101 ' Project Type
                sRet = "ProjectTypeName"
            Case 102 ' Account Manager
                sRet = "AccountManagerName"
            Case 103 'Est Close Month
                sRet = "EstCloseMonth"
            Case 104 'Est Close Year
                sRet = "EstCloseYear"
            Case 105 'Act Close Month
                sRet = "ActualCloseMonth"
            Case 106 'Act Close Year
                sRet = "ActualCloseYear"
            Case 107 'Lead Stage
                sRet = "LeadStageName"
            Case 108 ' Lead Outcome
                sRet = "LeadOutcome"

            Case 201 ' Client
                sRet = "CompanyName"
            Case 202 ' Parent Company
                sRet = "ParentCompanyName"
            Case 203 ' Project Type
                sRet = "ProjectTypeName"
            Case 204 ' Account Manager
                sRet = "AccountManagerName"

            Case 205 ' Campaign
                sRet = "CampaignName"
            Case 206 ' Division
                sRet = "DivisionName"
            Case 207 ' Product
                sRet = "ProductName"
            Case 208 ' Client Type
                sRet = "CompanyTypeName"

            Case 301 'Stations
                sRet = "StationName"
            Case 302 'Projects
                sRet = "ProjectName"
            Case 303 'Order Type
                sRet = "TransactionType"
            Case 304 'Transaction Month
                sRet = "TransactionMonth"
            Case 305 'Project Status
                sRet = "ProjectStatus"
            Case 306 ' Order Number
                sRet = "PurchaseOrderNumber"
            Case 307 ' Estimate
                sRet = "EstimateName"
            Case 308
                sRet = "GLCompanyName"
            Case Else
                sRet = ""
        End Select
        Return sRet
    End Function

    ''' <summary>
    ''' Returns the heading for the same codes used by GroupByField; unknown codes return an empty
    ''' string, and 9 and 304 share the label "Month".
    ''' </summary>
    Public Function GroupByFieldDisplayName(lGroupBy As Integer) As String
        Dim sRet As String
        Select Case lGroupBy
            Case 1 ' Office
                sRet = "Office"
            Case 2 'Department
                sRet = "Department"
            Case 3 'Staff Person
                sRet = "Staff Person"
            Case 4 'Client
                sRet = "Client"
            Case 5 'AM
                sRet = "Account Manager"
            Case 6 'Service Code
                sRet = "Service Code"
            Case 7 'Service
                sRet = "Service"
            Case 8 'Year
                sRet = "Year"
            Case 9 'Month
                sRet = "Month"
            Case 10 'AccountName
                sRet = "AccountName"
            Case 101 ' Project Type
                sRet = "Project Type"
            Case 102 ' Account Manager
                sRet = "Account Manager"
            Case 103 'Est Close Month
                sRet = "Est Close Month"
            Case 104 'Est Close Year
                sRet = "Est Close Year"
            Case 105 'Act Close Month
                sRet = "Actual Close Month"
            Case 106 'Act Close Year
                sRet = "Actual Close Year"
            Case 107 'Lead Stage
                sRet = "Lead Stage"
            Case 108 ' Lead Outcome
                sRet = "Lead Outcome"

            Case 201 ' Client
                sRet = "Client"
            Case 202 ' Parent Company
                sRet = "Parent Company"
            Case 203 ' Project Type
                sRet = "Project Type"
            Case 204 ' Account Manager
                sRet = "Account Manager"

            Case 205 ' Campaign
                sRet = "Campaign"
            Case 206 ' Division
                sRet = "Division"
            Case 207 ' Product
                sRet = "Product"
            Case 208 ' Client Type
                sRet = "Client Type"

            Case 301 'Stations
                sRet = "Station"
            Case 302 'Projects
                sRet = "Project"
            Case 303 'transaction Type
                sRet = "Order Type"
            Case 304 'Transaction Month
                sRet = "Month"
            Case 305 'Project Status
                sRet = "Project Status"
            Case 306 ' Order Number
                sRet = "Order Number"
            Case 307 ' Estimate
                sRet = "Media Estimate"
            Case 308 ' Company
                sRet = "Company"
            Case Else
                sRet = ""
        End Select
        Return sRet
    End Function

    ''' <summary>
    ''' Returns the lowest bottom edge (Top plus Height) among the counted controls, or 0 when none
    ''' qualify. With labels only, just visible Label controls count; otherwise every visible
    ''' control counts except TextBoxes with empty text. For controls ending at 0.3 and 0.75 the
    ''' result is 0.75.
    ''' </summary>
    Public Function GetSectionHeight(Section As Object, Optional UseLabelsOnly As Boolean = False) As Single
        Dim iHold As Single = 0
        For Each ctl In Section.Controls
            If UseLabelsOnly Then
                ' The exact-type test means subclasses of Label are not counted.
                If ctl.GetType Is GetType(DataDynamics.ActiveReports.Label) Then
                    If ctl.Visible Then
                        If ctl.Top + ctl.Height > iHold Then iHold = ctl.Top + ctl.Height
                    End If
                End If
            Else
                ' A control lacking a property used here raises an error that is swallowed, so
                ' that control is skipped rather than ending the scan.
                Try
                    If ctl.Visible Then
                        If ctl.GetType Is GetType(DataDynamics.ActiveReports.TextBox) Then
                            If ctl.Text.Length > 0 Then
                                If ctl.Top + ctl.Height > iHold Then iHold = ctl.Top + ctl.Height
                            End If
                        Else
                            If ctl.Top + ctl.Height > iHold Then iHold = ctl.Top + ctl.Height
                        End If
                    End If
                Catch e As Exception
                End Try
            End If
        Next
        Return iHold
    End Function

    ''' <summary>
    ''' Hides each control in the section; any control that cannot take the Visible setting is
    ''' skipped.
    ''' </summary>
    Public Sub HideSectionControls(ByRef Section As Object)
        For Each ctl In Section.Controls
            Try
                ctl.Visible = False
            Catch e As Exception

            End Try
        Next
    End Sub

End Module
End Namespace
