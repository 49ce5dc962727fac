' Base page for report screens. Callers collect parameters with AddParam, then run a report
' through either ReportManager or a late-bound object's run method. On success, each path
' registers a script that opens the produced file through report_exec.aspx. On failure, the errors
' are added and can be read through Errors. RunReport also exposes the produced file name in
' FileName.
Imports GALTEVIO.Modules
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports GALTEVIO.Modules.Reports
Imports com.TheSilentGroup.Fluorine
Imports System.Web.Services


Namespace Global.GALTEVIO.Framework

Public Class ReportPage
	Inherits Page

	''' <summary>
	''' NameValueCollection.Add appends on a repeated key, so Params(key) then returns all of that
	''' key's values joined by commas.
	''' </summary>
	Private Params As New System.Collections.Specialized.NameValueCollection
	Public FileName As String = ""
	Public Sub AddParam(Key As String, Val As String)
		Params.Add(Key, Val)
	End Sub
	''' <summary>
	''' Returns True and sets FileName only when ReportManager reports no errors.
	''' </summary>
	Public Function RunReport(ReportName As String) As Boolean
        Dim oRM As New Modules.Reports.SourceFiles.ReportManager
        Dim key As String
        Dim keys As String()

        keys = Params.AllKeys
        For Each key In keys
            oRM.AddParam(key, Params(key))
        Next
        ' ExportType is also sent as an ordinary parameter in the loop above; here it is passed
        ' through OverrideBlank with 2 as the fallback.
        oRM.ExportType = u.OverrideBlank(Params("ExportType"), 2, "")
        Dim sFileName As String
        ' The shared CommonFilePath\report_files folder is used only when that setting is
        ' non-empty and SaveReportsLocal resolves to 0. Otherwise the site's ../report_files
        ' folder is used.
        If Len(u.GetAppSetting("CommonFilePath")) > 0 Then
            If u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
                oRM.RunReport(s, ReportName, u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & "report_files", s.UserKey)
            Else
                oRM.RunReport(s, ReportName, Server.MapPath("../report_files"), s.UserKey)
            End If
        Else
            oRM.RunReport(s, ReportName, Server.MapPath("../report_files"), s.UserKey)
        End If
        sFileName = oRM.FileName
        If oRM.ErrorCount > 0 Then
            u.ErrorAdd(oRM.Errors)
            Return False
        Else
            ' The file name's backslashes become forward slashes, so sub\a.pdf is requested as
            ' ../report_files/sub/a.pdf.
            RegisterClientScriptBlock("printing", "<script language=javascript>OpenReport('" & u.BuildLink("../reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(sFileName, "\", "/"), False) & "');</script>")
            FileName = sFileName
            Return True
        End If
	End Function

	''' <summary>
	''' Returns "" instead of Nothing when no error HTML exists.
	''' </summary>
	Public ReadOnly Property Errors() As String
		Get
			If IsNothing(u.ErrorGetHTML(False)) Then
				Return ""
			Else
				Return u.ErrorGetHTML(False)
			End If
		End Get
	End Property

    ''' <summary>
    ''' obj is late-bound and must expose run, taking the ASObject built here and returning an
    ''' ASObject with either an "errors" list of items carrying message or a "fileName".
    ''' </summary>
    Public Sub RunDORLEMEXReport(obj As Object, Optional aspxCaller As Boolean = False, Optional parentPage As System.Web.UI.Page = Nothing)
        Dim value As Object
        Dim oParams As New ASObject
        Dim ps As New ASObject
        ps("culture") = s.Culture
        ps("authentication") = u.getEncryptedAuthToken(s.UserKey, s.CompanyKey, 5, "")
        ps("aspxCaller") = aspxCaller
        ' Enumerating a NameValueCollection yields its keys, so each parameter is copied by name.
        For Each value In Params
            oParams(value) = Params.Item(value)
        Next
        oParams("exportType") = u.OverrideBlank(Params("ExportType"), 2, "")
        ps("parameters") = oParams

        Dim runReportResult As Object
        runReportResult = obj.run(ps)
        Dim res As ASObject = runReportResult
        If res.Contains("errors") Then
            For Each value In res("errors")
                u.ErrorAdd(value!message)
            Next
        Else
            Dim reportPath As String = res("fileName")
            ' When a parentPage is given, the opening script is registered on it rather than on
            ' this page.
            If parentPage IsNot Nothing Then
                parentPage.RegisterClientScriptBlock("printing", "<script language=javascript>OpenReport('" & u.BuildLink("../reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(reportPath, "\", "/"), False) & "');</script>")
            Else
                RegisterClientScriptBlock("printing", "<script language=javascript>OpenReport('" & u.BuildLink("../reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(reportPath, "\", "/"), False) & "');</script>")
            End If

        End If


    End Sub
End Class
End Namespace
