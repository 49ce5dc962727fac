' Seeds one company's setup data during a load. InsertPrefAccounts copies each row of the imported
' Preferences table in gDS onto tPreference using SQL text it builds. It then turns every imported
' default GL account number into that account's key. Each Insert method adds one lookup row
' through a stored procedure, such as a payment term, check method, skill, specialty, calendar
' type, lead stage or report group. All methods but InsertSpecialty scope their rows by
' mlCompanyKey, every insert shares the one DataAccess parameter list, and the preference load
' reports into msbStatus as HTML line breaks.
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataAccess
Imports GALTEVIO.Framework.Utility
Imports System.Text
Imports System.Globalization

Namespace DataExchange

Partial Public Class load_standard
    Inherits GALTEVIO.Framework.Page

#Region " Defaults "

    ''' <summary>
    ''' Copies the imported accounting preferences onto this company's tPreference row, then sets
    ''' each default GL account key that can be found by its account number. The numeric columns are
    ''' always written. The account keys are written only when a number is given and found.
    ''' </summary>
    Protected Sub InsertPrefAccounts()

        ' Holds the current Preferences row. Each pass reads every column by name, so a column
        ' missing from the imported table throws ArgumentException at its first read, and the
        ' Catch below ends the load there.
        Dim drPrefAccount As DataRow
        ' A missing Preferences table gives Nothing here, and the exception that tbl.Rows then
        ' throws is caught below. A missing gDS throws here instead, outside the Try, and reaches
        ' the caller.
        Dim tbl As DataTable = gDS.Tables("Preferences")
        ' sSQL is rebuilt for each statement, and sValue holds the one account number being looked
        ' up in the current block.
        Dim sSQL, sValue As String

        ' The Try covers all rows and all statements together. Statements that ran before a
        ' failure are not undone here, so an error can leave the numeric columns written with only
        ' some of the account keys set.
        Try
            ' Each row produces one UPDATE of the flag and number columns, followed by up to 24
            ' account lookups. All of them target the same tPreference row.
            For Each drPrefAccount In tbl.Rows

                ' All the flag and number columns go into this one UPDATE, so they are written
                ' together or not at all. Its WHERE clause is added last.
                sSQL = "Update tPreference "
                ' Example: a RequireGLAccounts cell of 1 gives " set RequireGLAccounts = 1", and a
                ' null cell falls back to "0". Only this first column uses set; each later column
                ' begins with a comma.
                sSQL = sSQL & " set RequireGLAccounts = " & NumericSqlValue(drPrefAccount.Item("RequireGLAccounts"), "0")
                ' Because every value passes through NumericSqlValue, text such as "Y" or "true"
                ' is not accepted for these flags. It throws while the statement is still being
                ' built, so this UPDATE never runs.
                sSQL = sSQL & " , PostToGL = " & NumericSqlValue(drPrefAccount.Item("PostToGL"), "0")
                sSQL = sSQL & " , TrackWIP = " & NumericSqlValue(drPrefAccount.Item("TrackWIP"), "0")
                sSQL = sSQL & " , RequireItems = " & NumericSqlValue(drPrefAccount.Item("RequireItems"), "0")
                sSQL = sSQL & " , TrackQuantityOnHand = " & NumericSqlValue(drPrefAccount.Item("TrackQuantityOnHand"), "0")
                sSQL = sSQL & " , DefaultExpenseAccountFromItem = " & NumericSqlValue(drPrefAccount.Item("DefaultExpenseAccountFromItem"), "0")

                ' GLClosedDate is set only when the import has a value. An empty one leaves the
                ' stored date as it is, unlike the numeric columns above, which are written on
                ' every pass. Single quotes are doubled so the value cannot end the literal early.
                If OverrideNull(drPrefAccount.Item("GLClosedDate"), "") <> "" Then sSQL = sSQL & " , GLClosedDate = '" & OverrideNull(drPrefAccount.Item("GLClosedDate"), "").Replace("'", "''") & "' "
                ' FirstMonth falls back to 1 rather than 0.
                sSQL = sSQL & " , FirstMonth = " & NumericSqlValue(drPrefAccount.Item("FirstMonth"), "1")
                ' Decimal keeps the scale of its input, so an imported "12.0" is written as 12.0,
                ' while "12" is written as 12.
                sSQL = sSQL & " , NextJournalNumber = " & NumericSqlValue(drPrefAccount.Item("NextJournalNumber"), "0")
                sSQL = sSQL & " , PostSalesUsingDetail = " & NumericSqlValue(drPrefAccount.Item("PostSalesUsingDetail"), "0")
                ' This is the last numeric column. The WHERE clause appended next is the only
                ' thing that limits the statement to one company.
                sSQL = sSQL & " , TrackOverUnder = " & NumericSqlValue(drPrefAccount.Item("TrackOverUnder"), "0")
                ' Every row of the Preferences table updates the same company's preference row, so
                ' when there is more than one row the last one's values win.
                sSQL = sSQL & " where CompanyKey = " & mlCompanyKey
                ' This runs before any account lookup, so a failure here skips every account key
                ' for this row and for all remaining rows.
                DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)

                'Accounts
                sValue = OverrideNull(drPrefAccount.Item("DefaultARAccountNumber"), "")
                ' An empty or missing account number skips the update, and the preference row
                ' keeps whatever key it already has. Every account block below follows the same
                ' rule.
                If sValue.Length > 0 Then
                    ' Each block starts a new statement instead of appending to the last one, so
                    ' every account key is set by its own UPDATE ... FROM joined to tGLAccount as
                    ' b.
                    sSQL = "Update tPreference "
                    ' The account number is matched against tGLAccount for this company only, so
                    ' the GL accounts must already be loaded before this runs. A number with no
                    ' match updates no rows, leaves the existing key untouched and reports no
                    ' error. If several accounts share the number, UPDATE ... FROM does not define
                    ' which key is written.
                    sSQL &= " set tPreference.DefaultARAccountKey = b.GLAccountKey "
                    ' nolock reads uncommitted rows, so an account inserted by a transaction that
                    ' has not yet committed can still be matched.
                    sSQL &= " from tGLAccount b (nolock) "
                    ' Without this filter every company's tPreference row would take the key,
                    ' because the join condition involves only b and never tPreference.
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    ' The number is compared as imported, without trimming. SQL Server ignores
                    ' trailing spaces in = comparisons, so "4000 " matches 4000, but a leading
                    ' space makes the match fail.
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    ' Each filled account number costs one round trip, so a row with all 24
                    ' numbers present issues 25 statements in total.
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' The blocks that follow repeat the AR pattern exactly. Only the imported column
                ' name and the tPreference column change.
                sValue = OverrideNull(drPrefAccount.Item("DefaultSalesAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.DefaultSalesAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' Each imported ...Number column feeds the ...Key column with the same prefix. For
                ' example, DefaultAPAccountNumber sets DefaultAPAccountKey.
                sValue = OverrideNull(drPrefAccount.Item("DefaultAPAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.DefaultAPAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' A failure in this block or any later one jumps straight to the Catch. The blocks
                ' below it and all later rows are then skipped, while the blocks above stay
                ' written.
                sValue = OverrideNull(drPrefAccount.Item("DefaultExpenseAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.DefaultExpenseAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' When every block succeeds, their order does not change the result, because each
                ' block writes a different column.
                sValue = OverrideNull(drPrefAccount.Item("DefaultCashAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.DefaultCashAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' WriteOffAccountNumber has no Default prefix, unlike the earlier names, but it is
                ' handled the same way.
                sValue = OverrideNull(drPrefAccount.Item("WriteOffAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WriteOffAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("AdvBillAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.AdvBillAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' Unapplied cash and unapplied payment are separate columns, each with its own
                ' lookup, so setting one does not fill the other.
                sValue = OverrideNull(drPrefAccount.Item("UnappliedCashAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.UnappliedCashAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("UnappliedPaymentAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.UnappliedPaymentAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("DiscountAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.DiscountAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' The WIP blocks come in groups. Labor and expense each have asset, income and WO
                ' accounts, while media and voucher below have only asset and WO.
                sValue = OverrideNull(drPrefAccount.Item("WIPLaborAssetAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPLaborAssetAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("WIPLaborIncomeAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPLaborIncomeAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("WIPLaborWOAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPLaborWOAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' The expense group mirrors the labor group above with the same three accounts.
                sValue = OverrideNull(drPrefAccount.Item("WIPExpenseAssetAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPExpenseAssetAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("WIPExpenseIncomeAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPExpenseIncomeAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("WIPExpenseWOAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPExpenseWOAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' Only asset and WO accounts are loaded for media, and the voucher blocks that
                ' follow do the same.
                sValue = OverrideNull(drPrefAccount.Item("WIPMediaAssetAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPMediaAssetAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("WIPMediaWOAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPMediaWOAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("WIPVoucherAssetAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPVoucherAssetAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("WIPVoucherWOAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.WIPVoucherWOAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' Both over/under accounts are looked up whatever value TrackOverUnder has. The
                ' flag written in the first UPDATE does not gate these blocks.
                sValue = OverrideNull(drPrefAccount.Item("LaborOverUnderAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.LaborOverUnderAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("ExpenseOverUnderAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.ExpenseOverUnderAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                ' The PO accrual accounts are the last blocks. After them the loop moves to the
                ' next Preferences row, which updates the same tPreference row again.
                sValue = OverrideNull(drPrefAccount.Item("POAccruedExpenseAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.POAccruedExpenseAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

                sValue = OverrideNull(drPrefAccount.Item("POPrebillAccrualAccountNumber"), "")
                If sValue.Length > 0 Then
                    sSQL = "Update tPreference "
                    sSQL &= " set tPreference.POPrebillAccrualAccountKey = b.GLAccountKey "
                    sSQL &= " from tGLAccount b (nolock) "
                    sSQL = sSQL & " where tPreference.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.CompanyKey = " & mlCompanyKey
                    sSQL = sSQL & " and b.AccountNumber = '" & sValue.Replace("'", "''") & "' "
                    DataAccess.ExecNonQuery(CommandType.Text, sSQL, True)
                End If

            Next

            ' This is reported even when the Preferences table has no rows.
            msbStatus.Append("<br>Loaded Control Accounts")

        Catch ex As Exception
            ' Reached on the first exception. The success line is then not appended, and because
            ' the exception is not rethrown, the caller carries on.
            With msbStatus
                .Append("<br>Control Accounts Error: ")
                ' Only the exception message is recorded, so the column or account number being
                ' processed when it failed is not named.
                .Append(ex.Message)
            End With
        End Try

    End Sub

    ''' <summary>
    ''' Turns an imported value into a numeric SQL literal. sDefault is used for a missing value and
    ''' is parsed the same way, so it must itself be a valid number.
    ''' </summary>
    Private Function NumericSqlValue(ByVal oValue As Object, ByVal sDefault As String) As String
        ' Parsing with the invariant culture and re-formatting means only the digits, sign and
        ' decimal point of a number reach the SQL text. For example, "1,234.50" becomes "1234.50"
        ' and " -3 " becomes "-3". Text that isn't a number throws FormatException, which
        ' InsertPrefAccounts catches, and that ends the whole preference load at that column.
        Dim dValue As Decimal = Decimal.Parse(CStr(OverrideNull(oValue, sDefault)), NumberStyles.Number, CultureInfo.InvariantCulture)
        ' The invariant culture writes "." as the decimal separator with no group separators. The
        ' literal therefore stays valid SQL whatever culture the request thread uses; for example,
        ' a parsed 1234.5 gives "1234.5".
        Return dValue.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Adds one payment term for mlCompanyKey, with its description and due-day count. AddIdentity
    ''' is called as in InsertSkill, but this method never reads the identity back.
    ''' </summary>
    Protected Sub InsertTerm(ByVal sDescription As String, ByVal iDueDays As Integer)

        ' Clears the parameters left on DataAccess by the previous call before this call's
        ' parameters are added. Every insert below starts the same way.
        DataAccess.RemoveParameters(False)
        DataAccess.AddParameter("@TermsDescription", SqlDbType.VarChar, 100, sDescription, 0, 0)
        ' The size given for an Int parameter has no effect, because SqlClient ignores Size for
        ' fixed-length types.
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        ' iDueDays is passed through unchecked, so zero or negative values reach the procedure as
        ' given.
        DataAccess.AddParameter("@DueDays", SqlDbType.Int, 16, iDueDays, 0, 0)
        DataAccess.AddIdentity("@oIdentity")
        ' This method has no Try, so whatever ExecNonQuery throws goes straight to the caller. The
        ' same holds for every insert method below.
        DataAccess.ExecNonQuery("sptPaymentTermsInsert")

    End Sub

    ''' <summary>
    ''' Adds one check method for mlCompanyKey through sptCheckMethodInsert.
    ''' </summary>
    Protected Sub InsertCheckMethod(ByVal sCheckMethod As String)

        DataAccess.RemoveParameters(False)
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        DataAccess.AddParameter("@CheckMethod", SqlDbType.VarChar, 100, sCheckMethod, 0, 0)
        ' Check methods are always added as active.
        DataAccess.AddParameter("@Active", SqlDbType.Int, 16, 1, 0, 0)
        DataAccess.AddIdentity("@oIdentity")
        DataAccess.ExecNonQuery("sptCheckMethodInsert")

    End Sub

