' Builds XML requests for a remote sync endpoint, posts them over HTTP and turns the XML replies
' into hashtables of configuration values, folders or contacts. Each public request method follows
' one order: validateConnection and initRequest check the row taken by init, initXML empties the
' shared request element, generateAction and generateAuth append the action and an encrypted
' credential pair, and HTTPSend posts the element's XML to the URL from generateConnection. The
' owner document, request element and error list are fields reused across calls, so each request
' is rebuilt from an empty element. getApplicationItems and getFolderList catch failures and
' return them under an "errors" key, while getAppConfig lets exceptions reach its caller.
Imports System.Xml
Namespace Sync
    Public Class Communications

        ''' <summary>
        ''' Created on first use by Encrypt or Decrypt and reused for every later call.
        ''' </summary>
        Private enc As Encryptor
        ''' <summary>
        ''' First row of the view given to init. Its ApplicationURL, ApplicationUserID and
        ''' ApplicationPassword columns supply the endpoint and the credentials for every request.
        ''' </summary>
        Private connData As DataRow
        ''' <summary>
        ''' Cleared at the start of init and of every request, so it only holds messages from the
        ''' latest call. The same list instance is put into returned hashtables, so a later request
        ''' also empties the list an earlier caller still holds.
        ''' </summary>
        Private errorList As ArrayList = New ArrayList
        Private initialized As Boolean = False 'flag to validate that conndata has been initialized

        ''' <summary>
        ''' Owner document for the request element and its children. The request methods declare a
        ''' local xmlDoc for parsing replies, which hides this field inside them but not inside
        ''' generateChildNode.
        ''' </summary>
        Private xmlDoc As XmlDocument
        ''' <summary>
        ''' Root "request" element, created once and emptied by initXML before each request. It is
        ''' never appended to the document; only its OuterXml is posted.
        ''' </summary>
        Private requestXML As XmlElement

        'setup classes
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Needs a non-null view with at least one row, since only row 0 is read and an empty table
        ''' throws here. Must run before any request, or initRequest throws.
        ''' </summary>
        Public Sub init(conn As DataView)
            clearErrors()
            connData = conn.Table.Rows(0)
            initialized = True

        End Sub

#Region "Get Requests"

        ''' <summary>
        ''' Returns the text of two configuration nodes under the keys "syncDeleteContacts" and
        ''' "syncDeleteEvents". With no Try block, validation, HTTP and parsing failures all reach
        ''' the caller instead of the error list.
        ''' </summary>
        Public Function getAppConfig() As Hashtable
            Dim xmlDoc As New XmlDocument
            Dim resData As Hashtable = New Hashtable
            Dim xmlData As String
            validateConnection()
            initRequest()
            initXML()
            generateAction("getConfiguration")
            generateAuth(connData("ApplicationUserID"), connData("ApplicationPassword"))

            xmlData = HTTPSend(generateConnection(), requestXML.OuterXml)
            xmlDoc.LoadXml(xmlData)
            ' SelectSingleNode returns Nothing when the path is absent, so a reply without this
            ' node throws a NullReferenceException on InnerText.
            resData.Add("syncDeleteContacts", xmlDoc.SelectSingleNode("response/configuration/syncDeleteContacts").InnerText)
            resData.Add("syncDeleteEvents", xmlDoc.SelectSingleNode("response/configuration/syncDeleteEvents").InnerText)
            Return resData
        End Function

        ''' <summary>
        ''' Posts the folder's key, type and last sync value, then maps each returned item element.
        ''' On success the result holds "items"; on any failure it holds only "errors".
        ''' </summary>
        Public Function getApplicationItems(folder As Folder) As Hashtable
            Dim resData As Hashtable = New Hashtable
            Dim appItem As XmlElement
            Dim xmlData As String
            Dim xmlDoc As New XmlDocument
            Dim items As ArrayList = New ArrayList
            Try
                validateConnection()
                initRequest()
                initXML()

                generateAction("getItems")
                generateAuth(connData("ApplicationUserID"), connData("ApplicationPassword"))
                requestXML.AppendChild(generateChildNode("appCMFolderKey", folder.applicationCMFolderKey))
                requestXML.AppendChild(generateChildNode("itemType", folder.folderType))

                ' Each folder value is turned into element text by implicit conversion to the
                ' String parameter of generateChildNode.
                requestXML.AppendChild(generateChildNode("requestDate", folder.lastSync))
                xmlData = HTTPSend(generateConnection(), requestXML.OuterXml)
                xmlDoc.LoadXml(xmlData)

                ' Walks every item element under each folder element of the reply, in document
                ' order.
                For Each appItem In xmlDoc.SelectNodes("response/folder/item")
                    ' Only folder type 2 builds items. Any other type leaves the list empty, and
                    ' the result still has an "items" key.
                    Select Case folder.folderType
                        Case 2 ' contacts
                            ' Every child element read below must be present; one missing node
                            ' throws, which ends the loop and drops the whole list, not just this
                            ' contact.
                            Dim contactItem As Contact = New Contact
                            contactItem.anniversary = appItem.SelectSingleNode("anniversary").InnerText
                            ' userKey text goes into a Long property, so non-numeric text throws a
                            ' conversion error and fails the request.
                            contactItem.applicationItemKey = appItem.SelectSingleNode("userKey").InnerText
                            contactItem.assistantsName = appItem.SelectSingleNode("assistant").InnerText
                            contactItem.assistantsPhone = appItem.SelectSingleNode("assistantPhone").InnerText
                            contactItem.birthday = appItem.SelectSingleNode("birthday").InnerText
                            contactItem.businessAddressCity = appItem.SelectSingleNode("businessCity").InnerText
                            contactItem.businessAddressCountry = appItem.SelectSingleNode("businessCountry").InnerText
                            contactItem.businessAddressPostalCode = appItem.SelectSingleNode("businessPostalCode").InnerText
                            contactItem.businessAddressState = appItem.SelectSingleNode("businessState").InnerText
                            contactItem.businessAddressStreet = appItem.SelectSingleNode("businessStreet").InnerText
                            contactItem.businessFax = appItem.SelectSingleNode("fax").InnerText
                            contactItem.businessPhone = appItem.SelectSingleNode("phone1").InnerText
                            contactItem.children = appItem.SelectSingleNode("children").InnerText
                            contactItem.company = appItem.SelectSingleNode("company").InnerText
                            contactItem.email = appItem.SelectSingleNode("email").InnerText
                            contactItem.firstName = appItem.SelectSingleNode("firstName").InnerText
                            contactItem.hobbies = appItem.SelectSingleNode("hobbies").InnerText
                            contactItem.homeAddressCity = appItem.SelectSingleNode("homeCity").InnerText
                            contactItem.homeAddressCountry = appItem.SelectSingleNode("homeCountry").InnerText
                            contactItem.homeAddressPostalCode = appItem.SelectSingleNode("homePostalCode").InnerText
                            contactItem.homeAddressState = appItem.SelectSingleNode("homeState").InnerText
                            contactItem.homeAddressStreet = appItem.SelectSingleNode("homeStreet").InnerText
                            contactItem.homePhone = appItem.SelectSingleNode("phone2").InnerText
                            contactItem.title = appItem.SelectSingleNode("title").InnerText
                            contactItem.lastName = appItem.SelectSingleNode("lastName").InnerText
                            contactItem.middleName = appItem.SelectSingleNode("middleName").InnerText
                            contactItem.mobilePhone = appItem.SelectSingleNode("cell").InnerText
                            contactItem.notes = appItem.SelectSingleNode("comments").InnerText
                            contactItem.otherAddressCity = appItem.SelectSingleNode("otherCity").InnerText
                            contactItem.otherAddressCountry = appItem.SelectSingleNode("otherCountry").InnerText
                            contactItem.otherAddressPostalCode = appItem.SelectSingleNode("otherPostalCode").InnerText
                            contactItem.otherAddressState = appItem.SelectSingleNode("otherState").InnerText
                            contactItem.otherAddressStreet = appItem.SelectSingleNode("otherStreet").InnerText
                            contactItem.salutation = appItem.SelectSingleNode("salutation").InnerText
                            contactItem.spouse = appItem.SelectSingleNode("spouse").InnerText
                            items.Add(contactItem)
                        ' Event items (type 1) are matched but nothing is built for them.
                        Case 1 ' events
                        Case Else
                    End Select
                Next
                resData.Add("items", items)
            Catch ex As Exception
                addError(ex.Message)
                resData.Add("errors", errorList)
            End Try
            Return resData
        End Function


        ''' <summary>
        ''' Requests the folder list and returns "folders" as Folder objects, or "errors" if any
        ''' step throws.
        ''' </summary>
        Public Function getFolderList() As Hashtable
            Dim xmlData As String
            Dim folderXML As XmlElement
            Dim folderItem As Folder
            Dim folders As ArrayList = New ArrayList
            Dim resData As Hashtable = New Hashtable
            Dim xmlDoc As New XmlDocument
            Try
                validateConnection()
                initRequest()
                initXML()
                generateAction("getFolders")
                generateAuth(connData("ApplicationUserID"), connData("ApplicationPassword"))
                xmlData = HTTPSend(generateConnection(), requestXML.OuterXml)
                xmlDoc.LoadXml(xmlData)

                For Each folderXML In xmlDoc.SelectNodes("response/folder")
                    folderItem = New Folder
                    folderItem.applicationCMFolderKey = folderXML.SelectSingleNode("applicationCMFolderKey").InnerText
                    ' Maps the text type to a number through syncType, e.g. "tContact" becomes 2,
                    ' the only type getApplicationItems builds items for; unknown text becomes 0.
                    folderItem.folderType = syncType(folderXML.SelectSingleNode("folderType").InnerText)
                    folderItem.folderName = folderXML.SelectSingleNode("folderName").InnerText
                    folders.Add(folderItem)
                Next
                resData.Add("folders", folders)
            Catch ex As Exception
                addError(ex.Message)
                resData.Add("errors", errorList)
            End Try
            Return resData
        End Function


        ''' <summary>
        ''' Returns the raw reply XML unparsed. On failure the message goes only into errorList and
        ''' the initial empty string is returned.
        ''' </summary>
        Public Function getServerList() As String
            Dim xmlData As String = ""
            Dim users As ArrayList = New ArrayList
            Dim resData As Hashtable = New Hashtable
            Try
                validateConnection()
                initRequest()
                initXML()
                generateAction("getUsers")
                generateAuth(connData("ApplicationUserID"), connData("ApplicationPassword"))
                xmlData = HTTPSend(generateConnection(), requestXML.OuterXml)
            Catch ex As Exception
                addError(ex.Message)
                resData.Add("errors", errorList)
            End Try
            Return xmlData
        End Function

