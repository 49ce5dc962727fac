' Serves sales tax rate records to a remote client. Three loaders fill a "list" table from stored
' procedures. updateData sends a batch of lines through updateDM, using updateSalesTaxRate for
' both insert and update and deleteSalesTaxRate for removal, while updateEDI saves a single record
' through the same routine. The public request methods start with initRequest and return early on
' failure, and the private helpers share the d parameter object, companyKey and parms with them.
' prepImport and validateData supply the IValidation checks for import and edit.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Admin
Public Class SalesTaxRatesX
    Inherits RemoteObjectHandler
    Implements IValidation

    '**************************************************************************
    'This class manages the Sales Tax records. Even though client may view
    'these records using the standard query detail interface, it will use this
    'class to save the data to produce the client bindable structures 
    'consistently.
    '--------------------------------------------------------------------------

    Public Function loadSalesTaxRates(ByVal request As ASObject) As ASObject
        ' A failed initRequest returns the response unchanged, and checkAccess then refuses users
        ' without the adminsetup_billing right.
        If Not initRequest(request, True) Then Return response
        If Not checkAccess("", 0, "adminsetup_billing", True) Then Return setResponseAccessDenied()

        Dim key As String = "salesTaxRateSetup"
        Dim sqlCID As String = ""
        ' Package setup runs only while loaded("loaded") is false; key names the setup package and
        ' sqlCID is passed empty.
        If Not loaded("loaded") Then
            'The request is initializing and will need package information common
            'to this app type (i.e. security list, constants, etc...)
            ' General Packages just need to know what tables they belong to.
            packageSetup(data, "", sqlCID, "", key, "")
        End If
        With d

            ' Every command here reuses d, so parameters left by an earlier call must be cleared
            ' first.
            .RemoveParameters()
            .AddParameter("@List", "tSalesTax")
            .AddParameter("@CheckTime", System.DBNull.Value)
            .AddParameter("@CompanyKey", companyKey)
            .AddParameter("@UserKey", userKey)
            addTable(.ExecuteDataTable("spInitLoad"), "list")

        End With

        Return setResponse()

    End Function


    ''' <summary>
    ''' Fetches through sptSalesTaxGet by SalesTaxKey; getSalesTaxRatesByID calls the same procedure
    ''' but sends SalesTaxID instead.
    ''' </summary>
    Public Function getSalesTaxRatesbyKey(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess("", 0, "adminsetup_billing", True) Then Return setResponseAccessDenied()

        Dim key As String = "salesTaxRateSetup"
        Dim sqlCID As String = ""
        If Not loaded("loaded") Then
            'The request is initializing and will need package information common
            'to this app type (i.e. security list, constants, etc...)
            ' General Packages just need to know what tables they belong to.
            packageSetup(data, "", sqlCID, "", key, "")
        End If
        With d

            .RemoveParameters()
            .AddParameter("@SalesTaxKey", parms("SalesTaxKey"))
            .AddParameter("@CompanyKey", companyKey)
            addTable(.ExecuteDataTable("sptSalesTaxGet"), "list")

        End With

        Return setResponse()

    End Function

    Public Function getSalesTaxRatesByID(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess("", 0, "adminsetup_billing", True) Then Return setResponseAccessDenied()

        Dim key As String = "salesTaxRateSetup"
        Dim sqlCID As String = ""
        If Not loaded("loaded") Then
            'The request is initializing and will need package information common
            'to this app type (i.e. security list, constants, etc...)
            ' General Packages just need to know what tables they belong to.
            packageSetup(data, "", sqlCID, "", key, "")
        End If
        With d

            .RemoveParameters()
            .AddParameter("@SalesTaxID", parms("salesTaxID"))
            .AddParameter("@CompanyKey", companyKey)
            addTable(.ExecuteDataTable("sptSalesTaxGet"), "list")

        End With

        Return setResponse()

    End Function


    Public Function updateData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        ' Uses hasRight directly instead of checkAccess, with the same adminsetup_billing right.
        If Not hasRight("adminsetup_billing", True) Then Return setResponseAccessDenied()

        ' The same updateSalesTaxRate routine serves both new and existing lines, because a blank
        ' key is sent to the procedure as 0. The key map returned by updateDM goes back to the
        ' client as keyMap.
        response("keyMap") = updateDM( _
              parms("lines") _
            , "lines" _
            , "SalesTaxKey" _
            , New UpdateMethodCall(AddressOf updateSalesTaxRate) _
            , New UpdateMethodCall(AddressOf updateSalesTaxRate) _
            , New DeleteMethodCall(AddressOf deleteSalesTaxRate))

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the procedure's return value as the record key; negative values mean the save
    ''' failed.
    ''' </summary>
    Private Function updateSalesTaxRate(ByVal dataItem As ASObject) As Long

        Dim salesTaxKey As Long

        Try
            With d
                .RemoveParameters()
                ' OverrideBlank turns a missing key into 0, so a new row with an empty SalesTaxKey
                ' reaches sptSalesTaxUpdate as 0.
                .AddParameter("@SalesTaxKey", System.Data.SqlDbType.Int, 16, u.OverrideBlank(dataItem("SalesTaxKey"), 0))
                .AddParameter("@CompanyKey", System.Data.SqlDbType.Int, 16, companyKey)
                .AddParameter("@SalesTaxID", System.Data.SqlDbType.VarChar, 100, dataItem("SalesTaxID"))
                .AddParameter("@SalesTaxName", System.Data.SqlDbType.VarChar, 100, dataItem("SalesTaxName"))
                ' Optional fields go through DBValue before binding, unlike the required ID and
                ' name.
                .AddParameter("@Description", System.Data.SqlDbType.VarChar, 300, u.DBValue(dataItem("Description")))
                .AddParameter("@PayTo", System.Data.SqlDbType.Int, 16, u.DBValue(dataItem("PayTo")))
                .AddParameter("@PayableGLAccountKey", System.Data.SqlDbType.Int, 16, u.DBValue(dataItem("PayableGLAccountKey")))
                .AddParameter("@APPayableGLAccountKey", System.Data.SqlDbType.Int, 16, u.DBValue(dataItem("APPayableGLAccountKey")))
                ' Precision 24 and scale 4 keep four decimal places, so a rate of 6.25 is sent as
                ' 6.2500.
                .AddParameter("@TaxRate", System.Data.SqlDbType.Decimal, 16, u.DBValue(dataItem("TaxRate")), 24, 4)
                .AddParameter("@Active", System.Data.SqlDbType.TinyInt, 16, u.DBValue(dataItem("Active")))
                .AddParameter("@PiggyBackTax", System.Data.SqlDbType.TinyInt, 16, u.DBValue(dataItem("PiggyBackTax")))
                .ExecNonQuery("sptSalesTaxUpdate")
                salesTaxKey = .ReturnValue
                ' A return of -1 reports code -1 and any other negative value reports a generic
                ' message, both tagged with the row's incoming key. The negative value is still
                ' stored and returned.
                If salesTaxKey < 0 Then
                    Select Case salesTaxKey
                        Case -1
                            appendError(-1, "row", u.OverrideBlank(dataItem("SalesTaxKey"), 0), "adminSalesTaxRates")
                        Case Else
                            appendError("Error saving this record.", "row", u.OverrideBlank(dataItem("SalesTaxKey"), 0), "adminSalesTaxRates")
                    End Select
                End If

                ' Holds only the most recently saved key, since every row in a batch overwrites
                ' it.
                data("SalesTaxKey") = salesTaxKey

            End With

            Return salesTaxKey

        Catch ex As Exception

            ' The exception path returns -1 with no row key, the same value the -1 procedure code
            ' yields.
            appendError(ex.Message, "row", "", "")
            Return -1

        End Try

    End Function


    Private Function deleteSalesTaxRate(ByVal dataItem As ASObject) As Boolean

        ' The key is read without a default, unlike in updateSalesTaxRate.
        Dim salesTaxKey As Long = u.OverrideBlank(dataItem("SalesTaxKey"))

        With d
            .RemoveParameters()
            .AddParameter("@SalesTaxKey", salesTaxKey)
            .ExecNonQuery("sptSalesTaxDelete")
            ' A negative return value counts as failure: the error is recorded against the key and
            ' False is returned.
            If .ReturnValue < 0 Then
                appendError("Error deleting this record.", "row", salesTaxKey, "adminSalesTaxRatesDelete")
                Return False
            End If
        End With

        Return True

    End Function


    Public Function updateEDI(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response
        Dim rr As New RemoteObjectRequest(companyKey, userKey)

        ' Saves the single record found under parms("SalesTax"). The result is the new or existing
        ' key, or a negative value on failure.
        Dim salesTaxKey As Long = updateSalesTaxRate(DirectCast(parms("SalesTax"), ASObject))

        ' The response is returned directly rather than through setResponse.
        response.Add("salesTaxKey", salesTaxKey)

        Return response

    End Function


    ''' <summary>
    ''' The length limits match the parameter sizes bound in updateSalesTaxRate: 100, 100 and 300.
    ''' The vendor and GL account fields are replaced by keys resolved for the validation's company.
    ''' The method returns True only when no row errors were recorded.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim pFuncs As New Functions
        With validation
            .validLength("SalesTaxID", 100)
            .validLength("SalesTaxName", 100)
            .validLength("Description", 300)

            .setEntityKey("PayTo", pFuncs.ValidVendor(.s.CompanyKey, .getFieldValue("PayTo")))
            .setEntityKey("PayableGLAccountKey", pFuncs.ValidGLAccount(.s.CompanyKey, .getFieldValue("PayableGLAccountKey")))
            .setEntityKey("APPayableGLAccountKey", pFuncs.ValidGLAccount(.s.CompanyKey, .getFieldValue("APPayableGLAccountKey")))

            .validNumber("TaxRate", 100)

            .validBoolean("PiggyBackTax", 0)
            .validBoolean("Active", 0)

            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' Edit mode checks only that the ID and the name are present.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        'used in edit mode not import.
        With validation
            .required("SalesTaxID")
            .required("SalesTaxName")
            Return Not .rowErrorsExist
        End With
    End Function

End Class
End Namespace
