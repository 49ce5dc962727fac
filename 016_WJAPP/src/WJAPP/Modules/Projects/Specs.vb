' Serves client requests for spec sheets attached to projects, campaigns, leads and project
' requests: listing them, loading single sheets and their versions with custom field values,
' saving, copying and deleting them, and validating imported rows. Each request method starts with
' initRequest and returns early with response when it fails; most then check access with
' checkAccess or specSheetInCompany before calling stored procedures and filling data. Campaign
' keys arrive with either sign, and several methods flip them; the edit views report a campaign as
' a project whose ProjectKey is the negated CampaignKey. updateEDI reuses updateSpec by building a
' request for it, and prepImport and validateData serve IValidation imports.
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects

''' <summary>
''' prepImport and validateData below are this class's IValidation implementation for imported spec
''' sheet rows; the other public functions take an ASObject request and return the response object.
''' </summary>
Public Class Specs
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements IValidation


#Region "Request Functions"

    ''' <summary>
    ''' Loads one spec sheet for editing. Setup data is packaged only on a first load, the key is
    ''' checked against the company, and the sheet is read with sptSpecSheetGet. It may then be
    ''' swapped for the row returned by sptSpecSheetGetByID, and it gets its custom field values
    ''' under "CF" before going out as data("spec").
    ''' </summary>
    Public Function initEditSingle(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        ' When initRequest fails, its response is returned as is and nothing below runs; every
        ' request method in this class opens the same way.
        If initRequest(request, True, True) = False Then Return response

        Dim specSheetKey As Long = u.OverrideBlank(parms("specSheetKey"), 0)
        If loaded("loaded") = False Then

            ' packageSetup runs only while loaded("loaded") is false, so repeated calls skip it;
            ' the comma-separated lists name the rights and preferences it receives.
            packageSetup(Me.data, , "prjviewspecs,prjeditspecs", "RequireApprovalForSpecChanges,AutoRevisionSpecs", "projectSpecSheets")
        End If

        ' The ownership check comes before any spec data is read, so a key from another company,
        ' or a key of 0, is denied rather than looked up.
        If Not specSheetInCompany(specSheetKey) Then Return setResponseAccessDenied()

        'Fetch Specsheet
        d.RemoveParameters()
        d.AddParameter("@SpecSheetKey", specSheetKey)
        Dim spec As com.TheSilentGroup.Fluorine.ASObject = d.ExecuteASObject("sptSpecSheetGet")
        ' A sheet whose Status is not 4 is refetched by its FieldSetKey and SpecID, so the object
        ' returned can be a different row from the key asked for. For example, key 10 with Status
        ' 2 is replaced by whatever sptSpecSheetGetByID returns for that FieldSetKey and SpecID.
        If spec("Status") <> 4 Then
            d.RemoveParameters()
            d.AddParameter("@FieldSetKey", spec("FieldSetKey"))
            d.AddParameter("@SpecID", spec("SpecID"))
            spec = d.ExecuteASObject("sptSpecSheetGetByID")
        End If

        'Fetch Custom Field Value
        Dim cf As New CFManager
        ' d.Populated here follows the last query run, which is the sptSpecSheetGetByID call
        ' whenever the sheet was refetched.
        If d.Populated Then
            spec("CF") = cf.loadCF(spec("FieldSetKey"), u.OverrideNull(spec("CustomFieldKey"), 0), False, userKey)
        End If

        data("spec") = spec

        Return setResponse()


    End Function

    ''' <summary>
    ''' Builds the edit view for an entity's specs. It makes a project-shaped header for a project,
    ''' campaign or lead, lists the entity's spec sheets with their custom field values, and adds
    ''' the sheets of every project in the campaign when the entity is a campaign. It also sends the
    ''' active spec custom field definitions. Entity names other than project, campaign or lead are
    ''' denied.
    ''' </summary>
    Public Function initEdit(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, True) = False Then Return response

        Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0)
        Dim entity As String = u.OverrideBlank(parms("Entity"), "Project")

        Dim row As DataRow
        Dim project As New com.TheSilentGroup.Fluorine.ASObject

        Select Case u.OverrideBlank(parms("Entity")).ToLower
            Case "project"
                If checkAccess("tProject", u.OverrideBlank(parms("EntityKey"), 0), , True) = False Then Return setResponseAccessDenied()
                row = f.GetProjectRow(entityKey)
                project("ProjectKey") = row("ProjectKey")
                project("ProjectNumber") = row("ProjectNumber")
                project("ProjectName") = row("ProjectName")
                project("ClientName") = row("ClientName")
                project("ClientKey") = row("ClientKey")
                project("CampaignKey") = row("CampaignKey")
                project("AccessClient") = 0
                ' AccessClient stays 0 unless the row has a ClientKey, in which case it holds the
                ' checkAccess result for that client company.
                If u.OverrideNull(row("ClientKey")) <> "" Then project("AccessClient") = checkAccess("tCompany", row("ClientKey"), , True)
                project("Active") = row("Active")
                data("Project") = project
            Case "campaign"
                ' The campaign key is negated before the access check and all later queries, and
                ' the header reports ProjectKey as the negated CampaignKey. For example, an
                ' EntityKey of -25 is checked as campaign 25, and the header gets ProjectKey -25.
                entityKey = entityKey * -1
                If checkAccess("tCampaign", entityKey, , True) = False Then Return setResponseAccessDenied()
                row = f.GetCampaignRow(entityKey)
                project("ProjectKey") = row("CampaignKey") * -1
                project("ProjectNumber") = row("CampaignID")
                project("ProjectName") = row("CampaignName")
                project("ClientName") = row("CompanyName")
                project("ClientKey") = row("ClientKey")
                project("AccessClient") = 0
                If u.OverrideNull(row("ClientKey")) <> "" Then project("AccessClient") = checkAccess("tCompany", row("ClientKey"), , True)
                project("Active") = row("Active")
                data("Project") = project
            ' Leads get an empty header with only AccessClient set, and no access check is made
            ' for them here.
            Case "lead"
                project("AccessClient") = 0
                data("Project") = project
            Case Else
                Return setResponseAccessDenied()
        End Select

        If loaded("loaded") = False Then
            packageSetup(Me.data, , "prjviewspecs,prjeditspecs,useOpp,pr_viewrequests,client_editprojectspecs,adminUserSettings", _
                                 "RequireCampaignProjectClientMatch,RequireApprovalForSpecChanges,AutoRevisionSpecs", _
                                 "projectSpecSheets|campaignSpecSheets")
        End If

        d.RemoveParameters()
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        d.AddParameter("@UserKey", userKey)
        Dim specTable As DataTable = d.ExecuteDataTable("sptSpecSheetGetList")

        'Fetch Custom Field Values
        Dim cf As New CFManager

        Dim specs As New ArrayList
        Dim projSpecs As New ArrayList

        ' Each spec row becomes an ASObject carrying its custom field values under "CF";
        ' OldCustomFieldKey is passed as the last argument to loadCF, after two skipped optional
        ' arguments.
        For Each r As DataRow In specTable.Rows
            Dim obj As New com.TheSilentGroup.Fluorine.ASObject
            obj = u.getASObjectFromDataRow(r)
            If u.OverrideBlank(parms("Entity")).ToLower = "campaign" Then
                obj("DisplayName") = project("DisplayName")
            End If
            obj("CF") = cf.loadCF(r("FieldSetKey"), u.OverrideNull(r("CustomFieldKey"), 0), False, userKey, , , u.OverrideNull(r("OldCustomFieldKey"), 0))
            specs.Add(obj)
        Next

        ' For a campaign, each project returned by sptCampaignGetProjectList (tasks excluded) has
        ' its own spec list fetched as Entity "Project". Those specs are tagged with the project's
        ' DisplayName and kept in projSpecs, apart from the campaign's own specs. Parameters are
        ' cleared before every inner query because the same command object is reused in the loop.
        If u.OverrideBlank(parms("Entity")).ToLower = "campaign" Then
            d.RemoveParameters()
            d.AddParameter("@CampaignKey", entityKey)
            d.AddParameter("@IncludeTasks", 0)
            dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptCampaignGetProjectList")
            For Each projRow As DataRow In dt.Rows
                d.RemoveParameters()
                d.AddParameter("@Entity", "Project")
                d.AddParameter("@EntityKey", projRow("ProjectKey"))
                d.AddParameter("@UserKey", userKey)
                Dim dt2 As DataTable = d.ExecuteDataTable("sptSpecSheetGetList")
                For Each r2 As DataRow In dt2.Rows
                    Dim obj As New com.TheSilentGroup.Fluorine.ASObject
                    obj = u.getASObjectFromDataRow(r2)
                    obj("DisplayName") = projRow("DisplayName")
                    obj("CF") = cf.loadCF(r2("FieldSetKey"), u.OverrideNull(r2("CustomFieldKey"), 0), False, userKey, , , u.OverrideNull(r2("OldCustomFieldKey"), 0))
                    projSpecs.Add(obj)
                Next
            Next
        End If

        ' Both arrays are always set; projSpecs stays empty for projects and leads.
        data("specs") = specs.ToArray
        data("projSpecs") = projSpecs.ToArray

        'Get Customfield Definitions for spec custom fields
        d.RemoveParameters()
        ' Definitions are limited to this company's active custom fields associated with "Spec".
        d.AddParameter("@OwnerEntityKey", companyKey)
        d.AddParameter("@AssociatedEntity", "Spec")
        d.AddParameter("@Active", 1)
        Dim dtDefs As DataTable = d.ExecuteDataTable("spCF_tFieldDefGetListModified")

        data("specCustomFields") = u.getArrayFromDataTable(dtDefs)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Sets up the project spec page without loading any specs. The header logic matches initEdit,
    ''' but access is checked through checkAccess without its trailing True argument. The rights
    ''' list also includes prjdeletespecs, and WebDAV setup is added on the first load.
    ''' </summary>
    Public Function initEditProject(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, True) = False Then Return response

        Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0)
        Dim entity As String = u.OverrideBlank(parms("Entity"), "Project")

        Dim row As DataRow
        Dim project As New com.TheSilentGroup.Fluorine.ASObject
        Select Case u.OverrideBlank(parms("Entity")).ToLower
            Case "project"
                If checkAccess("tProject", u.OverrideBlank(parms("EntityKey"), 0)) = False Then Return setResponseAccessDenied()
                row = f.GetProjectRow(entityKey)
                project("ProjectKey") = row("ProjectKey")
                project("ProjectNumber") = row("ProjectNumber")
                project("ProjectName") = row("ProjectName")
                project("ClientName") = row("ClientName")
                project("ClientKey") = row("ClientKey")
                project("CampaignKey") = row("CampaignKey")
                project("AccessClient") = 0
                If u.OverrideNull(row("ClientKey")) <> "" Then project("AccessClient") = checkAccess("tCompany", row("ClientKey"), , True)
                project("Active") = row("Active")
                data("Project") = project
            Case "campaign"
                entityKey = entityKey * -1
                If checkAccess("tCampaign", entityKey) = False Then Return setResponseAccessDenied()
                row = f.GetCampaignRow(entityKey)
                project("ProjectKey") = row("CampaignKey") * -1
                project("ProjectNumber") = row("CampaignID")
                project("ProjectName") = row("CampaignName")
                project("ClientName") = row("CompanyName")
                project("ClientKey") = row("ClientKey")
                project("AccessClient") = 0
                If u.OverrideNull(row("ClientKey")) <> "" Then project("AccessClient") = checkAccess("tCompany", row("ClientKey"), , True)
                project("Active") = row("Active")
                data("Project") = project
            Case "lead"
                project("AccessClient") = 0
                data("Project") = project
            Case Else
                Return setResponseAccessDenied()
        End Select


        If loaded("loaded") = False Then

            packageSetup(Me.data, , "prjviewspecs,prjeditspecs,prjdeletespecs,useOpp,pr_viewrequests,client_editprojectspecs,adminUserSettings", _
                                     "RequireCampaignProjectClientMatch,RequireApprovalForSpecChanges,AutoRevisionSpecs", _
                                     "projectSpecSheets|campaignSpecSheets")

            ' WebDAV setup runs only inside the first-load branch, after packageSetup, and writes
            ' into the same data object.
            WebDAVUtils.initWebdav(companyKey, userKey, data)

        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns an entity's specs in one of three shapes. With useGridMode above 0, each spec
    ''' carries its custom field values and the definitions are added. With withCustomFields above
    ''' 0, custom field values are flattened into CF_Spec_ columns by getEntitySpecsWithCF.
    ''' Otherwise the plain list is added as the "specs" table.
    ''' </summary>
    Public Function getEntitySpecs(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, True) = False Then Return response

        Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0)
        Dim entity As String = u.OverrideBlank(parms("Entity"), "Project")

        'Grid mode loads the specs with their custom field values
        Dim gridMode As Int16 = u.OverrideBlank(parms("useGridMode"), 0)

        'Check Access Rights for Entity
        Select Case entity.ToLower
            ' Only projects and campaigns are access-checked here; leads and other entities go
            ' straight to the queries.
            Case "project"
                If Not checkAccess("tProject", entityKey) Then Return setResponseAccessDenied()
            Case "campaign"
                ' Math.Abs lets either sign pass the same campaign check, so -25 and 25 both check
                ' campaign 25, while the signed key is what reaches sptSpecSheetGetList.
                If Not checkAccess("tCampaign", Math.Abs(entityKey)) Then Return setResponseAccessDenied()
        End Select

        If gridMode > 0 Then
            d.RemoveParameters()
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)
            d.AddParameter("@UserKey", userKey)
            Dim specTable As DataTable = d.ExecuteDataTable("sptSpecSheetGetList")

            'Fetch Custom Field Values
            Dim cf As New CFManager

            Dim specs As New ArrayList

            For Each r As DataRow In specTable.Rows
                Dim obj As New com.TheSilentGroup.Fluorine.ASObject
                obj = u.getASObjectFromDataRow(r)
                obj("CF") = cf.loadCF(r("FieldSetKey"), u.OverrideNull(r("CustomFieldKey"), 0), False, userKey, , , u.OverrideNull(r("OldCustomFieldKey"), 0))
                specs.Add(obj)
            Next
            data("specs") = specs.ToArray

            'Get Customfield Definitions for spec custom fields
            d.RemoveParameters()
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", "Spec")
            d.AddParameter("@Active", 1)
            Dim dtDefs As DataTable = d.ExecuteDataTable("spCF_tFieldDefGetListModified")

            data("specCustomFields") = u.getArrayFromDataTable(dtDefs)
        Else
            ' The cfColumns parameter decides which custom field columns are merged; when it names
            ' no CF_Spec_ column, getEntitySpecsWithCF returns the plain list with only the
            ' definitions added.
            If u.OverrideBlank(parms("withCustomFields"), 0) > 0 Then
                getEntitySpecsWithCF(entity, entityKey, u.OverrideBlank(parms("cfColumns")))
            Else
                d.RemoveParameters()
                d.AddParameter("@Entity", entity)
                d.AddParameter("@EntityKey", entityKey)
                d.AddParameter("@UserKey", userKey)
                Dim specTable As DataTable = d.ExecuteDataTable("sptSpecSheetGetList")

                addTable(specTable, "specs")
            End If
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Get specs with spec CF columns appended as CF_Spec_* columns.
    ''' </summary>
    Private Sub getEntitySpecsWithCF(ByVal entity As String, ByVal entityKey As Long, ByVal cfColumns As String)

        'getting spec cf definitions
        d.RemoveParameters()
        ' Definitions come first because each needs a ColumnID and DisplayTypeID before it is sent
        ' to the client; both columns are added empty and filled below.
        d.AddParameter("@OwnerEntityKey", companyKey)
        d.AddParameter("@AssociatedEntity", "Spec")
        d.AddParameter("@Active", 1)
        Dim dtDefs As DataTable = d.ExecuteDataTable("spCF_tFieldDefGetListModified")
        dtDefs.Columns.Add("ColumnID", GetType(String))
        dtDefs.Columns.Add("DisplayTypeID", GetType(Int32))

        'getting cf displayTypeID so it is not 0 in grid html.
        Dim cfDisplayTypes As New Dictionary(Of String, Int32)(StringComparer.OrdinalIgnoreCase)
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' Only field sets associated with "Spec" are considered, and FieldName matching is
        ' case-insensitive through the dictionary's comparer.
        For Each rFieldSet As DataRow In d.ExecuteDataTable("spCF_InitLoadFieldSets").Rows
            If (u.OverrideNull(rFieldSet("AssociatedEntity"), "") = "Spec") Then
                Dim cf As String = u.OverrideNull(rFieldSet("FieldName"), "")
                If cf.Length > 0 AndAlso Not cfDisplayTypes.ContainsKey(cf) Then  ' Only the first field set found for a field name sets its display type
                    cfDisplayTypes.Add(cf, u.OverrideNull(rFieldSet("DisplayType"), 0))
                End If
            End If
        Next
        ' A definition whose FieldName matches no field set keeps the default 0 that TryGetValue
        ' leaves in displayType.
        For Each r As DataRow In dtDefs.Rows
            Dim displayType As Int32 = 0
            cfDisplayTypes.TryGetValue(u.OverrideNull(r("FieldName"), ""), displayType)
            r("DisplayTypeID") = displayType ' set display type meta data 
        Next


        'Must create one spec per cf from the dtDefs query
        Dim dtDefsLimited As DataTable = dtDefs.Clone
        Dim hashCFID As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
        For Each rDef As DataRow In dtDefs.Rows
            Dim cfColumnID As String = specCFColumnID(u.OverrideNull(rDef("FieldName"), ""))
            If cfColumnID.Length = 0 Then Continue For  ' fieldName is not a valid column name
            ' ColumnID is written into the source row before its ItemArray is copied, so the kept
            ' row carries it too.
            rDef("ColumnID") = cfColumnID
            Dim active As Boolean = Not (u.OverrideNull(rDef("Caption"), "").StartsWith("(InActive)"))
            Dim r0 As DataRow = Nothing
            If Not hashCFID.TryGetValue(cfColumnID, r0) Then
                Dim r1 As DataRow = dtDefsLimited.NewRow
                r1.ItemArray = rDef.ItemArray
                dtDefsLimited.Rows.Add(r1)
                hashCFID.Add(cfColumnID, r1)
            Else
                If active AndAlso u.OverrideNull(r0("Caption"), "").StartsWith("(InActive)") Then
                    r0.ItemArray = rDef.ItemArray
                End If
            End If
        Next
        data("specCustomFields") = u.getArrayFromDataTable(dtDefsLimited)

        ' Only these four entity names give a context; any other entity skips the merge and gets
        ' the plain list.
        Dim sContext As String = ""
        Select Case entity.ToLower
            Case "project"
                sContext = "Project"
            Case "campaign"
                sContext = "Campaign"
            Case "lead"
                sContext = "Lead"
            Case "projectrequest"
                sContext = "ProjectRequest"
        End Select
        ' IndexOf is case-sensitive, so cfColumns must contain "CF_Spec_" exactly for values to be
        ' merged.
        Dim addCF As Boolean = sContext.Length > 0 AndAlso (cfColumns.IndexOf("CF_Spec_") > -1)
        Dim specTable As DataTable
        If (addCF) Then
            ' AutoCloseConnection is held False across the merge, the list query and the SELECT
            ' from #tCustomFields1, a session-scoped SQL Server temp table that the SELECT expects
            ' mergeSPCustomFields to have filled. Finally sets it back to True even if one of the
            ' calls throws.
            d.AutoCloseConnection = False
            Try
                ' merge the spec custom field values into a temp table
                Dim cf1 As New CFManager
                ' The filter takes this entity's spec sheets with Status 4; sContext can only be
                ' one of the four fixed names chosen above.
                Dim specCFWhere As String = "Entity = '" + sContext + "' AND EntityKey = " + entityKey.ToString + " AND Status = 4"
                cf1.mergeSPCustomFields(d, companyKey, cfColumns, "Spec", "tSpecSheet", "Spec", specCFWhere, "Spec")
                ' Use the merged temp table to append spec cf values to spec info
                d.RemoveParameters()
                d.AddParameter("@Entity", entity)
                d.AddParameter("@EntityKey", entityKey)
                d.AddParameter("@UserKey", userKey)
                specTable = d.ExecuteDataTable("sptSpecSheetGetList")
                d.RemoveParameters()
                mergeSpecCFValues(specTable, d.ExecuteDataTable(CommandType.Text, "SELECT * FROM #tCustomFields1"))
            Finally
                d.AutoCloseConnection = True
            End Try
        Else
            d.RemoveParameters()
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)
            d.AddParameter("@UserKey", userKey)
            specTable = d.ExecuteDataTable("sptSpecSheetGetList")
        End If
        addTable(specTable, "specs")

    End Sub

    ''' <summary>
    ''' Copy the CF_ column values into the specs table, matched by CustomFieldKey.
    ''' </summary>
    Private Sub mergeSpecCFValues(ByVal specs As DataTable, ByVal cfValues As DataTable)
        ' A missing or empty values table leaves specs exactly as it was, with no CF_ columns
        ' added.
        If cfValues Is Nothing OrElse cfValues.Rows.Count = 0 Then Exit Sub
        ' Consolidate cfValues to one row for a given CustomFieldKey
        Dim hash As New Dictionary(Of Long, DataRow)
        ' Only the first row for each positive CustomFieldKey is kept; later duplicates and keys
        ' of 0 or below are ignored.
        For Each cfValue As DataRow In cfValues.Rows
            Dim customFieldKey As Long = u.OverrideNull(cfValue("CustomFieldKey"), 0)
            If customFieldKey > 0 AndAlso Not hash.ContainsKey(customFieldKey) Then
                hash.Add(customFieldKey, cfValue)
            End If
        Next
        ' add the CF_ columns that specs does not have yet
        Dim cfColumns As New List(Of DataColumn)
        ' Only CF_ columns the specs table lacks are added and filled, so a column specs already
        ' has keeps its own values.
        For Each c As DataColumn In cfValues.Columns
            If c.ColumnName.StartsWith("CF_") AndAlso Not specs.Columns.Contains(c.ColumnName) Then
                specs.Columns.Add(c.ColumnName, c.DataType)
                cfColumns.Add(c)
            End If
        Next
        For Each r As DataRow In specs.Rows
            Dim r2 As DataRow = Nothing
            ' Spec rows with no CustomFieldKey, or one missing from the hash, keep DBNull in the
            ' added columns.
            If hash.TryGetValue(u.OverrideNull(r("CustomFieldKey"), 0), r2) Then
                For Each c As DataColumn In cfColumns
                    r(c.ColumnName) = r2(c.ColumnName)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Convert spec CF fieldName to a DB column name with CF_ prefix.
    ''' </summary>
    Private Function specCFColumnID(fieldName As String) As String
        If fieldName.Length = 0 Then Return ""
        ' Spaces, dots and hyphens become underscores after the prefix, and other characters are
        ' left as they are. For example, "Paper Size" gives "CF_Spec_Paper_Size" and "v1.2-a"
        ' gives "CF_Spec_v1_2_a"; an empty name returns "", which the caller skips.
        Return Replace(Replace(Replace("CF_Spec_" + fieldName, " ", "_"), ".", "_"), "-", "_")
    End Function

    ''' <summary>
    ''' Returns one spec sheet by selectedSpecSheetKey with its custom field values. Unlike
    ''' initEditSingle it does no Status-based refetch and no setup packaging.
    ''' </summary>
    Public Function getEntitySpecSheet(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If initRequest(request, True, True) = False Then Return response

        Dim specKey As Long = u.OverrideBlank(parms("selectedSpecSheetKey"), 0)

        If Not specSheetInCompany(specKey) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@SpecSheetKey", specKey)
        Dim obj As com.TheSilentGroup.Fluorine.ASObject = d.ExecuteASObject("sptSpecSheetGet")

        'Get Custom Field Value
        Dim cf As New CFManager
        If d.Populated Then
            obj("CF") = cf.loadCF(obj("FieldSetKey"), u.OverrideNull(obj("CustomFieldKey"), 0), False, userKey)
        End If

        data("spec") = obj
        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists a spec sheet's versions, each with its custom field values loaded using
    ''' RevisedCustomFieldKey as the last loadCF argument.
    ''' </summary>
    Public Function initVersions(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, True) = False Then Return response

        Dim specSheetKey As Long = u.OverrideBlank(parms("specSheetKey"), 0)
        If loaded("loaded") = False Then

            packageSetup(Me.data, , "prjviewspecs, prjeditspecs, useOpp, pr_viewrequests, client_editprojectspecs, adminUserSettings", _
                               "RequireCampaignProjectClientMatch, RequireApprovalForSpecChanges, AutoRevisionSpecs", _
                               "projectSpecSheets|campaignSpecSheets")

        End If

        If Not specSheetInCompany(specSheetKey) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@SpecSheetKey", specSheetKey)

        Dim versionTable As DataTable = d.ExecuteDataTable("sptSpecSheetGetVersionList")

        'Fetch Custom Field Values
        Dim cf As New CFManager

        Dim specs As New ArrayList

        ' DateUpdated is converted to the user's local time before the rows are copied into
        ' ASObjects, so the objects carry the converted values.
        u.TableToLocalTime(versionTable, "DateUpdated", 0, userKey, Nothing)
        For Each r As DataRow In versionTable.Rows
            Dim obj As New com.TheSilentGroup.Fluorine.ASObject
            obj = u.getASObjectFromDataRow(r)
            obj("CF") = cf.loadCF(r("FieldSetKey"), u.OverrideNull(r("CustomFieldKey"), 0), False, userKey, , , u.OverrideNull(r("RevisedCustomFieldKey"), 0))
            specs.Add(obj)
        Next

        data("versions") = specs.ToArray

        Return setResponse()

    End Function


    ''' <summary>
    ''' Lists the company's active spec field sets and loads each set's custom fields with a custom
    ''' field key of 0, which gives the client each set's field layout.
    ''' </summary>
    Public Function loadSpecDefs(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) = False Then Return response
        d.RemoveParameters()

        d.AddParameter("@OwnerEntityKey", companyKey)
        d.AddParameter("@AssociatedEntity", "Spec")
        d.AddParameter("@Active", 1)
        Dim fieldSetTable As DataTable = d.ExecuteDataTable("spCF_tFieldSetGetList")

        Dim cf As New CFManager
        Dim obj As com.TheSilentGroup.Fluorine.ASObject
        Dim table As New ArrayList
        For Each row As DataRow In fieldSetTable.Rows
            obj = New com.TheSilentGroup.Fluorine.ASObject
            obj = u.getASObjectFromDataRow(row)
            obj("CF") = cf.loadCF(row("FieldSetKey"), 0, False, userKey)
            table.Add(obj)
        Next
        data("table") = table.ToArray

        Return setResponse()

    End Function

#End Region


#Region "getList View"

    ''' <summary>
    ''' Returns the raw spec list for an entity as the "specifications" table, and adds the table
    ''' only when d.Populated is true. Its parameter names are lowercase, unlike the other methods.
    ''' </summary>
    Public Function getList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) = False Then Return response

        Dim entity As String = u.OverrideBlank(parms("entity"), "")
        Dim entityKey As Long = u.OverrideBlank(parms("entityKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        dt = d.ExecuteDataTable("sptSpecSheetGetList")

        If d.Populated Then addTable(dt, "specifications")
        setEndTime()
        Return response

    End Function

#End Region


#Region "Update Specs"

    ''' <summary>
    ''' Saves a new or existing spec sheet. Custom fields are validated first, then
    ''' sptSpecSheetUpdate runs, and its return value is the resulting key, which can differ from
    ''' the one sent when a new version is made. Custom fields are saved against that key, inserts
    ''' and changes are logged, users are notified, and each changed custom field gets its own log
    ''' entry.
    ''' </summary>
    Public Function updateSpec(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) = False Then Return response

        Dim entity As String = u.OverrideBlank(parms("Entity"))
        Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0)
        Dim specSheetKey As Long = u.OverrideBlank(parms("SpecSheetKey"), 0)
        Dim autoRevisionSpecs As Int16 = u.OverrideBlank(parms("AutoRevisionSpecs"), 0)
        Dim specID As String = String.Empty
        Dim fullSpecID As String = String.Empty
        Dim log As String = String.Empty
        Dim parentName As String = String.Empty
        Dim newSpec As Boolean = True
        Dim updatedSpec As Boolean = False
        Dim specRow As com.TheSilentGroup.Fluorine.ASObject = Nothing
        Dim currentSpecSheet As com.TheSilentGroup.Fluorine.ASObject = Nothing
        Dim oldDraftMode As Int16 = 0
        Dim draftMode As Int16 = 0

        draftMode = u.OverrideBlank(parms("DraftMode"), 0)


        ' Campaign keys may be passed as negative values
        If entity = "Campaign" And entityKey < 0 Then
            ' For example, -25 becomes 25, so the update, the logs and the notification all use
            ' the positive campaign key.
            entityKey = entityKey * -1
        End If

        ' Project request specs are not auto revisioned
        If entity = "ProjectRequest" And parms("CF") IsNot Nothing Then
            ' Setting NoAutoRevision in parms passes it to @NoAutoRevision below, and only when
            ' the request carries CF values.
            parms("NoAutoRevision") = 1
        End If
        If entity = "ProjectRequest" And autoRevisionSpecs = 1 Then
            ' Clearing the local flag for project requests also changes the notification condition
            ' further down.
            autoRevisionSpecs = 0
        End If

        'Get Spec data for Update
        data("currentSpecSheetKey") = specSheetKey
        ' A key above 0 marks an existing sheet. Its current row is read before the update, so the
        ' later log comparisons see the old Subject and Description, and oldDraftMode supports the
        ' draft-to-final check. For new sheets currentSpecSheet stays Nothing and oldDraftMode
        ' stays 0.
        If specSheetKey > 0 Then
            newSpec = False
            d.RemoveParameters()
            d.AddParameter("@SpecSheetKey", specSheetKey)
            currentSpecSheet = d.ExecuteASObject("sptSpecSheetGet")
            oldDraftMode = u.OverrideBlank(currentSpecSheet("DraftMode"), 0)
        End If

        ' validate using CFManager 
        Dim cf As New CFManager
        ' Nothing is written unless the custom field values pass validation; on failure only the
        ' validation errors are returned.
        If cf.validate(parms("CF")) Then

            d.RemoveParameters()
            d.AddParameter("@SpecSheetKey", specSheetKey)
            d.AddParameter("@Subject", u.DBValue(u.OverrideBlank(parms("Subject"))))
            d.AddParameter("@Description", u.DBValue(u.OverrideBlank(parms("Description"))))
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)
            d.AddParameter("@FieldSetKey", u.OverrideBlank(parms("FieldSetKey"), 0))
            d.AddParameter("@CustomFieldKey", u.OverrideBlank(parms("CustomFieldKey"), 0))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@NoAutoRevision", u.OverrideBlank(parms("NoAutoRevision"), 0))
            d.AddParameter("@DraftMode", u.OverrideBlank(parms("DraftMode"), 0))
            d.ExecNonQuery("sptSpecSheetUpdate")
            data("specSheetKey") = d.ReturnValue

            ' Any returned key different from the one sent sets newVersion and reloads the sheet.
            ' An existing key 10 that returns 12 is a new version, and a new sheet sent as 0 that
            ' returns 15 also sets newVersion True.
            If specSheetKey <> data("specSheetKey") Then
                data("newVersion") = True


                d.RemoveParameters()
                d.AddParameter("@SpecSheetKey", data("specSheetKey"))
                data("spec") = d.ExecuteASObject("sptSpecSheetGet")

            Else
                data("newVersion") = False

            End If

            ' A returned key of 0 or less is reported as an error, and the custom field save and
            ' insert or update logs are skipped.
            If data("specSheetKey") <= 0 Then
                appendError("|0|There was an error updating this Specification|", "row")
            Else

                'Update Custom Fields
                cf.save(parms("CF"), "Spec", data("specSheetKey"), userKey)

                'Get data for action log
                If newSpec Then
                    ' New sheets are read back to get their SpecID and FullSpecID for the log
                    ' text.
                    d.RemoveParameters()
                    d.AddParameter("@SpecSheetKey", data("specSheetKey"))
                    specRow = d.ExecuteASObject("sptSpecSheetGet")
                    specID = u.OverrideBlank(specRow("SpecID"))
                    fullSpecID = u.OverrideBlank(specRow("FullSpecID"))
                    log = "Spec Sheet Inserted - ID " & fullSpecID & " - " & u.OverrideBlank(parms("Subject"))
                    If entity = "Project" Then
                        Dim row As DataRow = f.GetProjectRow(entityKey)
                        parentName = u.OverrideBlank(row("ProjectNumber")) & "  -  " & u.OverrideBlank(row("ProjectName"))
                        f.LogEvent(companyKey, userKey, "Spec Sheets", data("specSheetKey"), "Spec Sheet Inserted", entityKey, log, parentName)

                        ' Only project inserts raise the specSheetAdded automation event, with the
                        ' field set key as a string.
                        addAutomationEvent("project", "specSheetAdded", entityKey, CStr(u.OverrideBlank(parms("FieldSetKey"), 0)), u.OverrideBlank(data("specSheetKey")))

                    End If

                    If entity = "ProjectRequest" Then
                        Dim row As DataRow = f.GetProjectRequestRow(entityKey)
                        parentName = u.OverrideBlank(row("RequestID"))
                        f.LogEvent(companyKey, userKey, "Project Request", data("specSheetKey"), "Spec Sheet Inserted", 0, log, parentName)
                    End If

                    If entity = "Lead" Then
                        Dim row As DataRow = f.GetLeadRow(entityKey)
                        parentName = u.OverrideBlank(row("Subject"))
                        f.LogEvent(companyKey, userKey, "Spec Sheets", data("specSheetKey"), "Spec Sheet Inserted", 0, log, parentName)
                    End If

                    If entity = "Campaign" Then
                        Dim row As DataRow = f.GetCampaignRow(entityKey)
                        parentName = u.OverrideBlank(row("CampaignID"))
                        f.LogEvent(companyKey, userKey, "Spec Sheets", data("specSheetKey"), "Spec Sheet Inserted", 0, log, parentName, "", entityKey)
                    End If

                Else

                    ' Subject and Description changes each log a separate event under the original
                    ' key, comparing the row read before the update with the request values.
                    specID = u.OverrideBlank(currentSpecSheet("SpecID"))
                    fullSpecID = u.OverrideBlank(currentSpecSheet("FullSpecID"))
                    If (u.OverrideBlank(currentSpecSheet("Subject")) <> u.OverrideBlank(parms("Subject"))) Then
                        updatedSpec = True
                        log = "Spec Sheet Updated - ID " & fullSpecID & " - Subject changed to '" & u.OverrideBlank(parms("Subject")) & "' from '" & u.OverrideBlank(currentSpecSheet("Subject")) & "'"
                        f.LogEvent(companyKey, userKey, "Spec Sheets", specSheetKey, "Spec Sheet Updated", 0, log, specID)
                    End If
                    If (u.OverrideBlank(currentSpecSheet("Description")) <> u.OverrideBlank(parms("Description"))) Then
                        updatedSpec = True
                        log = "Spec Sheet Updated - ID " & fullSpecID & " - " & u.OverrideBlank(currentSpecSheet("Subject")) & " - Description changed to: '" & u.OverrideBlank(parms("Description")) & "' from '" & u.OverrideBlank(currentSpecSheet("Description")) & "'"
                        f.LogEvent(companyKey, userKey, "Spec Sheets", specSheetKey, "Spec Sheet Updated", 0, log, specID)
                    End If

                End If


            End If

            data("newSpecSheet") = newSpec

            ' Notifies when the saved key is positive and either a new or auto-revisioned sheet is
            ' saved out of draft, or, with auto-revision off, a sheet moves from draft (1) to
            ' final (0). New sheet, DraftMode 0: notified as added. Existing, AutoRevisionSpecs 1,
            ' DraftMode 0: notified as revised. Existing, AutoRevisionSpecs 0, old DraftMode 1,
            ' new 0: notified as added. Any save with DraftMode 1: no notice.
            If CLng(data("specSheetKey")) > 0 AndAlso (((specSheetKey = 0 Or autoRevisionSpecs = 1) And draftMode = 0) Or (autoRevisionSpecs = 0 And oldDraftMode = 1 And draftMode = 0)) Then
                log = "ID " & fullSpecID & " - " & u.OverrideBlank(parms("Subject"))

                If specSheetKey = 0 Or (autoRevisionSpecs = 0 And oldDraftMode = 1 And draftMode = 0) Then
                    ' CLng needs parms("FieldSetKey") to convert to a number at this point.
                    notifyUsersOfSpecSheetAdd(entity, entityKey, CLng(parms("FieldSetKey")), log, CLng(data("specSheetKey")), False)
                Else
                    notifyUsersOfSpecSheetAdd(entity, entityKey, CLng(parms("FieldSetKey")), log, CLng(data("specSheetKey")), True)
                End If
            End If


            ' Each key reported by cf.ChangedValues after the save gets one log entry. New sheets
            ' log under the returned key and their SpecID, existing sheets under the key sent and
            ' the SpecID from parms.
            For Each key As String In cf.ChangedValues
                log = "Spec Sheet Updated - ID " & fullSpecID & " - " & u.OverrideBlank(parms("Subject")) & ": " & key
                f.LogEvent(companyKey, userKey, "Spec Sheets", IIf(newSpec, data("specSheetKey"), specSheetKey), "CF_Field Updated", 0, log, IIf(newSpec, specID, u.OverrideBlank(parms("SpecID"))))
            Next


        Else
            ' Validation errors are returned twice, as the list in apiErrors and as an array in
            ' errors.
            response("apiErrors") = cf.errors
            response("errors") = cf.errors.ToArray
        End If

        Return setResponse()

    End Function

