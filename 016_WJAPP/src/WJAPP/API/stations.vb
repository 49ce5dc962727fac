' Serves station records, stored as company media, over the API through APIBase's GET, POST, PUT
' and DELETE handlers. Lookups and deletes call the Station module directly. A GET can address a
' record by an encrypted stationKey, which decrypts to its CompanyMediaKey, or by a plain
' stationID, and returns it with camel-cased field names. Writes take a batch in parms("array"),
' copy each item's fields onto import names in addStationFields and submit them through the EDI
' Station importer one item at a time. Results and errors accumulate on the inherited data, errors
' and append helpers.
Imports WJAPP.API
Imports WJAPP.Framework
Imports WJAPP.Modules.Media
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    Public Class Stations
        Inherits APIBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Stations"/> class.
        ''' </summary>
        ''' <param name="path">The path.</param>
        Sub New(path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' Gets the handler.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim result As New ASObject
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim nc As New Station
            ' stationKey takes precedence over stationID: if stationKey is present but empty,
            ' nothing is looked up and no error is added, because the ElseIf is never reached.
            ' -504 appears only when neither parameter is given, and with no Try block here, a
            ' lookup exception leaves the method.
            If Not IsNothing(request.QueryString("stationKey")) Then
                If request.QueryString("stationKey").Length > 0 Then
                    Dim companyMediakey As Long = 0
                    ' The decrypted key is used as the CompanyMediaKey, the same identifier
                    ' deleteHandler removes and the POST response returns encrypted.
                    companyMediakey = Decrypt(request.QueryString("stationKey"))
                    req.clearParams()
                    req.addParam("CompanyMediaKey", companyMediakey)
                    Dim pdr As ASObject = nc.getCompanyMedia(req)
                    ' The record sits under data.station in the module's result and is camel-cased
                    ' before being returned as station.
                    data.Add("station", generateStationResponse(pdr("data")("station")))
                End If
            ElseIf Not IsNothing(request.QueryString("stationID")) Then
                If request.QueryString("stationID").Length > 0 Then
                    Dim mediaID As String = request.QueryString("stationID")
                    Dim dr As DataRow = ag.getCompanyMediaByID(companyKey, mediaID, 2)
                    ' The returned row is turned into an ASObject so both lookup branches feed the
                    ' same camel-casing step.
                    Dim resp As ASObject = u.getASObjectFromDataRow(dr)
                    data.Add("station", generateStationResponse(resp))
                End If
            Else
                errors.Add("-504") 'key is required field.
            End If
        End Sub

        ''' <summary>
        ''' Generates the station response.
        ''' </summary>
        ''' <param name="source">The source.</param>
        ''' <returns>ASObject.</returns>
        Private Function generateStationResponse(source As ASObject) As ASObject
            ' Both GET branches pass through here, so a change to how returned station field names
            ' are shaped belongs in this one place.
            Return camelCaseASObject(source)
        End Function

        ''' <summary>
        ''' Posts the handler.
        ''' </summary>
        Public Overrides Sub postHandler()
            ' Each item goes through a Station import; EDI.ProcessData reports errors and, when it
            ' has one, the station's key.
            Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Station, companyKey, userKey)
            Dim result As New ASObject
            Dim temp As New ASObject
            Dim response As New ASObject
            Dim stationKey As Long = 0
            ' Limits match the standard text handlers: more than 100 items gives 429, none gives
            ' 400, and nothing is imported in either case.
            If parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", responseErrors("-900", "publication"))
                appendError(response)

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", responseErrors("-901", "publication"))
                appendError(response)

                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else

                For Each s As Object In parms("array")
                    ' Here result holds the fields sent to EDI and response holds what is reported
                    ' back, the reverse of the naming in the standard text handlers.
                    response = New ASObject
                    temp = New ASObject
                    result = New ASObject

                    'itemkey is optional so add it into initial pass
                    If u.OverrideBlank(s("itemKey")).Length > 0 Then
                        addField(result, s, "ItemKey", "itemKey", True)
                    End If
                    addStationFields(result, s)
                    temp = edi.ProcessData(result, True)
                    'get station key
                    stationKey = u.OverrideBlank(temp("stationKey"), 0, "")
                    If stationKey > 0 Then
                        response.Add("stationKey", Encrypt(stationKey))
                    End If

                    If temp.ContainsKey("errors") Then
                        ' gridKey is assigned here but never cleared, so a failing item with no
                        ' gridKey inherits the last value set by an earlier item.
                        If u.OverrideBlank(s("gridKey")).Length > 0 Then
                            gridKey = s("gridKey")
                        End If
                        response.Add("error", responseErrors(temp, "station", StatusCodes.BAD_REQUEST))
                        appendError(response)
                    Else
                        response.Add("data", s)
                        appendSuccess(response)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Puts the handler.
        ''' </summary>
        Public Overrides Sub putHandler()
            ' Same steps as postHandler, including the Station import and the True passed to
            ' ProcessData; nothing here marks the request as an update.
            Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Station, companyKey, userKey)
            Dim result As New ASObject
            Dim temp As New ASObject
            Dim response As New ASObject
            Dim stationKey As Long = 0
            If parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", responseErrors("-900", "publication"))
                appendError(response)

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", responseErrors("-901", "publication"))
                appendError(response)

                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else

                For Each s As Object In parms("array")
                    response = New ASObject
                    temp = New ASObject
                    result = New ASObject

                    'itemkey is optional so add it into initial pass
                    If u.OverrideBlank(s("itemKey")).Length > 0 Then
                        addField(result, s, "ItemKey", "itemKey", True)
                    End If
                    addStationFields(result, s)
                    temp = edi.ProcessData(result, True)
                    'get station key
                    stationKey = u.OverrideBlank(temp("stationKey"), 0, "")
                    If stationKey > 0 Then
                        response.Add("stationKey", Encrypt(stationKey))
                    End If

                    If temp.ContainsKey("errors") Then
                        If u.OverrideBlank(s("gridKey")).Length > 0 Then
                            gridKey = s("gridKey")
                        End If
                        response.Add("error", responseErrors(temp, "station", StatusCodes.BAD_REQUEST))
                        appendError(response)
                    Else
                        response.Add("data", s)
                        appendSuccess(response)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Deletes the handler.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            ' Deletes are refused unless AllowAPIDeletes reads as true, with False as the default
            ' when converting the setting.
            Dim canDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
            If Not canDelete Then
                responseInvalid()
                Exit Sub
            End If

            Dim nc As New Station
            Dim r As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim response As New ASObject
            Try
                ' A query string with no keys, a missing stationKey and an empty stationKey all
                ' produce the same -504 error.
                If request.QueryString.HasKeys Then
                    If Not IsNothing(request.QueryString("stationKey")) Then
                        If request.QueryString("stationKey").Length > 0 Then
                            Dim stationKey As Long
                            stationKey = u.Decrypt(request.QueryString("stationKey"))
                            'delete import data
                            r.clearParams()
                            ' The decrypted stationKey is the CompanyMediaKey, the same identifier
                            ' getHandler looks up.
                            r.addParam("CompanyMediaKey", stationKey)
                            nc.deleteStation(r)

                            response.Add("message", "Station Deleted.")
                            appendSuccess(response)
                        Else
                            errors.Add("-504") 'stationEncryptedKey
                        End If
                    Else
                        errors.Add("-504") 'stationEncryptedKey
                    End If
                Else
                    errors.Add("-504") 'stationEncryptedKey
                End If
            Catch ex As Exception
                ' Exceptions from decryption or deleteStation become an error entry carrying the
                ' exception message.
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Adds the station fields.
        ''' </summary>
        ''' <param name="stationData">The station data.</param>
        ''' <param name="item">The item.</param>
        Private Sub addStationFields(stationData As ASObject, item As ASObject)
            ' isImport is set first; each addField then names the import field and the request key
            ' it comes from. Several keys differ from the field they fill, e.g. VendorKey from
            ' vendorID, Date1Days from spaceCloseNumDays, Date2Days from materailsDueNumDays,
            ' MediaMarketKey from mediaMarket and URL from uRL, so clients must send the
            ' right-hand names exactly as written.
            stationData("isImport") = isImport
            addField(stationData, item, "CompanyMediaKey", "companyMediaKey")
            addField(stationData, item, "VendorKey", "vendorID")
            addField(stationData, item, "CompanyKey", "companyKey")
            addField(stationData, item, "MediaKind", "mediaKind")
            addField(stationData, item, "Name", "name")
            addField(stationData, item, "StationID", "stationID")
            addField(stationData, item, "Date1Days", "spaceCloseNumDays")
            addField(stationData, item, "Date2Days", "materailsDueNumDays")
            addField(stationData, item, "Date3Days", "date3Days")
            addField(stationData, item, "Date4Days", "date4Days")
            addField(stationData, item, "Date5Days", "date5Days")
            addField(stationData, item, "Date6Days", "date6Days")
            addField(stationData, item, "MediaMarketKey", "mediaMarket")
            ' ItemKey is mapped here from "item", after any itemKey the caller already copied into
            ' the same object.
            addField(stationData, item, "ItemKey", "item")
            addField(stationData, item, "Active", "active")
            addField(stationData, item, "Contact", "contact")
            addField(stationData, item, "Address1", "address1")
            addField(stationData, item, "Address2", "address2")
            addField(stationData, item, "Address3", "address3")
            addField(stationData, item, "City", "city")
            addField(stationData, item, "State", "state")
            addField(stationData, item, "PostalCode", "postalCode")
            addField(stationData, item, "Country", "country")
            addField(stationData, item, "Phone", "phone")
            addField(stationData, item, "Fax", "fax")
            addField(stationData, item, "MAddress1", "mAddress1")
            addField(stationData, item, "MAddress2", "mAddress2")
            addField(stationData, item, "MAddress3", "mAddress3")
            addField(stationData, item, "MCity", "mCity")
            addField(stationData, item, "MState", "mState")
            addField(stationData, item, "MPostalCode", "mPostalCode")
            addField(stationData, item, "MCountry", "mCountry")
            addField(stationData, item, "MPhone", "mPhone")
            addField(stationData, item, "MFax", "mFax")
            addField(stationData, item, "MEmail", "mEmail")
            addField(stationData, item, "MMaterials", "mMaterials")
            addField(stationData, item, "PrintMaterialsInfo", "printMaterialsInfo")
            addField(stationData, item, "Frequency", "frequency")
            addField(stationData, item, "MediaCategoryKey", "mediaCategoryKey")
            addField(stationData, item, "Commission", "commission")
            addField(stationData, item, "MediaUnitTypeKey", "mediaUnitTypeKey")
            addField(stationData, item, "Circulation", "circulation")
            addField(stationData, item, "URL", "uRL")
            addField(stationData, item, "CallLetters", "callLetters")
            addField(stationData, item, "Channel", "channel")
            addField(stationData, item, "MediaAffiliateKey", "mediaAffiliateKey")
            addField(stationData, item, "SalesTaxKey", "salesTaxKey")
            addField(stationData, item, "SalesTax2Key", "salesTax2Key")
        End Sub
    End Class
End Namespace
