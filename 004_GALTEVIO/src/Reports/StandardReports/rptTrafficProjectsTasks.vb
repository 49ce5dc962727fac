' Builds a grid report of projects against tasks, with one column per task. At report start, each
' row of mdvTask adds a header label showing its TaskID and a matching detail text box, placed
' side by side to the right of the project cell. Each detail box is bound to a numbered plan-date
' field. Each detail row then fills the project cell from the project number and name. mdvTask
' must be assigned before the report runs, since ReportStart reads it directly.
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
    Partial Public Class rptTrafficProjectsTasks
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase
        ''' <summary>
        ''' Task list. Each row yields one column, and row order sets both column order and the
        ''' number suffix of the bound field.
        ''' </summary>
        Public mdvTask As DataView
        ''' <summary>
        ''' 0 binds detail columns to PlanStartN fields. Any other value binds them to
        ''' PlanCompleteN.
        ''' </summary>
        Public miPlanDateOption As Integer = 0
        ''' <summary>
        ''' When True, the project cell is kept to one line.
        ''' </summary>
        Public bExcelFile As Boolean = False

        Public Sub New()
            InitializeComponent()
            loadLanguage("{'txtPageCount':{'FR':'M','stringKey':34829,'text':'m','ES':'M','DE':'M'},'txtDatePrinted':{},'txtHeader1':{},'txtProjectLabel':{'FR':'Projet','stringKey':34830,'text':'Project','ES':'Proyecto','DE':'Projekt'},'txtCompanyName':{},'txtProject':{},'txtPageNumber':{'FR':'#','stringKey':34831,'text':'#','ES':'#','DE':'#'},'ctl':{},'txtConditions':{}}")
        End Sub

        Private Sub rptTrafficProjectsTasks_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
            Dim drv As DataRowView
            Dim i As Integer
            Dim dblStart As Double
            Dim dblWidth As Double
            Dim dblMaxWidth As Double
            Dim txt As GrapeCity.ActiveReports.SectionReportModel.TextBox

            ' Header and detail columns start at the right edge of their own box, so matching
            ' widths lines them up when both boxes share a left edge.
            txtProject.Width = txtProjectLabel.Width

            ' Right edge that the task columns are stretched to fill.
            dblMaxWidth = 10
            If mdvTask.Count > 0 Then
                ' Splits the remaining space evenly. If the project cell ends at 4 and there are 3
                ' tasks, each column is (10 - 4) / 3 = 2 wide.
                dblWidth = (dblMaxWidth - (txtProject.Left + txtProject.Width)) / mdvTask.Count
                With Me.PageHeader
                    i = 1
                    dblStart = txtProjectLabel.Left + txtProjectLabel.Width
                    For Each drv In mdvTask
                        txt = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                        ' The counter starting at 1 keeps each control name unique.
                        txt.Name = "PlanStartLabel" & i
                        txt.Text = OverrideNull(drv("TaskID"), "")
                        txt.Top = txtProjectLabel.Top
                        txt.Left = dblStart
                        txt.Width = dblWidth
                        txt.VerticalAlignment = VerticalTextAlignment.Middle
                        txt.Alignment = TextAlignment.Center
                        txt.Height = txtProjectLabel.Height
                        ' Style and borders are copied so the task headers look like the project
                        ' label.
                        txt.Style = txtProjectLabel.Style
                        txt.Border.LeftStyle = txtProjectLabel.Border.LeftStyle
                        txt.Border.RightStyle = txtProjectLabel.Border.RightStyle
                        txt.Border.TopStyle = txtProjectLabel.Border.TopStyle
                        txt.Border.BottomStyle = txtProjectLabel.Border.BottomStyle
                        txt.Border.LeftColor = txtProjectLabel.Border.LeftColor
                        txt.Border.RightColor = txtProjectLabel.Border.RightColor
                        txt.Border.TopColor = txtProjectLabel.Border.TopColor
                        txt.Border.BottomColor = txtProjectLabel.Border.BottomColor
                        .Controls.Add(txt)
                        dblStart = dblStart + dblWidth
                        i = i + 1
                    Next drv
                End With
                With Me.Detail
                    i = 1
                    dblStart = txtProject.Left + txtProject.Width
                    For Each drv In mdvTask
                        txt = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                        ' Column i reads field PlanStart i or PlanComplete i, so the data source
                        ' must supply one such field per task, in mdvTask order.
                        If miPlanDateOption = 0 Then
                            txt.Name = "PlanStart" & i
                            txt.DataField = "PlanStart" & i
                        Else
                            txt.Name = "PlanComplete" & i
                            txt.DataField = "PlanComplete" & i
                        End If
                        txt.Top = txtProject.Top
                        txt.Left = dblStart
                        txt.Width = dblWidth
                        txt.VerticalAlignment = VerticalTextAlignment.Middle
                        txt.Alignment = TextAlignment.Center
                        txt.Height = txtProject.Height
                        ' Formats the bound value as a short date.
                        txt.OutputFormat = "d"
                        txt.Style = txtProject.Style
                        .Controls.Add(txt)
                        dblStart = dblStart + dblWidth
                        i = i + 1
                    Next drv
                End With
            End If
        End Sub

        Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
            ' Joining both parts tests whether either is non-empty. A row with neither stays blank
            ' instead of showing a bare " - ". Number "12 " with an empty name gives "12 - ".
            If OverrideNull(Me.Fields("ProjectNumber").Value, "") & OverrideNull(Me.Fields("ProjectName").Value, "") <> "" Then
                Me.txtProject.Text = Trim(OverrideNull(Me.Fields("ProjectNumber").Value, "")) & " - " & OverrideNull(Me.Fields("ProjectName").Value, "")
            Else
                Me.txtProject.Text = ""
            End If
            If bExcelFile = True Then
                Me.txtProject.WrapMode = WrapMode.NoWrap
            End If

        End Sub
    End Class
End Namespace
