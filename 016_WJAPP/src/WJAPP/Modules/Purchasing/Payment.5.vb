' Saves payment lines and bank-account payment settings through the shared DAL object `ds`. The
' three private line methods clear `ds` parameters, bind values taken from an ASObject row, run a
' stored procedure and return its return value. Negative return codes are reported through
' appendError, tagged with a grid name. updatePAIN and updateACH are public request handlers: each
' calls initRequest first, reads its fields from parms, runs one command and returns setResponse.
' Every method here starts its binding with ds.RemoveParameters because all of them share one
' parameter collection.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.IO

Namespace WJAPP.Modules.Purchasing

    Partial Public Class Payment
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation
        Private ReadOnly Property ds As GALTEVIO.Framework.DAL
            Get
                Return d
            End Get
        End Property
        ''' <summary>
        ''' app and evt both return the same f object, so they are interchangeable names.
        ''' </summary>
        Private ReadOnly Property app As GALTEVIO.Framework.Functions
            Get
                Return f
            End Get
        End Property
        Private ReadOnly Property evt As GALTEVIO.Framework.Functions
            Get
                Return f
            End Get
        End Property

#Region "Methods"

#Region "PaymentLines"

        ''' <summary>
        ''' Updates an existing payment line that applies to a voucher. GL account, description and
        ''' department go as NULL, and quantity and unit amount as 0. Only the key, class, voucher,
        ''' office, discount, amount, 1099 exclusion, prepay and exchange rate come from the row.
        ''' </summary>
        Private Function updatePaymentDetail(ByVal val As ASObject) As Long

            ' -9999 stays the result when an exception is thrown before ReturnValue is read.
            Dim result As Long = -9999

            Try

                ' Clears parameters bound by an earlier call on the shared ds, so they are not
                ' sent along with this procedure's parameters.
                ds.RemoveParameters(False)

                ds.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, OverrideBlank(val("PaymentDetailKey"), 0, ""))
                ds.AddParameter("@PaymentKey", SqlDbType.Int, 16, OverrideBlank(val("PaymentKey"), 0, ""))
                ' Voucher-based lines send no GL account; the expense-line methods below send one
                ' instead and NULL the voucher.
                ds.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBNull.Value)
                ds.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(val("ClassKey"), 0))
                ds.AddParameter("@VoucherKey", SqlDbType.Int, 16, OverrideBlank(val("VoucherKey"), 0, ""))
                ds.AddParameter("@Description", DBNull.Value)
                ds.AddParameter("@Quantity", SqlDbType.Decimal, 16, 0)
                ds.AddParameter("@UnitAmount", SqlDbType.Money, 16, 0)
                ds.AddParameter("@DiscAmount", SqlDbType.Money, 16, OverrideBlank(val("DiscAmount"), 0.0, "", 2))
                ds.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(val("Amount"), 0.0, "", 2))
                ds.AddParameter("@OfficeKey", DBValue(val("OfficeKey"), 0))
                ds.AddParameter("@DepartmentKey", DBNull.Value)
                ds.AddParameter("@Exclude1099", SqlDbType.Money, 16, OverrideBlank(val("Exclude1099"), 0.0, "", 2))
                ' NoOverApplyCheck is hard-coded to 1 in all three line methods.
                ds.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 1)
                ' Only this method takes Prepay from the row; insertExpenseDetail always sends 0
                ' and updateExpenseDetail sends none.
                ds.AddParameter("@Prepay", SqlDbType.TinyInt, 16, OverrideBlank(val("Prepay"), 0, ""))
                ' The exchange rate falls back to 1.0 rather than 0, and it is the only parameter
                ' given the extra 24 and 7 arguments.
                ds.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(val("GLCExchangeRate"), 1.0, "", 6), 24, 7)
                ds.ExecNonQuery("sptPaymentDetailUpdate")
                result = ds.ReturnValue

                ' Only -1 and -2 are reported. For example, a return of -2 calls appendError("-2",
                ' "row", key, "paymentlines"), while -5 is returned to the caller without any
                ' error being recorded.
                If result < 0 Then
                    Select Case result
                        Case -1
                            'collision
                            appendError("-1", "row", OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentlines")
                        Case -2
                            'violation
                            appendError("-2", "row", OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentlines")
                        Case Else
                            'other unknows errors other than -100
                    End Select
                End If

            Catch ex As Exception
                ' The exception message is recorded with no row key or grid name, and the result
                ' is returned as it stands.
                appendError(ex.Message & " ", "row", "", "")
            Finally

            End Try

            Return result

        End Function

#End Region

#Region "ExpenseLines"

        ''' <summary>
        ''' Inserts a new expense line booked to a GL account, with VoucherKey sent as NULL and
        ''' Prepay as 0. Unlike the two update methods, it reports every negative return: -1 and -2
        ''' keep their codes, and any other negative value is reported as "-100" under
        ''' "paymentexpenselinesinsert".
        ''' </summary>
        Private Function insertExpenseDetail(ByVal val As ASObject) As Long

            Dim result As Long = -9999

            Try
                ds.RemoveParameters(False)

                ds.AddParameter("@PaymentKey", SqlDbType.Int, 16, OverrideBlank(val("PaymentKey"), 0, ""))
                ds.AddParameter("@GLAccountKey", SqlDbType.Int, 16, OverrideBlank(val("GLAccountKey"), 0, ""))
                ds.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(val("ClassKey"), 0))
                ds.AddParameter("@VoucherKey", SqlDbType.Int, 16, DBNull.Value)
                ds.AddParameter("@Description", OverrideBlank(val("Description"), ""))
                ds.AddParameter("@Quantity", SqlDbType.Decimal, 16, OverrideBlank(val("Quantity"), 0, ""))
                ds.AddParameter("@UnitAmount", SqlDbType.Money, 16, OverrideBlank(val("UnitAmount"), 0.0, "", 2))
                ds.AddParameter("@DiscAmount", SqlDbType.Money, 16, OverrideBlank(val("DiscAmount"), 0.0, "", 2))
                ds.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(val("Amount"), 0.0, "", 2))
                ds.AddParameter("@Exclude1099", SqlDbType.Money, 16, OverrideBlank(val("Exclude1099"), 0.0, "", 2))
                ds.AddParameter("@Prepay", SqlDbType.TinyInt, 16, 0)
                ds.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 1)
                ds.AddParameter("@OfficeKey", OverrideBlank(val("OfficeKey"), 0, ""))
                ds.AddParameter("@DepartmentKey", OverrideBlank(val("DepartmentKey"), 0, ""))
                ' SalesTaxKey and TargetGLCompanyKey pass through OverrideBlank and then DBValue,
                ' both with 0 as the fallback argument.
                ds.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("SalesTaxKey"), 0, ""), 0))
                ds.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("TargetGLCompanyKey"), 0, ""), 0))
                ds.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(val("GLCExchangeRate"), 1.0, "", 6), 24, 7)
                ' The identity output parameter must be added before ExecNonQuery so the procedure
                ' can fill it; this method itself returns only ReturnValue.
                ds.AddIdentity("@oIdentity")
                ds.ExecNonQuery("sptPaymentDetailInsert")

                result = ds.ReturnValue
                If result < 0 Then
                    ' This switches on ds.ReturnValue, the same value already copied into result.
                    Select Case ds.ReturnValue
                        Case -1
                            'collision
                            appendError("-1", "row", OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentexpenselinesinsert")
                        Case -2
                            'violation
                            appendError("-2", "row", OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentexpenselinesinsert")
                        Case Else
                            appendError("-100", "row", OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentexpenselinesinsert")
                    End Select
                End If


            Catch ex As Exception
                appendError(ex.Message & " ", "row", "", "")
            Finally

            End Try

            Return result

        End Function

        ''' <summary>
        ''' Uses the same parameters as insertExpenseDetail, plus PaymentDetailKey, but without
        ''' Prepay or the identity output. It calls sptPaymentDetailUpdate, the same procedure as
        ''' updatePaymentDetail, so payment and expense lines differ only in which fields are NULL
        ''' or 0.
        ''' </summary>
        Private Function updateExpenseDetail(ByVal val As ASObject) As Long

            Dim result As Long = -9999

            Try

                ds.RemoveParameters(False)

                ds.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, OverrideBlank(val("PaymentDetailKey"), 0, ""))
                ds.AddParameter("@PaymentKey", SqlDbType.Int, 16, OverrideBlank(val("PaymentKey"), 0, ""))
                ds.AddParameter("@GLAccountKey", SqlDbType.Int, 16, OverrideBlank(val("GLAccountKey"), 0, ""))
                ds.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(val("ClassKey"), 0))
                ds.AddParameter("@VoucherKey", SqlDbType.Int, 16, DBNull.Value)
                ds.AddParameter("@Description", OverrideBlank(val("Description"), ""))
                ds.AddParameter("@Quantity", SqlDbType.Decimal, 16, OverrideBlank(val("Quantity"), 0, ""))
                ds.AddParameter("@UnitAmount", SqlDbType.Money, 16, OverrideBlank(val("UnitAmount"), 0.0, "", 2))
                ds.AddParameter("@DiscAmount", SqlDbType.Money, 16, OverrideBlank(val("DiscAmount"), 0.0, "", 2))
                ds.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(val("Amount"), 0.0, "", 2))
                ds.AddParameter("@Exclude1099", SqlDbType.Money, 16, OverrideBlank(val("Exclude1099"), 0.0, "", 2))
                ds.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 1)
                ds.AddParameter("@OfficeKey", OverrideBlank(val("OfficeKey"), 0, ""))
                ds.AddParameter("@DepartmentKey", OverrideBlank(val("DepartmentKey"), 0, ""))
                ds.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("SalesTaxKey"), 0, ""), 0))
                ds.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("TargetGLCompanyKey"), 0, ""), 0))
                ds.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(val("GLCExchangeRate"), 1.0, "", 6), 24, 7)
                ds.ExecNonQuery("sptPaymentDetailUpdate")
                result = ds.ReturnValue

                If result < 0 Then
                    Select Case result
                        Case -1
                            'collision
                            appendError("-1", "row", OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentexpenselinesupdate")
                        Case -2
                            'violation
                            appendError("-2", "row", OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentexpenselinesupdate")
                        Case Else
                            'other unknows errors other than -100
                    End Select
                End If


            Catch ex As Exception
                appendError(ex.Message & " ", "row", "", "")
            Finally

            End Try

            Return result

        End Function

#End Region

#End Region

#Region "PAIN & ACH"

        'FUNCTION TO UPDATE THE PAIN INFORMATION
        Public Function updatePAIN(request As ASObject) As ASObject

            ' When initRequest fails, the response it prepared is returned and no SQL runs.
            If Not initRequest(request, True) Then Return response

            Dim glActKey As Int64 = OverrideBlank(parms("GLAccountKey"))
            ' PAINEnabled defaults to 1, and any nonzero value counts as enabled in the If below.
            ' A value of 0 picks the statement that clears BIC, IBAN and CountryCode.
            Dim isPAIN As Integer = OverrideBlank(parms("PAINEnabled"), 1)
            ' UpdateCompany defaults to False. When it is true, a second statement is appended to
            ' the same batch.
            Dim isCBIC As Boolean = OverrideBlank(parms("UpdateCompany"), False)
            Dim sSQLText As String = ""
            If isPAIN Then
                ' The CompanyKey condition limits the update to a GL account belonging to the
                ' current company.
                sSQLText = "UPDATE tGLAccount Set PAINEnabled = 1, BIC = @BIC, IBAN = @IBAN, CountryCode = @CountryCode WHERE GLAccountKey = @GLAccountKey AND CompanyKey = @CompanyKey"
            Else
                sSQLText = "UPDATE tGLAccount SET PAINEnabled = 0, BIC = NULL, IBAN = NULL, CountryCode = NULL WHERE GLAccountKey = @GLAccountKey AND CompanyKey = @CompanyKey"
            End If
            If isCBIC Then
                sSQLText &= vbCrLf & "UPDATE tCompany SET BIC = @CBIC WHERE CompanyKey = @CompanyKey"
            End If

            Try
                ds.RemoveParameters(False)
                ds.AddParameter("@GLAccountKey", glActKey)
                ds.AddParameter("@CompanyKey", companyKey)
                ' Parameters are added under the same isPAIN and isCBIC tests that built the SQL
                ' text, so every placeholder in the chosen statements gets a value. Changing one
                ' test without the other would leave a placeholder unbound.
                If isPAIN Then
                    ds.AddParameter("@BIC", OverrideBlank(parms("BIC")))
                    ds.AddParameter("@IBAN", OverrideBlank(parms("IBAN")))
                    ' The country code is upper-cased, so "de" is stored as "DE".
                    ds.AddParameter("@CountryCode", UCase(OverrideBlank(parms("CountryCode"))))
                End If
                If isCBIC Then
                    ds.AddParameter("@CBIC", OverrideBlank(parms("CBIC")))
                End If
                ' Both UPDATE statements, when present, run as one text command.
                ds.ExecNonQuery(CommandType.Text, sSQLText, True)
            Catch ex As Exception
                ' The error is recorded, and setResponse below still runs.
                appendError(ex.Message, "row", , )
            End Try

            Return setResponse()
        End Function

        'FUNCTION TO UPDATE THE ACH INFORMATION
        Public Function updateACH(request As ASObject) As ASObject

            ' Reads the account key and ACH flag, then checks access to that tGLAccount row before
            ' any write. Denied access returns setResponseAccessDenied without touching the
            ' database.
            If Not initRequest(request, True) Then Return response

            Dim glActKey As Int64 = OverrideBlank(parms("GLAccountKey"))
            Dim isACH As Integer = OverrideBlank(parms("ACHEnabled"), 1)
            If Not checkAccess("tGLAccount", glActKey) Then Return setResponseAccessDenied()

            Try
                ds.RemoveParameters(False)
                ds.AddParameter("@GLAccountKey", glActKey)
                ds.AddParameter("@ACHEnabled", isACH)
                ' When ACH is disabled, ACHID goes as NULL and the file-creation options go as 0.
                ' IIf evaluates both branches, so OverrideBlank still runs on each parms value.
                ds.AddParameter("@ACHID", IIf(isACH, OverrideBlank(parms("ACHID")), DBNull.Value))
                'FINANCIAL INSTITUTION INFO
                ds.AddParameter("@FIName", OverrideBlank(parms("FIName")))
                ' The financial institution fields, the alternate names and the bank options are
                ' sent whatever the ACH flag is.
                ds.AddParameter("@BankAccountNumber", OverrideBlank(parms("BankAccountNumber")))
                ds.AddParameter("@BankRoutingNumber", OverrideBlank(parms("BankRoutingNumber")))
                'FILE CREATION OPTIONS
                ds.AddParameter("@ACHAllCaps", IIf(isACH, OverrideBlank(parms("ACHAllCaps")), 0))
                ds.AddParameter("@ACHUnbalanced", IIf(isACH, OverrideBlank(parms("ACHUnbalanced")), 0))
                ds.AddParameter("@ACHStandardFileName", IIf(isACH, OverrideBlank(parms("ACHStandardFileName")), 0))
                ds.AddParameter("@ACHUseCompanyIDAsOrigin", IIf(isACH, OverrideBlank(parms("ACHUseCompanyIDAsOrigin")), 0))
                ds.AddParameter("@ACHLeftAlignIDNumbers", IIf(isACH, OverrideBlank(parms("ACHLeftAlignIDNumbers")), 0))
                ds.AddParameter("@ACHDoNotUseFileReference", IIf(isACH, OverrideBlank(parms("ACHDoNotUseFileReference")), 0))
                ds.AddParameter("@AlternatePayerName", DBValue(OverrideBlank(parms("AlternatePayerName"))))
                ds.AddParameter("@ACHAlternateFileOriginID", DBValue(OverrideBlank(parms("ACHAlternateFileOriginID"))))
                'BANK STUFF
                ds.AddParameter("@ACHSaturdayBusiness", OverrideBlank(parms("ACHSaturdayBusiness"), False, ""))
                ds.AddParameter("@ACHCompanyDiscretionaryData", DBValue(OverrideBlank(parms("ACHCompanyDiscretionaryData"))))
                ds.AddParameter("@ACHExtendedOptions", DBValue(OverrideBlank(parms("ACHExtendedOptions"))))
                ds.ExecNonQuery("sptGLAccountUpdateACH")
            Catch ex As Exception
                appendError(ex.Message, "row", , )
            End Try

            ' The response is built whether or not the procedure threw, since the Catch only
            ' records the message.
            Return setResponse()
        End Function

#End Region

    End Class

End Namespace
