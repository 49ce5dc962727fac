' Serves remote requests for GL account setup. Each public method first calls initRequest, then
' runs a stored procedure or SQL text through the shared d helper, puts its results into data, and
' returns response. updateEDI adds an account at the bottom of the display order by handing a
' one-line batch to updateGLAccount. testConnection checks the bank or card login fields and then
' requests a one-day OFX statement. When that fails, it tries to save the raw OFX reply under
' report_files. prepImport and validateData are the IValidation hooks for imported rows, and
' PositivePayField holds one field of a flat-file layout.
#Region "Imports"

Imports System.Web
Imports WJAPI
Imports GALTEVIO.Framework
Imports Com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.Admin
    Partial Public Class GL
        Inherits RemoteObjectHandler
        Implements IValidation

#Region " Methods "

#Region "GL Account Management"


        ''' <summary>
        ''' Deletes one line's account by its GLAccountKey. A negative return code becomes a row
        ''' error tagged "glAccountUpdate" against that key. Otherwise the UpdateDisplayOrderNewAdd
        ''' flag is set to 1 in data.
        ''' </summary>
        Private Sub deleteGLAccountLine(ByVal item As ASObject)
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", item.Item("GLAccountKey"), 0, 0)
            d.ExecNonQuery("sptGLAccountPlatinumDelete")

            If d.ReturnValue < 0 Then
                appendError(d.ReturnValue.ToString, "row", item.Item("GLAccountKey"), "glAccountUpdate")
            Else
                data.Add("UpdateDisplayOrderNewAdd", 1)
            End If
        End Sub
        ''' <summary>
        ''' add a new gl account at the end of the active gl accounts
        ''' </summary>
        Public Function updateEDI(ByVal request As ASObject) As ASObject
            ' INITIALIZE
            If Not initRequest(request, True, False) Then Return response
            ' DATA OPERATION

            ' MODIFICATION TO CONSIDER DEFAULT NEW ENTRIES ALWAYS BE THE BOTTOM OF ACTIVE GL ACCOUNTS
            d.RemoveParameters(False)
            ' MAX is taken over all of this company's accounts. If the company has none, MAX
            ' yields NULL; a DBNull converts to an empty string, TryParse then fails and leaves 0,
            ' so the new account gets display order 1. Example: a current maximum of 7 gives the
            ' new account 8.
            Dim oDisplayOrder As Object = d.ExecScalar(CommandType.Text, "SELECT MAX(DisplayOrder) from tGLAccount WHERE CompanyKey = " & companyKey.ToString)
            Dim maxDisplayOrder As Integer
            Integer.TryParse(oDisplayOrder.ToString(), maxDisplayOrder)

            ' Preparing the Single Object form datamanager
            Dim dataManager As New DataManager
            ' The list holds only the incoming GLAccount object. Loading it keyed on GLAccountKey
            ' lets updateGLAccount receive it in the same "lines" form it gets for a batch edit.
            Dim obj As New List(Of ASObject)

            ' This writes into the request's own GLAccount object, so parms itself carries the new
            ' display order.
            parms("GLAccount")("DisplayOrder") = maxDisplayOrder + 1
            obj.Add(parms("GLAccount"))
            dataManager.loadFromListOfObject(obj, "GLAccountKey")

            ' A fresh request for the same company and user carries only the packaged lines. The
            ' final response is whatever updateGLAccount returns for it.
            Dim rr As New RemoteObjectRequest(companyKey, userKey)
            rr.clearParams()
            rr("parameters")("lines") = dataManager.toASObject
            response = updateGLAccount(rr)
            Return response
        End Function
        ''' <summary>
        ''' Requires the adminsetup_GLSettings right. The key comes straight from parms, and a
        ''' missing or blank key is sent as 0.
        ''' </summary>
        Public Function deleteGLAccount(ByVal request As ASObject) As ASObject
            ' INITIALIZE
            If Not initRequest(request, True, False) Then Return response
            ' DATA ITEMS
            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

            Dim glaccountKey As Long = u.OverrideBlank(parms("GLAccountKey"), 0, "")

            ' DATA OPERATION
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", glaccountKey, 0, 0)
            d.ExecNonQuery("sptGLAccountPlatinumDelete")
            ' Only negative return codes are treated as failures. They are reported as a row error
            ' tagged "glaccountDelete" against the requested key.
            If d.ReturnValue < 0 Then appendError(d.ReturnValue.ToString, "row", glaccountKey, "glaccountDelete")

            ' OUTGOING
            Return response
        End Function
        ''' <summary>
        ''' Reads one account by key without a rights check. The row is converted to an ASObject and
        ''' returned as glAccount even when the procedure reports an error.
        ''' </summary>
        Public Function getGLAccount(ByVal request As ASObject) As ASObject
            ' INITIALIZE
            If Not initRequest(request, True, False) Then Return response
            ' DATA ITEMS
            Dim glaccountKey As Long = u.OverrideBlank(parms("GLAccountKey"), 0, "")

            ' DATA OPERATION
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", glaccountKey, 0, 0)
            Dim result As DataRow = d.ExecuteDataRow("sptGLAccountGet")
            If d.ReturnValue < 0 Then appendError(d.ReturnValue.ToString, "row", glaccountKey, "glaccountDelete")

            data.Add("glAccount", u.getASObjectFromDataRow(result, False))

            ' OUTGOING
            Return response
        End Function
        ''' <summary>
        ''' Works in two steps. sptGLAccountValidAccount resolves the account number for this
        ''' company and returns the key as a positive return value. A zero or negative value leaves
        ''' result as Nothing, and that is what gets packaged as glAccount.
        ''' </summary>
        Public Function getGLAccountByNumber(ByVal request As ASObject) As ASObject
            ' INITIALIZE
            If Not initRequest(request, True, False) Then Return response
            ' DATA ITEMS
            Dim glAccountNumber As String = u.OverrideBlank(parms("glAccountNumber"), "")
            ' DATA OPERATION
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@AccountNumber", glAccountNumber, 0, 0)
            d.AddParameter("@AccountType", 0L, 0, 0) 'no need to check account type for now
            ' Rollup is passed as 2L, as it stands.
            d.AddParameter("@Rollup", 2L, 0, 0)
            d.ExecNonQuery("sptGLAccountValidAccount")
            Dim result As DataRow = Nothing
            If d.ReturnValue > 0 Then
                Dim glAccountKey As Long = d.ReturnValue

                ' Parameters from the lookup call are cleared so that only the key goes to
                ' sptGLAccountGet.
                d.RemoveParameters(False)

                d.AddParameter("@GLAccountKey", glAccountKey, 0, 0)
                result = d.ExecuteDataRow("sptGLAccountGet")

                ' Check if Credit Card
                If Not IsNothing(result) AndAlso result("AccountType") = 23 Then
                    Dim oTable As System.Data.DataTable
                    oTable = result.Table
                    Dim sSql As String
                    Dim dtCCUsers As System.Data.DataTable
                    Dim strCCUsers As String
                    Dim twoLines As Boolean

                    ' The extra column is added to the row's own table, so the joined user names
                    ' travel back with the account fields.
                    oTable.Columns.Add("CreditCardUsers", GetType(String))

                    sSql = "SELECT ISNULL(FirstName, '')  + ' ' + ISNULL(LastName, '') as UserName from tGLAccountUser glau Join tUser u on glau.UserKey = u.UserKey " & _
                                "WHERE GLAccountKey = " & result("GLAccountKey").ToString

                    dtCCUsers = d.ExecuteDataTable(CommandType.Text, sSql)
                    strCCUsers = ""
                    twoLines = False
                    ' Names are appended with ", " after each one, and the trailing separator is
                    ' then trimmed. Example: "Ann Lee" and "Bo Ray" build "Ann Lee, Bo Ray, ",
                    ' which becomes "Ann Lee, Bo Ray". TrimEnd removes any trailing commas or
                    ' spaces, not only the last separator. With no users the column is an empty
                    ' string.
                    For Each drUser As DataRow In dtCCUsers.Rows
                        strCCUsers = strCCUsers + (drUser("UserName") + ", ")
                        twoLines = True
                    Next
                    If twoLines Then strCCUsers = strCCUsers.TrimEnd(", ".ToCharArray())
                    result("CreditCardUsers") = strCCUsers

                End If
            End If


            data.Add("glAccount", u.getASObjectFromDataRow(result, False))

            ' OUTGOING
            Return response
        End Function

        Public Function glaccountCheckHasTrans(ByVal request As ASObject) As ASObject
            ' INITIALIZE
            If Not initRequest(request, True, False) Then Return response
            ' DATA ITEMS
            Dim glaccountKey As Long = u.OverrideBlank(parms("glaccountKey"), 0, "")
            ' DATA OPERATION
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", glaccountKey, 0, 0)
            d.ExecNonQuery("sptGLAccountCheckHasTrans")
            data.Add("transFound", d.ReturnValue)

            ' OUTGOING
            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns every user link for every account of the company, not just one account.
        ''' </summary>
        Public Function getAccountUsers(ByVal request As ASObject) As ASObject
            ' INITIAL
            If Not initRequest(request, True, False) Then Return response
            ' PROCESS

            Dim sql As String = "Select glau.* "
            ' FirstName + ' ' is NULL when FirstName is NULL, so the space drops out. Example: a
            ' NULL first name with the last name "Lee" gives "Lee".
            sql &= " , isnull(u.FirstName + ' ', '') + isnull(u.LastName, '') as UserName"
            sql &= " from   tGLAccountUser glau (nolock)"
            sql &= " inner  join tUser u (nolock) on glau.UserKey = u.UserKey"
            sql &= " inner  join tGLAccount gla (nolock) on glau.GLAccountKey = gla.GLAccountKey"
            sql &= " where  gla.CompanyKey = " & companyKey
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)

            ' OUTPUT
            data.Add("accountUsers", dt)
            Return Me.setResponse
        End Function


        ''' <summary>
        ''' The institution table is returned twice: raw as defaultFI, and packaged as a lookup list
        ''' that shows FIName and uses FinancialInstitutionKey as the value.
        ''' </summary>
        Public Function getFinancialInstitutions(ByVal request As ASObject) As ASObject
            ' INITIAL
            If Not initRequest(request, True, False) Then Return response

            Dim sql As String = "SELECT * FROM tFinancialInstitution (nolock) ORDER BY FIName"
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
            data.Add("defaultFI", dt)

            Dim aResults As Array = WJAPP.Framework.LookupUtils.packageLookupList(dt, "FIName", "FinancialInstitutionKey", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank")

            ' OUTPUT
            data.Add("financialInstitutions", aResults)
            Return Me.setResponse
        End Function
        Public Function testConnection(ByVal request As ASObject) As ASObject
            ' INITIAL
            If Not initRequest(request, True, False) Then Return response
            ' Requires the same GL settings right as deleting an account.
            If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()
            Dim hasErrors As Boolean = False
            Dim sql As String = Nothing
            Dim dr As DataRow = Nothing

            ' OverrideNull turns missing entry fields into empty strings, and a missing key into
            ' 0. The checks below rely on this when they test Length.
            Dim ccEntry As ASObject = parms("entry")
            Dim ccNumber As String = u.OverrideNull(ccEntry("CreditCardNumber"))
            Dim ccLogin As String = u.OverrideNull(ccEntry("CreditCardLogin"))
            Dim ccPassword As String = u.OverrideNull(ccEntry("CreditCardPassword"))
            Dim glaKey As Long = u.OverrideNull(ccEntry("GLAccountKey"), 0)

            Dim accountId As String = ""
            Dim bankId As String = ""
            Dim accountType As Integer = 0

            Dim fiProfile As nsoftware.InEBank.Fiprofile = Nothing
            Dim BankStmt As nsoftware.InEBank.Bankstatement = Nothing
            Dim CardStmt As nsoftware.InEBank.Ccstatement = Nothing

            ' The key is echoed back first, so the client can match the outcome even when
            ' validation or the connection fails.
            data.Add("GLAccountKey", glaKey)

            Try
                ' Stored bank numbers and the account type are loaded only for a saved account.
                ' With key 0, accountType stays 0, and a run with no field errors ends in the Case
                ' Else branch.
                If glaKey > 0 Then
                    sql = "Select * From tGLAccount (nolock) Where GLAccountKey = " & glaKey & " And CompanyKey = " & companyKey.ToString
                    d.RemoveParameters(False)
                    dr = d.ExecuteDataRow(CommandType.Text, sql)

                    ' BankAccountNumber is stored as "accountId;bankId". Example: "12345;678"
                    ' gives account 12345 and routing 678. A value with no semicolon leaves bankId
                    ' empty.
                    Dim parts As String() = u.OverrideNull(dr("BankAccountNumber")).Split(New Char() {";"c})
                    If parts.Length > 0 Then accountId = parts(0)
                    If parts.Length > 1 Then bankId = parts(1)

                    accountType = u.OverrideNull(dr("AccountType"), 0)
                End If

                If u.OverrideNull(ccEntry("FIOrg")).Length = 0 Then
                    appendError("Invalid Financial Institution", "row", "", "")
                    hasErrors = True
                End If


                ' The card number is required only for type 23. For any other value, the Else
                ' branch still runs the masked-value check.
                If accountType = 23 And ccNumber.Length = 0 Then
                    appendError("Missing Credit Card Number", "row", "", "")
                    hasErrors = True
                Else
                    ' A value containing '*' is taken as the masked display of a stored value. It
                    ' is replaced by decrypting the matching column of the saved row, so only
                    ' newly typed values are used as sent. The login and password below follow the
                    ' same rule.
                    If ccNumber.IndexOf("*") >= 0 Then
                        ccNumber = u.Decrypt(u.OverrideBlank(dr("CreditCardNumber")), True, False)
                    End If
                End If

                ' Type 10 needs both parts of BankAccountNumber, which it uses as the account id
                ' and the bank id for a checking statement.
                If accountType = 10 And accountId.Length = 0 Then
                    appendError("Missing Bank Account #", "row", "", "")
                    hasErrors = True
                End If

                If accountType = 10 And bankId.Length = 0 Then
                    appendError("Missing Routing #", "row", "", "")
                    hasErrors = True
                End If

                If ccLogin.Length = 0 Then
                    appendError("Missing Login", "row", "", "")
                    hasErrors = True
                Else
                    If ccLogin.IndexOf("*") >= 0 Then
                        ccLogin = u.Decrypt(u.OverrideBlank(dr("CreditCardLogin")), True, False)
                    End If
                End If

                If ccPassword.Length = 0 Then
                    appendError("Missing Password", "row", "", "")
                    hasErrors = True
                Else
                    If ccPassword.IndexOf("*") >= 0 Then
                        ccPassword = u.Decrypt(u.OverrideBlank(dr("CreditCardPassword")), True, False)
                    End If
                End If

                ' Every check appends its own error, so all missing fields are reported together.
                ' If any check failed, no connection is attempted and otherErrors is set to
                ' ccValidation.
                If Not hasErrors Then
                    Select Case accountType
                        Case 10
                            BankStmt = New nsoftware.InEBank.Bankstatement()
                            BankStmt.RuntimeLicense = "YOUR_INEBANK_RUNTIME_LICENSE"
                            BankStmt.Config("OFXDateFormat=YYYYMMddHHmmss.xxx")
                            BankStmt.OFXAppId = "QWIN"
                            BankStmt.OFXAppVersion = "2300"
                            BankStmt.FIUrl = u.OverrideNull(ccEntry("FIUrl"))
                            BankStmt.FIId = u.OverrideNull(ccEntry("FIID"))
                            BankStmt.FIOrganization = u.OverrideNull(ccEntry("FIOrg"))
                            BankStmt.BankId = bankId
                            BankStmt.AccountId = accountId
                            BankStmt.AccountType = nsoftware.InEBank.BankstatementAccountTypes.atChecking
                            BankStmt.OFXUser = ccLogin
                            BankStmt.OFXPassword = ccPassword

                            ' Start and end are both today, so the request asks for the smallest
                            ' possible statement. Any exception from the setup or from
                            ' GetStatement is handled by the Catch below.
                            BankStmt.StartDate = Today()
                            BankStmt.EndDate = Today()
                            BankStmt.GetStatement()

                        Case 23
                            CardStmt = New nsoftware.InEBank.Ccstatement()
                            CardStmt.RuntimeLicense = "YOUR_INEBANK_RUNTIME_LICENSE"
                            CardStmt.Config("OFXDateFormat=YYYYMMddHHmmss.xxx")
                            CardStmt.OFXAppId = "QWIN"
                            CardStmt.OFXAppVersion = "2300"
                            CardStmt.FIUrl = u.OverrideNull(ccEntry("FIUrl"))
                            CardStmt.FIId = u.OverrideNull(ccEntry("FIID"))
                            CardStmt.FIOrganization = u.OverrideNull(ccEntry("FIOrg"))
                            CardStmt.CardNumber = ccNumber
                            CardStmt.OFXUser = ccLogin
                            CardStmt.OFXPassword = ccPassword

                            CardStmt.StartDate = Today()
                            CardStmt.EndDate = Today()
                            CardStmt.GetStatement()

                        ' An unsupported type adds an error, but it does not set otherErrors.
                        Case Else
                            appendError("Unsupported Account Type", "row", "", "")
                    End Select
                Else
                    response.Add("otherErrors", "ccValidation")
                End If
            Catch ex As Exception
                ' uName names the file that will hold the institution's raw OFX reply. The file is
                ' written under report_files as an .html page.
                Dim uName As String = u.UniqueName(companyKey.ToString)
                Dim createdFile As Boolean = False
                ' The inner Try swallows any failure while saving the reply, so the original
                ' exception message is still reported.
                Try
                    ' The component is chosen by the same account type that picked the statement
                    ' request. A file is written only if some reply text came back.
                    If accountType = 23 Then
                        If CardStmt.OFXResponse.Length > 0 Then
                            CardStmt.WriteOFXDataFile(u.EndsWith(HttpContext.Current.Server.MapPath("report_files"), "\") & uName & ".html")
                            createdFile = True
                        End If
                    End If
                    If accountType = 10 Then
                        If Not BankStmt Is Nothing Then
                            If BankStmt.OFXResponse.Length > 0 Then
                                BankStmt.WriteOFXDataFile(u.EndsWith(HttpContext.Current.Server.MapPath("report_files"), "\") & uName & ".html")
                                createdFile = True
                            End If
                        Else
                            If fiProfile.OFXResponse.Length > 0 Then
                                fiProfile.WriteOFXDataFile(u.EndsWith(HttpContext.Current.Server.MapPath("report_files"), "\") & uName & ".html")
                                createdFile = True
                            End If
                        End If
                    End If
                Catch ex1 As Exception
                End Try
                appendError(ex.Message, "exceptionMessage", "", "")
                ' The relative page path is returned as an errorPage entry only when a file was
                ' actually written.
                If createdFile Then appendError("report_files/" & uName & ".html", "errorPage", "", "")
            End Try
            ' OUTPUT
            Return Me.setResponse
        End Function

        ''' <summary>
        ''' Returns the multi-company payment rows for one account within the caller's company. A
        ''' missing key is sent as 0.
        ''' </summary>
        Public Function loadMultiCompanyPaymentList(ByVal request As ASObject) As ASObject
            ' INITIAL
            If Not initRequest(request, True, False) Then Return response

            Dim glaccountKey As Long = u.OverrideBlank(parms("glaccountKey"), 0, "")

            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", glaccountKey, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            data.Add("multiCompanyPaymentData", d.ExecuteDataTable(CommandType.StoredProcedure, "sptGLAccountMultiCompanyPaymentsList"))

            ' OUTPUT
            Return Me.setResponse
        End Function


        ''' <summary>
        ''' Prepares one import row. Text fields are capped at 100 characters, and names are turned
        ''' into keys through the f lookups. The method returns True only when no row errors were
        ''' recorded, including any recorded by the lookups.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            With validation
                .validLength("AccountNumber", 100)
                .validLength("AccountName", 100)
                .validLength("Description", 100)
                .validLength("BankAccountNumber", 100)
                .validLength("NextCheckNumber", 100)

                .setEntityKey("AccountType", f.ValidGLAccountType(.getFieldValue("AccountType")), False, "")
                .setEntityKey("AccountTypeCash", f.ValidGLAccountType(.getFieldValue("AccountTypeCash")), False, "")
                ' "none" in any letter case sets the parent key to -1. Any other value is resolved
                ' to a parent account of any type.
                If .getFieldValue("ParentAccountKey").ToLower = "none" Then
                    .setEntityKey("ParentAccountKey", -1, False, "")
                Else
                    .setEntityKey("ParentAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("ParentAccountKey"), GLAccountType.All, True, -1, 0, 0), False, "")
                End If
                .setEntityKey("VendorKey", f.ValidVendor(.companyKey, .getFieldValue("VendorKey"), 0, -1), False, "")

                .validBoolean("PayrollExpense", False)
                .validBoolean("FacilityExpense", False)
                .validBoolean("LaborIncome", False)
                .validBoolean("Rollup", False)
                .validBoolean("Active", 1)
                .validBoolean("NoJournalEntries", False)

                Dim currencyID As String = .getFieldValue("CurrencyID")
                Dim result As Long = f.validCurrency(.companyKey, currencyID)
                ' Any result other than 1 from validCurrency rejects the row, and the error
                ' message names the offending value.
                If result <> 1 Then
                    .addRowError("The value '" & currencyID & "' in field Currency is not valid")
                End If
            End With

            Return Not validation.rowErrorsExist()
        End Function

        ''' <summary>
        ''' Checks the required fields. For AccountType 23, a VendorKey is also required.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                .required("AccountNumber")
                .required("AccountName")
                .required("AccountType")
                If (.getFieldValue("AccountType", 0) = 23) Then
                    .required("VendorKey")
                End If
            End With
            Return Not validation.rowErrorsExist
        End Function

#End Region

#End Region

    End Class

#Region "Supporting Classes"

    Partial Class GL

        ''' <summary>
        ''' Holds one field definition of a positive-pay flat-file layout: its caption, its
        ''' StartIndex to EndIndex span, its value, and its void, alignment, placeholder, format and
        ''' grouping options.
        ''' </summary>
        Private Class PositivePayField

            Public Property FlatFileDetailKey As Long
            Public Property FlatFileKey As Long
            Public Property FieldCaption As String
            Public Property StartIndex As Integer
            Public Property EndIndex As Integer
            Public Property FieldValue As String
            Public Property ValueIsFieldName As Byte
            Public Property VoidOverride As Byte
            Public Property VoidOverrideValue As String
            Public Property Alignment As Integer
            Public Property Placeholder As String
            Public Property RecordType As Integer
            Public Property Required As Byte
            Public Property Format As Integer
            Public Property GroupingFunction As Integer

            Public Sub New()
                'required empty constructor

            End Sub

            ''' <summary>
            ''' Fills every property except FlatFileDetailKey, which stays 0. GroupingFunction
            ''' defaults to 0 when omitted.
            ''' </summary>
            Public Sub New(ByVal FlatFileKey As Long, ByVal FieldCaption As String, ByVal StartIndex As Integer, ByVal EndIndex As Integer, ByVal FieldValue As String, ByVal ValueIsFieldName As Byte, ByVal VoidOverride As Byte, ByVal VoidOverrideValue As String, ByVal Alignment As Integer, ByVal Placeholder As String, ByVal RecordType As Integer, ByVal Required As Byte, ByVal Format As Integer, Optional ByVal GroupingFunction As Integer = 0)
                Me.FlatFileKey = FlatFileKey
                Me.FieldCaption = FieldCaption
                Me.StartIndex = StartIndex
                Me.EndIndex = EndIndex
                Me.FieldValue = FieldValue
                Me.ValueIsFieldName = ValueIsFieldName
                Me.VoidOverride = VoidOverride
                Me.VoidOverrideValue = VoidOverrideValue
                Me.Alignment = Alignment
                Me.Placeholder = Placeholder
                Me.RecordType = RecordType
                Me.Required = Required
                Me.Format = Format
                Me.GroupingFunction = GroupingFunction
            End Sub
            ''' <summary>
            ''' With asNew set, both keys stay 0, so the copy is not tied to the stored layout or
            ''' detail row. Every column read here must hold a non-null value that converts to its
            ''' property's type.
            ''' </summary>
            Public Sub New(ByVal record As DataRow, Optional ByVal asNew As Boolean = False)
                If Not asNew Then FlatFileDetailKey = record("FlatFileDetailKey")
                If Not asNew Then FlatFileKey = record("FlatFileKey")
                FieldCaption = record("FieldCaption")
                StartIndex = record("StartIndex")
                EndIndex = record("EndIndex")
                FieldValue = record("FieldValue")
                ValueIsFieldName = record("ValueIsFieldName")
                VoidOverride = record("VoidOverride")
                VoidOverrideValue = record("VoidOverrideValue")
                Alignment = record("Alignment")
                Placeholder = record("Placeholder")
                RecordType = record("RecordType")
                Required = record("Required")
                Format = record("Format")
                GroupingFunction = record("GroupingFunction")
            End Sub
        End Class

    End Class

#End Region

End Namespace
