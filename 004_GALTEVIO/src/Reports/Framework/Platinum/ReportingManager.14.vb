' Prepares a dynamic report run from the report definition, view, field and group lists held on
' the shared ReportingManager state. Custom-field slots and CF_ columns are registered first.
' Calculated field and group formulas are then normalized and recorded by column heading. A
' report-specific data selector is chosen by ReportID, and the dynamic custom and calculated
' fields are updated before selectDynamicData runs last.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Handlers
Imports GALTEVIO.BusinessObjects
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext
Imports GALTEVIO.BaseClasses
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports System.Security.Cryptography

Namespace Reports.Framework.Platinum
    Partial Public Class ReportingManager
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Public Enumerations"
#End Region

#Region "Private Variables"
#End Region

#Region "Public Variables"
#End Region

#Region "Reporting Defs"

#End Region

#Region "Custom Functions for a specific Client"

#Region "Client Based"
#End Region

#Region "Batch Schedule Reports"

#End Region

#End Region

#Region "Dynamic Calc amd Custom Fields"


        Private Sub getDynamicData()

            rptOptions = CType(parms("dynamicOptions"), ASObject)

            Dim rName As String = u.OverrideBlank(rptDef("ReportID"))
            Dim fld As ASObject
            Dim r As Integer
            Dim extra_innerText As String

            ' Slots run from 1 to MAX_CF, and only slots with a non-blank Entity are kept, e.g.
            ' slot 3 is stored under cfEntity3 as its entity and label joined by a pipe.
            For r = 1 To MAX_CF
                If u.OverrideBlank(rptView(cfAttr("Entity", r))).Length > 0 Then
                    Dynamic_EntityFlds.Add("cfEntity" & r.ToString, _
                        u.OverrideBlank(rptView(cfAttr("Entity", r))) & "|" & u.OverrideBlank(rptView(cfAttr("CFLabel", r))))
                End If
            Next

            For Each fld In rptFields("children")
                If Left(fld("name"), 3) = "CF_" Then
                    ' CF_ columns are flagged 0 when they appear as fields; the group loop sets 1,
                    ' so a name in both lists ends as 1.
                    CF_Entities(fld("name")) = 0
                Else
                    If fld("calculated") = "1" Then
                        ' Dashes, plus signs and dots become underscores, so Net-Cost.Total
                        ' becomes Net_Cost_Total.
                        fld("name") = Replace(fld("name"), "-", "_").Replace("+", "_").Replace(".", "_")

                        extra_innerText = replaceCalcFields(fld("innerText"), "rptFields")

                        fld("innerText") = extra_innerText
                        rptCalcTrans.Add(fld("columnHeading"), fld("name"))
                    End If
                End If
            Next


            ' Groups may be absent; here the formula is rewritten before the name is normalized,
            ' and the heading entry is assigned rather than added.
            If rptGroups("children") IsNot Nothing Then
                For Each fld In rptGroups("children")
                    If Left(fld("name"), 3) = "CF_" Then
                        CF_Entities(fld("name")) = 1
                    Else
                        If fld("calculated") = "1" Then
                            extra_innerText = replaceCalcFields(fld("innerText"), "rptGroups")

                            fld("name") = Replace(fld("name"), "-", "_").Replace("+", "_").Replace(".", "_")
                            fld("innerText") = extra_innerText
                            rptCalcTrans(fld("columnHeading")) = fld("name")
                        End If
                    End If
                Next
            End If

            ' Any other ReportID selects no data here and leaves scheduleReportName unchanged, but
            ' the steps below still run.
            Select Case rName
                Case "FinancialProfitByClientMulti"
                    scheduleReportName = "FinancialProfitByClientMulti"
                    Call selectClientPLMultiData()
                Case "ProjectBudgetAnalysis"
                    scheduleReportName = "ProjectBudgetAnalysis"
                    Call selectProjectBudgetAnalysisData()
                Case "FinancialProfitByProjectMulti"
                    scheduleReportName = "FinancialProfitByProjectMulti"
                    Call selectProjectPLMultiDataProj( _
                         False)
                Case "CampaignPLMulti"
                    scheduleReportName = "CampaignPLMulti"
                    Call selectProjectPLMultiData( _
                        True)


            End Select

            Call updateDynamicCustomFields()

            Call updateDynamicCalculatedFields(rptFields, "field")
            Call updateDynamicCalculatedFields(rptGroups, "group")

            Call selectDynamicData()

        End Sub

#End Region

    End Class
End Namespace
