' Defines two grid-entry handlers, one for company types and one for GL classes. Each constructor
' sets the table, key field, id field and request parameter names, and each class overrides the
' base's read, update and delete hooks with stored procedure calls. updateData takes the
' procedure's return value as the row key, records it in data under primaryKeyField, and returns
' -1 with an appended row error when an exception is thrown. deleteData reports failure whenever
' the procedure returns a negative value. Through IValidation, prepImport checks field lengths
' (and, for classes, department, office and the Active flag) on imported rows, while validateData
' enforces the required fields.
#Region " Imports "

Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

#End Region


Namespace Admin
Public Class CompanyType
    Inherits GridEntryBase
    Implements IValidation

#Region " Constructor "

    Sub New()

        ' These settings must be in place before any override runs, since updateData writes its
        ' result under primaryKeyField.
        tableName = "tCompanyType"
        primaryKeyField = "CompanyTypeKey"
        idField = "CompanyTypeName"
        dataItemParm = "CompanyType"

    End Sub

#End Region

#Region " Base Override Methods "

    Public Overrides Function deleteData(key As Long) As Boolean


        d.RemoveParameters(False)
        d.AddParameter("@CompanyTypeKey", key, 0, 0)
        d.ExecNonQuery("sptCompanyTypeDelete")

        ' A negative return value means the procedure refused the delete. The error is tagged
        ' "delete" with the key so it can be matched to the row.
        If d.ReturnValue < 0 Then
            appendError("This Company Type could not be deleted.", "delete", CStr(key), "")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Only the key filters this read; the id argument is not used, and the default key of 0 is
    ''' passed through as is.
    ''' </summary>
    Public Overrides Function getDataTable(Optional key As Long = 0, Optional id As String = "") As DataTable

        d.RemoveParameters(False)
        d.AddParameter("@CompanyTypeKey", key, 0, 0)
        Return d.ExecuteDataTable("sptCompanyTypeGet")

    End Function

    ''' <summary>
    ''' The body is empty, so the function returns Nothing.
    ''' </summary>
    Public Overrides Function getDataSet(key As Long, ByRef tables As Array) As DataSet

    End Function

    Public Overrides Function updateData(dataItem As ASObject) As Long

        Try

            d.RemoveParameters(False)
            ' A blank key is sent as 0.
            d.AddParameter("@CompanyTypeKey", u.OverrideBlank(dataItem("CompanyTypeKey"), 0, ""), 0, 0)
            ' The company key comes from the handler, not from the data item.
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@CompanyTypeName", u.DBValue(dataItem("CompanyTypeName")), 0, 0)

            d.ExecNonQuery("sptCompanyTypeUpdate")

            ' The procedure's return value is taken as the saved row's key.
            Dim lKey As Long = d.ReturnValue
            data(primaryKeyField) = lKey

            Return lKey

        Catch ex As Exception

            ' Any exception becomes a row error, and -1 is returned as the failure key.
            appendError(ex.Message, "row", "", "")
            Return -1

        End Try

    End Function

#End Region

#Region " IValidation Members "

    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

        With validation

            ' Imported names longer than 50 characters are flagged as row errors.
            .validLength("CompanyTypeName", 50)

        End With

        Return Not validation.rowErrorsExist

    End Function

    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

        With validation
            ' The result depends only on whether any row errors exist after this check.
            .required("CompanyTypeName")
        End With

        Return Not validation.rowErrorsExist

    End Function

#End Region

End Class

Public Class GLClass
    Inherits GridEntryBase
    Implements IValidation

#Region " Constructor "

    Sub New()

        tableName = "tClass"
        primaryKeyField = "ClassKey"
        idField = "ClassID"
        dataItemParm = "GLClass"

    End Sub

#End Region

#Region " Base methods "

    Public Overrides Function getDataTable(Optional key As Long = 0, Optional id As String = "") As DataTable

        d.RemoveParameters(False)
        d.AddParameter("@ClassKey", key, 0, 0)
        ' Besides the key, this read also filters by the id argument and the handler's company.
        d.AddParameter("@ClassID", id, 0, 0)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        Return d.ExecuteDataTable("sptClassGet")

    End Function

    Public Overrides Function getDataSet(key As Long, ByRef tables As Array) As DataSet
    End Function

    Public Overrides Function updateData(dataItem As ASObject) As Long

        Try

            d.RemoveParameters(False)
            d.AddParameter("@ClassKey", u.OverrideBlank(dataItem("ClassKey"), 0, ""), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ClassID", u.DBValue(dataItem("ClassID")), 0, 0)
            d.AddParameter("@ClassName", u.DBValue(dataItem("ClassName")), 0, 0)
            d.AddParameter("@Description", u.DBValue(dataItem("Description")), 0, 0)
            ' Blank Active, OfficeKey and DepartmentKey values are each sent as 0.
            d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0, ""), 0, 0)
            d.AddParameter("@OfficeKey", u.OverrideBlank(dataItem("OfficeKey"), 0, ""), 0, 0)
            d.AddParameter("@DepartmentKey", u.OverrideBlank(dataItem("DepartmentKey"), 0, ""), 0, 0)

            d.ExecNonQuery("sptClassUpdate")

            Dim lKey As Long = d.ReturnValue

            ' Only -1 gets the duplicate-ID message. Any other negative value, such as -2, falls
            ' through and is stored in data and returned with no error appended.
            If lKey < 0 Then
                If lKey = -1 Then
                    appendError("A duplicate Class ID is preventing this record from being saved.", "row", "", "")
                    Return lKey
                End If
            End If

            data(primaryKeyField) = lKey
            Return lKey


        Catch ex As Exception

            appendError(ex.Message, "row", "", "")
            Return -1

        End Try

    End Function

    Public Overrides Function deleteData(key As Long) As Boolean

        d.RemoveParameters(False)
        d.AddParameter("@ClassKey", key, 0, 0)
        d.ExecNonQuery("sptClassDelete")

        ' Any negative return value fails the delete, and the key is attached to the error.
        If d.ReturnValue < 0 Then
            appendError("This Class ID could not be deleted.", "delete", CStr(key), "")
            Return False
        End If

        Return True

    End Function

#End Region

#Region " IValidation Members "

    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

        Dim fn As New Functions

        With validation

            .validLength("ClassID", 50)
            .validLength("CLassName", 200)
            .validLength("Description", 1000)

            ' Department and office values from the import row are checked through Functions
            ' against the validation's company before their keys are set on the row.
            .setEntityKey("DepartmentKey", fn.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey"), -1), False, "")
            .setEntityKey("OfficeKey", fn.ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1), False, "")
            ' Active must pass the boolean check, which is called with True as its second
            ' argument.
            .validBoolean("Active", True)

        End With


        Return Not validation.rowErrorsExist

    End Function

    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

        With validation
            ' Both ClassID and ClassName are required, while CompanyType requires only its name.
            .required("ClassID")
            .required("ClassName")
        End With

        Return Not validation.rowErrorsExist

    End Function

#End Region


End Class
End Namespace
