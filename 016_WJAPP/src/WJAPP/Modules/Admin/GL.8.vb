' Saves one general-ledger account record sent from the client as an ASObject by passing its
' fields to the stored procedure sptGLAccountUpdateMultiplePlat. Card numbers, security codes and
' login values are encrypted first. The ACH settings are passed as real values only when
' ACHEnabled is nonzero. The method uses the class's shared db parameter list, companyKey,
' errorsExist and response, so the parameter list is cleared before any parameter is added. It
' returns 1 after the procedure runs, or -1 after recording the exception through appendError.
Imports GALTEVIO.Framework
Imports System.Data
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Chart

Imports Google.Api.Ads.AdWords.Lib
Imports Google.Api.Ads.AdWords.v201809


Namespace WJAPP.Modules.Admin

    Partial Public Class GL

        Inherits RemoteObjectHandler
        Implements IValidation

        'BEGIN updateData functions '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Private Function updateDataMultipleInsertTemp(ByVal action As Integer, _
            ByVal dataItem As ASObject) As Long

            ' Holds the result flag, 1 or -1; it is never a row count read from the database.
            Dim rowsAffected As Long
            Try
                ' Read once and reused by every ACH parameter below, so a blank flag falls back to
                ' 0 and turns off all ACH values.
                Dim ACHEnabled As Integer = OverrideBlank(dataItem.Item("ACHEnabled"), 0)
                Dim CreditCardNumber As String = OverrideBlank(dataItem.Item("CreditCardNumber"))
                ' A masked number such as "****1234" becomes "*" so that the stored value can be
                ' left unchanged, a plain number is encrypted, and an empty string passes through
                ' untouched.
                If CreditCardNumber.Length > 0 Then
                    If CreditCardNumber.IndexOf("*") >= 0 Then
                        CreditCardNumber = "*" 'send back an * so that nothing gets changed
                    Else
                        CreditCardNumber = Encrypt(OverrideBlank(dataItem.Item("CreditCardNumber")), True)
                    End If
                End If
                ' Follows the same mask-or-encrypt rule as CreditCardNumber, applied to the
                ' manually entered card number.
                Dim ManualCCNumber As String = OverrideBlank(dataItem.Item("ManualCCNumber"))
                If ManualCCNumber.Length > 0 Then
                    If ManualCCNumber.IndexOf("*") >= 0 Then
                        ManualCCNumber = "*" 'send back an * so that nothing gets changed
                    Else
                        ManualCCNumber = Encrypt(OverrideBlank(dataItem.Item("ManualCCNumber")), True)
                    End If
                End If
                ' Follows the same rule for the card security code, so a masked "***" is sent on
                ' as "*".
                Dim ManualCCV As String = OverrideBlank(dataItem.Item("ManualCCV"))
                If ManualCCV.Length > 0 Then
                    If ManualCCV.IndexOf("*") >= 0 Then
                        ManualCCV = "*" 'send back an * so that nothing gets changed
                    Else
                        ManualCCV = Encrypt(OverrideBlank(dataItem.Item("ManualCCV")), True)
                    End If
                End If
                ' Has no mask check, so any non-empty user ID is always encrypted, even one that
                ' contains "*".
                Dim VCardUserID As String = OverrideBlank(dataItem.Item("VCardUserID"))
                If VCardUserID.Length > 0 Then VCardUserID = Encrypt(VCardUserID, True)
                Dim VCardPW As String = OverrideBlank(dataItem.Item("VCardPW"))
                ' An empty password is set to "" explicitly, so blank input never reaches Encrypt.
                If VCardPW.Length > 0 Then
                    VCardPW = Encrypt(VCardPW, True)
                Else
                    VCardPW = ""
                End If
                ' Unlike the fields above, the login and password go to Encrypt with no length or
                ' mask check, so even a blank value is encrypted.
                Dim CreditCardLogin As String = Encrypt(OverrideBlank(dataItem.Item("CreditCardLogin")), True)
                Dim CreditCardPassword As String = Encrypt(OverrideBlank(dataItem.Item("CreditCardPassword")), True)

                ' Reads the first queued error before any database work. The local variable ends
                ' with this block.
                If errorsExist Then

                    Dim firstError As String = response("errors")(0)

                End If

                ' Prepare the stored procedure
                db.RemoveParameters()
                ' companyKey comes from the instance rather than from dataItem, so the account is
                ' always saved under the handler's current company.
                db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                db.AddParameter("@GLAccountKey", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("GLAccountKey"), 0,))
                db.AddParameter("@AccountNumber", SqlDbType.VarChar, 100, DBValue(dataItem.Item("AccountNumber")))
                db.AddParameter("@AccountName", DBValue(dataItem.Item("AccountName")))
                db.AddParameter("@Description", DBValue(dataItem.Item("Description")))
                db.AddParameter("@Active", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("Active"), 1,))
                db.AddParameter("@AccountType", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("AccountType"), 0,))
                db.AddParameter("@AccountTypeCash", SqlDbType.Int, 16, DBValue(dataItem.Item("AccountTypeCash")))
                db.AddParameter("@Rollup", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("Rollup"), 0,))
                ' Unlike most keys here, ParentAccountKey and VendorKey pass 0 as the second
                ' argument of DBValue rather than of OverrideBlank.
                db.AddParameter("@ParentAccountKey", SqlDbType.Int, 16, DBValue(dataItem.Item("ParentAccountKey"), 0))
                db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("DisplayOrder"), 0,))
                db.AddParameter("@DisplayLevel", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("DisplayLevel"), 0,))
                db.AddParameter("@PayrollExpense", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("PayrollExpense"), 0,))
                db.AddParameter("@FacilityExpense", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("FacilityExpense"), 0,))
                db.AddParameter("@LaborIncome", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("LaborIncome"), 0,))
                db.AddParameter("@NoJournalEntries", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("NoJournalEntries"), 0,))
                ' EBITDAAccount and ExcludeOnTodayAccounting are bound as TinyInt, unlike the
                ' other Int flags.
                db.AddParameter("@EBITDAAccount", SqlDbType.TinyInt, 16, OverrideBlank(dataItem.Item("EBITDAAccount"), 0,))
                db.AddParameter("@BankAccountNumber", SqlDbType.VarChar, 50, DBValue(dataItem.Item("BankAccountNumber")))
                db.AddParameter("@NextCheckNumber", SqlDbType.BigInt, 16, DBValue(dataItem.Item("NextCheckNumber")))
                db.AddParameter("@DefaultCheckFormatKey", SqlDbType.Int, 16, DBValue(dataItem.Item("DefaultCheckFormatKey")))
                db.AddParameter("@MultiCompanyPayments", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("MultiCompanyPayments"), 0,))
                db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(dataItem.Item("CurrencyID")))
                db.AddParameter("@ACHEnabled", ACHEnabled)
                ' When ACHEnabled is 0, ACHID and ACHCompanyDiscretionaryData are sent as DBNull
                ' and the ACH flag fields are sent as 0. For example, ACHEnabled = 0 with
                ' ACHAllCaps = 1 still sends 0 for @ACHAllCaps.
                db.AddParameter("@ACHID", IIf(ACHEnabled <> 0, OverrideBlank(dataItem.Item("ACHID")), DBNull.Value))
                ' The routing number is passed whatever the ACH flag is.
                db.AddParameter("@BankRoutingNumber", OverrideBlank(dataItem.Item("BankRoutingNumber")))
                db.AddParameter("@ACHAllCaps", IIf(ACHEnabled <> 0, OverrideBlank(dataItem.Item("ACHAllCaps")), 0))
                db.AddParameter("@ACHUnbalanced", IIf(ACHEnabled <> 0, OverrideBlank(dataItem.Item("ACHUnbalanced")), 0))
                db.AddParameter("@ACHStandardFileName", IIf(ACHEnabled <> 0, OverrideBlank(dataItem.Item("ACHStandardFileName")), 0))
                db.AddParameter("@ACHUseCompanyIDAsOrigin", IIf(ACHEnabled <> 0, OverrideBlank(dataItem.Item("ACHUseCompanyIDAsOrigin")), 0))
                db.AddParameter("@ACHLeftAlignIDNumbers", IIf(ACHEnabled <> 0, OverrideBlank(dataItem.Item("ACHLeftAlignIDNumbers")), 0))
                db.AddParameter("@ACHDoNotUseFileReference", IIf(ACHEnabled <> 0, OverrideBlank(dataItem.Item("ACHDoNotUseFileReference")), 0))
                ' ACHAlternateFileOriginID and ACHExtendedOptions are not gated by ACHEnabled, so
                ' they are stored even when ACH is off.
                db.AddParameter("@ACHAlternateFileOriginID", DBValue(OverrideBlank(dataItem.Item("ACHAlternateFileOriginID"))))
                db.AddParameter("@ACHSaturdayBusiness", IIf(ACHEnabled <> 0, OverrideBlank(dataItem.Item("ACHSaturdayBusiness")), 0))
                db.AddParameter("@ACHCompanyDiscretionaryData", IIf(ACHEnabled <> 0, OverrideBlank(dataItem.Item("ACHCompanyDiscretionaryData")), DBNull.Value))
                db.AddParameter("@ACHExtendedOptions", DBValue(OverrideBlank(dataItem.Item("ACHExtendedOptions"))))
                db.AddParameter("@AlternatePayerName", DBValue(OverrideBlank(dataItem.Item("AlternatePayerName"))))

                db.AddParameter("@VendorKey", SqlDbType.Int, 16, DBValue(dataItem.Item("VendorKey"), 0))
                db.AddParameter("@FIName", SqlDbType.VarChar, 100, DBValue(dataItem.Item("FIName")))
                db.AddParameter("@FIID", SqlDbType.VarChar, 50, DBValue(dataItem.Item("FIID")))
                db.AddParameter("@FIOrg", SqlDbType.VarChar, 50, DBValue(dataItem.Item("FIOrg")))
                db.AddParameter("@FIUrl", SqlDbType.VarChar, 100, DBValue(dataItem.Item("FIUrl")))
                db.AddParameter("@DefaultCCGLCompanyKey", SqlDbType.Int, 16, DBValue(dataItem.Item("DefaultCCGLCompanyKey")))
                ' Receives the encrypted text, "*" or "" produced at the top of the method. Login
                ' and password allow 1000 characters to fit their encrypted forms.
                db.AddParameter("@CreditCardNumber", SqlDbType.VarChar, 100, DBValue(CreditCardNumber))
                db.AddParameter("@CreditCardLogin", SqlDbType.VarChar, 1000, DBValue(CreditCardLogin))
                db.AddParameter("@CreditCardPassword", SqlDbType.VarChar, 1000, DBValue(CreditCardPassword))
                db.AddParameter("@CCType", DBValue(OverrideBlank(dataItem.Item("CCType"))))
                ' The expiry month and year get 0 from OverrideBlank and are then wrapped by
                ' DBValue with 0 as well.
                db.AddParameter("@CCExpMonth", DBValue(OverrideBlank(dataItem.Item("CCExpMonth"), 0,), 0))
                db.AddParameter("@CCExpYear", DBValue(OverrideBlank(dataItem.Item("CCExpYear"), 0,), 0))
                db.AddParameter("@RestrictToGLCompany", SqlDbType.Int, 16, OverrideBlank(dataItem.Item("RestrictToGLCompany"), 0,))

                ' The caller's action code is passed on unchanged, and @PerformUpdate is always 0
                ' from this method.
                db.AddParameter("@Action", SqlDbType.Int, 16, action)
                db.AddParameter("@PerformUpdate", SqlDbType.Int, 16, 0)

                ' Added after @Action and @PerformUpdate, which only matters if the db helper
                ' binds by position rather than by name.
                db.AddParameter("@ManualCCNumber", DBValue(ManualCCNumber))
                db.AddParameter("@ManualCCExpMonth", DBValue(OverrideBlank(dataItem.Item("ManualCCExpMonth"), 0,)))
                db.AddParameter("@ManualCCExpYear", DBValue(OverrideBlank(dataItem.Item("ManualCCExpYear"), 0,)))
                db.AddParameter("@ManualCCV", DBValue(ManualCCV))
                db.AddParameter("@CCDeliveryOption", OverrideBlank(dataItem.Item("CCDeliveryOption"), 0,))
                db.AddParameter("@VCardUserID", DBValue(VCardUserID))
                db.AddParameter("@VCardPW", DBValue(VCardPW))
                db.AddParameter("@RevalueCurrency", OverrideBlank(dataItem.Item("RevalueCurrency"), 0,))
                db.AddParameter("@ExcludeOnTodayAccounting", SqlDbType.TinyInt, 16, OverrideBlank(dataItem.Item("ExcludeOnTodayAccounting"), 0,))

                ' Runs the procedure with every parameter added above. Its return value is not
                ' read here.
                db.ExecNonQuery("sptGLAccountUpdateMultiplePlat")

                ' Checks the shared error state again after the procedure call, reading the first
                ' message into a local that is not used further.
                If errorsExist Then

                    Dim firstError As String = response("errors")(0)

                End If

                ' Reached only if ExecNonQuery did not throw, so 1 means "ran without exception"
                ' whatever the rows changed.
                rowsAffected = 1

            Catch myException As Exception
                ' Records the message against the incoming GLAccountKey so the caller can tell
                ' which account failed. No exception leaves this method.
                appendError(myException.Message, , dataItem.Item("GLAccountKey"))

                rowsAffected = -1
            End Try

            ' The caller tells success from failure only by 1 versus -1.
            Return rowsAffected
        End Function


    End Class

End Namespace
