Imports System.Text

Imports System.Xml

Imports System.Data.SqlClient

Imports com.TheSilentGroup

Imports GALTEVIO.Framework.Network


Namespace Reports
Partial Public Class Services
   Inherits RemoteObjectHandler

   '=============================================================================
   'INSTANCE CONTROL SEGMENT
   '=============================================================================
   
   Public Sub New()

   End Sub
   
   '==================================================================================================================================
   '=================================================  START LISTING SEGMENT  ========================================================
   '==================================================================================================================================

#Region "Listing Segment"
   Private reportID As String 'Code value of the report
   Private reportKey As Long 'Key of report
   
   Private reportCount As Long 'Total records in selected criteria
   
   'Definitions and options
   Public restrictWhereClause As String 'additional conditions to add to the Where clause
   Public rptOptions As Hashtable 'Report options
   Private exportType As Integer
   
   Private rptDef As XmlDocument 'Report definition
   Private sorts As New SortedList(100)
   Private rptFields As XmlNode 'field definition
   Public userFields() As String
   Public userGroupBy() As String
   Private rptGroups As XmlNode 'group by definition
   Private rptConditionDef As XmlNode 'initial conditiions
   Private rptConditions As XmlNode 'user conditions
   
   ' View
   Private rptView As XmlDocument 'view definition
   Private rptViewName As String 'name of view
   Private rptHideFields() As String
   
   Public dbFields As New Hashtable
   Public dynamicConditions As String
   
   'Data
   Private dt As DataTable
   
   Private rptCalcTrans As New Hashtable 'list of translations required for descriptive fields with hard-coded defs
   Public culture As Long '1033 is English/US
   
   Public glCompanyLogo As String = ""
   Public dfltCFEntity As String

   Private rptAllFields As XmlNode 'list of all field definitions - converted to types array
   Private rptAdvancedOptions As Hashtable 'list of advanced options only for calculated rate totaling and "Include only conditioned rates checkbox"...lists used for projects here

   'SQL strings for dynamic creation and destruction
   Private sql As StringBuilder
   Private sqlSelect As StringBuilder
   Private sqlFrom As StringBuilder
   Private sqlWhere As StringBuilder
   Private sqlGroupBy As StringBuilder
   Private sqlOrderByGroups As StringBuilder
   Private sqlOrderBy As StringBuilder
   Private rptOH As System.Runtime.Remoting.ObjectHandle
   Private rptExec As DynamicReportBase
 
   Private s As DBSession = New DBSession
   Private condDisplay As StringBuilder = New StringBuilder '<--NEW STRING BUILDER. This is what is put on the listing page.
  
   Protected rpt As Object

   Private timeZoneIndex As Long
   Private schemaObj As Hashtable = New Hashtable '<-- SCHEMA CODE TO HOLD ALL FIELD DEFINITION. 
   Private schemaArr As ArrayList = New ArrayList(100)
   Private customFieldArr As ArrayList = New ArrayList(100)
   Private isDynamicReport As Boolean

   '==================================================================================
   'GET TIMELINE FIELDS
   '==================================================================================
   Private arrTLSegment As New ArrayList(100)

   '==================================================================================
   'GET CUSTOM FIELDS. DECLARATIONS AND DEFINITIONS
   '==================================================================================

   Private useCF1 As Boolean = False
   Private cfFields1 As New Hashtable
   Private cfPrefix1 As String
   Private cfRootTable1 As String
   Private cfRootKeyField1 As String
   Private cfKeyField1 As String
   Private cfEntity1 As String
   Private cfLabel1 As String
   Private useCF2 As Boolean = False
   Private cfFields2 As New Hashtable
   Private cfPrefix2 As String
   Private cfRootTable2 As String
   Private cfRootKeyField2 As String
   Private cfKeyField2 As String
   Private cfEntity2 As String
   Private cfLabel2 As String
   Private useCF3 As Boolean = False
   Private cfFields3 As New Hashtable
   Private cfPrefix3 As String
   Private cfRootTable3 As String
   Private cfRootKeyField3 As String
   Private cfKeyField3 As String
   Private cfEntity3 As String
   Private cfLabel3 As String
   Private CF_Entities As New Hashtable

   Private Dynamic_EntityFlds As New Hashtable
   Private useTimelineFields As Boolean = False
   Private useNewCF As Boolean = False
   Private customCalraRio As Boolean = False

   Private Const kListings As String = "Listings"
   Private Const kDynamicReports As String = "DynamicReports"
   Private Const kCustomReports As String = "CustomReports"
   Private Const kStandardReports As String = "StandardReports"

   ''New report styling options
   Private reportFont As String = "Arial"
   Private reportTitleFontSize As Short = 12
   Private reportConditionsFontSize As Short = 10
   Private reportTopLabelsFontSize As Short = 8
   Private reportGroupFontSize As Short = 8
   Private reportDetailFontSize As Short = 8
   Private reportSubTotalFontSize As Short = 8
   Private reportGrandTotalFontSize As Short = 8
   Private reportPageFooterFontSize As Short = 8

   ' end code from Reporting dll 

   Private Const MONTH_TO_DATE_CONDITION As String = " BETWEEN  (CONVERT (CHAR(4), DATEPART(yy, @@@GETDATE@@@)) + '-' + CONVERT (CHAR(2), DATEPART(mm, @@@GETDATE@@@)) + '-01') AND @@@GETDATE@@@" ' @@@GETDATE@@@ will be replaced by GETDATE() or The End current period date
   Private Const YEAR_TO_DATE_CONDITION As String = " BETWEEN  (CONVERT (CHAR(4), DATEPART(yy, @@@GETDATE@@@)) + '-01-01') AND @@@GETDATE@@@" ' @@@GETDATE@@@ will be replaced by GETDATE() or The End current period date
   Private TODAY_CONDITION As String = " = '" & Now.ToShortDateString & "'"
   Private ON_OR_AFTER_TODAY_CONDITION As String = " >= '" & Now.ToShortDateString & "'"
   Private ON_OR_BEFORE_TODAY_CONDITION As String = " < '" & Now.AddDays(1).ToShortDateString & "'"
   Private YESTERDAY_CONDITION As String = " = '" & Now.AddDays(-1).ToShortDateString & "'"


   'saved temp table names for listing custom fields
   Private Const CF_TABLE1 As String = "#cf1"
   Private Const CF_TABLE1IDX As String = "tempcfidx1"
   Private Const CF_TABLE2 As String = "#cf2"
   Private Const CF_TABLE2IDX As String = "tempcfidx2"
   Private Const CF_TABLE3 As String = "#cf3"
   Private Const CF_TABLE3IDX As String = "tempcfidx3"

   ''Listing numeric formats
   Private NUMERIC_INTEGER As String = "0"
   Private NUMERIC_RATE_2 As String = "#,##0.00;(#,##0.00)"
   Private NUMERIC_RATE_3 As String = "#,##0.000;(#,##0.000)"
   Private NUMERIC_RATE_4 As String = "#,##0.0000;(#,##0.0000)"
   Private DATE_OUTPUT_FORMAT As String = "d"
   Private TIME_OUTPUT_FORMAT As String = "h:mm tt"
   Private DATETIME_OUTPUT_FORMAT As String = " M/d/yyyy h:mm tt"

