' Shared report helpers: date and address formatting, loading a company's report logo into a
' picture control, mapping numeric group-by codes to field names and captions, and measuring or
' hiding a section's controls. The two group-by lookups are parallel tables: one code gives a data
' field name from GroupByField and its caption from GroupByFieldDisplayName, and unknown codes
' give an empty string from both. SetImage reads the logo file name through a stored procedure,
' resolves the folder from the request's site path, and signals through its return value whether
' the picture is shown. GetSectionHeight and HideSectionControls work late-bound over a section's
' Controls collection.
Imports System.IO
Imports System.Web
Namespace Modules.Reports.SourceFiles
Module Common
    ''' <summary>
    ''' Module-level Utilities instance shared by the date formatters and SetImage for value checks,
    ''' null defaults, settings and paths.
    ''' </summary>
    Dim u As New GALTEVIO.Framework.Utilities
    ''' <summary>
    ''' Returns an empty string when ValueExists reports no value, so missing fields print blank;
    ''' otherwise the pattern gives short weekday, unpadded day and short month name joined by a
    ''' hyphen, with no year.
    ''' </summary>
    Public Function FormatDayDate(dte As Object) As String
        If u.ValueExists(dte) Then
            Return Format(dte, "ddd d-MMM")
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Same empty-value rule as FormatDayDate, but the long form has a comma after the weekday, a
    ''' two-digit day and a four-digit year.
    ''' </summary>
    Function FormatDayMonthDate(dte As Object) As String
        If u.ValueExists(dte) Then
            Return Format(dte, "ddd, MMM dd, yyyy")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the company has a non-empty ReportLogo name and that file exists; in
    ''' every other case the control is hidden with zero height and False is returned.
    ''' </summary>
    Public Function SetImage(ByRef ctlImage As GrapeCity.ActiveReports.SectionReportModel.Picture, lCompanyKey As Long, Optional ResizeImage As Boolean = False) As Boolean
        Dim sFile As String
        Dim sImagePath As String
        Dim dal As New GALTEVIO.Framework.DAL
        dal.RemoveParameters(False)
        dal.AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)
        Dim dr As DataRow = dal.ExecuteDataRow("sptPreferenceGetPhotos")
        ' With no row, or a null ReportLogo, the file name becomes empty, which routes to the hide
        ' branch below.
        If dal.Populated Then
            sFile = u.OverrideNull(dr.Item("ReportLogo"), "")
        Else
            sFile = ""
        End If
        Dim sSitePath As String
        ' The site root is the current folder only for development installs when
        ' isRequestFromPlatinum is true; otherwise the parent folder is mapped.
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" And u.isRequestFromPlatinum Then
            sSitePath = HttpContext.Current.Server.MapPath(".")
        Else
            sSitePath = HttpContext.Current.Server.MapPath("../")
        End If
        ' The stored file name is appended straight onto this path with no separator added.
        sImagePath = u.LogoPath(sSitePath, "", Nothing)

        If Len(sFile) > 0 Then
            If u.FileExists(sImagePath & sFile) Then
                ' The whole file is read into memory and the image is built from a stream over
                ' those bytes.
                Dim bytes As Byte() = System.IO.File.ReadAllBytes(sImagePath & sFile)
                Dim ms As New MemoryStream(bytes)
                ctlImage.Image = System.Drawing.Image.FromStream(ms)
                ' Pixel count divided by dots per inch sets the control size, e.g. an image 300
                ' pixels tall at 150 dpi gives a height of 2.
                If ResizeImage Then
                    ctlImage.Height = (ctlImage.Image.Height / ctlImage.Image.VerticalResolution)
                    ctlImage.Width = (ctlImage.Image.Width / ctlImage.Image.HorizontalResolution)
                End If
                ctlImage.Visible = True
                ' Clip with top-left alignment draws the image from the corner without scaling,
                ' cropping anything beyond the control's bounds.
                ctlImage.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Clip
                ctlImage.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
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
    Public Function FormatAddress(sAddr1 As Object, sAddr2 As Object, sAddr3 As Object, sCity As Object, sState As Object, SZip As Object, Optional sCountry As Object = "") As String
        Dim sFullAddress As String
        sFullAddress = ""

        If Len(sAddr1.ToString.Trim) > 0 Then sFullAddress = sAddr1.ToString.Trim & vbCrLf
        If Len(sAddr2.ToString.Trim) > 0 Then sFullAddress = sFullAddress & sAddr2.ToString.Trim & vbCrLf
        If Len(sAddr3.ToString.Trim) > 0 Then sFullAddress = sFullAddress & sAddr3.ToString.Trim & vbCrLf
        sFullAddress = sFullAddress & sCity.ToString.Trim
        If Len(sState.ToString.Trim & SZip.ToString.Trim) > 0 Then sFullAddress = sFullAddress & ", "
        sFullAddress = sFullAddress & sState.ToString.Trim & " " & SZip.ToString.Trim
        If sCountry.ToString.Length > 0 Then sFullAddress = sFullAddress & vbCrLf & sCountry
        Return sFullAddress
    End Function
    ''' <summary>
    ''' Codes fall in bands 1-10, 101-108, 201-208 and 301-308; several codes share a field, e.g. 5,
    ''' 102 and 204 all give AccountManagerName, and 4 and 201 give CompanyName.
    ''' </summary>
    Public Function GroupByField(lGroupBy As Integer) As String
        Dim sGroupBy As String
        Select Case lGroupBy
            Case 1
                sGroupBy = "OfficeName"
            Case 2
                sGroupBy = "DepartmentName"
            Case 3
                sGroupBy = "UserName"
            Case 4
                sGroupBy = "CompanyName"
            Case 5
                sGroupBy = "AccountManagerName"
            Case 6
                sGroupBy = "ServiceCode"
            Case 7
                sGroupBy = "ServiceDescription"
            Case 8
                sGroupBy = "WorkYear"
            Case 9
                sGroupBy = "WorkMonth"
            Case 10
                sGroupBy = "AccountName"
            Case 101
                sGroupBy = "ProjectTypeName"
            Case 102
                sGroupBy = "AccountManagerName"
            Case 103
                sGroupBy = "EstCloseMonth"
            Case 104
                sGroupBy = "EstCloseYear"
            Case 105
                sGroupBy = "ActualCloseMonth"
            Case 106
                sGroupBy = "ActualCloseYear"
            Case 107
                sGroupBy = "LeadStageName"
            Case 108
                sGroupBy = "LeadOutcome"
            Case 201
                sGroupBy = "CompanyName"
            Case 202
                sGroupBy = "ParentCompanyName"
            Case 203
                sGroupBy = "ProjectTypeName"
            Case 204
                sGroupBy = "AccountManagerName"
            Case 205
                sGroupBy = "CampaignName"
            Case 206
                sGroupBy = "DivisionName"
            Case 207
                sGroupBy = "ProductName"
            Case 208
                sGroupBy = "CompanyTypeName"
            Case 301
                sGroupBy = "StationName"
            Case 302
                sGroupBy = "ProjectName"
            Case 303
                sGroupBy = "TransactionType"
            Case 304
                sGroupBy = "TransactionMonth"
            Case 305
                sGroupBy = "ProjectStatus"
            Case 306
                sGroupBy = "PurchaseOrderNumber"
            Case 307
                sGroupBy = "EstimateName"
            Case 308
                sGroupBy = "GLCompanyName"
            Case Else
                sGroupBy = ""
        End Select
        Return sGroupBy
    End Function
    ''' <summary>
    ''' Captions must stay aligned code-for-code with GroupByField; a code added to one table and
    ''' not the other gives a field without a caption or the reverse.
    ''' </summary>
    Public Function GroupByFieldDisplayName(lGroupBy As Integer) As String
        Dim sGroupBy As String
        Select Case lGroupBy
            Case 1
                sGroupBy = "Office"
            Case 2
                sGroupBy = "Department"
            Case 3
                sGroupBy = "Staff Person"
            Case 4
                sGroupBy = "Client"
            Case 5
                sGroupBy = "Account Manager"
            Case 6
                sGroupBy = "Service Code"
            Case 7
                sGroupBy = "Service"
            Case 8
                sGroupBy = "Year"
            Case 9
                sGroupBy = "Month"
            Case 10
                sGroupBy = "AccountName"
            Case 101
                sGroupBy = "Project Type"
            Case 102
                sGroupBy = "Account Manager"
            Case 103
                sGroupBy = "Est Close Month"
            Case 104
                sGroupBy = "Est Close Year"
            Case 105
                sGroupBy = "Actual Close Month"
            Case 106
                sGroupBy = "Actual Close Year"
            Case 107
                sGroupBy = "Lead Stage"
            Case 108
                sGroupBy = "Lead Outcome"
            Case 201
                sGroupBy = "Client"
            Case 202
                sGroupBy = "Parent Company"
            Case 203
                sGroupBy = "Project Type"
            Case 204
                sGroupBy = "Account Manager"
            Case 205
                sGroupBy = "Campaign"
            Case 206
                sGroupBy = "Division"
            Case 207
                sGroupBy = "Product"
            Case 208
                sGroupBy = "Client Type"
            Case 301
                sGroupBy = "Station"
            Case 302
                sGroupBy = "Project"
            Case 303
                sGroupBy = "Order Type"
            Case 304
                sGroupBy = "Month"
            Case 305
                sGroupBy = "Project Status"
            Case 306
                sGroupBy = "Order Number"
            Case 307
                sGroupBy = "Media Estimate"
            Case 308
                sGroupBy = "Company"
            Case Else
                sGroupBy = ""
        End Select
        Return sGroupBy
    End Function
    ''' <summary>
    ''' Returns the lowest bottom edge (Top + Height) among counted visible controls, or 0 when none
    ''' count. E.g. controls at top 0.2 height 0.3 and top 0.6 height 0.25 give 0.85.
    ''' </summary>
    Public Function GetSectionHeight(Section As Object, Optional UseLabelsOnly As Boolean = False) As Single
        Dim ctl As Object
        Dim sngHeight As Single = 0
        For Each ctl In Section.Controls
            If UseLabelsOnly Then
                ' Exact type comparison, so only controls whose type is exactly Label count here.
                If ctl.GetType = GetType(GrapeCity.ActiveReports.SectionReportModel.Label) Then
                    If ctl.Visible Then
                        If ctl.Top + ctl.Height > sngHeight Then sngHeight = ctl.Top + ctl.Height
                    End If
                End If
            Else
                ' Text boxes count only when they hold text; any other visible control counts. A
                ' control whose late-bound members throw is skipped rather than failing the
                ' measurement.
                Try
                    If ctl.Visible Then
                        If ctl.GetType = GetType(GrapeCity.ActiveReports.SectionReportModel.TextBox) Then
                            If ctl.Text.Length > 0 Then
                                If ctl.Top + ctl.Height > sngHeight Then sngHeight = ctl.Top + ctl.Height
                            End If
                        Else
                            If ctl.Top + ctl.Height > sngHeight Then sngHeight = ctl.Top + ctl.Height
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If

        Next
        Return sngHeight
    End Function

    ''' <summary>
    ''' Hides every control that accepts Visible; controls that throw are ignored. Heights and
    ''' positions are left unchanged.
    ''' </summary>
    Public Sub HideSectionControls(ByRef Section As Object)
        Dim ctl As Object
        For Each ctl In Section.Controls
            Try
                ctl.Visible = False
            Catch ex As Exception
            End Try
        Next
    End Sub
End Module
End Namespace
