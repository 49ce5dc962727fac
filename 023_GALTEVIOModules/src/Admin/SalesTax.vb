' Reads, saves and deletes sales tax rate records for the current company through stored
' procedures, and checks imported or entered rows before they are saved. The constructor sets the
' table, key, ID and data-item names that the inherited grid-entry code works from. Each data
' method clears the shared parameter list on d before adding its own, so one command object is
' reused call after call. Procedures report problems as negative return codes, which are turned
' into messages through appendError.
Imports GALTEVIO.Framework

Namespace Admin
    Public Class SalesTax
        Inherits GridEntryBase
        Implements IValidation

        Public Sub New()
            tableName = "tSalesTax"
            primaryKeyField = "SalesTaxKey"
            idField = "SalesTaxID"
            dataItemParm = "SalesTax"
        End Sub

        ''' <summary>
        ''' Both the key and the ID are sent, defaulting to 0 and an empty string, together with
        ''' companyKey.
        ''' </summary>
        Public Overrides Function getDataTable(Optional key As Long = 0, Optional id As String = "") As DataTable
            d.RemoveParameters()
            d.AddParameter("@SalesTaxKey", key)
            d.AddParameter("@SalesTaxID", id)
            d.AddParameter("@CompanyKey", companyKey)
            getDataTable = d.ExecuteDataTable("sptSalesTaxGet")
        End Function

        Public Overrides Function getDataSet(key As Long, ByRef tables As Array) As DataSet
        End Function

        Public Overrides Function updateData(dataItem As com.TheSilentGroup.Fluorine.ASObject) As Long
            Dim salesTaxKey As Long
            Try
                d.RemoveParameters()
                ' A blank SalesTaxKey is sent as 0.
                d.AddParameter("@SalesTaxKey", SqlDbType.Int, u.OverrideBlank(dataItem("SalesTaxKey"), 0))
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@SalesTaxID", u.DBValue(dataItem("SalesTaxID")))
                d.AddParameter("@SalesTaxName", u.DBValue(dataItem("SalesTaxName")))
                d.AddParameter("@Description", u.DBValue(dataItem("Description")))
                ' The vendor and the two GL account keys pass through OverrideBlank and then
                ' DBValue, each with a 0 fallback, before being sent as integers.
                d.AddParameter("@PayTo", SqlDbType.Int, u.DBValue(u.OverrideBlank(dataItem("PayTo"), 0, ""), 0))
                d.AddParameter("@PayableGLAccountKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(dataItem("PayableGLAccountKey"), 0, ""), 0))
                d.AddParameter("@APPayableGLAccountKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(dataItem("APPayableGLAccountKey"), 0, ""), 0))
                d.AddParameter("@TaxRate", SqlDbType.Decimal, 4, u.DBValue(dataItem("TaxRate")))
                d.AddParameter("@Active", SqlDbType.TinyInt, u.OverrideBlank(dataItem("Active"), 0))
                d.AddParameter("@PiggyBackTax", SqlDbType.TinyInt, u.OverrideBlank(dataItem("PiggyBackTax"), 0))
                d.ExecNonQuery("sptSalesTaxUpdate")
                ' The procedure's return value is taken as the saved key; -1 means the Sales Tax
                ' ID is already used, which records an error against the incoming key but does not
                ' stop the method.
                salesTaxKey = d.ReturnValue
                Select Case (salesTaxKey)
                    Case -1
                        appendError("Duplicate Sales Tax ID", "salesTaxID", u.OverrideBlank(dataItem("SalesTaxKey"), 0))
                    Case Else
                End Select
                ' The returned value, -1 included, is written into data under primaryKeyField and
                ' returned. Callers therefore get -1 for a duplicate ID as well as for an
                ' exception.
                data(primaryKeyField) = salesTaxKey
                Return salesTaxKey
            Catch ex As Exception
                ' Any exception's message is recorded and -1 returned, the same result a duplicate
                ' ID gives.
                appendError(ex.Message)
                Return -1
            End Try
        End Function

        Public Overrides Function deleteData(key As Long) As Boolean
            d.RemoveParameters()
            d.AddParameter("@SalesTaxKey", key)
            d.ExecNonQuery("sptSalesTaxDelete")
            ' Return codes -2 and -1 block deletion, for Estimate and Invoice references
            ' respectively; any other code counts as success.
            Select Case (d.ReturnValue)
                Case -2
                    appendError("This Sales Tax Rate could not be deleted because it is referenced on an Estimate.", "delete", key)
                    Return False
                Case -1
                    appendError("This Sales Tax Rate could not be deleted because it is referenced on an Invoice.", "delete", key)
                    Return False
                Case Else
            End Select
            Return True
        End Function
#Region "Import Processing"
        ''' <summary>
        ''' Runs length, lookup, number and boolean checks on one imported row. The vendor and GL
        ''' account values are resolved against the company held in validation.s. True is returned
        ''' only when the row collected no errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            Dim f As New Functions
            With validation
                .validLength("SalesTaxID", 100)
                .validLength("SalesTaxName", 100)
                .validLength("Description", 300)
                .setEntityKey("PayTo", f.ValidVendor(.s.CompanyKey, .getFieldValue("PayTo")))
                .setEntityKey("PayableGLAccountKey", f.ValidGLAccount(.s.CompanyKey, .getFieldValue("PayableGLAccountKey")))
                .setEntityKey("APPayableGLAccountKey", f.ValidGLAccount(.s.CompanyKey, .getFieldValue("APPayableGLAccountKey")))
                .validNumber("TaxRate", 100, False)
                .validBoolean("PiggyBackTax", 0)
                .validBoolean("Active", 0)
                Return Not .rowErrorsExist
            End With
        End Function
#End Region
#Region "Data Validation"
        ''' <summary>
        ''' Only SalesTaxID and SalesTaxName are required here; the other field checks happen in
        ''' prepImport.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                .required("SalesTaxID")
                .required("SalesTaxName")
                Return Not .rowErrorsExist
            End With
        End Function
#End Region

    End Class
End Namespace
