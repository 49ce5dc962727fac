Imports System
Imports System.Data
Imports System.Web
Imports GALTEVIO.Framework.Report
Imports com.TheSilentGroup.Fluorine

Namespace Reports
''' <summary>
''' Base for the reports. A derived class calls initReport first, fills rpt and reportName, and then
''' calls either runReport or runOnly followed by exportOnly. Results and errors go back through
''' response and appendError.
''' </summary>
Public MustInherit Class StandardReportBase
	Inherits RemoteObjectHandler

    Private _conditions As String = ""
    Protected runMgr As ReportRunManager
    Protected rpt As Object
    Protected dv As DataView
    Protected reportName As String = ""
    Protected reportExportType As ReportRunManager.exportType = ReportRunManager.exportType.PDF
    ''' <summary>
    ''' This holds 1033 until initReport replaces it with the passed or stored culture.
    ''' </summary>
    Protected culture As Integer = 1033
    Protected folderNameSalt As String = ""

    ' Derived class *MUST* implement the RUN method
    MustOverride Function run(request As ASObject) As ASObject

	Protected ReadOnly Property conditions() As String
		Get
			Return _conditions
		End Get

	End Property

	Public Sub runReport()
		Dim ex As Exception
		'  attempt to run the report
		Try
            ' A blank exportType falls back to 2. EXCEL_BUILDER is not run here, so its output is
            ' produced later by the export step.
            reportExportType = OverrideBlank(parms.Item("exportType"), CLng(2), "")


            'Note: in this case we export here so the report document can be used to export the binary data in rptMulti pickup in rptDonwload
            '          VBScript files can only transfer data in real types and not objects so if we do this later we will have to export it twice
            ' We want to leave CSV Parms export to export at once so we can selectively put blank columns in.
            If reportExportType <> ReportRunManager.exportType.EXCEL_BUILDER Then
                runMgr.run(rpt, reportExportType)
            End If
        Catch ex
            'Seeing a lot of font errors coming in more often.  Added check for font error
            '			try to run the report, but change the font
            If (OverrideBlank(ex.Message).ToLower.IndexOf("font") >= 0) Then
                ' Font failures get one retry with font replacement turned on. Any other failure
                ' is reported as is.
                appendWarning("An error occurred with a font on this report. The report will be run with Arial font.")
                Try
                    ' The type is read again here because the first attempt may have thrown before
                    ' it was assigned.
                    reportExportType = OverrideBlank(parms.Item("exportType"), CLng(2), "")


                    'Note: in this case we export here so the report document can be used to export the binary data in rptMulti pickup in rptDonwload
                    '          VBScript files can only transfer data in real types and not objects so if we do this later we will have to export it twice
                    ' We want to leave CSV Parms export to export at once so we can selectively put blank columns in.
                    If reportExportType <> ReportRunManager.exportType.EXCEL_BUILDER Then
                        runMgr.run(rpt, reportExportType, True) ' Do Font Replacement
                    End If
                Catch ex1 As Exception
                    ' This reports the first exception, not the retry's, so the message still
                    ' names the original font problem.
                    appendError("Error Running Report " + ex.Message + " " + ex.StackTrace)
                End Try
            Else
                appendError("Error Running Report " + ex.Message + " " + ex.StackTrace)
            End If
        End Try

        ' Nothing is exported once any error has been recorded, so no file name or link is
        ' returned.
        If Not errorsExist Then


            ' Set the report culture
            Dim changeCulture As New System.Globalization.CultureInfo(culture)
            ' The culture is switched only for the export, so formats and names in the file follow
            ' the user's culture. It is then put back to 1033.
            System.Threading.Thread.CurrentThread.CurrentCulture = changeCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = changeCulture

            Try
            ' export the report
            response.Item("fileName") = runMgr.exportReport(rpt, reportName, reportExportType)

            If reportExportType = ReportRunManager.exportType.PDF Then
                ' Only PDF goes through report_exec.aspx, with a path relative to the reports
                ' folder. Backslashes become slashes so the path works in a URL, e.g. "a\b.pdf"
                ' becomes "a/b.pdf".
                response.Item("fileQS") = BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(response.Item("fileName"), "\", "/"))
            Else
                response.Item("fileQS") = "report_files/" & Replace(response.Item("fileName"), "\", "/")
            End If

            ' This tells the caller which base folder the returned file path is relative to.
            response.Item("useCommonFilePath") = runMgr.useCommonFilePath

            Finally
            '  reset the culture code
            Dim resetCulture As New System.Globalization.CultureInfo(1033)
            System.Threading.Thread.CurrentThread.CurrentCulture = resetCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = resetCulture
            End Try
        End If
    End Sub

	''' <summary>
	''' This always runs as PDF, whatever exportType says. When no report is given, rpt is used.
	''' </summary>
	Public Sub runOnly(Optional ByVal rptToRun As Object = Nothing)
		Dim ex As Exception

        If (rptToRun Is Nothing) Then
            rptToRun = rpt
        End If

        '  attempt to run the report
        Try
            runMgr.run(rptToRun, ReportRunManager.exportType.PDF)
		Catch ex
			appendError("Error Running Report " + ex.Message + " " + ex.StackTrace)
		End Try

	End Sub

	''' <summary>
	''' Export half of the split flow, to be called after runOnly. Unlike runReport, it does not
	''' switch the culture.
	''' </summary>
	Public Sub exportOnly()

		If Not errorsExist Then
            reportExportType = OverrideBlank(parms.Item("exportType"), CLng(2), "")


            ' export the report - this handles CSV or EXCEL Output now that we run it first
            response.Item("fileName") = runMgr.exportReport(rpt, reportName, reportExportType)

            If reportExportType = ReportRunManager.exportType.PDF Then
                response.Item("fileQS") = BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(response.Item("fileName"), "\", "/"))
            Else
                response.Item("fileQS") = "report_files/" & Replace(response.Item("fileName"), "\", "/")
            End If

            response.Item("useCommonFilePath") = runMgr.useCommonFilePath

		End If

	End Sub


    ''' <summary>
    ''' This must succeed before anything else uses runMgr. Any exception returns False, and runMgr
    ''' may then be left unset.
    ''' </summary>
    Protected Overridable Function initReport(request As ASObject, Optional ByVal aspxCaller As Boolean = False) As Boolean

        If Not initRequest(request, True) Then Return False

        Try
            ' A culture of -1 means none was passed, so the company's style setting is used
            ' instead.
            culture = OverrideBlank(parms.Item("culture"), -1, "")
            Dim tz As Long = -1
            If culture = -1 Then
                Dim dbs As New DBSession
                dbs.Load("style", companyKey)
                culture = dbs.Culture
            End If
            ' The time zone follows the same rule, but it falls back to the user's setting rather
            ' than the company's.
            tz = OverrideBlank(parms.Item("timeZoneIndex"), -1, "")
            If tz = -1 Then
                Dim dbs As New DBSession
                dbs.Load("user", userKey)
                tz = dbs.TimeZoneIndex
            End If

            runMgr = New ReportRunManager
            runMgr.initReport(companyKey, userKey, culture, tz, aspxCaller, folderNameSalt)
            initReport = True

        Catch
            initReport = False
        End Try

    End Function


	''' <summary>
	''' Maps a group-by code to a data field name. Codes come in ranges: 1-10, 101-108, 201-208 and
	''' 301-314. Several codes share a field, e.g. 5, 102 and 204 all give AccountManagerName. An
	''' unknown code returns "".
	''' </summary>
	Protected Function GroupByField(ByVal groupByIn As Integer) As String
        Dim retVal As String

        Select Case groupByIn
            Case 1   '	 Office"
                retVal = "OfficeName"
            Case 2   '	 Department"
                retVal = "DepartmentName"
            Case 3   '	 Staff Person"
                retVal = "UserName"
            Case 4   '	 Client"
                retVal = "CompanyName"
            Case 5   '	 Account Manager"
                retVal = "AccountManagerName"
            Case 6   '	 Service Code"
                retVal = "ServiceCode"
            Case 7   '	 Service"
                retVal = "ServiceDescription"
            Case 8   '	 Year"
                retVal = "WorkYear"
            Case 9   '	 Month"
                retVal = "WorkMonth"
            Case 10 ' "Agency Order Number"
                retVal = "AccountName"
            Case 101   '	 Project Type"
                retVal = "ProjectTypeName"
            Case 102   '	 Account Manager"
                retVal = "AccountManagerName"
            Case 103   '	 Est Close Month"
                retVal = "EstCloseMonth"
            Case 104   '	 Est Close Year"
                retVal = "EstCloseYear"
            Case 105   '	 Actual Close Month"
                retVal = "ActualCloseMonth"
            Case 106   '	 Actual Close Year"
                retVal = "ActualCloseYear"
            Case 107   '	Lead Stage
                retVal = "LeadStageName"
            Case 108   '	Lead Outcome
                retVal = "LeadOutcome"
            Case 201   '	 Client"
                retVal = "CompanyName"
            Case 202   '	 Parent Company"
                retVal = "ParentCompanyName"
            Case 203   '	 Project Type"
                retVal = "ProjectTypeName"
            Case 204   '	 Account Manager"
                retVal = "AccountManagerName"
            Case 205   '	 Campaign"
                retVal = "CampaignName"
            Case 206   '	 Division"
                retVal = "DivisionName"
            Case 207   '	 Product"
                retVal = "ProductName"
            Case 208   '	 Client Type"
                retVal = "CompanyTypeName"
            Case 301   '     Station
                retVal = "StationName"
            Case 302   '     Project
                retVal = "ProjectName"
            Case 303   '     Type
                retVal = "TransactionType"
            Case 304   '     Month
                retVal = "TransactionMonth"
            Case 305   '     Status
                retVal = "ProjectStatus"
            Case 306   '     Order
                retVal = "PurchaseOrderNumber"
            Case 307   '     Media Estimate
                retVal = "EstimateName"
            Case 308   '	 GL Company"
                retVal = "GLCompanyName"
            Case 309   '     Invoice Number
                retVal = "InvoiceNumber"
            Case 310   '     Task ID
                retVal = "TaskID"
            Case 311   '     Weekly
                retVal = "WeekOfDate"
            Case 312   '     Title
                retVal = "TitleName"
            Case 313    '	 Media Market"
                retVal = "MarketName"
            Case 314   '	 Order Line
                retVal = "ItemName"
            Case Else '  (should not be here)
                retVal = ""
        End Select

        Return retVal

    End Function


    ''' <summary>
    ''' The label table covers fewer codes than GroupByField. Codes 309, 310, 312 and 314 return ""
    ''' here even though they have a field.
    ''' </summary>
    Protected Function GroupByFieldDisplayName(ByVal groupByIn As Integer) As String
        Dim retVal As String

        Select Case groupByIn
            Case 1   '	 Office"
                retVal = "Office"
            Case 2   '	 Department"
                retVal = "Department"
            Case 3   '	 Staff Person"
                retVal = "Staff Person"
            Case 4   '	 Client"
                retVal = "Client"
            Case 5   '	 Account Manager"
                retVal = "Account Manager"
            Case 6   '	 Service Code"
                retVal = "Service Code"
            Case 7   '	 Service"
                retVal = "Service"
            Case 8   '	 Year"
                retVal = "Year"
            Case 9   '	 Month"
                retVal = "Month"
            Case 10 ' "Agency Order Number"
                retVal = "AccountName"
            Case 101   '	 Project Type"
                retVal = "Project Type"
            Case 102   '	 Account Manager"
                retVal = "Account Manager"
            Case 103   '	 Est Close Month"
                retVal = "Est Close Month"
            Case 104   '	 Est Close Year"
                retVal = "Est Close Year"
            Case 105   '	 Actual Close Month"
                retVal = "Actual Close Month"
            Case 106   '	 Actual Close Year"
                retVal = "Actual Close Year"
            Case 107   '	Lead Stage
                retVal = "Lead Stage"
            Case 108   '	Lead Outcome
                retVal = "Lead Outcome"
            Case 201   '	 Client"
                retVal = "Client"
            Case 202   '	 Parent Company"
                retVal = "Parent Company"
            Case 203   '	 Project Type"
                retVal = "Project Type"
            Case 204   '	 Account Manager"
                retVal = "Account Manager"
            Case 205   '	 Campaign"
                retVal = "Campaign"
            Case 206   '	 Division"
                retVal = "Division"
            Case 207   '	 Product"
                retVal = "Product"
            Case 208   '	 Client Type"
                retVal = "Client Type"
            Case 301   '     Station
                retVal = "Station"
            Case 302   '     Project
                retVal = "Project"
            Case 303   '     Type
                retVal = "Order Type"
            Case 304   '     Month
                retVal = "Month"
            Case 305   '     Status
                retVal = "Project Status"
            Case 306   '     Order
                retVal = "Order Number"
            Case 307   '     Media Estimate
                retVal = "Media Estimate"
            Case 308   '	 Company"
                retVal = "Company"
            Case 311   '     Weekly
                retVal = "Weekly"
            Case 313    '	 Media Market"
                retVal = "Media Market"
            Case Else '  (should not be here)
                retVal = ""
        End Select

        Return retVal

    End Function


    ''' <summary>
    ''' This returns Nothing when initReport has not set runMgr or when no preferences are loaded.
    ''' </summary>
    Protected Function getPreference(ByVal item As String) As String
        Dim valOut As String

        If runMgr IsNot Nothing AndAlso runMgr.preferences IsNot Nothing Then
            valOut = OverrideNull(runMgr.preferences.Item(item))
        End If

        Return valOut
    End Function

    ' Adds to or Sets the Conditions string
	Protected Sub addCondition(ByVal value As String)
		' The separator goes only between items, so adding "A" then "B" gives "A, B".
		If conditions.Length > 0 Then _conditions = _conditions + ", "
		_conditions = _conditions + value
	End Sub
	''' <summary>
	''' This replaces the whole list, including anything added before.
	''' </summary>
	Protected Sub setCondition(ByVal value As String)
		_conditions = value
	End Sub

    ''' <summary>
    ''' Returns the direct children only, one level down, as a comma list such as "12,15". It
    ''' returns "" when there are none.
    ''' </summary>
    Protected Function GetChildCompanyKeys(ByVal lParentCompanyKey As Long) As String
        Dim strSQL As String
        Dim drvChildren As DataView
        Dim drv As DataRowView
        Dim strChildCompanyKeys As String

        strChildCompanyKeys = ""
        strSQL = "SELECT CompanyKey FROM tCompany (NOLOCK) WHERE ParentCompanyKey = " & lParentCompanyKey

        ' This clears any parameters left on the shared db object by an earlier call.
        db.RemoveParameters() ' Make sure we start with no parms.
        drvChildren = db.ExecuteDataView(CommandType.Text, strSQL)
        For Each drv In drvChildren
            If strChildCompanyKeys.Length = 0 Then
                strChildCompanyKeys = drv("CompanyKey")
            Else
                strChildCompanyKeys &= "," & drv("CompanyKey")
            End If
        Next
        Return strChildCompanyKeys
    End Function

    ' Formats the displayable Day/Date value and returns it.
	Protected Function FormatDayDate(ByVal dte As Object) As String
        If ValueExists(dte) Then
            Return Format(dte, "ddd d-MMM")
        Else
            Return ""
        End If

	End Function

    ''' <summary>
    ''' The preference is read from the user's owner company when there is one, otherwise from the
    ''' user's own company. A NULL counts as 0, and only the value 1 returns True.
    ''' </summary>
    Protected Function restrictToGLCompany() As Boolean

        Dim strSQL As String = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        strSQL &= " from tUser u (nolock) "
        strSQL &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        strSQL &= " Where u.UserKey = " & userKey
        db.RemoveParameters() ' Make sure we start with no parms.
        Dim RestrictToGLCompanyValue As Integer = db.ExecScalar(CommandType.Text, strSQL)
        If RestrictToGLCompanyValue = 1 Then
            Return True
        Else
            Return False
        End If


    End Function

End Class
End Namespace
