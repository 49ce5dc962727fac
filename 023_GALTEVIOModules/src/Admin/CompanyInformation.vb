' Serves remote calls that read and save the owning company's record and its addresses. getData
' runs one stored procedure and returns its first two result sets as the tCompany and tAddress
' tables. update saves the company fields through updateCompany first, and only when that returns
' a positive key does it pass the tAddress and tOtherAddress change sets to updateAddresses.
' updateAddresses saves inserted, updated and deleted address items, then swaps negative address
' keys held in the request's tCompany object for the keys the save assigned, and writes the
' default and billing address keys back to tCompany. Both public calls return the response at
' once, with no database work, when initRequest fails.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Data.SqlClient

Namespace Admin
Public Class CompanyInformation
    Inherits RemoteObjectHandler

    Public Function getData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' A blank CompanyKey is sent to the procedure as 0.
        Dim companyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0, "")

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        ' The procedure must return the company rows first and the address rows second, because
        ' the two tables below are taken by position.
        Dim ds As DataSet = d.ExecuteDataset("sptOwnerCompanyGet")
        Dim dt As DataTable = ds.Tables(0)

        addTable(ds.Tables(0), "tCompany", "")
        addTable(ds.Tables(1), "tAddress", "")

        dt = ds.Tables(0)

        setEndTime()

        Return response

    End Function

    Public Function update(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' updateCompany returns 0 after a SQL error, so no addresses are saved when the company
        ' save fails.
        Dim companyKey As Long = updateCompany(parms("tCompany"))

        If companyKey > 0 Then
            If parms("tAddress") IsNot Nothing Then updateAddresses(parms("tAddress"), companyKey)
            ' The third argument stops this save before it reports new keys or touches the
            ' company's default and billing address keys.
            If parms("tOtherAddress") IsNot Nothing Then updateAddresses(parms("tOtherAddress"), companyKey, True)
        End If

        setEndTime()

        Return response

    End Function

    Private Function updateCompany(ByVal val As ASObject) As Long

        Dim fn As New Functions
        ' The method returns this input key, not a key read back from the procedure, so a record
        ' sent with no key yields 0 and update then skips its addresses.
        Dim companyKey As Long = u.OverrideNull(val("CompanyKey"), 0)

        Try
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@CompanyName", SqlDbType.VarChar, 200, u.DBValue(val("CompanyName")), 0, 0)
            d.AddParameter("@WebSite", SqlDbType.VarChar, 100, u.DBValue(val("WebSite")), 0, 0)
            d.AddParameter("@Phone", SqlDbType.VarChar, 50, u.DBValue(val("Phone")), 0, 0)
            d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(val("Fax")), 0, 0)
            ' A null Active value is sent as 1.
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideNull(val("Active"), 1), 0, 0)
            d.AddParameter("@EINNumber", SqlDbType.VarChar, 30, u.DBValue(val("EINNumber")), 0, 0)
            d.AddParameter("@BillingAddressKey", SqlDbType.Int, 16, u.DBValue(val("BillingAddressKey"), 0), 0, 0)
            d.AddParameter("@StateEINNumber", SqlDbType.VarChar, 30, u.DBValue(val("StateEINNumber")), 0, 0)
            ' A blank TimeZoneIndex is given 35 as its override value.
            d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.OverrideBlank(val("TimeZoneIndex"), 35, ""), 0, 0)
            d.AddParameter("@CountryCode", SqlDbType.Char, 2, u.DBValue(u.OverrideBlank(val("CountryCode"))), 0, 0)
            d.ExecNonQuery("sptCompanyAddressUpdate")
        Catch sqlex As SqlException
            Debug.WriteLine(sqlex.Message)
            appendError(sqlex.Message)
            Return 0
        End Try

        Return companyKey

    End Function

    Private Sub updateAddresses(ByVal val As ASObject,
                                ByVal key As Long,
                                Optional ByVal updateDateOnly As Boolean = False)

        Dim a As New sales.Address(companyKey, key, "", key)
        ' The company object comes from the request parameters, not from val, so the key swaps
        ' below change what later reads of parms("tCompany") see.
        Dim tParent As ASObject = parms("tCompany")

        a.save(val("insertedItems"), val("updatedItems"), val("deletedItems"))

        If updateDateOnly Then Exit Sub
        data.Add("newAddressKeys", a.getNewKeysHash)

        ' A negative key refers to an address inserted in this same request. It is swapped for the
        ' key getNewKey maps it to, for example -1 becomes whatever key the save gave that new
        ' item.
        If u.OverrideNull(tParent("BillingAddressKey"), 0) < 0 Then
            tParent("BillingAddressKey") = a.getNewKey(tParent("BillingAddressKey"))
        End If

        If u.OverrideNull(tParent("DefaultAddressKey"), 0) < 0 Then
            tParent("DefaultAddressKey") = a.getNewKey(tParent("DefaultAddressKey"))
        End If

        ' Only positive keys go into the SET list. Default 12 with Billing 0 gives
        ' "DefaultAddressKey = 12", both positive gives both joined by a comma, and neither gives
        ' no statement at all.
        Dim updClause As String = ""
        If u.OverrideNull(tParent("DefaultAddressKey"), 0) > 0 Then updClause += "DefaultAddressKey = " & CLng(u.OverrideNull(tParent("DefaultAddressKey"), 0))

        If u.OverrideNull(tParent("BillingAddressKey"), 0) > 0 Then
            If updClause.Length > 0 Then updClause += ", "
            updClause += "BillingAddressKey = " & CLng(u.OverrideNull(tParent("BillingAddressKey"), 0))
        End If

        If updClause.Length > 0 Then
            updClause = "Update tCompany Set " + updClause + " Where CompanyKey = " + CStr(key)

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, updClause, True)

        End If

        ' The resolved keys are returned to the caller, with 0 when a key is null.
        data.Add("DefaultAddressKey", u.OverrideNull(tParent("DefaultAddressKey"), 0))
        data.Add("BillingAddressKey", u.OverrideNull(tParent("BillingAddressKey"), 0))

    End Sub


End Class
End Namespace
