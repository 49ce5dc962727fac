' Serves remote requests for one company record and the lists hung off it (contacts,
' opportunities, forms, projects, estimates, invoices, receipts, vendor invoices, payments,
' history), plus saving a company and its child collections. Almost every remote function follows
' the same path: initRequest loads the request and parms, a stored procedure or a SQL string is
' run through the shared DAL, each result table is put on the response under a fixed name with
' addTable, and the function ends with setEndTime or setResponse. getData and getDataBasic also
' rework the first company row before returning it: the card number is decrypted and masked to its
' last four characters, and the bank account and routing numbers are decrypted in place. update
' saves the company first and only saves contacts, addresses, divisions, products, GL access and
' custom fields when that save returns a key above zero.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.sales.Utilities.Preference
Imports GALTEVIO.Modules.accounting.Invoice.Company

Namespace sales
    Partial Public Class Company
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' Defaults to True; the two flags below are Booleans with no initializer, so they start as
        ''' False.
        ''' </summary>
        Public sendNotifications As Boolean = True
        Public canDeleteCompanies As Boolean
        Public canEditOtherCompanies As Boolean

#Region "Remote Functions"

        ''' <summary>
        ''' Returns the single company table from sptCompanyGetMobile under the name tCompany; when
        ''' initRequest fails the response is returned untouched and no query runs.
        ''' </summary>
        Public Function getDataMobile(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response
            ' A blank or missing CompanyKey becomes 0 and is still sent to the procedure.
            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)

            DAL.RemoveParameters(False)
            DAL.AddParameter("@CompanyKey", targetCompanyKey)
            Dim ds As System.Data.DataSet = DAL.ExecuteDataset("sptCompanyGetMobile")

            addTable(ds.Tables(0), "tCompany", "")
            setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Returns the full company detail set as eight named tables plus custom fields. Secret
        ''' columns in the first company row are reworked before the tables are added.
        ''' </summary>
        Public Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            ' This UserKey comes from the request parms; the EIN right check further down uses the
            ' userKey member instead.
            Dim requestUserKey As Long = u.OverrideBlank(parms("UserKey"), 0)
            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)

            DAL.RemoveParameters(False)
            DAL.AddParameter("@UserKey", requestUserKey)
            DAL.AddParameter("@CompanyKey", targetCompanyKey)
            Dim ds As System.Data.DataSet = DAL.ExecuteDataset("sptCompanyGetAllDetails")
            Dim t As System.Data.DataTable = ds.Tables(0)

            ' Only row 0 is reworked; with no rows all masking is skipped and the eight tables are
            ' still added.
            If t.Rows.Count > 0 Then
                If u.OverrideNull(t.Rows(0).Item("CCNumber")).Length > 0 Then
                    Dim dataMask As String = ""
                    Dim CCNumber As String = u.OverrideBlank(t.Rows(0).Item("CCNumber"))

                    ' The stored value is decrypted before masking, so the mask length matches the
                    ' real number and not the ciphertext.
                    If CCNumber.Length > 0 Then CCNumber = u.Decrypt(CCNumber)

                    For i As Integer = 0 To u.OverrideBlank(CCNumber).Length - 1

                        ' Every position before the last four becomes "*". For example, a
                        ' decrypted 16-character number gives i 0..11 as "*" and i 12..15 copied,
                        ' so 12 stars followed by the last four characters. A value of four
                        ' characters or fewer is copied in full, because i < Length - 4 is never
                        ' true.
                        If i < CCNumber.Length - 4 Then
                            dataMask &= "*"
                        Else
                            dataMask &= CCNumber.Substring(i, 1)
                        End If

                    Next
                    t.Rows(0).Item("CCNumber") = dataMask
                End If


                ' The EIN stays as stored when the current user has the viewEINNumber right;
                ' otherwise it is replaced by the result of maskCCData.
                If u.OverrideNull(t.Rows(0).Item("EINNumber")).Length > 0 Then
                    If f.GetUserRight(userKey, "viewEINNumber") Then
                        'No masking
                    Else
                        t.Rows(0).Item("EINNumber") = u.maskCCData(t.Rows(0).Item("EINNumber"))
                    End If
                End If
                ' The account and routing numbers are decrypted and written back in place, with no
                ' mask applied.
                If u.OverrideNull(t.Rows(0).Item("BankAccountNumber")).Length > 0 Then
                    Dim BankAccountNumber As String = u.OverrideBlank(t.Rows(0).Item("BankAccountNumber"))

                    If BankAccountNumber.Length > 0 Then BankAccountNumber = u.Decrypt(BankAccountNumber)

                    t.Rows(0).Item("BankAccountNumber") = BankAccountNumber
                End If
                If u.OverrideNull(t.Rows(0).Item("BankRoutingNumber")).Length > 0 Then
                    Dim BankRoutingNumber As String = u.OverrideBlank(t.Rows(0).Item("BankRoutingNumber"))

                    If BankRoutingNumber.Length > 0 Then BankRoutingNumber = u.Decrypt(BankRoutingNumber)

                    t.Rows(0).Item("BankRoutingNumber") = BankRoutingNumber
                End If
            End If


            ' The stored procedure must return at least eight result sets in exactly this order; a
            ' shorter set throws on the missing index, and a reordered one is sent under the wrong
            ' names. Table 0 already holds the masked and decrypted values from above.
            addTable(ds.Tables(0), "tCompany", "")
            addTable(ds.Tables(1), "tAddress", "")
            addTable(ds.Tables(2), "tUser", "")
            addTable(ds.Tables(3), "tRetainer", "")
            addTable(ds.Tables(4), "tClientDivision", "")
            addTable(ds.Tables(5), "tClientProduct", "")
            addTable(ds.Tables(6), "tLevelHistory", "")
            addTable(ds.Tables(7), "tGLCompanyAccess", "")

            ' The custom field values are read for the rows of the company table; the last
            ' argument is the companyKey member, not targetCompanyKey.
            Dim tc As System.Data.DataTable = ds.Tables(0)
            Dim cf As New Framework.CustomFields
            cf.getData(response("data"), "Company", tc, "CompanyKey", , companyKey)

            setEndTime()

            Return response
        End Function

        ''' <summary>
        ''' Not a remote entry point: it skips initRequest and builds its own result object whose
        ''' "data" entry holds only tCompany and the custom fields. The userKey and companyKey
        ''' members must already be set by the caller. The card number is masked and the bank
        ''' numbers are decrypted as in getData, but there is no EIN step.
        ''' </summary>
        Public Function getDataBasic(ByVal salesCompanyKey As Long) As com.TheSilentGroup.Fluorine.ASObject
            Dim result As New com.TheSilentGroup.Fluorine.ASObject
            Dim data As New com.TheSilentGroup.Fluorine.ASObject
            Dim session As New DBSession

            session.Load("user", userKey)

            DAL.RemoveParameters()
            DAL.AddParameter("@UserKey", userKey)
            DAL.AddParameter("@CompanyKey", salesCompanyKey)
            ' AllDetails is sent as 0 here, while getData does not send it at all.
            DAL.AddParameter("@AllDetails", 0)
            Dim ds As System.Data.DataSet = DAL.ExecuteDataset("sptCompanyGetAllDetails")


            Dim t As System.Data.DataTable = ds.Tables(0)

            If t.Rows.Count > 0 Then
                If u.OverrideNull(t.Rows(0).Item("CCNumber")).Length > 0 Then
                    Dim dataMask As String = ""
                    Dim CCNumber As String = u.OverrideBlank(t.Rows(0).Item("CCNumber"))

                    If CCNumber.Length > 0 Then CCNumber = u.Decrypt(CCNumber)

                    ' Same last-four mask as getData: for example, a 9-character value yields 5
                    ' stars and its last 4 characters.
                    For i As Integer = 0 To CCNumber.Length - 1

                        If i < CCNumber.Length - 4 Then
                            dataMask &= "*"
                        Else
                            dataMask &= CCNumber.Substring(i, 1)
                        End If
                    Next
                    t.Rows(0).Item("CCNumber") = dataMask
                End If


                If u.OverrideNull(t.Rows(0).Item("BankAccountNumber")).Length > 0 Then
                    Dim BankAccountNumber As String = u.OverrideBlank(t.Rows(0).Item("BankAccountNumber"))

                    If BankAccountNumber.Length > 0 Then BankAccountNumber = u.Decrypt(BankAccountNumber)

                    t.Rows(0).Item("BankAccountNumber") = BankAccountNumber
                End If

                If u.OverrideNull(t.Rows(0).Item("BankRoutingNumber")).Length > 0 Then
                    Dim BankRoutingNumber As String = u.OverrideBlank(t.Rows(0).Item("BankRoutingNumber"))

                    If BankRoutingNumber.Length > 0 Then BankRoutingNumber = u.Decrypt(BankRoutingNumber)

                    t.Rows(0).Item("BankRoutingNumber") = BankRoutingNumber
                End If
            End If

            ' Only the first result set is returned; any further result sets from the procedure
            ' are dropped.
            data.Add("tCompany", ds.Tables(0))

            Dim tl As System.Data.DataTable = ds.Tables(0)
            Dim cf As New Framework.CustomFields
            cf.getData(data, "Company", tl, "CompanyKey", , companyKey)

            result("data") = data

            Return result
        End Function

        ''' <summary>
        ''' Returns activity and calendar history for a company. The request values are passed to
        ''' sptCompanyGetHistory as they arrive, with no blank defaulting.
        ''' </summary>
        Public Function getHistory(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            DAL.RemoveParameters(False)
            DAL.AddParameter("@CompanyKey", parms("CompanyKey"))
            DAL.AddParameter("@UserKey", parms("UserKey"))
            DAL.AddParameter("@ViewOthers", parms("ViewOthers"))
            Dim ds As System.Data.DataSet = DAL.ExecuteDataset("sptCompanyGetHistory")

            ' The procedure must return activities first and calendar entries second.
            addTable(ds.Tables(0), "tActivity", "")
            addTable(ds.Tables(1), "tCalendar", "")

            setEndTime()

            Return response
        End Function

        ''' <summary>
        ''' Lists a company's contacts from vListing_Contact and adds a CanEdit column of 1 or 0 per
        ''' row. The edit rule depends on the session's GL company restriction and on whether the
        ''' logged-in user is an administrator.
        ''' </summary>
        Public Function getContactsListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim session As New DBSession
            session.Load("user", userKey)

            Dim SessionCompanyKey As Long = session.CompanyKey
            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)
            ' The session value is converted implicitly to Boolean when it is assigned.
            Dim Admin As Boolean = session.Session("LoggedAdministrator")
            Dim sql As String = String.Empty

            DAL.RemoveParameters(False)
            sql = "SELECT *"
            ' Restricted non-admins get CanEdit 1 only for contacts whose UserKey is listed in
            ' tGLCompanyAccess as a tUser entity of this session company, in a GL company the
            ' current user has in tUserGLCompanyAccess. Every other row gets 0.
            If session.RestrictToGLCompany And Not Admin Then
                sql &= vbNewLine & " ,CASE When UserKey IN (SELECT glca.EntityKey"
                sql &= vbNewLine & " FROM tUserGLCompanyAccess uglca (nolock) INNER JOIN tGLCompanyAccess glca (nolock) ON uglca.GLCompanyKey = glca.GLCompanyKey AND"
                sql &= vbNewLine & " glca.Entity        = 'tUser'"
                sql &= vbNewLine & " WHERE uglca.UserKey = " & userKey
                sql &= vbNewLine & " AND glca.CompanyKey = " & SessionCompanyKey & " ) then 1"
                sql &= vbNewLine & " else 0 end as [CanEdit]"
            Else
                ' Admins, and sessions without the restriction, get CanEdit 1 on every row.
                sql &= vbNewLine & ", 1 as [CanEdit]"
            End If


            ' Numeric keys are joined into the SQL text directly; a blank CompanyKey becomes 0 and
            ' matches no company row.
            sql &= vbNewLine & " FROM vListing_Contact (nolock) WHERE CompanyKey = " & targetCompanyKey & " Order By [Contact Full Name]"
            dt = DAL.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Lists the company's leads by ContactCompanyKey, with no GL company or owner filter.
        ''' </summary>
        Public Function getOpportunitiesListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)
            Dim sql As String = ""
            sql = "SELECT * FROM vListing_Lead (nolock) WHERE ContactCompanyKey = " & targetCompanyKey
            dt = DAL.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Lists forms visible to the current user (AccessUserKey) for the given client company.
        ''' </summary>
        Public Function getFormsListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)
            Dim sql As String = ""
            sql = "SELECT * FROM vListing_Forms (nolock) WHERE AccessUserKey = " & userKey & " AND ClientCompanyKey = " & targetCompanyKey
            dt = DAL.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Lists the client's projects and, as a second table, the current user's project
        ''' assignments.
        ''' </summary>
        Public Function getProjectsListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim Functions As New Functions
            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)
            Dim sql As String = ""

            sql = "SELECT * FROM vListing_Project (nolock)  "
            ' This method reads the company preference RestrictToGLCompany, not the session flag
            ' used by getContactsListing. When it is 1, isnull maps a project with no GL company
            ' to 0, so it is shown only if the user has an access row with GLCompanyKey 0.
            If u.OverrideBlank(Functions.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
                sql &= "WHERE ClientKey = " & targetCompanyKey & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")"
            Else
                sql &= "WHERE ClientKey = " & targetCompanyKey
            End If
            ' Keeps only clients owned by the caller's company, so a CompanyKey from another owner
            ' returns no rows.
            sql &= " AND ClientKey in (select CompanyKey from vListing_Company (nolock) where OwnerCompanyKey = " & companyKey & ")"
            sql &= " Order By [Project Number]"
            dt = DAL.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "projects", "")

            DAL.RemoveParameters(False)
            DAL.AddParameter("@UserKey", userKey)
            DAL.AddParameter("@CompanyKey", companyKey)
            ' The assignment list is independent of targetCompanyKey; it depends only on the
            ' current user and company. It is sent under the name "assigments", which the client
            ' must read with that spelling.
            Dim projects As DataTable = DAL.ExecuteDataTable("sptAssignmentEmployeeProjectList")
            addTable(projects, "assigments", "")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Same pattern as getProjectsListing over vListing_Estimate, ordered by project and then
        ''' by estimate number.
        ''' </summary>
        Public Function getEstimatesListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim Functions As New Functions
            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)
            Dim sql As String = ""

            sql = "SELECT * FROM vListing_Estimate (nolock) "
            If u.OverrideBlank(Functions.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
                sql &= "WHERE ClientKey = " & targetCompanyKey & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")"
            Else
                sql &= "WHERE ClientKey = " & targetCompanyKey
            End If
            sql &= " AND ClientKey in (select CompanyKey from vListing_Company (nolock) where OwnerCompanyKey = " & companyKey & ")"
            sql &= " Order By [Project Number], [Estimate Number]"
            dt = DAL.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "estimates", "")

            DAL.RemoveParameters(False)
            DAL.AddParameter("@UserKey", userKey)
            DAL.AddParameter("@CompanyKey", companyKey)
            Dim projects As DataTable = DAL.ExecuteDataTable("sptAssignmentEmployeeProjectList")
            addTable(projects, "assigments", "")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Lists client invoices with optional invoice and posting date ranges and an open-balance
        ''' filter. A blank date becomes 1/1/1900 before it reaches getSQLDateRange.
        ''' </summary>
        Public Function getInvoicesListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)
            Dim InvoiceStartDate As DateTime = u.OverrideBlank(parms("InvoiceStartDate"), #1/1/1900#)
            Dim InvoiceEndDate As DateTime = u.OverrideBlank(parms("InvoiceEndDate"), #1/1/1900#)
            Dim PostingStartDate As DateTime = u.OverrideBlank(parms("PostingStartDate"), #1/1/1900#)
            Dim PostingEndDate As DateTime = u.OverrideBlank(parms("PostingEndDate"), #1/1/1900#)
            Dim CheckOpenAR As Boolean = u.OverrideBlank(parms("CheckOpenAR"), False)

            Dim fn As New Functions
            Dim sql As String = "SELECT * FROM vListing_Invoice (nolock) "
            ' GL restriction and owner filter follow the same rules as the project listing.
            If u.OverrideBlank(fn.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
                sql &= "WHERE ClientKey = " & targetCompanyKey.ToString & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
            Else
                sql &= "WHERE ClientKey = " & targetCompanyKey.ToString
            End If
            sql &= " AND ClientKey in (select CompanyKey from vListing_Company (nolock) where OwnerCompanyKey = " & companyKey & ")"

            ' The returned fragment is appended straight after the WHERE clause, so it must carry
            ' its own leading connector or be empty.
            sql &= u.getSQLDateRange(InvoiceStartDate, InvoiceEndDate, "[Invoice Date]", True)
            sql &= u.getSQLDateRange(PostingStartDate, PostingEndDate, "[Posting Date]", True)
            ' "<> 0" keeps negative open amounts as well as positive ones.
            If CheckOpenAR Then
                sql &= " AND [Amount Open] <> 0"
            End If

            sql &= " ORDER BY [Invoice Number]"

            ' Parameters are reset because the SQL is sent as plain text with no parameters.
            DAL.RemoveParameters(False)
            dt = DAL.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Same shape as getInvoicesListing over vListing_Receipts, filtered on received and
        ''' posting dates, with no open-balance option.
        ''' </summary>
        Public Function getReceiptsListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)
            Dim ReceivedStartDate As DateTime = u.OverrideBlank(parms("ReceivedStartDate"), #1/1/1900#)
            Dim ReceivedEndDate As DateTime = u.OverrideBlank(parms("ReceivedEndDate"), #1/1/1900#)
            Dim PostingStartDate As DateTime = u.OverrideBlank(parms("PostingStartDate"), #1/1/1900#)
            Dim PostingEndDate As DateTime = u.OverrideBlank(parms("PostingEndDate"), #1/1/1900#)

            Dim fn As New Functions
            Dim sql As String = "SELECT * FROM vListing_Receipts (nolock) "
            If u.OverrideBlank(fn.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
                sql &= "WHERE ClientKey = " & targetCompanyKey.ToString & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
            Else
                sql &= "WHERE ClientKey = " & targetCompanyKey.ToString
            End If
            sql &= " AND ClientKey in (select CompanyKey from vListing_Company (nolock) where OwnerCompanyKey = " & companyKey & ")"

            sql &= u.getSQLDateRange(ReceivedStartDate, ReceivedEndDate, "[Date Received]", True)
            sql &= u.getSQLDateRange(PostingStartDate, PostingEndDate, "[Posting Date]", True)

            sql &= " ORDER BY [Date Received]"

            DAL.RemoveParameters(False)
            dt = DAL.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")
            Return setResponse()
        End Function


        ''' <summary>
        ''' Vendor-side invoice listing: rows are matched on VendorKey, and unlike the client
        ''' listings there is no owner-company subquery.
        ''' </summary>
        Public Function getVInvoicesListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)
            Dim InvoiceStartDate As DateTime = u.OverrideBlank(parms("InvoiceStartDate"), #1/1/1900#)
            Dim InvoiceEndDate As DateTime = u.OverrideBlank(parms("InvoiceEndDate"), #1/1/1900#)
            Dim PostingStartDate As DateTime = u.OverrideBlank(parms("PostingStartDate"), #1/1/1900#)
            Dim PostingEndDate As DateTime = u.OverrideBlank(parms("PostingEndDate"), #1/1/1900#)
            Dim CheckOpenAP As Boolean = u.OverrideBlank(parms("CheckOpenAP"), False)

            Dim fn As New Functions
            Dim sql As String = "SELECT * FROM vListing_Voucher (nolock) "
            If u.OverrideBlank(fn.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
                sql &= "WHERE VendorKey = " & targetCompanyKey.ToString & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
            Else
                sql &= "WHERE VendorKey = " & targetCompanyKey.ToString
            End If

            sql &= u.getSQLDateRange(InvoiceStartDate, InvoiceEndDate, "[Invoice Date]", True)
            sql &= u.getSQLDateRange(PostingStartDate, PostingEndDate, "[Posting Date]", True)
            ' CheckOpenAP filters on [Invoice Amount Open], not on the [Amount Open] column used
            ' for client invoices.
            If CheckOpenAP Then
                sql &= " AND [Invoice Amount Open] <> 0"
            End If

            sql &= " ORDER BY [Invoice Number]"

            DAL.RemoveParameters(False)
            dt = DAL.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Vendor payments filtered on VendorKey and an optional check-date range, ordered by check
        ''' number.
        ''' </summary>
        Public Function getPaymentsListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim targetCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0)
            Dim CheckStartDate As DateTime = u.OverrideBlank(parms("CheckStartDate"), #1/1/1900#)
            Dim CheckEndDate As DateTime = u.OverrideBlank(parms("CheckEndDate"), #1/1/1900#)

            Dim fn As New Functions
            Dim sql As String = "SELECT * FROM vListing_Payment (nolock) "
            If u.OverrideBlank(fn.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
                sql &= "WHERE VendorKey = " & targetCompanyKey.ToString & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
            Else
                sql &= "WHERE VendorKey = " & targetCompanyKey.ToString
            End If

            sql &= u.getSQLDateRange(CheckStartDate, CheckEndDate, "[Check Date]", True)

            sql &= " ORDER BY [Check Number]"

            DAL.RemoveParameters(False)
            dt = DAL.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Searches contacts within the caller's own company (the companyKey member, not a request
        ''' value) using the blank-defaulted SearchTerm.
        ''' </summary>
        Public Function findContacts(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response
            DAL.RemoveParameters(False)
            DAL.AddParameter("@CompanyKey", companyKey)
            DAL.AddParameter("@SearchTerm", u.OverrideBlank(parms("SearchTerm")))

            dt = DAL.ExecuteDataTable("sptUserGetBySearchTerm")
            addTable(dt, "table")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves a company and then each child collection included in the request. All child saves
        ''' and the custom field save are keyed by the value updateCompany returns, so a result of 0
        ''' or below skips all of them.
        ''' </summary>
        Public Function update(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim cf As New Framework.CustomFields

            Dim targetCompanyKey As Long = updateCompany(parms("tCompany"))

            If targetCompanyKey > 0 Then
                ' Contacts are saved when either tUser or tUserList is present, and both are
                ' passed on.
                If parms("tUser") IsNot Nothing Or parms("tUserList") IsNot Nothing Then
                    updateContacts(parms("tUser"), parms("tUserList"), targetCompanyKey)
                End If

                If parms("tAddress") IsNot Nothing Then
                    updateAddresses(parms("tAddress"), targetCompanyKey)
                End If

                ' Divisions, products and GL access are read from the top level of parms first and
                ' from inside tCompany second; when both exist, the top-level copy wins and the
                ' nested one is ignored.
                If parms("tClientDivision") IsNot Nothing Then
                    updateDivisions(parms("tClientDivision"), targetCompanyKey)
                ElseIf parms("tCompany")("tClientDivision") IsNot Nothing Then
                    updateDivisions(parms("tCompany")("tClientDivision"), targetCompanyKey)
                End If

                If parms("tClientProduct") IsNot Nothing Then
                    updateProducts(parms("tClientProduct"), targetCompanyKey)
                ElseIf parms("tCompany")("tClientProduct") IsNot Nothing Then
                    updateProducts(parms("tCompany")("tClientProduct"), targetCompanyKey)
                End If

                If parms("tGLCompanyAccess") IsNot Nothing Then
                    ' The entity name "tCompany" tells updateGLCompanyAccess which kind of record
                    ' the access rows belong to.
                    updateGLCompanyAccess(parms("tGLCompanyAccess"), "tCompany", targetCompanyKey)
                ElseIf parms("tCompany")("tGLCompanyAccess") IsNot Nothing Then
                    updateGLCompanyAccess(parms("tCompany")("tGLCompanyAccess"), "tCompany", targetCompanyKey)
                End If

                ' The custom field calls must run in this order: init with the DAL, map the key,
                ' save, then complete into the response. setNewEntityKey maps the CompanyKey sent
                ' in tCompany to the saved key, so the field rows are stored under
                ' targetCompanyKey.
                If parms("cfData") IsNot Nothing Then
                    cf.saveDataInit(DAL, parms("cfData"))
                    cf.setNewEntityKey(parms("tCompany")("CompanyKey"), targetCompanyKey)
                    cf.saveData()
                    cf.saveDataComplete("Company", "tCompany", "CompanyKey", response)
                End If
            End If

            Dim b As com.TheSilentGroup.Fluorine.ASObject = parms("cfData")
            setEndTime()
            Return response
        End Function


#End Region


    End Class
End Namespace