#End Region

    ''' <summary>
    ''' Returns a spec sheet with its daily action log feed. The feed is read under the entity name
    ''' "Spec Sheets", the category updateSpec logs with, and its ActionDate values are converted to
    ''' the user's local time.
    ''' </summary>
    Public Function getSpecSheetFeed(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) = False Then Return response

        Dim specSheetKey As Long = u.OverrideBlank(parms("SpecSheetKey"), 0)

        If Not specSheetInCompany(specSheetKey) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@SpecSheetKey", specSheetKey)
        data.Add("specSheet", u.getASObjectFromDataRow(d.ExecuteDataRow("sptSpecSheetGet")))

        d.RemoveParameters()
        d.AddParameter("@Entity", "Spec Sheets")
        d.AddParameter("@EntityKey", u.DBValue(specSheetKey, 0))
        dt = d.ExecuteDataTable("sptActionLogGetDailyFeedForEntity")
        u.TableToLocalTime(dt, "ActionDate", 0, userKey, Nothing)
        addTable(dt, "feed")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Emails the users subscribed to NEWSPECSHEET. A recipient row counts only if
    ''' AssignedToProject is true and a "|"-separated segment of Value3 starts, before its first
    ''' "*", with this FieldSetKey. For example, Value3 "12*a|40*b" matches FieldSetKey 40 on the
    ''' second segment. The subject says "Project" for project entities and "Campaign" for all
    ''' others, and the acting user is the sender.
    ''' </summary>
    Private Sub notifyUsersOfSpecSheetAdd(ByVal entity As String, ByVal entityKey As Long, ByVal FieldSetKey As Long, ByVal SpecSheetName As String, Optional ByVal SpecSheetKey As Long = 0, Optional ByVal revisedSpecSheet As Boolean = False)

        Dim f As New Functions
        Dim dsNotify As DataView
        Dim rv As System.Data.DataRowView

        Dim subject As String = ""
        Dim body As String = ""

        Dim row As DataRow = f.GetUserRow(userKey)
        Dim userName As String = ""
        Dim userEmail As String = ""

        ' Lowercasing lets the later comparison with "project" match any casing; every other
        ' entity gets the campaign wording.
        entity = entity.ToLower

        ' Without a user row the name and email stay empty, so the sender address is empty too.
        If Not row Is Nothing Then
            userName = u.OverrideNull(row("FirstName")) & " " & u.OverrideNull(row("LastName"))
            userEmail = u.OverrideBlank(row("Email"))
        End If

        d.RemoveParameters()
        d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "NEWSPECSHEET")
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@EntityKey", SqlDbType.Int, SpecSheetKey)
        dsNotify = d.ExecuteDataView("sptNotificationIDCompanyList")

        If d.Populated Then
            Dim hasUser As Boolean = False
            Dim email As New EmailV2(companyKey, userKey)
            With email

                For Each rv In dsNotify

                    'validate rv("Value3") for matching FieldSetKey, then send message
                    If u.OverrideBlank(rv("AssignedToProject"), False) Then
                        If (u.OverrideBlank(rv("Value3"))).Length > 0 Then
                            Dim specCodeType As String() = Split(CStr(rv("Value3")), "|")
                            For i As Integer = 0 To specCodeType.Length - 1
                                Dim spectypesList As String() = Split(specCodeType(i), "*")
                                ' Convert.ToInt64 needs the part before "*" to be numeric; Exit
                                ' For stops at the first matching segment, so each row adds its
                                ' address at most once.
                                If FieldSetKey = Convert.ToInt64(spectypesList(0)) Then 'If FieldSetKey matches, then send email.  If no match, skip.
                                    If u.ValidateEMail(u.OverrideNull(rv("Email")), "") Then
                                        .addTo(CStr(rv("Email")))
                                        hasUser = True
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next

                ' Nothing is sent unless at least one valid address matched.
                If hasUser Then

                    Dim oInfo As New com.TheSilentGroup.Fluorine.ASObject
                    oInfo("entity") = entity
                    oInfo("entityKey") = entityKey
                    oInfo("specSheetName") = SpecSheetName
                    oInfo("revisedSpecSheet") = revisedSpecSheet

                    ' The email page is processed before the subject and sender are set and before
                    ' sendMail is called.
                    .processEmailPage(EmailV2.EmailType.etNewSpecSheet, SpecSheetKey, oInfo)

                    If entity = "project" Then
                        If revisedSpecSheet Then
                            .subject = .localizeSubject("|36870|Spec Sheet '|", EmailV2.EmailType.etNewSpecSheet) & _
                                       SpecSheetName & .localizeSubject("|42626|' was revised on a Project '|", EmailV2.EmailType.etNewSpecSheet)
                        Else
                            .subject = .localizeSubject("|36870|Spec Sheet '|", EmailV2.EmailType.etNewSpecSheet) & _
                                       SpecSheetName & .localizeSubject("|36871|' was added to a Project '|", EmailV2.EmailType.etNewSpecSheet)
                        End If
                    Else
                        If revisedSpecSheet Then
                            .subject = .localizeSubject("|36870|Spec Sheet '|", EmailV2.EmailType.etNewSpecSheet) & _
                                       SpecSheetName & .localizeSubject("|42627|' was revised on a Campaign '|", EmailV2.EmailType.etNewSpecSheet)
                        Else
                            .subject = .localizeSubject("|36870|Spec Sheet '|", EmailV2.EmailType.etNewSpecSheet) & _
                                       SpecSheetName & .localizeSubject("|37405|' was added to a Campaign '|", EmailV2.EmailType.etNewSpecSheet)
                        End If
                    End If

                    .from = u.OverrideBlank(userEmail)

                    .sendMail("newItems")
                End If
            End With
        End If


    End Sub


