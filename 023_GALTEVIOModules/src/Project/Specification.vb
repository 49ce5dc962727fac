' Serves specification sheet requests: reading one sheet, listing the sheets attached to an
' entity, listing the available custom field sets, saving, copying sheets into a project and
' deleting them. Each public method first calls initRequest, which supplies parms, userKey,
' companyKey and the shared data object d. Every stored procedure call clears d's parameters first
' because d is reused. Saving wraps the sheet update in custom field calls so that a new sheet key
' can be attached to its custom field data. Copying duplicates a sheet's custom field record
' before inserting the new sheet, and deleting runs inside d's transactions.
Imports Microsoft.VisualBasic
Imports GALTEVIO.Framework
Imports GALTEVIO.Controls
Imports WJRpt
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO
Imports GALTEVIO.Utilities
Imports System
Imports System.Exception
Imports System.Math
Imports System.Object
Imports com.TheSilentGroup.Fluorine
Imports ABCUpload6
Imports ChilkatDotNet45

Namespace Project
Public Class Specification
    Inherits TransactionEntryBase

    Public Sub New()
        MyBase.New()
    End Sub

#Region "getData"

    ' Do a db call to get the parent data and populate the
    ' response ASObject with that data
    Public Overrides Function getData(ByVal request As ASObject) As ASObject
        Dim key As Long

        'initialize the class adding userKey and companyKey from the request
        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' A blank SpecSheetKey becomes 0.
        key = OverrideBlank(parms("SpecSheetKey"), 0L, "")
        Dim loCustomFields As New GALTEVIO.Framework.CustomFields

        ' To get data for an existing entry
        d.RemoveParameters(False)
        d.AddParameter("@SpecSheetKey", key, 0, 0)
        dt = d.ExecuteDataTable("sptSpecSheetGet")
        ' Unlike the list methods, this table is added without checking d.Populated.
        addTable(dt, "specSheet", "")

        ' The sheet table is passed so that custom field values can be loaded into
        ' response("data") under the "Spec" association, matched by the CustomFieldKey column.
        loCustomFields.getData(response("data"), "Spec", dt, "SpecSheetKey", "", companyKey, "CustomFieldKey")

        ' Send the response object back to the client
        Return setResponse()
    End Function

    Public Function getList(ByVal request As ASObject) As ASObject
        Dim entity As String
        Dim entityKey As Long

        'initialize the class adding userKey and companyKey from the request
        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' entity and entityKey together name the record that owns the sheets; the same pair is
        ' used again in getListExpanded.
        entity = OverrideBlank(parms("entity"), "")
        entityKey = OverrideBlank(parms("entityKey"), 0L, "")
        d.RemoveParameters(False)

        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entitykey, 0, 0)
        dt = d.ExecuteDataTable("sptSpecSheetGetList")

        If d.Populated Then
            addTable(dt, "specifications", "")
        End If

        setEndTime()

        ' Send the response object back to the client
        Return response

    End Function

    ''' <summary>
    ''' Each sheet row gets its custom field values merged in as extra properties, at the cost of
    ''' one sptSpecSheetGetListCFData call per sheet.
    ''' </summary>
    Function getListExpanded(ByVal request As ASObject) As ASObject

        Dim rows As Array
        Dim row As ASObject
        Dim rscf As DataTable

        Dim entity As String
        Dim entityKey As Long
        Dim lKey As Long

        'initialize the class adding userKey and companyKey from the request
        If Not initRequest(request, True, False) Then
            Return response
        End If

        entity = OverrideBlank(parms("Entity"), "")
        entityKey = OverrideBlank(parms("EntityKey"), 0L, "")

        d.RemoveParameters(False)

        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entitykey, 0, 0)
        dt = d.ExecuteDataTable("sptSpecSheetGetList")

        If d.Populated Then

            rows = getArrayFromDataTable(dt)

            'loop through the records and get custom field values
            For Each row In rows
                ' Parameters are reset inside the loop because the outer list call has already run
                ' on d. For example, if a sheet returns the custom field rows (Color, " Red "),
                ' that sheet's row gets a property Color with the value "Red".
                lKey = row("SpecSheetKey")
                d.RemoveParameters(False)
                d.AddParameter("@Entity", entity, 0, 0)
                d.AddParameter("@EntityKey", entitykey, 0, 0)
                d.AddParameter("@SpecSheetKey", lKey, 0, 0)

                rscf = d.ExecuteDataTable("sptSpecSheetGetListCFData")

                For Each cfrow As DataRow In rscf.Rows
                    'need to trim any blanks or get an error on spaces
                    row(cfrow("FieldName")) = OverrideBlank(cfrow("FieldValue")).ToString.Trim
                Next

            Next

            ' The rows are attached directly instead of through addTable, so the merged custom
            ' field properties reach the client.
            data("specifications") = New ASObject
            data("specifications")("rows") = rows


        End If

        setEndTime()

        ' Send the response object back to the client
        Return response
    End Function

    Public Function getLists(ByVal request As ASObject) As ASObject

        'initialize the class adding userKey and companyKey from the request
        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' Only active field sets owned by the caller's company and associated with "Spec" are
        ' returned, under the name typeList.
        d.RemoveParameters(False)
        'Get the custom fielset for Spec section
        d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
        d.AddParameter("@AssociatedEntity", "Spec", 0, 0)
        d.AddParameter("@Active", 1, 0, 0)
        addTable(d.ExecuteDataTable("spCF_tFieldSetGetList"), "typeList", "")

        ' Send the response object back to the client
        Return setResponse()

    End Function

