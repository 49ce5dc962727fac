' Resolves postal addresses for GL companies, companies, clients and projects, and turns
' user-entered codes (address names, client and vendor IDs, items, campaigns, markets, GL accounts
' and others) into numeric keys through the procedures named in each call. Every lookup follows
' the same order: d.RemoveParameters(False), then its d.AddParameter calls, then an Execute or
' ExecNonQuery call, then a read of the returned row, table or d.ReturnValue. The Valid* functions
' share one return convention. A blank input gives OverrideIfBlank (default -1), a lookup with no
' match gives 0, and a match gives a positive key. Callers can therefore tell "not supplied" apart
' from "not found".
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports System.Web.HttpContext

Partial Public Class Functions

#Region " Functions.Addresses "

    ''' <summary>
    ''' Builds the address from the GL company only when its delivery fields are complete. Otherwise
    ''' it uses the company's default address. The result can be an empty ASObject when neither
    ''' source has an address.
    ''' </summary>
    Public Function GetCompanyAddress(ByVal GLCompanyKey As Long, ByVal CompanyKey As Long) As ASObject
        Dim mydata As New ASObject
        'Try to get the GL Company address
        If GLCompanyKey > 0 Then
            ' The GL company row is fetched only for a positive GLCompanyKey, so a key of 0 or
            ' below goes straight to the company fallback.
            Dim GLCompany As ASObject = u.getASObjectFromDataRow(GetGLCompanyRow(GLCompanyKey), False)
            If GLCompany IsNot Nothing Then
                ' All three of DAddress1, DCity and DPostalCode must be non-blank, so a partial GL
                ' address is dropped entirely. For example, address and city with an empty postal
                ' code leaves mydata empty, and the company address is used instead.
                If u.OverrideBlank(GLCompany("DAddress1")).Length > 0 And u.OverrideBlank(GLCompany("DCity")).Length > 0 And u.OverrideBlank(GLCompany("DPostalCode")).Length > 0 Then
                    mydata.Add("Address1", u.OverrideBlank(GLCompany("DAddress1")))
                    mydata.Add("Address2", u.OverrideBlank(GLCompany("DAddress2")))
                    mydata.Add("Address3", u.OverrideBlank(GLCompany("DAddress3")))
                    mydata.Add("City", u.OverrideBlank(GLCompany("DCity")))
                    mydata.Add("State", u.OverrideBlank(GLCompany("DState")))
                    mydata.Add("Country", u.OverrideBlank(GLCompany("DCountry")))
                    mydata.Add("PostalCode", u.OverrideBlank(GLCompany("DPostalCode")))
                End If
            End If
        End If

        'if no GL Company address, try to get the company address
        If mydata Is Nothing Or mydata.Count = 0 Then
            ' The fallback runs only when the GL step added no fields.
            Dim company As ASObject = u.getASObjectFromDataRow(GetCompanyRow(CompanyKey), False)
            ' Without a positive DefaultAddressKey no address query runs, and the empty ASObject
            ' created at the start is returned.
            If u.OverrideBlank((company("DefaultAddressKey")), 0, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@AddressKey", company("DefaultAddressKey"), 0, 0)
                mydata = d.ExecuteASObject("sptAddressGet")
            End If
        End If
        ' Callers get either the seven GL delivery fields, renamed without the D prefix, or
        ' whatever sptAddressGet returns. The two shapes come from different sources.
        Return mydata
    End Function

    ''' <summary>
    ''' Traced by mode. With invoiceAddressKey = 25, address 25 is returned directly. With -1 and a
    ''' positive DefaultAddressKey, the default address is returned. With -1 and no default key, the
    ''' code falls through to the same billing-then-default search that mode 0 uses.
    ''' </summary>
    Public Function GetClientAddress(ByVal clientKey As Long, Optional ByVal invoiceAddressKey As Long = 0) As ASObject
        '0 = find best address
        '-1 = default address
        '> 0 specify address key
        Dim mydata As New ASObject
        If invoiceAddressKey > 0 Then
            'attempt to get address override passed
            d.RemoveParameters(False)
            d.AddParameter("@AddressKey", invoiceAddressKey, 0, 0)
            ' The override is returned as-is, without reading the client row and without checking
            ' that the address belongs to clientKey.
            mydata = d.ExecuteASObject("sptAddressGet")
            Return mydata
        End If

        ' The client is read with GetCompanyRow, so clientKey is a company key.
        Dim client As ASObject = u.getASObjectFromDataRow(GetCompanyRow(clientKey), False)
        If invoiceAddressKey = -1 Then
            'attempt to get default address 
            If u.OverrideBlank(client("DefaultAddressKey"), 0, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@AddressKey", client("DefaultAddressKey"), 0, 0)
                mydata = d.ExecuteASObject("sptAddressGet")
                Return mydata
            End If
        End If

        'attempt to get billing address
        If u.OverrideBlank(client("BillingAddressKey"), 0, "") > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@AddressKey", client("BillingAddressKey"), 0, 0)
            ' When BillingAddressKey is not positive, mydata stays the empty ASObject from the
            ' start, which triggers the default-address step below.
            mydata = d.ExecuteASObject("sptAddressGet")
        End If

        'attempt to get default address if billing address was not found
        If mydata Is Nothing Or mydata.Count = 0 Then
            ' This second default-address attempt also serves mode -1 when its earlier default
            ' check failed. In that case it finds no key again and leaves mydata empty.
            If u.OverrideBlank((client("DefaultAddressKey")), 0, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@AddressKey", client("DefaultAddressKey"), 0, 0)
                mydata = d.ExecuteASObject("sptAddressGet")
            End If
        End If
        ' The result may be empty when the client has neither a billing key nor a default key.
        Return mydata
    End Function

    ''' <summary>
    ''' Reads the project's address keys with sptProjectAddressGet, then loads only the address
    ''' named by TaxAddressKey. A projectKey of 0 or below, or a missing TaxAddressKey, returns an
    ''' empty ASObject.
    ''' </summary>
    Public Function GetProjectAddress(ByVal projectKey As Long) As ASObject
        Dim data As New ASObject
        Dim obj As New ASObject
        If projectKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            obj = d.ExecuteASObject("sptProjectAddressGet")
            If u.OverrideBlank((obj("TaxAddressKey")), 0, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@AddressKey", obj("TaxAddressKey"), 0, 0)
                data = d.ExecuteASObject("sptAddressGet")
                Return data
            End If

        End If
        ' This is reached with the initial empty ASObject whenever no tax address was loaded.
        Return data
    End Function

#End Region

#Region " Functions.Validations "

    ''' <summary>
    ''' Looks up an address by name within the company. A blank name (Len also treats Nothing as
    ''' blank) returns OverrideIfBlank, and an unmatched name returns 0.
    ''' </summary>
    Public Function ValidAddressName(ByVal CompanyKey As Long, ByVal AddressName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(AddressName) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            ' The name is trimmed and then cut to 100 characters before the lookup. For example, "
            ' Main Office  " is sent as "Main Office", and a 120-character name is sent as its
            ' first 100 characters.
            d.AddParameter("@AddressName", Left(AddressName.Trim, 100), 0, 0)
            Dim row As DataRow = d.ExecuteDataRow("sptAddressGetByAddressName")
            If row Is Nothing Then
                Return 0
            Else
                ' The AddressKey column value is returned as found in the row.
                Return row("AddressKey")
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True whenever sptValidateEntityKey yields any row for the company, entity and key.
    ''' Entity is passed untrimmed and uncut.
    ''' </summary>
    Public Function ValidEntityKey(ByVal CompanyKey As Long, ByVal Entity As String, ByVal EntityKey As Long) As Boolean
        If Len(EntityKey) = 0 Then
            Return False
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@Entity", Entity, 0, 0)
            d.AddParameter("@EntityKey", EntityKey, 0, 0)
            Dim row As DataRow = d.ExecuteDataRow("spValidateEntityKey")
            If row Is Nothing Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Retainer titles are matched within one client as well as one company. A blank title returns
    ''' OverrideIfBlank, and a trimmed title is cut to 100 characters.
    ''' </summary>
    Public Function ValidRetainer(ByVal CompanyKey As Long, ByVal ClientKey As Long, ByVal Title As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(Title) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@ClientKey", ClientKey, 0, 0)
            d.AddParameter("@Title", Left(Title.Trim, 100), 0, 0)
            Dim row As DataRow = d.ExecuteDataRow("sptRetainerGetByTitle")
            If row Is Nothing Then
                Return 0
            Else
                Return u.OverrideNull(row("RetainerKey"))
            End If
        End If
    End Function

    ''' <summary>
    ''' A ClientKey of 0 is treated like a blank request ID and returns OverrideIfBlank without a
    ''' lookup. Status defaults to APTaskStatus.AwaitingSubmission and is passed on with the request
    ''' ID untrimmed.
    ''' </summary>
    Public Function ValidProjectRequest(ByVal CompanyKey As Long, ByVal ClientKey As Long, ByVal ProjectRequestID As String, Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal Status As Integer = APTaskStatus.AwaitingSubmission) As Long
        If Len(ProjectRequestID) = 0 Or ClientKey = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@ClientKey", ClientKey, 0, 0)
            d.AddParameter("@RequestID", ProjectRequestID, 0, 0)
            d.AddParameter("@Status", Status, 0, 0)
            ' The key comes from d.ReturnValue after the call, not from a result row.
            d.ExecNonQuery("sptRequestValidID")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' No As clause is given, so the result is typed Object. A blank ID returns 0 here, which makes
    ''' blank and not-found look the same to a caller.
    ''' </summary>
    Public Function ValidProjectRequestID(ByVal CompanyKey As Long, ByVal ProjectRequestID As String, Optional ByVal OverrideIfBlank As Long = -1)
        If Len(ProjectRequestID) = 0 Then
            Return 0
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@RequestID", ProjectRequestID, 0, 0)

            Dim row As DataRow = d.ExecuteDataRow("sptRequestGetByID")
            If row Is Nothing Then
                Return 0
            Else
                Return u.OverrideNull(row("RequestKey"))
            End If
        End If
    End Function

    ''' <summary>
    ''' Unlike ValidClientRestrict, ActiveOnly has no default here and must be supplied. The
    ''' customer ID is trimmed and cut to 75 characters.
    ''' </summary>
    Public Function ValidClient(ByVal CompanyKey As Long, ByVal CustomerID As String, ByVal ActiveOnly As Short, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(CustomerID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@CustomerID", Left(CustomerID.Trim, 75), 0, 0)
            d.AddParameter("@ActiveOnly", ActiveOnly, 0, 0)
            d.ExecNonQuery("sptCompanyValidClient")
            ' Any return value of 0 or below is reported as 0, so callers see only "found with
            ' key" or "not found".
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Same 75-character customer ID handling as ValidClient, plus SearchMode (default
    ''' "transactions"), GLCompanyKey and UserKey, which are passed to
    ''' sptCompanyRestrictValidClient. ActiveOnly defaults to 1.
    ''' </summary>
    Public Function ValidClientRestrict(ByVal CompanyKey As Long, ByVal CustomerID As String, Optional ByVal ActiveOnly As Short = 1, Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal GLCompanyKey As Long = 0, Optional ByVal UserKey As Long = 0, Optional ByVal SearchMode As String = "transactions") As Long

        If Len(CustomerID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@CustomerID", Left(CustomerID.Trim, 75), 0, 0)
            d.AddParameter("@SearchMode", SearchMode, 0, 0)
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
            d.AddParameter("@UserKey", UserKey, 0, 0)
            d.AddParameter("@ActiveOnly", ActiveOnly, 0, 0)
            d.ExecNonQuery("sptCompanyRestrictValidClient")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Billing group codes are trimmed and cut to 50 characters. They are passed with the same
    ''' SearchMode, GLCompanyKey, UserKey and ActiveOnly scoping as the restricted client lookup.
    ''' </summary>
    Public Function ValidBillingGroup(ByVal CompanyKey As Long, ByVal BillingGroupCode As String, ByVal ActiveOnly As Short, Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal GLCompanyKey As Long = 0, Optional ByVal UserKey As Long = 0, Optional ByVal SearchMode As String = "transactions") As Long

        If Len(BillingGroupCode) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@BillingGroupCode", Left(BillingGroupCode.Trim, 50), 0, 0)
            d.AddParameter("@SearchMode", SearchMode, 0, 0)
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
            d.AddParameter("@UserKey", UserKey, 0, 0)
            d.AddParameter("@ActiveOnly", ActiveOnly, 0, 0)
            d.ExecNonQuery("sptBillingGroupValid")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function


    ''' <summary>
    ''' A blank project number always returns -1 here; there is no OverrideIfBlank parameter.
    ''' Parameters are added with explicit SqlDbType types rather than the untyped form used
    ''' elsewhere.
    ''' </summary>
    Public Function ValidClientProject(ByVal CompanyKey As Long, ByVal ProjectNumber As String, ByVal UserKey As Long, ByVal ClientKey As Long) As Long
        If Len(ProjectNumber) = 0 Then
            Return -1
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, CompanyKey)
            ' The project number is sent untrimmed, declared as VarChar of size 100.
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, ProjectNumber, 0, 0)
            d.AddParameter("@UserKey", SqlDbType.Int, UserKey)
            d.AddParameter("@ClientKey", SqlDbType.Int, ClientKey)
            d.ExecNonQuery("sptProjectValidNumberClient")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' This overload calls the same procedure as the four-argument one and adds the GL company, a
    ''' GL validation flag and an accounting type. It returns -1 for blank, 0 for not found and the
    ''' key otherwise.
    ''' </summary>
    Public Function ValidClientProject(ByVal CompanyKey As Long, ByVal ProjectNumber As String, ByVal UserKey As Long, ByVal ClientKey As Long, ByVal GLCompanyKey As Long, ByVal ValidateGLCompany As Short, ByVal AccountType As Short) As Long
        If Len(ProjectNumber) = 0 Then
            Return -1
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, CompanyKey)
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, ProjectNumber, 0, 0)
            d.AddParameter("@UserKey", SqlDbType.Int, UserKey)
            d.AddParameter("@ClientKey", SqlDbType.Int, ClientKey)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, GLCompanyKey)
            ' The Short flags are widened with CLng before being passed as Int parameters.
            d.AddParameter("@ValidateGLCompany", SqlDbType.Int, CLng(ValidateGLCompany))
            d.AddParameter("@AccountingType", SqlDbType.Int, CLng(AccountType))
            d.ExecNonQuery("sptProjectValidNumberClient")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Campaign IDs are matched within a company and client. They are trimmed and cut to 50
    ''' characters, and ActiveOnly defaults to 1.
    ''' </summary>
    Public Function ValidCampaign(ByVal CompanyKey As Long, ByVal ClientKey As Long, ByVal CampaignID As String, Optional ByVal ActiveOnly As Short = 1, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(CampaignID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@ClientKey", ClientKey, 0, 0)
            d.AddParameter("@CampaignID", Left(CampaignID.Trim, 50), 0, 0)
            d.AddParameter("@ActiveOnly", ActiveOnly, 0, 0)
            d.ExecNonQuery("sptCampaignValidID")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Matches a campaign ID across the whole company, with no client. The key is read from the
    ''' returned row's CampaignKey rather than from d.ReturnValue; a missing row gives 0.
    ''' </summary>
    Public Function ValidCampaignByID(ByVal CompanyKey As Long, ByVal CampaignID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(CampaignID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@CampaignID", Left(CampaignID.Trim, 50), 0, 0)
            Dim row As DataRow = d.ExecuteDataRow("sptCampaignGetByID")
            If row Is Nothing Then
                Return 0
            Else
                Return u.OverrideNull(row("CampaignKey"), 0)
            End If
        End If
    End Function

    ''' <summary>
    ''' Segments are scoped by CampaignKey, not by company. Names are trimmed and cut to 500
    ''' characters.
    ''' </summary>
    Public Function ValidCampaignSegment(ByVal CampaignKey As Long, ByVal SegmentName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(SegmentName) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CampaignKey", CampaignKey, 0, 0)
            d.AddParameter("@SegmentName", Left(SegmentName.Trim, 500), 0, 0)
            d.ExecNonQuery("sptCampaignSegmentValid")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Timeline segments are scoped by company, with the same 500-character trimmed name.
    ''' </summary>
    Public Function ValidTimelineSegment(ByVal CompanyKey As Long, ByVal SegmentName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(SegmentName) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@SegmentName", Left(SegmentName.Trim, 500), 0, 0)
            d.ExecNonQuery("sptTimelineSegmentValid")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' ItemNameOrID must not be Nothing, because .Length is read directly instead of through Len.
    ''' The value is trimmed but not cut to any length.
    ''' </summary>
    Public Function ValidItem(ByVal CompanyKey As Long, ByVal ItemNameOrID As String, Optional ByVal ItemType As ItemType = ItemType.All, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If ItemNameOrID.Length = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@ItemNameOrID", ItemNameOrID.Trim, 0, 0)
            ' ItemType defaults to ItemType.All and is passed to sptItemValid alongside the name
            ' or ID.
            d.AddParameter("@ItemType", ItemType, 0, 0)
            d.ExecNonQuery("sptItemValid")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Matches by item ID only. The ID is trimmed and cut to 50 characters.
    ''' </summary>
    Public Function ValidItemID(ByVal CompanyKey As Long, ByVal ItemID As String, Optional ByVal ItemType As ItemType = ItemType.All, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(ItemID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@ItemID", Left(ItemID.Trim, 50), 0, 0)
            d.AddParameter("@ItemType", ItemType, 0, 0)
            d.ExecNonQuery("sptItemValidID")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' ItemID must not be Nothing (.Length is read directly) and is sent untrimmed. The result
    ''' comes from the ItemKey column of the returned row, and a missing row gives 0.
    ''' </summary>
    Public Function ValidItemRestrict(ByVal CompanyKey As Long, ByVal ItemID As String, Optional ByVal ItemType As ItemType = ItemType.All, Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal GLCompanyKey As Long = 0, Optional ByVal UserKey As Long = 0, Optional ByVal SearchMode As String = "transactions") As Long
        If ItemID.Length = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@ItemID", ItemID, 0, 0)
            d.AddParameter("@ItemType", ItemType, 0, 0)
            d.AddParameter("@SearchMode", SearchMode, 0, 0)
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
            d.AddParameter("@UserKey", UserKey, 0, 0)
            Dim row As DataRow = d.ExecuteDataRow("sptItemRestrictValid")
            If row Is Nothing Then
                Return 0
            Else
                ' The ItemKey value is passed through u.OverrideBlank before being returned as the
                ' Long key.
                Return u.OverrideBlank(row("ItemKey"))
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the whole item row for a trimmed ID cut to 50 characters, or Nothing for a blank ID.
    ''' </summary>
    Public Function GetItem(ByVal CompanyKey As Long, ByVal ItemID As String) As DataRow
        If Len(ItemID) = 0 Then
            Return Nothing
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@ItemID", Left(ItemID.Trim, 50), 0, 0)
            Return d.ExecuteDataRow("sptItemGetByID")
        End If
    End Function

    ''' <summary>
    ''' No guard is applied to either key, so any pair, including zeros, is sent to
    ''' sptAssignmentGetUser.
    ''' </summary>
    Public Function GetAssignedProjectUser(ByVal ProjectKey As Long, ByVal UserKey As Long) As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", ProjectKey, 0, 0)
        d.AddParameter("@UserKey", UserKey, 0, 0)
        Return d.ExecuteDataRow("sptAssignmentGetUser")
    End Function

    ''' <summary>
    ''' Calls sptMediaMarketValidID with the same parameters as ValidMediaMarket, so the two
    ''' functions give the same results for the same inputs.
    ''' </summary>
    Public Function ValidMarket(ByVal CompanyKey As Long, ByVal MarketID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(MarketID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@MarketID", Left(MarketID.Trim, 50), 0, 0)
            d.ExecNonQuery("sptMediaMarketValidID")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Vendor IDs are trimmed and cut to 50 characters. ActiveOnly defaults to 1.
    ''' </summary>
    Public Function ValidVendor(ByVal CompanyKey As Long, ByVal VendorID As String, Optional ByVal ActiveOnly As Short = 1, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(VendorID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@VendorID", Left(VendorID.Trim, 50), 0, 0)
            d.AddParameter("@ActiveOnly", ActiveOnly, 0, 0)
            d.ExecNonQuery("sptCompanyValidVendor")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the first row of the vendor table, with ActiveOnly fixed at 1. It gives Nothing when
    ''' d.Populated is false or the table has no rows.
    ''' </summary>
    Public Function GetVendorByID(ByVal CompanyKey As Long, ByVal VendorID As String) As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
        d.AddParameter("@VendorID", Left(VendorID.Trim, 50), 0, 0)
        d.AddParameter("@ActiveOnly", 1, 0, 0)
        Dim t As DataTable = d.ExecuteDataTable("sptCompanyValidVendorRow")
        ' d.Populated is checked before t.Rows is read, and both failure branches return Nothing.
        If d.Populated Then
            If t.Rows.Count > 0 Then
                Return t.Rows.Item(0)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Uses the same scoping parameters as ValidClientRestrict. Unlike the other validators, it
    ''' lets a return value of -99 through unchanged.
    ''' </summary>
    Public Function ValidVendorRestrict(ByVal CompanyKey As Long, ByVal VendorID As String, Optional ByVal ActiveOnly As Short = 1, Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal GLCompanyKey As Long = 0, Optional ByVal UserKey As Long = 0, Optional ByVal SearchMode As String = "transactions") As Long
        If Len(VendorID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@VendorID", Left(VendorID.Trim, 50), 0, 0)
            d.AddParameter("@SearchMode", SearchMode, 0, 0)
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
            d.AddParameter("@UserKey", UserKey, 0, 0)
            d.AddParameter("@ActiveOnly", ActiveOnly, 0, 0)
            d.ExecNonQuery("sptCompanyRestrictValidVendor")
            ' Values above 0 and exactly -99 reach the caller; every other non-positive value
            ' becomes 0.
            If d.ReturnValue > 0 Or d.ReturnValue = -99 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    Public Function ValidMediaMarket(ByVal CompanyKey As Long, ByVal MarketID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(MarketID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@MarketID", Left(MarketID.Trim, 50), 0, 0)
            d.ExecNonQuery("sptMediaMarketValidID")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    Public Function ValidMediaEstimate(ByVal CompanyKey As Long, ByVal EstimateID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(EstimateID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@EstimateID", Left(EstimateID.Trim, 50), 0, 0)
            d.ExecNonQuery("sptMediaEstimateValidID")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Only a blank StationID triggers OverrideIfBlank, so VendorID must not be Nothing when
    ''' StationID is set. Both IDs are trimmed, cut to 50 characters and passed through u.DBValue.
    ''' </summary>
    Public Function ValidCompanyMedia(ByVal CompanyKey As Long, ByVal MediaKind As Short, ByVal VendorID As String, ByVal StationID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        If Len(StationID) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@MediaKind", MediaKind, 0, 0)
            d.AddParameter("@VendorID", u.DBValue(Left(VendorID.Trim, 50)), 0, 0)
            d.AddParameter("@StationID", u.DBValue(Left(StationID.Trim, 50)), 0, 0)
            d.ExecNonQuery("sptCompanyMediaValidID")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' No access modifier is given, so this member is Public, as class procedures are by default in
    ''' Visual Basic. A blank account number returns OverrideIfBlank, and the number is trimmed and
    ''' cut to 100 characters.
    ''' </summary>
    Function ValidGLAccount(ByVal CompanyKey As Long, ByVal AccountNumber As String, Optional ByVal AccountType As GLAccountType = GLAccountType.All, Optional ByVal Rollup As Boolean = False, Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal UserKey As Long = 0, Optional ByVal GLCompanyKey As Long = 0) As Long
        If Len(AccountNumber) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@AccountNumber", Left(AccountNumber.Trim, 100), 0, 0)
            d.AddParameter("@AccountType", AccountType, 0, 0)
            ' The Boolean Rollup is sent as the integer 1 or 0.
            If Rollup Then
                d.AddParameter("@Rollup", 1, 0, 0)
            Else
                d.AddParameter("@Rollup", 0, 0, 0)
            End If
            d.AddParameter("@UserKey", u.DBValue(UserKey), 0, 0)
            d.AddParameter("@GLCompanyKey", u.DBValue(GLCompanyKey), 0, 0)

            d.ExecNonQuery("sptGLAccountValidAccount")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function

#End Region

End Class