#Region "Copy Spec"

    ''' <summary>
    ''' Copies the comma-separated spec sheet keys to a destination project or campaign. Empty
    ''' entries are dropped, so "3,,7" copies 3 and 7, and an empty list is rejected with an error.
    ''' A negative destination key or the entity "campaign" is checked as a campaign by absolute
    ''' value, and "project" as a project. Other entities get no destination check.
    ''' </summary>
    Public Function CopySpecs(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) = False Then Return response

        Dim ctr As Short
        Dim msg As String = ""
        Dim pos As Int32 = 5
        Dim keys As Array = CStr(parms("keys")).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim DestEntity As String = u.OverrideBlank(parms("entity"), "Project")
        Dim DestEntityKey As Long = u.OverrideBlank(parms("entityKey"), 0)

        If keys.Length < 1 Then
            appendError("You must select at lease one specification to copy", "row")
            Return response
        End If

        If DestEntityKey < 0 OrElse DestEntity.ToLower = "campaign" Then
            If Not checkAccess("tCampaign", Math.Abs(DestEntityKey)) Then Return setResponseAccessDenied()
        ElseIf DestEntity.ToLower = "project" Then
            If Not checkAccess("tProject", DestEntityKey) Then Return setResponseAccessDenied()
        End If

        ' ctr is a Short, so the loop supports at most 32768 keys, and CLng needs each key to be
        ' numeric.
        For ctr = 0 To keys.Length - 1
            CopySpecs(CLng(keys(ctr)), DestEntity, DestEntityKey)
        Next

        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Copies one spec sheet. A negative destination key turns into a positive Campaign key
    ''' whatever entity was given. Keys outside the company are skipped without an error. The custom
    ''' fields are copied first, and the sheet is inserted only when the source had none or the copy
    ''' produced a new key, so a failed custom field copy leaves the sheet uncopied.
    ''' </summary>
    Private Sub CopySpecs(ByVal SpecSheetKey As Long, ByVal DestEntity As String, ByVal DestEntityKey As Long)

        Dim lOldCustomFieldKey As Long
        Dim lNewCustomFieldKey As Long
        Dim DestKey As Long
        Dim DestinationEntity As String

        'Get Old Spec Data
        DestKey = DestEntityKey
        DestinationEntity = DestEntity

        If DestKey < 0 Then
            DestinationEntity = "Campaign"
            DestKey = DestKey * -1
        End If

        If Not specSheetInCompany(SpecSheetKey) Then Exit Sub

        d.RemoveParameters()
        d.AddParameter("@SpecSheetKey", SpecSheetKey)
        Dim rOld As DataRow = d.ExecuteDataRow("sptSpecSheetGet")

        If (d.Populated) Then
            lOldCustomFieldKey = u.OverrideNull(rOld("CustomFieldKey"), 0)

            'Duplicate the CustomField
            lNewCustomFieldKey = CopyCustomFields(lOldCustomFieldKey)

            ' Copy Spec to Destination Project/Campaign
            If lOldCustomFieldKey = 0 OrElse lNewCustomFieldKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, DestinationEntity)
                d.AddParameter("@EntityKey", SqlDbType.Int, DestKey)
                d.AddParameter("@FieldSetKey", SqlDbType.Int, u.OverrideNull(rOld("FieldSetKey")))
                d.AddParameter("@CustomFieldKey", SqlDbType.Int, lNewCustomFieldKey)
                d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.OverrideNull(rOld("Subject")))
                d.AddParameter("@Description", SqlDbType.Text, Len(u.OverrideNull(rOld("Description"))), u.OverrideNull(rOld("Description")))
                d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                d.AddParameter("@DraftMode", u.OverrideBlank(rOld("DraftMode"), 0))
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptSpecSheetInsert")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies a custom field group and returns its new key, or 0 when the source key is 0 or less
    ''' or the copy throws. CFManager errors replace response("errors") each time they occur, so
    ''' with several keys the last failing copy's errors remain. A thrown exception is added through
    ''' appendError instead.
    ''' </summary>
    Private Function CopyCustomFields(ByVal lCustomFieldKey As Long) As Long

        Dim customFields As New CFManager
        Dim lNewCustomFieldKey As Long

        'Get User Info
        Dim oUser As New DBSession
        oUser.Load("user", userKey)

        If lCustomFieldKey > 0 Then

            Try
                lNewCustomFieldKey = customFields.Copy(lCustomFieldKey, userKey)
                If customFields.errors.ToArray.Length > 0 Then
                    response("errors") = customFields.errors.ToArray
                End If

            Catch ex As Exception
                lNewCustomFieldKey = 0
                appendError(ex.Message, "row")

            End Try

            Return lNewCustomFieldKey

        Else
            Return 0

        End If

    End Function

