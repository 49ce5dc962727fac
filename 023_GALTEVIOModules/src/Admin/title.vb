' Manages job titles, their many-to-many links to services in tTitleService, and spreadsheet
' import checks through IValidation. Saving a title through updateData also rewrites its service
' links from the array kept in parms("services"). The callers build that array first: importAll
' copies it from the import row, and updateAllServices builds it with buildServiceParm before
' calling updateServices directly. Option Strict is not set, which the late-bound lookups such as
' items(i)("TitleKey") depend on.
Option Explicit On

Imports GALTEVIO.Framework
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlDbtype
Imports System.Web
Imports com.TheSilentGroup

Namespace Admin
Public Class Title
    Inherits GridEntryBase
    Implements IValidation

    Public Sub New()
        MyBase.New()
        tableName = "tTitle"
        primaryKeyField = "TitleKey"
        idField = "TitleID"
        dataItemParm = "TitleName"
    End Sub

#Region "Data Entry"
    ''' <summary>
    ''' The company key goes with the title key.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@TitleKey", key)
        d.AddParameter("@CompanyKey", companyKey)

        d.ExecNonQuery("sptTitleDelete")

        ' Case 1 is the only success, and it falls through to Return True. The codes -1, -2 and -3
        ' name the users, estimates or time entries that block the delete. Any other value,
        ' including 0, gives a generic error that quotes the code.
        Select Case d.ReturnValue
            Case 1
            Case -1
                appendError("This Title could not be deleted.  There are Users associated to it", "delete", CStr(key))
                Return False
            Case -2
                appendError("This Title could not be deleted.  There are Estimates associated to it", "delete", CStr(key))
                Return False
            Case -3
                appendError("This Title could not be deleted.  There are Time entries associated to it", "delete", CStr(key))
                Return False
            Case Else
                appendError("This Title could not be deleted, an error " & CStr(d.ReturnValue) & " occurred during the delete.", "delete", CStr(key))
                Return False
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Unlike the other grids here, this one also passes the id and the company, so a title can be
    ''' looked up by TitleID.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As System.Data.DataTable
        d.RemoveParameters()

        d.AddParameter("@TitleKey", key)
        d.AddParameter("@TitleID", id)
        d.AddParameter("@CompanyKey", companyKey)
        Return d.ExecuteDataTable("sptTitleGet")
    End Function

    ''' <summary>
    ''' sptTitleGetAllDetails returns one dataset for the whole company, whatever key is passed.
    ''' tables is filled with the names "titles" and "services" in that order, one for each result
    ''' table. If the call throws, the error is recorded and ds stays Nothing.
    ''' </summary>
    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet
        Dim ds As DataSet
        Dim tableList As New ArrayList

        Try
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)

            ds = d.ExecuteDataset("sptTitleGetAllDetails")

            tableList.Add("titles")
            tableList.Add("services")

            tables = tableList.ToArray

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Saves the grid through updateAll and stops if that produced errors. It then applies service
    ''' link changes from the "data2" object in two passes. Deleted items are handled first: every
    ''' affected title's links are cleared, with an empty service list. Inserted items come second.
    ''' Each affected title has its links deleted and re-added from the inserted rows that carry its
    ''' TitleKey.
    ''' </summary>
    Public Function updateAllServices(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        Dim objects As System.Collections.ArrayList = Nothing
        Dim key As String = "data2"

        Dim retVal As Fluorine.ASObject = updateAll(request)

        If errorsExist Then Return retVal

        Dim updateObject As Fluorine.ASObject = parms(key)
        If updateObject IsNot Nothing Then
            ' buildServiceParm adds "services" again, so the old entry is removed before each
            ' call.
            parms.Remove("services")
            Dim items As Array = updateObject("deletedItems")
            objects = buildServiceParm(items, True)

            ' Remove Services from Designations
            Dim x As Integer
            ' The same key is passed as original and new. For a key above 0, updateServices
            ' deletes that title's links and then inserts nothing, because the list was cleared.
            For x = 0 To objects.Count - 1
                updateServices(CLng(objects(x)), CLng(objects(x)))
            Next

            parms.Remove("services")
            items = updateObject("insertedItems")
            objects.Clear()

            objects = buildServiceParm(items)

            ' Add Services to Designations
            For x = 0 To objects.Count - 1
                ' Example: inserted rows {5,10}, {5,11} and {7,10} give objects [5,7]. For title
                ' 5, all links are deleted and services 10 and 11 are inserted. Title 7 then gets
                ' service 10.
                updateServices(CLng(objects(x)), CLng(objects(x)))
            Next

        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds TitleKey/ServiceKey pairs for parms("services") and returns the distinct TitleKeys in
    ''' first-seen order. When sDel is True, the pairs are dropped and an empty array is stored, but
    ''' the keys are still returned.
    ''' </summary>
    Public Function buildServiceParm(ByVal items As Array, Optional ByVal sDel As Boolean = False) As System.Collections.ArrayList
        Dim ht As Fluorine.ASObject = Nothing
        Dim objects As ArrayList = Nothing
        Dim updates As ArrayList = Nothing

        objects = New ArrayList
        updates = New ArrayList

        For i = 0 To items.Length - 1
            ht = New Fluorine.ASObject
            ht.Add("TitleKey", items(i)("TitleKey"))
            ht.Add("ServiceKey", items(i)("ServiceKey"))
            updates.Add(ht)
            If Not objects.Contains(items(i)("TitleKey")) Then objects.Add(items(i)("TitleKey"))
        Next

        If sDel = True Then
            updates.Clear()
        End If

        parms.Add("services", updates.ToArray)

        Return objects
    End Function

    ''' <summary>
    ''' Saves one imported title. parms("TitleName") holds the row, and its "services" array must be
    ''' placed in parms before updateData, because updateServices reads it from there.
    ''' </summary>
    Public Function importAll(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim id As Long = 0
        Dim dataItem As Fluorine.ASObject = parms("TitleName")
        parms.Add("services", dataItem("services"))

        id = updateData(dataItem)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the saved key, or a negative code, and then rebuilds the title's service links from
    ''' parms("services").
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As Fluorine.ASObject) As Long
        Try
            d.RemoveParameters()
            d.AddParameter("@TitleKey", u.OverrideBlank(dataItem.Item("TitleKey"), 0L))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@TitleID", u.DBValue(dataItem.Item("TitleID")))
            d.AddParameter("@TitleName", u.DBValue(dataItem.Item("TitleName")))
            d.AddParameter("@HourlyRate", u.OverrideBlank(dataItem.Item("HourlyRate"), 0.0R, "", 2))
            d.AddParameter("@HourlyCost", u.OverrideBlank(dataItem.Item("HourlyCost"), 0.0R, "", 2))
            d.AddParameter("@Active", u.OverrideBlank(dataItem.Item("Active"), 0L))
            d.AddParameter("@DepartmentKey", u.OverrideBlank(dataItem.Item("DepartmentKey"), 0L))
            d.AddParameter("@WorkTypeKey", u.OverrideBlank(dataItem.Item("WorkTypeKey"), 0L))
            d.AddParameter("@GLAccountKey", u.OverrideBlank(dataItem.Item("GLAccountKey"), 0L))
            d.AddParameter("@Taxable", u.OverrideBlank(dataItem.Item("Taxable"), 0L))
            d.AddParameter("@Taxable2", u.OverrideBlank(dataItem.Item("Taxable2"), 0L))

            d.ExecNonQuery("sptTitleUpdate")

            Dim retVal As Long
            retVal = d.ReturnValue

            ' Only -1 returns early. Any other negative code still goes on to updateServices and
            ' is stored as the key.
            If retVal < 0 Then
                Select Case retVal
                    Case -1
                        appendError("A duplicate Title ID is preventing this record from being saved.", "row")
                        Return retVal
                End Select
            End If

            ' The incoming TitleKey acts as the original key and retVal as the saved one. A new
            ' title (0) skips the delete, and its service rows with TitleKey 0 are inserted under
            ' the new key.
            updateServices(u.OverrideBlank(dataItem.Item("TitleKey"), 0L), retVal)

            data(primaryKeyField) = retVal

            Return retVal

        Catch ex As Exception
            appendError(ex.Message, "row")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Deletes all existing links for key when origKey is above 0. It then inserts each pair whose
    ''' TitleKey equals origKey, which is why import rows use TitleKey 0 for new titles. A failed
    ''' delete or insert adds a row error and the loop continues.
    ''' </summary>
    Private Sub updateServices(ByVal origKey As Long, ByVal key As Long)
        Dim items As Array = parms("services")
        Dim sql As String
        If origKey > 0 Then
            sql = "Delete tTitleService Where TitleKey = " & CStr(key)
            Try
                d.ExecNonQuery(CommandType.Text, sql, True)
            Catch ex As Exception
                appendError("There was an error adding Title Services", "row")
            End Try
        End If

        For ix As Long = 0 To items.Length - 1
            If items(ix)("TitleKey") = origKey Then
                d.RemoveParameters()
                d.AddParameter("@TitleKey", key)
                d.AddParameter("@ServiceKey", items(ix)("ServiceKey"))

                d.ExecNonQuery("sptTitleServiceInsert")

                If d.ReturnValue < 0 Then
                    appendError("There was an error adding the Service to Title", "row")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks field lengths and numbers, and resolves department and work type names to keys.
    ''' ServiceKey is split on ";". For example, "A;B" yields two pairs with TitleKey 0, each
    ''' holding the value from o.validService.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim o As New Functions
        With validation
            'Existing Data validation
            .validLength("TitleID", 50)
            .validLength("TitleName", 500)

            'Field Validation
            .validNumber("HourlyRate")
            .validNumber("HourlyCost")

            If .columnExists("DepartmentKey") Then
                .setEntityKey("DepartmentKey", o.ValidDepartment(.s.CompanyKey, .getFieldValue("DepartmentKey")))
            End If

            'WorkType Key is the Billing Key for estimate services
            If .columnExists("WorkTypeKey") Then
                .setEntityKey("WorkTypeKey", o.ValidBillingItem(.getFieldValue("WorkTypeKey"), .s.CompanyKey))
            End If

            .validBoolean("Active", 1)
            .validBoolean("Taxable")
            .validBoolean("Taxable2")

            ' Verify the Services Exist in the sytem
            Dim services As New ArrayList
            If .columnExists("ServiceKey") Then
                Dim ht As Fluorine.ASObject
                For Each s As String In .getFieldValue("ServiceKey").Split(";")
                    ht = New Fluorine.ASObject
                    ht.Add("TitleKey", 0)
                    ht.Add("ServiceKey", o.validService(.companyKey, s))
                    services.Add(ht)
                Next
            End If

            ' This is set even when there is no ServiceKey column, as an empty array, so a
            ' "services" field always exists after this step.
            .setFieldValue("services", services.ToArray)

        End With

        Return Not validation.rowErrorsExist
    End Function

    ''' <summary>
    ''' TitleID and TitleName are always required. DepartmentKey is required only when the session
    ''' setting RequireDepartments is on.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            'Existing Data validation
            .required("TitleID")
            .required("TitleName")

            If .s.RequireDepartments Then
                'Make sure Department is entered
                .required("DepartmentKey")
            End If
        End With

        Return Not validation.rowErrorsExist
    End Function

#End Region

End Class
End Namespace
