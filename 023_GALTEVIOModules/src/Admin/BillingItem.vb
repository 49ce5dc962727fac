' Billing items are stored as work-type records: the constructor names the table and fields for
' GridEntryBase, and the overrides delete, fetch and save through the sptWorkType stored
' procedures. Each of these clears earlier parameters before adding its own and then reads the
' return value. For imports, prepImport checks lengths and numbers and resolves GL account, class
' and department keys, and validateData checks the two required fields; each reports success only
' when no row errors are recorded.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient

Namespace Admin
    Public Class BillingItem
        Inherits GridEntryBase
        Implements IValidation

        ''' <summary>
        ''' The key field set here is the one updateData writes the saved key back into, and the ID
        ''' field is the same WorkTypeID that validateData makes required.
        ''' </summary>
        Public Sub New()
            tableName = "tWorkType"
            primaryKeyField = "WorkTypeKey"
            idField = "WorkTypeID"
            dataItemParm = "WorkTypeName"
        End Sub

        ''' <summary>
        ''' Any negative return value counts as failure and records a delete error tagged with the
        ''' key; zero or positive counts as success.
        ''' </summary>
        Public Overrides Function deleteData(ByVal key As Long) As Boolean
            d.RemoveParameters(False)
            d.AddParameter("@WorkTypeKey", key, 0, 0)
            d.ExecNonQuery("sptWorkTypeDelete")
            If d.ReturnValue < 0 Then
                appendError("This Billing Item could not be deleted.", "delete", key, "")
                deleteData = False
            Else
                deleteData = True
            End If
        End Function

        ''' <summary>
        ''' All three filters are always sent, even at their defaults of 0 and an empty string,
        ''' together with this instance's company key.
        ''' </summary>
        Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
            d.RemoveParameters(False)
            d.AddParameter("@WorkTypeKey", key, 0, 0)
            d.AddParameter("@WorkTypeID", id, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            getDataTable = d.ExecuteDataTable("sptWorkTypeGet")
        End Function

        Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As Array) As DataSet
        End Function

        Public Overrides Function updateData(ByVal dataItem As Com.TheSilentGroup.Fluorine.ASObject) As Long
            Try
                d.RemoveParameters(False)

                ' Key and numeric fields go through OverrideBlank with 0 as the fallback, while
                ' text fields go through DBValue; StandardPrice and the two tax flags pass 0.0 and
                ' an extra argument of 2.
                d.AddParameter("@WorkTypeKey", u.OverrideBlank(dataItem.Item("WorkTypeKey"), 0, ""), 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@WorkTypeID", u.DBValue(dataItem.Item("WorkTypeID")), 0, 0)
                d.AddParameter("@WorkTypeName", u.DBValue(dataItem.Item("WorkTypeName")), 0, 0)
                d.AddParameter("@Description", u.DBValue(dataItem.Item("Description")), 0, 0)
                d.AddParameter("@StandardPrice", u.OverrideBlank(dataItem.Item("StandardPrice"), 0.0, "", 2), 0, 0)
                d.AddParameter("@GLAccountKey", u.OverrideBlank(dataItem.Item("GLAccountKey"), 0, ""), 0, 0)
                d.AddParameter("@ClassKey", u.OverrideBlank(dataItem.Item("ClassKey"), 0, ""), 0, 0)
                d.AddParameter("@Active", u.OverrideBlank(dataItem.Item("Active"), 0, ""), 0, 0)
                d.AddParameter("@Taxable", u.OverrideBlank(dataItem.Item("Taxable"), 0.0, "", 2), 0, 0)
                d.AddParameter("@Taxable2", u.OverrideBlank(dataItem.Item("Taxable2"), 0.0, "", 2), 0, 0)
                d.AddParameter("@DepartmentKey", u.OverrideBlank(dataItem.Item("DepartmentKey"), 0, ""), 0, 0)
                d.AddParameter("@DisplayOrder", u.OverrideBlank(dataItem.Item("DisplayOrder"), 0, ""), 0, 0)

                d.ExecNonQuery("sptWorkTypeUpdate")

                Dim key As Long
                key = d.ReturnValue

                ' Only -1 gets a message, naming a duplicate ID; other negative values get none,
                ' and an exception below also returns -1, so the caller sees the same number for
                ' both. Whatever came back, negative or not, is still stored under WorkTypeKey.
                If key < 0 Then
                    If key = -1 Then
                        appendError("A duplicate Billing Item ID is preventing this record from being saved.", "row", "", "")
                    End If
                End If

                data(primaryKeyField) = key

                updateData = key
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
                updateData = -1
            End Try
        End Function

        Public Function prepImport(ByRef validation As Framework.Validation) As Boolean Implements Framework.IValidation.prepImport
            Dim f As New Framework.Functions
            Dim v As Framework.Validation = validation

            ' Every check runs even after an earlier one fails, so one pass collects all row
            ' errors; the GL account, class and department lookups are each scoped to the
            ' validation's company key.
            v.validLength("WorkTypeID", 100)
            v.validLength("WorkTypeName", 200)
            v.validNumber("StandardPrice", 0.0, False)
            v.setEntityKey("GLAccountKey", f.ValidGLAccount(v.s.CompanyKey, v.getFieldValue("GLAccountKey"), Framework.GLAccountType.None, False, -1, 0, 0), False, "")
            v.setEntityKey("ClassKey", f.ValidClassID(v.s.CompanyKey, v.getFieldValue("ClassKey"), -1), False, "")
            v.setEntityKey("DepartmentKey", f.ValidDepartment(v.s.CompanyKey, v.getFieldValue("DepartmentKey"), -1), False, "")
            v.validNumber("DisplayOrder", 0.0, False)
            v.validBoolean("Taxable", 0)
            v.validBoolean("Taxable2", 0)
            v.validBoolean("Active", 1)

            Return Not v.rowErrorsExist
        End Function

        Public Function validateData(ByRef validation As Framework.Validation) As Boolean Implements Framework.IValidation.validateData
            Dim v As Framework.Validation = validation

            v.required("WorkTypeID")
            v.required("WorkTypeName")

            Return Not v.rowErrorsExist
        End Function
    End Class
End Namespace
