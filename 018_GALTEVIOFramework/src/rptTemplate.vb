' Provides a blank Letter-sized ActiveReports layout with zero-height bands and a tiny detail
' band, configured through public fields set before the run. On ReportStart, the titles and
' alignments are handed to setLayout. On each detail row's Format, text boxes are bolded by a flag
' column and the first column is indented by a level column. For Excel export, text box values are
' also rewritten.
Imports System.Drawing.Printing
Imports DataDynamics.ActiveReports
Imports DDCssLib
Imports GALTEVIO.Framework.Reports

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class rptTemplate
    Inherits ActiveReportBase

    Friend WithEvents Detail1 As DataDynamics.ActiveReports.Detail
    Friend WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
    Friend WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter
    Friend WithEvents ReportHeader1 As DataDynamics.ActiveReports.ReportHeader
    Friend WithEvents ReportFooter1 As DataDynamics.ActiveReports.ReportFooter
    Public title As String = ""
    Public title2 As String = ""
    Public titleAlignment As Short = 0
    Public titleAlignment2 As Short = 0
    Public levelField As String = ""
    Public boldField As String = ""
    ''' <summary>
    ''' A row is bold when the boldField column value, after u.OverrideNull, equals this string.
    ''' </summary>
    Public boldValue As String = "1"
    Public firstColumnDataField As String = ""
    ''' <summary>
    ''' Indent per level in inches, so level 3 gives 0.3.
    ''' </summary>
    Public indentAmount As Decimal = 0.1D
    Public exportTypeExcel As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'ActiveReport overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptTemplate))
        Me.PageHeader1 = New DataDynamics.ActiveReports.PageHeader()
        Me.Detail1 = New DataDynamics.ActiveReports.Detail()
        Me.PageFooter1 = New DataDynamics.ActiveReports.PageFooter()
        Me.ReportHeader1 = New DataDynamics.ActiveReports.ReportHeader()
        Me.ReportFooter1 = New DataDynamics.ActiveReports.ReportFooter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.CanShrink = True
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Height = 0.01041667!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0.0!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'rptTemplate
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-size:" & _
                    " 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))

        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub rptTemplate_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' Runs once before any rows, so the title fields must be assigned before the report
        ' starts.
        setLayout(Me, title, titleAlignment, title2, titleAlignment2)
    End Sub

    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format
        Dim c As Object
        If boldField.Length > 0 Then
            Dim bold As Boolean = False
            If u.OverrideNull(Fields(boldField).Value) = boldValue Then
                bold = True
            End If
            ' Every text box is set to bold or normal explicitly, because the same controls are
            ' reused for each row and a previous row's bold would otherwise carry over.
            For Each c In Detail1.Controls
                If TypeOf (c) Is DataDynamics.ActiveReports.TextBox Then
                    If bold Then
                        addControlStyle(c, "font-weight", "bold")
                    Else
                        addControlStyle(c, "font-weight", "normal")
                    End If
                End If
            Next
        End If
        If levelField.Length > 0 And firstColumnDataField.Length > 0 Then
            Dim indent As Single
            For Each c In Detail1.Controls
                If TypeOf (c) Is DataDynamics.ActiveReports.TextBox Then
                    ' Only the text box named "txt" followed by firstColumnDataField is shifted.
                    If c.Name = "txt" & firstColumnDataField Then
                        indent = u.OverrideNull(Fields(levelField).Value, 0, 2) * indentAmount
                        ' The right edge is kept fixed by computing the width from the current
                        ' Left before moving it. Left 0, width 2 and level 3 give indent 0.3,
                        ' width 1.7 and left 0.3, and later rows keep the same right edge.
                        c.Width = c.Left + c.Width - indent
                        c.Left = indent
                    End If
                End If
            Next
        End If
        ' For Excel, M/d/yyyy boxes are converted by u.ToLocalDate with culture. Other boxes have
        ' CR-LF pairs replaced by two spaces.
        If exportTypeExcel Then
            For Each c In Detail1.Controls
                If TypeOf (c) Is DataDynamics.ActiveReports.TextBox Then
                    Dim str As String = u.OverrideBlank(c.value)
                    If c.OutputFormat = "M/d/yyyy" Then
                        str = u.ToLocalDate(str, culture)
                        c.value = str
                    Else
                        str = str.Replace(vbCrLf, "  ")
                        c.value = str
                    End If
                End If
            Next
        End If
    End Sub

End Class