#End Region

#Region "Listing Startup"

   '=====================================================================================
   'INITLISTING : Load listing stuff
   '=====================================================================================
   Function initListing(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

      'handle normal initialization
      If Not initRequest(request, True, False) Then
         Return response
      End If

      Dim condEt As XmlDocument 'entity definition
      condEt = s.LoadEntity(kListings, CLng(parms("userKey")))
      data.Add("userConditions", condEt.OuterXml)

      'get custom fields
      dt = d.ExecuteDataTable(CommandType.Text, "SELECT tFieldDef.*, CASE tFieldDef.DisplayType WHEN 8 THEN '---' + tFieldDef.FieldName + '---' ELSE tFieldDef.FieldName END as FieldDisplayName FROM tFieldDef (NOLOCK) WHERE OwnerEntityKey = " & companyKey.ToString & " ORDER BY FieldName")
      addTable(dt, "customFields", "")

      Return setResponse()

   End Function
#End Region

#Region "Listing Save, Delete, Run"
   '=====================================================================================
   'SAVELISTING : Save a listing
   '
   'Values passed:
   '   userkey
   '   reportkey
   '   name
   '   entity
   '   fields
   '   privateReport
   '
   'Returns:
   '   Deletes the listing

   '=====================================================================================
   Function saveListing(request As Fluorine.ASObject) As Fluorine.ASObject

      'handle normal initialization
      If Not initRequest(request, True, False) Then
         Return response
      End If

      Dim deleteIt As Boolean
      Dim reportType As Integer
      reportType = CInt(Utils.OverrideBlank(parms("reportType"), 0L, ""))
      reportKey = parms("reportKey")
      reportID = parms("reportID")
      deleteIt = Utils.OverrideBlank(parms("deleteDefault"), False, "")

      If reportKey < 1 Then  ' add new row
         d.RemoveParameters(False)
         d.AddParameter("@Name", parms("name"), 0, 0)
         d.AddParameter("@ReportType", reportType, 0, 0)
         d.AddParameter("@FieldDefinition", parms("fields"), 0, 0)
         d.AddParameter("@Private", parms("privateReport"), 0, 0)
         d.AddParameter("@UserKey", parms("userKey"), 0, 0)
         d.AddParameter("@CompanyKey", parms("companyKey"), 0, 0)
         d.AddParameter("@ViewKey", parms("viewKey"), 0, 0)
         d.AddParameter("@ReportHeading1", parms("reportHeading1"), 0, 0)
         d.AddParameter("@ReportHeading1Align", parms("reportHeading1Align"), 0, 0)
         d.AddParameter("@ReportHeading2", parms("reportHeading2"), 0, 0)
         d.AddParameter("@ReportHeading2Align", parms("reportHeading2Align"), 0, 0)
         d.AddParameter("@Orientation", parms("orientation"), 0, 0)
         d.AddParameter("@ReportID", reportID, 0, 0)
         d.AddParameter("@GroupByDefinition", parms("groups"), 0, 0)
         d.AddParameter("@ConditionDefinition", parms("conditions"), 0, 0)
         d.AddParameter("@LockedColumns", parms("lockedColumns"), 0, 0)
         d.AddParameter("@DefaultReportKey", parms("defaultReportKey"), 0, 0)
         d.AddParameter("@AutoExpandGroups", parms("autoExpandGroups"), 0, 0)
         If deleteIt Then
            d.AddParameter("@Deleted", 1, 0, 0)
         Else
            d.AddParameter("@Deleted", DBNull.Value, 0, 0)
         End If
         If parms("reportFilter") Is Nothing Then
            d.AddParameter("@ReportFilter", DBNull.Value, 0, 0)
         Else
            d.AddParameter("@ReportFilter", parms("reportFilter"), 0, 0)
         End If
         d.AddParameter("@GroupBy", parms("groupBy"), 0, 0)
         d.AddParameter("@ShowConditions", parms("showConditions"), 0, 0)
         d.AddParameter("@ReportGroupKey", Utils.OverrideBlank(parms("reportGroupKey"), 0L, ""), 0, 0)
         'force ID into array as parm
         d.AddIdentity("@oIdentity")
         'run sp
         d.ExecNonQuery("sptReportListingInsert")
         'check return values
         If d.ErrorCount = 0 Then
            Dim ret As Long
            ret = d.ReturnValue
            If Not ret >= 0 Then
               If deleteIt Then
                  appendError("The layout could not be deleted", "row", "", "")
               Else
                  appendError("The layout could not be saved", "row", "", "")
               End If
               Return response
            Else
               If deleteIt Then
                  data.Add("deleteDefault", True)
               Else

                  'get identity value of new row
                  reportKey = d.GetIdentity("@oIdentity")
                  data.Add("reportKey", reportKey)
                  If reportType = 1 Then  'listing
                     saveListingLastRun(reportID & Utils.OverrideBlank(parms("reportFilter"), ""), reportKey)
                     'save to listings last run preference.
                     saveListingLastRun(reportID, reportKey)                 '   do this always, even if there is a filter
                      'this allows default options to be presented on the task
                  End If
               End If
            End If
         End If
      Else  'Editing a current row
         d.RemoveParameters(False)
         d.AddParameter("@ReportKey", reportKey, 0, 0)
         d.AddParameter("@Name", parms("name"), 0, 0)
         d.AddParameter("@FieldDefinition", parms("fields"), 0, 0)
         d.AddParameter("@Private", parms("privateReport"), 0, 0)
         d.AddParameter("@UserKey", parms("userKey"), 0, 0)
         d.AddParameter("@ReportHeading1", parms("reportHeading1"), 0, 0)
         d.AddParameter("@ReportHeading1Align", parms("reportHeading1Align"), 0, 0)
         d.AddParameter("@ReportHeading2", parms("reportHeading2"), 0, 0)
         d.AddParameter("@ReportHeading2Align", parms("reportHeading2Align"), 0, 0)
         d.AddParameter("@Orientation", parms("orientation"), 0, 0)
         d.AddParameter("@GroupByDefinition", parms("groups"), 0, 0)
         d.AddParameter("@ConditionDefinition", parms("conditions"), 0, 0)
         d.AddParameter("@LockedColumns", parms("lockedColumns"), 0, 0)
         d.AddParameter("@AutoExpandGroups", parms("autoExpandGroups"), 0, 0)
         If deleteIt Then
            d.AddParameter("@Deleted", 1, 0, 0)
         Else
            d.AddParameter("@Deleted", DBNull.Value, 0, 0)
         End If
         d.AddParameter("@GroupBy", parms("groupBy"), 0, 0)
         d.AddParameter("@ShowConditions", parms("showConditions"), 0, 0)
         d.AddParameter("@ReportGroupKey", Utils.OverrideBlank(parms("reportGroupKey"), 0L, ""), 0, 0)
         'run sp
         d.ExecNonQuery("sptReportListingUpdate")
         data.Add("reportKey", reportKey)
         If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
               'error occurred
               appendError("The layout could not be updated", "row", "", "")
               Return response
            End If
         End If

      End If

      d.RemoveParameters(False)
      d.AddParameter("@ReportKey", reportKey, 0, 0)
      d.AddParameter("@MyKeys", parms("visibleTo"), 0, 0)
      d.ExecNonQuery("spRptSecurityGroupInsert")

      'update listing list and return
      If reportType = 0 Then
         getCustomReports()
         getReportGroups()
      Else
         getListings()
         getReportSecurityGroups()
      End If
      getRptSecurityGroups(reportKey)
      setEndTime()
      Return response

   End Function

   Function deleteListing(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

      'handle normal initialization
      If Not initRequest(request, True, False) Then
         Return response
      End If

      reportKey = parms("reportKey")
      Dim reportType As Integer
      reportType = CInt(Utils.OverrideBlank(parms("reportType"), 0L, ""))

      'execute appropriate update
      d.RemoveParameters(False)
      d.AddParameter("@ReportKey", reportKey, 0, 0)
      d.ExecNonQuery("sptReportDelete")

      'check return values
      If d.ErrorCount = 0 Then
         If d.ReturnValue < 0 Then
            appendError("The layout could not be deleted", "row", "", "")
            Return response
         End If
      End If

      'update listing list and return
      If reportType = 0 Then
         getCustomReports()
         getReportGroups()
      Else
         getListings()
      End If

      getRptSecurityGroups(reportKey)

      setEndTime()
      Return response

   End Function

   Function runListing(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
      Dim restrictGLCo As Boolean
      Dim ds As DataSet
      Dim xmlDoc As New XmlDocument
      Dim fieldNode As XmlNode
      Dim groupNode As XmlNode
      Dim condNode As XmlNode

      'handle normal initialization
      If Not initRequest(request, True, False) Then
         Return response
      End If

      d.AutoCloseConnection = False
      s.Load("user", userKey, False)

      reportKey = parms("reportKey")
      reportID = parms("reportID")

      exportType = parms("exportType")
      If exportType > 0 Then
         createRpt()
      End If

      d.RemoveParameters(False)
      Dim dr As DataRow
      dr = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = " & companyKey)
      If Not dr Is Nothing Then
         Dim cust As String
         cust = LCase(Utils.OverrideNull(dr("Customizations"), ""))
         If InStr(cust, "newcf") > 0 Then
            useNewCF = True
         End If
         If InStr(cust, "calrario") > 0 Then
            customCalraRio = True
         End If
      End If

      restrictWhereClause = parms("restrictWhereClause")
      rptOptions = parms("options")
      Dim doc As XmlDocument

      'report conditions
      doc = parms("currConditions")
      rptConditions = doc.DocumentElement

      'report definition

      doc = parms("currentReport")
      rptDef = doc

      rptFields = doc.DocumentElement.SelectSingleNode("fields")
      rptGroups = doc.DocumentElement.SelectSingleNode("groups")
      rptConditionDef = doc.DocumentElement.SelectSingleNode("conditions")

      rptView = parms("currentView")
      rptViewName = XMLGetAttrValue(rptView.DocumentElement, "Name")
      Dim sHideFields As String
      sHideFields = XMLGetAttrValue(rptView.DocumentElement, "HideFields")
      rptHideFields = sHideFields.Split(CChar(","))


      culture = Utils.OverrideBlank(parms("culture"), 1033L, "")
      timeZoneIndex = Utils.OverrideBlank(parms("timeZoneIndex"), 35L, "")  '35 is central time zone
      rptAdvancedOptions = parms("advancedOptions")

      Dim restrictGLCompanyWhereClause As String = ""
      Dim glCoVal As String = ""
      Dim glCoEntity As String = ""

      restrictGLCo = s.RestrictToGLCompany
      If restrictGLCo Then
         glCoVal = XMLGetAttrValue(rptView.DocumentElement, "AllowNullGLCompany")
         glCoEntity = XMLGetAttrValue(rptView.DocumentElement, "GLCompanyAccessEntity")

         'get restrict gl company where clause. We pass the hide fields to make sure a restricted GL company field is not in the display 
         restrictGLCompanyWhereClause = getRestrictGLCompanyWhereClause(sHideFields, glCoVal, glCoEntity)
         restrictWhereClause = restrictWhereClause & restrictGLCompanyWhereClause
      End If

      If parms.Contains("customReportAssignedProjectOnly") Then
         If Utils.OverrideBlank(XMLGetAttrValue(rptView.DocumentElement, "ProjectData"), False, "") Then
            If Not s.Right("prjAccessAny") Then
               If Utils.OverrideBlank(parms("customReportAssignedProjectOnly"), False, "") Then
                  If restrictWhereClause.Length > 0 Then
                     restrictWhereClause &= " AND "
                  End If
                  restrictWhereClause &= " ProjectKey IN (SELECT ProjectKey FROM tAssignment (nolock) Where UserKey = " & userKey.ToString & ")"
               End If
            End If
         End If
      End If

      '======================================================
      'CF Code Begin------------------
      'The CF code is placed here since the CF data are generated elsewhere in a prior call
      If Len(XMLGetAttrValue(rptView.DocumentElement, "CFLabel")) > 0 Then
         cfPrefix1 = "CF_" & XMLGetAttrValue(rptView.DocumentElement, "CFLabel") & "_"
      Else
         cfPrefix1 = "CF_"
      End If

      cfRootTable1 = XMLGetAttrValue(rptView.DocumentElement, "RootTable")
      cfRootKeyField1 = XMLGetAttrValue(rptView.DocumentElement, "CFKeyField")
      cfKeyField1 = XMLGetAttrValue(rptView.DocumentElement, "CFKeyField")
      cfEntity1 = XMLGetAttrValue(rptView.DocumentElement, "Entity")
      cfLabel1 = XMLGetAttrValue(rptView.DocumentElement, "CFLabel")


      cfPrefix2 = "CF_" & XMLGetAttrValue(rptView.DocumentElement, "CFLabel2") & "_" '"CF2_"   '<--- DESIGNATES THE TABLE NAME
      cfRootTable2 = XMLGetAttrValue(rptView.DocumentElement, "RootTable2") '<--ROOT TABLE. In this care project.
      cfRootKeyField2 = XMLGetAttrValue(rptView.DocumentElement, "RootTableCFKey2") '<-- JOINS CF2 TO ROOT TABLE. In this case pj_uniqueid.
      cfKeyField2 = XMLGetAttrValue(rptView.DocumentElement, "CFKeyField2") '<--JOINS CF2 to ROOT TABLE (*cfRootTable2*) above.
      cfEntity2 = XMLGetAttrValue(rptView.DocumentElement, "Entity2") '<-- ENTITY NAME.
      cfLabel2 = XMLGetAttrValue(rptView.DocumentElement, "CFLabel2") '<-- ROOT TABLE NAME

      cfPrefix3 = "CF_" & XMLGetAttrValue(rptView.DocumentElement, "CFLabel3") & "_"
      cfRootTable3 = XMLGetAttrValue(rptView.DocumentElement, "RootTable3")
      cfRootKeyField3 = XMLGetAttrValue(rptView.DocumentElement, "RootTableCFKey3")
      cfKeyField3 = XMLGetAttrValue(rptView.DocumentElement, "CFKeyField3")
      cfEntity3 = XMLGetAttrValue(rptView.DocumentElement, "Entity3")
      cfLabel3 = XMLGetAttrValue(rptView.DocumentElement, "CFLabel3")
      'CF Code End--------------------
      '=======================================================

      useTimelineFields = Utils.OverrideBlank(XMLGetAttrValue(rptView.DocumentElement, "TimelineFields"), False, "")

      getSchema(rptViewName)
      getCustomFields(True)

      If rptConditions.Name <> "customReport" Then
         saveConditions(kListings, reportID & Utils.OverrideBlank(parms("reportFilter"), ""), reportKey) 'Save to reports last run condition. If we make it to here, valid conditions were passed
      End If

      buildListingSelect()
      If sqlSelect.Length = 0 Then
         appendError("You must select at least one column to display", "row", "", "")
      End If
      buildListingWhere()
      buildListingFrom()
      buildListingGroupBy() 'rawDesc
      buildListingOrderBy() 'rawDesc

      If Not useNewCF Then
         If useCF1 Then
            createListingCFTable1()
         End If
         If useCF2 Then
            createListingCFTable2()
         End If
         If useCF3 Then
            createListingCFTable3()
         End If
      End If

      If useTimelineFields Then
         '------------------------------------------------------------------------------------------------------------------
         'This portion creates a temp table for use in getting effective dates for timeline tables. We just create the temp table containing the necessary information at this point. Other support code has
         'previously been written that will create the joins on this table at the time the SQL statement is created.
         'Creates temp table named #tltable
         '------------------------------------------------------------------------------------------------------------------
         createListingTLTable()
      End If

      '--------------------------------------------------------------------------------------------------------------------------
      'SQL execution and val only goes to here if there are no errors
      '--------------------------------------------------------------------------------------------------------------------------
      If Not errorsExist Then
         selectListingData()
         updateReportStats(reportKey)
         dropListingTempTables()
      End If

      setEndTime()


      Return response

   End Function
#End Region

   '==================================================================================================================================
   '=============================================   END LISTING SEGMENT  ============================================================
   '==================================================================================================================================


End Class
End Namespace
