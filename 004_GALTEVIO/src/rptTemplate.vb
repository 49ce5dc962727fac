' Formats each detail row of a section report as it renders, driven by public fields set before
' the report runs. ReportStart passes the titles, alignments and logo to setLayout. Detail1_Format
' then may bold the row's text boxes and indent the first-column text box by a level field. For
' Excel output it also turns date strings into Date values and flattens line breaks in other text.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Utilities

Partial Public Class rptTemplate
    Inherits ActiveReportBase

    Public title As String = ""
    Public title2 As String = ""
    Public titleAlignment As Short = 0
    Public titleAlignment2 As Short = 0
    Public levelField As String = ""
    ''' <summary>
    ''' Row will be bolded if boldField = boldValue
    ''' </summary>
    ''' <remarks></remarks>
    Public boldField As String = ""
    Public boldValue As String = "1"
    Public firstColumnDataField As String = ""
    Public indentAmount As Decimal = 0.1
    Public exportTypeExcel As Boolean = False
    Public numberFormat As String = ""
    Public glCompanyLogo As String = ""

    Private Sub rptTemplate_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        setLayout(Me, title, titleAlignment, title2, titleAlignment2, , glCompanyLogo)
    End Sub
    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format

        ' Every text box is set either bold or normal, so a bold row does not leave its style on
        ' the controls that render the next row.
        If boldField.Length > 0 Then
            Dim bold As Boolean = False
            ' The comparison is on strings, so the bold field's value must equal boldValue
            ' exactly, which is "1" by default.
            If OverrideNull(Me.Fields(boldField).Value) = boldValue Then
                bold = True
            End If

            For Each control In Detail1.Controls
                If TypeOf (control) Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                    If bold Then
                        addControlStyle(control, "font-weight", "bold")
                    Else
                        addControlStyle(control, "font-weight", "normal")
                    End If
                End If
            Next
        End If
        If levelField.Length > 0 And firstColumnDataField.Length > 0 Then
            'indent the level 1 fields
            For Each control In Detail1.Controls
                If TypeOf (control) Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                    If control.Name = "txt" & firstColumnDataField Then
                        Dim newLeft As Single = OverrideNull(Me.Fields(levelField).Value, 0, 2) * CType(indentAmount, Double)
                        Dim oldLeft As Single = control.Left
                        control.Left = newLeft
                        ' Width shrinks by the amount Left grows, so the right edge stays fixed.
                        ' With level 2 and indent 0.1, a box at 0 moves to 0.2 and loses 0.2 of
                        ' width. A later level 0 row moves it back and restores that width.
                        control.Width -= newLeft - oldLeft
                    End If
                End If
            Next
        End If

        If exportTypeExcel Then
            For Each control In Detail1.Controls
                If TypeOf (control) Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                    Dim v As String = OverrideBlank(control.value)
                    Select Case (OverrideBlank(control.OutputFormat))
                        ' Date strings become Date values so the spreadsheet receives dates rather
                        ' than text.
                        Case "t"

                            If IsDate(v) Then
                                control.Value = CDate(v)
                            End If
                        Case "M/d/yyyy", "d", "dd/MM/yyyy", "dd.MM.yyyy"
                            If IsDate(v) Then
                                v = ToLocalDate(v, culture)
                                control.Value = CDate(v)
                            End If
                        ' This text must match OutputFormat exactly, including its leading space.
                        Case " M/d/yyyy h:mm tt"
                            v = ToLocalDateTime(v, culture)
                            If IsDate(v) Then
                                control.Value = CDate(v)
                            End If
                        ' Numeric formats are left untouched.
                        Case "n", "n0", "n1", "n2", "n3", "n4", "n5", "n6"
                        Case Else
                            'format control.value for excel
                            v = v.Replace(vbCrLf, "  ")
                            ' CRLF is replaced first, so each Windows line break becomes two
                            ' spaces rather than four.
                            v = v.Replace(vbLf, "  ")
                            control.value = v
                    End Select
                End If

            Next
        End If
    End Sub
End Class
