' Answers an authenticated XML service request for company class records. Page_Load loads the
' request, validates the authentication ticket and sends the lowercased action to a handler.
' GetClasses returns the class list for mlCompanyKey as XML, and DeleteClass runs the delete
' procedure and reports a dependency error. A response is sent whether or not a handler ran.
Imports System
Imports System.Data
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports System.Math
Imports System.Security
Imports System.Security.Cryptography
Imports System.Web
Imports GALTEVIO.Framework.Common.Queries
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework.Common.Types

Namespace Services
Partial Public Class admin
    Inherits GALTEVIO.Framework.ServicePage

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

        Dim lsAction As String

        Me.LoadRequest()

        ' The ticket is read from an "Authentication" attribute first, then from a child node of
        ' that name.
        If ValidateTicket(u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Authentication"), u.XMLGetNodeValue(xRequest, "Authentication", Nothing))) Then

            lsAction = u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Action"), u.XMLGetNodeValue(xRequest, "Action", Nothing)).ToLower
            ' An action name that matches no case adds nothing to the response.
            Select Case lsAction
                Case "getclasses"
                    Me.GetClasses()
                Case "deleteclass"
                    DeleteClass()
                Case "updateclass"
                    Me.UpdateClasses()
            End Select

        Else
            AppendError("Could Not Authenticate", "", "", -1)
        End If


        ' Runs after both the success path and the authentication error, so each request gets
        ' exactly one response.
        Me.SendResponse()
    End Sub

    Private Sub GetClasses()

        Try

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)

            dsResponse = d.ExecuteDataset("sptClassGetList")

        Catch ex As Exception
            AppendError(ex.Message, "", "", -1)
        End Try

        ' The XML data node is added only when the query populated, and the dataset and first
        ' table are renamed so the XML reads as Classes/Class.
        If d.Populated Then
            dsResponse.DataSetName = "Classes"
            dsResponse.Tables(0).TableName = "Class"
            u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
        End If

    End Sub

    Private Sub DeleteClass()

        Dim lmlProjectKey As Long

        lmlProjectKey = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ProjectKey", Nothing), 0, "")


        Try
            d.RemoveParameters(False)
            d.AddParameter("@ClassKey", SqlDbType.Int, u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ClassKey", Nothing), 0, ""))

            d.ExecNonQuery("sptClassDelete")

            ' A return value of -1 means dependent transactions exist. Other negative codes add no
            ' error.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        AppendError("This value can not be deleted because there are transactions that depend on it", "", "", -1)
                End Select
            End If

        Catch ex As Exception
            AppendError(ex.Message, "", "", -1)
        End Try

    End Sub

    Private Sub UpdateClasses()

    End Sub

End Class
End Namespace
