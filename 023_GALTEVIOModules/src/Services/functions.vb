' Answers an authenticated XML service request by reading the Action value and writing project or
' task data into the response document. Request and response state (xRequest, xResponse,
' xResponseDoc, dsResponse, xNode) come from the base page and are shared by the handlers. Both
' handlers clear stored parameters, look up the project by number, then query again using its
' ProjectKey.
Imports System.Xml

Namespace Services
Public Class functions
    Inherits GALTEVIO.Framework.ServicePage

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Required for Designer support
        InitializeComponent()
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadRequest()

        ' Authentication and Action are each read from an attribute of the request, with the
        ' same-named node passed as the alternative.
        If ValidateTicket(u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Authentication"), u.XMLGetNodeValue(xRequest, "Authentication"))) Then
            ' Action is lowercased, so matching ignores case; an unmatched action adds no data,
            ' but a response is still sent.
            Select Case u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Action"), u.XMLGetNodeValue(xRequest, "Action")).ToLower
                Case "getprojectdetailsbynumber"
                    getProjectDetailsByNumber()
                Case "tasktreelookup"
                    TaskTreeLookup()
            End Select
        Else
            AppendError("Could Not Authenticate")
        End If
        ' Runs after success and after failed authentication alike, so the error text reaches the
        ' caller.
        SendResponse()
        Return
    End Sub

    Private Sub getProjectDetailsByNumber()

        Dim xml As New XmlDocument

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", mlCompanyKey)
        d.AddParameter("@ProjectNumber", u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ProjectNumber")))
        d.AddParameter("@UserKey", u.OverrideBlank(u.XMLGetNodeValue(xRequest, "UserKey"), 0))
        dsResponse = d.ExecuteDataset("sptProjectValidNumberRow")

        If d.Populated Then
            dsResponse.DataSetName = "Project"
            dsResponse.Tables(0).TableName = "Row"
            u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml)

            ' Removing the "xs:" prefix lets the DataSet schema be loaded; six FirstChild steps
            ' then descend to the node holding the Row columns, which is copied into the response.
            xml.LoadXml(Replace(dsResponse.GetXmlSchema, "xs:", ""))
            xNode = xml.DocumentElement.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild
            u.XMLSetNodeXML(xResponseDoc, xResponse, "SchemaProject", xNode.OuterXml)


            'When we get the project we will also get the corresponding tasks and rates
            d.RemoveParameters()
            ' The ProjectKey comes from the first project row, and dsResponse is then overwritten,
            ' so the project XML must already be appended above.
            d.AddParameter("@ProjectKey", dsResponse.Tables(0).Rows(0).Item("ProjectKey"))
            dsResponse = d.ExecuteDataset("sptTaskGetRateList")

            If d.Populated Then
                dsResponse.DataSetName = "Tasks"
                dsResponse.Tables(0).TableName = "Row"
                u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)

                xml.LoadXml(Replace(dsResponse.GetXmlSchema, "xs:", ""))
                xNode = xml.DocumentElement.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild
                u.XMLSetNodeXML(xResponseDoc, xResponse, "SchemaTasks", xNode.OuterXml)

            End If


        End If

    End Sub

    Private Sub TaskTreeLookup()

        Dim xml As New XmlDocument
        Dim drResponse As DataRow

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", mlCompanyKey)
        d.AddParameter("@ProjectNumber", u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ProjectNumber")))
        d.AddParameter("@UserKey", u.OverrideBlank(u.XMLGetNodeValue(xRequest, "UserKey"), 0))
        ' Runs outside the Try, so a failure here is not reported as a task tree error.
        drResponse = d.ExecuteDataRow("sptProjectValidNumberRow")

        Try
            If d.Populated Then
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", drResponse.Item("ProjectKey"))
                d.AddParameter("@UserKey", u.OverrideBlank(u.XMLGetNodeValue(xRequest, "UserKey"), 0))
                ' This query gets UserKey again because the earlier parameters were cleared.
                dsResponse = d.ExecuteDataset("sptTaskGetTreeLookup")
                If d.Populated Then
                    dsResponse.DataSetName = "Table"
                    dsResponse.Tables(0).TableName = "Row"
                    u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
                    ' Unlike the project handler, the schema is added through AddSchema rather
                    ' than by walking the schema XML here.
                    AddSchema(dsResponse)
                End If
            End If
        Catch ex As Exception
            ' Clears the parameters set before the failure.
            d.RemoveParameters()
            AppendError("Could Not Load Task Tree")

        End Try


    End Sub

End Class
End Namespace
