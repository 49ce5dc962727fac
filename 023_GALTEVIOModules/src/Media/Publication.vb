' Loads, saves and deletes a publication record and its related lists for a remote client that
' exchanges ASObject maps. getData runs a series of stored procedures keyed by CompanyMediaKey and
' returns each result as a named table, with contracts loaded through a shared private helper.
' updateData saves the main record first and uses the key it returns to rewrite the vendor, space,
' position, attribute, spill market and premium lists, but only when no error has been recorded.
' Errors are collected with appendError instead of being thrown, so each public method still
' builds its reply through setResponse.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient

Namespace Media

    Public Class Publication
        Inherits RemoteObjectHandler

        Public Function getData(ByVal request As ASObject) As ASObject
            ' When initRequest fails, the existing response is returned without calling
            ' setResponse or touching the database.
            If Not initRequest(request, True) Then Return response

            ' The 0 passed to OverrideBlank is the fallback key, used when the client sends no
            ' CompanyMediaKey or a blank one.
            Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)

            Try
                ' Parameters are cleared and set once here. RemoveParameters is not called again
                ' before the next six procedure calls, so they all rely on the @CompanyMediaKey
                ' added on the following line.
                d.RemoveParameters()
                d.AddParameter("@CompanyMediaKey", companyMediaKey)
                addTable(d.ExecuteDataTable("sptCompanyMediaGet"), "publication")

                addTable(d.ExecuteDataTable("sptCompanyMediaVendorGet"), "vendors")

                addTable(d.ExecuteDataTable("sptCompanyMediaSpaceGet"), "spaces")

                addTable(d.ExecuteDataTable("sptCompanyMediaPositionGet"), "positions")

                addTable(d.ExecuteDataTable("sptCompanyMediaAttributeGet"), "attributes")

                addTable(d.ExecuteDataTable("sptCompanyMediaSpillMarketsGet"), "spillMarkets")

                addTable(d.ExecuteDataTable("sptCompanyMediaPremiumGet"), "premiums")

                ' Because the argument is a Long, this call resolves to the private overload. That
                ' overload clears the parameters and sets @CompanyMediaKey again itself.
                addTable(getContracts(companyMediaKey), "contracts")

            Catch ex As Exception
                ' An exception stops the sequence, so any reads after the failing procedure are
                ' skipped. The message still goes back through setResponse.
                appendError(ex.Message)
            End Try

            Return setResponse()
        End Function


        ''' <summary>
        ''' This public overload returns only the contracts table. It differs from the private
        ''' helper by its parameter type: a request ASObject here, a Long key there.
        ''' </summary>
        Public Function getContracts(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)

            Try
                addTable(getContracts(companyMediaKey), "contracts")

            Catch ex As Exception
                appendError(ex.Message)
            End Try

            Return setResponse()
        End Function
        ''' <summary>
        ''' This is the shared contract query for getData and the public getContracts. An exception
        ''' here is recorded with appendError rather than rethrown, so the caller's Catch block
        ''' never sees it.
        ''' </summary>
        Private Function getContracts(ByVal companyMediaKey As Long) As DataTable
            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyMediaKey", companyMediaKey)

                dt = d.ExecuteDataTable("sptCompanyMediaContractGetList")

            Catch ex As Exception
                appendError(ex.Message)
            End Try

            Return dt
        End Function


        ''' <summary>
        ''' The save order matters: the child lists need the key returned by updatePublication. The
        ''' reply always carries that key, even when it is -1, -9999 or another failure value.
        ''' </summary>
        Public Function updateData(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response

            ' An entry the client leaves out makes its variable Nothing, and the matching update
            ' sub then returns without changing any rows. An empty array is different: its table
            ' is still cleared for this key and nothing is inserted.
            Dim publication As ASObject = parms("publication")
            Dim vendors As Array = parms("vendors")
            Dim spaces As Array = parms("spaces")
            Dim positions As Array = parms("positions")
            Dim attributes As Array = parms("attributes")
            Dim spillMarkets As Array = parms("spillMarkets")
            Dim premiums As Array = parms("premiums")

            Dim key As Long = updatePublication(publication)
            ' errorsExist stops the child writes after any recorded failure, for example a
            ' duplicate Publication ID, so no child rows are written under a failed key.
            If Not errorsExist Then
                ' Each sub below runs its own transaction. If a later one fails, the lists already
                ' committed stay saved.
                updateVendors(key, vendors)
                updateSpaces(key, spaces)
                updatePositions(key, positions)
                updateAttributes(key, attributes)
                updateSpillMarkets(key, spillMarkets)
                updatePremiums(key, premiums)
            End If
            response("key") = key
            Return setResponse()
        End Function

        Private Function updatePublication(ByVal publication As ASObject) As Long
            ' The -9999 sentinel survives only when an exception is thrown before d.ReturnValue is
            ' read, and it lets the caller see that no key was obtained.
            Dim key As Long = -9999

            Try
                d.RemoveParameters()
                ' The client's own CompanyMediaKey is passed in. The key this method returns,
                ' though, is whatever value the procedure reports, not this input.
                d.AddParameter("@CompanyMediaKey", u.DBValue(publication("CompanyMediaKey")))
                d.AddParameter("@VendorKey", u.DBValue(publication("VendorKey")))
                ' CompanyKey comes from the request context rather than from the publication
                ' object, so the client cannot set it.
                d.AddParameter("@CompanyKey", companyKey)
                ' Missing numeric settings get fallbacks: MediaKind 1, and each of the six
                ' DateNDays values 0.
                d.AddParameter("@MediaKind", u.OverrideBlank(publication("MediaKind"), 1))
                d.AddParameter("@Name", u.DBValue(publication("Name")))
                d.AddParameter("@StationID", u.DBValue(publication("StationID")))
                d.AddParameter("@Date1Days", u.OverrideBlank(publication("Date1Days"), 0))
                d.AddParameter("@Date2Days", u.OverrideBlank(publication("Date2Days"), 0))
                d.AddParameter("@Date3Days", u.OverrideBlank(publication("Date3Days"), 0))
                d.AddParameter("@Date4Days", u.OverrideBlank(publication("Date4Days"), 0))
                d.AddParameter("@Date5Days", u.OverrideBlank(publication("Date5Days"), 0))
                d.AddParameter("@Date6Days", u.OverrideBlank(publication("Date6Days"), 0))
                d.AddParameter("@MediaMarketKey", u.DBValue(publication("MediaMarketKey")))
                d.AddParameter("@ItemKey", u.DBValue(publication("ItemKey"), 0))
                d.AddParameter("@Active", u.DBValue(publication("Active")))
                d.AddParameter("@Contact", u.DBValue(publication("Contact")))
                d.AddParameter("@Address1", u.DBValue(publication("Address1")))
                d.AddParameter("@Address2", u.DBValue(publication("Address2")))
                d.AddParameter("@Address3", u.DBValue(publication("Address3")))
                d.AddParameter("@City", u.DBValue(publication("City")))
                d.AddParameter("@State", u.DBValue(publication("State")))
                d.AddParameter("@PostalCode", u.DBValue(publication("PostalCode")))
                d.AddParameter("@Country", u.DBValue(publication("Country")))
                d.AddParameter("@Phone", u.DBValue(publication("Phone")))
                d.AddParameter("@Fax", u.DBValue(publication("Fax")))
                d.AddParameter("@MAddress1", u.DBValue(publication("MAddress1")))
                d.AddParameter("@MAddress2", u.DBValue(publication("MAddress2")))
                d.AddParameter("@MAddress3", u.DBValue(publication("MAddress3")))
                d.AddParameter("@MCity", u.DBValue(publication("MCity")))
                d.AddParameter("@MState", u.DBValue(publication("MState")))
                d.AddParameter("@MPostalCode", u.DBValue(publication("MPostalCode")))
                d.AddParameter("@MCountry", u.DBValue(publication("MCountry")))
                d.AddParameter("@MPhone", u.DBValue(publication("MPhone")))
                d.AddParameter("@MFax", u.DBValue(publication("MFax")))
                d.AddParameter("@MEmail", u.DBValue(publication("MEmail")))
                d.AddParameter("@MMaterials", u.DBValue(publication("MMaterials")))

                d.AddParameter("@PrintMaterialsInfo", u.DBValue(publication("PrintMaterialsInfo")))
                d.AddParameter("@Frequency", u.DBValue(publication("Frequency")))
                d.AddParameter("@MediaCategoryKey", u.DBValue(publication("MediaCategoryKey"), 0))
                d.AddParameter("@Commission", u.OverrideBlank(publication("Commission"), 0, "", 2))
                ' The procedure parameter is @MediaUnitTypeKey, but its value is read from the
                ' client field DefaultMediaUnitTypeKey, so the two names must stay paired here.
                d.AddParameter("@MediaUnitTypeKey", u.DBValue(publication("DefaultMediaUnitTypeKey"), 0))
                d.AddParameter("@Circulation", u.OverrideBlank(publication("Circulation"), 0))
                d.AddParameter("@URL", u.OverrideBlank(publication("URL")))
                d.AddParameter("@CallLetters", u.OverrideBlank(publication("CallLetters")))
                d.AddParameter("@Channel", u.OverrideBlank(publication("Channel")))
                d.AddParameter("@MediaAffiliateKey", u.DBValue(publication("MediaAffiliateKey")))

                d.AddParameter("@SalesTaxKey", u.DBValue(publication("SalesTaxKey")))
                d.AddParameter("@SalesTax2Key", u.DBValue(publication("SalesTax2Key")))

                d.ExecNonQuery("sptCompanyMediaUpdate")
                key = d.ReturnValue
                ' A negative return value means the save did not produce a key. Only -1 is turned
                ' into a message, so any other negative value records no error and leaves
                ' errorsExist unchanged.
                If key < 0 Then
                    Select Case d.ReturnValue
                        Case Is = -1
                            appendError("This Publication ID is already in use")
                            Exit Select
                    End Select
                End If
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            Return key
        End Function

        ''' <summary>
        ''' Replaces the vendor links for one publication: it deletes all existing rows for the key,
        ''' then inserts one row per array element, all inside one transaction so a failure rolls
        ''' back the delete too.
        ''' </summary>
        Private Sub updateVendors(ByVal companyMediaKey As Long, ByVal vendors As Array)
            If vendors Is Nothing Then Return

            Dim vendor As ASObject

            Try
                ' AutoCloseConnection is turned off for the span of the transaction. It is set
                ' back to True after the Try block whether the work committed or rolled back.
                d.AutoCloseConnection = False
                d.BeginTransaction()

                d.RemoveParameters()
                ' Only the numeric companyMediaKey is concatenated into the SQL text. Per-row
                ' values are passed as parameters.
                d.ExecNonQuery(CommandType.Text, "DELETE FROM tCompanyMediaVendor WHERE CompanyMediaKey = " & companyMediaKey.ToString, True)

                ' Each element must expose CompanyKey, because that value becomes the @CompanyKey
                ' parameter for its insert.
                For Each vendor In vendors
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", vendor("CompanyKey"))
                    d.ExecNonQuery(CommandType.Text, "INSERT INTO tCompanyMediaVendor (CompanyMediaKey, CompanyKey) VALUES (" & companyMediaKey.ToString & ", @CompanyKey)", True)
                Next
                d.CommitTransaction()
            Catch ex As Exception
                appendError(ex.Message)
                ' The error is recorded first, then the rollback undoes the delete and any
                ' inserts, leaving the previous vendor links in place.
                d.RollbackTransaction()
            End Try
            d.AutoCloseConnection = True

        End Sub

        ''' <summary>
        ''' Follows the same delete-then-insert transaction pattern as updateVendors, keyed by
        ''' MediaSpaceKey on each element.
        ''' </summary>
        Private Sub updateSpaces(ByVal companyMediaKey As Long, ByVal spaces As Array)
            If spaces Is Nothing Then Return

            Dim space As ASObject

            Try
                d.AutoCloseConnection = False
                d.BeginTransaction()

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "DELETE FROM tCompanyMediaSpace WHERE CompanyMediaKey = " & companyMediaKey.ToString, True)

                For Each space In spaces
                    d.RemoveParameters()
                    d.AddParameter("@MediaSpaceKey", space("MediaSpaceKey"))
                    d.ExecNonQuery(CommandType.Text, "INSERT INTO tCompanyMediaSpace (CompanyMediaKey, MediaSpaceKey) VALUES (" & companyMediaKey.ToString & ", @MediaSpaceKey)", True)
                Next
                d.CommitTransaction()
            Catch ex As Exception
                appendError(ex.Message)
                d.RollbackTransaction()
            End Try
            d.AutoCloseConnection = True

        End Sub

        ''' <summary>
        ''' Follows the same pattern, taking MediaPositionKey from each element.
        ''' </summary>
        Private Sub updatePositions(ByVal companyMediaKey As Long, ByVal positions As Array)
            If positions Is Nothing Then Return

            Dim position As ASObject

            Try
                d.AutoCloseConnection = False
                d.BeginTransaction()

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "DELETE FROM tCompanyMediaPosition WHERE CompanyMediaKey = " & companyMediaKey.ToString, True)

                For Each position In positions
                    d.RemoveParameters()
                    d.AddParameter("@MediaPositionKey", position("MediaPositionKey"))
                    d.ExecNonQuery(CommandType.Text, "INSERT INTO tCompanyMediaPosition (CompanyMediaKey, MediaPositionKey) VALUES (" & companyMediaKey.ToString & ", @MediaPositionKey)", True)
                Next
                d.CommitTransaction()
            Catch ex As Exception
                appendError(ex.Message)
                d.RollbackTransaction()
            End Try
            d.AutoCloseConnection = True

        End Sub

        ''' <summary>
        ''' Unlike vendors or spaces, the attributes array holds both selected and unselected
        ''' entries. All rows are deleted and only those marked selected are reinserted.
        ''' </summary>
        Private Sub updateAttributes(ByVal companyMediaKey As Long, ByVal attributes As Array)
            If attributes Is Nothing Then Return

            Dim attribute As ASObject

            Try
                d.AutoCloseConnection = False
                d.BeginTransaction()

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "DELETE FROM tCompanyMediaAttributeValue WHERE CompanyMediaKey = " & companyMediaKey.ToString, True)

                For Each attribute In attributes
                    ' Only elements whose Selected value comes out as 1 are inserted. For example,
                    ' with three attribute values of which one is selected, the table ends up with
                    ' one row for this publication.
                    If (u.OverrideBlank(attribute("Selected")) = 1) Then
                        d.RemoveParameters()
                        d.AddParameter("@MediaAttributeValueKey", attribute("MediaAttributeValueKey"))
                        d.ExecNonQuery(CommandType.Text, "INSERT INTO tCompanyMediaAttributeValue (CompanyMediaKey, MediaAttributeValueKey) VALUES (" & companyMediaKey.ToString & ", @MediaAttributeValueKey)", True)
                    End If
                Next
                d.CommitTransaction()
            Catch ex As Exception
                appendError(ex.Message)
                d.RollbackTransaction()
            End Try
            d.AutoCloseConnection = True

        End Sub
        ''' <summary>
        ''' Spill markets are filtered by a Selected flag, as attributes are, and each inserted row
        ''' stores the element's MediaMarketKey.
        ''' </summary>
        Private Sub updateSpillMarkets(ByVal companyMediaKey As Long, ByVal spillMarkets As Array)
            If spillMarkets Is Nothing Then Return

            Dim spillMarket As ASObject

            Try
                d.AutoCloseConnection = False
                d.BeginTransaction()

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "DELETE FROM tCompanyMediaSpillMarket WHERE CompanyMediaKey = " & companyMediaKey.ToString, True)

                For Each spillMarket In spillMarkets
                    ' The explicit fallback 0 means an element with a missing or blank Selected
                    ' flag is treated as unselected and skipped.
                    If u.OverrideBlank(spillMarket("Selected"), 0, "") = 1 Then
                        d.RemoveParameters()
                        d.AddParameter("@MediaMarketKey", spillMarket("MediaMarketKey"))
                        d.ExecNonQuery(CommandType.Text, "INSERT INTO tCompanyMediaSpillMarket (CompanyMediaKey, MediaMarketKey) VALUES (" & companyMediaKey.ToString & ", @MediaMarketKey)", True)
                    End If
                Next
                d.CommitTransaction()
            Catch ex As Exception
                appendError(ex.Message)
                d.RollbackTransaction()
            End Try
            d.AutoCloseConnection = True

        End Sub

        ''' <summary>
        ''' Every premium element is inserted with no selection filter, the same as vendors, spaces
        ''' and positions.
        ''' </summary>
        Private Sub updatePremiums(ByVal companyMediaKey As Long, ByVal premiums As Array)
            If premiums Is Nothing Then Return

            Dim premium As ASObject

            Try
                d.AutoCloseConnection = False
                d.BeginTransaction()

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "DELETE FROM tCompanyMediaPremium WHERE CompanyMediaKey = " & companyMediaKey.ToString, True)

                For Each premium In premiums
                    d.RemoveParameters()
                    d.AddParameter("@MediaPremiumKey", premium("MediaPremiumKey"))
                    d.ExecNonQuery(CommandType.Text, "INSERT INTO tCompanyMediaPremium (CompanyMediaKey, MediaPremiumKey) VALUES (" & companyMediaKey.ToString & ", @MediaPremiumKey)", True)
                Next
                d.CommitTransaction()
            Catch ex As Exception
                appendError(ex.Message)
                d.RollbackTransaction()
            End Try
            d.AutoCloseConnection = True

        End Sub

        ''' <summary>
        ''' The delete happens in a single stored procedure call. Its return value tells whether the
        ''' publication could be removed.
        ''' </summary>
        Public Function deleteData(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)

            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyMediaKey", companyMediaKey)

                d.ExecNonQuery("sptCompanyMediaDelete")

                ' A return of -1 means the publication is still referenced by Orders and was not
                ' deleted. Other negative values add no message.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case Is = -1
                            appendError("This Publication cannot be deleted because it is linked to one or more Orders")
                            Exit Select
                    End Select
                End If
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            Return setResponse()
        End Function

    End Class
End Namespace
