' Imports a custom field set for spec sheets from an uploaded XML file. Page_Load reads the upload
' as text, loads it into an XmlDocument and walks a fixed shape. The root carries the FieldSetName
' attribute, its first child is the spec sheet node, and that node's first child holds one child
' element per field definition. ImportSpecSheet then creates the field set and inserts each field
' definition under the new key, deleting the set again if any insert throws. Cancel returns to the
' field set listing for spec sheets.
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml

Namespace DataExchange
Public Class import_specsheets
	Inherits GALTEVIO.Framework.Page
	
	Private designerPlaceholderDeclaration As System.Object
	
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
	
	End Sub
	
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub
	
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("")

		' Built before postback handling so that Cancel and the breadcrumb both use the same link.
		msListingPage = u.BuildLink("../customfields/fieldset.aspx", "AssociatedEntity=Spec")
        If IsPostBack Then
            Try
                GetButton("Save")
                If msCommandButton = "Cancel" Then
                    Response.Redirect(msListingPage)
                Else
                    Dim oUp As New WebSupergoo.ABCUpload6.Upload
                    Try
                    Dim oFile As WebSupergoo.ABCUpload6.UploadedFile
                    Dim oStream As System.IO.Stream
                    Dim lContentLength As Long
                    Dim byFormData() As Byte
                    Dim sXML As String
                    Dim objXMLDoc As XmlDocument

                    oFile = oUp.Files("UploadFile")
                    ' When no file arrives under UploadFile, nothing is processed and no message
                    ' is set.
                    If Not IsNothing(oFile) Then
                        ' An empty upload stops here with an error. The Finally below still
                        ' disposes the upload object.
                        If Request.Files(0).ContentLength = 0 Or (oFile Is Nothing) Then
                            u.ErrorAdd("Your file was not received")
                            Exit Sub
                        End If

                        oStream = oFile.DataStream

                        lContentLength = (oStream.Length)
                        ReDim byFormData(lContentLength)
                        If Not IsNothing(oStream) Then
                            ' The whole stream is read as text and the reader closed before
                            ' parsing.
                            Dim oReader As New System.IO.StreamReader(oStream)
                            sXML = oReader.ReadToEnd()
                            oReader.Close()
                            objXMLDoc = New XmlDocument
                            ' With no resolver, the parser does not fetch external DTDs or
                            ' entities named in the uploaded XML.
                            objXMLDoc.XmlResolver = Nothing
                            objXMLDoc.LoadXml(sXML)
                            Dim objRootW As XmlElement = objXMLDoc.DocumentElement
                            Dim fieldSet As XmlElement
                            Dim fields As XmlElement

                            If Not IsNothing(objRootW) Then 'has to exist 
                                Dim FieldSetName As String = u.OverrideBlank(objRootW.GetAttribute("FieldSetName"))
                                ' The root's first child must be an element. A comment, whitespace
                                ' or text node there makes CType throw, and the outer Catch
                                ' records the error messages instead.
                                fieldSet = CType(objRootW.FirstChild, XmlElement)

                                ' When the root has no children, nothing is imported and neither a
                                ' status nor an error is shown.
                                If Not IsNothing(fieldSet) Then
                                    '	SpecSheet node
                                    fields = CType(fieldSet.FirstChild, XmlElement)
                                    '	fields node

                                    If ImportSpecSheet(FieldSetName, fields) Then
                                        ctlFormButtons.StatusMsg = "Project Spec Sheet imported successfully"
                                    Else
                                        u.ErrorAdd("Error importing Spec Sheet file")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Finally
                        oUp.Dispose()
                    End Try
                End If

            Catch ex As Exception
                ' Any exception from parsing or import is shown with its own message, followed by
                ' the general import error.
                u.ErrorAdd(ex.Message)
                u.ErrorAdd("Error importing Spec Sheet file")
            End Try

        End If

		' Buttons and breadcrumbs are added after any postback processing, including postbacks
		' that recorded errors.
		With ctlFormButtons
            .AddButton("Upload File")
            .AddButton("Cancel")
        End With
		AddSecondButton()

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
			.AddCrumb("Project Spec Sheets", msListingPage)
			.AddCrumb("Import Project Spec Sheets")
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the field set was created and every definition was inserted. The key from
    ''' spCF_tFieldSetInsert must be positive for any definition to be written; a zero key skips the
    ''' loop but still returns True. On an exception the partly built set is removed through
    ''' spCF_tFieldSetDelete and False is returned.
    ''' </summary>
    Private Function ImportSpecSheet(ByVal FieldSetName As String, ByVal FieldDefs As XmlElement) As Boolean
        Dim FieldSetKey As Long
        Try
            Dim idx As Integer
            Dim FieldDef As XmlNode
            ' With no fields element or a blank FieldSetName nothing is written and False is
            ' returned, so the page shows an error.
            If Not IsNothing(FieldDefs) And FieldSetName.Length > 0 Then
                d.RemoveParameters()
                d.AddParameter("@OwnerEntityKey", s.CompanyKey)
                d.AddParameter("@AssociatedEntity", "Spec")
                d.AddParameter("@FieldSetName", FieldSetName)
                d.AddParameter("@Active", 1)
                d.AddParameter("@UserKey", s.UserKey)
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("spCF_tFieldSetInsert")
                FieldSetKey = d.GetIdentity("@oIdentity")
                If FieldSetKey > 0 Then

                    ' Each child of the fields node is one definition, and each must be an
                    ' element. The CType casts below throw for any other node type, which sends
                    ' control to the Catch and removes the new set.
                    For idx = 0 To FieldDefs.ChildNodes.Count - 1
                        FieldDef = FieldDefs.ChildNodes(idx)
                        d.RemoveParameters()
                        d.AddParameter("@FieldSetKey", FieldSetKey)
                        d.AddParameter("@DisplayOrder", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "DisplayOrder"))
                        d.AddParameter("@OwnerEntityKey", s.CompanyKey)
                        d.AddParameter("@FieldName", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "FieldName"))
                        d.AddParameter("@Description", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "Description"))
                        d.AddParameter("@DisplayType", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "DisplayType"))
                        d.AddParameter("@Caption", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "Caption"))
                        d.AddParameter("@Hint", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "Hint"))
                        d.AddParameter("@Size", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "Size"))
                        d.AddParameter("@MinSize", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "MinSize"))
                        d.AddParameter("@MaxSize", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "MaxSize"))
                        d.AddParameter("@TextRows", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "TextRows"))
                        d.AddParameter("@ValueList", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "ValueList"))
                        d.AddParameter("@Required", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "Required"))
                        d.AddParameter("@Active", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "Active"))
                        d.AddParameter("@OnlyAuthorEdit", u.XMLGetNodeValue(CType(FieldDef, XmlElement), "OnlyAuthorEdit"))
                        d.ExecNonQuery("spImportSpecSheetFieldDef")
                    Next
                End If
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            u.ErrorAdd(ex.Message)
            ' FieldSetKey is still 0 when the failure came before the set was created, so there is
            ' nothing to delete.
            If FieldSetKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@FieldSetKey", FieldSetKey)
                d.ExecNonQuery("spCF_tFieldSetDelete")
            End If
            Return False
        End Try
    End Function
End Class
End Namespace