#End Region

#Region " Account Data "
    ''' <summary>
    ''' Adds one company type for mlCompanyKey. Nothing here checks for an existing name, so two
    ''' calls with the same name send two inserts.
    ''' </summary>
    Protected Sub InsertCompanyType(ByVal sCompanyTypeName As String)

        DataAccess.RemoveParameters(False)
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        DataAccess.AddParameter("@CompanyTypeName", SqlDbType.VarChar, 50, sCompanyTypeName, 0, 0)
        DataAccess.AddIdentity("@oIdentity")
        DataAccess.ExecNonQuery("sptCompanyTypeInsert")

    End Sub
    ''' <summary>
    ''' Returns the new skill's identity, which InsertSpecialty needs as its lSkillKey. A skill
    ''' therefore has to be inserted before its specialties.
    ''' </summary>
    Protected Function InsertSkill(ByVal sSkillName As String) As Long

        ' Clearing first matters most here, because GetIdentity below reads @oIdentity from the
        ' same shared parameter list.
        DataAccess.RemoveParameters(False)
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        DataAccess.AddParameter("@SkillName", SqlDbType.VarChar, 300, sSkillName, 0, 0)
        ' Keywords and Description are sent as database nulls, so a loaded skill starts with only
        ' its name.
        DataAccess.AddParameter("@Keywords", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
        DataAccess.AddParameter("@Description", SqlDbType.VarChar, 1000, DBNull.Value, 0, 0)
        DataAccess.AddIdentity("@oIdentity")
        DataAccess.ExecNonQuery("sptSkillInsert")

        ' Read after the call, this is the key of the skill just inserted. It is returned as Long,
        ' although InsertSpecialty binds it as a 32-bit Int.
        Return DataAccess.GetIdentity("@oIdentity")

    End Function
    ''' <summary>
    ''' No CompanyKey is passed here. The specialty belongs to the company only through its skill.
    ''' </summary>
    Protected Sub InsertSpecialty(ByVal lSkillKey As Long, ByVal sSpecialityName As String)

        DataAccess.RemoveParameters(False)
        ' lSkillKey is a Long sent as Int, so a key beyond the 32-bit range cannot be passed.
        DataAccess.AddParameter("@SkillKey", SqlDbType.Int, 16, lSkillKey, 0, 0)
        ' The argument sSpecialityName is bound under the parameter name @SpecialtyName.
        DataAccess.AddParameter("@SpecialtyName", SqlDbType.VarChar, 300, sSpecialityName, 0, 0)
        DataAccess.AddParameter("@Keywords", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
        DataAccess.AddParameter("@Description", SqlDbType.VarChar, 1000, DBNull.Value, 0, 0)
        DataAccess.AddIdentity("@oIdentity")
        DataAccess.ExecNonQuery("sptSkillSpecialtyInsert")

    End Sub

    ''' <summary>
    ''' Adds a calendar type for mlCompanyKey. Unlike the other inserts here, every value supplied
    ''' by the caller goes through DBValue before being bound.
    ''' </summary>
    Protected Sub InsertCalendarType(ByVal sTypeName As String, ByVal sTypeColor As String, ByVal iDisplayOrder As Integer)

        'add the calendar type row
        DataAccess.RemoveParameters(False)
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        DataAccess.AddParameter("@TypeName", SqlDbType.VarChar, 200, DBValue(sTypeName), 0, 0)
        DataAccess.AddParameter("@TypeColor", SqlDbType.VarChar, 50, DBValue(sTypeColor), 0, 0)
        ' The display order is passed as given, and nothing here keeps display orders unique among
        ' the company's calendar types.
        DataAccess.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(iDisplayOrder), 0, 0)
        DataAccess.AddIdentity("@oIdentity")
        DataAccess.ExecNonQuery("sptCalendarTypeInsert")

    End Sub

    ''' <summary>
    ''' Adds one calendar resource by name for mlCompanyKey through sptCalendarResourceInsert.
    ''' </summary>
    Protected Sub InsertCalendarResource(ByVal sResourceName As String)

        ' add the calendar resource row
        DataAccess.RemoveParameters(False)

        DataAccess.AddParameter("@ResourceName", SqlDbType.VarChar, 200, DBValue(sResourceName), 0, 0)
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        DataAccess.AddIdentity("@oIdentity")

        DataAccess.ExecNonQuery("sptCalendarResourceInsert")

    End Sub
#End Region
#Region " Lead Data "
    ''' <summary>
    ''' Adds a lead stage for mlCompanyKey. lDisplayOrder is a Long but is bound as Int, so it must
    ''' fit in 32 bits.
    ''' </summary>
    Protected Sub InsertLeadStage(ByVal sLeadStageName As String, ByVal lDisplayOrder As Long)

        DataAccess.RemoveParameters(False)
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        DataAccess.AddParameter("@LeadStageName", SqlDbType.VarChar, 200, sLeadStageName, 0, 0)
        DataAccess.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder, 0, 0)
        ' New stages always start with a default probability of 0.
        DataAccess.AddParameter("@DefaultProbability", SqlDbType.Int, 16, 0, 0, 0)
        DataAccess.AddIdentity("@oIdentity")
        DataAccess.ExecNonQuery("sptLeadStageInsert")

    End Sub

    ''' <summary>
    ''' Adds a lead status with its display order and active flag. lDisplayOrder is again a Long
    ''' bound as Int.
    ''' </summary>
    Protected Sub InsertLeadStatus(ByVal sLeadStatusName As String, ByVal lDisplayOrder As Long, ByVal lActive As Long)

        DataAccess.RemoveParameters(False)
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        DataAccess.AddParameter("@LeadStatusName", SqlDbType.VarChar, 200, sLeadStatusName, 0, 0)
        DataAccess.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder, 0, 0)
        ' TinyInt holds 0 to 255, so lActive must stay in that range.
        DataAccess.AddParameter("@Active", SqlDbType.TinyInt, 16, lActive, 0, 0)
        DataAccess.AddIdentity("@oIdentity")
        DataAccess.ExecNonQuery("sptLeadStatusInsert")

    End Sub

    ''' <summary>
    ''' Adds a lead outcome. positiveOutcome goes through the shorter AddParameter overload, which
    ''' takes no size.
    ''' </summary>
    Protected Sub InsertLeadOutcome(ByVal sOutcome As String, ByVal positiveOutcome As Integer)

        DataAccess.RemoveParameters(False)
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        DataAccess.AddParameter("@Outcome", SqlDbType.VarChar, 200, sOutcome, 0, 0)
        ' positiveOutcome is sent as TinyInt, so it must stay between 0 and 255.
        DataAccess.AddParameter("@PositiveOutcome", SqlDbType.TinyInt, positiveOutcome)
        DataAccess.AddIdentity("@oIdentity")
        DataAccess.ExecNonQuery("sptLeadOutcomeInsert")

    End Sub
#End Region

#Region " Reports "

    ''' <summary>
    ''' Adds a report group for mlCompanyKey with its display order through sptReportGroupInsert.
    ''' lDisplayOrder is a Long bound as Int.
    ''' </summary>
    Protected Sub InsertReportGroups(ByVal sGroupName As String, ByVal lDisplayOrder As Long)

        DataAccess.RemoveParameters(False)
        DataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
        DataAccess.AddParameter("@GroupName", SqlDbType.VarChar, 300, sGroupName, 0, 0)
        ' Every report group is created with GroupType 0.
        DataAccess.AddParameter("@GroupType", SqlDbType.Int, 16, 0, 0, 0)
        DataAccess.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder, 0, 0)
        DataAccess.AddIdentity("@oIdentity")
        DataAccess.ExecNonQuery("sptReportGroupInsert")

    End Sub

#End Region

End Class
End Namespace
