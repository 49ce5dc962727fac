' Serves a read-only client billing endpoint: ClientBilling resolves an encrypted client key from
' the query string and hands it to ClientBillingService, then turns the load status into a 404, a
' 403 or a "client" payload. The service checks that the client row belongs to the caller's
' company and is billable, then checks view rights. It then builds client details, project
' defaults and billing sections from that one DataRow, and applies field security to the whole
' result. Card numbers are reduced to their last four digits. CustomFieldX separately lists an
' entity's custom field definitions, with duplicates removed by label.
Imports System.Globalization
Imports System.Text
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    ''' <summary>
    ''' Detail is set only for an Allowed result; NotFound and AccessDenied results leave it
    ''' Nothing.
    ''' </summary>
    Public Class ClientBillingLoadResult
        Public Property Status As ClientBillingLoadStatus
        Public Property Detail As ASObject
    End Class

    Public Class ClientBilling
        Inherits APIBase

        Sub New(ByVal path As String)
            Me.path = path
        End Sub

        Public Overrides Sub getHandler()
            Dim clientKey As Long
            ' The If(..., String.Empty) keeps Trim from running on Nothing when the "key"
            ' parameter is absent, so a missing key is rejected with a 400 like an empty one.
            If Not tryResolveOpaqueClientKey(If(request.QueryString("key"), String.Empty).Trim(), clientKey) Then
                addError("-2", "clients")
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            ' Any exception from the service, including data or rights lookups, is logged with the
            ' company key and returned as a 500 with a generic message, so exception detail never
            ' reaches the response.
            Try
                Dim result As ClientBillingLoadResult = New ClientBillingService(companyKey, userKey).Load(clientKey)
                Select Case result.Status
                    Case ClientBillingLoadStatus.NotFound
                        appendError("Client not found.", "", 0, StatusCodes.NOT_FOUND)
                        setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")

                    Case ClientBillingLoadStatus.AccessDenied
                        appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                        setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")

                    Case ClientBillingLoadStatus.Allowed
                        data("client") = result.Detail
                End Select
            Catch ex As Exception
                u.logError("Client Billing API failed for company " & companyKey & ": " & ex.ToString())
                appendError("Unable to load Client Billing.", "", 0, StatusCodes.INTERNAL_SERVER_ERROR)
                setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR, 0, "application/json")
            End Try
        End Sub

        ''' <summary>
        ''' Only opaque keys are accepted: a plain numeric value such as "123" returns False even if
        ''' that client exists. The decrypted text must parse to a Long greater than zero, and any
        ''' exception from Decrypt gives False with clientKey reset to 0.
        ''' </summary>
        Private Function tryResolveOpaqueClientKey(ByVal value As String, ByRef clientKey As Long) As Boolean
            clientKey = 0
            If value.Length = 0 Then Return False
            Dim plainKey As Long
            If Long.TryParse(value, plainKey) Then Return False

            Try
                Return Long.TryParse(Decrypt(value), clientKey) AndAlso clientKey > 0
            Catch
                clientKey = 0
                Return False
            End Try
        End Function

        ''' <summary>
        ''' POST, PUT and DELETE all reply through responseInvalid, so the endpoint can only be
        ''' read.
        ''' </summary>
        Public Overrides Sub postHandler()
            responseInvalid()
        End Sub

        Public Overrides Sub putHandler()
            responseInvalid()
        End Sub

        Public Overrides Sub deleteHandler()
            responseInvalid()
        End Sub
    End Class

    Public NotInheritable Class ClientBillingPaymentSecurity
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Non-digits are stripped before counting, so "4111-1111-1111-1234" yields 16 digits and
        ''' "**** **** **** 1234". Nothing or an empty value gives an empty string and returns
        ''' Nothing.
        ''' </summary>
        Public Shared Function MaskCardNumber(ByVal decryptedValue As Object) As String
            Dim digits As New StringBuilder()
            Dim value As String = Convert.ToString(decryptedValue)
            For Each ch As Char In value
                If Char.IsDigit(ch) Then digits.Append(ch)
            Next

            ' Fewer than 12 digits returns Nothing, and BuildBilling then leaves out the whole
            ' card summary.
            If digits.Length < 12 Then Return Nothing
            Return "**** **** **** " & digits.ToString(digits.Length - 4, 4)
        End Function
    End Class

    Public Class ClientBillingService
        Private ReadOnly companyKey As Long
        Private ReadOnly userKey As Long
        Private ReadOnly f As New GALTEVIO.Framework.Functions()
        Private ReadOnly u As New GALTEVIO.Framework.Utilities()
        ''' <summary>
        ''' Built once per service instance from the caller's user and company keys and reused for
        ''' every checkAccess call below.
        ''' </summary>
        Private ReadOnly rights As GALTEVIO.Framework.Rights

        Sub New(ByVal companyKey As Long, ByVal userKey As Long)
            Me.companyKey = companyKey
            Me.userKey = userKey
            rights = New GALTEVIO.Framework.Rights(userKey, companyKey, True)
        End Sub

        ''' <summary>
        ''' The order of checks decides the status. A non-positive key, a missing row, another
        ''' company's client or a non-billable client all report NotFound before any rights check. A
        ''' caller without view rights therefore cannot tell such clients apart from ones that do
        ''' not exist.
        ''' </summary>
        Public Function Load(ByVal clientKey As Long) As ClientBillingLoadResult
            If clientKey <= 0 Then Return NotFound()

            Dim company As DataRow = f.GetCompanyRow(clientKey)
            ' longValue turns a null or non-numeric owner into 0, which matches only when
            ' companyKey is itself 0.
            If company Is Nothing OrElse longValue(company("OwnerCompanyKey")) <> companyKey OrElse Not booleanValue(company("BillableClient")) Then
                Return NotFound()
            End If

            If Not rights.checkAccess(companyKey, "tCompany", clientKey, "cm_viewclientlist", True, False, False, "") Then
                Return New ClientBillingLoadResult() With {
                    .Status = ClientBillingLoadStatus.AccessDenied
                }
            End If

            ' One security context is shared by the section builders and the final Apply call.
            Dim security As New APIFieldSecurityContext(companyKey, userKey)
            Dim detail As New ASObject()
            detail("clientDetails") = BuildClientDetails(company, security)
            detail("projectDefaults") = BuildProjectDefaults(company, security)
            detail("billing") = BuildBilling(company, security)

            ' Apply runs after all three sections are assembled, so every field any builder adds
            ' passes through it before wrapping.
            APIFieldSecurity.Apply(APIFieldSecuritySurface.ClientBilling, Nothing, detail, security)

            Return New ClientBillingLoadResult() With {
                .Status = ClientBillingLoadStatus.Allowed,
                .Detail = APIEntityDetailService.BuildApprovalEntityDetail(APIEntityDetailResult.AllowedResult("clients", clientKey, detail))
            }
        End Function

        Private Function NotFound() As ClientBillingLoadResult
            Return New ClientBillingLoadResult() With {
                .Status = ClientBillingLoadStatus.NotFound
            }
        End Function

        Private Function BuildClientDetails(ByVal company As DataRow, ByVal security As APIFieldSecurityContext) As ASObject
            ' Fields writes each existing column under its lower-camel name, for example
            ' "CustomerID" becomes "customerID"; absent columns add no key.
            Dim detail As ASObject = Fields(company, "CompanyName", "CustomerID", "Phone", "Fax", "WebSite", "DateUpdated")
            AddRelated(detail, "primaryContact", company, "PrimaryContact", "tUser_Contact", "ContactName", "UserRole")
            AddRelated(detail, "accountManager", company, "AccountManagerKey", "tUser", "AccountManagerName")
            AddRelated(detail, "projectManager", company, "ProjectManagerKey", "tUser", "ProjectManagerName")
            AddRelated(detail, "salesPerson", company, "SalesPersonKey", "tUser", "SalesPersonName")
            AddRelated(detail, "modifiedBy", company, "ModifiedBy", "tUser", "ModifiedByName")
            ' Main address columns on the company row carry the "D" prefix, so "DCity" is copied
            ' as "city".
            AddAddress(detail, "mainAddress", company, "DefaultAddressKey", "D")
            Return detail
        End Function

        Private Function BuildProjectDefaults(ByVal company As DataRow, ByVal security As APIFieldSecurityContext) As ASObject
            Dim detail As ASObject = Fields(company, "ProjectColor", "NextCampaignNum", "NextProjectNum", "GetRateFrom", "HourlyRate", "GetMarkupFrom")
            CopyValue(detail, company, "IOBillAt", "ioBillAt")
            CopyValue(detail, company, "BCBillAt", "bcBillAt")
            CopyBoolean(detail, company, "DefaultProjectsNonBillable", "defaultProjectsNonBillable")
            CopyBoolean(detail, company, "LockLaborRate", "lockLaborRate")
            CopyBoolean(detail, company, "LockMarkupFrom", "lockMarkupFrom")

            ' Each raw code is kept and a label added beside it. GetRateFrom 5 gives "Rate Sheet",
            ' while unlisted codes such as 3 give Nothing. A null code becomes 0 through
            ' longValue: that yields Nothing here but "Do Not Prebill" from PrebillLabel, where 0
            ' is a listed case.
            detail("getRateFromDescription") = RateSourceLabel(longValue(company("GetRateFrom")))
            detail("getMarkupFromDescription") = MarkupSourceLabel(longValue(company("GetMarkupFrom")))
            detail("prebillInsertionsAtDescription") = PrebillLabel(longValue(company("IOBillAt")))
            detail("prebillBroadcastAtDescription") = PrebillLabel(longValue(company("BCBillAt")))

            CopyValue(detail, company, "CurrencyDescription", "currencyDescription")
            AddRelated(detail, "glCompany", company, "GLCompanyKey", "tGLCompany", "GLCompanyName")
            AddRelated(detail, "billingManager", company, "BillingManagerKey", "tUser", "BillingManagerName")
            ' projectManager also appears in clientDetails; each section is its own ASObject, so
            ' the same name does not collide.
            AddRelated(detail, "projectManager", company, "ProjectManagerKey", "tUser", "ProjectManagerName")

            CopyBoolean(detail, company, "RequireCommentsOnTime", "requireCommentsOnTime")
            Return detail
        End Function

        Private Function BuildBilling(ByVal company As DataRow, ByVal security As APIFieldSecurityContext) As ASObject
            Dim detail As ASObject = Fields(company, "BillingName", "Comments", "AvalaraTaxExemptReason", "EstimateLaborTaxableDescription", "DefaultBillingMethod", "OneInvoicePer", "DefaultARLineFormat", "DefaultFFLineFormat")
            CopyBoolean(detail, company, "ParentCompany", "parentCompany")
            CopyBoolean(detail, company, "Overhead", "overhead")
            CopyBoolean(detail, company, "DefaultProjectsNonBillable", "defaultProjectsNonBillable")
            CopyBoolean(detail, company, "DefaultExpensesNotIncluded", "defaultExpensesNotIncluded")

            detail("billingMethodDescription") = BillingMethodLabel(longValue(company("DefaultBillingMethod")))
            detail("oneInvoicePerDescription") = OneInvoicePerLabel(longValue(company("OneInvoicePer")))
            detail("arLineFormatDescription") = ARLineFormatLabel(longValue(company("DefaultARLineFormat")))
            ' The fixed-fee line format is labelled with the same table as the AR line format.
            detail("fixedFeeLineFormatDescription") = ARLineFormatLabel(longValue(company("DefaultFFLineFormat")))

            AddRelated(detail, "parentClient", company, "ParentCompanyKey", "tCompany", "ParentCompanyName")
            AddRelated(detail, "billingContact", company, "BillingEmailContact", "tUser_Contact", "BillingEmailContactName")
            AddAddress(detail, "billingAddress", company, "BillingAddressKey", "DB")
            AddRelated(detail, "defaultSalesAccount", company, "DefaultSalesAccountKey", "tGLAccount", "DefaultSalesAccountNumber", "DefaultSalesAccountName")
            AddRelated(detail, "defaultARAccount", company, "DefaultARAccountKey", "tGLAccount", "DefaultARAccountNumber", "DefaultARAccountName")
            AddRelated(detail, "defaultRetainer", company, "DefaultRetainerKey", "tRetainer", "DefaultRetainerTitle")

            ' The card summary, including holder name and expiry, is added only when masking
            ' succeeds. A blank, undecryptable or too-short card number leaves out the whole
            ' cardSummary.
            Dim maskedCard As String = MaskedCardNumber(company("CCNumber"))
            If maskedCard IsNot Nothing Then
                Dim card As New ASObject()
                card("maskedCardNumber") = maskedCard
                CopyValue(card, company, "CardHolderName", "cardHolderName")
                CopyValue(card, company, "ExpMonth", "expirationMonth")
                CopyValue(card, company, "ExpYear", "expirationYear")
                detail("cardSummary") = card
            End If

            ' The ACH block depends on the ACHLoginID preference condition. Its Count is greater
            ' than zero whenever either column exists in the row, even if the value is null,
            ' because CopyValue writes Nothing for DBNull.
            If security.Allows(APIFieldSecurityConditionKind.NonBlankPreference, "ACHLoginID", True) Then
                Dim ach As New ASObject()
                CopyValue(ach, company, "ACHAccountType", "accountType")
                CopyValue(ach, company, "ACHNameOnAccount", "nameOnAccount")

                If ach.Count > 0 Then detail("achSummary") = ach
            End If

            Return detail
        End Function

        ''' <summary>
        ''' A DBNull column converts to an empty string and returns Nothing before any decryption.
        ''' Any exception from decryption also returns Nothing, so a bad card value never fails the
        ''' whole load.
        ''' </summary>
        Private Function MaskedCardNumber(ByVal encryptedValue As Object) As String
            Dim cipherText As String = Convert.ToString(encryptedValue).Trim()
            If cipherText.Length = 0 Then Return Nothing

            Try
                Return ClientBillingPaymentSecurity.MaskCardNumber(u.Decrypt(cipherText, True, False))
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' A key of zero or less, including a null or non-numeric one, or a failed checkAccess on
        ''' accessEntity leaves the entry out entirely. Otherwise the value columns are copied under
        ''' lower-camel names, and the entry is attached only if at least one column existed.
        ''' </summary>
        Private Sub AddRelated(ByVal target As ASObject, ByVal name As String, ByVal source As DataRow, ByVal keyField As String, ByVal accessEntity As String, ByVal ParamArray valueFields As String())
            Dim key As Long = longValue(source(keyField))
            If key <= 0 OrElse Not rights.checkAccess(companyKey, accessEntity, key, "", True, False, False, "") Then Return

            Dim detail As New ASObject()
            For Each fieldName As String In valueFields
                CopyValue(detail, source, fieldName, LowerCamel(fieldName))
            Next

            If detail.Count > 0 Then target(name) = detail
        End Sub

        ''' <summary>
        ''' Address values live on the company row itself under a prefix, and access is checked
        ''' against tAddress using the address key. For example, prefix "DB" maps "DBPostalCode" to
        ''' "postalCode".
        ''' </summary>
        Private Sub AddAddress(ByVal target As ASObject, ByVal name As String, ByVal source As DataRow, ByVal keyField As String, ByVal prefix As String)
            Dim addressKey As Long = longValue(source(keyField))
            If addressKey <= 0 OrElse Not rights.checkAccess(companyKey, "tAddress", addressKey, "", True, False, False, "") Then Return

            Dim detail As New ASObject()
            Dim addressFields As String() = {"AddressName", "Address1", "Address2", "Address3", "City", "State", "PostalCode", "Country"}
            For Each fieldName As String In addressFields
                CopyValue(detail, source, prefix & fieldName, LowerCamel(fieldName))
            Next

            If detail.Count > 0 Then target(name) = detail
        End Sub

        Private Function Fields(ByVal source As DataRow, ByVal ParamArray names As String()) As ASObject
            Dim detail As New ASObject()
            For Each fieldName As String In names
                CopyValue(detail, source, fieldName, LowerCamel(fieldName))
            Next
            Return detail
        End Function

        ''' <summary>
        ''' There are three outcomes: a missing column writes no key, DBNull writes the key with
        ''' Nothing, and a Date is written as round-trip "o" text in the invariant culture so its
        ''' output does not depend on server locale.
        ''' </summary>
        Private Sub CopyValue(ByVal target As ASObject, ByVal source As DataRow, ByVal sourceName As String, ByVal targetName As String)
            If source Is Nothing OrElse Not source.Table.Columns.Contains(sourceName) Then Return

            Dim value As Object = source(sourceName)
            If Convert.IsDBNull(value) Then value = Nothing
            If TypeOf value Is Date Then value = DirectCast(value, Date).ToString("o", CultureInfo.InvariantCulture)
            target(targetName) = value
        End Sub

        ''' <summary>
        ''' DBNull becomes Nothing rather than False, so an unset flag stays distinguishable from a
        ''' false one in the output.
        ''' </summary>
        Private Sub CopyBoolean(ByVal target As ASObject, ByVal source As DataRow, ByVal sourceName As String, ByVal targetName As String)
            If source Is Nothing OrElse Not source.Table.Columns.Contains(sourceName) Then Return

            If Convert.IsDBNull(source(sourceName)) Then
                target(targetName) = Nothing
            Else
                target(targetName) = booleanValue(source(sourceName))
            End If
        End Sub

        ''' <summary>
        ''' Only the first character is lowered, so "BCBillAt" would become "bCBillAt";
        ''' BuildProjectDefaults passes "bcBillAt" explicitly instead. The name must not be empty,
        ''' since name(0) is read.
        ''' </summary>
        Private Function LowerCamel(ByVal name As String) As String
            Return Char.ToLowerInvariant(name(0)) & name.Substring(1)
        End Function

        ''' <summary>
        ''' Parse failures leave the result at 0: DBNull converts to "" and gives 0, and "12.5" also
        ''' gives 0.
        ''' </summary>
        Private Function longValue(ByVal value As Object) As Long
            Dim result As Long
            Long.TryParse(Convert.ToString(value), result)
            Return result
        End Function

        ''' <summary>
        ''' Numeric text counts as true when it is non-zero, so "1" and "-1" are true. Otherwise
        ''' "True" or "False" is parsed, and anything else, null included, is False.
        ''' </summary>
        Private Function booleanValue(ByVal value As Object) As Boolean
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return False

            Dim longResult As Long
            If Long.TryParse(Convert.ToString(value), longResult) Then Return longResult <> 0

            Dim boolResult As Boolean
            Return Boolean.TryParse(Convert.ToString(value), boolResult) AndAlso boolResult
        End Function

        ''' <summary>
        ''' All label tables return Nothing for codes they do not list, so an unknown stored value
        ''' yields a null description rather than an error.
        ''' </summary>
        Private Function RateSourceLabel(ByVal value As Long) As String
            Select Case value
                Case 1 : Return "Client"
                Case 2 : Return "Project"
                Case 4 : Return "Service"
                Case 5 : Return "Rate Sheet"
                Case 6 : Return "Task"
                Case 9 : Return "Billing Title"
                Case 10 : Return "Billing Title Rate Sheet"
                Case Else : Return Nothing
            End Select
        End Function

        Private Function MarkupSourceLabel(ByVal value As Long) As String
            Select Case value
                Case 1 : Return "Client"
                Case 2 : Return "Project"
                Case 3 : Return "Item"
                Case 4 : Return "Item Rate Sheet"
                Case Else : Return Nothing
            End Select
        End Function

        Private Function PrebillLabel(ByVal value As Long) As String
            Select Case value
                Case 0 : Return "Do Not Prebill"
                Case 1 : Return "Net"
                Case 2 : Return "Gross"
                Case Else : Return Nothing
            End Select
        End Function

        Private Function BillingMethodLabel(ByVal value As Long) As String
            Select Case value
                Case 1 : Return "Time and Materials"
                Case 2 : Return "Fixed Fee"
                Case 3 : Return "Retainer"
                Case Else : Return Nothing
            End Select
        End Function

        Private Function OneInvoicePerLabel(ByVal value As Long) As String
            Select Case value
                Case 0 : Return "Project"
                Case 1 : Return "Client"
                Case 2 : Return "Parent Client"
                Case 3 : Return "Division"
                Case 4 : Return "Product"
                Case 5 : Return "Campaign"
                Case Else : Return Nothing
            End Select
        End Function

        Private Function ARLineFormatLabel(ByVal value As Long) As String
            Select Case value
                Case 0 : Return "Project"
                Case 1 : Return "Item"
                Case 2 : Return "Service"
                Case 3 : Return "Billing Item"
                Case 4 : Return "Billing Item and Item"
                Case 8 : Return "Project then Billing Item and Item"
                Case 9 : Return "Billing Item and Item"
                Case Else : Return Nothing
            End Select
        End Function
    End Class

    Public Class CustomFieldX
        Inherits APIBase

        Sub New(ByVal path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' Output is produced only when the query string has keys and "entity" is non-blank;
        ''' otherwise nothing is added to data.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim fieldData As New ASObject
            Dim cf As New GALTEVIO.Framework.CustomFields
            Dim tempfield As ASObject
            Dim fields As ArrayList = New ArrayList(300)
            Dim entity As String = ""
            Dim rreq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim rreqdata As New ASObject()
            Dim dt As New DataTable

            Try
                If request.QueryString.HasKeys Then
                    If u.OverrideBlank(request.QueryString("entity")).Length Then
                        entity = request.QueryString("entity")
                        dt = cf.getFieldDefinitions(companyKey, entity, -1)

                        For Each field As Object In dt.Rows
                            If field("DisplayType") <> 8 Then
                                tempfield = New ASObject
                                ' The key joins entity and field name, so entity "project" with
                                ' field "Color" gives "CF_project_Color".
                                tempfield.Add("key", "CF_" & entity & "_" & field("FieldName"))
                                tempfield.Add("label", field("Caption"))
                                tempfield.Add("require", field("Required"))
                                ' "require" always carries the raw Required value, and "required"
                                ' = 1 is added only when it is true.
                                If field("Required") Then tempfield.Add("required", 1)
                                If Not IsNothing(field("ValueList")) Then
                                    If field("ValueList").ToString.Length Then
                                        Dim choices As New List(Of String)
                                        ' The pipe-separated ValueList becomes a list, so
                                        ' "Low|High" gives choices ["Low", "High"].
                                        For Each choice In field("ValueList").split("|")
                                            choices.Add(choice)
                                        Next
                                        tempfield.Add("choices", choices)
                                    End If
                                End If
                                ' A definition whose label matches one already collected is
                                ' dropped, so only the first field with a given caption is kept.
                                If getFieldIndex(fields.ToArray, tempfield) = -1 Then
                                    fields.Add(tempfield)
                                End If
                            End If
                        Next
                        data.Add("customFields", fields)
                    End If
                End If
            Catch ex As Exception
                ' On failure only the exception message is reported, and customFields is not added
                ' to data.
                appendError("Unknown error: " & ex.Message, "", 500)
            End Try

        End Sub

        ''' <summary>
        ''' Compares the given attribute, "label" by default, against each collected field and
        ''' returns the first matching index, or -1 when none match or the array is empty.
        ''' </summary>
        Private Function getFieldIndex(ByVal fieldArray As Array, ByVal field As ASObject, Optional ByVal attribute As String = "label") As Long
            Dim result As Long = -1

            For i As Long = 0 To fieldArray.Length - 1
                Dim iField As ASObject = fieldArray(i)
                If iField(attribute) = field(attribute) Then
                    result = i
                    Exit For
                End If
            Next

            Return result
        End Function

        Public Overrides Sub postHandler()
        End Sub

        Public Overrides Sub putHandler()
        End Sub

        Public Overrides Sub deleteHandler()
        End Sub

    End Class
End Namespace
