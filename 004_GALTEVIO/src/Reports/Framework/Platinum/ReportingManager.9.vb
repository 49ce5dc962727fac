' Fills the key and label columns of a report DataTable in place, using the views, reports and
' searches node trees. Each row's view supplies Dataset and a group label, with the row's default
' report or ReportID as fallbacks.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports GrapeCity.ActiveReports
Imports System.Web
Imports GALTEVIO.Framework.Configuration
Imports GALTEVIO.Framework.Data
Imports GALTEVIO.Framework.ExpressionEvaluator

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    Private Sub reformatReportsData(ByRef dtTable As DataTable)
        For Each row As DataRow In dtTable.Rows
            rptView = Nothing

            If row.Table.Columns.Contains("API_Access_Key") Then
                row.Item("API_Access_Key") = Encrypt(CStr(row.Item("ReportKey")), True, True, True)
            End If

            Dim vKey As String = OverrideBlank(row.Item("ViewKey"), "")

            ' View nodes are keyed "V" plus the ViewKey, so ViewKey 12 looks for "V12".
            rptView = Me.findNode(views("children"), "V" & vKey)

            If Not rptView Is Nothing Then
                'use defaults
                If row.Table.Columns.Contains("Dataset") Then
                    row.Item("Dataset") = rptView("Description")
                End If
                If row.Table.Columns.Contains("Display_in_Group") Then
                    If row.Item("Display_in_Group") = "" Then
                        Dim dsg As String = OverrideBlank(rptView("DataSetGroup"), "0")
                        ' Group keys are negative multiples of ten: DataSetGroup "3" gives -30,
                        ' and a missing group gives 0. Integer.Parse throws on non-numeric text.
                        Dim rgk As Integer = (Integer.Parse(dsg) * -10)
                        Dim g As ASObject = Me.findNode(reports("children"), rgk.ToString, "reportGroupKey")
                        If Not g Is Nothing Then
                            row.Item("Display_in_Group") = g("name")
                        Else
                            ' If no group matches, the label comes from the default report in the
                            ' searches tree, if found.
                            Dim dKey As String = OverrideBlank(row.Item("DefaultReportKey"), "")
                            Dim def As ASObject = Me.findNode(searches("children"), dKey, "reportKey")
                            If Not def Is Nothing Then row.Item("Display_in_Group") = def("displayName")
                        End If
                    End If
                End If
            Else
                ' Without a view, a found default report's name overwrites any existing label,
                ' while ReportID only fills a blank one.
                Dim lkey As String = OverrideBlank(row.Item("DefaultReportKey"), "")
                Dim report As ASObject = Me.findNode(searches("children"), lkey, "reportKey")
                If row.Table.Columns.Contains("Display_in_Group") Then
                    If Not report Is Nothing Then
                        row.Item("Display_in_Group") = report("displayName")
                    Else
                        Dim idKey As String = OverrideBlank(row.Item("ReportID"), "")
                        If row.Item("Display_in_Group") = "" Then row.Item("Display_in_Group") = idKey
                    End If
                End If
            End If

        Next

    End Sub

End Class
End Namespace
