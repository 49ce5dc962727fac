' Shared helpers for section reports: they format dates and addresses as display strings,
' translate numeric group-by keys to column names and to heading labels, load a company's report
' logo into a picture control, and measure or hide a section's controls. The functions hold no
' state apart from the one Utilities instance they all use for null checks, app settings, paths
' and file tests. GetSectionHeight and HideSectionControls reach a section's controls through late
' binding, so any section whose controls expose Visible, Top and Height works with them.
Option Explicit On
Imports GALTEVIO.Framework

Namespace Reports.Framework

    Public Module Common

        ''' <summary>
        ''' One Utilities instance, shared by every function in the module.
        ''' </summary>
        Private u As New Utilities

        Public Function FormatDayDate(ByVal dte As Object) As String
            'format day-date by day of week and month name
            If u.ValueExists(dte) Then
                ' Gives the abbreviated weekday, the day without a leading zero and the
                ' abbreviated month, so a Tuesday 5 March gives "Tue 5-Mar" under an English
                ' culture.
                Return Format(dte, "ddd d-MMM")
            Else
                ' Any value that u.ValueExists rejects gives an empty string, so the field prints
                ' blank.
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Loads the company's report logo into ctlImage and returns whether it is shown. When no
        ''' logo name is stored or the file is missing, the control is hidden and its height is set
        ''' to zero, so it takes no space in the header.
        ''' </summary>
        Public Function SetImage(ByRef ctlImage As GrapeCity.ActiveReports.SectionReportModel.Picture,
                                 ByVal lCompanyKey As Long,
                                 Optional ByVal ResizeImage As Boolean = False) As Boolean
            'set logo for header
            Dim sImagePath, sLogoIn As String
            Dim drPic As DataRow

            With New DAL
                .RemoveParameters()
                ' The key is sent as SqlDbType.Int, so the Long value must fit in 32 bits.
                .AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)

                drPic = .ExecuteDataRow("sptPreferenceGetPhotos")
                ' drPic is read only when Populated is set. Otherwise, or when ReportLogo is null,
                ' sLogoIn stays empty and the logo is hidden below.
                If .Populated Then
                    'name of file of master logo
                    sLogoIn = u.OverrideNull(drPic("ReportLogo"), "")
                Else
                    sLogoIn = ""
                End If
            End With

            'path to logos
            If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" And u.isRequestFromPlatinum Then
                ' A development install answering a Platinum request starts from the current
                ' request folder; every other case starts from the parent folder.
                sImagePath = Web.HttpContext.Current.Server.MapPath(".")
            Else
                sImagePath = Web.HttpContext.Current.Server.MapPath("../")
            End If
            ' The folder returned by u.LogoPath is joined to the file name by plain concatenation,
            ' so it has to end with a separator.
            sImagePath = u.LogoPath(sImagePath, "")

            If Len(sLogoIn) > 0 Then
                If u.FileExists(sImagePath & sLogoIn) Then
                    ctlImage.Image = System.Drawing.Image.FromFile(sImagePath & sLogoIn)
                    If ResizeImage Then
                        ' Dividing pixels by dots per inch gives the printed size in inches. A 300
                        ' by 150 pixel logo at 96 dpi becomes 3.125 by 1.5625 inches.
                        ctlImage.Height = ctlImage.Image.Height / ctlImage.Image.VerticalResolution
                        ctlImage.Width = ctlImage.Image.Width / ctlImage.Image.HorizontalResolution
                    End If
                    ctlImage.Visible = True
                    ' Clip with top-left alignment draws the image at its natural size from the
                    ' corner. Without ResizeImage, a control smaller than the image shows only the
                    ' image's top-left part.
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

        ''' <summary>
        ''' Builds a multi-line address: each non-blank street line is followed by a newline, then
        ''' city, state and zip share one line, then the country goes on its own line. No argument
        ''' may be Nothing, because each is converted with ToString; DBNull converts to an empty
        ''' string.
        ''' </summary>
        Public Function FormatAddress(ByVal sAddr1 As Object,
                                      ByVal sAddr2 As Object,
                                      ByVal sAddr3 As Object,
                                      ByVal sCity As Object,
                                      ByVal sState As Object,
                                      ByVal SZip As Object,
                                      Optional ByVal sCountry As Object = "") As String
            'format an address.  Typically from GALTEVIO.Framework.vb\GetCompanyInfo
            Dim sAddress As String = ""
            If Len(sAddr1.ToString.Trim) > 0 Then
                sAddress = sAddr1.ToString.Trim & vbNewLine
            End If
            If Len(sAddr2.ToString.Trim) > 0 Then
                sAddress = sAddress & sAddr2.ToString.Trim & vbNewLine
            End If
            If Len(sAddr3.ToString.Trim) > 0 Then
                sAddress = sAddress & sAddr3.ToString.Trim & vbNewLine
            End If
            sAddress = sAddress & sCity.ToString.Trim
            ' The comma appears only when state or zip has text, but the space between them is
            ' always added. "Springfield", "IL", "62701" gives "Springfield, IL 62701", while a
            ' blank state and zip leave "Springfield " with a trailing space.
            If Len(sState.ToString.Trim & SZip.ToString.Trim) > 0 Then
                sAddress = sAddress & ", "
            End If
            sAddress = sAddress & sState.ToString.Trim & " " & SZip.ToString.Trim
            ' The country is appended untrimmed, so a value made only of spaces still adds a line.
            If sCountry.ToString.Length > 0 Then
                sAddress = sAddress & vbNewLine & sCountry
            End If

            Return sAddress
        End Function

        ''' <summary>
        ''' Maps a group-by key to the data column used for grouping. Keys come in the blocks 1 to
        ''' 10, 101 to 108, 201 to 208 and 301 to 308, and any other key returns an empty string.
        ''' Several keys share a column: 5, 102 and 204 all give AccountManagerName. The keys must
        ''' stay in step with GroupByFieldDisplayName.
        ''' </summary>
        Public Function GroupByField(ByVal lGroupBy As Integer) As String
            'translate group field keys from Spot Cable/Radio ordering to entity names
            Dim sField As String

            Select Case lGroupBy
                Case 1
                    sField = "OfficeName"
                Case 2
                    sField = "DepartmentName"
                Case 3
                    sField = "UserName"
                Case 4
                    sField = "CompanyName"
                Case 5
                    sField = "AccountManagerName"
                Case 6
                    sField = "ServiceCode"
                Case 7
                    sField = "ServiceDescription"
                Case 8
                    sField = "WorkYear"
                Case 9
                    sField = "WorkMonth"
                Case 10
                    sField = "AccountName"
                Case 101
                    sField = "ProjectTypeName"
                Case 102
                    sField = "AccountManagerName"
                Case 103
                    sField = "EstCloseMonth"
                Case 104
                    sField = "EstCloseYear"
                Case 105
                    sField = "ActualCloseMonth"
                Case 106
                    sField = "ActualCloseYear"
                Case 107
                    sField = "LeadStageName"
                Case 108
                    sField = "LeadOutcome"
                Case 201
                    sField = "CompanyName"
                Case 202
                    sField = "ParentCompanyName"
                Case 203
                    sField = "ProjectTypeName"
                Case 204
                    sField = "AccountManagerName"
                Case 205
                    sField = "CampaignName"
                Case 206
                    sField = "DivisionName"
                Case 207
                    sField = "ProductName"
                Case 208
                    sField = "CompanyTypeName"
                Case 301
                    sField = "StationName"
                Case 302
                    sField = "ProjectName"
                Case 303
                    sField = "TransactionType"
                Case 304
                    sField = "TransactionMonth"
                Case 305
                    sField = "ProjectStatus"
                Case 306
                    sField = "PurchaseOrderNumber"
                Case 307
                    sField = "EstimateName"
                Case 308
                    sField = "GLCompanyName"
                Case Else
                    sField = ""

            End Select

            Return sField
        End Function

        ''' <summary>
        ''' Takes the same keys as GroupByField but returns heading labels. Different columns can
        ''' share a label: 9 and 304 both give "Month". Key 10 returns the column name itself.
        ''' </summary>
        Public Function GroupByFieldDisplayName(ByVal lGroupBy As Integer) As String
            'translate group field keys from Spot Cable/Radio ordering to display names
            'special case: some of the field names changed from 6.3 release to 6.4
            Dim sField As String

            Select Case lGroupBy
                Case 1
                    sField = "Office"
                Case 2
                    sField = "Department"
                Case 3
                    sField = "Staff Person"
                Case 4
                    sField = "Client"
                Case 5
                    sField = "Account Manager"
                Case 6
                    sField = "Service Code"
                Case 7
                    sField = "Service"
                Case 8
                    sField = "Year"
                Case 9
                    sField = "Month"
                Case 10
                    sField = "AccountName" 'changed 3.5.11 from "Account"
                Case 101
                    sField = "Project Type"
                Case 102
                    sField = "Account Manager"
                Case 103
                    sField = "Est Close Month"
                Case 104
                    sField = "Est Close Year"
                Case 105
                    sField = "Actual Close Month"
                Case 106
                    sField = "Actual Close Year"
                Case 107
                    sField = "Lead Stage"
                Case 108
                    sField = "Lead Outcome"
                Case 201
                    sField = "Client"
                Case 202
                    sField = "Parent Company"
                Case 203
                    sField = "Project Type"
                Case 204
                    sField = "Account Manager"
                Case 205
                    sField = "Campaign"
                Case 206
                    sField = "Division"
                Case 207
                    sField = "Product"
                Case 208
                    sField = "Client Type"
                Case 301
                    sField = "Station"
                Case 302
                    sField = "Project" 'changed from "Estimate"
                Case 303
                    sField = "Order Type" 'changed from "Transaction Type"
                Case 304
                    sField = "Month"
                Case 305
                    sField = "Project Status"
                Case 306
                    sField = "Order Number"
                Case 307
                    sField = "Media Estimate"
                Case 308
                    sField = "Company"
                Case Else
                    sField = ""
            End Select

            Return sField
        End Function

        ''' <summary>
        ''' Returns the lowest bottom edge, Top plus Height, among the controls that count, or 0
        ''' when none count.
        ''' </summary>
        Public Function GetSectionHeight(ByVal Section As Object,
                                         Optional ByVal UseLabelsOnly As Boolean = False) As Single
            'calculating section height and CanGrow are too unreliable.
            'So, for groups, traverse the controls collection to measure height
            'dynamically
            'useLabelsOnly is for Proposals.  The logo breaks the top measurement
            Dim iHeight As Single = 0
            Dim c As Object

            For Each c In Section.Controls
                ' In label-only mode only visible controls of exactly the Label type count, so
                ' pictures and text boxes cannot change the result.
                If UseLabelsOnly Then
                    If c.GetType Is GetType(GrapeCity.ActiveReports.SectionReportModel.Label) Then
                        If c.Visible Then
                            If c.Top + c.Height > iHeight Then
                                iHeight = c.Top + c.Height
                            End If
                        End If
                    End If
                Else
                    ' Here every visible control counts, except that a TextBox counts only when it
                    ' holds text. A label at Top 0.1 with Height 0.2 and a filled text box at Top
                    ' 0.25 with Height 0.2 give 0.45. Controls whose late-bound members throw are
                    ' skipped.
                    Try
                        If c.Visible Then
                            If c.GetType Is GetType(GrapeCity.ActiveReports.SectionReportModel.TextBox) Then
                                If c.Text.Length > 0 Then
                                    If c.Top + c.Height > iHeight Then
                                        iHeight = c.Top + c.Height
                                    End If
                                End If
                            Else
                                If c.Top + c.Height > iHeight Then
                                    iHeight = c.Top + c.Height
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        'do nothing with the exception
                    End Try
                End If
            Next

            Return iHeight
        End Function

        ''' <summary>
        ''' Sets Visible to False on each control. Because each control has its own Try, the loop
        ''' carries on past any control that throws.
        ''' </summary>
        Public Sub HideSectionControls(ByRef Section As Object)
            'loop through section controls to hide labels and text boxes
            'typically used for on page format event of group header sections

            Dim cControl As Object
            For Each cControl In Section.Controls
                Try
                    cControl.Visible = False
                Catch ex As Exception
                    'non-visible control (Line, Shape)
                End Try
            Next

        End Sub

    End Module

End Namespace
