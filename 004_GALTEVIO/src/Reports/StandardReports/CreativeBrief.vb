' Builds the creative brief report for one project. Once request setup succeeds it picks one of
' two report layouts, depending on whether the user loaded from userKey has the kgpcreativebrief
' customization. It fills the layout from sptProjectCreativeBriefGet keyed by ProjectKey and
' renders it only when no error was recorded.
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
Public Class CreativeBrief
    Inherits StandardReportBase

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not Me.initReport(request) Then Return Me.response
        Dim s As DBSession
        s = New DBSession
        s.Load("user", Me.userKey, False)

        Me.reportName = "CreativeBrief"
        If s.HasCustomization("kgpcreativebrief") Then
            Me.rpt = New rptCreativeBriefSELREVAN
        Else
            Me.rpt = New rptCreativeBrief
        End If

        ' Parameters are cleared first so the procedure call carries only @ProjectKey.
        Me.d.RemoveParameters(False)
        Me.d.AddParameter("@ProjectKey", Me.parms.Item("ProjectKey"), 0, 0)
        Me.dv = Me.d.ExecuteDataView("sptProjectCreativeBriefGet")
        If Me.d.Populated Then
            Me.rpt.DataSource = Me.dv
        Else
            Me.appendError("No Data Found", "row", "", "")
        End If

        If Not Me.errorsExist Then Me.runReport()
        Me.setEndTime()
        Return Me.response
    End Function
End Class
End Namespace