#End Region


#Region "Delete Spec"

    ''' <summary>
    ''' Deletes a spec sheet and its custom field group once getDeletableSpecSheetRow allows it. The
    ''' sheet is deleted first and its object field set second.
    ''' </summary>
    Public Function deleteSpec(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) = False Then Return response

        Dim specKey As Long = u.OverrideBlank(parms("SpecSheetKey"), 0)

        Dim dr As DataRow = getDeletableSpecSheetRow(specKey)
        If dr Is Nothing Then Return setResponseAccessDenied()

        'Get CustomFields Group Key
        If u.OverrideBlank(parms("CustomFieldKey"), 0) = 0 Then parms("CustomFieldKey") = u.OverrideNull(dr("CustomFieldKey"), 0)
        If CLng(parms("CustomFieldKey")) <> u.OverrideNull(dr("CustomFieldKey"), 0) Then Return setResponseAccessDenied()

        'Delete the spec
        d.RemoveParameters()
        d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, parms("SpecSheetKey"), 0, 0)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
        d.ExecNonQuery("sptSpecSheetDelete")

        'Delete the customfields
        d.RemoveParameters()
        d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, parms("CustomFieldKey"), 0, 0)
        d.ExecNonQuery("spCF_tObjectFieldSetDelete")

        Return setResponse()

    End Function
    ''' <summary>
    ''' Deletes one spec sheet version and its custom field group, using the same access and
    ''' CustomFieldKey checks as deleteSpec but calling sptSpecSheetVersionDelete.
    ''' </summary>
    Public Function deleteVersionSpec(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) = False Then Return response

        Dim dr As DataRow = getDeletableSpecSheetRow(u.OverrideBlank(parms("SpecSheetKey"), 0))
        If dr Is Nothing Then Return setResponseAccessDenied()

        'Get CustomFields Group Key
        If u.OverrideBlank(parms("CustomFieldKey"), 0) = 0 Then parms("CustomFieldKey") = u.OverrideNull(dr("CustomFieldKey"), 0)
        If CLng(parms("CustomFieldKey")) <> u.OverrideNull(dr("CustomFieldKey"), 0) Then Return setResponseAccessDenied()

        'Delete the spec version
        d.RemoveParameters()
        d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, parms("SpecSheetKey"), 0, 0)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
        d.ExecNonQuery("sptSpecSheetVersionDelete")

        'Delete the customfields
        d.RemoveParameters()
        d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, parms("CustomFieldKey"), 0, 0)
        d.ExecNonQuery("spCF_tObjectFieldSetDelete")

        Return setResponse()

    End Function

    'Check the spec belongs to this company
    Private Function specSheetInCompany(ByVal specSheetKey As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@SpecSheetKey", specSheetKey)
        Dim dvValid As DataView = d.ExecuteDataView("sptSpecSheetValid")
        ' Denies when the query is not populated, returns Nothing, or returns no rows.
        Return d.Populated AndAlso dvValid IsNot Nothing AndAlso dvValid.Count > 0
    End Function

    'Check the spec belongs to this company and the user may delete it; returns its row, or Nothing when denied
    Private Function getDeletableSpecSheetRow(ByVal specSheetKey As Long) As DataRow
        'Check Delete rights using sptSpecSheetValid
        If Not specSheetInCompany(specSheetKey) Then Return Nothing

        'Find Entity and Entitykey of deleted Specsheet (could be Project, campaign, lead, etc..)
        d.RemoveParameters()
        d.AddParameter("@SpecSheetKey", specSheetKey)
        Dim dr As DataRow = d.ExecuteDataRow("sptSpecSheetGet")

        If d.Populated = False OrElse dr Is Nothing Then Return Nothing

        Dim entity As String = u.OverrideNull(dr("Entity"), "")
        Dim entityKey As Long = u.OverrideNull(dr("EntityKey"), 0)

        'Determine type of access for deleting spec
        Select Case entity
            Case "Project"
                If Not checkAccess("tProject", entityKey, "prjdeletespecs") Then Return Nothing
            Case "Campaign"
                If Not checkAccess("tCampaign", entityKey, "prjdeletespecs") Then Return Nothing
        End Select

        Return dr
    End Function

#End Region

#Region "UI Functions"


    ''' <summary>
    ''' Saves a spec sheet sent as one object by turning it into a request for updateSpec. The
    ''' entity is always "Project" with ProjectKey as its key. The subject falls back to the field
    ''' set's name, and FieldSetKey is taken from the fetched field set row rather than from the
    ''' sheet object.
    ''' </summary>
    Public Function updateEDI(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) = False Then Return response

        'Spec sheet data to pass on to updateSpec
        Dim spec As com.TheSilentGroup.Fluorine.ASObject = parms("specSheet")
        Dim fieldSetKey As Long = spec("FieldSetKey")
        Dim entityKey As Long = spec("ProjectKey")

        'Fetch the Custom Field fieldset name to use for spec subject if one wasn't passed in
        Dim fieldSet As New com.TheSilentGroup.Fluorine.ASObject
        d.RemoveParameters()
        d.AddParameter("@FieldSetKey", fieldSetKey)
        Dim dr As DataRow = d.ExecuteDataRow("spCF_tFieldSetGet")
        fieldSet = u.getASObjectFromDataRow(dr)

        'Set the Request Parameters
        Dim r As New RemoteObjectRequest(companyKey, userKey)
        r.clearParams()
        r.addParam("CF", spec("CF"))
        r.addParam("Description", u.OverrideNull(spec("Description"), String.Empty))
        r.addParam("EntityKey", u.OverrideBlank(entityKey, 0))
        r.addParam("Entity", "Project")
        r.addParam("Subject", u.OverrideBlank(spec("Subject"), u.OverrideNull(fieldSet("FieldSetName"), String.Empty)))
        r.addParam("SpecSheetKey", u.OverrideBlank(spec("SpecSheetKey"), 0))
        r.addParam("CustomFieldKey", u.OverrideBlank(spec("CustomFieldKey"), 0))
        r.addParam("NoAutoRevision", u.OverrideBlank(spec("NoAutoRevision"), 0))
        r.addParam("FieldSetKey", u.OverrideBlank(fieldSet("FieldSetKey"), 0))

        ' response is replaced by updateSpec's result; apiErrors is then copied into errors, and
        ' the saved key is lifted from its data to the top level.
        response = updateSpec(r)


        'Add the SpecSheetKey to the Response data for project request spec
        If response.ContainsKey("apiErrors") Then
            response("errors") = response("apiErrors")
        End If
        response.Add("specSheetKey", response("data")("specSheetKey"))

        Return setResponse()

    End Function


#End Region

#Region "Import/Export"

    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

        Dim f As New Functions
        Dim projKey As Long = 0
        Dim fieldsetKey As Long = 0

        With validation
            If .columnExists("FieldSetKey") Then
                fieldsetKey = .getFieldValue("FieldSetKey")
            Else
                fieldsetKey = f.validFieldSetID(.companyKey, .getFieldValue("FSID"), -1)
            End If
            .setEntityKey("FieldSetKey", fieldsetKey, , "Spec Sheet ID Prefix")

            If .columnExists("EntityKey") Then
                projKey = .getFieldValue("EntityKey")
            Else
                projKey = f.ValidProjectNumber(.companyKey, .getFieldValue("ProjectKey"))
            End If

            .setEntityKey("ProjectKey", projKey)
            .validLength("Subject", 200)
        End With
        Return Not validation.rowErrorsExist

    End Function

    ''' <summary>
    ''' Requires ProjectKey and FSID on each imported row, and returns True only when no row errors
    ''' were recorded.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

        With validation
            .required("ProjectKey")
            .required("FSID")
        End With
        Return Not validation.rowErrorsExist

    End Function

#End Region

End Class

End Namespace