#End Region

#Region "updateData"

    Public Overrides Function updateData(ByVal request As ASObject) As ASObject

        'initialize the class adding userKey and companyKey from the request
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Try

            'enclose in parms section for the cfMulti... calls
            Dim loCustomFields As New GALTEVIO.Framework.CustomFields
            ' The order matters. Custom field data is saved first, the sheet is updated next, and
            ' then setNewEntityKey binds the returned sheet key before saveDataComplete links the
            ' data to tSpecSheet.
            loCustomFields.saveDataInit(d, parms("cfData"))
            loCustomFields.saveData()

            response("key") = updateSpecSheet(parms("specSheet"))
            loCustomFields.setNewEntityKey(0, response("key"))
            loCustomFields.saveDataComplete("Spec", "tSpecSheet", "SpecSheetKey", response, "CustomFieldKey")

        Catch exc As Exception
            ' Any exception becomes an error entry in the response, so the request still returns
            ' normally through setResponse.
            appendError(exc.Message, "row", "", "")
        End Try

        Return setResponse()
    End Function

    Private Function updateSpecSheet(ByVal specSheet As ASObject) As Long
        Dim lSpecSheetKey As Long
        Dim description As String

        ' The description is read separately because its length sizes the Text parameter below.
        description = OverrideBlank(specSheet("Description"))

        d.RemoveParameters(False)
        d.AddParameter("@SpecSheetKey", OverrideBlank(specSheet("SpecSheetKey"), 0L, ""), 0, 0)
        d.AddParameter("@Subject", DBValue(OverrideBlank(specSheet("Subject"))), 0, 0)
        d.AddParameter("@Description", SqlDbType.Text, description.Length, DBValue(description), 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@Entity", OverrideBlank(specSheet("Entity")), 0, 0)
        d.AddParameter("@EntityKey", OverrideBlank(specSheet("EntityKey"), 0L, ""), 0, 0)
        d.AddParameter("@FieldSetKey", DBValue(OverrideBlank(specSheet("FieldSetKey"), 0L, "")), 0, 0)
        d.AddParameter("@CustomFieldKey", DBValue(OverrideBlank(specSheet("CustomFieldKey"), 0L, "")), 0, 0)

        d.ExecNonQuery("sptSpecSheetUpdate")

        ' The procedure's return value is the sheet key. A value of zero or less adds an error,
        ' but that value is still returned and ends up in response("key").
        lSpecSheetKey = d.ReturnValue
        If lSpecSheetKey <= 0 Then
            appendError("There was an error updating this Specification", "row", "", "")
        End If

        Return lSpecSheetKey

    End Function
#End Region

#Region "Copy Specs"

    Public Function CopySpecs(ByVal request As ASObject) As ASObject
        Dim i As Short
        Dim SpecsKeys As Array
        Dim ProjectKey As Long
        Dim SubjectCol As Integer

        Dim strMessage As String = ""
        SubjectCol = 5

        ' initialize the class adding userKey and companyKey from the request
        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' keys holds objects, each carrying a SpecSheetKey; every listed sheet is copied into
        ' projectKey.
        SpecsKeys = parms("keys")
        ProjectKey = OverrideBlank(parms("projectKey"), 0L, "")
        ' An empty selection returns immediately with an error, without calling setEndTime.
        If SpecsKeys.Length < 1 Then
            appendError("You must select at lease one specification to copy", "row", "", "")
            Return response
        End If

        For i = 0 To SpecsKeys.Length - 1
            CopySpecs(SpecsKeys(i)("SpecSheetKey"), ProjectKey)
        Next

        setEndTime()

        ' Send the response object back to the client
        Return response
    End Function

    ''' <summary>
    ''' Reads the source sheet, copies its custom field record and inserts a new sheet owned by the
    ''' destination project.
    ''' </summary>
    Private Sub CopySpecs(ByVal SpecSheetKey As Long, ByVal DestProjectKey As Long)

        Dim r As DataRow
        Dim lOrigCustomFieldKey As Long
        Dim lCustomFieldKey As Long

        d.RemoveParameters(False)

        d.AddParameter("@SpecSheetKey", SpecSheetKey, 0, 0)
        r = d.ExecuteDataRow("sptSpecSheetGet")
        If d.Populated Then

            ' When the source has no custom fields (key 0), CopyCustomFields returns 0 and the
            ' insert goes ahead with CustomFieldKey 0. When the source has key 12 and the copy
            ' returns 0, the sheet is skipped.
            lOrigCustomFieldKey = OverrideNull(r("CustomFieldKey"), 0)
            lCustomFieldKey = CopyCustomFields(lOrigCustomFieldKey)

            ' A sheet whose custom fields could not be copied is not inserted.
            If lOrigCustomFieldKey = 0 OrElse lCustomFieldKey > 0 Then

                d.RemoveParameters(False)
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Project", 0, 0)
                d.AddParameter("@EntityKey", SqlDbType.Int, DestProjectKey)
                d.AddParameter("@FieldSetKey", SqlDbType.Int, OverrideNull(r("FieldSetKey")))
                d.AddParameter("@CustomFieldKey", SqlDbType.Int, lCustomFieldKey)
                d.AddParameter("@Subject", SqlDbType.VarChar, 200, OverrideNull(r("Subject")), 0, 0)
                d.AddParameter("@Description", SqlDbType.Text, Len(OverrideNull(r("Description"))), OverrideNull(r("Description")), 0, 0)
                d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptSpecSheetInsert")

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the new custom field key, or 0 when the input key is not positive or the copy
    ''' throws. A copy that reports errors still returns whatever Copy produced, with an error
    ''' added.
    ''' </summary>
    Private Function CopyCustomFields(ByVal lCustomFieldKey As Long) As Long

        Dim loCustomFields As New GALTEVIO.Framework.Controls.CustomFields
        Dim lReturnVal As Long
        Dim loSession As New GALTEVIO.Framework.DBSession
        ' The custom fields control works through a session, which is loaded here for the current
        ' user.
        loSession.Load("user", userKey, False)

        If lCustomFieldKey > 0 Then
            Try
                loCustomFields.Session = loSession
                lReturnVal = loCustomFields.Copy(lCustomFieldKey)
                If loCustomFields.ErrorCount > 0 Then
                    appendError("There was an error saving a project spec custom fields ", "row", "", "")
                End If
            Catch exc As Exception
                lReturnVal = 0
                appendError(exc.Message, "row", "", "")
            End Try

            Return lReturnVal
        Else
            Return 0
        End If

    End Function

#End Region

#Region "deleteData"

    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
        Dim key As Long

        'initialize the class adding userKey and companyKey from the request
        If Not initRequest(request, True, False) Then
            Return response
        End If

        key = OverrideBlank(parms("SpecSheetKey"), 0L, "")

        ' The delete runs in a transaction. errorsExist also reflects any errors appended before
        ' this point, and any of them causes a rollback.
        d.BeginTransaction()
        Try

            d.RemoveParameters(False)
            d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, key, 0, 0)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            d.ExecNonQuery("sptSpecSheetDelete")
            If d.ReturnValue < 0 Then
                appendError("This Specification could not be deleted", "row", "", "")
            End If

        Catch exc As Exception
            appendError(exc.Message, "row", "", "")
        End Try

        If errorsExist Then
            d.RollbackTransaction()
        Else
            d.CommitTransaction()
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' This overload passes straight to DeleteSpecs and hands back the data object so the caller
    ''' can read its ErrorCount and ReturnValue.
    ''' </summary>
    Public Function DeleteSpecifications(ByVal mlCustomFieldKey, ByVal mlSpecSheetKey) As GALTEVIO.Framework.DAL
        Dim lnCount As Integer

        Return DeleteSpecs(mlCustomFieldKey, mlSpecSheetKey)

    End Function

    ''' <summary>
    ''' Deletes each selected sheet on its own through DeleteSpecs. Deletions that succeed are
    ''' logged against the project, and subjects that could not be deleted are reported together in
    ''' one error.
    ''' </summary>
    Public Function DeleteSpecifications(ByVal request As ASObject) As ASObject
        Dim lnCount As Integer

        Dim lCustomFieldKey As Long = 0
        Dim lSpecSheetKey As Long
        Dim lEntityKey As Long = 0

        Dim sMsg As String
        Dim sSeparator As String = String.Empty
        Dim lsSpecsNotDeleted As String = String.Empty
        Dim oFunctions As New GALTEVIO.Framework.Functions
        Dim drProject As DataRow
        Dim lsSubject As String = ""
        Dim loSession As DBSession

        loSession = New GALTEVIO.Framework.DBSession
        loSession.Load("user", userKey, False)

        'initialize the class adding userKey and companyKey from the request
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim aSpecs As Array

        aSpecs = parms("Specs_Selected")

        'deal with deleting checked specifications
        For lnCount = 0 To aSpecs.Length - 1

            lSpecSheetKey = OverrideBlank(aSpecs(lnCount)("SpecSheetKey"), 0, "")
            lCustomFieldKey = OverrideBlank(aSpecs(lnCount)("CustomFieldKey"), 0, "")
            lsSubject = OverrideBlank(aSpecs(lnCount)("Subject"))
            lEntityKey = OverrideBlank(aSpecs(lnCount)("EntityKey"), 0, "")

            ' DeleteSpecs returns d itself, so this assignment keeps the same object, whose
            ' ErrorCount and ReturnValue now describe this item.
            d = DeleteSpecs(lCustomFieldKey, lSpecSheetKey)

            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    ' Only a return of -1 is reported to the user; other negative values are
                    ' passed over silently. If subjects A and B both return -1, the list reads "A
                    ' ,B".
                    If d.ReturnValue = -1 Then
                        lsSpecsNotDeleted += sSeparator + aSpecs(lnCount)("Subject")
                        sSeparator = " ,"
                    End If
                Else
                    ' log the event
                    drProject = oFunctions.GetProjectRow(lEntityKey)
                    ' The event is logged against the owning project, and GetProjectRow supplies
                    ' its ProjectNumber.
                    oFunctions.LogEvent(companyKey, userKey, "Project", lEntityKey, "Specification Deleted", lEntityKey, lsSubject & " Specification was deleted", drProject("ProjectNumber"), "", 0)
                End If
            End If

        Next lnCount

        sMsg = "The following Specifications could not be deleted: "

        If lsSpecsNotDeleted <> String.Empty Then
            appendError(sMsg & lsSpecsNotDeleted, "row", "", "")
        End If

        setEndTime()

        ' Send the response object back to the client
        Return response
    End Function

    ''' <summary>
    ''' Removes the custom field set first and then the sheet, all within one transaction on d. If
    ''' the first step throws, the error is recorded, the transaction is rolled back and the method
    ''' returns at once.
    ''' </summary>
    Private Function DeleteSpecs(ByVal mlCustomFieldKey, ByVal mlSpecSheetKey) As GALTEVIO.Framework.DAL


        d.BeginTransaction()

        Try
            d.RemoveParameters(False)
            d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, mlCustomFieldKey, 0, 0)
            d.ExecNonQuery("spCF_tObjectFieldSetDelete")
        Catch exc As Exception
            appendError(exc.Message, "row", "", "")
            d.RollbackTransaction()
            Return d
        End Try

        Try
            d.RemoveParameters(False)
            d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, mlSpecSheetKey, 0, 0)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            d.ExecNonQuery("sptSpecSheetDelete")
        Catch exc As Exception
            d.RollbackTransaction()
        End Try

        ' The transaction is committed only when no errors were recorded and the sheet procedure
        ' returned a non-negative value.
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                d.RollbackTransaction()
            Else
                d.CommitTransaction()
            End If
        Else
            d.RollbackTransaction()
        End If

        Return d
    End Function


#End Region


End Class
End Namespace
