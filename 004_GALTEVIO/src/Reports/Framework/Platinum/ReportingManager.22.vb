' Builds custom-field and graph-field descriptors for the client, and saves a report listing
' together with its role and per-user security. saveListing is the only exposed entry point. It
' validates the column, group and condition definitions and turns them into XML strings. It turns
' the pivot settings into JSON and writes the listing through sptReportListingUpdateP. Only after
' that does it write the security rows, because they need the key that call returns. The private
' helpers each build one ASObject from their arguments and share no state, while saveListing uses
' class-level members such as parms, reportKey, userKey, companyKey, data and response.
Option Strict Off
Option Explicit On

Imports com.TheSilentGroup.Fluorine
Imports System.Web

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Class Fields"


#End Region

#Region " Class Functions"

    ''' <summary>
    ''' Maps one custom-field definition row to a descriptor. With cfLabel "Contact" and a row whose
    ''' Caption is "Region", name becomes "CF_Contact_" plus safeAsName of FieldName, and label
    ''' becomes "Region (Contact)". With no cfLabel, name is "CF_" plus that value and the caption
    ''' stands alone. Option Strict Off lets the row values be compared and concatenated late-bound.
    ''' </summary>
    Private Function getCustomFieldDef(ByVal fieldDefRow As DataRowView, Optional ByVal cfLabel As String = "") As ASObject
        Dim fieldDef As New ASObject

        fieldDef.Add("name", "CF_" & IIf(cfLabel.Length > 0, cfLabel & "_", "") & safeAsName(CStr(fieldDefRow("FieldName"))))
        fieldDef.Add("label", fieldDefRow("Caption") & IIf(cfLabel.Length > 0, " (" & cfLabel & ")", ""))
        fieldDef.Add("fieldName", fieldDefRow("FieldName"))
        fieldDef.Add("valueList", fieldDefRow("ValueList"))
        fieldDef.Add("entity", fieldDefRow("AssociatedEntity"))

        ' multiCheckBox is a 0/1 flag, set to 1 only when DisplayType equals MAX_CF.
        If fieldDefRow("DisplayType") = MAX_CF Then
            fieldDef.Add("multiCheckBox", 1)
        Else
            fieldDef.Add("multiCheckBox", 0)
        End If

        ' DisplayType 1 and 2 become numeric, 3 becomes date and 5 becomes html. Every other
        ' value, listed or not, ends up as string, so the explicit list 4, 6, 7, 9, MAX_CF, 13
        ' gives the same result as Case Else.
        Select Case fieldDefRow("DisplayType")
            Case 1, 2
                fieldDef.Add("type", "numeric")
            Case 3
                fieldDef.Add("type", "date")
            Case 5
                fieldDef.Add("type", "html")
            Case 4, 6, 7, 9, MAX_CF, 13
                fieldDef.Add("type", "string")
            Case Else
                fieldDef.Add("type", "string")
        End Select

        fieldDef.Add("required", fieldDefRow("Required"))
        Return fieldDef
    End Function

    ''' <summary>
    ''' Builds the descriptor in a different key layout. The caption goes under labelField and the
    ''' value list under values. multiCheckBox and required are not added, and an empty children
    ''' list is attached so that key is always present.
    ''' </summary>
    Private Function getCustomFieldDefPlat(ByVal fieldDefRow As DataRowView, Optional ByVal cfLabel As String = "") As ASObject
        Dim fieldDef As New ASObject
        Dim children As New ArrayList

        fieldDef.Add("name", "CF_" & IIf(cfLabel.Length > 0, cfLabel & "_", "") & safeAsName(CStr(fieldDefRow("FieldName"))))
        fieldDef.Add("labelField", fieldDefRow("Caption") & IIf(cfLabel.Length > 0, " (" & cfLabel & ")", ""))
        fieldDef.Add("fieldName", fieldDefRow("FieldName"))
        fieldDef.Add("values", fieldDefRow("ValueList"))
        fieldDef.Add("entity", fieldDefRow("AssociatedEntity"))

        ' Only DisplayType 1 gets number formatting. decimalPlaces comes from the row, with 2
        ' passed as the fallback for null, and formatString is cfnumeric. DisplayType 2 is also
        ' typed numeric below but gets neither key.
        If fieldDefRow("DisplayType") = 1 Then
            fieldDef.Add("decimalPlaces", u.OverrideNull(fieldDefRow("decimalPlaces"), 2L))
            fieldDef.Add("formatString", "cfnumeric")
        End If

        Select Case fieldDefRow("DisplayType")
            Case 1, 2
                fieldDef.Add("type", "numeric")
            Case 3
                fieldDef.Add("type", "date")
            Case 5
                fieldDef.Add("type", "html")
            Case 4, 6, 7, 9, MAX_CF, 13
                fieldDef.Add("type", "string")
            Case Else
                fieldDef.Add("type", "string")
        End Select

        fieldDef.Add("children", children)
        Return fieldDef
    End Function

    ''' <summary>
    ''' Appends one field node for a graph definition to the caller's fieldList. isNumeric chooses
    ''' decimal or string as dataType, and the same fieldName fills both name and columnHeading.
    ''' </summary>
    Private Sub addGraphField(ByVal fieldList As ArrayList, ByVal fieldName As String, Optional ByVal isNumeric As Boolean = False, Optional ByVal groupBy As String = "")

        Dim fieldDef As New ASObject()
        fieldDef("nodeName") = "field"
        fieldDef("dataType") = IIf(isNumeric, "decimal", "string")
        fieldDef("name") = fieldName
        fieldDef("columnHeading") = fieldName
        ' groupBy is written only when non-empty, so an omitted grouping leaves no groupBy key at
        ' all rather than an empty one.
        If groupBy.Length > 0 Then
            fieldDef("groupBy") = groupBy
        End If
        fieldList.Add(fieldDef)

    End Sub

#End Region

#Region "Exposed"
    ''' <summary>
    ''' Saves a report or graph listing from the request and returns the shared response. A failed
    ''' initRequest or a failed validation returns early, before anything is written.
    ''' </summary>
    Public Function saveListing(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim report As ASObject = CType(parms("report"), ASObject)
        Dim isGraph As Boolean = u.OverrideBlank(parms("isGraph"), False, "")


        Dim columns As ASObject = CType(report("columns"), ASObject)
        Dim conditions As ASObject = CType(report("conditions"), ASObject)
        Dim groups As ASObject = CType(report("groups"), ASObject)
        Dim reportHeader As ASObject = CType(report("report"), ASObject)
        Dim securityGroups() As Object = CType(report("security"), Object())
        Dim userSecurity() As Object = CType(report("userSecurity"), Object())
        Dim hasSecurityUsers As Boolean = u.OverrideBlank(report("hasSecurityUsers"), False, "")

        ' Graphs are always saved grouped and non-private, which also keeps them out of the
        ' forced-private branch further down.
        If isGraph Then
            reportHeader("GroupBy") = 1
            reportHeader("Private") = 0
        End If

        ' Validation runs before any database call, so a rejected definition leaves the stored
        ' listing as it was. The message is HTML-encoded before it goes into the response.
        Dim receiveErrorMessage As String = reportDefinitionError(columns, groups, conditions)
        If receiveErrorMessage.Length > 0 Then
            MyBase.appendError(HttpUtility.HtmlEncode(receiveErrorMessage), "row", "", "")
            Return response
        End If

        Dim fieldDefinition As String = ASObjectToXMLString(columns)
        Dim conditionDefinition As String = ASObjectToXMLString(conditions)
        Dim groupByDefinition As String = ASObjectToXMLString(groups)
        Dim newName As String = u.OverrideBlank(reportHeader("NewName"))

        reportKey = CLng(reportHeader("ReportKey"))

        ' A negative ReportKey is moved into DefaultReportKey and the listing is saved with key 0.
        ' For example, ReportKey -4 is sent as @ReportKey 0 with @DefaultReportKey -4.
        If reportKey < 0 Then
            reportHeader("DefaultReportKey") = reportKey
            reportKey = 0
        End If

        'Role Security Record For Report

        Dim roleSecurityKeysList As String = ""
        ' Joins the keys of the selected security groups with pipes, so selecting groups 3 and 7
        ' gives "3|7". The Selected test is a late-bound comparison on each row object.
        If Not securityGroups Is Nothing Then
            For Each row As Object In securityGroups
                If row("Selected") = 1 Then
                    If roleSecurityKeysList.Length > 0 Then roleSecurityKeysList &= "|"
                    roleSecurityKeysList &= row("SecurityGroupKey")
                End If
            Next
        End If


        'Making the Listing Private based on Role Security is set to Private

        If reportHeader("Private") = 1 Then
            ' A private listing keeps no role keys, so the list is emptied even if groups were
            ' selected.
            roleSecurityKeysList = ""
        Else
            ' A non-graph listing with no selected roles and no per-user security is turned into a
            ' private listing owned by the current user.
            If Not isGraph And roleSecurityKeysList.Length = 0 And Not hasSecurityUsers Then
                reportHeader("Private") = 1
                reportHeader("UserKey") = userKey
            End If
        End If

        Dim reportSerializer As New GALTEVIO.Framework.Converters.WJsonSerializer
        Dim pivotSettingsJson As String = ""

        ' Pivot settings are optional. When present they are serialized to JSON with dates in a
        ' year-month-day T hour:minute:second pattern; otherwise the stored value is built from
        ' the empty string.
        If Not report("pivot") Is Nothing Then
            pivotSettingsJson = reportSerializer.SerializeASObject(CType(report("pivot"), ASObject), "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        End If

        ' Parameters are cleared before each call because the same object is reused for every
        ' procedure in this method.
        d.RemoveParameters(False)
        d.AddParameter("@ReportKey", reportKey, 0, 0)
        d.AddParameter("@Name", reportHeader("Name"), 0, 0)
        d.AddParameter("@ReportType", u.OverrideBlank(reportHeader("ReportType"), 0L, ""), 0, 0)
        d.AddParameter("@FieldDefinition", fieldDefinition, 0, 0)
        d.AddParameter("@Private", u.OverrideBlank(reportHeader("Private"), 0L, ""), 0, 0)
        d.AddParameter("@UserKey", u.DBValue(reportHeader("UserKey"), 0L), 0, 0)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ViewKey", reportHeader("ViewKey"), 0, 0)
        d.AddParameter("@ReportHeading1", u.DBValue(reportHeader("ReportHeading1")), 0, 0)
        d.AddParameter("@ReportHeading1Align", u.DBValue(reportHeader("ReportHeading1Align")), 0, 0)
        d.AddParameter("@ReportHeading2", u.DBValue(reportHeader("ReportHeading2")), 0, 0)
        d.AddParameter("@ReportHeading2Align", u.DBValue(reportHeader("ReportHeading2Align")), 0, 0)
        d.AddParameter("@Orientation", u.OverrideBlank(reportHeader("Orientation"), 0L, ""), 0, 0)
        d.AddParameter("@ReportID", u.DBValue(reportHeader("ReportID")), 0, 0)
        d.AddParameter("@GroupByDefinition", groupByDefinition, 0, 0)
        d.AddParameter("@ConditionDefinition", conditionDefinition, 0, 0)
        d.AddParameter("@LockedColumns", u.OverrideBlank(reportHeader("LockedColumns"), 0L, ""), 0, 0)
        d.AddParameter("@DefaultReportKey", u.DBValue(u.OverrideBlank(reportHeader("DefaultReportKey"), 0L, ""), 0L), 0, 0)
        d.AddParameter("@AutoExpandGroups", u.OverrideBlank(reportHeader("AutoExpandGroups"), 0L, ""), 0, 0)
        d.AddParameter("@ReportFilter", u.DBValue(reportHeader("ReportFilter")), 0, 0)
        d.AddParameter("@GroupBy", u.OverrideBlank(reportHeader("GroupBy"), 0L, ""), 0, 0)
        d.AddParameter("@ShowConditions", u.OverrideBlank(reportHeader("ShowConditions"), 0L, ""), 0, 0)
        d.AddParameter("@ReportGroupKey", u.OverrideBlank(reportHeader("ReportGroupKey"), 0L, ""), 0, 0)
        d.AddParameter("@AutoRun", u.OverrideBlank(reportHeader("AutoRun"), 0L, ""), 0, 0)
        d.AddParameter("@Description", u.DBValue(reportHeader("Description")), 0, 0)
        d.AddParameter("@UpdateByKey", userKey, 0, 0)
        d.AddParameter("@DisplayType", u.DBValue(u.OverrideBlank(reportHeader("DisplayType"))), 0, 0)
        d.AddParameter("@TabName", u.DBValue(reportHeader("TabName")), 0, 0)
        d.AddParameter("@DataTargetUpper", u.OverrideBlank(reportHeader("DataTargetUpper"), 0.0#, "", 2), 0, 0)
        d.AddParameter("@DataTargetLower", u.OverrideBlank(reportHeader("DataTargetLower"), 0.0#, "", 2), 0, 0)
        d.AddParameter("@MaxItemCount", u.OverrideBlank(reportHeader("MaxItemCount"), 12L, ""), 0, 0)
        d.AddParameter("@XAxisLabel", u.DBValue(reportHeader("XAxisLabel")), 0, 0)
        d.AddParameter("@YAxisLabel", u.DBValue(reportHeader("YAxisLabel")), 0, 0)
        d.AddParameter("@PivotSettings", u.DBValue(pivotSettingsJson), 0, 0)
        d.AddParameter("@XAxisHasCField", u.OverrideBlank(reportHeader("XAxisHasCField"), 0L, ""), 0, 0)
        d.AddParameter("@YAxisHasCField", u.OverrideBlank(reportHeader("YAxisHasCField"), 0L, ""), 0, 0)
        d.AddParameter("@SeriesHasCField", u.OverrideBlank(reportHeader("SeriesHasCField"), 0L, ""), 0, 0)
        d.AddParameter("@DefaultReportView", u.OverrideBlank(reportHeader("DefaultReportView"), 0L, ""), 0, 0)
        d.AddParameter("@MetricStackDirection", u.OverrideBlank(reportHeader("MetricStackDirectionKey"), 0L, ""), 0, 0)
        d.ExecNonQuery("sptReportListingUpdateP")
        ' The value in ReturnValue after the listing call replaces reportKey, so a listing saved
        ' with key 0 continues with its real key. The security calls below depend on this key and
        ' must stay after this call. The key is also put into data for the caller.
        reportKey = d.ReturnValue
        data("ReportKey") = reportKey

        ' Role security is written on every save, including private saves where the key list is
        ' empty.
        d.RemoveParameters(False)
        d.AddParameter("@ReportKey", reportKey, 0, 0)
        d.AddParameter("@MyKeys", u.DBValue(roleSecurityKeysList), 0, 0)
        d.ExecNonQuery("spRptSecurityGroupInsert")
        'End Of Role Security Record for Report

        If hasSecurityUsers Then
            ' Per-user access is rebuilt from scratch. All existing user rows for the report are
            ' deleted first, then one row is inserted per entry with a positive UserKey, using
            ' SecurityGroupKey 0 and entity tReport. Entries with a blank or zero UserKey are
            ' skipped.
            d.RemoveParameters(False)
            d.AddParameter("@ReportKey", reportKey, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.ExecNonQuery("spRptSecurityAccessDeleteAllUsers")

            If Not userSecurity Is Nothing Then
                For Each row As Object In userSecurity
                    If (u.OverrideBlank(row("UserKey"), 0L, "") > 0) Then
                        d.RemoveParameters(False)
                        d.AddParameter("@CompanyKey", companyKey, 0, 0)
                        d.AddParameter("@Entity", "tReport", 0, 0)
                        d.AddParameter("@EntityKey", reportKey, 0, 0)
                        d.AddParameter("@SecurityGroupKey", 0L, 0, 0)
                        d.AddParameter("@UserKey", row("UserKey"), 0, 0)
                        d.ExecNonQuery("sptSecurityAccessInsert")
                    End If
                Next
            End If
        Else
            ' Without per-user security the existing user rows are still deleted, so turning the
            ' option off removes earlier user grants.
            d.RemoveParameters(False)
            d.AddParameter("@ReportKey", reportKey, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.ExecNonQuery("spRptSecurityAccessDeleteAllUsers")
        End If
        ' setEndTime runs only on the path that reaches the end; both early returns above skip it.
        MyBase.setEndTime()
        Return response
    End Function

#End Region
End Class
End Namespace