#End Region


#Region "Supporting Procedures and Functions"

        ''' <summary>
        ''' Every failed check, including a null row or a missing column, surfaces as the single
        ''' generic message thrown from the Catch, not the specific text.
        ''' </summary>
        Private Sub validateConnection()
            Try
                If connData Is Nothing Then Throw New Exception("COMMUNICATIONS: Connection object is empty. There was a problem loading the connection data")
                If Len(connData("ApplicationURL")) < 1 Then Throw New Exception("COMMUNICATIONS: application url cannot be empty")
                If Len(connData("ApplicationUserID")) < 1 Then Throw New Exception("COMMUNICATIONS: application user id is required")
                If Len(connData("ApplicationPassword")) < 1 Then Throw New Exception("COMMUNICATIONS: application password is required")
            Catch ex As Exception
                Throw New Exception("COMMUNICATIONS: error validating connection object")
            End Try
        End Sub

        ''' <summary>
        ''' Posts strPostData encoded as UTF-8 with a text/xml content type and returns the reply
        ''' body decoded as UTF-8. Callers in this class pass only the endpoint and body, so the
        ''' method is POST and the credential has empty user and password strings.
        ''' </summary>
        Private Function HTTPSend(
                strEndPoint As String,
                Optional ByVal strPostData As String = "",
                Optional ByVal oSendHeaders As Net.WebHeaderCollection = Nothing,
                Optional ByVal strMethod As String = "POST",
                Optional ByVal strUID As String = "",
                Optional ByVal strPWD As String = "") As String

            Dim oStream As IO.Stream = Nothing
            Dim oStreamReader As IO.StreamReader = Nothing
            Dim oResponse As Net.WebResponse = Nothing
            Try
                'Track the object references we need to explicitly close
                Dim oHttpWRQ As Net.HttpWebRequest

                'Instantiate a new HttpWebRequest object passing in the appropriate EndPoint

                ' 1) Create Request and Set Properties
                Console.WriteLine("URL = " & strEndPoint)
                ' WebRequest.Create returns a WebRequest; assigning it to HttpWebRequest depends
                ' on the URL scheme producing an HTTP request, otherwise the cast fails.
                oHttpWRQ = Net.WebRequest.Create(strEndPoint)
                Console.WriteLine(" ... Setting Credentials ")
                'Set security credentials here

                Dim x As Net.NetworkCredential = New Net.NetworkCredential(strUID, strPWD)
                oHttpWRQ.Credentials = x

                Console.WriteLine(" ... Request Headers")
                If Not oSendHeaders Is Nothing Then
                    ' A supplied collection replaces the request's headers outright rather than
                    ' adding to them.
                    oHttpWRQ.Headers = oSendHeaders 'Set the given SendHeaders
                End If

                Console.WriteLine(" ... Byte Array ")
                ' ContentLength comes from the byte count, not the string length; e.g. "é" is one
                ' character but two UTF-8 bytes.
                Dim byteData() As Byte = System.Text.Encoding.UTF8.GetBytes(strPostData)
                ' 2) Stream Post Data

                oHttpWRQ.ContentLength = byteData.Length

                oHttpWRQ.ContentType = "text/xml"

                oHttpWRQ.Method = strMethod

                Console.WriteLine("Starting Request stream ...")

                ' ContentLength, ContentType and Method are set before this call because
                ' HttpWebRequest rejects changes once the request stream is opened.
                oStream = oHttpWRQ.GetRequestStream()
                oStream.Write(byteData, 0, byteData.Length)
                oStream.Close()

                ' 3) Get Response
                Console.WriteLine("Getting Response stream ...")

                ' GetResponse throws a WebException for error status codes, which the Catch below
                ' wraps.
                oResponse = oHttpWRQ.GetResponse()
                oStream = oResponse.GetResponseStream()

                Console.WriteLine("Reading stream ... ")

                oStreamReader = New IO.StreamReader(oStream, System.Text.Encoding.UTF8)

                Dim strResponse As String

                Console.WriteLine("After Stream ...")

                strResponse = oStreamReader.ReadToEnd()

                oStream.Close()
                oStreamReader.Close()

                oHttpWRQ = Nothing
                x = Nothing
                ' Setting these to Nothing after closing leaves only oResponse for the Finally
                ' block to close on success.
                oStream = Nothing
                oStreamReader = Nothing

                Return strResponse.ToString

            Catch ex As Exception
                ' Rethrows with the "COMMUNICATIONS: " prefix so callers that store ex.Message get
                ' the cause text.
                Throw New Exception("COMMUNICATIONS: " & ex.Message & " " & Erl() & "")
            Finally
                ' On failure paths, closes whichever of the reader, stream and response had been
                ' opened before the error.
                If oStreamReader IsNot Nothing Then oStreamReader.Close()
                If oStream IsNot Nothing Then oStream.Close()
                If oResponse IsNot Nothing Then oResponse.Close()
            End Try

        End Function

        ''' <summary>
        ''' Appends an action element naming the server operation, e.g. "getFolders". initXML must
        ''' have run so requestXML exists.
        ''' </summary>
        Private Sub generateAction(value As String)
            requestXML.AppendChild(generateChildNode("action", value))
        End Sub
        Private Sub generateAuth(uid As String, pwd As String)
            ' Joins user id and password with "|" before encrypting, e.g. "u1" and "p1" become
            ' "u1|p1", so the pair travels as one authentication element.
            requestXML.AppendChild(generateChildNode("authentication", Encrypt(uid & "|" & pwd)))
        End Sub
        Private Function generateConnection() As String
            ' Concatenates the stored base URL and the fixed path as is, with no separator
            ' handling between them.
            Return connData("ApplicationURL") & "/dataexchange/wss_sync.aspx"
        End Function
        Private Sub clearErrors()
            errorList.Clear()
        End Sub
        Private Sub addError(value As String)
            errorList.Add(value)
        End Sub
        ''' <summary>
        ''' Runs after validateConnection in every request method, so a missing row is reported by
        ''' validateConnection before this flag is checked.
        ''' </summary>
        Private Sub initRequest()
            clearErrors()

            If initialized = False Then Throw New Exception("COMMUNICATIONS: Connection data object is not initialized")
        End Sub

        ''' <summary>
        ''' Creates the document and request element on the first call; later calls use RemoveAll,
        ''' which drops children and attributes so earlier action and auth nodes are not resent.
        ''' Errors here are logged through Utilities and not rethrown.
        ''' </summary>
        Private Sub initXML()
            Try
                If xmlDoc Is Nothing Then
                    xmlDoc = New XmlDocument
                End If
                If requestXML Is Nothing Then
                    requestXML = xmlDoc.CreateElement("request")
                Else
                    requestXML.RemoveAll()
                End If
            Catch ex As Exception
                Dim u As Utilities = New Utilities
                u.logError("Sync Communications initXML error: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
            End Try
        End Sub
        ''' <summary>
        ''' Converts the server's folder type text to the numeric codes used by getApplicationItems:
        ''' "tCalendar" is 1, "tContact" is 2, anything else 0.
        ''' </summary>
        Private Function syncType(value As String) As Long
            Select Case value
                Case "tCalendar"
                    Return 1
                Case "tContact"
                    Return 2
                Case Else
                    Return 0
            End Select
        End Function
        ''' <summary>
        ''' Passes the class's fixed key and the Hex flag, True by default, to Encryptor for every
        ''' value.
        ''' </summary>
        Private Function Encrypt(sVal As String, Optional Hex As Boolean = True) As String
            If enc Is Nothing Then
                enc = New Encryptor
            End If
            Dim res As String = enc.Encrypt(sVal, "ENCRYPTION_KEY_PLACEHOLDER", Hex)
            Return res
        End Function

        ''' <summary>
        ''' Uses the same fixed key and default Hex flag as Encrypt.
        ''' </summary>
        Private Function Decrypt(sVal As String, Optional Hex As Boolean = True) As String

            If enc Is Nothing Then
                enc = New Encryptor
            End If
            Dim res As String = enc.Decrypt(sVal, "ENCRYPTION_KEY_PLACEHOLDER", Hex)

            Return res
        End Function
        ''' <summary>
        ''' Creates the element in the field document, which initXML must have created first.
        ''' InnerText stores the value as text, so characters like "&lt;" are escaped when OuterXml
        ''' is produced.
        ''' </summary>
        Private Function generateChildNode(elementName As String, value As String) As XmlElement
            Dim e As XmlElement
            e = xmlDoc.CreateElement(elementName)
            e.InnerText = value
            Return e
        End Function

#End Region


    End Class
End Namespace
