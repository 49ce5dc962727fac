' Reads, saves and deletes department records through stored procedures, scoped by the inherited
' companyKey for reads and saves. A negative procedure return value is reported through
' appendError. The two validation methods check rows before import or save.
Imports GALTEVIO
Imports GALTEVIO.Controls
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.DB
Imports GALTEVIO.User
Imports System.Web
Imports GALTEVIO.Utils
Imports System.Xml.Schema
Imports System.Data.SqlClient
Imports System.Data
Namespace Admin
Public Class Department : Inherits GridEntryBase
    Implements IValidation

    ''' <summary>
    ''' Sets the inherited fields that name the table, the key column and the name column.
    ''' </summary>
    Sub New()
        tableName = "tDepartment"
        primaryKeyField = "DepartmentKey"
        idField = "DepartmentName"
        dataItemParm = "Department"
    End Sub

    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        ' Clears any parameters left on the shared d by an earlier call before adding new ones.
        d.RemoveParameters(False)
        d.AddParameter("@DepartmentKey", key, 0, 0)
        d.ExecNonQuery("sptDepartmentDelete")

        ' A negative return value means the procedure refused the delete, so an error is recorded
        ' and False is returned.
        If d.ReturnValue < 0 Then
            MyBase.appendError("This Department could not be deleted.", "delete", CStr(key), "")
            Return False
        End If

        Return True
    End Function

    Public Overloads Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
        d.RemoveParameters(False)
        d.AddParameter("@DepartmentKey", key, 0, 0)
        d.AddParameter("@DepartmentName", id, 0, 0)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        Return d.ExecuteDataTable("sptDepartmentGet")
    End Function
    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As Array) As DataSet

    End Function


    ''' <summary>
    ''' Catches any exception, records its message as a row error and returns -1.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Try

            d.RemoveParameters(False)
            d.AddParameter("@DepartmentKey", u.OverrideBlank(dataItem("DepartmentKey"), 0L, ""), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@DepartmentName", u.DBValue(dataItem("DepartmentName")), 0, 0)
            d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0L, ""), 0, 0)

            d.ExecNonQuery("sptDepartmentUpdate")

            ' The return value is used as the record's primary key, so the procedure's result is
            ' the saved key.
            Dim rv As Long = d.ReturnValue

            If rv < 0 Then
                ' Only -1 gets a message (a duplicate name). Other negative values record no
                ' error.
                Select Case rv
                    Case -1
                        MyBase.appendError("A duplicate Department Name is preventing this record from being saved.", "row", "", "")
                End Select
            End If

            ' This runs even when rv is negative, so a failed save stores and returns -1.
            data(primaryKeyField) = rv
            Return rv
        Catch ex As Exception
            MyBase.appendError(ex.Message, "row", "", "")
            Return -1
        End Try
    End Function

    Function prepImport(ByRef validation As Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim v = validation
        v.validLength("DepartmentName", 200L)
        v.validBoolean("Active", True)

        ' Returns False if the validation holds any row error, including errors from earlier
        ' checks.
        Return Not v.rowErrorsExist
    End Function

    Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        Dim v = validation
        v.required("DepartmentName")

        ' DepartmentName is the only required field.
        validateData = Not v.rowErrorsExist
    End Function

End Class
End Namespace
