' Serves lookup requests from a remote client for billing worksheets, media outlets, estimates,
' vendor contacts, purchase orders, budgets and type lists. Most methods follow one pattern:
' initRequest gates the call, and if it fails the shared response is returned untouched; otherwise
' parameters are read from parms, a T-SQL statement is built up in the shared sql field, execQuery
' is called, and setResponse supplies the return value. Most queries are scoped by the shared
' companyKey. Free-text filters use value and dbSafeUpperValue, and validateInput picks an exact
' match over a substring LIKE.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Xml.Serialization
Imports GALTEVIO
Imports System.Web
Imports System.IO.File
Imports System.Linq
Imports System.Web.HttpServerUtility
Imports com.TheSilentGroup.Fluorine

Namespace CommonFunctions
    Partial Public Class Lookup : Inherits RemoteObjectHandler

#Region " Class Level Declarations "

#End Region

		'#################################################################################
		Public Function billingworksheet(request As ASObject) As ASObject

			' Returning response before any SQL is built means a rejected request never reaches
			' execQuery.
			If Not initRequest(request) Then Return response

			' Required Params:
			
			' Optional Params:
			Dim clientKey As Int64 = u.OverrideBlank(parms.Item("clientKey"), 0)
            Dim searchMode As String = u.OverrideBlank(parms.Item("searchMode"), "reports")
            Dim glCompanyKey As Int64 = u.OverrideBlank(parms.Item("glCompanyKey"), 0)
            Dim bRestrictToGLCompany As Boolean = False


            ' The GL-company branch is taken only when both conditions hold, so other search modes
            ' fall through to the plain billing query even for restricted users.
            If restrictToGLCompany() And searchMode = "reports" Then
                bRestrictToGLCompany = True
            End If

            ' The two branches return different column sets (invoice amounts here, BillingKey and
            ' BillingID below), so callers must expect the shape that matches the mode.
            If bRestrictToGLCompany Then
                ' DISTINCT collapses repeated invoices when the access join matches more than one
                ' row for the same GL company and user.
                sql &= "select distinct i.InvoiceKey, i.InvoiceNumber, i.InvoiceDate,c.CustomerID,c.CompanyName, " & vbCrLf
                sql &= "  ISNULL(i.InvoiceTotalAmount, 0) As  InvoiceTotal, " & vbCrLf
                ' Open amount is total minus received, written off and retainer, each null treated
                ' as 0; for example, 1000 - 400 - 100 - 0 = 500.
                sql &= "  ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0) As AmountOpen " & vbCrLf
                sql &= " from tBilling i (nolock) " & vbCrLf
                sql &= " inner join tUserGLCompanyAccess uglca (nolock) on i.GLCompanyKey = uglca.GLCompanyKey " & vbCrLf
                sql &= " inner join tCompany c (nolock) on i.ClientKey = c.CompanyKey" & vbCrLf

                sql &= " Where i.CompanyKey = " & companyKey & vbCrLf
                If clientKey > 0 Then
                    sql &= " and i.ClientKey = " & clientKey & vbCrLf
                End If

                ' Repeats the open-amount expression because a SELECT alias cannot be used in
                ' WHERE; an invoice of 1000 fully received gives 0 and is dropped.
                sql &= " AND ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0) <> 0 " & vbCrLf ' open only
                'Access
                sql &= " and uglca.UserKey = " & UserKey & vbCrLf
                ' In this branch the GL company filter is applied only when glCompanyKey is set.
                ' Otherwise the access join alone limits the invoices to the user's GL companies.
                If glCompanyKey > 0 Then
                    sql &= " and ISNULL(i.GLCompanyKey, 0) = " & glCompanyKey & vbCrLf
                End If


                If dbSafeUpperValue.Length > 0 Then
                    ' With validateInput the invoice number must match exactly; otherwise any
                    ' invoice whose number contains the text matches.
                    If validateInput Then
                        sql &= " AND UPPER(i.InvoiceNumber) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= " AND UPPER(i.InvoiceNumber) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If
                End If
                sql &= " order by i.InvoiceNumber" & vbCrLf

            Else


                ' Unlike the restricted branch, this query has no open-amount or user-access
                ' filter.
                sql &= "select b.BillingKey, b.BillingID, c.CustomerID,c.CompanyName " & vbCrLf
                sql &= " from tBilling b (nolock) " & vbCrLf
                sql &= " inner join tCompany c (nolock) on b.ClientKey = c.CompanyKey" & vbCrLf

                sql &= " Where b.CompanyKey = " & companyKey & vbCrLf
                If clientKey > 0 Then
                    sql &= " and b.ClientKey = " & clientKey & vbCrLf
                End If

                ' A glCompanyKey of 0 or less adds no GL company filter; ISNULL makes billings
                ' with no GL company compare as 0.
                If glCompanyKey > 0 Then
                    sql &= " and ISNULL(b.GLCompanyKey, 0) = " & glCompanyKey & vbCrLf
                End If


                If dbSafeUpperValue.Length > 0 Then
                    If validateInput Then
                        sql &= " AND UPPER(b.BillingID) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= " AND UPPER(b.BillingID) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If
                End If
                sql &= " order by b.BillingID" & vbCrLf

            End If

			' The finished statement in sql is left for execQuery, and setResponse builds what the
			' client receives.
			execQuery()
			Return setResponse()
		End Function

        '#################################################################################
		Public Function companyMedia(request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			' Required Params:
			
			' Optional Params:
            Dim activeOnly As Boolean = u.OverrideBlank(parms.Item("activeOnly"), False)
            ' A mediaType of 0 or less drops the MediaKind filter below; any positive value limits
            ' rows to that kind.
            Dim mediaType As Integer = u.OverrideBlank(parms.Item("mediaType"), 1)
            Dim vendorKey As Int64 = u.OverrideBlank(parms.Item("vendorKey"), 0)
            Dim mediaMarketKey As Int64 = u.OverrideBlank(parms.Item("mediaMarketKey"), 0)

            ' The LEFT OUTER JOIN keeps media rows whose vendor has no tCompany match, leaving
            ' VendorID and CompanyName null. StationID is also returned as PublicationID so both
            ' column names appear.
            sql = "SELECT c.VendorID, c.CompanyName, cm.*, cm.StationID as PublicationID FROM tCompanyMedia cm (nolock) LEFT OUTER JOIN tCompany c (nolock) on c.CompanyKey = cm.VendorKey "
            sql &= " WHERE cm.CompanyKey = " & companyKey

			if vendorKey > 0 then sql &= " AND cm.VendorKey = " & vendorKey
            If mediaType > 0 Then sql &= " AND cm.MediaKind = " & mediaType
            If activeOnly Then sql &= " AND cm.Active = 1"
            If mediaMarketKey > 0 Then sql &= " AND cm.MediaMarketKey = " & mediaMarketKey

			' Searches station ID and name together, so a hit on either column returns the row.
			if value.trim.length > 0 then
                If validateInput Then
                    sql &= " AND (UPPER(StationID) = '" & dbSafeUpperValue & "' OR UPPER(Name) = '" & dbSafeUpperValue & "')"
                Else
                    sql &= " AND (UPPER(StationID) LIKE '%" & dbSafeUpperValue & "%' OR UPPER(Name) LIKE '%" & dbSafeUpperValue & "%')"
                End If
			end if
			
			sql &= " ORDER BY StationID"
			
			execQuery()
			Return setResponse()
		End Function

		'#################################################################################
		Public Function companyMediaContacts(request As ASObject) As ASObject
			
			If Not initRequest(request) Then Return response
			
			' Required Params:
			
			' Optional Params:
			Dim companyMediaKey As Int64 = u.OverrideBlank(parms.Item("companyMediaKey"), 0)

			' This lookup passes the key as a named parameter rather than concatenating it into
			' SQL text, unlike the other methods here.
			d.RemoveParameters(False)
			
			' A companyMediaKey of 0 is still added as the parameter value.
			d.AddParameter("@CompanyMediaKey", companyMediaKey, 0, 0)
			
			
			Return setResponse()
		End Function
		'#################################################################################
		Public Function estimate(request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			' Optional Params:
			Dim projectKey As Int64 = u.OverrideBlank(parms.Item("projectKey"), 0)
			Dim campaignKey As Int64 = u.OverrideBlank(parms.Item("campaignKey"), 0)
			Dim leadKey As Int64 = u.OverrideBlank(parms.Item("leadKey"), 0)
            Dim pbPromptAll As Boolean = u.convertBoolean(parms.Item("promptAll"), False)

            sql = "Select EstimateKey, ltrim(rtrim(EstimateNumber)) as EstimateNumber, ltrim(rtrim(EstimateName)) as EstimateName "
            ' Statuses 1 to 4 map to labels; any other InternalStatus yields a null
            ' EstimateStatus.
            sql &= " ,EstimateTotal + TaxableTotal as EstimateTotal, case InternalStatus When 1 then 'Not Sent For Approval' When 2 Then 'Sent For Approval' When 3 then 'Rejected' When 4 then 'Approved' end as EstimateStatus "
            sql &= " from tEstimate (nolock) "
            sql &= " Where CompanyKey = " & CompanyKey

            If projectKey > 0 Then sql &= " And ProjectKey = " & projectKey
            If campaignKey > 0 Then sql &= " And CampaignKey = " & campaignKey
            If leadKey > 0 Then sql &= " And LeadKey = " & leadKey

            ' The text filter applies only to the first SELECT; the summary row added below
            ' ignores it.
            If validateInput Then
                If value.trim.Length > 0 Then
                    sql &= " AND (UPPER(EstimateNumber) = '" & dbSafeUpperValue & "' "
                    sql &= " OR UPPER(EstimateName) = '" & dbSafeUpperValue & "') "
                End If
            Else
                If value.trim.Length > 0 Then
                    sql &= " AND (UPPER(EstimateNumber) like '%" & dbSafeUpperValue & "%' "
                    sql &= " OR UPPER(EstimateName) like '%" & dbSafeUpperValue & "%') "
                End If
            End If
            
            ' pbApproved is fixed at True, so the summary row is always appended.
            Dim pbApproved As Boolean = True

            If pbApproved Then
                ' UNION also removes duplicate rows from the combined result.
                sql &= " UNION "
                ' The summary row uses EstimateKey -1 and number 'All', and it sums only approved
                ' estimates (status 4) under the same project, campaign and lead filters. For
                ' example, approved estimates of 100+10 and 50+0 give 160. With no approved rows,
                ' the aggregate still returns one row, with a null total.
                sql &= " SELECT -1 as EstimateKey, 'All' as EstimateNumber, 'Approved' as EstimateName, SUM(EstimateTotal + TaxableTotal) as EstimateTotal, 'Approved' as EstimateStatus "
                sql &= " From tEstimate (nolock) "
                sql &= " Where CompanyKey = " & companyKey & " And InternalStatus = 4"

                If projectKey > 0 Then sql &= " And ProjectKey = " & projectKey
                If campaignKey > 0 Then sql &= " And CampaignKey = " & campaignKey
                If leadKey > 0 Then sql &= " And LeadKey = " & leadKey
            End If
            ' Ordering applies to the whole union, so 'All' sorts among the real estimate numbers.
            sql &= " Order By EstimateNumber"


			execQuery()
			Return setResponse()
        End Function
        '#################################################################################

        Public Function vendorContact(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response
            
            Dim vendorKey As Int64 = u.OverrideBlank(parms.Item("vendorKey"), 0)

            ' Matches vendorKey against the user's CompanyKey with no check for 0, and skips
            ' inactive users. NameTitle is "First Last" when Title is null and "First Last-Title"
            ' otherwise.
            sql = "SELECT   u.UserKey,    CASE WHEN u.Title IS NULL THEN ISNULL(u.FirstName,'') + ' ' + ISNULL(u.LastName,'')        ELSE ISNULL(u.FirstName,'') + ' ' + ISNULL(u.LastName,'') + '-' + ISNULL(u.Title,'') END AS NameTitle FROM tUser u (nolock) WHERE    u.CompanyKey = " & vendorKey.ToString() & " AND    u.Active = 1"


            execQuery()
            Return setResponse()
        End Function

        '#################################################################################
        Public Function purchaseOrder(request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			' Required Params:
			
			' Optional Params:
			Dim restrictKind As Int32 = u.OverrideBlank(parms.Item("restrictKind"), -1)
			Dim restrictVendorKey As Int64 = u.OverrideBlank(parms.Item("restrictVendorKey"), 0)
            Dim approvedOnly As Boolean = u.OverrideBlank(parms.Item("approvedOnly"), False)
            Dim openOnly As Boolean = u.OverrideBlank(parms.Item("openOnly"), False)

            sql = "SELECT	po.PurchaseOrderKey,"
			sql &= "	po.PurchaseOrderNumber,"
			sql &= "	po.PODate,"
			sql &= "	po.VendorKey,"
			sql &= "	v.VendorID,"
            sql &= "	v.CompanyName  as VendorName,"
            sql &= "	cm.StationID  as MediaID,"
            sql &= "	cm.MediaKind,"
			' POTotal sums detail TotalCost, and POOpen subtracts the summed AppliedCost; for
			' example, lines of 300 and 200 with 100 applied give a total of 500 and 400 open.
			sql &= "	ISNULL(Sum(pod.TotalCost), 0) as POTotal,"
			sql &= "	ISNULL(Sum(pod.TotalCost), 0) - isnull(Sum(pod.AppliedCost), 0) AS POOpen"

			sql &= " FROM	tPurchaseOrder po (NOLOCK)"
            sql &= "	inner join tCompany v (nolock) on po.VendorKey = v.CompanyKey "
            sql &= "	left outer join tCompanyMedia cm (nolock) on po.CompanyMediaKey = cm.CompanyMediaKey "
			' The inner join to details drops purchase orders that have no detail lines.
			sql &= "	inner join tPurchaseOrderDetail pod (NOLOCK) on po.PurchaseOrderKey = pod.PurchaseOrderKey"
			sql &= " WHERE po.CompanyKey = " & companyKey
            ' Status 4 is the value this method treats as approved.
            If approvedOnly Then sql &= " AND   po.Status   = 4	"
            ' Filtering pod.Closed before grouping means the totals count only open lines, not the
            ' whole order.
            If openOnly Then
                sql &= " AND   po.Closed   = 0  "
                sql &= " AND   pod.Closed   = 0  "
            End If
            If restrictKind >= 0 Then sql &= " AND po.POKind = " & restrictKind
			if restrictVendorKey > 0 then sql &= " AND po.VendorKey = " & restrictVendorKey


            ' The exact-match path tests the raw value, while the LIKE path tests
            ' dbSafeUpperValue.
            If validateInput Then
                If value.Trim.Length > 0 Then
                    sql &= " AND UPPER(po.PurchaseOrderNumber) = '" & dbSafeUpperValue & "' "
                End If
            Else
                If dbSafeUpperValue.Length > 0 Then
                    sql &= " AND UPPER(po.PurchaseOrderNumber) like '%" & dbSafeUpperValue & "%'"
                End If
            End If

            sql &= " AND po.PurchaseOrderNumber is not null "

            ' Every non-aggregated column in the SELECT must be listed here, so any column added
            ' above has to be added to this list as well.
            sql &= " GROUP BY "
			sql &= " po.PurchaseOrderKey,"
			sql &= " po.PurchaseOrderNumber,"
			sql &= " po.PODate,"
			sql &= " po.VendorKey,"
			sql &= " v.VendorID,"
            sql &= " v.CompanyName,"
            sql &= " cm.StationID,"
            sql &= " cm.MediaKind "


            sql &= " ORDER BY po.PurchaseOrderNumber"

			execQuery()
			Return setResponse()
		End Function
        
		'#################################################################################
		Public Function purchaseOrderCC(request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			' Optional Params:
			Dim searchMode As String = u.OverrideBlank(parms.Item("searchMode"), "reports")
			Dim restrictKind As Int32 = u.OverrideBlank(parms.Item("restrictKind"), -1)
			Dim vendorKey As Int64 = u.OverrideBlank(parms.Item("vendorKey"), 0)
			Dim glCompanyKey As Int64 = u.OverrideBlank(parms.Item("glCompanyKey"), 0)
            Dim approvedOnly As Boolean = u.OverrideBlank(parms.Item("approvedOnly"), False)
            Dim openOnly As Boolean = u.OverrideBlank(parms.Item("openOnly"), False)
			' The restriction flag is read here, but the access filter below applies it only in
			' reports mode.
			Dim bRestrictToGLCompany As Boolean = restrictToGLCompany()

			sql = "SELECT	po.PurchaseOrderKey,"
			sql &= "	po.PurchaseOrderNumber,"
			sql &= "	po.PODate,"
			sql &= "	po.VendorKey,"
			sql &= "	v.VendorID,"
			sql &= "	v.CompanyName  as VendorName,"

			sql &= "	po.GLCompanyKey,"
			sql &= "	glc.GLCompanyID,"
			sql &= "	glc.GLCompanyName,"

			sql &= "	ISNULL(Sum(pod.TotalCost), 0) as POTotal,"
			sql &= "	ISNULL(Sum(pod.TotalCost), 0) - isnull(Sum(pod.AppliedCost), 0) AS POOpen"

			sql &= " FROM	tPurchaseOrder po (NOLOCK)"
			sql &= "	inner join tCompany v (nolock) on po.VendorKey = v.CompanyKey "
            ' The LEFT OUTER JOIN keeps purchase orders with no GL company, leaving glc columns
            ' null.
            sql &= "	left outer join tGLCompany glc (nolock) on po.GLCompanyKey = glc.GLCompanyKey "
			sql &= "	inner join tPurchaseOrderDetail pod (NOLOCK) on po.PurchaseOrderKey = pod.PurchaseOrderKey"
			sql &= " WHERE po.CompanyKey = " & companyKey & vbCrLf
            If approvedOnly Then sql &= " AND   po.Status   = 4	"
            If openOnly Then
                sql &= " AND   po.Closed   = 0  "
                sql &= " AND   pod.Closed   = 0  "
            End If
            If restrictKind >= 0 Then sql &= " AND po.POKind = " & restrictKind
            If vendorKey > 0 Then sql &= " AND po.VendorKey = " & vendorKey
			' The explicit glCompanyKey filter is independent of the access restriction, and both
			' can apply together.
			if glCompanyKey > 0 then sql &= " AND po.GLCompanyKey = " & glCompanyKey

			If searchMode = "reports" And bRestrictToGLCompany Then
                sql &= vbCrLf & " AND po.GLCompanyKey in ( "

                ' The IN subquery limits orders to the GL companies the user can access without
                ' multiplying rows as a join could. A null po.GLCompanyKey never satisfies IN, so
                ' such orders are excluded when this filter is active.
                sql &= " select uglca.GLCompanyKey from tUserGLCompanyAccess uglca (nolock) where uglca.UserKey = " & UserKey
				sql &= " ) "
			End If

			If validateInput Then
				If value.Trim.Length > 0 Then
                    sql &= " And UPPER(po.PurchaseOrderNumber) = '" & dbSafeUpperValue & "' "
                End If
            Else
                If dbSafeUpperValue.Length > 0 Then
                    sql &= " AND UPPER(po.PurchaseOrderNumber) like '%" & dbSafeUpperValue & "%'"
                End If
            End If

            sql &= " AND po.PurchaseOrderNumber is not null "

			' The GL company columns are grouped along with the vendor columns because all of them
			' are selected unaggregated.
			sql &= " GROUP BY "
			sql &= " po.PurchaseOrderKey,"
			sql &= " po.PurchaseOrderNumber,"
			sql &= " po.PODate,"
			sql &= " po.VendorKey,"
			sql &= " v.VendorID,"
			sql &= " v.CompanyName, "

			sql &= " po.GLCompanyKey,"
			sql &= " glc.GLCompanyID,"
			sql &= " glc.GLCompanyName "

			sql &= " ORDER BY po.PurchaseOrderNumber"

			execQuery()
			Return setResponse()
		End Function

        '#################################################################################
        Public Function financialBudget(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response
            
            ' activeOnly adds the Active = 1 filter only when set; otherwise inactive budgets are
            ' included.
            Dim activeOnly As Boolean = u.OverrideBlank(parms.Item("activeOnly"), False)

            ' SELECT * means the returned columns follow whatever tGLBudget currently contains.
            sql = "SELECT * "
            sql &= "FROM tGLBudget (nolock) "
            sql &= "WHERE CompanyKey = " & companyKey
            If activeOnly Then sql &= " AND Active = 1 "
            sql &= " Order BY BudgetName "

            execQuery()
            Return setResponse()
        End Function

        '#################################################################################
        Public Function purchaseOrderType(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response
            
            ' Same active-only rule as financialBudget, applied to purchase order types.
            Dim activeOnly As Boolean = u.OverrideBlank(parms.Item("activeOnly"), False)

            sql = "SELECT * "
            sql &= "FROM tPurchaseOrderType (nolock) "
            sql &= "WHERE CompanyKey = " & companyKey
            If activeOnly Then sql &= " AND Active = 1 "
            sql &= " Order BY PurchaseOrderTypeName "

            execQuery()
            Return setResponse()
        End Function


        '#################################################################################
        Public Function bankAccountType(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response
            
            ' This is the one query here with no company filter, search text or ordering, so every
            ' bank account type row is returned.
            sql = "SELECT BankAccountTypeKey, BankAccountType "
            sql &= "FROM tBankAccountType (nolock) "
            execQuery()
            Return setResponse()
        End Function

    End Class
End Namespace
