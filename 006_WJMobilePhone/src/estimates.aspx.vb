' Produces an estimate report for a mobile request. For both "view" and "getReport", setData
' fetches the estimate through Estimate.getData, copies its table into ds, keeps the first row in
' the inherited row field and then calls runReport. runReport reads LayoutKey from that row, so it
' must run after setData. Only getReport sends the resulting file name back to the client.
Imports Microsoft.VisualBasic
Imports GALTEVIO.Modules
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports
Imports Wj.Reports.DesignerReports
Imports GALTEVIO.Reports.StandardReports
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.BSD

Public Class estimates
    Inherits GALTEVIO.Framework.MobilePage

    Protected key As Long
    Public fileName As String
    Private ds As DataSet

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Me.initRequest(True) Then

            s.Load("user", userKey, False)

            key = u.OverrideBlank(parms("key"), 0, "")

            Select Case methodName
                Case "getReport"
                    getReport()
                Case "view"
                    setData()
            End Select
        End If
    End Sub

    Private Sub setData()

        Dim estimate As New GALTEVIO.Modules.Project.Estimate
        ds = New DataSet
        Dim data As ASObject
        ro.clearParams()
        ro.addParam("EstimateKey", key)
        data = DirectCast(estimate.getData(ro), com.TheSilentGroup.Fluorine.ASObject)

        ' The result holds the estimate table under data("data")("estimate"); Rows(0) requires at
        ' least one row.
        Dim dtEstimate As DataTable = DirectCast(data("data")("estimate"), DataTable)
        dtEstimate.TableName = "estimate"
        If Not dtEstimate Is Nothing Then
            ds.Tables.Add(dtEstimate.Copy)
            row = dtEstimate.Rows(0)
        End If

        runReport()
    End Sub

    Protected Sub getReport()
        setData()
        oResponse("fileName") = fileName

        sendResponse()
    End Sub

    Protected Function reportScript() As String
        ' Uses fileName, which is set only once runReport has run.
        Return "<script language=javascript>u.openReport('" & fileName & "');</script>"
    End Function

    Protected Sub runReport()
        ' The designer layout is used only when the NewLayoutDesign lab is on and the estimate has
        ' a LayoutKey above 0; otherwise the standard ProjectEstimate report runs.
        If hasLab("NewLayoutDesign") And u.OverrideBlank(row("LayoutKey"), 0, "") > 0 Then
            AddParam("estimateKey", key)
            AddParam("layoutKey", row("LayoutKey"))
            fileName = RunDORLEMEXReport(New GALTEVIO.Reports.DesignerReports.Estimate, True, Nothing)
        Else
            AddParam("EstimateKey", key)
            fileName = RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectEstimate, True, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Maps estimate type IDs 1 to 6 to display labels; any other ID gives an empty string.
    ''' </summary>
    Protected Function getEstType(ByVal EstTypeID As Integer) As String
        Dim retVal As String = ""
        Select Case EstTypeID
            Case 1
                retVal = "By Task Only"
            Case 2
                retVal = "By Task And Service"
            Case 3
                retVal = "By Task And Person"
            Case 4
                retVal = "By Service Only"
            Case 5
                retVal = "By Segment and Service"
            Case 6
                retVal = "By Project Only"
        End Select
        Return retVal
    End Function
End Class
