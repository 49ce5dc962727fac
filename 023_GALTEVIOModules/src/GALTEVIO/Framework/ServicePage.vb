' Base page for XML request/response services. LoadRequest parses the posted XML into xRequestDoc
' and starts a Response root in xResponseDoc. The Append*, SendDS, Add* and AddSchema methods then
' add child nodes to that root, and SendResponse writes it out. LoadRequest must run first,
' because every builder method uses xResponse, which stays Nothing until then. ValidateTicket
' should run before AddPreferences or AddStandardLists, since those queries send mlCompanyKey as
' @CompanyKey. The Add* methods share dsResponse and the moDB parameter list, and each clears the
' parameters before its query.
Imports GALTEVIO.Modules
Imports System.Xml

Namespace Global.GALTEVIO.Framework
	Public Class ServicePage
		Inherits Page

		''' <summary>
		''' Holds the result of the most recent Add* query; each call replaces it, so it keeps
		''' nothing between calls.
		''' </summary>
		Protected dsResponse As DataSet
		Protected xRequestDoc As New XmlDocument
		Protected xResponseDoc As New XmlDocument
		Protected xRequest As XmlElement
		Protected xResponse As XmlElement
		Protected mlUserKey, mlCompanyKey As Long

		''' <summary>
		''' AddSchema overwrites this with the schema node it copies into the response.
		''' </summary>
		Protected xNode As XmlElement
		Protected mbSendSchema As Boolean = False

		''' <summary>The base page's data access object (d) under the name the service calls use (moData is Page's).</summary>
		Protected ReadOnly Property moDB As DAL
			Get
				Return d
			End Get
		End Property
		''' <summary>The base page's session (s) under the name the calbedor service uses.</summary>
		Protected ReadOnly Property moSession As DBSession
			Get
				Return s
			End Get
		End Property

		''' <summary>
		''' Takes the request XML from the "xml" form field when that field is not blank, and
		''' otherwise from the raw request body. It then sets up the response document and copies
		''' any TranID attribute from the request root onto the response root.
		''' </summary>
		Protected Sub LoadRequest()
			Dim byteRequest(0 To Request.InputStream.Length) As Byte
			Request.InputStream.Read(byteRequest, 0, Request.InputStream.Length)
			Dim sRequest As String

			if OverrideBlank(Request.Form("xml")).Length > 0 then 
				sRequest = Request.Form("xml")
				
				' Pipe-wrapped tokens become entity references before parsing, so a value sent as
				' a|3C|b parses as the text a<b.
				sRequest = sRequest.Replace("|26|", "&amp;")
				sRequest = sRequest.Replace("|3C|", "&lt;")
				sRequest = sRequest.Replace("|3E|", "&gt;")	
				sRequest = sRequest.Replace("|22|", "&quot;")
				sRequest = sRequest.Replace("|27|", "&apos;")
				
			else
				sRequest = u.ByteString(byteRequest, True)
				
			End If
			
			' The response root is created before the request is parsed, so xResponse already
			' exists even if LoadXml below throws.
			xResponseDoc.LoadXml("<Response></Response>")
			xResponse = xResponseDoc.DocumentElement() 
			' Any query-string parameter discards the posted XML and parses an empty Request root
			' instead.
			if Request.QueryString.Count > 0 then
				sRequest = "<Request></Request>"
			End If
			' With no resolver, LoadXml does not fetch external DTDs or entities that the request
			' refers to.
			xRequestDoc.XmlResolver = Nothing
			xRequestDoc.LoadXml(sRequest)
			xRequest = xRequestDoc.DocumentElement()

			If Not IsNothing(xRequest.Attributes.GetNamedItem("TranID")) Then
				XMLSetAttrValue(xResponseDoc, xResponse, "TranID", xRequest.Attributes.GetNamedItem("TranID").Value)
			End If
			
		End Sub

		''' <summary>
		''' Groups errors under one Errors element, created on first use. When Entity is given, the
		''' error element takes the entity's name and gets RowNumber only when RowNumber &gt;= 0;
		''' otherwise it is named Error. ErrorCode is always written, empty when not given. Example:
		''' AppendError("Bad date", "E1", "Invoice", 3) adds an Invoice element with text Bad date,
		''' RowNumber 3 and ErrorCode E1.
		''' </summary>
		Protected Sub AppendError(ByVal Err As String, Optional ByVal ErrCode As String = "", Optional ByVal Entity As String = "", Optional ByVal RowNumber As Long = -1)
			Dim xError As XmlElement, xErrorsNode As XmlNode
			
			xErrorsNode = xResponse.SelectSingleNode("Errors")
			
			If IsNothing(xErrorsNode) Then
				xErrorsNode = XMLAppendChild(xResponseDoc, xResponse, "Errors", "", False)
			End If
			
			If Entity.Length > 0 Then
				xError = XMLAppendChild(xResponseDoc, xErrorsNode, Entity, Err, False)
				If RowNumber >= 0 Then XMLSetAttrValue(xResponseDoc, xError, "RowNumber", RowNumber)
			Else
				xError = XMLAppendChild(xResponseDoc, xErrorsNode, "Error", Err, False)
			End If
			
			XMLSetAttrValue(xResponseDoc, xError, "ErrorCode", ErrCode)
		End Sub 
		
		''' <summary>
		''' Becomes true once AppendError has run, since within this class only that method creates
		''' the Errors node; it does not count the errors.
		''' </summary>
		Protected Function ErrorsExist() As Boolean
			Dim xErrorsNode As XmlNode

			xErrorsNode = xResponse.SelectSingleNode("Errors")
			If IsNothing(xErrorsNode) Then Return False Else Return True
		End Function
		

		Protected Sub AppendReturnValue(ByVal val As String)
			XMLSetNodeValue(xResponseDoc, xResponse, "ReturnValue", val, False)
		End Sub

		Protected Sub AppendIdentityValue(ByVal val As String)
			XMLSetNodeValue(xResponseDoc, xResponse, "Identity", val, False)
		End Sub

		''' <summary>
		''' Returns the element so callers can add attributes or children to it.
		''' </summary>
		Protected Function AppendReturnNode(ByVal NodeName As String, Optional Content As String = "") As XmlElement
			Return XMLSetNodeValue(xResponseDoc, xResponse, NodeName, Content, False)
		End Function

		''' <summary>
		''' Adds nothing when ds is Nothing, has no tables, or its first table has no rows.
		''' Otherwise it renames the set and the first table so GetXml yields Table and Row
		''' elements, and nests that XML under a Data node. The renames change the caller's DataSet.
		''' </summary>
		Protected Sub SendDS(ByVal ds As DataSet)
			if Not IsNothing(ds) then
				If ds.Tables.Count > 0 Then
					If ds.Tables(0).Rows.Count > 0 Then 
						ds.DataSetName = "Table"
						ds.Tables(0).TableName = "Row"
						XMLAppendChildXML(xResponseDoc, xResponse, "Data", ds.GetXml(), True)
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Writes only the root element's markup, with no XML declaration, so call it after all
		''' nodes are added.
		''' </summary>
		Protected Sub SendResponse()
			
			Response.Write(xResponse.OuterXml)
		End Sub 

		Protected Function ValidateTicket(ByVal sAuthTicket As String) As Boolean
			Return (parseAuth(sAuthTicket, mlUserKey, mlCompanyKey, True))
		End Function

		''' <summary>
		''' Appends the company's preference rows under Data with dataset name tPreference, plus a
		''' SchematPreference schema node.
		''' </summary>
		Protected Sub AddPreferences()
			
			moDB.RemoveParameters(False)
			moDB.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
			dsResponse = moDB.ExecuteDataset("sptPreferenceGet")
			' Populated gates both the data and the schema; when it is false, nothing is added.
			If moDB.Populated Then
				dsResponse.DataSetName = "tPreference"
				dsResponse.Tables(0).TableName = "Row"
				XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
				AddSchema(dsResponse, "tPreference")
			End If
		End Sub
		
		''' <summary>
		''' Each entry is matched against the four LIST_ constants, and its own value becomes the
		''' dataset name, so the Data block is named after the list. Entries that match none are
		''' ignored, and a duplicate entry runs its query again.
		''' </summary>
		Protected Sub AddStandardLists(ByVal arrStdLists As Array)
			Dim iList As Integer
			
			For iList = 0 To arrStdLists.Length - 1
				Select Case arrStdLists(iList)
					Case LIST_tGLCompany
						AddGLCompany(arrStdLists(iList))
					Case LIST_tOffice
						AddOffice(arrStdLists(iList))
					Case LIST_tProjectType
						AddProjectType(arrStdLists(iList))
					Case LIST_tUser
						AddUser(arrStdLists(iList))
				End Select
			Next
		End Sub
		
		Private Sub AddGLCompany(sTable As String)
			moDB.RemoveParameters(False)
			moDB.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
			dsResponse = moDB.ExecuteDataset("spInitLoadtGLCompany")
			If moDB.Populated Then
				dsResponse.DataSetName = sTable
				dsResponse.Tables(0).TableName = "Row"
				XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
			End If
		End Sub
		
		Private Sub AddOffice(ByVal sTable As String)
			moDB.RemoveParameters(False)
			moDB.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
			dsResponse = moDB.ExecuteDataset("spInitLoadtOffice")
			If moDB.Populated Then
				dsResponse.DataSetName = sTable
				dsResponse.Tables(0).TableName = "Row"
				XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
			End If
		End Sub
		
		
		Private Sub AddProjectType(ByVal sTable As String)
			moDB.RemoveParameters(False)
			moDB.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
			dsResponse = moDB.ExecuteDataset("spInitLoadtProjectType")
			If moDB.Populated Then
				dsResponse.DataSetName = sTable
				dsResponse.Tables(0).TableName = "Row"
				XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
			End If
		End Sub
				
		Private Sub AddUser(ByVal sTable As String)
			moDB.RemoveParameters(False)
			moDB.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
			dsResponse = moDB.ExecuteDataset("spInitLoadtUser")
			If moDB.Populated Then
				dsResponse.DataSetName = sTable
				dsResponse.Tables(0).TableName = "Row"
				XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
			End If
		End Sub
		

		''' <summary>
		''' Strips the xs: prefix so the copied nodes have plain names. It then descends six
		''' first-child levels from the schema root into the nested definition of the first table,
		''' and stores that node under "Schema" plus tableName, for example SchematPreference.
		''' </summary>
		Protected Sub AddSchema(ByVal ds As DataSet,Optional ByVal tableName As String = "")
			Dim xSchemaDoc As New XmlDocument

			xSchemaDoc.LoadXml(Replace(ds.GetXmlSchema(), "xs:", ""))
			xNode = xSchemaDoc.DocumentElement.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild
			u.XMLSetNodeXML(xResponseDoc, xResponse, "Schema" & tableName, xNode.OuterXml)
		End Sub

	End Class
End Namespace
