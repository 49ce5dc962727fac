' Serves location lookups and custom widget maintenance for the Desktop remote-object handler.
' getLocation sends an HTTP GET to the weather server and reads the JSON reply. deleteWidget
' removes a company's widget file from disk, and addWidget inserts a widget row through a stored
' procedure. Both public methods call initRequest first, which fills parms, and return early with
' response if it fails. They then record any failure with appendError and call setEndTime before
' returning response.
Imports GALTEVIO.Framework
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.IO
Imports System.Math
Imports System.Xml
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters

Partial Public Class Desktop
    Inherits RemoteObjectHandler

#Region "Global Variables"

#End Region


#Region "Timeline Methods"

#Region "Timeline Widget Methods"


    ''' <summary>
    ''' With findZip False, this maps each entry of the reply's "array" to an ASObject with City,
    ''' ZipCode, CityCode, State, Country, Latitude and Longitude keys, and returns the list. With
    ''' findZip True, it returns a single CityId instead.
    ''' </summary>
    Private Function getLocation(ByVal search As String, Optional ByVal findZip As Boolean = False) As Object
        Dim s As New WJsonSerializer
        Dim data As String
        Dim r As ASObject
        Dim a As New ArrayList
        Dim x As Object
        logDebug(">>> getLocation - accesstoken")
        Dim o As ASObject
        Dim url As String = WEATHERSERVER & "?m=location" _
                                    & "&search=" & HttpUtility.UrlEncode(search)

        logDebug(">>> getlocation - url")
        logDebug(url)

        ' An empty reply is treated as a failure and throws at the Else branch rather than
        ' returning an empty list.
        data = HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_GET, "", "", False, "", "", False, True, True, True)
        If data.Length > 0 Then
            r = s.DeserializeObject(data)
            For Each x In r("array")
                If findZip Then
                    ' This returns on the first entry whose Zip equals the search text, so later
                    ' matches are ignored.
                    If x("Zip") = search Then
                        Return x("CityId")
                    End If
                Else
                    o = New ASObject
                    o.Add("City", x("CityName"))
                    o.Add("ZipCode", x("Zip"))
                    o.Add("CityCode", x("CityId"))
                    o.Add("State", x("StateCode"))
                    o.Add("Country", x("Country"))
                    o.Add("Latitude", x("Latitude"))
                    o.Add("Longitude", x("Longitude"))
                    a.Add(o)
                    o = Nothing
                End If
            Next
            ' If no entry's Zip matched, the first entry's CityId is returned. An empty array
            ' throws instead, because indexing it would fail.
            If findZip Then
                If CType(r("array"), System.Collections.ICollection).Count = 0 Then
                    Throw New Exception("No city was found for the zip code")
                End If
                Return r("array")(0)("CityId")
            Else
                Return a
            End If
        Else
            Throw New Exception("Response from Weatherbug is invalid")
        End If

    End Function

    ''' <summary>
    ''' This returns response even when the file is absent, because the delete only runs when the
    ''' file exists.
    ''' </summary>
    Public Function deleteWidget(ByVal request As ASObject) As ASObject
        'The function whenever called will first delete the file from the library on hold
        'check for duplicate files.
        Dim fso As New FileIO.FileSystem
        Dim companyKey, widgetKey As Long
        Dim result As ASObject

        Dim warFile As String
        Dim xml As New XmlDocument
        Try


            If Not initRequest(request, True, False) Then
                Return response
            End If
            companyKey = parms("companyKey")
            widgetKey = parms("widgetKey")


            ' If EndsWith yields "D:\files\" for FileRoot, companyKey 12 and widgetKey 7 give
            ' "D:\files\12\customWidgets\7.swf".
            warFile = EndsWith(GetAppSetting("FileRoot"), "\") & companyKey & "\customWidgets\" & widgetKey & ".swf"
            FileIO.FileSystem.FileExists(warFile)
            If FileIO.FileSystem.FileExists(warFile) = True Then
                FileIO.FileSystem.DeleteFile(warFile)
            End If


        Catch ex As Exception
            ' A fixed message and then the exception text are added as two separate error rows.
            appendError("The system was not able to delete the file", "row", "", "")
            appendError(ex.Message, "row", "", "")

        End Try

        setEndTime()

        Return response

    End Function

    Public Function addWidget(ByVal request As ASObject) As ASObject

        Try
            If Not initRequest(request, True, False) Then
                Return response
            End If

            ' This clears parameters left on the shared command d by earlier calls, so they do not
            ' reach sptWidgetInsert.
            d.RemoveParameters(False)
            d.AddParameter("@companyKey", parms("companyKey"), 0, 0)
            d.AddParameter("@displayName", parms("displayName"), 0, 0)
            d.AddParameter("@description", parms("description"), 0, 0)
            d.AddParameter("@userEdit", parms("userEdit"), 0, 0)
            d.AddParameter("@height", parms("height"), 0, 0)
            d.AddParameter("@width", parms("width"), 0, 0)
            d.AddParameter("@resize", parms("resize"), 0, 0)
            ' A new widget always starts with no settings, whatever the request carries.
            d.AddParameter("@settings", DBNull.Value, 0, 0)
            d.AddParameter("@file", parms("file"), 0, 0)

            ' The rows returned by the procedure are added to response under the name "widget".
            addTable(d.ExecuteDataTable("sptWidgetInsert"), "widget", "")

        Catch ex As Exception
            appendError("The system was not able to delete the file", "row", "", "")
            appendError(ex.Message, "row", "", "")
        End Try

        setEndTime()

        Return response


    End Function

#End Region

#End Region ' Timeline Methods

End Class
