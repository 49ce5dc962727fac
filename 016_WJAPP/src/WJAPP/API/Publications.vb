' Serves publication (company media) records over GET, POST, PUT and DELETE. GET fetches one
' publication, either by an encrypted publicationKey or by a plain publicationID, and returns its
' fields with camel-cased names. POST and PUT share one batch flow: 1 to 100 items, each mapped by
' addPublicationFields onto import field names and run through the Publication EDI import, with
' one success or error entry per item and any new key returned encrypted. DELETE is refused unless
' the AllowAPIDeletes app setting is true, and it removes one publication by encrypted key.
#Region " Imports "

Imports System.Web
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Imports WJAPP.Framework
Imports WJAPP.Modules
Imports WJAPP.Modules.Media

#End Region

Namespace WJAPP.API

    Public Class Publications : Inherits APIBase

#Region " Constructor "

        Public Sub New(path As String)
            MyBase.New()
            Me.path = path

        End Sub

#End Region

#Region " HTTP Methods "

        Public Overrides Sub getHandler()
            Dim publicationData As New ASObject
            Dim rrq As New RemoteObjectRequest(companyKey, userKey)

            Dim publication As New Media.Publication

            ' publicationKey takes priority, so publicationID is ignored whenever publicationKey
            ' is present. A publicationKey that is present but empty adds nothing and raises no
            ' error, because the ElseIf branches are then skipped; only a request with neither
            ' parameter gets -504.
            If Not IsNothing(request.QueryString("publicationKey")) Then
                If request.QueryString("publicationKey").Length > 0 Then
                    Dim companyMediaKey As Long = 0
                    ' The key arrives encrypted. It is decrypted and then converted with CLng,
                    ' which throws if the result is not numeric, and nothing in this method
                    ' catches that exception.
                    companyMediaKey = CLng(Decrypt(request.QueryString("publicationKey")))
                    rrq.clearParams()
                    rrq.addParam("CompanyMediaKey", companyMediaKey)

                    ' The lookup result nests the record under data, then publication, and only
                    ' that inner record is returned.
                    Dim publicationResponse As ASObject = publication.getCompanyMedia(rrq)
                    data.Add("publication", generatePublicationResponse(publicationResponse("data")("publication")))
                End If
            ElseIf Not IsNothing(request.QueryString("publicationID")) Then
                If request.QueryString("publicationID").Length > 0 Then
                    Dim publicationId As String = request.QueryString("publicationID")
                    ' Looks the publication up by its own ID within the caller's company. The
                    ' returned row is turned into an ASObject, so both branches pass the same type
                    ' to generatePublicationResponse.
                    Dim publicationDataRow As DataRow = ag.getCompanyMediaByID(companyKey, publicationId, 1)
                    Dim publicationResponse As ASObject = u.getASObjectFromDataRow(publicationDataRow, False)
                    data.Add("publication", generatePublicationResponse(publicationResponse))
                End If
            Else
                errors.Add("-504")
            End If

        End Sub

        ''' <summary>
        ''' Only renames the keys, through the inherited camelCaseASObject.
        ''' </summary>
        Private Function generatePublicationResponse(source As ASObject) As ASObject
            Return Me.camelCaseASObject(source)
        End Function

        Public Overrides Sub postHandler()

            Dim edi As New EDI(EDI.ImportType.Publication, companyKey, userKey)
            Dim itemData As New ASObject
            Dim payload As New ASObject
            Dim postResult As New ASObject
            Dim resultCompanyPlanningAPIKey As Long = 0

            ' Whole-batch gate: over 100 items gives -900 with HTTP 429, zero items gives -901
            ' with HTTP 400, and in both cases nothing is imported.
            If parms("array").Length > 100 Then
                postResult.Clear()
                postResult.Add("error", responseErrors("-900", "publication"))
                appendError(postResult)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                postResult.Clear()
                postResult.Add("error", responseErrors("-901", "publication"))
                appendError(postResult)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else

                For Each item In parms("array")
                    postResult = New ASObject
                    payload = New ASObject
                    itemData = New ASObject

                    ' ItemKey is copied up front only when itemKey is non-blank;
                    ' addPublicationFields copies it again from itemKey and from item.
                    If u.OverrideBlank(item("itemKey")).Length > 0 Then
                        addField(itemData, item, "ItemKey", "itemKey", True)
                    End If

                    addPublicationFields(itemData, item)
                    payload = edi.ProcessData(itemData, True)
                    ' The key returned by the import is read as a Long. When it is above 0 it is
                    ' sent back encrypted, even if the same item also reports errors.
                    resultCompanyPlanningAPIKey = u.OverrideBlank(payload("publicationKey"), 0L, "")
                    If resultCompanyPlanningAPIKey > 0 Then postResult.Add("publicationKey", Encrypt(resultCompanyPlanningAPIKey))
                    If payload.ContainsKey("errors") Then
                        ' On failure a non-blank gridKey from the item is stored in the inherited
                        ' gridKey field before the error entry is built. That field is not reset
                        ' between items, so a later failing item without gridKey keeps the value
                        ' set by an earlier one.
                        If u.OverrideBlank(item("gridKey")).Length > 0 Then
                            gridKey = item("gridKey")
                        End If
                        postResult.Add("error", responseErrors(payload, "publication", StatusCodes.BAD_REQUEST))
                        appendError(postResult)
                    Else
                        ' On success the original request item is echoed back, not the mapped
                        ' itemData.
                        postResult.Add("data", item)
                        appendSuccess(postResult)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Same steps as postHandler, so POST and PUT behave the same for the same body.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim edi As New EDI(EDI.ImportType.Publication, companyKey, userKey)
            Dim itemData As New ASObject
            Dim payload As New ASObject
            Dim postResult As New ASObject
            Dim resultCompanyPlanningAPIKey As Long = 0

            If parms("array").Length > 100 Then
                postResult.Clear()
                postResult.Add("error", responseErrors("-900", "publication"))
                appendError(postResult)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                postResult.Clear()
                postResult.Add("error", responseErrors("-901", "publication"))
                appendError(postResult)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else

                For Each item In parms("array")
                    postResult = New ASObject
                    payload = New ASObject
                    itemData = New ASObject

                    If u.OverrideBlank(item("itemKey")).Length > 0 Then
                        addField(itemData, item, "ItemKey", "itemKey", True)
                    End If

                    addPublicationFields(itemData, item)
                    payload = edi.ProcessData(itemData, True)
                    resultCompanyPlanningAPIKey = u.OverrideBlank(payload("publicationKey"), 0L, "")
                    If resultCompanyPlanningAPIKey > 0 Then postResult.Add("publicationKey", Encrypt(resultCompanyPlanningAPIKey))
                    If payload.ContainsKey("errors") Then
                        If u.OverrideBlank(item("gridKey")).Length > 0 Then
                            gridKey = item("gridKey")
                        End If
                        postResult.Add("error", responseErrors(payload, "publication", StatusCodes.BAD_REQUEST))
                        appendError(postResult)
                    Else
                        postResult.Add("data", item)
                        appendSuccess(postResult)
                    End If
                Next
            End If
        End Sub

        Public Overrides Sub deleteHandler()

            ' False is passed alongside the setting, and deletes stay refused unless
            ' AllowAPIDeletes reads as true.
            Dim allowDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

            If Not allowDelete Then
                responseInvalid()
                Exit Sub
            End If

            Dim publication As New Media.Publication
            Dim rrq As New RemoteObjectRequest(companyKey, userKey)
            Dim payload As New ASObject

            Try
                ' There are two separate -504 paths: the query string has no keys at all, or
                ' publicationKey is absent or empty.
                If Me.request.QueryString.HasKeys() Then
                    If Not (Me.request.QueryString("publicationKey") Is Nothing) AndAlso
                    Me.request.QueryString("publicationKey").Length > 0 Then
                        ' Decryption and CLng can throw on a malformed key. The Catch below turns
                        ' that, and any failure from deletePublication, into an Unknown error
                        ' entry rather than a -504.
                        Dim companyMediaKey As Long = CLng(u.Decrypt(Me.request.QueryString("publicationKey"), True, False))
                        rrq.clearParams()
                        rrq.addParam("CompanyMediaKey", companyMediaKey)
                        publication.deletePublication(rrq)
                        ' The success message is added only after deletePublication returns
                        ' without throwing.
                        payload.Add("message", "Publication Deleted.")
                        appendSuccess(payload)
                    Else
                        Me.errors.Add("-504")
                    End If
                Else
                    Me.errors.Add("-504")
                End If
            Catch ex As Exception
                appendError("Unknown error: " + ex.Message)
            Finally

            End Try
        End Sub

#End Region

#Region " Add Fields Methods "

        ''' <summary>
        ''' Maps request field names onto import field names. Several import fields have two
        ''' possible sources: CompanyMediaKey from companyMediaKey or publicationKey, VendorKey from
        ''' vendorKey or vendorID, and ItemKey from itemKey or item; in each pair the first call
        ''' passes the extra True argument. Some target names differ from the request names, such as
        ''' StationID from publicationID, and Date1Days and Date2Days from spaceCloseNumDays and
        ''' materailsDueNumDays.
        ''' </summary>
        Private Sub addPublicationFields(publicationData As ASObject, item As ASObject)

            publicationData("isImport") = isImport

            addField(publicationData, item, "CompanyMediaKey", "companyMediaKey", True)
            addField(publicationData, item, "CompanyMediaKey", "publicationKey")
            addField(publicationData, item, "VendorKey", "vendorKey", True)
            addField(publicationData, item, "VendorKey", "vendorID")
            addField(publicationData, item, "CompanyKey", "companyKey")
            addField(publicationData, item, "MediaKind", "mediaKind")
            addField(publicationData, item, "Name", "name")
            addField(publicationData, item, "StationID", "publicationID")

            addField(publicationData, item, "Date1Days", "spaceCloseNumDays")
            addField(publicationData, item, "Date2Days", "materailsDueNumDays")
            addField(publicationData, item, "Date3Days", "date3Days")
            addField(publicationData, item, "Date4Days", "date4Days")
            addField(publicationData, item, "Date5Days", "date5Days")
            addField(publicationData, item, "Date6Days", "date6Days")

            ' MediaMarketKey is read from mediaMarket, which has no Key suffix on the request
            ' side.
            addField(publicationData, item, "MediaMarketKey", "mediaMarket")
            addField(publicationData, item, "ItemKey", "itemKey", True)
            addField(publicationData, item, "ItemKey", "item")
            addField(publicationData, item, "Active", "active")
            addField(publicationData, item, "Contact", "contact")
            addField(publicationData, item, "Address1", "address1")
            addField(publicationData, item, "Address2", "address2")
            addField(publicationData, item, "Address3", "address3")
            addField(publicationData, item, "City", "city")
            addField(publicationData, item, "State", "state")
            addField(publicationData, item, "PostalCode", "postalCode")
            addField(publicationData, item, "Country", "country")
            addField(publicationData, item, "Phone", "phone")
            addField(publicationData, item, "Fax", "fax")
            addField(publicationData, item, "MAddress1", "mAddress1")
            addField(publicationData, item, "MAddress2", "mAddress2")
            addField(publicationData, item, "MAddress3", "mAddress3")
            addField(publicationData, item, "MCity", "mCity")
            addField(publicationData, item, "MState", "mState")
            addField(publicationData, item, "MPostalCode", "mPostalCode")
            addField(publicationData, item, "MCountry", "mCountry")
            addField(publicationData, item, "MPhone", "mPhone")
            addField(publicationData, item, "MFax", "mFax")
            addField(publicationData, item, "MEmail", "mEmail")
            addField(publicationData, item, "MMaterials", "mMaterials")
            addField(publicationData, item, "PrintMaterialsInfo", "printMaterialsInfo")
            addField(publicationData, item, "Frequency", "frequency")
            addField(publicationData, item, "MediaCategoryKey", "mediaCategoryKey")
            addField(publicationData, item, "Commission", "commission")
            addField(publicationData, item, "MediaUnitTypeKey", "mediaUnitTypeKey")
            addField(publicationData, item, "Circulation", "circulation")
            ' The request key for URL is uRL, exactly as written.
            addField(publicationData, item, "URL", "uRL")
            addField(publicationData, item, "CallLetters", "callLetters")
            addField(publicationData, item, "Channel", "channel")
            addField(publicationData, item, "MediaAffiliateKey", "mediaAffiliateKey")
            addField(publicationData, item, "SalesTaxKey", "salesTaxKey")
            addField(publicationData, item, "SalesTax2Key", "salesTax2Key")

        End Sub

#End Region

    End Class

End Namespace
