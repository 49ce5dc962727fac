' Serves data-exchange requests for markets, clients, divisions, products, vendors and stations.
' Each method first copies CompanyKey from the request element, and for updates UserKey too, into
' shared fields. Read methods stream a stored-procedure result straight to the response as XML.
' Update methods walk the request's child nodes, write each one to the database, and collect Error
' and Message elements under xResponse in xResponseDoc, saving that document to the response once.
' Parameters are cleared before every database call so values from one item never carry into the
' next.
Imports System.Xml
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.DataExchange
    Partial Public Class strata
        Inherits System.Web.UI.Page


        ''' <summary>
        ''' Inserts or updates the company's media markets. A MarketID clash is checked against an
        ''' in-memory DataView of the current markets before each write. Each item is reported on
        ''' its own rather than through mbSuccessful.
        ''' </summary>
        Private Sub UpdateMarkets(ByVal xRequest As System.Xml.XmlElement)

            ' If the CompanyKey or UserKey attribute is missing, GetAttribute returns an empty
            ' string, which CLng rejects with an exception before any database work.
            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            mlUserKey = CLng(xRequest.GetAttribute("UserKey"))

            ' Obtain current list of data from the DB
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey)

            Dim xItem As XmlNode
            ' The list is loaded once and narrowed per item with RowFilter. It is reloaded only
            ' after an insert.
            Dim oView As DataView = d.ExecuteDataView("sptStrataMediaMarketGetList")

            ' Every child node is treated as an item, so each must carry an Action attribute or
            ' the next check throws.
            For iMarketCounter As Int16 = 0 To xRequest.ChildNodes.Count - 1
                xItem = xRequest.ChildNodes(iMarketCounter)
                d.RemoveParameters(False)

                ' Any Action value other than "Insert", including a misspelled one, takes the
                ' update path.
                If xItem.Attributes("Action").Value = "Insert" Then
                    ' An insert goes ahead only when no market of this company already uses the
                    ' same MarketID.
                    oView.RowFilter = "MarketID = " & dbNode(xItem, "MarketID", True)
                    If oView.Count = 0 Then
                        ' New markets are always written with Active set to 1. The company comes
                        ' from the request attribute, not from the item.
                        sSQL = "Insert Into tMediaMarket (MarketName, MarketID, Active, CompanyKey, LinkID) Values ("
                        sSQL &= "@MarketName, "
                        sSQL &= "@MarketID, 1, @CompanyKey, @LinkID)"
                        d.RemoveParameters(False)
                        d.AddParameter("@MarketName", u.DBValue(dbNode(xItem, "MarketName", False)))
                        d.AddParameter("@MarketID", u.DBValue(dbNode(xItem, "MarketID", False)))
                        d.AddParameter("@CompanyKey", mlCompanyKey)
                        d.AddParameter("@LinkID", u.DBValue(dbNode(xItem, "LinkID", False)))
                        d.ExecNonQuery(CommandType.Text, sSQL)
                        d.RemoveParameters(False)
                        ' The insert replaced the parameter list, so @CompanyKey must be added
                        ' again before reloading. The reload lets a later item in the same request
                        ' that repeats this MarketID be caught as a duplicate and get error 15.
                        d.AddParameter("@CompanyKey", mlCompanyKey)
                        oView = d.ExecuteDataView("sptStrataMediaMarketGetList")

                        If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then
                            u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The Market " & u.XMLGetNodeValue(xItem, "MarketName") & " was added", False)
                        End If
                    Else
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "15 - The Market " & u.XMLGetNodeValue(xItem, "MarketName") & " could not be added", False)
                    End If
                Else
                    ' The row being updated is excluded so it does not clash with itself. For
                    ' example, moving key 5 to MarketID X succeeds when only key 5 has X, but
                    ' fails with error 16 when key 7 already has X.
                    oView.RowFilter = "MarketID = " & dbNode(xItem, "MarketID", True) & " and MediaMarketKey <> " & dbNode(xItem, "MediaMarketKey", False)
                    If oView.Count = 0 Then
                        sSQL = "Update tMediaMarket Set MarketName = @MarketName, MarketID = @MarketID"
                        ' CompanyKey in the Where clause limits the update to this company's rows,
                        ' so a MediaMarketKey belonging to another company changes nothing.
                        sSQL &= " Where MediaMarketKey = " & u.SQLKey(u.XMLGetNodeValue(xItem, "MediaMarketKey")) & " And CompanyKey = @CompanyKey"
                        d.RemoveParameters(False)
                        d.AddParameter("@MarketName", u.DBValue(dbNode(xItem, "MarketName", False)))
                        d.AddParameter("@MarketID", u.DBValue(dbNode(xItem, "MarketID", False)))
                        d.AddParameter("@CompanyKey", mlCompanyKey)
                        ' The view is not reloaded after an update, so later items in the same
                        ' request are checked against the MarketIDs as they stood before this
                        ' update.
                        d.ExecNonQuery(CommandType.Text, sSQL)

                        If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then
                            u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The Market " & u.XMLGetNodeValue(xItem, "MarketName") & " was updated", False)
                        End If
                    Else
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "16 - The Market " & u.XMLGetNodeValue(xItem, "MarketName") & " could not be updated", False)
                    End If
                End If
            Next

            ' The response is written once, after all items, whether each one succeeded or not.
            xResponseDoc.Save(Response.OutputStream)

        End Sub

        ''' <summary>
        ''' Sends the company's clients from sptStrataClientGetList straight to the response as
        ''' DataSet XML, bypassing xResponseDoc.
        ''' </summary>
        Private Sub GetClients(ByVal xRequest As System.Xml.XmlElement)

            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey)
            ds = d.ExecuteDataset("sptStrataClientGetList")

            ds.WriteXml(Response.OutputStream)

        End Sub

        ''' <summary>
        ''' Sends every client item to sptStrataClientUpdate, which handles both creation and
        ''' update. The procedure's return value picks the error message, and mbSuccessful decides
        ''' whether the closing success messages are added.
        ''' </summary>
        Private Sub UpdateClients(ByVal xRequest As System.Xml.XmlElement)

            mbSuccessful = True
            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
            Dim xItem As XmlNode = Nothing

            For iClientCounter As Int16 = 0 To xRequest.ChildNodes.Count - 1
                xItem = xRequest.ChildNodes(iClientCounter)
                d.RemoveParameters(False)

                ' @OwnerCompanyKey is the requesting company; @CompanyKey comes from the item and
                ' identifies the client row.
                d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
                d.AddParameter("@CompanyKey", u.DBValue(dbNode(xItem, "CompanyKey", False)))
                d.AddParameter("@LinkID", u.DBValue(dbNode(xItem, "LinkID", False)))
                d.AddParameter("@CompanyName", u.DBValue(dbNode(xItem, "CompanyName", False)))
                d.AddParameter("@CustomerID", u.DBValue(dbNode(xItem, "CustomerID", False)))
                d.AddParameter("@Address1", u.DBValue(dbNode(xItem, "Address1", False)))
                d.AddParameter("@Address2", u.DBValue(dbNode(xItem, "Address2", False)))
                d.AddParameter("@City", u.DBValue(dbNode(xItem, "City", False)))
                d.AddParameter("@State", u.DBValue(dbNode(xItem, "State", False)))
                d.AddParameter("@PostalCode", u.DBValue(dbNode(xItem, "PostalCode", False)))
                d.AddParameter("@BAddress1", u.DBValue(dbNode(xItem, "BAddress1", False)))
                d.AddParameter("@BAddress2", u.DBValue(dbNode(xItem, "BAddress2", False)))
                d.AddParameter("@BCity", u.DBValue(dbNode(xItem, "BCity", False)))
                d.AddParameter("@BState", u.DBValue(dbNode(xItem, "BState", False)))
                d.AddParameter("@BPostalCode", u.DBValue(dbNode(xItem, "BPostalCode", False)))
                ' An exception ends the whole request. Its message is appended, the response is
                ' saved and the remaining items are skipped. Errors already appended for earlier
                ' items are still returned.
                Try
                    d.ExecNonQuery("sptStrataClientUpdate")
                Catch ex As Exception
                    Dim msg = ex.Message
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                    xResponseDoc.Save(Response.OutputStream)
                    Exit Sub
                End Try
                ' Return values -1 and -2 get specific errors. Any other negative value clears
                ' mbSuccessful without adding a message.
                If d.ReturnValue < 0 Then
                    mbSuccessful = False
                    Select Case d.ReturnValue
                        Case -1
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "18 - The Client " & u.XMLGetNodeValue(xItem, "CompanyName") & " could not be added because a client with this Client ID already exists", False)
                        Case -2
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "19 - The Client " & u.XMLGetNodeValue(xItem, "CompanyName") & " could not be updated because the client cannot be found", False)
                    End Select
                End If
            Next
            ' Success messages are added for all items, and only when no item returned a negative
            ' value. One failure suppresses them for every item, including those that were
            ' written.
            If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION And mbSuccessful = True Then
                For Each xDone As XmlNode In xRequest.ChildNodes
                    u.XMLAppendChild(xResponseDoc, xResponse, "Message", "Client " & u.XMLGetNodeValue(xDone, "CompanyName") & " was created or updated", False)
                Next
            End If
            xResponseDoc.Save(Response.OutputStream)

        End Sub

        ''' <summary>
        ''' Sends the company's divisions from sptStrataDivisionGetList straight to the response as
        ''' DataSet XML.
        ''' </summary>
        Private Sub GetDivisions(ByVal xRequest As System.Xml.XmlElement)

            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey)
            ds = d.ExecuteDataset("sptStrataDivisionGetList")
            ds.WriteXml(Response.OutputStream)

        End Sub

        ''' <summary>
        ''' Inserts or updates client divisions. Each item is first checked against an in-memory
        ''' view of the existing divisions, then sptStrataDivisionInsert or sptStrataDivisionUpdate
        ''' can report further conflicts through negative return values.
        ''' </summary>
        Private Sub UpdateDivisions(ByVal xRequest As System.Xml.XmlElement)

            mbSuccessful = True
            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
            Dim xItem As XmlNode = Nothing
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey)
            ' The list is loaded once and never reloaded. Two items with the same DivisionName and
            ' ClientID in one request therefore both pass the view check, and the second is left
            ' to the procedure's -1 result.
            Dim oView As DataView = d.ExecuteDataView("sptStrataDivisionGetList")

            For iDivisionCounter As Int16 = 0 To xRequest.ChildNodes.Count - 1
                xItem = xRequest.ChildNodes(iDivisionCounter)
                If xItem.Attributes("Action").Value = "Insert" Then
                    d.RemoveParameters(False)
                    ' A name counts as a duplicate only within the same ClientID; the same
                    ' DivisionName under another client passes.
                    oView.RowFilter = "DivisionName = " & dbNode(xItem, "DivisionName", True) & " and ClientID = " & dbNode(xItem, "ClientID", True)
                    If oView.Count = 0 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
                        ' Left caps the lengths before sending: ClientID and LinkID at 100
                        ' characters, DivisionName at 300. A 120-character LinkID is sent as its
                        ' first 100.
                        d.AddParameter("@ClientID", Left(u.DBValue(dbNode(xItem, "ClientID", False)), 100))
                        d.AddParameter("@LinkID", Left(u.DBValue(dbNode(xItem, "LinkID", False)), 100))
                        d.AddParameter("@DivisionName", Left(u.DBValue(dbNode(xItem, "DivisionName", False)), 300))
                        Try
                            d.ExecNonQuery("sptStrataDivisionInsert")
                        Catch ex As Exception
                            Dim msg = ex.Message
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                            xResponseDoc.Save(Response.OutputStream)
                            Exit Sub
                        End Try
                        If d.ReturnValue < 0 Then
                            mbSuccessful = False
                            Select Case d.ReturnValue
                                Case -1
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "21 - The division " & u.XMLGetNodeValue(xItem, "DivisionName") & " could not be added because a division with this name already exists", False)
                                Case -2
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "22 - The division " & u.XMLGetNodeValue(xItem, "DivisionName") & " could not be added because the client could not be found", False)
                            End Select
                        End If
                    Else
                        ' Only a negative return value clears mbSuccessful. Items rejected by the
                        ' view checks, here and in the update branch, leave it set.
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "21 - The division " & u.XMLGetNodeValue(xItem, "DivisionName") & " could not be added because a division with this name already exists", False)
                    End If
                Else
                    d.RemoveParameters(False)
                    ' An update needs the item's DivisionKey to match a ClientDivisionKey already
                    ' listed for this company. Otherwise error 24 is added and no procedure is
                    ' called.
                    oView.RowFilter = "ClientDivisionKey = " & dbNode(xItem, "DivisionKey", True)
                    If oView.Count <> 0 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
                        d.AddParameter("@ClientDivisionKey", u.DBValue(dbNode(xItem, "DivisionKey", False)))
                        d.AddParameter("@LinkID", Left(u.DBValue(dbNode(xItem, "LinkID", False)), 100))
                        ' Unlike the insert path, DivisionName is sent here without a length cap.
                        d.AddParameter("@DivisionName", u.DBValue(dbNode(xItem, "DivisionName", False)))
                        d.AddParameter("@ClientID", Left(u.DBValue(dbNode(xItem, "ClientID", False)), 100))
                        Try
                            d.ExecNonQuery("sptStrataDivisionUpdate")
                        Catch ex As Exception
                            Dim msg = ex.Message
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                            xResponseDoc.Save(Response.OutputStream)
                            Exit Sub
                        End Try
                        If d.ReturnValue < 0 Then
                            mbSuccessful = False
                            Select Case d.ReturnValue
                                Case -1 ' Client Division does not exist for the ClientID
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "23 - The division " & u.XMLGetNodeValue(xItem, "DivisionName") & " could not be updated", False)
                            End Select
                        End If
                    Else
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "24 - The division " & u.XMLGetNodeValue(xItem, "DivisionName") & " could not be updated", False)
                    End If
                End If
            Next

            ' As with clients, the per-item success messages appear only when mbSuccessful
            ' survived the whole loop.
            If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION And mbSuccessful = True Then
                For Each xDone As XmlNode In xRequest.ChildNodes
                    u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The division " & u.XMLGetNodeValue(xDone, "DivisionName") & " was created or updated", False)
                Next
            End If
            xResponseDoc.Save(Response.OutputStream)


        End Sub

        ''' <summary>
        ''' Sends the company's products from sptStrataProductGetList straight to the response as
        ''' DataSet XML.
        ''' </summary>
        Private Sub GetProducts(ByVal xRequest As System.Xml.XmlElement)

            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey)
            ds = d.ExecuteDataset("sptStrataProductGetList")
            ds.WriteXml(Response.OutputStream)
        End Sub

        ''' <summary>
        ''' Inserts or updates client products with the same two-stage checking as divisions. The
        ''' in-memory view catches name clashes and unknown keys; the procedures' negative return
        ''' values catch clashes, a missing client and a missing division.
        ''' </summary>
        Private Sub UpdateProducts(ByVal xRequest As System.Xml.XmlElement)

            mbSuccessful = True
            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
            Dim xItem As XmlNode = Nothing
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey)
            Dim oView As DataView = d.ExecuteDataView("sptStrataProductGetList")

            For iDivisionCounter As Int16 = 0 To xRequest.ChildNodes.Count - 1
                xItem = xRequest.ChildNodes(iDivisionCounter)
                If xItem.Attributes("Action").Value = "Insert" Then
                    d.RemoveParameters(False)
                    ' A name clash counts only within the same ClientID. The view is not reloaded
                    ' after inserts, so repeats within one request reach the procedure.
                    oView.RowFilter = "ProductName = " & dbNode(xItem, "ProductName", True) & " and ClientID = " & dbNode(xItem, "ClientID", True)
                    If oView.Count = 0 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
                        d.AddParameter("@ClientID", u.DBValue(dbNode(xItem, "ClientID", False)))
                        d.AddParameter("@LinkID", u.DBValue(dbNode(xItem, "LinkID", False)))
                        d.AddParameter("@ProductName", u.DBValue(dbNode(xItem, "ProductName", False)))
                        ' ClientDivisionLinkID ties the product to a division by that division's
                        ' LinkID. The procedure returns -3 when no such division is found.
                        d.AddParameter("@ClientDivisionLinkID", u.DBValue(dbNode(xItem, "ClientDivisionLinkID", False)))
                        Try
                            d.ExecNonQuery("sptStrataProductInsert")
                        Catch ex As Exception
                            Dim msg = ex.Message
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                            xResponseDoc.Save(Response.OutputStream)
                            Exit Sub
                        End Try
                        ' Return values -3, -1 and -2 map to errors 119, 25 and 26. Any other
                        ' negative value only clears mbSuccessful.
                        If d.ReturnValue < 0 Then
                            mbSuccessful = False
                            Select Case d.ReturnValue
                                Case -3
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "119 - The Product " & u.XMLGetNodeValue(xItem, "ProductName") & " could not be added because a division with a LinkID of " & u.XMLGetNodeValue(xItem, "ClientDivisionLinkID") & " could not be found", False)
                                Case -1
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "25 - The Product " & u.XMLGetNodeValue(xItem, "ProductName") & " could not be added because a product with this name already exists", False)
                                Case -2
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "26 - The Product " & u.XMLGetNodeValue(xItem, "ProductName") & " could not be added because the client could not be found", False)
                            End Select
                        End If
                    Else
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "27 - The Product " & u.XMLGetNodeValue(xItem, "ProductName") & " could not be added because a product with this name already exists", False)
                    End If
                Else
                    d.RemoveParameters(False)
                    ' An update needs the item's ClientProductKey to appear in the company's
                    ' product list. Otherwise error 29 is added without calling the procedure.
                    oView.RowFilter = "ClientProductKey = " & dbNode(xItem, "ClientProductKey", True)
                    If oView.Count <> 0 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
                        ' The update sends only the key, the name and the division link; the
                        ' item's ClientID and LinkID are not passed.
                        d.AddParameter("@ClientProductKey", u.DBValue(dbNode(xItem, "ClientProductKey", False)))
                        d.AddParameter("@ProductName", u.DBValue(dbNode(xItem, "ProductName", False)))
                        d.AddParameter("@ClientDivisionLinkID", u.DBValue(dbNode(xItem, "ClientDivisionLinkID", False)))
                        Try
                            d.ExecNonQuery("sptStrataProductUpdate")
                        Catch ex As Exception
                            Dim msg = ex.Message
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                            xResponseDoc.Save(Response.OutputStream)
                            Exit Sub
                        End Try
                        If d.ReturnValue < 0 Then
                            mbSuccessful = False
                            Select Case d.ReturnValue
                                Case -1 ' Product does not exist under this client
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "28 - The Product " & u.XMLGetNodeValue(xItem, "ProductName") & " could not be updated", False)
                            End Select
                        End If
                    Else
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "29 - The Product " & u.XMLGetNodeValue(xItem, "ProductName") & " could not be found", False)
                    End If
                End If
            Next

            ' These closing messages are added only when no procedure call returned a negative
            ' value during the loop.
            If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION And mbSuccessful = True Then
                For Each xDone As XmlNode In xRequest.ChildNodes
                    u.XMLAppendChild(xResponseDoc, xResponse, "Message", "Product " & u.XMLGetNodeValue(xDone, "ProductName") & " was created", False)
                Next
            End If
            xResponseDoc.Save(Response.OutputStream)

        End Sub

        ''' <summary>
        ''' Sends the company's vendors from sptStrataVendorGetList straight to the response as
        ''' DataSet XML.
        ''' </summary>
        Private Sub GetVendors(ByVal xRequest As System.Xml.XmlElement)

            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey)
            ds = d.ExecuteDataset("sptStrataVendorGetList")

            ds.WriteXml(Response.OutputStream)

        End Sub

        ''' <summary>
        ''' Sends each vendor item to sptStrataVendorUpdate and reports it on its own: an error for
        ''' a known negative return, otherwise a success message when the client version allows.
        ''' mbSuccessful is not used here.
        ''' </summary>
        Private Sub UpdateVendors(ByVal xRequest As System.Xml.XmlElement)

            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            mlUserKey = CLng(xRequest.GetAttribute("UserKey"))

            For iClientCounter As Int16 = 0 To xRequest.ChildNodes.Count - 1
                Dim xItem As XmlNode = xRequest.ChildNodes(iClientCounter)
                d.RemoveParameters(False)

                d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
                d.AddParameter("@CompanyKey", u.DBValue(dbNode(xItem, "CompanyKey", False)))
                d.AddParameter("@LinkID", u.DBValue(dbNode(xItem, "LinkID", False)))
                d.AddParameter("@CompanyName", u.DBValue(dbNode(xItem, "CompanyName", False)))
                d.AddParameter("@VendorID", u.DBValue(dbNode(xItem, "VendorID", False)))
                d.AddParameter("@Address1", u.DBValue(dbNode(xItem, "Address1", False)))
                d.AddParameter("@Address2", u.DBValue(dbNode(xItem, "Address2", False)))
                d.AddParameter("@City", u.DBValue(dbNode(xItem, "City", False)))
                d.AddParameter("@State", u.DBValue(dbNode(xItem, "State", False)))
                d.AddParameter("@PostalCode", u.DBValue(dbNode(xItem, "PostalCode", False)))
                d.AddParameter("@BAddress1", u.DBValue(dbNode(xItem, "BAddress1", False)))
                d.AddParameter("@BAddress2", u.DBValue(dbNode(xItem, "BAddress2", False)))
                d.AddParameter("@BCity", u.DBValue(dbNode(xItem, "BCity", False)))
                d.AddParameter("@BState", u.DBValue(dbNode(xItem, "BState", False)))
                d.AddParameter("@BPostalCode", u.DBValue(dbNode(xItem, "BPostalCode", False)))

                ' As in the other update methods, an exception saves the response with its message
                ' and skips every remaining vendor.
                Try
                    d.ExecNonQuery("sptStrataVendorUpdate")

                Catch ex As Exception
                    Dim msg = ex.Message
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                    xResponseDoc.Save(Response.OutputStream)
                    Exit Sub
                End Try

                ' Return values -2 and -1 map to errors 32 and 31. Other negative values add no
                ' message, and zero or positive values count as success.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -2
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "32 - The Vendor " & u.XMLGetNodeValue(xItem, "CompanyName") & " could not be updated because a vendor with this ID already exists", False)
                        Case -1
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "31 - The Vendor " & u.XMLGetNodeValue(xItem, "CompanyName") & " could not be added because a vendor with this ID already exists", False)
                    End Select
                Else
                    If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then
                        u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The Vendor " & u.XMLGetNodeValue(xItem, "CompanyName") & " was created or updated", False)
                    End If
                End If
            Next
            ' The response holds one entry per vendor that failed with a known code or, for newer
            ' clients, succeeded.
            xResponseDoc.Save(Response.OutputStream)

        End Sub

        ''' <summary>
        ''' Sends the company's stations from sptStrataStationGetList straight to the response as
        ''' DataSet XML, without any Error or Message elements.
        ''' </summary>
        Private Sub GetStations(ByVal xRequest As System.Xml.XmlElement)

            mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey)
            ds = d.ExecuteDataset("sptStrataStationGetList")

            ds.WriteXml(Response.OutputStream)

        End Sub

    End Class
End Namespace
