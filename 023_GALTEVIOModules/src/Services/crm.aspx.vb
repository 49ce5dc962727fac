' Answers authenticated XML requests for CRM contact data by running stored procedures and
' appending each result set as XML under a Data node of the response. Page_Load loads the request,
' checks the ticket and dispatches on Action to list contacts, build a contact view or return
' contact detail. The view and detail actions take the user key from the request's userkey node.
' Each query result is renamed so its XML reads as a named element holding Row elements, and any
' failure becomes an appended error before SendResponse runs.
Option Explicit On


Namespace Services
    Partial Public Class crm
        Inherits GALTEVIO.Framework.ServicePage

        Private mhDeletedTasks As Hashtable
        Private oCF As GALTEVIO.Framework.Controls.CustomFields

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As System.Object

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub

#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            Try
                LoadRequest()

                ' LoadRequest sits inside the Try here, so a malformed request is reported as an
                ' error in the response.
                If ValidateTicket(OverrideBlank(XMLGetAttrValue(xRequest, "Authentication"), XMLGetNodeValue(xRequest, "Authentication", Nothing))) Then

                    Select Case OverrideBlank(XMLGetAttrValue(xRequest, "Action"), XMLGetNodeValue(xRequest, "Action", Nothing)).ToLower

                        Case "getcontacts"
                            GetContacts()

                        Case "getcontactview"
                            ' The userkey text is converted implicitly to Integer. A missing node
                            ' or non-numeric text throws, and the Catch below reports it.
                            GetContactView(xRequest.SelectSingleNode("userkey").InnerText)

                        Case "getcontactdetail"
                            GetContactDetail(xRequest.SelectSingleNode("userkey").InnerText)

                        ' getreportlist is accepted but does nothing, so it returns an empty
                        ' response.
                        Case "getreportlist"

                    End Select
                Else
                    AppendError("Could Not Authenticate", "", "", -1)
                End If
            Catch ex As Exception
                AppendError(ex.Message & vbCrLf & ex.StackTrace, "", "", -1)
            End Try

            SendResponse()
        End Sub
        Private Sub GetContacts()
            Try
                moData.RemoveParameters(False)
                ' The user key passed here is fixed and does not come from the request.
                moData.AddParameter("@UserKey", SqlDbType.Int, 34511)
                dsResponse = moData.ExecuteDataset("sp_Q_ContactGet")
            Catch ex As Exception
                AppendError(ex.Message, "", "", -1)
            End Try

            If moData.Populated Then
                ' Renaming the DataSet and its first table makes GetXml produce a tContact element
                ' with one Row element per record.
                dsResponse.DataSetName = "tContact"
                dsResponse.Tables(0).TableName = "Row"

                XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
            End If


        End Sub

        Private Sub GetContactView(ByVal iUserKey As Integer)
            Try

                'Get basic contact info.
                moData.RemoveParameters(False)
                moData.AddParameter("@UserKey", SqlDbType.Int, iUserKey)
                dsResponse = moData.ExecuteDataset("sptUserGet")

                If moData.Populated Then
                    dsResponse.DataSetName = "tContactView"
                    dsResponse.Tables(0).TableName = "Row"

                    XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
                End If

                'Company
                If xResponseDoc.DocumentElement.SelectSingleNode("Data/tContactView/Row/CompanyKey") IsNot Nothing Then
                    moData.RemoveParameters(False)
                    ' The company lookup reads CompanyKey back out of the XML appended just above,
                    ' so the contact step must run first. With no contact row, the company section
                    ' is skipped.
                    moData.AddParameter("@CompanyKey", SqlDbType.Int, xResponseDoc.DocumentElement.SelectSingleNode("Data/tContactView/Row/CompanyKey").InnerText)
                    dsResponse = moData.ExecuteDataset("sptCompanyGet")
                    If moData.Populated Then
                        dsResponse.DataSetName = "tCompanyView"
                        dsResponse.Tables(0).TableName = "Row"
                        XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
                    End If
                End If

                'Projects
                moData.RemoveParameters(False)
                ' Projects, activities and opportunities are queried by user key whether or not
                ' the contact was found. Each result replaces dsResponse only after the previous
                ' one has been appended.
                moData.AddParameter("@UserKey", SqlDbType.Int, iUserKey)
                dsResponse = moData.ExecuteDataset("sp_Q_ProjectGet")
                If moData.Populated Then
                    dsResponse.DataSetName = "tProjectView"
                    dsResponse.Tables(0).TableName = "Row"
                    XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
                End If

                'Activities
                moData.RemoveParameters(False)
                moData.AddParameter("@UserKey", SqlDbType.Int, iUserKey)
                dsResponse = moData.ExecuteDataset("sp_Q_ActivityGet")
                If moData.Populated Then
                    dsResponse.DataSetName = "tActivityView"
                    dsResponse.Tables(0).TableName = "Row"
                    XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
                End If

                'Opportunities
                moData.RemoveParameters(False)
                moData.AddParameter("@UserKey", SqlDbType.Int, iUserKey)
                dsResponse = moData.ExecuteDataset("sp_Q_OppGet")
                If moData.Populated Then
                    dsResponse.DataSetName = "tOpportunityView"
                    dsResponse.Tables(0).TableName = "Row"
                    XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
                End If

            Catch ex As Exception
                ' An exception stops the remaining sections, but XML already appended stays in the
                ' response.
                AppendError(ex.Message, "", "", -1)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the same user query as the first step of the contact view, under tContactDetail,
        ''' without the related sections.
        ''' </summary>
        Private Sub GetContactDetail(ByVal iUserKey As Integer)
            Try
                'Get basic contact info.
                moData.RemoveParameters(False)
                moData.AddParameter("@UserKey", SqlDbType.Int, iUserKey)
                dsResponse = moData.ExecuteDataset("sptUserGet")

                If moData.Populated Then
                    dsResponse.DataSetName = "tContactDetail"
                    dsResponse.Tables(0).TableName = "Row"

                    XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml(), True)
                End If

            Catch ex As Exception
                AppendError(ex.Message, "", "", -1)
            End Try
        End Sub


    End Class
End Namespace
