' Handles XML data-exchange requests for stations, publications and BC orders, sending each reply
' to the page's output stream. The update methods walk every child of the request element, pass
' that child's fields as parameters to an update procedure, and add Error or Message elements
' under xResponse. The response document is then saved to the output stream. The get methods read
' keys from the request attributes, fetch a dataset and write it to the stream as XML. State lives
' in page fields, and each call overwrites it. miClientVersion must be set before an update runs.
Imports System.Xml
Imports GALTEVIO.Framework
Namespace WJAPP.Modules.DataExchange
Partial Public Class strata
    Inherits System.Web.UI.Page


  Private xResponse As XmlElement 
  Private mlUserKey As Long
  Private mlCompanyKey As Long
  Private ds As DataSet
  ''' <summary>
  ''' Compared with MIN_POSITIVE_CLIENT_LOGGING_VERSION: below that value, successful rows add no
  ''' Message element, so the client sees only errors.
  ''' </summary>
  Private miClientVersion As Integer

#Region "Stations"

  Private Sub UpdateStations(ByVal xRequest As XmlElement)
    Dim xNode As XmlNode
    Dim iIndex As Short

    ' GetAttribute returns a string, which is converted to Long here. A missing attribute yields
    ' an empty string, and the conversion throws before any child is processed.
    mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    mlUserKey = xRequest.GetAttribute("UserKey")


    For iIndex = 0 To xRequest.ChildNodes.Count - 1
      xNode = xRequest.ChildNodes(iIndex)

      ' Parameters are cleared for each child so that values bound for the previous child do not
      ' carry over into this call.
      d.RemoveParameters()
      d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
      d.AddParameter("@CompanyMediaKey", u.DBValue(dbNode(xNode, "CompanyMediaKey", False)))
      d.AddParameter("@LinkID", u.DBValue(dbNode(xNode, "LinkID", False)))
      d.AddParameter("@StationID", u.DBValue(dbNode(xNode, "StationID", False)))
      d.AddParameter("@VendorID", u.DBValue(dbNode(xNode, "VendorID", False)))
      d.AddParameter("@MediaLinkID", u.DBValue(dbNode(xNode, "MediaLinkID", False)))
      d.AddParameter("@MarketLinkID", u.DBValue(dbNode(xNode, "MarketLinkID", False)))
      d.AddParameter("@StationName", u.DBValue(dbNode(xNode, "StationName", False)))
      d.AddParameter("@Address1", u.DBValue(dbNode(xNode, "Address1", False)))
      d.AddParameter("@Address2", u.DBValue(dbNode(xNode, "Address2", False)))
      d.AddParameter("@City", u.DBValue(dbNode(xNode, "City", False)))
      d.AddParameter("@State", u.DBValue(dbNode(xNode, "State", False)))
      d.AddParameter("@PostalCode", u.DBValue(dbNode(xNode, "PostalCode", False)))
      d.AddParameter("@MAddress1", u.DBValue(dbNode(xNode, "MAddress1", False)))
      d.AddParameter("@MAddress2", u.DBValue(dbNode(xNode, "MAddress2", False)))
      d.AddParameter("@MCity", u.DBValue(dbNode(xNode, "MCity", False)))
      d.AddParameter("@MState", u.DBValue(dbNode(xNode, "MState", False)))
      d.AddParameter("@MPostalCode", u.DBValue(dbNode(xNode, "MPostalCode", False)))

      ' If the call fails, the error text is appended and the response is saved at once, ending
      ' the method. Children after the failing one are skipped, while those before it have already
      ' run.
      Try
        d.ExecNonQuery("sptStrataStationUpdate")
      Catch ex As Exception
        Dim sMsg As String = ex.Message
        u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
        xResponseDoc.Save(Response.OutputStream)
        Exit Sub
      End Try

      ' A return of -1 means a duplicate ID and gives error 33. Zero or more counts as success.
      ' Any other negative value, such as -2, matches neither case, so that child adds nothing to
      ' the response.
      Select Case d.ReturnValue

        Case -1
          u.XMLAppendChild(xResponseDoc, xResponse, "Error", "33 - The Station " & u.XMLGetNodeValue(xNode, "StationName") & " could not be added because a station with this ID already exists", False)

        Case Is >= 0

          If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then

            u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The Station " & u.XMLGetNodeValue(xNode, "StationName") & " was created or updated", False)
          End If
      End Select
    Next
    ' Saved once after the loop, so every per-child element goes out in a single document.
    xResponseDoc.Save(Response.OutputStream)
  End Sub

  Private Sub GetPublications(ByVal xRequest As XmlElement)

    mlCompanyKey = xRequest.GetAttribute("CompanyKey")

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", mlCompanyKey)
    ' ds is overwritten on every call. WriteXml streams the dataset directly and does not use
    ' xResponseDoc.
    ds = d.ExecuteDataset("sptStrataPubGetList")

    ds.WriteXml(Response.OutputStream)

  End Sub

  Private Sub UpdatePublications(ByVal xRequest As XmlElement)
    '    <Request CompanyKey="123" UserKey="123">
    '      <Publication>

    '      </Publication>
    '     </Request>

    Dim xNode As XmlNode
    Dim iIndex As Short

    mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    mlUserKey = xRequest.GetAttribute("UserKey")



    ' Binds the same identifier and name fields as the station update but no address fields.
    For iIndex = 0 To xRequest.ChildNodes.Count - 1
      xNode = xRequest.ChildNodes(iIndex)

      d.RemoveParameters()
      d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
      d.AddParameter("@CompanyMediaKey", u.DBValue(dbNode(xNode, "CompanyMediaKey", False)))
      d.AddParameter("@LinkID", u.DBValue(dbNode(xNode, "LinkID", False)))
      d.AddParameter("@StationID", u.DBValue(dbNode(xNode, "StationID", False)))
      d.AddParameter("@VendorID", u.DBValue(dbNode(xNode, "VendorID", False)))
      d.AddParameter("@MediaLinkID", u.DBValue(dbNode(xNode, "MediaLinkID", False)))
      d.AddParameter("@MarketLinkID", u.DBValue(dbNode(xNode, "MarketLinkID", False)))
      d.AddParameter("@StationName", u.DBValue(dbNode(xNode, "StationName", False)))

      Try
        d.ExecNonQuery("sptStrataPubUpdate")
      Catch ex As Exception
        Dim sMsg As String = ex.Message
        u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
        xResponseDoc.Save(Response.OutputStream)
        Exit Sub
      End Try

      Select Case d.ReturnValue

        Case -1
          ' The publication name is taken from the StationName field; the error code here is 35
          ' rather than 33.
          u.XMLAppendChild(xResponseDoc, xResponse, "Error", "35 - The publication/site " & u.XMLGetNodeValue(xNode, "StationName") & " could not be added because a publication/site with this ID already exists", False)

        Case Is >= 0

          If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then

            u.XMLAppendChild(xResponseDoc, xResponse, "Message", "The publication/site " & u.XMLGetNodeValue(xNode, "StationName") & " was created or updated", False)
          End If
      End Select
    Next
    xResponseDoc.Save(Response.OutputStream)

  End Sub
#End Region

#Region "BC Orders"
  Private Sub GetBCOrderOrder(ByVal xRequest As XmlElement)

    mlCompanyKey = xRequest.GetAttribute("CompanyKey")

    d.RemoveParameters()

    d.AddParameter("@CompanyKey", mlCompanyKey)
    ' LinkID is passed as the raw attribute string, which is empty when the attribute is absent.
    d.AddParameter("@LinkID", xRequest.GetAttribute("LinkID"))
    ds = d.ExecuteDataset("sptStrataBCOrderOrderGet")

    ds.WriteXml(Response.OutputStream)

  End Sub

  Private Sub GetBCOrderHeaders(ByVal xRequest As XmlElement)

    mlCompanyKey = xRequest.GetAttribute("CompanyKey")

    d.RemoveParameters()

    d.AddParameter("@CompanyKey", mlCompanyKey)

    ' Filtered only by company key, unlike GetBCOrderOrder, which also takes a LinkID.
    ds = d.ExecuteDataset("sptStrataBCOrderHeaderGetList")

    ds.WriteXml(Response.OutputStream)
    
    End Sub
#End Region

End Class
End Namespace
