' Saves, deletes and checks imported billing group records for the current company. The
' constructor gives the inherited grid-entry base the table, key field, code field and item
' parameter names it works with. updateData and deleteData each send one record to a stored
' procedure and turn negative return codes into user messages through appendError. prepImport and
' validateData implement IValidation: prepImport checks lengths and the Active flag and resolves
' the GL company to a key, then validateData enforces required fields. Both return False once the
' row has errors.
Imports System.Data
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Modules.Admin

Namespace Admin
Public Class BillingGroup
    Inherits GridEntryBase
    Implements IValidation

    ''' <summary>
    ''' These names are set here because this class has no other configuration.
    ''' </summary>
    Sub New()
        tableName = "tBillingGroup"
        primaryKeyField = "BillingGroupKey"
        idField = "BillingGroupCode"
        dataItemParm = "billingGroup"
    End Sub
    ''' <summary>
    ''' Returns the saved record's key, or a negative code. For example, a return of -2 from
    ''' sptBillingGroupUpdate adds the different-GL-company project message, and -2 is returned and
    ''' stored.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As com.TheSilentGroup.Fluorine.ASObject) As Long
        Dim key As Long
        Try
            ' Parameters are reset before each procedure call so values from an earlier call do
            ' not carry over.
            d.RemoveParameters(False)
            ' A blank key is replaced with 0.
            d.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem("BillingGroupKey"), 0, ""))
            ' CompanyKey comes from the request context, not from the data item.
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(dataItem("GLCompanyKey")))
            d.AddParameter("@BillingGroupCode", SqlDbType.VarChar, 200, dataItem("BillingGroupCode"))
            d.AddParameter("@Description", SqlDbType.VarChar, 200, u.DBValue(dataItem("Description")))
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem("Active")))
            d.AddParameter("@Comments", u.DBValue(dataItem("Comments")))
            d.ExecNonQuery("sptBillingGroupUpdate")
            key = d.ReturnValue
            ' Only negative codes are errors; any positive value is taken as the record key.
            If key < 0 Then
                Select Case key
                    Case -1
                        appendError("A duplicate Billing Group Code is preventing this record from being saved.")
                    Case -2
                        appendError("This Billing Group is assigned to a project with different GL company.")
                    Case -3
                        appendError("This Billing Group is assigned to a billing worksheet with different GL company.")
                    Case -4
                        appendError("This Billing Group is assigned to an invoice with different GL company.")
                    Case Else
                        appendError("Error saving this record.")
                End Select
            End If
            ' The key is written back even when it is a negative error code.
            data(primaryKeyField) = key
        Catch ex As Exception
            appendError(ex.Message)
            ' An exception returns -1, the same value the procedure uses for a duplicate code, so
            ' the appended message is what tells them apart.
            key = -1
        End Try


        Return key
    End Function


    ''' <summary>
    ''' There is no Try here, so an exception from the procedure call reaches the caller. Delete
    ''' codes differ from update codes: here -1 means a project, not a duplicate.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters(False)
        d.AddParameter("@BillingGroupKey", key)
        d.ExecNonQuery("sptBillingGroupDelete")
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    Me.appendError("This Billing Group is assigned to a project.")
                Case -2
                    Me.appendError("This Billing Group is assigned to a billing worksheet.")
                Case -3
                    Me.appendError("This Billing Group is assigned to an invoice.")
                Case Else
                    Me.appendError("Error deleting this record.")
            End Select
            Return False
        End If
        Return True
    End Function

    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport
        Dim f As New Functions
        Dim glKey As Long
        Dim v As Validation = validation
        v.validLength("BillingGroupCode", 200)
        v.validLength("Description", 200)
        v.validBoolean("Active", True)

        ' When RestrictToGLCompany is set, the restricted lookup also takes the user key.
        If v.s.RestrictToGLCompany = True Then
            glKey = f.ValidGLCompanyRestrict(v.companyKey, v.getFieldValue("GLCompanyKey"), v.userKey)
        Else
            glKey = f.ValidGLCompany(v.companyKey, v.getFieldValue("GLCompanyKey"))
        End If

        ' The resolved GL company key replaces the imported value for this row.
        v.setEntityKey("GLCompanyKey", glKey)
        Return Not v.rowErrorsExist
    End Function

    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData
        Dim v As Validation = validation
        v.required("BillingGroupCode")
        ' GLCompanyKey is required only when the RequireGLCompanies setting is on.
        If v.s.RequireGLCompanies = True Then
            v.required("GLCompanyKey")
        End If
        Return Not v.rowErrorsExist
    End Function

End Class



End Namespace
