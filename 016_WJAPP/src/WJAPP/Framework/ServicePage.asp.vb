' Base page for XML services. LoadRequest must run first: it parses the request (the "xml" form
' field or the raw body) into xRequest and creates the empty Response root that the Append, Send
' and Add helpers all write into. SendResponse then writes that root out. ValidateTicket passes
' mlUserKey and mlCompanyKey to u.parseAuth, and the list loaders send the company key as
' @CompanyKey to stored procedures through the shared DAL d. Page_Error builds a report that
' includes the DAL's last command and parameters. It prints the report for a Development install,
' and otherwise logs it to a file and mails it.
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Reflection
Imports GALTEVIO.Framework

Namespace WJAPP.Framework
Public Class ServicePage
	Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds whichever dataset the last loader fetched; each loader overwrites it.
    ''' </summary>
    Protected dsResponse As DataSet
    Protected xRequestDoc As XmlDocument = New XmlDocument
    Protected xResponseDoc As XmlDocument = New XmlDocument
    ''' <summary>
    ''' Both roots are set by LoadRequest, and every helper below assumes it has already run.
    ''' </summary>
    Protected xRequest, xResponse As XmlElement
    Protected mlUserKey, mlCompanyKey As Long
    Protected xNode As XmlElement
    Protected mbSendSchema As Boolean = False
    ''' <summary>
    ''' One DAL for the whole page, so its parameters carry over between calls. Each loader
    ''' therefore clears them first, and Page_Error reads what is left.
    ''' </summary>
    Protected d As DAL = New DAL
    Protected u As Utilities = New Utilities
    Protected f As Functions = New Functions
    Private _s As DBSession = New DBSession

    Protected Sub LoadRequest()
        Dim l As Long = Request.InputStream.Length
        Dim b(l) As Byte
        Request.InputStream.Read(b, 0, Request.InputStream.Length) 'Read the body of the page request


        Dim sBodyText As String
        ' A non-empty "xml" form field takes precedence over the raw body bytes.
        If u.OverrideBlank(Request.Form("xml")).Length > 0 Then
            sBodyText = Request.Form("xml")
            'decode special characters
            sBodyText = sBodyText.Replace("|26|", "&amp;")
            sBodyText = sBodyText.Replace("|3C|", "&lt;")
            sBodyText = sBodyText.Replace("|3E|", "&gt;")
            sBodyText = sBodyText.Replace("|22|", "&quot;")
            sBodyText = sBodyText.Replace("|27|", "&apos;")
        Else
            sBodyText = u.ByteString(b, True)
        End If
        ' The Response root is built before the request is parsed, so error helpers have a root to
        ' write into.
        xResponseDoc.LoadXml("<Response></Response>")
        xResponse = xResponseDoc.DocumentElement
        ' Any query string discards the body and leaves an empty Request element, so such callers
        ' must read their values from the query string.
        If Request.QueryString.Count > 0 Then
            sBodyText = "<Request></Request>"
        End If
        xRequestDoc.LoadXml(sBodyText)
        xRequest = xRequestDoc.DocumentElement()
        ' A TranID on the request is echoed onto the Response root so the client can match
        ' replies.
        If Not IsNothing(xRequest.Attributes.GetNamedItem("TranID")) Then u.XMLSetAttrValue(xResponseDoc, xResponse, "TranID", xRequest.Attributes.GetNamedItem("TranID").Value)
    End Sub

    ''' <summary>
    ''' The first call creates the Errors element. AppendError("Required", "12", "Name", 3) adds a
    ''' child named Name with Err as its content, RowNumber 3 and ErrorCode 12. Without an Entity
    ''' the child is named "Error", and ErrorCode is always set, empty by default.
    ''' </summary>
    Protected Sub AppendError(ByVal Err As String, Optional ByVal ErrCode As String = "", Optional ByVal Entity As String = "", Optional ByVal RowNumber As Long = -1)
        Dim xErrElement As XmlElement
        Dim xErrs As XmlNode = xResponse.SelectSingleNode("Errors")
        If IsNothing(xErrs) Then xErrs = u.XMLAppendChild(xResponseDoc, xResponse, "Errors", "", False)
        If Entity.Length > 0 Then
            xErrElement = u.XMLAppendChild(xResponseDoc, xErrs, Entity, Err, False)
            If RowNumber >= 0 Then u.XMLSetAttrValue(xResponseDoc, xErrElement, "RowNumber", RowNumber)
        Else
            xErrElement = u.XMLAppendChild(xResponseDoc, xErrs, "Error", Err, False)
        End If
        u.XMLSetAttrValue(xResponseDoc, xErrElement, "ErrorCode", ErrCode)
    End Sub

    ''' <summary>
    ''' Looks only for the Errors element that AppendError creates.
    ''' </summary>
    Protected Function ErrorsExist() As Boolean
        Dim xErrs As XmlNode = xResponse.SelectSingleNode("Errors")
        If IsNothing(xErrs) Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Sub AppendReturnValue(ByVal val As String)
        u.XMLSetNodeValue(xResponseDoc, xResponse, "ReturnValue", val, False)
    End Sub
    Protected Sub AppendIdentityValue(ByVal val As String)
        u.XMLSetNodeValue(xResponseDoc, xResponse, "Identity", val, False)
    End Sub
    Protected Function AppendReturnNode(ByVal NodeName As String, Optional ByVal Content As String = "") As XmlElement
        Return u.XMLSetNodeValue(xResponseDoc, xResponse, NodeName, Content, False)
    End Function

    ''' <summary>
    ''' Nothing is sent for Nothing, a dataset with no tables, or an empty first table. Only the
    ''' first table is renamed, giving Data containing Table with Row elements.
    ''' </summary>
    Protected Sub SendDS(ByVal ds As DataSet)
        If Not IsNothing(ds) Then
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    ds.DataSetName = "Table"
                    ds.Tables(0).TableName = "Row"
                    u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", ds.GetXml, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes only the Response element's markup; the content type is not changed here.
    ''' </summary>
    Protected Sub SendResponse()
        Response.Write(xResponse.OuterXml)
    End Sub

    ''' <summary>
    ''' The result comes from the string overload applied to the request's Authentication attribute.
    ''' </summary>
    Protected Function ValidateTicket(ByVal xRequest As XmlElement) As Boolean
        Dim sAuthTicket, sUserToken, sCompanyToken As String
        ValidateTicket = False

        sAuthTicket = u.XMLGetAttrValue(xRequest, "Authentication")
        ValidateTicket = ValidateTicket(sAuthTicket)
        If ValidateTicket = False Then
            sUserToken = u.XMLGetAttrValue(xRequest, "UserToken")
            sCompanyToken = u.XMLGetAttrValue(xRequest, "CompanyToken")
        End If
    End Function

    Protected Function ValidateTicket(ByVal sAuthTicket As String) As Boolean
        Return u.parseAuth(sAuthTicket, mlUserKey, mlCompanyKey, True, Nothing)
    End Function

    ''' <summary>
    ''' Appends the company's preferences as tPreference, followed by their column schema under
    ''' SchematPreference.
    ''' </summary>
    Protected Sub AddPreferences()
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        dsResponse = d.ExecuteDataset("sptPreferenceGet")
        If d.Populated Then
            dsResponse.DataSetName = "tPreference"
            dsResponse.Tables(0).TableName = "Row"
            u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, True)
            AddSchema(dsResponse, "tPreference")
        End If
    End Sub

    ''' <summary>
    ''' Each known name runs its loader, with the name as the dataset's element name; unknown names
    ''' are ignored.
    ''' </summary>
    Protected Sub AddStandardLists(ByVal arrStdLists As Array)
        Dim i As Integer
        For i = 0 To arrStdLists.Length - 1
            Select Case arrStdLists(i)
                Case "tGLCompany"
                    AddGLCompany(arrStdLists(i))
                Case "tOffice"
                    AddOffice(arrStdLists(i))
                Case "tProjectType"
                    AddProjectType(arrStdLists(i))
                Case "tUser"
                    AddUser(arrStdLists(i))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Same pattern as the other three loaders: reset the parameters, pass the company key, and
    ''' append the rows only when the DAL reports data.
    ''' </summary>
    Private Sub AddGLCompany(ByVal sTable As String)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        dsResponse = d.ExecuteDataset("spInitLoadtGLCompany")
        If d.Populated Then
            dsResponse.DataSetName = sTable
            dsResponse.Tables(0).TableName = "Row"
            u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, True)
        End If
    End Sub

    Private Sub AddOffice(ByVal sTable As String)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        dsResponse = d.ExecuteDataset("spInitLoadtOffice")
        If d.Populated Then
            dsResponse.DataSetName = sTable
            dsResponse.Tables(0).TableName = "Row"
            u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, True)
        End If
    End Sub

    Private Sub AddProjectType(ByVal sTable As String)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        dsResponse = d.ExecuteDataset("spInitLoadtProjectType")
        If d.Populated Then
            dsResponse.DataSetName = sTable
            dsResponse.Tables(0).TableName = "Row"
            u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, True)
        End If
    End Sub

    Private Sub AddUser(ByVal sTable As String)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        dsResponse = d.ExecuteDataset("spInitLoadtUser")
        If d.Populated Then
            dsResponse.DataSetName = sTable
            dsResponse.Tables(0).TableName = "Row"
            u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, True)
        End If
    End Sub

    ''' <summary>
    ''' Removing "xs:" lets the element names be walked without a namespace. The six FirstChild
    ''' steps follow the layout of GetXmlSchema (dataset element, complexType, choice, table
    ''' element, complexType) to reach the sequence holding the first table's column definitions,
    ''' which is stored under "Schema" plus tableName.
    ''' </summary>
    Protected Sub AddSchema(ByVal ds As DataSet, Optional ByVal tableName As String = "")
        Dim xDoc As XmlDocument = New XmlDocument
        xDoc.LoadXml(Replace(ds.GetXmlSchema(), "xs:", ""))
        ' Need to send down the schema so column widths can be calculated client side'
        xNode = xDoc.DocumentElement.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild
        u.XMLSetNodeXML(xResponseDoc, xResponse, "Schema" & tableName, xNode.OuterXml)
    End Sub

    'Properties
    Public ReadOnly Property s() As DBSession
        Get
            Return _s
        End Get
    End Property

    ''' <summary>
    ''' Returns the version of the executing assembly, or a fixed message if it cannot be read.
    ''' </summary>
    Public Shared Function getVersion() As String
        Try
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version().ToString()
        Catch ex As Exception
            Return "Version could not be retreived"
        End Try
    End Function

    ''' <summary>
    ''' Runs for unhandled page errors and exits at once unless SendErrorReports is set.
    ''' </summary>
    Private Sub Page_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Error
        ' *************************************************************************************************
        ' *	Function		:	Error handling and erro logging at the system level
        ' *
        ' *	Description		:	This subroutine traps unhandled errors and emails this information to 
        ' *                      support.
        ' *
        ' *************************************************************************************************

        If u.OverrideBlank(u.GetAppSetting("SendErrorReports")).Length = 0 Then Exit Sub
        Dim exc As Exception = Server.GetLastError()
        Dim sApp As String = u.GetAppSetting("InstallLocation")
        Dim psbr As New System.Text.StringBuilder
        ' Building the report is wrapped in its own Try, so a failure partway through keeps what
        ' was gathered and moves on to sending it.
        Try
            psbr.Append("Location: " & sApp & vbCrLf)
            psbr.Append("DLL Version: " & getVersion() & vbCrLf)
            If exc Is Nothing = False Then   'Could be an internal error and no exception object is set.
                psbr.Append("Message: " & exc.Message & vbCrLf)
                psbr.Append("Base Stack: " & exc.StackTrace & vbCrLf)
            End If
            psbr.Append("Time: " & Now() & vbCrLf)
            psbr.Append("Query String: " & Request.Url.ToString & vbCrLf)
            psbr.Append("Form: " & Request.Form.ToString & vbCrLf)
            If Not IsNothing(Request.UrlReferrer) Then psbr.Append("Referrer: " & Request.UrlReferrer.PathAndQuery & vbCrLf)
            ' These are the parameters of the last DAL command, because each loader resets them
            ' before it runs.
            If d.Parameters.Count > 0 Then
                psbr.Append("Parameters:" & vbCrLf)
                For Each parm As SqlParameter In d.Parameters
                    psbr.Append(parm.ParameterName & ": " & parm.Value & vbCrLf)
                Next
            End If
            psbr.Append("Command Text: " & d.CommandText & vbCrLf)
            psbr.Append("Company Key: " & mlCompanyKey & vbCrLf)
            psbr.Append("User Key: " & mlUserKey & vbCrLf)
        Catch
        End Try
        ' A Development install shows the report in the response instead of logging and mailing
        ' it.
        If sApp = "Development" Then
            Response.Write(psbr.ToString)
        Else
            Try
                ' Errors.wjlog sits one folder above the page. If writing it fails, the reason is
                ' added to the report so the mail still carries it.
                Dim OWriter As IO.StreamWriter = New IO.StreamWriter(u.EndsWith(Server.MapPath("../"), "\") & "Errors.wjlog", True)
                Try
                    OWriter.WriteLine(psbr.ToString)
                Finally
                    OWriter.Close()
                End Try
            Catch ex As Exception
                psbr.Append(ex.Message)
            End Try
            ' Mail failures are swallowed, so error reporting never raises a second error.
            Try
                With New SMTP(mlCompanyKey)
                    .AddTo("systemerrors@support.example", "")
                    .Subject = "System Error: " & sApp
                    .Body = psbr.ToString
                    .From = "system@mailer.example"
                    .SendMail("", "", 0, False, 0, True, True)
                End With
            Catch ex As Exception
            End Try
        End If
    End Sub


End Class
End Namespace
