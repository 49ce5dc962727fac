' Serves lookup lists for a remote client, one public method per lookup, all in the same shape.
' Each method calls initRequest first and stops there if it fails, then reads options from
' Me.parms and builds a SQL SELECT in the shared Me.sql field, always scoped to Me.companyKey.
' Most methods also filter on the search text, as an exact match when Me.validateInput is set and
' as a LIKE match otherwise. execQuery then runs Me.sql and setResponse builds the returned
' object, so those two calls must come last and in that order.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Data
Namespace CommonFunctions
Partial Public Class Lookup
	Inherits RemoteObjectHandler
	
	

    ''' <summary>
    ''' Lists change records for the company. When lookupMode is "lookupButtonClick" or the call is
    ''' a validation, every match is returned; any other call is capped at 25 rows, e.g. typing "v1"
    ''' returns up to 25 changes whose version number contains V1.
    ''' </summary>
    Public Function changeRequest(request As ASObject) As ASObject
        ' When initRequest returns False, Me.response is returned as it stands and no query is
        ' built or run.
        If Not Me.initRequest(request, True, False) Then
            Return Me.response
        End If

        Dim lookupMode As String = u.OverrideBlank(Me.parms.Item("lookupMode"))
        Dim clientKey As Long = u.OverrideBlank(Me.parms.Item("clientKey"), 0L, "")

        ' VB's Or is not short-circuit, so validateInput is read even when lookupMode already
        ' matches.
        If lookupMode = "lookupButtonClick" Or Me.validateInput Then
            Me.sql = "Select "
        Else
            Me.sql = "Select top 25 "
        End If

        Me.sql &= "cr.ChangeKey, cr.VersionNumber, c.CompanyName, c.CustomerID, " & _
            "cr.RequestedBy, cr.DateAdded, crd.ChangeName, cr.Subject "
        ' Left joins keep change rows that have no matching company or change definition; those
        ' columns come back null.
        Me.sql &= " from tChange cr (nolock) left join tCompany c (nolock) on cr.ClientKey = c.CompanyKey "
        Me.sql &= " left outer join tChangeDef crd (nolock) on cr.ChangeDefKey = crd.ChangeDefKey "
        Me.sql &= " Where cr.CompanyKey = " & Me.companyKey

        ' A blank or whitespace-only value adds no version filter in either branch, so every
        ' change for the company matches (still capped at 25 when not validating).
        If Me.validateInput Then
            If Me.value.Trim.Length > 0 Then
                Me.sql &= " AND UPPER(VersionNumber) = '" & dbSafeUpperValue & "' "
            End If
        Else
            If Me.value.Trim.Length > 0 Then
                Me.sql &= " AND UPPER(VersionNumber) like '%" & dbSafeUpperValue & "%' "
            End If
        End If
        ' clientKey of 0 or less means no client restriction.
        If clientKey > 0 Then
            Me.sql &= " AND cr.ClientKey = " & clientKey
        End If

        Me.sql &= " Order By VersionNumber"

        Me.execQuery()

        Return Me.setResponse()
    End Function

    Public Function salesTax(request As ASObject) As ASObject
        If Not Me.initRequest(request, True, False) Then
            Return Me.response
        End If

        ' activeOnly defaults to False here, so inactive tax codes are listed unless the caller
        ' asks otherwise.
        Dim activeOnly As Boolean = u.OverrideBlank(Me.parms.Item("activeOnly"), False, "")

        Me.sql = "Select st.SalesTaxKey, st.SalesTaxID, st.SalesTaxName, st.TaxRate FROM tSalesTax st (nolock)"
        Me.sql &= " WHERE st.CompanyKey=" & Me.companyKey
        

        If activeOnly Then
            Me.sql &= " AND st.Active = 1"
        End If
        If Me.validateInput Then
            Me.sql &= " AND UPPER(st.SalesTaxID) = '" & Me.dbSafeUpperValue & "'"
        Else
            ' The parentheses keep the OR inside the search filter; without them, rows matching on
            ' name would escape the CompanyKey and Active conditions.
            Me.sql &= " AND (UPPER(st.SalesTaxID) LIKE '%" & Me.dbSafeUpperValue & "%' or UPPER(st.SalesTaxName) LIKE '%" & Me.dbSafeUpperValue & "%')"
        End If
        ' ISNULL maps a null region key to 0, so rows with no region key are kept and only rows
        ' with a nonzero key are dropped.
        Me.sql &= " AND ISNULL(st.AvalaraRegionKey,0) = 0"
        Me.sql &= " Order By st.SalesTaxID"

        Me.execQuery()

        Return Me.setResponse()

    End Function

    ''' <summary>
    ''' Ignores the search value entirely and returns every standard text of the requested type,
    ''' optionally only active ones.
    ''' </summary>
    Public Function standardText(request As ASObject) As ASObject

        ' index: 1, name: StandardTextKey,
        ' index: 2, name: TextName
        If Not Me.initRequest(request, True, False) Then
            Return Me.response
        End If

        Dim textType As String = u.OverrideBlank(Me.parms.Item("textType"), "")
        Dim activeOnly As Boolean = u.OverrideBlank(Me.parms.Item("activeOnly"), False, "")

        Me.sql = "SELECT StandardTextKey, TextName FROM tStandardText (nolock) "
        Me.sql &= " Where CompanyKey = " & Me.companyKey
        ' textType is passed through u.SQLEscape before it is placed inside the quotes.
        Me.sql &= " and Type = '" & u.SQLEscape(textType) & "'"
        If activeOnly Then
            Me.sql &= " AND Active = 1"
        End If
        Me.sql &= " Order By TextName"

        Me.execQuery()

        Return Me.setResponse()

    End Function

    ' index: 1, name: WriteOffReasonKey
    ' index: 2, name: ReasonName
    ' ----------------------------------------------------------------
    Public Function writeOffReason(request As ASObject) As ASObject
        ' The active filter is built as a string first so it can be appended right after the
        ' CompanyKey condition.
        If Not Me.initRequest(request, True, False) Then
            Return Me.response
        End If

        Dim activeOnly As Boolean = u.OverrideBlank(Me.parms.Item("activeOnly"), False, "")
        Dim activeFilter As String

        If activeOnly Then
            activeFilter = " AND Active = 1"
        Else
            activeFilter = ""
        End If

        Me.sql = "SELECT WriteOffReasonKey, ReasonName FROM tWriteOffReason WHERE CompanyKey = " & Me.companyKey & activeFilter

        If Me.validateInput Then
            Me.sql &= " AND UPPER(ReasonName) = '" & Me.dbSafeUpperValue & "'"
        Else
            Me.sql &= " AND UPPER(ReasonName) LIKE '%" & Me.dbSafeUpperValue & "%'"
        End If

        Me.sql &= " ORDER BY ReasonName"

        Me.execQuery()

        Return Me.setResponse()

    End Function
    ' =================================================================
    ' index: 1, name: TeamKey
    ' index: 2, name: TeamName
    ' -----------------------------------------------------------------
    Public Function team(request As ASObject) As ASObject
        ' Same pattern as writeOffReason: optional Active filter, then exact or LIKE match on the
        ' team name.
        If Not Me.initRequest(request, True, False) Then
            Return Me.response
        End If

        Dim activeOnly As Boolean = u.OverrideBlank(Me.parms.Item("activeOnly"), False, "")
        Dim searchMode As String = u.OverrideBlank(Me.parms.Item("searchMode"), "reports") ' reports or commissions

        Me.sql = "SELECT t.TeamKey, t.TeamName " &
            "FROM tTeam t (nolock) WHERE t.CompanyKey = " & Me.companyKey

        If activeOnly Then
            Me.sql &= " AND t.Active = 1"
        End If

        If Me.validateInput Then
            Me.sql &= " AND UPPER(t.TeamName) = '" & Me.dbSafeUpperValue & "'"
        Else
            Me.sql &= " AND UPPER(t.TeamName) LIKE '%" & Me.dbSafeUpperValue & "%'"
        End If
        Me.sql &= " Order By t.TeamName"

        Me.execQuery()

        Return Me.setResponse()

    End Function

    ''' <summary>
    ''' Lists GL accounts with display, banking and payment-file columns, filtered by account type
    ''' range, active flag, journal-entry flag, delivery option and parent status, then by the
    ''' search text and GL company access.
    ''' </summary>
    Public Function glAccount(request As ASObject) As ASObject
        If Not Me.initRequest(request, True, False) Then
            Return Me.response
        End If

        ' Unlike the other lookups, activeOnly defaults to True here.
        Dim activeOnly As Boolean = u.OverrideBlank(Me.parms.Item("activeOnly"), True, "")
        Dim glCompanyKey As Long = u.OverrideBlank(Me.parms.Item("glCompanyKey"), 0L, "")
        Dim searchMode As String = u.OverrideBlank(Me.parms.Item("searchMode"), "reports") ' reports or commissions
        Dim acctNumber As String = u.OverrideBlank(Me.parms.Item("AccountNumber"), "")
        Dim acctType As Integer = u.OverrideBlank(Me.parms.Item("accountType"), 0L, "")
        ' The default of -1 means no delivery option filter; any value of 0 or more filters on
        ' CCDeliveryOption equal to it.
        Dim delOption As Integer = u.OverrideBlank(Me.parms.Item("deliveryOption"), -1L, "")

        Dim acctGroup As Integer = u.OverrideBlank(Me.parms.Item("accountGroup"), 0L, "")

        Dim filterJournalEntries As Boolean = u.OverrideBlank(Me.parms.Item("filterJournalEntries"), False, "")
        Dim includeRollup As Integer = u.OverrideBlank(Me.parms.Item("includeRollup"), 1L, "")
        Dim parentsOnly As Boolean = u.OverrideBlank(Me.parms.Item("parentsOnly"), False, "")
        Dim sAccountTypeBegin As Short = 0
        Dim sAccountTypeEnd As Short = 0

        ' choose the account type range based on the requested account group
        Select Case acctGroup
            Case 1 ' showAll
                sAccountTypeBegin = 0
                sAccountTypeEnd = 0
            Case 2 ' cash
                sAccountTypeBegin = 10
                sAccountTypeEnd = 10		' Bank
            Case 3 ' Asset
                sAccountTypeBegin = 11
                sAccountTypeEnd = 11		'   AR
            Case 4 ' Liability
                sAccountTypeBegin = 20
                sAccountTypeEnd = 20		'   AP
            Case 5 ' allLiability
                sAccountTypeBegin = 20
                sAccountTypeEnd = 22		'   AP, Current Liability, Long Term Liabilities
            Case 6   'Equity
                sAccountTypeBegin = 30
                sAccountTypeEnd = 32		'   All Equity
            Case 7 'Income
                sAccountTypeBegin = 40
                sAccountTypeEnd = 41		'   Income and Other Income
            Case 8   'Expense
                sAccountTypeBegin = 50
                sAccountTypeEnd = 52		'   COGS-Expense and Other Expense
            Case 9 ' bank and credit, current asset, long term asset
                sAccountTypeBegin = 10
                sAccountTypeEnd = 14		' Bank through Other Asset
        End Select

        ' A specific account type overrides the group range, e.g. acctType 13 sets both bounds to
        ' 13.
        If acctType > 0 Then
            sAccountTypeBegin = acctType
            sAccountTypeEnd = acctType
        End If


        Me.sql = "SELECT gla.GLAccountKey, gla.AccountNumber, gla.ParentAccountKey, ISNULL(gla.AccountName, '') AS AccountName, MultiCompanyPayments, NextCheckNumber, DefaultCheckFormatKey, FIName, BankAccountNumber, BankRoutingNumber, cf.FormatName " & vbCrLf
        Me.sql &= ",gla.AccountNumber + ' - '  + ISNULL(gla.AccountName, '') AS FormattedAccount " & vbCrLf
        ' Only income types 40 and 41 get a formatted sales label; every other account gets an
        ' empty string.
        Me.sql &= ", CASE  When gla.AccountType in (40, 41) then gla.AccountNumber + '-' + ISNULL(gla.AccountName, '')  ELSE '' END as FormattedSalesAccount " & vbCrLf
        Me.sql &= ", gla.DisplayLevel as push " & vbCrLf
        ' disabled and Selectable both come from Rollup: Rollup 2 gives disabled 1 and Selectable
        ' 0, Rollup 0 gives 0 and 1, while a null Rollup gives 0 for both, since null fails both
        ' the > test and the WHEN 0 test.
        Me.sql &= ", CASE  When gla.Rollup > 0 then 1 ELSE 0 END as disabled " & vbCrLf
        ' The CASE has no ELSE, so an account type code not listed here yields a null
        ' AccountTypeName.
        Me.sql &= " ,Case gla.AccountType" & vbCrLf
        Me.sql &= " When 10 then 'Bank'" & vbCrLf
        Me.sql &= " When 11 then 'Accounts Receivable'" & vbCrLf
        Me.sql &= " When 12 then 'Current Asset'" & vbCrLf
        Me.sql &= " When 13 then 'Fixed Asset'" & vbCrLf
        Me.sql &= " When 14 then 'Other Asset'" & vbCrLf
        Me.sql &= " When 20 then 'Accounts Payable'" & vbCrLf
        Me.sql &= " When 21 then 'Current Liability'" & vbCrLf
        Me.sql &= " When 22 then 'Long Term Liability'" & vbCrLf
        Me.sql &= " When 23 then 'Credit Card'" & vbCrLf
        Me.sql &= " When 30 then 'Equity Does Not Close'" & vbCrLf
        Me.sql &= " When 31 then 'Equity Closes'" & vbCrLf
        Me.sql &= " When 32 then 'Retained Earnings'" & vbCrLf
        Me.sql &= " When 40 then 'Income'" & vbCrLf
        Me.sql &= " When 41 then 'Other Income'" & vbCrLf
        Me.sql &= " When 50 then 'COGS'" & vbCrLf
        Me.sql &= " When 51 then 'Expenses'" & vbCrLf
        Me.sql &= " When 52 then 'Other Expenses'" & vbCrLf
        Me.sql &= " end as AccountTypeName," & vbCrLf
        Me.sql &= " gla.DisplayLevel," & vbCrLf
        Me.sql &= " gla.CurrencyID," & vbCrLf
        Me.sql &= " CASE gla.Rollup WHEN 0 THEN 1 ELSE 0 END AS Selectable," & vbCrLf
        Me.sql &= " gla.PAINEnabled," & vbCrLf
        Me.sql &= " gla.BIC," & vbCrLf
        Me.sql &= " gla.IBAN," & vbCrLf
        Me.sql &= " gla.CountryCode, " & vbCrLf
        Me.sql &= " gla.ACHEnabled, " & vbCrLf
        Me.sql &= " gla.ACHID," & vbCrLf
        Me.sql &= " gla.ACHAllCaps," & vbCrLf
        Me.sql &= " gla.ACHUnbalanced," & vbCrLf
        Me.sql &= " gla.ACHStandardFileName," & vbCrLf
        Me.sql &= " gla.ACHUseCompanyIDAsOrigin," & vbCrLf
        Me.sql &= " gla.ACHLeftAlignIDNumbers," & vbCrLf
        Me.sql &= " gla.ACHDoNotUseFileReference," & vbCrLf
        Me.sql &= " gla.ACHAlternateFileOriginID," & vbCrLf
        Me.sql &= " gla.ACHSaturdayBusiness," & vbCrLf
        Me.sql &= " gla.ACHCompanyDiscretionaryData," & vbCrLf
        Me.sql &= " gla.AlternatePayerName," & vbCrLf
        Me.sql &= " gla.ABAEnabled," & vbCrLf
        Me.sql &= " gla.ABAUserID," & vbCrLf
        Me.sql &= " gla.ABABankAbv," & vbCrLf
        Me.sql &= " gla.ABACompanyName" & vbCrLf
        Me.sql &= " FROM tGLAccount gla (nolock)" & vbCrLf
        Me.sql &= " LEFT OUTER JOIN tCheckFormat cf (nolock) ON cf.CheckFormatKey = gla.DefaultCheckFormatKey" & vbCrLf
        Me.sql &= " WHERE gla.CompanyKey = " & companyKey & vbCrLf

        If activeOnly Then
            Me.sql &= " and gla.Active = 1 " & vbCrLf
        End If

        If filterJournalEntries Then
            Me.sql &= " and isnull(gla.NoJournalEntries, 0) = 0 " & vbCrLf
        End If

        ' Each bound is added on its own, so either side can be open when its value is 0.
        If sAccountTypeBegin > 0 Then
            Me.sql &= " and gla.AccountType >= " & sAccountTypeBegin & vbCrLf
        End If
        If delOption >= 0 Then
            Me.sql &= " and gla.CCDeliveryOption = " & delOption & vbCrLf
        End If
        If sAccountTypeEnd > 0 Then
            Me.sql &= " and gla.AccountType <= " & sAccountTypeEnd & vbCrLf
        End If
        ' Only Rollup exactly 1 counts as a parent here; null Rollup is treated as 0 and excluded.
        If parentsOnly Then
            Me.sql &= " and isnull(gla.Rollup, 0)  = 1 " & vbCrLf
        End If

        ' Account numbers match on prefix and names on substring; the surrounding parentheses keep
        ' the OR from bypassing the earlier conditions.
        Me.sql &= " and ( "
        Me.sql &= " UPPER(gla.AccountNumber) like '" & Me.dbSafeUpperValue & "%' " & vbCrLf
        Me.sql &= "  Or "
        Me.sql &= " UPPER(gla.AccountName) like '%" & Me.dbSafeUpperValue & "%' " & vbCrLf
        Me.sql &= " ) " & vbCrLf

        ' searchMode defaults to "reports". In that mode an account restricted to GL companies is
        ' shown only if it is granted to a GL company the current user can access, narrowed to
        ' glCompanyKey when one is given. Any other mode skips the user check and requires a grant
        ' to glCompanyKey itself; with glCompanyKey 0 that matches only grants stored under key 0.
        Select Case searchMode
            Case "reports"
                Me.sql &= " And   (isnull(gla.RestrictToGLCompany, 0) = 0" & vbCrLf
                Me.sql &= "         Or" & vbCrLf
                Me.sql &= "        gla.GLAccountKey in (" & vbCrLf
                Me.sql &= "              select glca.EntityKey " & vbCrLf
                Me.sql &= "              from tGLCompanyAccess glca (nolock) " & vbCrLf
                Me.sql &= "                   inner join tUserGLCompanyAccess uglca (nolock) on glca.GLCompanyKey = uglca.GLCompanyKey " & vbCrLf
                Me.sql &= "              where glca.Entity = 'tGLAccount' " & vbCrLf
                Me.sql &= "              and  uglca.UserKey = " & userKey & vbCrLf
                If glCompanyKey > 0 Then
                    Me.sql &= "          and glca.GLCompanyKey = " & glCompanyKey & vbCrLf
                End If
                Me.sql &= "              ) " & vbCrLf
                Me.sql &= "        ) " & vbCrLf
                Me.sql &= " ORDER BY gla.DisplayOrder " & vbCrLf
            Case Else
                Me.sql &= " And   (isnull(gla.RestrictToGLCompany, 0) = 0" & vbCrLf
                Me.sql &= "         Or" & vbCrLf
                Me.sql &= "        gla.GLAccountKey in (" & vbCrLf
                Me.sql &= "              select glca.EntityKey " & vbCrLf
                Me.sql &= "              from tGLCompanyAccess glca (nolock) " & vbCrLf
                Me.sql &= "              where glca.Entity = 'tGLAccount' " & vbCrLf
                Me.sql &= "          and glca.GLCompanyKey = " & glCompanyKey & vbCrLf
                Me.sql &= "              ) " & vbCrLf
                Me.sql &= "        ) " & vbCrLf
                Me.sql &= " ORDER BY gla.DisplayOrder " & vbCrLf
        End Select ' select case search mode

        execQuery()

        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Builds an IN condition on c.CompanyKey from the listed vendor keys. The leading 0 keeps the
    ''' list non-empty, so an empty ArrayList gives "c.CompanyKey IN (0)" and [5, 9] gives
    ''' "c.CompanyKey IN (0, 5, 9)". Each element must convert to Long, or the loop throws at
    ''' runtime.
    ''' </summary>
    Private Function restrictCompanyMediaVendors(al As ArrayList) As String
        '   wraps the passed array of vendor keys in the proper format for the IN operator.
        Dim sb As String

        sb = "c.CompanyKey IN (0"
        For Each e As Long In al
            sb &= ", " & e.ToString()
        Next
        sb &= ")"
        Return sb

    End Function

    ''' <summary>
    ''' Returns timeline segments with an extra placeholder row of key 0, a single-space name and a
    ''' null color, so the client can offer a blank choice.
    ''' </summary>
    Public Function timelineSegment(request As ASObject) As ASObject
        If Not Me.initRequest(request, True, False) Then
            Return Me.response
        End If

        ' The local copy shadows the field with the same value; the query below uses this local.
        Dim companyKey As Long = Me.companyKey

        ' The WHERE and search filters bind only to the second SELECT of the UNION ALL, so the
        ' placeholder row is returned on every call, even when no segment matches. The ORDER BY
        ' applies to the combined rows.
        Me.sql = "SELECT 0 AS TimelineSegmentKey, ' ' AS SegmentName, NULL AS SegmentColor UNION ALL " &
            "SELECT TimelineSegmentKey, SegmentName, SegmentColor FROM tTimelineSegment (nolock) WHERE CompanyKey = " & companyKey

        If Me.validateInput Then
            Me.sql &= " AND UPPER(SegmentName) = '" & Me.dbSafeUpperValue & "'"
        Else
            Me.sql &= " AND UPPER(SegmentName) LIKE '%" & Me.dbSafeUpperValue & "%'"
        End If

        Me.sql &= " Order By SegmentName"

        execQuery()

        Return Me.setResponse()
    End Function

End Class
End Namespace
