Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports GALTEVIO.Framework.Controls

Namespace Project
''' <summary>
''' Popup for choosing further sales taxes on an invoice line. The line's two main taxes never
''' appear in the available list.
''' </summary>
Public Class invoice_linetax_pu
	Inherits GALTEVIO.Framework.Page

	Protected mlSalesTaxKey As Long
	Protected mlSalesTax2Key As Long
	Protected msSalesTaxKeys As String
	Protected msSalesTaxNames As String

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
		'Put user code to initialize the page here
		DualModeQS = True
		InitPage()
		' Request() reads the query string and form alike, so these values survive a postback.
		mlSalesTaxKey = u.OverrideBlank(Request("SalesTaxKey"), 0)
		mlSalesTax2Key = u.OverrideBlank(Request("SalesTax2Key"), 0)
		msSalesTaxKeys = u.OverrideBlank(Request("SalesTaxKeys"), "")
		
		
		AddField("SalesTaxKeys", msSalesTaxKeys)
	End Sub

	''' <summary>
	''' Shared between the two lists. AvailableDD must run before SelectedDD, which reuses this view
	''' to look up names.
	''' </summary>
	Private dv As DataView

	Protected Function AvailableDD() As String

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@Active", DBNull.Value)
		dv = d.ExecuteDataView("sptSalesTaxGetList")

		' Keeps only active taxes other than the line's two. A key of 0 excludes no real row.
		dv.RowFilter = "Active = 1 AND SalesTaxKey <> " & mlSalesTaxKey & " AND SalesTaxKey <> " & mlSalesTax2Key
		Return u.DDBuildDropDown(dv, "SalesTaxName", "SalesTaxKey", False)

	End Function
	
	Protected Function SelectedDD() As String
		Dim iRow As Integer
		Dim SelectString() As String
		Dim sDD As String
		Dim sTaxName As String
		Dim lTaxKey As Long

		If msSalesTaxKeys.Length = 0 Then
			Return ""
		End If

		sDD = ""
		sTaxName = ""
		' Keys are pipe-separated; for example "3|7" yields two options. Entries that are not
		' numbers are skipped.
		SelectString = Split(msSalesTaxKeys, "|")
		
		For iRow = 0 To SelectString.GetUpperBound(0)
			If Not Long.TryParse(SelectString(iRow), lTaxKey) Then Continue For
			' This filter replaces the availability filter, so a selected key is named even if it
			' is inactive or one of the line's own taxes.
			dv.RowFilter = "SalesTaxKey = " & lTaxKey
			sTaxName = ""
			If dv.Count > 0 Then
				sTaxName = u.OverrideNull(dv(0)("SalesTaxName"), "")
			End If
			If Len(sTaxName) > 0 Then
				sDD = sDD & "<option value='" & lTaxKey & "'>" & sTaxName
			End If
			sDD = sDD & "</option>"
		Next

		Return sDD

	End Function
End Class

End Namespace
