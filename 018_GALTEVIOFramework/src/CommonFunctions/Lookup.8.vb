' Builds and runs the lookup queries for vendors, vouchers and invoices, each a member of the
' Lookup handler that takes an ASObject request. Each method calls initRequest, reads its options
' from parms, and assembles SQL text in the shared sql field. It then calls execQuery and returns
' setResponse, so the query passes between these steps only through that field. Free-text
' filtering uses dbSafeUpperValue: an exact match when validateInput is set, and a contains match
' otherwise. When restrictToGLCompany() is true, the queries join GL company access tables to
' limit rows by GL company.
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.Mail
Imports com.TheSilentGroup.Fluorine

Namespace CommonFunctions

  Partial Public Class Lookup
    Inherits RemoteObjectHandler

    ' Class local variables

    Public Function vendor(ByVal request As ASObject) As ASObject

      ' Returns early when initRequest returns False, handing back the response field as it stands
      ' without building any query.
      If Not initRequest(request) Then Return response

      ' Reads the vendor options from parms; glCompanyKey and companyMediaKey are compared with 0
      ' below, so a value of 0 skips those restrictions in most branches.
      Dim activeOnly As Boolean = u.OverrideBlank(parms.Item("activeOnly"), True, "")
      Dim glCompanyKey As Int64 = u.OverrideBlank(parms.Item("glCompanyKey"), 0, "")
      Dim companyMediaKey As Int64 = u.OverrideBlank(parms.Item("companyMediaKey"), 0, "")
      Dim searchMode As String = u.OverrideBlank(parms.Item("searchMode"), "reports")
      Dim restrictSearchToLabelField As Boolean = u.OverrideBlank(parms.Item("restrictSearchToLabelField"), False, "")
      Dim setIDField As String = u.OverrideBlank(parms.Item("setIDField"), "Name")

      ' Holds the vendor keys tied to one company media record; it is filled and used only when
      ' companyMediaKey is positive.
      Dim listOfCompanyKey As ArrayList = New ArrayList

      If companyMediaKey > 0 Then
        ' The first key is the VendorKey on the tCompanyMedia row itself; when no row matches,
        ' nothing is added from this query.
        sql = "SELECT VendorKey FROM tCompanyMedia (nolock) WHERE CompanyMediaKey = " & companyMediaKey
        d.RemoveParameters(False)
        Dim cmRow As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
        If cmRow IsNot Nothing Then
          listOfCompanyKey.Add(u.OverrideNull(cmRow.Item("VendorKey"), 0))
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyMediaKey", companyMediaKey, 0, 0)
        ' Adds the CompanyKey of each row returned by sptCompanyMediaVendorGet, so the list can
        ' hold the media's own vendor and its other vendors, possibly with repeats.
        Dim cmVendors As DataView = d.ExecuteDataView("sptCompanyMediaVendorGet")
        If d.Populated Then
          For Each row As DataRowView In cmVendors
            listOfCompanyKey.Add(u.OverrideNull(row.Item("CompanyKey"), 0))
          Next
        End If
      End If

      ' Three query shapes follow. The first two apply only when restrictToGLCompany() returns
      ' True, and each ends in a Return, so the last shape runs only without that restriction.
      ' When searchMode is not "reports", the empty first branch does nothing and control falls to
      ' the second shape below.
      If restrictToGLCompany() Then

        '  0-------------------0-------------------0-------------------0
        '  
        '  The second most complicated query:
        '   Add a check against tUserGLCompanyAccess, so that the user will not see stuff in the wrong GLCompany
        '    
        '  0-------------------0-------------------0-------------------0

        If searchMode <> "reports" Then

          '  0-------------------0-------------------0-------------------0
          '  Search mode used for edit field dropdowns (not saved search)
          '   "match all" used for data consistancy lookup 
          '  0-------------------0-------------------0-------------------0

        Else

          '  0-------------------0-------------------0-------------------0
          '  Search mode used for saved searches (defaults to reports)
          '   "match all" used for data consistancy lookup 
          '  0-------------------0-------------------0-------------------0

          sql = "SELECT DISTINCT c.CompanyKey, c.CompanyName, c.VendorID, gla.AccountNumber AS ExpenseAccountNumber, gla.AccountName AS ExpenseAccountName, " &
            "gla.GLAccountKey AS ExpenseAccountKey " &
            " FROM tCompany c (nolock) " &
                "INNER JOIN tGLCompanyAccess glca (nolock) on c.CompanyKey = glca.EntityKey AND glca.Entity = 'tCompany'  " &
                "INNER JOIN tUserGLCompanyAccess uglca (nolock) on glca.GLCompanyKey = uglca.GLCompanyKey " &
                "LEFT OUTER JOIN tGLAccount gla (nolock) on ISNULL(c.DefaultExpenseAccountKey,0) = gla.GLAccountKey " &
            " WHERE c.OwnerCompanyKey = " & companyKey & " AND c.Vendor = 1 " &
                " AND uglca.UserKey = " & userKey

          '  Restrict to a specific Company_GLCompany combination
          If glCompanyKey > 0 Then sql &= " AND glca.GLCompanyKey = " & glCompanyKey

          ' The joins to the access tables can yield a company once per GL company it is open to,
          ' which is why the SELECT uses DISTINCT. With validateInput the upper-cased column must
          ' equal the value; otherwise the value need only appear inside it. Unlike voucher and
          ' invoice, no length check guards this filter, so it is always appended.
          If validateInput Then

            ' IIf chooses the column: setIDField "Name" compares CompanyName, and any other value
            ' compares VendorID. For example, value ACME with "Name" gives UPPER(c.CompanyName) =
            ' 'ACME'.
            If restrictSearchToLabelField Then
              sql &= " AND UPPER(c." & IIf(setIDField = "Name", "CompanyName", "VendorID") & ") = '" & dbSafeUpperValue & "'"
            Else
              ' the report server makes a VendorNumber field and convets everything in the returned search criteria to VendorNumber in the lookup
              sql &= " AND (UPPER(c.VendorID) = '" & dbSafeUpperValue & "' OR UPPER(c.CompanyName) = '" & dbSafeUpperValue & "')"
            End If

          Else

            If restrictSearchToLabelField Then
              sql &= " AND UPPER(c." & IIf(setIDField = "Name", "CompanyName", "VendorID") & ") LIKE '%" & dbSafeUpperValue & "%'"
            Else
              ' Both sides are upper-cased, so the value ACM matches VendorID ACM01 or CompanyName
              ' Acme Corp.
              sql &= " AND (UPPER(c.VendorID) LIKE '%" & dbSafeUpperValue & "%' OR UPPER(c.CompanyName) LIKE '%" & dbSafeUpperValue & "%')"
            End If

          End If

          ' Added on top of c.Vendor = 1, so inactive vendors drop out only when activeOnly is
          ' set.
          If activeOnly Then
            sql &= " AND c.ActiveVendor = 1 "
          End If

          ' The text from restrictCompanyMediaVendors is placed straight after AND, so it has to
          ' be a complete condition over the collected keys.
          If companyMediaKey > 0 Then
            sql = sql & " AND " & restrictCompanyMediaVendors(listOfCompanyKey)
          End If

          sql &= " ORDER BY c.VendorID, c.CompanyName"
          ' execQuery is given no arguments, so the query reaches it through the sql field; the
          ' Return that follows keeps the later shapes from being built.
          execQuery()

          Return setResponse()

        End If

        '  0-------------------0-------------------0-------------------0
        '  
        '  The complicated query:
        '   Add a check against tUserGLCompanyAccess, so that the user will not see stuff in the wrong GLCompany
        '    
        '  0-------------------0-------------------0-------------------0

        sql = "SELECT DISTINCT c.CompanyKey, c.CompanyName, c.VendorID, gla.AccountNumber AS ExpenseAccountNumber, gla.AccountName AS ExpenseAccountName, " &
          "gla.GLAccountKey AS ExpenseAccountKey " &
          " FROM tCompany c (nolock) " &
             "INNER JOIN tGLCompanyAccess glca (nolock) on c.CompanyKey = glca.EntityKey AND glca.Entity = 'tCompany'  " &
             "LEFT OUTER JOIN tGLAccount gla (nolock) on ISNULL(c.DefaultExpenseAccountKey,0) = gla.GLAccountKey " &
          " WHERE c.OwnerCompanyKey = " & companyKey & " AND c.Vendor = 1 " &
            " AND glca.GLCompanyKey = " & glCompanyKey

        ' This shape is reached for non-reports search modes. It has no user access join and
        ' always filters on glCompanyKey, even when that is 0, so with no key given only companies
        ' whose access rows carry GL company 0 are returned.
        If validateInput Then

          If restrictSearchToLabelField Then
            sql &= " AND UPPER(c." & IIf(setIDField = "Name", "CompanyName", "VendorID") & ") = '" & dbSafeUpperValue & "'"
          Else
            ' the report server makes a VendorNumber field and convets everything in the returned search criteria to VendorNumber in the lookup
            sql &= " AND (UPPER(c.VendorID) = '" & dbSafeUpperValue & "' OR UPPER(c.CompanyName) = '" & dbSafeUpperValue & "')"
          End If

        Else

          If restrictSearchToLabelField Then
            sql &= " AND UPPER(c." & IIf(setIDField = "Name", "CompanyName", "VendorID") & ") LIKE '%" & dbSafeUpperValue & "%'"
          Else
            sql &= " AND (UPPER(c.VendorID) LIKE '%" & dbSafeUpperValue & "%' OR UPPER(c.CompanyName) LIKE '%" & dbSafeUpperValue & "%')"
          End If

        End If

        If activeOnly Then
          sql &= " AND c.ActiveVendor = 1 "
        End If

        ' Same company media restriction as in the reports shape, applied before ORDER BY so the
        ' clause stays valid.
        If companyMediaKey > 0 Then
          sql = sql & " AND " & restrictCompanyMediaVendors(listOfCompanyKey)
        End If

        sql &= " ORDER BY c.VendorID, c.CompanyName"
        execQuery()

        Return setResponse()

      End If

      ' Used when there is no GL company restriction: no access tables are joined, so glCompanyKey
      ' is ignored and the only scope is the owner company. The LEFT OUTER JOIN keeps vendors
      ' without a default expense account, with nulls in the Expense columns; a null default is
      ' compared as 0.
      sql = "SELECT DISTINCT c.CompanyKey, c.CompanyName, c.VendorID, gla.AccountNumber AS ExpenseAccountNumber, gla.AccountName AS ExpenseAccountName, " &
        "gla.GLAccountKey AS ExpenseAccountKey " &
        " FROM tCompany c (nolock) " &
        "LEFT OUTER JOIN tGLAccount gla (nolock) on ISNULL(c.DefaultExpenseAccountKey,0) = gla.GLAccountKey " &
        " WHERE c.OwnerCompanyKey = " & companyKey & " AND c.Vendor = 1"

      ' The same exact-or-contains choice as the GL-restricted shapes, again with no guard for an
      ' empty value.
      If validateInput Then

        If restrictSearchToLabelField Then
          sql &= " AND UPPER(c." & IIf(setIDField = "Name", "CompanyName", "VendorID") & ") = '" & dbSafeUpperValue & "'"
        Else
          ' the report server makes a VendorNumber field and convets everything in the returned search criteria to VendorNumber in the lookup
          sql &= " AND (UPPER(c.VendorID) = '" & dbSafeUpperValue & "' OR UPPER(c.CompanyName) = '" & dbSafeUpperValue & "')"
        End If

      Else

        If restrictSearchToLabelField Then
          sql &= " AND UPPER(c." & IIf(setIDField = "Name", "CompanyName", "VendorID") & ") LIKE '%" & dbSafeUpperValue & "%'"
        Else
          sql &= " AND (UPPER(c.VendorID) LIKE '%" & dbSafeUpperValue & "%' OR UPPER(c.CompanyName) LIKE '%" & dbSafeUpperValue & "%')"
        End If

      End If

      If activeOnly Then
        sql &= " AND c.ActiveVendor = 1 "
      End If

      If companyMediaKey > 0 Then
        sql = sql & " AND " & restrictCompanyMediaVendors(listOfCompanyKey)
      End If

      sql &= " ORDER BY c.VendorID, c.CompanyName"
      execQuery()

      Return setResponse()

    End Function

    Public Function voucher(ByVal request As ASObject) As ASObject

      ' Returns early when initRequest returns False, exactly as vendor does.
      If Not initRequest(request) Then Return response

      Dim vendorKey As Int64 = u.OverrideBlank(parms.Item("vendorKey"), 0, "")
      Dim searchMode As String = u.OverrideBlank(parms.Item("searchMode"), "reports")
      Dim glCompanyKey As Int64 = u.OverrideBlank(parms.Item("glCompanyKey"), 0, "")

      Dim useGLCheck As Boolean = False

      ' And does not short-circuit, so restrictToGLCompany() is called even when searchMode is not
      ' "reports"; the GL check applies only to the reports mode.
      If restrictToGLCompany() And searchMode = "reports" Then useGLCheck = True

      If useGLCheck Then

        ' The text is appended with &= to sql. DISTINCT guards against the tUserGLCompanyAccess
        ' join returning a voucher more than once.
        sql &= "select distinct v.VoucherKey, v.InvoiceNumber, v.InvoiceDate, VendorID, CompanyName, " & vbCrLf &
          "  ISNULL(v.VoucherTotal, 0) As  VoucherTotal, " & vbCrLf &
          "  ISNULL(v.VoucherTotal, 0) - ISNULL(v.AmountPaid, 0) As AmountOpen " & vbCrLf &
          " from tVoucher v (nolock) " & vbCrLf &
          " inner join tUserGLCompanyAccess uglca (nolock) on v.GLCompanyKey = uglca.GLCompanyKey " & vbCrLf &
          " inner join tCompany c (nolock) on v.VendorKey = c.CompanyKey" & vbCrLf &
          " Where v.CompanyKey = " & companyKey & vbCrLf

        If vendorKey > 0 Then
          sql &= " and v.VendorKey = " & vendorKey & vbCrLf
        End If

        'You can't edit a voucher that was created on the credit card. 
        sql &= " and isnull(v.CreditCard, 0) = 0 " & vbCrLf

        ' Here only a positive open amount passes, while the other branch keeps any non-zero one.
        ' For example, total -20 and paid 0 gives -20, which is kept only there; total 500 and
        ' paid 500 gives 0, which is dropped in both.
        sql &= " AND ISNULL(v.VoucherTotal, 0) - ISNULL(v.AmountPaid, 0) > 0 " & vbCrLf

        sql &= " and uglca.UserKey = " & userKey & vbCrLf
        ' Always added in this branch, so glCompanyKey 0 returns only vouchers whose GL company is
        ' null or 0.
        sql &= " and ISNULL(v.GLCompanyKey, 0) = " & glCompanyKey & vbCrLf

        ' An empty search value adds no InvoiceNumber filter, leaving all open vouchers for the
        ' company and vendor.
        If dbSafeUpperValue.Length > 0 Then
          If validateInput Then
            sql &= " AND UPPER(v.InvoiceNumber) = '" & dbSafeUpperValue & "' " & vbCrLf
          Else
            sql &= " AND UPPER(v.InvoiceNumber) like '%" & dbSafeUpperValue & "%' " & vbCrLf
          End If

        End If
        sql &= " order by v.InvoiceNumber" & vbCrLf
      Else
        sql &= "select v.VoucherKey, v.InvoiceNumber, v.InvoiceDate, VendorID, CompanyName, " & vbCrLf &
          "  ISNULL(v.VoucherTotal, 0) As  VoucherTotal, " & vbCrLf &
          "  ISNULL(v.VoucherTotal, 0) - ISNULL(v.AmountPaid, 0) As AmountOpen " & vbCrLf &
          " from tVoucher v (nolock) " & vbCrLf &
          " inner join tCompany c (nolock) on v.VendorKey = c.CompanyKey" &
          " Where v.CompanyKey = " & companyKey & vbCrLf
        If vendorKey > 0 Then
          sql &= " and v.VendorKey = " & vendorKey & vbCrLf
        End If
        'You can't edit a voucher that was created on the credit card. 
        sql &= " and isnull(v.CreditCard, 0) = 0 " & vbCrLf
        ' Keeps vouchers with any non-zero open amount, including negative ones.
        sql &= " AND ISNULL(v.VoucherTotal, 0) - ISNULL(v.AmountPaid, 0) <> 0 " & vbCrLf

        ' Outside the GL check, a GL company filter applies only when a positive key is passed.
        If glCompanyKey > 0 Then
          sql &= " and ISNULL(v.GLCompanyKey, 0) = " & glCompanyKey & vbCrLf
        End If

        If dbSafeUpperValue.Length > 0 Then
          If validateInput Then
            sql &= " AND UPPER(v.InvoiceNumber) = '" & dbSafeUpperValue & "' " & vbCrLf
          Else
            sql &= " AND UPPER(v.InvoiceNumber) like '%" & dbSafeUpperValue & "%' " & vbCrLf
          End If

        End If
        sql &= " order by v.InvoiceNumber" & vbCrLf

      End If

      ' Both branches leave a complete query in sql, which is run here and turned into the
      ' response.
      execQuery()
      Return setResponse()

    End Function

    Public Function invoice(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then Return response

      Dim clientKey As Int64 = u.OverrideBlank(parms.Item("clientKey"), 0, "")
      Dim searchMode As String = u.OverrideBlank(parms.Item("searchMode"), "reports")
      Dim glCompanyKey As Int64 = u.OverrideBlank(parms.Item("glCompanyKey"), 0, "")

      Dim useGLCheck As Boolean = False

      ' As in voucher, the GL access join is used only for the reports search mode when
      ' restrictToGLCompany() is true.
      If restrictToGLCompany() And searchMode = "reports" Then useGLCheck = True

      If useGLCheck Then

        ' AmountOpen subtracts received, written-off and retainer amounts from the total, with
        ' nulls as 0. For example, 1000 - 600 - 50 - 100 = 250.
        sql &= "select distinct i.InvoiceKey, i.InvoiceNumber, i.InvoiceDate,c.CustomerID,c.CompanyName, " & vbCrLf &
          "  ISNULL(i.InvoiceTotalAmount, 0) As  InvoiceTotal, " & vbCrLf &
          "  ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0) As AmountOpen " & vbCrLf &
          " from tInvoice i (nolock) " & vbCrLf &
          " inner join tUserGLCompanyAccess uglca (nolock) on i.GLCompanyKey = uglca.GLCompanyKey " & vbCrLf &
          " inner join tCompany c (nolock) on i.ClientKey = c.CompanyKey" & vbCrLf &
          " Where i.CompanyKey = " & companyKey & vbCrLf

        If clientKey > 0 Then
          sql &= " and i.ClientKey = " & clientKey & vbCrLf
        End If

        ' An invoice whose open amount works out to 0 is dropped, while negative open amounts
        ' stay, in both branches.
        sql &= " AND ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0) <> 0 " & vbCrLf

        sql &= " and uglca.UserKey = " & userKey & vbCrLf
        ' Always added here, so glCompanyKey 0 matches only invoices with a null or 0 GL company.
        sql &= " and ISNULL(i.GLCompanyKey, 0) = " & glCompanyKey & vbCrLf

        ' An empty value skips the InvoiceNumber filter; otherwise validateInput picks an exact
        ' match over a contains match.
        If dbSafeUpperValue.Length > 0 Then
          If validateInput Then
            sql &= " AND UPPER(i.InvoiceNumber) = '" & dbSafeUpperValue & "' " & vbCrLf
          Else
            sql &= " AND UPPER(i.InvoiceNumber) like '%" & dbSafeUpperValue & "%' " & vbCrLf
          End If

        End If
        sql &= " order by i.InvoiceNumber" & vbCrLf
      Else
        sql &= "select i.InvoiceKey, i.InvoiceNumber, i.InvoiceDate,c.CustomerID,c.CompanyName, " & vbCrLf &
          "  ISNULL(i.InvoiceTotalAmount, 0) As  InvoiceTotal, " & vbCrLf &
          "  ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0) As AmountOpen " & vbCrLf &
          " from tInvoice i (nolock) " & vbCrLf &
          " inner join tCompany c (nolock) on i.ClientKey = c.CompanyKey" & vbCrLf &
          " Where i.CompanyKey = " & companyKey & vbCrLf
        If clientKey > 0 Then
          sql &= " and i.ClientKey = " & clientKey & vbCrLf
        End If
        sql &= " AND ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0) <> 0 " & vbCrLf

        ' Without the GL check, only a positive glCompanyKey narrows the invoices.
        If glCompanyKey > 0 Then
          sql &= " and ISNULL(i.GLCompanyKey, 0) = " & glCompanyKey & vbCrLf
        End If

        If dbSafeUpperValue.Length > 0 Then
          If validateInput Then
            sql &= " AND UPPER(i.InvoiceNumber) = '" & dbSafeUpperValue & "' " & vbCrLf
          Else
            sql &= " AND UPPER(i.InvoiceNumber) like '%" & dbSafeUpperValue & "%' " & vbCrLf
          End If

        End If
        sql &= " order by i.InvoiceNumber" & vbCrLf
      End If


      ' The query built in either branch is run from sql and returned through setResponse.
      execQuery()
      Return setResponse()

    End Function

  End Class

End Namespace
