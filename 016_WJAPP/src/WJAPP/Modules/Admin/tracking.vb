' Serves the admin screens for tracking form definitions, custom field sets and field definitions,
' spec sheet copy, export and import, and approval step routing; each public handler takes a
' request object and returns a response object. A handler starts with initRequest and, in many
' cases, a checkAccess on an admin right chosen by feature or by associated entity, then passes
' request values to stored procedures or parameterized SQL text and puts the results into data or
' response. msAssociatedEntity is shared state: handlers set it from the request,
' setEntitySpecific derives msAvailableEntity and the two headers from it, and getCFRights,
' validateFieldDef, getAEFieldSet and insertAEfieldSet read it, so it must be set before those
' run. newFieldSetKey carries the key created by ImportSpecSheet back to importSpecDef.
#Region " Imports "

Imports WJAPP.Modules.Admin
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Xml
Imports System.IO
Imports System.Text.Encoding
Imports System.Web.Mail
Imports GALTEVIO.Framework
Imports System.Collections.Generic
Imports GALTEVIO
Imports WJAPP
Imports System.Data.SqlClient
Imports WJAPP.WJAPI

#End Region

Namespace WJAPP.Modules.Admin
    Public Class Tracking
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Class Variables "

        ''' <summary>
        ''' Its CompanyKey and UserKey are read only by the logEvent call in updateFieldset; every
        ''' other handler passes companyKey and userKey instead.
        ''' </summary>
        Dim s As New DBSession
        ''' <summary>
        ''' msAssociatedEntity is the entity named by the request, such as "Spec", "Forms" or
        ''' "PO_Header"; msAvailableEntity is the entity whose field definitions are listed and
        ''' saved for it, filled by setEntitySpecific, so "Project" maps to "General". Both live on
        ''' the instance, so a handler must set msAssociatedEntity and call setEntitySpecific before
        ''' reading either.
        ''' </summary>
        Dim msAvailableEntity, msAssociatedEntity As String
        ''' <summary>
        ''' Filled by setEntitySpecific and copied into the field set returned by loadFieldset. Only
        ''' the PO and Spec cases assign msListingHeader; for any other entity it keeps whatever
        ''' value the instance already held.
        ''' </summary>
        Dim msListingHeader, msHeader As String
        ''' <summary>
        ''' Reset to 0 at the start of ImportSpecSheet and set to the new key once the field set
        ''' insert succeeds; importSpecDef reads it to decide whether to send back the refreshed
        ''' list. insertFieldSet declares a local of the same name, which hides this field there.
        ''' </summary>
        Dim newFieldSetKey As Long

#End Region

#Region " Constructor "

        Public Sub New()

        End Sub

#End Region

#Region " Copy Spec Sheet "

        ''' <summary>
        ''' Duplicates a field set. The source row is read by copyFieldSetKey, a new set is inserted
        ''' with the name prefixed "Copy Of " and the FSID prefixed "CO_", every assigned field
        ''' definition is linked to the new set with its display order, and the new set's row is
        ''' returned in data("fieldSet"). Example: a source named "Main" with FSID "M1" becomes
        ''' "Copy Of Main" with FSID "CO_M1".
        ''' </summary>
        Public Function copySpecSheet(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim commandRights As String = "adminsetup_specsheet"
            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            ' The key arrives from the client and is cast to Integer here; it is used both to read
            ' the source set and, at the field copy step, to list its fields.
            Dim oldfieldsetkey As Integer = parms("copyFieldSetKey")

            'get found set info
            d.RemoveParameters(False)
            d.AddParameter("@FieldSetKey", oldfieldsetkey)
            Dim fieldset As ASObject = getASObjectFromDataRow(d.ExecuteDataRow("spCF_tFieldSetGet"))

            'copy fieldset
            Dim AssociatedEntity As String = OverrideBlank(fieldset("AssociatedEntity"), "Spec")
            Dim FieldSetName As String = "Copy Of " & OverrideBlank(fieldset("FieldSetName"))
            Dim FSID As String = "CO_" & OverrideBlank(fieldset("FSID"))

            Dim copiedFieldSetKey As Long = 0
            Dim CopyFieldSet As String = ""

            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", OverrideBlank(fieldset("AssociatedEntity"), ""))
            d.AddParameter("@FieldSetName", FieldSetName)
            ' A blank Active on the source is stored as 0, so the copy is inactive in that case.
            d.AddParameter("@Active", OverrideBlank(fieldset("Active"), 0, ""))
            d.AddParameter("@FSID", DBValue(FSID))

            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("spCF_tFieldSetInsert")

            ' The new set's key comes back through the @oIdentity output of spCF_tFieldSetInsert
            ' and is used for every link row built below.
            copiedFieldSetKey = d.GetIdentity("@oIdentity")

            data("FieldSetKey") = copiedFieldSetKey
            data("AssociatedEntity") = AssociatedEntity

            'copy fieldset detail
            d.RemoveParameters(False)
            d.AddParameter("@FieldSetKey", oldfieldsetkey)
            ' Field definitions are read from the source set, not the copy, so the copy gets the
            ' same definitions rather than new ones.
            Dim oFieldDefs As Array = getArrayFromDataTable(d.ExecuteDataTable("spCF_GetFieldSetFields"))

            CopyFieldSet = ""
            ' Builds one INSERT per field definition and joins them with semicolons so all links
            ' go in one text call. Example: new key 40 with definitions (5, order 1) and (9, order
            ' 2) gives "INSERT ... VALUES (40,5,1);INSERT ... VALUES (40,9,2);". Keys and orders
            ' pass through SQLKey and SQLNumber before being placed in the text.
            For Each fieldDef As ASObject In oFieldDefs
                CopyFieldSet = CopyFieldSet & "INSERT INTO tFieldSetField (FieldSetKey, FieldDefKey, DisplayOrder) VALUES (" & copiedFieldSetKey & "," & SQLKey(fieldDef("FieldDefKey")) & "," & SQLNumber(fieldDef("DisplayOrder")) & ");"
            Next
            d.ExecNonQuery(CommandType.Text, CopyFieldSet)

            d.RemoveParameters(False)
            d.AddParameter("@FieldSetKey", copiedFieldSetKey)
            ' The copy is read back so the client gets the row as stored; Rows(0) expects
            ' spCF_tFieldSetGet to return a row for the key just created.
            dt = d.ExecuteDataTable("spCF_tFieldSetGet")
            data.Add("fieldSet", getASObjectFromDataRow(dt.Rows(0)))

            Return setResponse()
        End Function

#End Region

#Region " Spec Defs "
        ''' <summary>
        ''' Writes a spec field set and its field definitions as an XML file under report_files and
        ''' returns a URL to it in data("fileData"). The file has a FieldSet root carrying the set's
        ''' name as an attribute and the definitions' DataSet XML appended beneath it; importSpecDef
        ''' reads that layout back by taking the root's first child and then that child's first
        ''' child, so changes to the nesting here must be matched there.
        ''' </summary>
        Public Function exportSpecDef(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_specsheet") Then Return setResponseAccessDenied()
            Dim specFieldSetKey As Long

            Dim xmldoc As New XmlDocument
            Dim xmlele As XmlElement,
            FieldSetName As String,
            folderPath As String,
            filePath As String,
            fileName As String,
            xmldir As String = HttpContext.Current.Server.MapPath("./report_files"),
            fileData As String,
            reportFilesUrl As String = EndsWith(AppUrl() & "/report_files", "/")
            ' A blank or zero key skips everything, so the response carries neither fileData nor
            ' an error.
            specFieldSetKey = OverrideBlank(parms("FieldSetKey"), 0, "")

            If specFieldSetKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@FieldSetKey", specFieldSetKey)
                Dim specFields As DataRow = d.ExecuteDataRow("spCF_tFieldSetGet")
                ' Each stage runs only when the preceding query returned rows; an unknown key or a
                ' set with no exportable fields ends silently with no file.
                If d.Populated Then
                    FieldSetName = OverrideNull(specFields("FieldSetName"))
                    ' Ampersands are spelled out before the name goes into the attribute, so
                    ' "Doors & Frames" is written, and later imported, as "Doors and Frames".
                    FieldSetName = Replace(FieldSetName, "&", "and")

                    d.RemoveParameters(False)
                    d.AddParameter("@FieldSetKey", specFieldSetKey)
                    Dim specFieldDefs As DataSet = d.ExecuteDataset("spCF_tFieldSetGetForExport")

                    If d.Populated Then 'Let's grab the data to export
                        xmldoc.LoadXml("<FieldSet></FieldSet>") ''Finally create the actual doc
                        xmldoc.DocumentElement.SetAttribute("FieldSetName", FieldSetName)

                        xmlele = xmldoc.DocumentElement
                        ' DataSet.GetXml uses the DataSet name as the outer element and the table
                        ' name for each row element, with one child element per column; that gives
                        ' the FieldDefs and FieldDef elements whose column names ImportSpecSheet
                        ' reads with XMLGetNodeValue. Only the first table is renamed.
                        specFieldDefs.DataSetName = "FieldDefs"
                        specFieldDefs.Tables(0).TableName = "FieldDef"
                        XMLAppendChildXML(xmldoc, xmlele, "Data", specFieldDefs.GetXml)

                        ' The folder name is the user key, an underscore, and the current month,
                        ' day, year, hour, minute and second joined without padding or separators.
                        ' Two exports by the same user within the same second share a folder, and
                        ' the same field set key then writes the same file name.
                        folderPath = EndsWith(userKey & "_" & Now.Month & "" & Now.Day & "" & Now.Year & "" & Now.Hour & "" & Now.Minute & "" & Now.Second, "\")
                        filePath = EndsWith(xmldir, "\") & folderPath
                        fileName = "SpecSheet_" & specFieldSetKey & ".xml"
                        ' fileData is relative to report_files and keeps the trailing backslash of
                        ' folderPath, so the URL returned at the end contains a backslash between
                        ' folder and file name.
                        fileData = folderPath & fileName

                        ' If FolderExists returns False, nothing is written and no error is added
                        ' to the response.
                        If FolderExists(filePath, True) Then
                            Dim wrtr As New StreamWriter(EndsWith(filePath, "\") & fileName)
                            wrtr.WriteLine(xmldoc.OuterXml)
                            wrtr.Close()
                            wrtr = Nothing

                            ' The URL is reported only after confirming the file is on disk;
                            ' otherwise an error is appended instead.
                            Dim specFile As New FileInfo(EndsWith(filePath, "\") & fileName)
                            If specFile.Exists Then
                                data.Add("fileData", reportFilesUrl & fileData)
                            Else
                                appendError("An error occurred while downloading the export file")
                            End If
                        End If
                    End If
                End If
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Imports a spec sheet file from report_files. FileName and FilePath come from importData,
        ''' the path is resolved under ~/report_files and refused if it lands outside that folder or
        ''' the file is missing, the XML is parsed, and the definitions element is handed to
        ''' ImportSpecSheet. On success the company's Spec field set list is returned in the "list"
        ''' table.
        ''' </summary>
        Public Function importSpecDef(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_specsheet") Then Return setResponseAccessDenied()
            Dim importData As ASObject = CType(parms("importData"), ASObject),
                fileName As String = CType(importData("FileName"), String),
                filePath As String = CType(importData("FilePath"), String),
                tmpFolderPath As String = System.Web.HttpContext.Current.Server.MapPath("~/report_files"),
                fileData As String

            ' FilePath is relative to report_files, matching the folder part produced by
            ' exportSpecDef, and FileName is appended after it.
            filePath = EndsWith(tmpFolderPath, "\") & filePath
            Dim thePath As String = EndsWith(filePath, "\") & fileName

            ' An empty file name returns the response with no error and no import.
            If Len(fileName) > 0 Then
                ' isInsideFolder compares fully resolved paths, so a FilePath containing ".." that
                ' resolves outside report_files is reported as "File Not Found" just like a
                ' missing file.
                If Not isInsideFolder(tmpFolderPath, thePath) OrElse Not File.Exists(thePath) Then
                    appendError("File Not Found")
                    Return setResponse()
                End If
                ' The reader uses Encoding.Default unless a byte order mark in the file names
                ' another encoding, because the third argument turns on BOM detection.
                Dim rdr As New StreamReader(thePath, [Default], True)
                fileData = rdr.ReadToEnd()
                rdr.Close()
                rdr = Nothing

                If Not IsNothing(fileData) Then
                    Dim fileDoc As New XmlDocument,
                        fileRoot As XmlElement
                    ' With no resolver, XmlDocument does not fetch external resources such as DTDs
                    ' referenced by the file.
                    fileDoc.XmlResolver = Nothing
                    ' LoadXml throws on malformed XML, and no Try surrounds it, so a bad file ends
                    ' the handler with an exception rather than an appended error.
                    fileDoc.LoadXml(fileData)
                    fileRoot = fileDoc.DocumentElement


                    If Not IsNothing(fileRoot) Then
                        ' The set name comes from the root's FieldSetName attribute that
                        ' exportSpecDef wrote; it becomes the name of the new field set.
                        Dim FieldSetName As String = OverrideBlank(fileRoot.GetAttribute("FieldSetName")),
                            FieldDefs As XmlElement = CType(fileRoot.FirstChild, XmlElement)

                        If Not IsNothing(FieldDefs) Then
                            ' The CType casts expect both first children to be elements; a text or
                            ' comment node in either position makes CType throw
                            ' InvalidCastException.
                            Dim SpecSheet As XmlElement = CType(FieldDefs.FirstChild, XmlElement)
                            ' ImportSpecSheet also returns True when it inserted nothing, for
                            ' example with an empty set name; newFieldSetKey then stays 0 and no
                            ' list is sent back.
                            If ImportSpecSheet(FieldSetName, SpecSheet) Then
                                If newFieldSetKey > 0 Then
                                    d.RemoveParameters(False)
                                    d.AddParameter("@OwnerEntityKey", companyKey)
                                    d.AddParameter("@AssociatedEntity", "Spec")
                                    addTable(d.ExecuteDataTable("spCF_tFieldSetGetList"), "list", "")
                                End If
                            Else
                                appendError("Error importing Spec Sheet file")
                            End If
                        End If
                    End If
                End If
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Resolves both paths with Path.GetFullPath so "." and ".." segments are removed, then
        ''' checks the target starts with the base, ignoring case. The base gets a trailing
        ''' backslash so a sibling such as "report_files2" does not pass as inside "report_files".
        ''' Example: base C:\site\report_files and target C:\site\report_files\..\web.config resolve
        ''' to C:\site\web.config, giving False. Any exception from path resolution also gives
        ''' False.
        ''' </summary>
        Private Function isInsideFolder(basePath As String, fullPath As String) As Boolean
            Try
                Dim root As String = Path.GetFullPath(EndsWith(basePath, "\"))
                Dim target As String = Path.GetFullPath(fullPath)
                Return target.StartsWith(root, StringComparison.OrdinalIgnoreCase)
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Creates a new active Spec field set owned by the company, then sends every child node of
        ''' FieldDefs, one per exported row, to spImportSpecSheetFieldDefPlat with each column read
        ''' by element name. On any exception the message is recorded, the created field set is
        ''' deleted by key and False is returned; otherwise True is returned, including when the
        ''' first check skipped all work.
        ''' </summary>
        Private Function ImportSpecSheet(FieldSetName As String, FieldDefs As XmlElement) As Boolean
            ' Cleared first so importSpecDef never sees a key left from an earlier import on this
            ' instance.
            newFieldSetKey = 0
            Dim fieldsetkey As Long = 0
            Try
                ' Both a definitions element and a non-empty name are required; without them
                ' nothing is inserted and the function still returns True.
                If Not IsNothing(FieldDefs) And FieldSetName.Length > 0 Then
                    Dim count As Integer,
                        FieldDef As XmlNode
                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey)
                    d.AddParameter("@AssociatedEntity", "Spec")
                    d.AddParameter("@FieldSetName", FieldSetName)
                    d.AddParameter("@Active", 1)
                    d.AddParameter("@UserKey", userKey)
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("spCF_tFieldSetInsert")
                    fieldsetkey = d.GetIdentity("@oIdentity")
                    ' Field definitions are inserted only when the set insert produced a positive
                    ' key, and that key is published to newFieldSetKey before the loop so it is
                    ' set even if a later row fails.
                    If fieldsetkey > 0 Then
                        newFieldSetKey = fieldsetkey

                        For count = 0 To FieldDefs.ChildNodes.Count - 1
                            FieldDef = FieldDefs.ChildNodes(count)

                            d.RemoveParameters(False)
                            d.AddParameter("@FieldSetKey", fieldsetkey)

                            ' Every value is passed exactly as read from the file, including keys
                            ' such as DisplayWhenFieldDefKey and ParentFieldDefKey taken from the
                            ' exporting side; any remapping is left to
                            ' spImportSpecSheetFieldDefPlat.
                            d.AddParameter("@DisplayOrder", XMLGetNodeValue(FieldDef, "DisplayOrder", Nothing))
                            d.AddParameter("@OwnerEntityKey", companyKey)
                            d.AddParameter("@FieldName", XMLGetNodeValue(FieldDef, "FieldName", Nothing))
                            d.AddParameter("@Description", XMLGetNodeValue(FieldDef, "Description", Nothing))
                            d.AddParameter("@DisplayType", XMLGetNodeValue(FieldDef, "DisplayType", Nothing))
                            d.AddParameter("@Caption", XMLGetNodeValue(FieldDef, "Caption", Nothing))
                            d.AddParameter("@Hint", XMLGetNodeValue(FieldDef, "Hint", Nothing))
                            d.AddParameter("@Size", XMLGetNodeValue(FieldDef, "Size", Nothing))
                            d.AddParameter("@MinSize", XMLGetNodeValue(FieldDef, "MinSize", Nothing))
                            d.AddParameter("@MaxSize", XMLGetNodeValue(FieldDef, "MaxSize", Nothing))
                            d.AddParameter("@TextRows", XMLGetNodeValue(FieldDef, "TextRows", Nothing))
                            d.AddParameter("@ValueList", XMLGetNodeValue(FieldDef, "ValueList", Nothing))
                            d.AddParameter("@Required", XMLGetNodeValue(FieldDef, "Required", Nothing))
                            d.AddParameter("@Active", XMLGetNodeValue(FieldDef, "Active", Nothing))
                            d.AddParameter("@OnlyAuthorEdit", XMLGetNodeValue(FieldDef, "OnlyAuthorEdit", Nothing))
                            d.AddParameter("@MapTo", XMLGetNodeValue(FieldDef, "MapTo", Nothing))
                            d.AddParameter("@DisplayViewMode", XMLGetNodeValue(FieldDef, "DisplayViewMode", Nothing))
                            d.AddParameter("@DisplayWhen", XMLGetNodeValue(FieldDef, "DisplayWhen", Nothing))
                            d.AddParameter("@DisplayWhenFieldDefKey", XMLGetNodeValue(FieldDef, "DisplayWhenFieldDefKey", Nothing))
                            d.AddParameter("@DisplayWhenValue", XMLGetNodeValue(FieldDef, "DisplayWhenValue", Nothing))
                            d.AddParameter("@DoNotCopy", XMLGetNodeValue(FieldDef, "DoNotCopy", Nothing))
                            d.AddParameter("@DisplayWhenMatchType", XMLGetNodeValue(FieldDef, "DisplayWhenMatchType", Nothing))
                            d.AddParameter("@ParentFieldDefKey", XMLGetNodeValue(FieldDef, "ParentFieldDefKey", Nothing))
                            d.AddParameter("@DecimalPlaces", XMLGetNodeValue(FieldDef, "DecimalPlaces", Nothing))

                            d.ExecNonQuery("spImportSpecSheetFieldDefPlat")
                        Next
                    End If
                End If
                Return True
            Catch ex As Exception
                appendError(ex.Message)
                ' Cleanup runs only when the set insert had produced a key, and passes just that
                ' field set key to spCF_tFieldSetDelete.
                If fieldsetkey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@FieldSetKey", fieldsetkey)
                    d.ExecNonQuery("spCF_tFieldSetDelete")
                End If
                Return False
            End Try
        End Function

#End Region

#Region " Form Defs "

        ''' <summary>
        ''' Returns the company's form definitions in the "list" table for users holding
        ''' adminsetup_forms, adding the setup package from packageSetup only when loaded("loaded")
        ''' is not set.
        ''' </summary>
        Public Function loadFormDefs(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim commandRights As String = "adminsetup_forms"

            If Not checkAccess("", 0, commandRights) Then
                Return setResponseAccessDenied()
            Else
                If Not loaded("loaded") Then
                    packageSetup(data, "", commandRights, "")
                End If

                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey)
                addTable(d.ExecuteDataTable("sptFormDefGetList"), "list")

                Return setResponse()

            End If

        End Function

        ''' <summary>
        ''' Builds a blank form definition for the add screen without touching the database; the
        ''' client edits these defaults and then calls insertFormDef.
        ''' </summary>
        Public Function loadFormDefAdd(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim commandRights As String = "adminsetup_forms"

            If Not checkAccess("", 0, commandRights) Then
                Return setResponseAccessDenied()
            Else
                If Not loaded("loaded") Then
                    packageSetup(data, "", commandRights, "")
                End If

                Dim formDef As New ASObject

                ' A key of -1 marks the record as not yet saved; a real key is assigned only by
                ' insertFormDef.
                formDef("FormDefKey") = -1
                formDef("WorkingLevel") = 2
                formDef("WorkingLevelName") = "Project"
                formDef("Active") = 1
                formDef("FormType") = 1
                formDef("FormTypeName") = "Workflow"
                formDef("DisplayColor") = "#FFFFFF"
                formDef("DisplayColorName") = "White"
                formDef("OnlyAuthorCanClose") = 0
                formDef("OnlyAuthorEdit") = 0
                formDef("OnlyAuthorEditDate") = 0
                formDef("OnlyAuthOrAssignCanEdit") = 0
                formDef("NotifyAssignee") = 1
                formDef("NotifyAuthorOnClose") = 1
                formDef("NotifyAuthorOnUpdate") = 0
                formDef("UniqueNumbers") = 0
                data("formDef") = formDef

                Return setResponse()

            End If

        End Function

        ''' <summary>
        ''' Loads one form definition for editing. Access is checked against this specific tFormDef
        ''' record, not only the admin right, and the response carries the record in data("formDef")
        ''' and the security groups assigned to it in data("securityGroups").
        ''' </summary>
        Public Function loadFormDefEdit(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim commandRights As String = "adminsetup_forms"
            Dim formDefKey As Integer = parms("formDefKey")

            ' check access to this document.  if you don't have access, but you got to the form by accident (someone sent you a link)
            ' need to handle it so the user doesn't get confused.  want to send them back to the list page without granting access to the detail

            If Not checkAccess("tFormDef", formDefKey, commandRights) Then
                Return setResponseAccessDenied()
            Else
                d.RemoveParameters(False)
                d.AddParameter("@FormDefKey", formDefKey)
                data.Add("formDef", getASObjectFromDataRow(d.ExecuteDataRow("sptFormDefGet")))

                ' get assigned groups
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Entity", "tFormDef")
                d.AddParameter("@EntityKey", formDefKey)
                data.Add("securityGroups", d.ExecuteDataTable("sptSecurityAccessGetAssigned"))

                Return setResponse()

            End If

        End Function

        ''' <summary>
        ''' Inserts a form definition from the posted formDef, logs a "Created" event and returns
        ''' the new key in response("formDefKey") rather than in data. A procedure return value of
        ''' -1 appends error "-1" and returns before reading the key or logging.
        ''' </summary>
        Public Function insertFormDef(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            If Not checkAccess("", 0, "adminsetup_forms") Then Return setResponseAccessDenied()

            Dim formDef As ASObject = parms("formDef")

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            d.AddParameter("@FormName", SqlDbType.VarChar, 100, DBValue(formDef("FormName")))
            d.AddParameter("@FormPrefix", SqlDbType.VarChar, 10, DBValue(formDef("FormPrefix")))
            d.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(formDef("Description")))
            d.AddParameter("@WorkingLevel", SqlDbType.SmallInt, 16, DBValue(formDef("WorkingLevel")))
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(formDef("Active")))
            d.AddParameter("@FormType", SqlDbType.TinyInt, 16, DBValue(formDef("FormType")))
            d.AddParameter("@OnlyAuthorCanClose", SqlDbType.TinyInt, 16, DBValue(formDef("OnlyAuthorCanClose")))
            d.AddParameter("@OnlyAuthorEditDate", SqlDbType.TinyInt, 16, DBValue(formDef("OnlyAuthorEditDate")))
            d.AddParameter("@OnlyAuthOrAssignCanEdit", SqlDbType.TinyInt, 16, DBValue(formDef("OnlyAuthOrAssignCanEdit")))
            d.AddParameter("@NotifyAssignee", SqlDbType.TinyInt, 16, DBValue(formDef("NotifyAssignee")))
            d.AddParameter("@NotifyAuthorOnClose", SqlDbType.TinyInt, 16, DBValue(formDef("NotifyAuthorOnClose")))
            d.AddParameter("@NotifyAuthorOnUpdate", SqlDbType.TinyInt, 16, DBValue(formDef("NotifyAuthorOnUpdate")))
            d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 16, DBValue(formDef("OnlyAuthorEdit")))
            d.AddParameter("@DisplayColor", SqlDbType.VarChar, 20, DBValue(formDef("DisplayColor")))
            d.AddParameter("@UniqueNumbers", SqlDbType.TinyInt, 16, DBValue(formDef("UniqueNumbers")))
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptFormDefInsert")

            ' The -1 check runs only when the call recorded no errors; with errors present the
            ' code still reads @oIdentity and writes the log entry.
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        appendError("-1")
                        Return setResponse()
                    End If
                End If
            End If

            Dim formDefKey As Long = d.GetParameterValue("@oIdentity")

            logEvent(
                companyKey,
                userKey,
                "Tracking Form Def",
                formDefKey,
                "Created",
                0,
                "Tracking Form Def " & OverrideBlank(formDef("FormName") + " was created"),
                OverrideBlank(formDef("FormPrefix"), ""))

            response("formDefKey") = formDefKey
            Return setResponse()

        End Function

        ''' <summary>
        ''' Saves edits to an existing form definition. The key is taken from the posted formDef and
        ''' used for a record-level access check. WorkingLevel and FormType are not passed to
        ''' sptFormDefUpdate, so they are set only by insertFormDef.
        ''' </summary>
        Public Function updateFormDefEdit(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim formDef As ASObject = parms("formDef"),
                formDefKey As Integer = formDef("FormDefKey")

            If Not checkAccess("tFormDef", formDefKey, "adminsetup_forms") Then
                Return setResponseAccessDenied()
            Else
                Try
                    d.RemoveParameters(False)
                    d.AddParameter("@FormDefKey", SqlDbType.Int, 16, DBValue(formDefKey))
                    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
                    d.AddParameter("@FormName", SqlDbType.VarChar, 100, DBValue(formDef("FormName")))
                    d.AddParameter("@FormPrefix", SqlDbType.VarChar, 10, DBValue(formDef("FormPrefix")))
                    d.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(formDef("Description")))
                    d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(formDef("Active")))
                    d.AddParameter("@OnlyAuthorCanClose", SqlDbType.TinyInt, 16, DBValue(formDef("OnlyAuthorCanClose")))
                    d.AddParameter("@OnlyAuthorEditDate", SqlDbType.TinyInt, 16, DBValue(formDef("OnlyAuthorEditDate")))
                    d.AddParameter("@OnlyAuthOrAssignCanEdit", SqlDbType.TinyInt, 16, DBValue(formDef("OnlyAuthOrAssignCanEdit")))
                    d.AddParameter("@NotifyAssignee", SqlDbType.TinyInt, 16, DBValue(formDef("NotifyAssignee")))
                    d.AddParameter("@NotifyAuthorOnClose", SqlDbType.TinyInt, 16, DBValue(formDef("NotifyAuthorOnClose")))
                    d.AddParameter("@NotifyAuthorOnUpdate", SqlDbType.TinyInt, 16, DBValue(formDef("NotifyAuthorOnUpdate")))
                    d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 16, DBValue(formDef("OnlyAuthorEdit")))
                    d.AddParameter("@DisplayColor", SqlDbType.VarChar, 20, DBValue(formDef("DisplayColor")))
                    d.AddParameter("@UniqueNumbers", SqlDbType.TinyInt, 16, DBValue(formDef("UniqueNumbers")))

                    ' A thrown exception is turned into an appended error message; the return
                    ' value check and the log entry below still run afterwards.
                    d.ExecNonQuery("sptFormDefUpdate")
                Catch ex As Exception
                    appendError(ex.Message)
                End Try

                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        ErrorAdd("-1")
                    End If
                End If

                logEvent(
                    companyKey,
                    userKey,
                    "Tracking Form Def",
                    formDefKey,
                    "Updated",
                    0,
                    "Tracking Form Def " & OverrideBlank(formDef("FormName") + " was updated"),
                    OverrideBlank(formDef("FormPrefix"), ""))

                Return setResponse()

            End If


        End Function

        ''' <summary>
        ''' Lists the company's active security groups that are not yet in the client's
        ''' existingSecurityGroups, each shaped as view-only access. Example: existing keys 3 and 5
        ''' against company groups 3, 4, 5 and 6 return groups 4 and 6 with CanView 1, CanEdit 0 and
        ''' EditLabel "view only". The list goes in response("SecurityGroups").
        ''' </summary>
        Public Function getAvailableSecurityList(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            If Not checkAccess("", 0, "adminsetup_forms") Then Return setResponseAccessDenied()

            Dim existingSecurityGroups As Array = parms("existingSecurityGroups"),
                existingAccessHT As New Hashtable,
                key As String
            For Each sg As ASObject In existingSecurityGroups
                ' Keys are stored with an "sg" prefix and a blank key counts as 0; the Contains
                ' check lets duplicate entries in the posted list pass without an error from
                ' Hashtable.Add.
                key = "sg" & OverrideBlank(sg("SecurityGroupKey"), 0, "")
                If Not existingAccessHT.Contains(key) Then
                    existingAccessHT.Add(key, True)
                End If
            Next

            'get all security groups for company
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Active", 1)
            Dim allSecurityGroups As Array = getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"), False),
                availableSecGroups As New ArrayList,
                obj As ASObject
            For Each sg As ASObject In allSecurityGroups
                If Not existingAccessHT.Contains("sg" & OverrideBlank(sg("SecurityGroupKey"), 0, "")) Then
                    obj = New ASObject
                    obj("SecurityGroupKey") = OverrideBlank(sg("SecurityGroupKey"), 0, "")
                    obj("GroupName") = OverrideBlank(sg("GroupName"))
                    obj("CanView") = 1
                    obj("CanEdit") = 0
                    obj("EditLabel") = "view only"
                    availableSecGroups.Add(obj)
                End If
            Next
            response("SecurityGroups") = availableSecGroups.ToArray
            Return setResponse()
        End Function

        ''' <summary>
        ''' Grants security groups access to a form definition. securityGroupKeys is a
        ''' pipe-separated string, so "3|7|9" makes three calls to sptSecurityAccessInsert for the
        ''' same formDefKey. Split on an empty string returns one empty element, so an empty or
        ''' missing value still makes one call with an empty key.
        ''' </summary>
        Public Function addSecurityAccess(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_forms") Then
                Return setResponseAccessDenied()
            Else
                Dim sgks = parms("securityGroupKeys"),
                    securityGroups As String() = Split(CStr(sgks), "|"),
                    securityGroupKey As String

                For Each securityGroupKey In securityGroups
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@Entity", "tFormDef")
                    d.AddParameter("@EntityKey", parms("formDefKey"))
                    d.AddParameter("@SecurityGroupKey", securityGroupKey)
                    d.ExecNonQuery("sptSecurityAccessInsert")
                Next

                Return setResponse()
            End If
        End Function

        ''' <summary>
        ''' Deletes a form definition after a record-level access check. formName and formPrefix are
        ''' taken from the request and used only in the log text. A return of -1 adds error "-1",
        ''' other negative returns add nothing, and only a non-negative return writes the "Deleted"
        ''' log entry.
        ''' </summary>
        Public Function deleteFormDefEdit(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim formDefKey As Integer = parms("formDefKey")
            Dim formName As String = OverrideBlank(parms("formName"), "")
            Dim formPrefix As String = OverrideBlank(parms("formPrefix"), "")

            If Not checkAccess("tFormDef", formDefKey, "adminsetup_forms") Then
                Return setResponseAccessDenied()
            Else
                d.RemoveParameters(False)
                d.AddParameter("@FormDefKey", formDefKey)
                d.ExecNonQuery("sptFormDefDelete")

                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            ErrorAdd("-1")
                        End If
                    Else

                        logEvent(
                            companyKey,
                            userKey,
                            "Tracking Form Def",
                            formDefKey,
                            "Deleted",
                            0,
                            "Tracking Form Def " & formName + " was deleted",
                            formPrefix)
                    End If
                End If
                Return setResponse()
            End If


        End Function

        ''' <summary>
        ''' Removes one security group's access from one form definition; the access check is on the
        ''' admin right only, with no record-level check on the form definition.
        ''' </summary>
        Public Function deleteSecurityAccess(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            If Not checkAccess("", 0, "adminsetup_forms") Then
                Return setResponseAccessDenied()
            Else
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Entity", "tFormDef")
                d.AddParameter("@EntityKey", parms("formDefKey"))
                d.AddParameter("@SecurityGroupKey", parms("securityGroupKey"))
                d.ExecNonQuery("sptSecurityAccessDelete")

                Return setResponse()
            End If

        End Function

#End Region

#Region " FieldSets "

#Region " FieldSet "

        ''' <summary>
        ''' Lists field sets for the requested associated entity. The right is chosen here rather
        ''' than by getCFRights: "Spec" needs adminsetup_specsheet and both PO entities need
        ''' adminsetup_purchasing; any other entity passes an empty right string to checkAccess. The
        ''' raw response is returned without calling setResponse.
        ''' </summary>
        Public Function loadFieldsetsList(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim commandRights As String = ""

            msAssociatedEntity = OverrideBlank(parms("AssociatedEntity"), "")

            setEntitySpecific()

            Select Case msAssociatedEntity
                Case "Spec"
                    commandRights = "adminsetup_specsheet"
                Case "PO_Header"
                    commandRights = "adminsetup_purchasing"
                Case "PO_Detail"
                    commandRights = "adminsetup_purchasing"
            End Select

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            packageSetup(data, "", "adminUserSettings")

            d.RemoveParameters(False)
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", msAssociatedEntity)
            addTable(d.ExecuteDataTable("spCF_tFieldSetGetList"), "list", "")

            Return response

        End Function

        ''' <summary>
        ''' Loads one field set for editing, finding or creating it when no key is given. The set is
        ''' looked up by the requested entity and owner key, and if none exists a new one named
        ''' after the entity is inserted. The response carries the set with its headers, the
        ''' assigned definitions, the definitions available for msAvailableEntity, and for
        ''' "RequestDef" also the "General" definitions in "mapToDefFields".
        ''' </summary>
        Public Function loadFieldset(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            msAssociatedEntity = OverrideBlank(parms("AssociatedEntity"), "")

            Dim FormDefKey As Long,
                FieldSetKey As Long,
                oFieldSet As ASObject

            setEntitySpecific()

            Dim commandRights As String = getCFRights(msAssociatedEntity)

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            packageSetup(data, "", "adminUserSettings")
            FieldSetKey = OverrideBlank(parms("FieldSetKey"), 0, "")
            FormDefKey = OverrideBlank(parms("FormDefKey"), 0, "")
            ' With no FormDefKey the company key is used as the owner, so the same variable holds
            ' a form definition key for form-owned sets and the company key otherwise.
            If FormDefKey = 0 Then
                FormDefKey = companyKey
            End If
            If FieldSetKey = 0 Then
                ' Get or create: getAEFieldSet's return value of 0 means no set exists for this
                ' entity and owner. Because FormDefKey was already replaced by companyKey,
                ' insertAEfieldSet receives a positive owner key whenever companyKey is positive.
                FieldSetKey = getAEFieldSet(FormDefKey)
                If FieldSetKey = 0 Then
                    FieldSetKey = insertAEfieldSet(FormDefKey)
                End If
            End If

            d.RemoveParameters(False)
            d.AddParameter("@FieldSetKey", FieldSetKey)

            dt = d.ExecuteDataTable("spCF_tFieldSetGet")
            ' Rows(0) expects the resolved key to match a row; it is not checked for an empty
            ' table.
            oFieldSet = getASObjectFromDataRow(dt.Rows(0))

            ' For deliverable types the header is the type's own name, found by passing the field
            ' set's OwnerEntityKey as the DeliverableTypeKey with an empty TypeName; a blank name
            ' gives an empty header.
            If msAssociatedEntity = "DeliverableType" Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@TypeName", "")
                d.AddParameter("@DeliverableTypeKey", oFieldSet("OwnerEntityKey"))
                Dim drType As DataRow = d.ExecuteDataRow("sptDeliverableTypeGetByTypeName")
                oFieldSet("Header") = OverrideBlank(drType("TypeName"), "")
            Else
                oFieldSet("Header") = msHeader
            End If

            oFieldSet("ListingHeader") = msListingHeader

            data.Add("fieldSet", oFieldSet)

            d.RemoveParameters(False)
            d.AddParameter("@FieldSetKey", FieldSetKey)
            addTable(d.ExecuteDataTable("spCF_GetFieldSetFields"), "assignedFieldDefs")

            d.RemoveParameters(False)
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", msAvailableEntity)

            addTable(d.ExecuteDataTable("spCF_tFieldDefGetList"), "availableFieldDefs")

            If msAssociatedEntity = "RequestDef" Then
                d.RemoveParameters(False)
                d.AddParameter("@OwnerEntityKey", companyKey)
                d.AddParameter("@AssociatedEntity", "General")
                addTable(d.ExecuteDataTable("spCF_tFieldDefGetList"), "mapToDefFields")
            End If

            Return response

        End Function

        ''' <summary>
        ''' Saves a field set's properties. The owner is the posted FormDefKey for "Forms" sets and
        ''' the company otherwise, and a negative value from the update call adds error "-3" for the
        ''' row. The log entry is written whether or not that error occurred.
        ''' </summary>
        Public Function updateFieldset(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            msAssociatedEntity = OverrideBlank(parms("AssociatedEntity"), "")

            Dim FieldSetKey As Long
            Dim FieldSetName As String
            Dim commandRights As String = getCFRights(msAssociatedEntity)

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            FieldSetKey = OverrideBlank(parms("FieldSetKey"), 0, "")
            FieldSetName = OverrideBlank(parms("FieldSetName"), "")

            d.RemoveParameters(False)
            d.AddParameter("@FieldSetKey", FieldSetKey)
            d.AddParameter("@UserKey", userKey)
            ' Form-owned sets are keyed to their form definition; every other entity keeps the
            ' company as owner, matching how loadFieldset chooses the owner key.
            If msAssociatedEntity = "Forms" Then
                d.AddParameter("@OwnerEntityKey", OverrideBlank(parms("FormDefKey"), 0, ""))
            Else
                d.AddParameter("@OwnerEntityKey", companyKey)
            End If
            d.AddParameter("@AssociatedEntity", OverrideBlank(parms("AssociatedEntity"), ""))
            d.AddParameter("@FieldSetName", FieldSetName)
            d.AddParameter("@Active", OverrideBlank(parms("Active"), 0, ""))
            d.AddParameter("@FSID", DBValue(OverrideBlank(parms("FSID"))))
            d.AddParameter("@HideDescription", OverrideBlank(parms("HideDescription"), 0, ""))

            Dim retVal As Integer = d.ExecNonQuery("spCF_tFieldSetUpdate")

            If retVal < 0 Then
                appendError("-3", "row", FieldSetKey, "fieldset")
            End If

            logEvent(
                s.CompanyKey,
                s.UserKey,
                "System Setup Custom Fields",
                FieldSetKey,
                FieldSetName & " Fields Updated",
                0,
                "Custom " & FieldSetName & " Fields Updated",
                "",
                "",
                0)

            Return response

        End Function

        Public Function insertFieldSet(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            msAssociatedEntity = OverrideBlank(parms("AssociatedEntity"), "")

            Dim commandRights As String = getCFRights(msAssociatedEntity),
                fieldSetName As String

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            fieldSetName = OverrideBlank(parms("FieldSetName"), "")

            Dim newFieldSetKey As Long = 0

            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", OverrideBlank(parms("AssociatedEntity"), ""))
            d.AddParameter("@FieldSetName", fieldSetName)
            d.AddParameter("@Active", OverrideBlank(parms("Active"), 0, ""))
            d.AddParameter("@FSID", DBValue(OverrideBlank(parms("FSID"))))

            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("spCF_tFieldSetInsert")

            newFieldSetKey = d.GetIdentity("@oIdentity")

            d.RemoveParameters(False)
            d.AddParameter("@FieldSetKey", newFieldSetKey)

            dt = d.ExecuteDataTable("spCF_tFieldSetGet")

            data.Add("fieldSet", getASObjectFromDataRow(dt.Rows(0)))

            Return response

        End Function

        ''' <summary>
        ''' Deletes a field set by key. Only a procedure return value of 1 counts as success; any
        ''' other value, such as 0 or -2, is appended as the error code text for that row.
        ''' </summary>
        Public Function deleteFieldSet(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            msAssociatedEntity = OverrideBlank(parms("AssociatedEntity"), "")

            Dim commandRights As String = getCFRights(msAssociatedEntity)

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            Dim fieldSetKey As Long

            fieldSetKey = OverrideBlank(parms("FieldSetKey"), 0, "")

            d.RemoveParameters(False)
            d.AddParameter("@FieldSetKey", fieldSetKey)
            d.ExecNonQuery("spCF_tFieldSetDelete")

            Select Case d.ReturnValue
                Case 1
                    'deleted, nothing to do
                Case Else
                    appendError(d.ReturnValue.ToString, "row", fieldSetKey, "fieldset")
            End Select
            Return response

        End Function

        ''' <summary>
        ''' Saves the field list of a set from the posted FieldDefFields. Each item's own
        ''' FieldSetKey only marks whether it is already linked: blank or 0 inserts a link into the
        ''' requested set, anything else updates its display order. Example: (FieldDefKey 5,
        ''' FieldSetKey 0, order 3) and (FieldDefKey 9, FieldSetKey 40, order 1) insert 5 at order 3
        ''' and move 9 to order 1.
        ''' </summary>
        Public Function updateFieldSetFields(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            msAssociatedEntity = OverrideBlank(parms("AssociatedEntity"), "")

            setEntitySpecific()

            Dim commandRights As String = getCFRights(msAssociatedEntity)

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            Dim fieldSetKey = OverrideBlank(parms("FieldSetKey"), 0, "")
            Dim fieldDefFields As Array = parms("FieldDefFields")
            Dim oFieldDefField As ASObject
            Dim update As String = ""

            For Each oFieldDefField In fieldDefFields
                d.RemoveParameters(False)
                d.AddParameter("@fieldSetKey", fieldSetKey)
                d.AddParameter("@fieldDefKey", oFieldDefField("FieldDefKey"))
                d.AddParameter("@displayOrder", oFieldDefField("DisplayOrder"))
                update = ""
                If OverrideBlank(oFieldDefField("FieldSetKey"), 0, "") = 0 Then
                    update = update + "INSERT INTO tFieldSetField (FieldSetKey, FieldDefKey, DisplayOrder) VALUES (@fieldSetKey,@fieldDefKey,@displayOrder)"
                Else
                    update = update + "UPDATE tFieldSetField SET DisplayOrder = @displayOrder WHERE FieldSetKey = @fieldSetKey AND FieldDefKey = @fieldDefKey"
                End If
                ' Each item runs as its own parameterized statement, so items processed before a
                ' failure stay applied.
                d.ExecNonQuery(CommandType.Text, update)
            Next

            Return response

        End Function

        ''' <summary>
        ''' Removes one field from a set and renumbers the rest in a single text batch: a DELETE for
        ''' the removed field, then one UPDATE per remaining field using numbered parameters. All
        ''' statements use the removed item's FieldSetKey. The removed definition's record is
        ''' returned in data("fieldDef").
        ''' </summary>
        Public Function removeFieldSetField(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            msAssociatedEntity = OverrideBlank(parms("AssociatedEntity"), "")

            Dim commandRights As String = getCFRights(msAssociatedEntity)

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            Dim fieldDefFields As Array = parms("FieldDefFields")
            Dim removedFieldDefField As ASObject = parms("RemovedFieldDefField")
            Dim oFieldDefField As ASObject
            Dim update As String = ""

            d.RemoveParameters(False)
            d.AddParameter("@fieldSetKey", removedFieldDefField("FieldSetKey"))
            d.AddParameter("@fieldDefKey", removedFieldDefField("FieldDefKey"))
            d.AddParameter("@displayOrder", removedFieldDefField("DisplayOrder"))

            update = update + " DELETE tFieldSetField WHERE FieldSetKey = @fieldSetKey AND FieldDefKey = @fieldDefKey"

            Dim i As Integer = 0
            ' Numbered parameters keep each row's values apart within the batch. Example:
            ' remaining fields (9, order 1) and (12, order 2) add @fieldDefKey1/@displayOrder1 and
            ' @fieldDefKey2/@displayOrder2 and two UPDATE statements after the DELETE.
            For Each oFieldDefField In fieldDefFields
                i = i + 1
                d.AddParameter("@fieldDefKey" & i, oFieldDefField("FieldDefKey"))
                d.AddParameter("@displayOrder" & i, oFieldDefField("DisplayOrder"))
                update = update + " UPDATE tFieldSetField SET DisplayOrder = @displayOrder" & i & "  WHERE FieldSetKey = @fieldSetKey AND FieldDefKey = @fieldDefKey" & i
            Next

            d.ExecNonQuery(CommandType.Text, update)

            d.RemoveParameters(False)
            d.AddParameter("@FieldDefKey", OverrideBlank(removedFieldDefField("FieldDefKey"), 0, ""))

            data.Add("fieldDef", getASObjectFromDataRow(d.ExecuteDataRow("spCF_tFieldDefGet")))

            Return response

        End Function

#End Region

#Region " FieldDef "

        ''' <summary>
        ''' Returns one field definition by key; the right checked is always adminsetup_specsheet,
        ''' whatever entity the definition belongs to.
        ''' </summary>
        Public Function getFieldDef(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim commandRights As String = "adminsetup_specsheet"
            Dim fieldDefKey As Long = OverrideBlank(parms("FieldDefKey"), 0, "")

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@FieldDefKey", fieldDefKey)
            data.Add("fieldDef", getASObjectFromDataRow(d.ExecuteDataRow("spCF_tFieldDefGet")))

            Return response
        End Function

        ''' <summary>
        ''' Saves a field definition in stages: setDefaultFieldDefValues normalizes sizes for the
        ''' display type, the definition's entity picks the right and msAvailableEntity, further
        ''' per-type overrides are applied, validateFieldDef collects errors, and only a valid
        ''' definition is sent to spCF_tFieldDefUpdate and read back into data("fieldDef"). An
        ''' invalid one returns the response with its errors and no save.
        ''' </summary>
        Public Function updateFieldDef(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim fieldDef As ASObject = setDefaultFieldDefValues(parms("FieldDef")),
                displayType As Long,
                valueList As String

            msAssociatedEntity = OverrideBlank(fieldDef("AssociatedEntity"), "")

            setEntitySpecific()

            Dim commandRights As String = getCFRights(msAssociatedEntity)

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            valueList = String.Empty

            displayType = OverrideBlank(fieldDef("DisplayType"), 0, "")

            ' These run after setDefaultFieldDefValues and can override it. Example: type 3 leaves
            ' that function with MaxSize 0 and is set to 50 here; types 1 and 2 get MaxSize
            ' 999999999 when blank.
            If displayType = 1 Or displayType = 2 Then
                fieldDef("MinSize") = 0
                fieldDef("MaxSize") = OverrideBlank(fieldDef("MaxSize"), 999999999, "")
            End If
            If displayType = 3 Then
                fieldDef("MinSize") = 0
                fieldDef("MaxSize") = 50
            End If
            ' Type 12 is always saved with DoNotCopy on and no hint, whatever the client sent.
            If displayType = 12 Then
                fieldDef("DoNotCopy") = 1
                fieldDef("Hint") = DBNull.Value
            End If

            If displayType = 4 Or displayType = 5 Or displayType = 12 Then
                fieldDef("MaxSize") = OverrideBlank(fieldDef("MaxSize"), 8000, "")
            End If


            If validateFieldDef(fieldDef) Then
                'track changes if value list
                If OverrideBlank(fieldDef("ValueList")).Length > 0 Then
                    valueList = Strings.Replace(fieldDef("ValueList"), vbCrLf, "|")
                End If

                ' With no display condition, the condition's target key and value are stored as 0.
                If OverrideBlank(fieldDef("DisplayWhen"), 0, "") = 0 Then
                    fieldDef("DisplayWhenFieldDefKey") = 0
                    fieldDef("DisplayWhenValue") = 0
                End If

                d.RemoveParameters(False)
                d.AddParameter("@FieldDefKey", OverrideBlank(fieldDef("FieldDefKey"), 0, ""))
                d.AddParameter("@OwnerEntityKey", companyKey)
                ' The definition is saved under msAvailableEntity, not the posted entity, so a
                ' definition posted for "Project" is stored under "General".
                d.AddParameter("@AssociatedEntity", msAvailableEntity)
                d.AddParameter("@FieldName", DBValue(fieldDef("FieldName")))
                d.AddParameter("@Description", DBValue(fieldDef("Description")))
                d.AddParameter("@DisplayType", OverrideBlank(fieldDef("DisplayType"), 0, ""))
                d.AddParameter("@Caption", DBValue(fieldDef("Caption")))
                d.AddParameter("@Hint", DBValue(fieldDef("Hint")))
                d.AddParameter("@Size", OverrideBlank(fieldDef("Size"), 0, ""))
                d.AddParameter("@MinSize", OverrideBlank(fieldDef("MinSize"), 0, ""))
                d.AddParameter("@MaxSize", OverrideBlank(fieldDef("MaxSize"), 0, ""))
                d.AddParameter("@TextRows", OverrideBlank(fieldDef("TextRows"), 0, ""))
                d.AddParameter("@ValueList", DBValue(valueList))
                d.AddParameter("@Required", OverrideBlank(fieldDef("Required"), 0, ""))
                d.AddParameter("@Active", OverrideBlank(fieldDef("Active"), 0, ""))
                d.AddParameter("@OnlyAuthorEdit", OverrideBlank(fieldDef("OnlyAuthorEdit"), 0, ""))
                d.AddParameter("@MapTo", OverrideBlank(fieldDef("MapTo"), 0, ""))
                d.AddParameter("@DisplayViewMode", OverrideBlank(fieldDef("DisplayViewMode"), 0, ""))
                d.AddParameter("@DisplayWhen", OverrideBlank(fieldDef("DisplayWhen"), 0, ""))
                d.AddParameter("@DisplayWhenFieldDefKey", OverrideBlank(fieldDef("DisplayWhenFieldDefKey"), 0, ""))
                d.AddParameter("@DisplayWhenValue", OverrideBlank(fieldDef("DisplayWhenValue")))
                d.AddParameter("@DefaultValue", DBValue(fieldDef("DefaultValue")))
                d.AddParameter("@DoNotCopy", OverrideBlank(fieldDef("DoNotCopy"), 0, ""))
                d.AddParameter("@DisplayWhenMatchType", OverrideBlank(fieldDef("DisplayWhenMatchType"), 0, ""))
                d.AddParameter("@ParentFieldDefKey", OverrideBlank(fieldDef("ParentFieldDefKey"), 0, ""))
                d.AddParameter("@DecimalPlaces", OverrideBlank(fieldDef("DecimalPlaces"), 0, ""))
                d.AddParameter("@Color", DBValue(fieldDef("Color")))

                d.ExecNonQuery("spCF_tFieldDefUpdate")

                ' A return of -1 adds error "-31" for the row; a non-negative return becomes the
                ' definition's key and is used for the read-back. Any other negative value adds
                ' nothing and the posted key is kept.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            appendError(CStr(-31), "row", OverrideBlank(fieldDef("FieldDefKey"), 0, ""), "fieldDef")
                    End Select
                Else
                    fieldDef("FieldDefKey") = d.ReturnValue
                End If

                d.RemoveParameters(False)
                d.AddParameter("@FieldDefKey", OverrideBlank(fieldDef("FieldDefKey"), 0, ""))

                data.Add("fieldDef", getASObjectFromDataRow(d.ExecuteDataRow("spCF_tFieldDefGet")))

            End If

            Return response

        End Function

        ''' <summary>
        ''' Deletes a field definition by key. msAssociatedEntity is not set in this handler, so
        ''' getCFRights sees the instance's current value; for a new instance it is Nothing, which
        ''' maps to adminsetup_custfields. A return of -1 appends error "-26" for the row.
        ''' </summary>
        Public Function deleteFieldDef(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim commandRights As String = getCFRights(msAssociatedEntity)

            If Not checkAccess("", 0, commandRights) Then Return setResponseAccessDenied()

            Dim fieldDefKey As Long = OverrideBlank(parms("FieldDefKey"), 0, "")

            d.RemoveParameters(False)
            d.AddParameter("@FieldDefKey", fieldDefKey)
            d.ExecNonQuery("spCF_tFieldDefDelete")

            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    appendError("-26", "row", fieldDefKey, "fieldDef")
                End If
            End If

            Return response

        End Function

        ''' <summary>
        ''' Lists the field sets that include the given field definition, in data("usingFieldSets");
        ''' no access check is made.
        ''' </summary>
        Public Function getUsingFieldSets(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            d.RemoveParameters(False)
            d.AddParameter("@FieldDefKey", OverrideBlank(parms("FieldDefKey"), 0, ""))
            data.Add("usingFieldSets", d.ExecuteDataTable("spCF_GetFieldSetsUsingField"))
            Return response

        End Function

#End Region

#Region " Private "

        ''' <summary>
        ''' Changes the posted definition in place and returns the same object, setting Size,
        ''' MinSize, MaxSize and TextRows from the display type: types 1 and 2 get 15 with MaxSize
        ''' capped at 999999999, type 3 gets 12, type 4 gets 35 and type 5 gets 45 with MaxSize
        ''' capped at 8000, and type 5 gets 5 text rows. Any other type has all four set to 0.
        ''' Example: type 5 with MaxSize 10000 leaves as Size 45, MaxSize 8000, TextRows 5.
        ''' </summary>
        Private Function setDefaultFieldDefValues(fieldDef As ASObject) As ASObject

            Select Case OverrideBlank(fieldDef("DisplayType"), 0, "")
                Case 1, 2
                    If OverrideBlank(fieldDef("MaxSize"), 0, "") > 999999999 Then
                        fieldDef("MaxSize") = 999999999
                    End If
                    fieldDef("Size") = 15
                    fieldDef("MinSize") = 0
                    If OverrideBlank(fieldDef("MaxSize"), 0, "") > 999999999 Then
                        fieldDef("MaxSize") = 999999999
                    End If
                    fieldDef("TextRows") = 0
                Case 3
                    fieldDef("Size") = 12
                    fieldDef("MinSize") = 0
                    fieldDef("MaxSize") = 0
                    fieldDef("TextRows") = 0
                Case 4
                    fieldDef("Size") = 35
                    fieldDef("MinSize") = 0
                    If OverrideBlank(fieldDef("MaxSize"), 0, "") > 8000 Then
                        fieldDef("MaxSize") = 8000
                    End If
                    fieldDef("TextRows") = 0
                Case 5
                    fieldDef("Size") = 45
                    fieldDef("MinSize") = 0
                    If OverrideBlank(fieldDef("MaxSize"), 0, "") > 8000 Then
                        fieldDef("MaxSize") = 8000
                    End If
                    ' Because TextRows is set to 5 here, the required TextRows check for type 5 in
                    ' validateFieldDef always sees a value by the time updateFieldDef calls it.
                    fieldDef("TextRows") = 5
                Case Else
                    fieldDef("Size") = 0
                    fieldDef("MinSize") = 0
                    fieldDef("MaxSize") = 0
                    fieldDef("TextRows") = 0
            End Select

            Return fieldDef

        End Function

        ''' <summary>
        ''' Runs every rule without stopping at the first failure, so one save can report several
        ''' codes at once, each tied to the definition's key as a "row" error. It returns False when
        ''' responseErrorsExist reports errors on the response, and True otherwise.
        ''' </summary>
        Private Function validateFieldDef(fieldDef As ASObject) As Boolean

            Dim fieldDefKey As Long,
                fieldName As String,
                displayType As Long,
                displayWhen As Long,
                displayWhenFieldDefKey As Long,
                displayWhenValue As String,
                displayWhenMatchType As String,
                valueList As String,
                hint As String,
                defaultvalue As String,
                size As Long,
                textRows As Long

            fieldDefKey = OverrideBlank(fieldDef("FieldDefKey"), 0, "")
            fieldName = OverrideBlank(fieldDef("FieldName"))
            displayType = OverrideBlank(fieldDef("DisplayType"), 0, "")
            displayWhen = OverrideBlank(fieldDef("DisplayWhen"), 0, "")
            displayWhenFieldDefKey = OverrideBlank(fieldDef("DisplayWhenFieldDefKey"), 0, "")
            displayWhenValue = OverrideBlank(fieldDef("DisplayWhenValue"))
            displayWhenMatchType = OverrideBlank(fieldDef("DisplayWhenMatchType"))
            valueList = OverrideBlank(fieldDef("ValueList"))
            hint = OverrideBlank(fieldDef("Hint"))
            defaultvalue = OverrideBlank(fieldDef("DefaultValue"))
            size = OverrideBlank(fieldDef("Size"), 0, "")
            textRows = OverrideBlank(fieldDef("TextRows"), 0, "")

            appendRequired(fieldDef("FieldName"), "-3", "row", fieldDefKey, "fieldDef")
            appendRequired(fieldDef("DisplayType"), "-4", "row", fieldDefKey, "fieldDef")
            appendRequired(fieldDef("Caption"), "-5", "row", fieldDefKey, "fieldDef")

            If Not displayType = 8 Then
                ' Type 5 requires a text row count (error -9), and types 6 and 7 require a value
                ' list (error -10).
                If displayType = 5 Then
                    appendRequired(textRows, "-9", "row", fieldDefKey, "fieldDef")
                End If
                If displayType = 6 Or displayType = 7 Then
                    appendRequired(valueList, "-10", "row", fieldDefKey, "fieldDef")
                End If
            End If

            ' A display condition with match type other than 2 needs a target field (-14), a value
            ' (-15), and no apostrophe in the value (-33). A blank match type counts as 0, so it
            ' takes this path; match type 2 skips all three checks.
            If displayWhen = 1 And Not CInt(OverrideBlank(displayWhenMatchType, 0, "")) = 2 Then
                If displayWhenFieldDefKey = 0 Then
                    appendError("-14", "row", fieldDefKey, "fieldDef")
                End If
                If InStr(1, displayWhenValue, "'") <> 0 Then
                    appendError("-33", "row", fieldDefKey, "fieldDef")
                End If

                appendRequired(displayWhenValue, "-15", "row", fieldDefKey, "fieldDef")
            End If

            ' Form fields may not reuse the built-in form column names, compared
            ' case-insensitively, so "DueDate" or "AUTHOR" gives error -16.
            If msAssociatedEntity = "Forms" Then
                If LCase(fieldName) = "projectname" Or LCase(fieldName) = "formnumber" Or LCase(fieldName) = "author" Or LCase(fieldName) = "datecreated" Or LCase(fieldName) = "dateclosed" Or LCase(fieldName) = "assignedto" Or LCase(fieldName) = "duedate" Or LCase(fieldName) = "priority" Then
                    appendError("-16", "row", fieldDefKey, "fieldDef")
                End If
            End If

            ' Field name rules, each with its own code: no leading "~" (-17) or "---" (-18), and
            ' no space (-19), apostrophe (-20), double quote (-21), slash (-22) or colon (-27).
            ' Example: "Unit Cost" fails with -19. SpecialCharacters adds -23.
            If Left(fieldName, 1) = "~" Then
                appendError("-17", "row", fieldDefKey, "fieldDef")
            End If

            If Left(fieldName, 3) = "---" Then
                appendError("-18", "row", fieldDefKey, "fieldDef")
            End If

            If InStr(1, fieldName, " ") <> 0 Then
                appendError("-19", "row", fieldDefKey, "fieldDef")
            End If

            If InStr(1, fieldName, "'") <> 0 Then
                appendError("-20", "row", fieldDefKey, "fieldDef")
            End If

            If InStr(1, fieldName, """") <> 0 Then
                appendError("-21", "row", fieldDefKey, "fieldDef")
            End If

            If InStr(1, fieldName, "/") <> 0 Then
                appendError("-22", "row", fieldDefKey, "fieldDef")
            End If

            If InStr(1, fieldName, ":") <> 0 Then
                appendError("-27", "row", fieldDefKey, "fieldDef")
            End If

            If SpecialCharacters(fieldName) Then
                appendError("-23", "row", fieldDefKey, "fieldDef")
            End If

            If Left(hint, 1) = "@" Then
                appendError("-34", "row", fieldDefKey, "fieldDef")
            End If

            ' For types 6 and 10 the raw posted value list, still line-separated, may not contain
            ' a comma (-25), an apostrophe (-32) or a double quote (-35).
            If displayType = 10 Or displayType = 6 Then
                If InStr(1, valueList, ",") <> 0 Then
                    appendError("-25", "row", fieldDefKey, "fieldDef")
                End If
                If InStr(1, valueList, "'") <> 0 Then
                    appendError("-32", "row", fieldDefKey, "fieldDef")
                End If
                If InStr(1, valueList, """") <> 0 Then
                    appendError("-35", "row", fieldDefKey, "fieldDef")
                End If
            End If

            ' For types 6 and 7 a non-empty default must occur in the value list. InStr matches
            ' substrings, so a default of "Sma" passes against a list containing "Small".
            If displayType = 7 Or displayType = 6 Then
                If defaultvalue.Length > 0 Then
                    If InStr(1, valueList, defaultvalue) = 0 Then
                        appendError("-36", "row", fieldDefKey, "fieldDef")
                    End If
                End If
            End If

            If responseErrorsExist(response) Then
                valueList = Strings.Replace(valueList, "|", vbCrLf)
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' The field set key comes back as the return value of spCF_GetAEFieldSet for
        ''' msAssociatedEntity and the given owner; loadFieldset treats 0 as no set found.
        ''' </summary>
        Private Function getAEFieldSet(entityKey As Long) As Long
            d.RemoveParameters(False)
            d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, msAssociatedEntity)
            d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, entityKey)
            d.ExecNonQuery("spCF_GetAEFieldSet")
            Return d.ReturnValue
        End Function

        Private Function insertAEfieldSet(Optional FormDefKey As Long = 0) As Long

            d.RemoveParameters(False)
            If FormDefKey > 0 Then
                d.AddParameter("@OwnerEntityKey", FormDefKey)
            Else
                d.AddParameter("@OwnerEntityKey", companyKey)
            End If
            d.AddParameter("@AssociatedEntity", msAssociatedEntity)
            d.AddParameter("@FieldSetName", msAssociatedEntity)
            d.AddParameter("@Active", 1)
            d.AddParameter("@UserKey", userKey)
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("spCF_tFieldSetInsert")
            Return d.GetParameterValue("@oIdentity")

        End Function

        ''' <summary>
        ''' Maps msAssociatedEntity to the entity whose field definitions are offered
        ''' (msAvailableEntity) and to the screen headers. Example: "Employees" gives available
        ''' entity "General" and header "Employees Fields", and "DeliverableType" shares the
        ''' "Deliverable" pool. An entity not listed leaves all three fields unchanged.
        ''' </summary>
        Private Sub setEntitySpecific()
            Select Case msAssociatedEntity
                Case "PO_Header", "PO_Detail"
                    msAvailableEntity = msAssociatedEntity
                    If msAssociatedEntity = "PO_Header" Then
                        msListingHeader = "Define Order Header Field Groups"
                        msHeader = "PO Header Field Group Detail"
                    Else
                        msListingHeader = "Define Order Line Field Groups"
                        msHeader = "Define Order Line Field Group Detail"
                    End If

                Case "Spec"
                    msAvailableEntity = msAssociatedEntity
                    msListingHeader = "Project Spec Sheets"
                    msHeader = "Project Spec Sheet Detail"

                Case "Employees", "Company", "Contact", "Project", "General"
                    msAvailableEntity = "General"
                    msHeader = msAssociatedEntity & " Fields"

                Case "Campaign"
                    msAvailableEntity = "Campaign"
                    msHeader = "Campaign Fields"

                Case "StatusReport"
                    msAvailableEntity = "StatusReport"
                    msHeader = "Project Status Report Fields"

                Case "Retainer"
                    msAvailableEntity = "Retainer"
                    msHeader = "Retainer Fields"

                Case "Activity"
                    msAvailableEntity = "Activity"
                    msHeader = "Conversation Fields"

                Case "Lead"
                    msAvailableEntity = "Lead"
                    msHeader = "Opportunity Fields"

                Case "RequestDef"
                    msAvailableEntity = "RequestDef"
                    msHeader = "Request Definition"

                Case "ChangeDef"
                    msAvailableEntity = "ChangeDef"
                    msHeader = "Change Request Fields"

                Case "Forms"
                    msAvailableEntity = "Forms"
                    msHeader = "Form Definition"

                Case "Deliverable"
                    msAvailableEntity = "Deliverable"
                    msHeader = "Deliverable Fields"

                Case "DeliverableType"
                    msAvailableEntity = "Deliverable"
                    msHeader = "Deliverable Fields"

                Case "CalendarType"
                    msAvailableEntity = "CalendarType"
                    msHeader = "Meeting Fields"

            End Select

        End Sub

        ''' <summary>
        ''' Returns "adminsetup_specsheet" for "Spec" and "adminsetup_projrequest" for "RequestDef";
        ''' every other value, including "PO_Header", an empty string and Nothing, gets
        ''' "adminsetup_custfields". loadFieldsetsList does not use this mapping.
        ''' </summary>
        Private Function getCFRights(associatedEntity As String) As String

            Select Case associatedEntity
                Case "Spec"
                    Return "adminsetup_specsheet"
                Case "RequestDef"
                    Return "adminsetup_projrequest"
                Case Else
                    Return "adminsetup_custfields"
            End Select

        End Function

#End Region

#End Region

#Region " Approval Process "

        ''' <summary>
        ''' Returns the approval steps of one entity record, each with its approver and notify lists
        ''' nested inside. An admin right is checked only for "ChangeRequest", "ProjectRequest" and
        ''' "CalendarType"; any other entity name is served without a check.
        ''' sptApprovalGetGenericList is expected to return steps, approvers and notify users as its
        ''' first three tables.
        ''' </summary>
        Public Function getApprovalSteps(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim entityKey As Long = OverrideBlank(parms("entityKey"), 0, ""),
                entity As String = OverrideBlank(parms("entity"))

            If entity = "ChangeRequest" Then
                If Not checkAccess("", 0, "adminsetup_changerequest") Then Return setResponseAccessDenied()
            End If
            If entity = "ProjectRequest" Then
                If Not checkAccess("", 0, "adminsetup_projrequest") Then Return setResponseAccessDenied()
            End If
            If entity = "CalendarType" Then
                If Not checkAccess("", 0, "adminsetup_meetingrequest") Then Return setResponseAccessDenied()
            End If

            Dim apprSteps As New ArrayList
            d.RemoveParameters(False)
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)

            Dim ds As DataSet = d.ExecuteDataset("sptApprovalGetGenericList")

            Dim sdDV As DataView = ds.Tables(0).DefaultView
            Dim suDV As DataView = ds.Tables(1).DefaultView
            Dim npDV As DataView = ds.Tables(2).DefaultView

            ' Steps are read from the underlying table in its stored order; the DataView is used
            ' only to reach that table.
            For Each drRow As DataRow In sdDV.Table.Rows

                Dim apprStepKey As Integer = drRow("ApprovalStepDefKey")
                ' The filter is replaced on each pass, and ToTable copies only the filtered rows,
                ' so each step gets its own users. Example: step key 12 sets both filters to
                ' "ApprovalStepDefKey = 12".
                suDV.RowFilter = "ApprovalStepDefKey = " & apprStepKey.ToString
                npDV.RowFilter = "ApprovalStepDefKey = " & apprStepKey.ToString

                Dim oApprStep As New ASObject
                oApprStep = getASObjectFromDataRow(drRow, False)
                oApprStep.Add("ApprovalUserList", getArrayFromDataTable(suDV.ToTable, False))
                oApprStep.Add("NotifyUserList", getArrayFromDataTable(npDV.ToTable, False))
                apprSteps.Add(oApprStep)

            Next

            Dim apprStepDefs As Array = apprSteps.ToArray
            data.Add("approvalSteps", apprStepDefs)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Creates or updates an approval step, then replaces its approver and notify lists through
        ''' updateApprovers. Client and vendor logins are refused, and no admin right is checked. A
        ''' key below 1 inserts with Action fixed at 0; otherwise the posted Action and fields
        ''' update the existing step. The resulting key is returned in data("approvalStepDefKey").
        ''' </summary>
        Public Function updateStepDef(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If isClientVendorLogin Then Return setResponseAccessDenied()

            Dim StepDef As New ASObject
            StepDef = parms("Data")

            If StepDef("ApprovalStepDefKey") < 1 Then

                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBValue(StepDef("Entity")))
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(StepDef("EntityKey")))
                d.AddParameter("@Subject", DBValue(StepDef("Subject")))
                d.AddParameter("@Action", SqlDbType.SmallInt, 16, DBValue(0))
                d.AddParameter("@Instructions", DBValue(StepDef("Instructions")))
                d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("EnableRouting"), 0, ""))
                d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("AllApprove"), 0, ""))
                d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(StepDef("DaysToApprove"), 0, ""))
                d.AddParameter("@ApprovalUsers", DBValue(StepDef("ApprovalUsers")))
                d.AddParameter("@NotifyUsers", DBValue(StepDef("NotifyUsers")))
                d.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("Pause"), 0, ""))
                d.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("LoginRequired"), 0, ""))
                d.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("SendReminder"), 0, ""))
                d.AddParameter("@ReminderType", SqlDbType.TinyInt, OverrideBlank(StepDef("ReminderType"), 0, ""))
                d.AddParameter("@ReminderInterval", SqlDbType.Int, OverrideBlank(StepDef("ReminderInterval"), 0, ""))
                d.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("AlwaysContinueToNext"), 0, ""))
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptApprovalStepDefInsert")
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        appendError("-1")
                    End If
                End If

                ' A blank output becomes 0, and updateApprovers then runs with key 0.
                StepDef("ApprovalStepDefKey") = OverrideBlank(d.GetParameterValue("@oIdentity"), 0, "")

            Else

                d.RemoveParameters(False)
                d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, DBValue(StepDef("ApprovalStepDefKey")))
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBValue(StepDef("Entity")))
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(StepDef("EntityKey")))
                d.AddParameter("@Subject", DBValue(StepDef("Subject")))
                d.AddParameter("@Action", SqlDbType.SmallInt, 16, DBValue(StepDef("Action")))
                d.AddParameter("@Instructions", DBValue(StepDef("Instructions")))
                d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("EnableRouting"), 0, ""))
                d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("AllApprove"), 0, ""))
                d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(StepDef("DaysToApprove"), 0, ""))
                d.AddParameter("@ApprovalUsers", DBValue(StepDef("ApprovalUsers")))
                d.AddParameter("@NotifyUsers", DBValue(StepDef("NotifyUsers")))
                d.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("Pause"), 0, ""))
                d.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("LoginRequired"), 0, ""))
                d.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("SendReminder"), 0, ""))
                d.AddParameter("@ReminderType", SqlDbType.TinyInt, OverrideBlank(StepDef("ReminderType"), 0, ""))
                d.AddParameter("@ReminderInterval", SqlDbType.Int, OverrideBlank(StepDef("ReminderInterval"), 0, ""))
                d.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank(StepDef("AlwaysContinueToNext"), 0, ""))
                d.ExecNonQuery("sptApprovalStepDefUpdate")

                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        appendError("-3")
                    End If
                End If

            End If

            data.Add("approvalStepDefKey", StepDef("ApprovalStepDefKey"))

            ' The approver lists are taken from top-level parms("ApprovalUsers") and
            ' parms("NotifyUsers"), while the step procedures received the ApprovalUsers and
            ' NotifyUsers values inside parms("Data").
            updateApprovers(CLng(StepDef("ApprovalStepDefKey")), parms)
            Return setResponse()
        End Function

        'update approval step approver list
        Public Function updateApprovers(approvalStepDefKey As Long, parms As ASObject) As ASObject
            ' Replaces a step's approver and notify lists: all existing rows for the step are
            ' deleted first, then each posted user is inserted with DisplayOrder counting up from
            ' 1 and Entity defaulting to "User". A missing array skips its inserts but the delete
            ' has already happened, so that list ends up empty. Example: approvers u7 then u3 are
            ' stored with orders 1 and 2.
            Dim approverUsers As Array = parms("ApprovalUsers"),
                NotifyUsers As Array = parms("NotifyUsers")


            d.RemoveParameters(False)
            d.AddParameter("@approvalStepDefKey", DBValue(approvalStepDefKey))

            Dim update As String

            'first delete all approvers for step
            update = "Delete tApprovalStepUserDef Where ApprovalStepDefKey = @approvalStepDefKey"
            ' Both deletes reuse the single @approvalStepDefKey parameter added above.
            d.ExecNonQuery(CommandType.Text, update)

            update = "Delete tApprovalStepNotifyDef Where ApprovalStepDefKey =  @approvalStepDefKey"
            d.ExecNonQuery(CommandType.Text, update)

            'then insert approvers
            Dim count As Integer = 1

            If Not approverUsers Is Nothing Then
                For Each OUApprover As ASObject In approverUsers
                    d.RemoveParameters(False)
                    d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, approvalStepDefKey)
                    d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(OUApprover("AssignedUserKey")))
                    d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, count)
                    d.AddParameter("@Entity", OverrideBlank(OUApprover("Entity"), "User"))
                    d.ExecNonQuery("sptApprovalStepUserDefInsert")
                    count = count + 1
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            appendError("-30")
                        End If
                    End If
                Next
            End If

            If Not NotifyUsers Is Nothing Then
                ' The notify list numbers its own DisplayOrder from 1, independent of the approver
                ' list.
                count = 1
                For Each NotifyApprover As ASObject In NotifyUsers
                    d.RemoveParameters(False)
                    d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, approvalStepDefKey)
                    d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(NotifyApprover("AssignedUserKey")))
                    d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, count)
                    d.AddParameter("@Entity", OverrideBlank(NotifyApprover("Entity"), "User"))
                    d.ExecNonQuery("sptApprovalStepNotifyDefInsert")
                    count = count + 1
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            appendError("-31")
                        End If
                    End If
                Next
            End If

            Return setResponse()
        End Function

        'get approver and notify list
        Public Function getUsersForApprovalStep(request As ASObject) As ASObject
            ' Returns the approver and notify lists for one step. Both procedures run with the
            ' same two parameters, since none are cleared between the calls.
            If Not initRequest(request) Then Return response

            Dim approvalStepDefKey = parms("approvalStepDefKey")

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ApprovalStepDefKey", approvalStepDefKey)

            data.Add("approvers", d.ExecuteDataTable("sptApprovalStepUserDefGetList"))
            data.Add("notify", d.ExecuteDataTable("sptApprovalStepNotifyDefGetList"))
            Return setResponse()
        End Function

        'delete approval step
        Public Function deleteApprovalStep(request As ASObject) As ASObject
            ' Deletes an approval step by key; a return of -1 appends error "-10". No access check
            ' is made.
            If Not initRequest(request) Then Return response

            d.RemoveParameters(False)
            d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, parms("ApprovalStepDefKey"))
            d.ExecNonQuery("sptApprovalStepDefDelete")
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    appendError("-10")
                End If
            End If
            Return setResponse()

        End Function

        'update display order
        Public Function updateApprovalStepDefOrder(request As ASObject) As ASObject
            ' Moves the dragged step to the given display order within the entity's steps, and
            ' returns the table the procedure produces as "list".
            If Not initRequest(request) Then Return response

            d.RemoveParameters(False)
            d.AddParameter("@Entity", parms("entity"))
            d.AddParameter("@EntityKey", parms("entityKey"))
            d.AddParameter("@InsertedApprovalStepDefKey", parms("dragKey"))
            d.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
            addTable(d.ExecuteDataTable("sptApprovalStepDefDisplayOrderUpdate"), "list")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Reorders approvers within a step the same way as the step reorder, without an access
        ''' check.
        ''' </summary>
        Public Function updateApprovalStepUserDefOrder(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            d.RemoveParameters(False)
            d.AddParameter("@ApprovalStepDefKey", parms("approvalStepDefKey"))
            d.AddParameter("@InsertedApprovalStepUserDefKey", parms("dragKey"))
            d.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
            addTable(d.ExecuteDataTable("sptApprovalStepUserDefUpdateDisplayOrder"), "list")
            Return setResponse()
        End Function

        Public Function updateApprovalStepNotifyDefOrder(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_changerequest") Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@ApprovalStepDefKey", parms("approvalStepDefKey"))
            d.AddParameter("@InsertedApprovalStepUserDefKey", parms("dragKey"))
            d.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
            addTable(d.ExecuteDataTable("sptApprovalStepNotifyDefUpdateDisplayOrder"), "list")
            Return setResponse()
        End Function

#End Region

        ''' <summary>
        ''' Lists the active tracking forms for one project that the current user can access, with
        ''' the matching report key where tReport has one and -10171 where it has none. DISTINCT
        ''' removes the duplicate rows the join can produce.
        ''' </summary>
        Public Function loadTrackingFormDefs(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            d.RemoveParameters(False)
            d.AddParameter("@companyKey", companyKey)
            d.AddParameter("@userKey", userKey)
            d.AddParameter("@projectKey", OverrideBlank(parms("ProjectKey")))

            Dim dt As DataTable, sSQL As String

            ' Without the formviewall right the query also requires AssignedUserKey to be the
            ' current user; both versions filter on company, AccessUserKey and project through
            ' parameters.
            If Not permissions.hasRight("formviewall") Then
                sSQL = "select distinct isnull(ReportKey,-10171) as ReportKey,FormDefKey,FormName,AccessUserKey from vListing_Forms left outer join tReport (nolock) on vListing_Forms.FormDefKey = tReport.ReportFilter where vListing_Forms.Active = 1 AND vListing_Forms.CompanyKey = @companyKey And vListing_Forms.AccessUserKey = @userKey And AssignedUserKey = @userKey And ProjectKey = @projectKey"
            Else
                sSQL = "select distinct isnull(ReportKey,-10171) as ReportKey,FormDefKey,FormName,AccessUserKey from vListing_Forms left outer join tReport (nolock) on vListing_Forms.FormDefKey = tReport.ReportFilter where vListing_Forms.Active = 1 AND vListing_Forms.CompanyKey = @companyKey And vListing_Forms.AccessUserKey = @userKey And ProjectKey = @projectKey"
            End If

            dt = d.ExecuteDataTable(CommandType.Text, sSQL)

            addTable(dt, "projectForms")
            Return setResponse()

        End Function

    End Class
End Namespace
