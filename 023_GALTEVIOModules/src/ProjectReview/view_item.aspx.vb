' Shows one approval item, chosen by the ApprovalItemKey query-string value, by loading its
' database row into protected fields that the page can render. Page_Load reads the key, calls
' InitPage, then calls GetItem, which runs the item stored procedure and fills the fields. GetItem
' also splits the stored two-digit position into horizontal and vertical image alignment and
' builds the view link, choosing the page by attachment type. Helper functions turn the file type
' code into a label and build width and height attributes from the stored sizes.
Option Strict Off
Option Explicit On

Imports System.Web.UI
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Policy
Imports System.Data.SqlClient
Imports GALTEVIO.Security
Imports System.Xml.Xsl

Imports System.Web.UI.WebControls
Imports System.Web

Imports System.Data

Namespace ProjectReview
Partial Class view_item
    Inherits GALTEVIO.Framework.Page

	Protected mlApprovalItemKey As Long
	Protected msItemName As String
	Protected msItemDescription As String
	Protected msURL As String
	Protected msURLName As String
	Protected miFileType As Integer
	Protected mlFileHeight As Integer
	Protected mlFileWidth As Integer
	Protected mlWindowHeight As Integer
	Protected mlWindowWidth As Integer
	Protected msWindowBackground As String = "#FFFFFF"
	''' <summary>
	''' The default 12 matches the alignment defaults below: first digit 1 gives "center" and second
	''' digit 2 gives "middle".
	''' </summary>
	Protected mlPosition As Integer = 12
	Protected msFileName As String
	Protected mlAttachmentKey As Long
	Protected msLink As String
	Protected miAttachmentType As Short
	Protected mlFileVersionKey As Long
	Protected msImageAlignment As String = "center"
	Protected msImageVAlignment As String = "middle"

#Region " Web Form Designer Generated Code "

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init( ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		DualModeQS = True
		mlApprovalItemKey = u.OverrideBlank(QS("ApprovalItemKey", False), 0L, "")


		ClientVendorAllowed = True
		InitPage("", "")

		' get the decision 
		GetItem()
	End Sub

	Private Sub GetItem()
		d.RemoveParameters(False)
		d.AddParameter("@ApprovalItemKey", SqlDbType.Int, mlApprovalItemKey)
		' If no row comes back, every field keeps its declared default and msLink stays Nothing.
		Dim drItem As System.Data.DataRow = d.ExecuteDataRow("sptApprovalItemGet")

		If Not drItem Is Nothing Then
			msItemName = u.OverrideNull(drItem("ItemName"))
			msItemDescription = u.OverrideNull(drItem("Description"))
			msURL = u.OverrideNull(drItem("URL"))
			msURLName = u.OverrideNull(drItem("URLName"), msURL)
			' A missing file type falls back to 3, which FileType labels "Image".
			miFileType = u.OverrideNull(drItem("FileType"), 3L)
			mlFileHeight = u.OverrideNull(drItem("FileHeight"), 0L)
			mlFileWidth = u.OverrideNull(drItem("FileWidth"), 0L)
			mlWindowHeight = u.OverrideNull(drItem("WindowHeight"), 0L)
			mlWindowWidth = u.OverrideNull(drItem("WindowWidth"), 0L)
			msWindowBackground = u.OverrideNull(drItem("WindowBackground"), "")
			mlPosition = u.OverrideNull(drItem("Position"), 12L)
            ' Alignment must be derived after mlPosition is read from the row. For example,
            ' position 23 gives "left" and "top".
            msImageAlignment = PositionToAlignImage(mlPosition)
            msImageVAlignment = PositionToVAlignImage(mlPosition)
			msFileName = u.OverrideNull(drItem("FileName"), "")
			mlAttachmentKey = u.OverrideNull(drItem("AttachmentKey"), 0L)
			miAttachmentType = u.OverrideNull(drItem("AttachmentType"), 0L)
			mlFileVersionKey = u.OverrideNull(drItem("FileVersionKey"), 0L)
			
			' Type 0 links to the attachment viewer by AttachmentKey. Any other type links to the
			' file viewer by FileVersionKey.
			If miAttachmentType = 0 Then
				msLink = u.BuildLink("../commonpages/attachment_view.aspx", "AttachmentKey=" & drItem("AttachmentKey"), False)
			Else
				msLink = u.BuildLink("../da/file_view.aspx", "FileVersionKey=" & CStr(mlFileVersionKey), False)
			End If
			
		End If

	End Sub

	''' <summary>
	''' Maps codes 1 to 4 to display labels. Any other code, including 0, returns an empty string.
	''' </summary>
	Protected Function FileType(ByVal iFileType As Integer) As String
		Dim sType As String = ""

		Select Case iFileType
			Case 1
				sType = "URL"
			Case 2
				sType = "Downloadable File"
			Case 3
				sType = "Image"
			Case 4
				sType = "Flash"
		End Select

		FileType = sType
	End Function

    ''' <summary>
    ''' Uses the first character of the position's decimal text. With Option Strict Off, that
    ''' one-character string is compared to the integer cases. Digits other than 1 to 3 fall to
    ''' "center".
    ''' </summary>
    Public Function PositionToAlignImage(lPosition As Integer) As String
        Dim sValue As String
        sValue = lPosition.ToString
        sValue = sValue.Substring(0, 1)
        Select Case sValue
            Case 1
                PositionToAlignImage = "center"
            Case 2
                PositionToAlignImage = "left"
            Case 3
                PositionToAlignImage = "right"
            Case Else
                PositionToAlignImage = "center"
        End Select

    End Function

    ''' <summary>
    ''' Reads the second character, so the position needs at least two digits. For a one-digit
    ''' value, Substring(1, 1) throws. Digits other than 1 to 3 give "middle".
    ''' </summary>
    Public Function PositionToVAlignImage(lPosition As Integer) As String
        Dim sValue As String
        sValue = lPosition.ToString
        sValue = sValue.Substring(1, 1)
        Select Case sValue
            Case 1
                PositionToVAlignImage = "bottom"
            Case 2
                PositionToVAlignImage = "middle"
            Case 3
                PositionToVAlignImage = "top"
            Case Else
                PositionToVAlignImage = "middle"
        End Select

    End Function


    ''' <summary>
    ''' For a positive value, returns an attribute such as width="300". For zero or a negative
    ''' value, returns an empty string, so no attribute is written.
    ''' </summary>
    Public Function ImageWidthTag(lValue As Long) As String
        Dim sValue As String = ""

        If lValue > 0 Then
            sValue = "width="""
            sValue = sValue & lValue
            sValue = sValue & """"
            Return sValue
        Else
            Return ""
        End If


    End Function


    ''' <summary>
    ''' Works like ImageWidthTag: a positive value gives, for example, height="200", and any other
    ''' value gives an empty string.
    ''' </summary>
    Public Function ImageHeightTag(lValue As Long) As String
        Dim sValue As String = ""

        If lValue > 0 Then
            sValue = "height="""
            sValue = sValue & lValue
            sValue = sValue & """"
            Return sValue
        Else
            Return ""
        End If


    End Function


End Class
End Namespace
