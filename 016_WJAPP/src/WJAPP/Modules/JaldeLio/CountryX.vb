' Keeps the country and region lookup tables. All methods that read a request first require the
' sys_admin right. loadCountriesRegions returns both tables in one response. The two refresh
' methods fetch code lists through the AvalaraAvaTax client, empty the matching table, and insert
' one row per returned entry. If the fetch reports an error, the existing rows stay as they are.
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO

Namespace WJAPP.Modules.JaldeLio
    Public Class CountryX
        Inherits TransactionEntryBase

        Public Function loadCountriesRegions(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If
            If hasRight("sys_admin") = False Then Return setResponseAccessDenied()
            d.RemoveParameters()
            ' The country and region lists are added under the names "country" and "region", which
            ' the client reads.
            addTable(d.ExecuteDataTable("sptCountryGetList"), "country")
            addTable(d.ExecuteDataTable("sptRegionGetList"), "region")
            Return setResponse()
        End Function

        Public Function refreshCountries(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If
            If hasRight("sys_admin") = False Then Return setResponseAccessDenied()
            Dim av As New AvalaraAvaTax
            ' The instance created here is replaced by the result of getCountryCodes on the next
            ' line.
            Dim avResp As New AvaTaxResponse(Nothing)
            avResp = av.getCountryCodes()
            If avResp.hasError Then
                appendError(avResp.errorMessage)
            Else
                d.RemoveParameters()
                ' The truncate runs only after a successful fetch. The table is then refilled by
                ' one sptCountryInsert call per entry.
                d.ExecNonQuery(CommandType.Text, "truncate table tCountry")
                Dim table As ASObject = avResp.resp
                Dim row As ASObject
                ' The entries are read from the "value" member of the response object.
                For Each row In table("value")
                    Dim k As Int64
                    ' Display order is fixed for five codes: US 1, CA 2, GB 3, AU 4, NZ 5. Every
                    ' other code gets 100, so "FR" and "DE" tie at 100.
                    Select Case row("code")
                        Case "US"
                            k = 1
                        Case "CA"
                            k = 2
                        Case "GB"
                            k = 3
                        Case "AU"
                            k = 4
                        Case "NZ"
                            k = 5
                        Case Else
                            k = 100
                    End Select
                    d.RemoveParameters()
                    d.AddParameter("@Code2", row("code"))
                    d.AddParameter("@Code3", row("alpha3Code"))
                    d.AddParameter("@FullName", row("name"))
                    ' The EU flag and the region-required flag go through DBBoolValue before they
                    ' are bound.
                    d.AddParameter("@IsEuropeanUnion", DBBoolValue(row("isEuropeanUnion")))
                    d.AddParameter("@AddressRequiresRegion", DBBoolValue(row("addressesRequireRegion")))
                    d.AddParameter("@DisplayOrder", k)
                    d.ExecNonQuery("sptCountryInsert")
                Next
            End If
            Return setResponse()
        End Function

        Public Function refreshRegions(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If
            If hasRight("sys_admin") = False Then Return setResponseAccessDenied()
            Dim av As New AvalaraAvaTax
            Dim avResp As New AvaTaxResponse(Nothing)
            avResp = av.getRegionCodes()
            If avResp.hasError Then
                appendError(avResp.errorMessage)
            Else
                d.RemoveParameters()
                ' Regions are replaced wholesale in the same way as countries, with tRegion
                ' emptied before any insert.
                d.ExecNonQuery(CommandType.Text, "truncate table tRegion")

                Dim table As ASObject = avResp.resp
                Dim row As ASObject
                For Each row In table("value")
                    d.RemoveParameters()
                    ' A region links to its country by the two-letter code, the same value stored
                    ' as Code2 in sptCountryInsert.
                    d.AddParameter("@CountryCode2", row("countryCode"))
                    d.AddParameter("@Code", row("code"))
                    d.AddParameter("@FullName", row("name"))
                    d.ExecNonQuery("sptRegionInsert")
                Next
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' These overrides skip initRequest and the rights check and just return setResponse, so
        ''' update and delete requests change nothing.
        ''' </summary>
        Overrides Function updateData(ByVal request As ASObject) As ASObject
            Return setResponse()
        End Function
        Overrides Function deleteData(ByVal request As ASObject) As ASObject
            Return setResponse()
        End Function
    End Class
End Namespace
