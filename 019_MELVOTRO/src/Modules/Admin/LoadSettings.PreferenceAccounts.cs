/*
 * Copies a company's preference settings, control accounts and starter lists from client-supplied
 * records into the database. Preference records arrive as Fluorine ASObject entries in
 * this.tables["Preferences"]. InsertPreferencesOld and InsertPrefAccounts turn each entry into
 * UPDATE statements on the tPreference row for companyKey, with SqlText quoting text values and
 * SqlNumber checking numeric ones, and append either a success line or the exception message to
 * msbStatus. The remaining helpers add payment terms, check methods, company types, skills,
 * specialties and calendar items through stored procedures on the shared this.db parameter list,
 * which each clears before use, and several of them insert only when a lookup by name finds no
 * row. InsertSpecialty needs the skill key that InsertSkill returns.
 */
using System;
using System.Data;
using System.Globalization;
using System.Web;
using System.Web.Security;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin
{
    public partial class LoadSettings : RemoteObjectHandler
    {
        /// <summary>
        /// Prepares text for a single-quoted SQL literal by doubling every apostrophe, so O'Brien
        /// becomes O''Brien and SQL Server reads it back as one apostrophe; callers still write the
        /// surrounding quotes themselves.
        /// </summary>
        private static string SqlText(string value)
        {
            // A null input is returned as null rather than throwing, so the caller's concatenation
            // puts nothing between the quotes.
            return value == null ? value : value.Replace("'", "''");
        }

        /// <summary>
        /// Checks that the text is a number and then returns the same text unchanged, not the
        /// parsed value, so "12.5" goes into the SQL as "12.5" while "abc" throws a FormatException
        /// that the calling method's catch turns into a status message.
        /// </summary>
        private static string SqlNumber(string value)
        {
            // The parse result is discarded because it exists only for the check. The invariant
            // culture makes "." the decimal separator whatever the server's locale is, and
            // NumberStyles.Number also accepts a sign, surrounding spaces and thousands
            // separators.
            decimal.Parse(value, NumberStyles.Number, CultureInfo.InvariantCulture);
            return value;
        }

        /// <summary>
        /// Writes the numbering, pricing and payment-term preferences from each incoming record as
        /// three UPDATE statements on the company's tPreference row. No row is inserted, so the row
        /// must already exist for any of these updates to change anything.
        /// </summary>
        protected void InsertPreferencesOld() {
      
            // If the entry is not an object array the cast throws here, outside the try, so the
            // error goes to this method's caller instead of msbStatus.
            object[] oTablePreferences = (object[])this.tables["Preferences"];
            try
            {
                // Each statement filters only on companyKey, so every record updates the same row.
                // With two records, the second record's values replace the first's.
                foreach (ASObject oPreference in oTablePreferences)
                {
                    // The first statement covers numbering for projects, POs, IOs, BCs, ARs and
                    // expenses: a prefix, the next number and a count of places for each kind.
                    string strSQL = "Update tPreference ";
                    // Numeric fields are appended with ToString() and no quotes, while text fields
                    // pass through SqlText inside quotes. When a field is null the default written
                    // into the call is used, for example 4 for ProjectNumStyle and "04" for the
                    // prefix.
                    strSQL = strSQL + " set ProjectNumStyle = " + Utils.OverrideNull(oPreference["ProjectNumStyle"], (long)4).ToString();
                    strSQL = strSQL + " ,ProjectNumPrefix = '" + SqlText(Utils.OverrideNull(oPreference["ProjectNumPrefix"], "04")) + "' ";
                    strSQL = strSQL + " ,NextProjectNum = " + Utils.OverrideNull(oPreference["NextProjectNum"], (long)1000).ToString() + " ";
                    strSQL = strSQL + " ,ProjectNumPlaces = " + Utils.OverrideNull(oPreference["ProjectNumPlaces"], (long)4).ToString() + " ";
                    strSQL = strSQL + " ,ProjectNumSep = '" + SqlText(Utils.OverrideNull(oPreference["ProjectNumSep"], "-")) + "' ";
                    strSQL = strSQL + " ,ProjectNumPrefixUseYear = " + Utils.OverrideNull(oPreference["ProjectNumPrefixUseYear"], (long)1).ToString() + " ";

                    strSQL = strSQL + " ,PONumPrefix = '" + SqlText(Utils.OverrideNull(oPreference["PONumPrefix"], "PO")) + "' ";
                    strSQL = strSQL + " ,NextPONum = " + Utils.OverrideNull(oPreference["NextPONum"], (long)1000).ToString() + " ";
                    strSQL = strSQL + " ,PONumPlaces = " + Utils.OverrideNull(oPreference["PONumPlaces"], (long)4).ToString() + " ";

                    strSQL = strSQL + " ,IONumPrefix = '" + SqlText(Utils.OverrideNull(oPreference["IONumPrefix"], "IO")) + "' ";
                    strSQL = strSQL + " ,NextIONum = " + Utils.OverrideNull(oPreference["NextIONum"], (long)1000).ToString() + " ";
                    strSQL = strSQL + " ,IONumPlaces = " + Utils.OverrideNull(oPreference["IONumPlaces"], (long)4).ToString() + " ";

                    strSQL = strSQL + " ,BCNumPrefix = '" + SqlText(Utils.OverrideNull(oPreference["BCNumPrefix"], "BO")) + "' ";
                    strSQL = strSQL + " ,NextBCNum = " + Utils.OverrideNull(oPreference["NextBCNum"], (long)1000).ToString() + " ";
                    strSQL = strSQL + " ,BCNumPlaces = " + Utils.OverrideNull(oPreference["BCNumPlaces"], (long)4).ToString() + " ";

                    strSQL = strSQL + " ,ARNumPrefix = '" + SqlText(Utils.OverrideNull(oPreference["ARNumPrefix"], "AR")) + "' ";
                    strSQL = strSQL + " ,NextARNum = " + Utils.OverrideNull(oPreference["NextARNum"], (long)1000).ToString() + " ";
                    strSQL = strSQL + " ,ARNumPlaces = " + Utils.OverrideNull(oPreference["ARNumPlaces"], (long)4).ToString() + " ";
                    strSQL = strSQL + " ,DefaultARApprover = " + Utils.OverrideNull(oPreference["DefaultARApprover"], (long)1).ToString() + " ";

                    strSQL = strSQL + " ,ExpenseNumPrefix = '" + SqlText(Utils.OverrideNull(oPreference["ExpenseNumPrefix"], "EXP")) + "' ";
                    strSQL = strSQL + " ,NextExpenseNum = " + Utils.OverrideNull(oPreference["NextExpenseNum"], (long)1000).ToString() + " ";
                    strSQL = strSQL + " ,ExpenseNumPlaces = " + Utils.OverrideNull(oPreference["ExpenseNumPlaces"], (long)4).ToString() + " ";

                    // companyKey is a field set outside this method, and it must hold the target
                    // company before any of these statements run.
                    strSQL = strSQL + " where CompanyKey = " + companyKey.ToString();

                    // A failing statement throws out of the loop to the catch. Statements that
                    // already ran are not undone by this method, and later records are not
                    // processed.
                    this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);

                    // The second statement sets rate and markup sources, commissions and display
                    // modes, plus fixed flags that ignore the incoming record.
                    strSQL = "Update tPreference ";
                    strSQL = strSQL + " set RequireRequest = " + Utils.OverrideNull(oPreference["RequireRequest"], (long)0).ToString() + " ";
                    strSQL = strSQL + " ,NotifyExpenseReport = " + Utils.OverrideNull(oPreference["NotifyExpenseReport"], (long)0).ToString() + " ";
                    strSQL = strSQL + " ,GetRateFrom = " + Utils.OverrideNull(oPreference["GetRateFrom"], (long)4).ToString() + " ";
                    strSQL = strSQL + " ,GetMarkupFrom = " + Utils.OverrideNull(oPreference["GetMarkupFrom"], (long)3).ToString() + " ";
                    // The markup and commission values use the three-argument OverrideNull
                    // overload with a double default of 0.0, and the result is appended with
                    // ToString().
                    strSQL = strSQL + " ,ItemMarkup = " + Utils.OverrideNull(oPreference["ItemMarkup"], 0.0, 2).ToString() + " ";
                    strSQL = strSQL + " ,IOCommission = " + Utils.OverrideNull(oPreference["IOCommission"], 0.0, 2).ToString() + " ";
                    strSQL = strSQL + " ,BCCommission = " + Utils.OverrideNull(oPreference["BCCommission"], 0.0, 2).ToString() + " ";
                    strSQL = strSQL + " ,GetItemRate = " + Utils.OverrideNull(oPreference["GetItemRate"], (long)1).ToString() + " ";
                    strSQL = strSQL + " ,DefaultPrintPOType = " + Utils.OverrideNull(oPreference["DefaultPrintPOType"], (long)0).ToString() + " ";
                    strSQL = strSQL + " ,DefaultBCPOType = " + Utils.OverrideNull(oPreference["DefaultBCPOType"], (long)0).ToString() + " ";
                    strSQL = strSQL + " ,IOOrderDisplayMode = " + Utils.OverrideNull(oPreference["IOOrderDisplayMode"], (long)1).ToString() + " ";
                    strSQL = strSQL + " ,BCOrderDisplayMode = " + Utils.OverrideNull(oPreference["BCOrderDisplayMode"], (long)1).ToString() + " ";
                    // These six flags are always set to 1 here. InsertPrefAccounts later writes
                    // RequireItems and DefaultExpenseAccountFromItem from the record with a
                    // default of 0, so when both methods run, whichever runs last decides those
                    // two columns.
                    strSQL = strSQL + " ,UseItems = 1, RequireItems = 1, DefaultExpenseAccountFromItem = 1, EnableLogging = 1";
                    strSQL = strSQL + " ,UseTasks = 1 ";
                    strSQL = strSQL + " ,RequireTasks = 1 ";

                    strSQL = strSQL + " where CompanyKey = " + companyKey.ToString();

                    this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);

                    // Resolves the payment term by its description through an UPDATE ... FROM join
                    // with tPaymentTerms for the same company. If no term has that description, no
                    // row matches and PaymentTermsKey keeps its old value without any error.
                    strSQL = "Update tPreference ";
                    strSQL = strSQL + " set    PaymentTermsKey = b.PaymentTermsKey ";
                    strSQL = strSQL + " from   tPaymentTerms b (nolock) ";
                    strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                    strSQL = strSQL + " and    b.CompanyKey = " + companyKey.ToString();
                    // The default description "Net 30" only takes effect when a term with exactly
                    // that text exists for the company, for example one added earlier through
                    // InsertTerm.
                    strSQL = strSQL + " and    b.TermsDescription = '" + SqlText(Utils.OverrideNull(oPreference["TermsDescription"], "Net 30")) + "' ";

                    this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                }

                // The success line is appended only after every record has finished. An exception
                // skips it and appends the error line instead, so msbStatus shows exactly one of
                // the two.
                msbStatus.Append("<br>Loaded Preferences");
            }
            catch (Exception Exc)
            {
                // The exception text is appended without encoding after an HTML line break, so
                // msbStatus collects lines meant for display as markup.
                msbStatus.Append("<br>Preferences Error: ");
                msbStatus.Append(Exc.Message);
            }
        }

        /// <summary>
        /// Writes the general-ledger switches from each preference record, then maps each named
        /// account number to its GLAccountKey. It applies the same every-record-updates-one-row and
        /// catch-and-report rules as InsertPreferencesOld.
        /// </summary>
        protected void InsertPrefAccounts() {

            object[] oTablePreferences = null;

            oTablePreferences = (object[])this.tables["Preferences"];

            try
            {
                foreach (ASObject oPreference in oTablePreferences)
                {
                    string strSQL = "Update tPreference ";
                    // Each numeric value comes through as a string with a string default such as
                    // "0". SqlNumber rejects text that is not numeric before it reaches the
                    // statement, and that rejection throws into the catch below.
                    strSQL = strSQL + " set RequireGLAccounts = " + SqlNumber(Utils.OverrideNull(oPreference["RequireGLAccounts"], "0"));
                    strSQL = strSQL + " , PostToGL = " + SqlNumber(Utils.OverrideNull(oPreference["PostToGL"], "0"));
                    strSQL = strSQL + " , TrackWIP = " + SqlNumber(Utils.OverrideNull(oPreference["TrackWIP"], "0"));
                    // This overwrites the RequireItems = 1 and DefaultExpenseAccountFromItem = 1
                    // set by InsertPreferencesOld whenever this method runs after it, and a
                    // missing field writes 0.
                    strSQL = strSQL + " , RequireItems = " + SqlNumber(Utils.OverrideNull(oPreference["RequireItems"], "0"));
                    strSQL = strSQL + " , TrackQuantityOnHand = " + SqlNumber(Utils.OverrideNull(oPreference["TrackQuantityOnHand"], "0"));
                    strSQL = strSQL + " , DefaultExpenseAccountFromItem = " + SqlNumber(Utils.OverrideNull(oPreference["DefaultExpenseAccountFromItem"], "0"));
                    // GLClosedDate is added only when it is non-empty, so a blank or missing date
                    // leaves the stored date as it was instead of clearing it. The date text is
                    // sent as a quoted literal for SQL Server to convert.
                    if (!string.IsNullOrEmpty(Utils.OverrideNull(oPreference["GLClosedDate"], "")))
                        strSQL = strSQL + " , GLClosedDate = '" + SqlText(Utils.OverrideNull(oPreference["GLClosedDate"], "")) + "' ";

                    // FirstMonth is the one switch here whose default is "1" rather than "0".
                    strSQL = strSQL + " , FirstMonth = " + SqlNumber(Utils.OverrideNull(oPreference["FirstMonth"], "1"));
                    strSQL = strSQL + " , NextJournalNumber = " + SqlNumber(Utils.OverrideNull(oPreference["NextJournalNumber"], "0"));
                    strSQL = strSQL + " , PostSalesUsingDetail = " + SqlNumber(Utils.OverrideNull(oPreference["PostSalesUsingDetail"], "0"));
                    strSQL = strSQL + " , TrackOverUnder = " + SqlNumber(Utils.OverrideNull(oPreference["TrackOverUnder"], "0"));
                    // This statement runs before any account mapping, so if a switch value fails
                    // the SqlNumber check, none of the accounts below are mapped for that record.
                    strSQL = strSQL + " where CompanyKey = " + companyKey.ToString();

                    this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);

                    // Each account block reads an account number and, when it is non-empty, copies
                    // the GLAccountKey of the matching tGLAccount row for the same company. An
                    // empty or missing number skips the statement and leaves the stored key as it
                    // was.
                    string strAccountNumber = Utils.OverrideNull(oPreference["DefaultARAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.DefaultARAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        // The match is on the exact AccountNumber text. If no account matches, the
                        // join yields no rows and the key is left unchanged without any error. If
                        // several rows matched, SQL Server's UPDATE ... FROM would take the value
                        // from one of them.
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    // The sales, AP, expense and cash defaults repeat the AR pattern, each as its
                    // own statement, so one unmatched number does not stop the others.
                    strAccountNumber = Utils.OverrideNull(oPreference["DefaultSalesAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.DefaultSalesAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["DefaultAPAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.DefaultAPAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["DefaultExpenseAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.DefaultExpenseAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["DefaultCashAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.DefaultCashAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    // The write-off, advance billing, unapplied cash, unapplied payment and
                    // discount keys are filled the same way, one statement per column.
                    strAccountNumber = Utils.OverrideNull(oPreference["WriteOffAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WriteOffAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["AdvBillAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.AdvBillAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["UnappliedCashAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.UnappliedCashAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["UnappliedPaymentAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.UnappliedPaymentAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["DiscountAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.DiscountAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    // The WIP keys come in groups for labor, expense, media and voucher, and each
                    // is looked up on its own. Only the labor and expense groups have an income
                    // account, while media and voucher have only asset and write-off accounts.
                    strAccountNumber = Utils.OverrideNull(oPreference["WIPLaborAssetAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPLaborAssetAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["WIPLaborIncomeAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPLaborIncomeAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["WIPLaborWOAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPLaborWOAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["WIPExpenseAssetAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPExpenseAssetAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["WIPExpenseIncomeAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPExpenseIncomeAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["WIPExpenseWOAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPExpenseWOAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["WIPMediaAssetAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPMediaAssetAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["WIPMediaWOAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPMediaWOAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["WIPVoucherAssetAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPVoucherAssetAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["WIPVoucherWOAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.WIPVoucherWOAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    // The labor and expense over/under accounts map independently of the
                    // TrackOverUnder switch written above, so a number supplied here is stored
                    // whether that switch is 0 or 1.
                    strAccountNumber = Utils.OverrideNull(oPreference["LaborOverUnderAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.LaborOverUnderAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["ExpenseOverUnderAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.ExpenseOverUnderAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    // The two PO accrual accounts are the last mappings. After them the loop moves
                    // on to the next record, which runs all the statements again against the same
                    // company row.
                    strAccountNumber = Utils.OverrideNull(oPreference["POAccruedExpenseAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.POAccruedExpenseAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }

                    strAccountNumber = Utils.OverrideNull(oPreference["POPrebillAccrualAccountNumber"], "");
                    if (strAccountNumber.Length > 0)
                    {
                        strSQL = "Update tPreference ";
                        strSQL = strSQL + " set tPreference.POPrebillAccrualAccountKey = b.GLAccountKey ";
                        strSQL = strSQL + " from tGLAccount b (nolock) ";
                        strSQL = strSQL + " where tPreference.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.CompanyKey = " + companyKey.ToString();
                        strSQL = strSQL + " and b.AccountNumber = '" + SqlText(strAccountNumber) + "' ";

                        this.db.ExecNonQuery(System.Data.CommandType.Text, strSQL, true);
                    }
                }

                // This line is appended once after all records. An empty array skips the loop
                // entirely and still reports the accounts as loaded.
                msbStatus.Append("<br>Loaded Control Accounts");
            }
            catch (Exception Exc)
            {
                // Mappings completed before the failure stay in place, because the catch only
                // records the message.
                msbStatus.Append("<br>Control Accounts Error: ");
                msbStatus.Append(Exc.Message);
            }
        }

        

        /// <summary>
        /// Adds a payment term for the company only when sptPaymentTermsGetByDescription returns no
        /// row for that description, so calling it twice with "Net 30" creates one term.
        /// </summary>
        protected void InsertTerm(string sDescription, int iDueDays)
        {
            DataTable oData;
            // The db object keeps parameters between calls, so the list is cleared before the
            // lookup and again before the insert. Without the second clear, the lookup's
            // parameters would still be on the list when the insert runs.
            this.db.RemoveParameters(false);
            this.db.AddParameter("@CompanyKey", companyKey, 0, 0);
            this.db.AddParameter("@TermsDescription", Utils.OverrideBlank(sDescription, ""), 0, 0);
            oData = this.db.ExecuteDataTable("sptPaymentTermsGetByDescription");
            // Any returned row counts as present. The existing term's DueDays is not compared or
            // updated, so a second call with a different day count leaves the first value in
            // place.
            if (oData.Rows.Count == 0)
            {
                //' insert the record into the table
                this.db.RemoveParameters(false);
                this.db.AddParameter("@TermsDescription", SqlDbType.VarChar, 100, sDescription, 0, 0);
                this.db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0);
                this.db.AddParameter("@DueDays", SqlDbType.Int, 16, iDueDays, 0, 0);
                // The insert procedure reports the new key through this output parameter. This
                // method does not read it back.
                this.db.AddIdentity("@oIdentity");
                this.db.ExecNonQuery("sptPaymentTermsInsert");
            }
        }

        /// <summary>
        /// Adds an active check method for the company without looking for an existing one first,
        /// so this method alone does not stop repeated calls from adding rows with the same name.
        /// </summary>
        protected void InsertCheckMethod(string sCheckMethod)
        {
                this.db.RemoveParameters(false);
                this.db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0);
                this.db.AddParameter("@CheckMethod", SqlDbType.VarChar, 100, sCheckMethod, 0, 0);
                // Active is always 1, so every method added here starts enabled.
                this.db.AddParameter("@Active", 1, 0, 0);
                this.db.AddIdentity("@oIdentity");
                this.db.ExecNonQuery("sptCheckMethodInsert");
        }

        /// <summary>
        /// Adds a company type only when sptCompanyTypeGetByName finds none with that name for the
        /// company. It follows the same clear, look up, then insert order as InsertTerm.
        /// </summary>
        protected void InsertCompanyType(string sCompanyTypeName)
        {
            this.db.RemoveParameters(false);
            this.db.AddParameter("@CompanyKey", companyKey, 0, 0);
            this.db.AddParameter("@CompanyTypeName", Utils.OverrideBlank(sCompanyTypeName, ""), 0, 0);
            DataTable oData = this.db.ExecuteDataTable("sptCompanyTypeGetByName");
            if (oData.Rows.Count == 0)
            {
                //' insert the record into the table
                this.db.RemoveParameters(false);
                this.db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0);
                this.db.AddParameter("@CompanyTypeName", SqlDbType.VarChar, 50, sCompanyTypeName, 0, 0);
                this.db.AddIdentity("@oIdentity");
                this.db.ExecNonQuery("sptCompanyTypeInsert");
            }
        }

        /// <summary>
        /// Inserts a skill with null keywords and description and returns the new key. There is no
        /// lookup by name, so each call adds a new skill row.
        /// </summary>
        protected long InsertSkill(string sSkillName)
        {
                //' insert the record into the table
                this.db.RemoveParameters(false);
                this.db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0);
                this.db.AddParameter("@SkillName", SqlDbType.VarChar, 300, sSkillName, 0, 0);
                this.db.AddParameter("@Keywords", SqlDbType.VarChar, 300, System.DBNull.Value, 0, 0);
                this.db.AddParameter("@Description", SqlDbType.VarChar, 1000, System.DBNull.Value, 0, 0);
                this.db.AddIdentity("@oIdentity");
                this.db.ExecNonQuery("sptSkillInsert");
                // The key is read from the @oIdentity output after ExecNonQuery. It is the value
                // InsertSpecialty needs, so a skill must be inserted before any of its
                // specialties.
                return this.db.GetIdentity("@oIdentity");

        }

        /// <summary>
        /// Adds a specialty under the skill whose key is passed in. The specialty is tied to that
        /// skill rather than to companyKey, and like InsertSkill it inserts without checking for
        /// duplicates.
        /// </summary>
        protected void InsertSpecialty(long lSkillKey, string sSpecialityName)
        {
                //' insert the record into the table
                this.db.RemoveParameters(false);
                this.db.AddParameter("@SkillKey", SqlDbType.Int, 16, lSkillKey, 0, 0);
                this.db.AddParameter("@SpecialtyName", SqlDbType.VarChar, 300, sSpecialityName, 0, 0);
                this.db.AddParameter("@Keywords", SqlDbType.VarChar, 300, System.DBNull.Value, 0, 0);
                this.db.AddParameter("@Description", SqlDbType.VarChar, 1000, System.DBNull.Value, 0, 0);
                this.db.AddIdentity("@oIdentity");
                this.db.ExecNonQuery("sptSkillSpecialtyInsert");
        }

        /// <summary>
        /// Adds a calendar type with a color and display order only when sptCalendarTypeGetByName
        /// finds none with that name. An existing type keeps its own color and order.
        /// </summary>
        protected void InsertCalendarType(string sTypeName, string sTypeColor, int iDisplayOrder)
        {
            this.db.RemoveParameters(false);
            this.db.AddParameter("@CompanyKey", companyKey, 0, 0);
            this.db.AddParameter("@TypeName", Utils.OverrideBlank(sTypeName, ""), 0, 0);
            DataTable oData = this.db.ExecuteDataTable("sptCalendarTypeGetByName");
            // On insert, each value goes through Utils.DBValue before it is bound, while the
            // lookup above used Utils.OverrideBlank on the name.
            if (oData.Rows.Count == 0)
            {
                //' insert the record into the table
                this.db.RemoveParameters(false);
                this.db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0);
                this.db.AddParameter("@TypeName", SqlDbType.VarChar, 200, Utils.DBValue(sTypeName), 0, 0);
                this.db.AddParameter("@TypeColor", SqlDbType.VarChar, 50, Utils.DBValue(sTypeColor), 0, 0);
                this.db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, Utils.DBValue(iDisplayOrder), 0, 0);
                this.db.AddIdentity("@oIdentity");
                this.db.ExecNonQuery("sptCalendarTypeInsert");
            }
        }

        /// <summary>
        /// Adds a calendar resource for the company only when sptCalendarResourceGetByName finds
        /// none with that name, using the same clear, look up, then insert order as the other
        /// name-checked helpers.
        /// </summary>
        protected void InsertCalendarResource(string sResourceName)
        {
            this.db.RemoveParameters(false);
            this.db.AddParameter("@CompanyKey", companyKey, 0, 0);
            this.db.AddParameter("@ResourceName", Utils.OverrideBlank(sResourceName, ""), 0, 0);
            DataTable oData = this.db.ExecuteDataTable("sptCalendarResourceGetByName");
            if (oData.Rows.Count == 0)
            {
                //' insert the record into the table
                this.db.RemoveParameters(false);
                this.db.AddParameter("@ResourceName", SqlDbType.VarChar, 200, Utils.DBValue(sResourceName), 0, 0);
                this.db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0);
                this.db.AddIdentity("@oIdentity");
                this.db.ExecNonQuery("sptCalendarResourceInsert");
            }
        }       
    }
}
