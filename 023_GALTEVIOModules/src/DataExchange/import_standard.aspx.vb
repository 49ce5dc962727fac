' Accepts an uploaded delimited file for a chosen import type and stores it under a unique name in
' the imports folder. It then records a request row through sptImportInsert carrying the type,
' delimiter, text qualifier and both file names. The page itself does not parse the file; it only
' tells the user the import is scheduled. ImportTypeDD and DelimiterDD render the pickers with the
' posted choices preselected.
Option Explicit On

Imports System.Data.SqlClient

Namespace DataExchange
Public Class import_standard
	Inherits GALTEVIO.Framework.Page
	
	Protected msSuccessMsg As String = ""
	Protected msDelimiterDD As String = "<OPTION value='1'>, (comma)</OPTION><OPTION value='2'>* (asterisk)</OPTION><OPTION value='3'>Tab</OPTION>"
	''' <summary>
	''' Code 2 (double quotes) is listed first and is the default when the posted field is blank.
	''' </summary>
	Protected msTextQualifierDD As String = "<OPTION value='2'>Double Quotes</OPTION><OPTION value='1'>None</OPTION>"
	Protected miDelimiter As Short
	Protected miTextQualifier As Short
	Protected miImportType As Short
	
	Private designerPlaceholderDeclaration As System.Object
	
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
	
	End Sub
	
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub
	
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("dataexchange")
		If IsPostBack Then
			miDelimiter = u.OverrideBlank(Request.Form("Delimiter"), 1, "")
			miTextQualifier = u.OverrideBlank(Request.Form("TextQualifier"), 2, "")
			' The heading options in ImportTypeDD also post 0, so choosing a heading counts as no
			' selection.
			miImportType = u.OverrideBlank(Request.Form("ImportType"), 0, "")
			' The error is recorded, but processing continues so that file problems are reported
			' too. The ErrorCount check below then prevents saving.
			If miImportType = 0 Then u.ErrorAdd("An Import Type was not selected")
			Dim oUp As New WebSupergoo.ABCUpload6.Upload
			Try

			Dim oFile As WebSupergoo.ABCUpload6.UploadedFile

            oFile = oUp.Files("UploadFile")
            Dim sPath As String
            ' When CommonFilePath is set, files go to its imports subfolder; otherwise they go to
            ' the dataexchange/imports folder mapped from the site.
            If Len(u.GetAppSetting("CommonFilePath")) > 0 Then
                sPath = u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & "imports\"
            Else
                sPath = u.EndsWith(Server.MapPath("../dataexchange/imports"), "\")
            End If

            ' The stored name starts with the company key and a dash. Only this name, not the full
            ' path, goes to @FileName, while the user's own file name is kept as
            ' @OriginalFileName.
            Dim imgFile As String = CStr(u.UniqueName(s.CompanyKey & "-"))
            Dim sFileName As String = sPath & imgFile

            If oFile Is Nothing Then
                u.ErrorAdd("No File was selected")
            ElseIf oFile.ContentLength = 0 Then
                u.ErrorAdd("No File was selected")
            End If

            If u.ErrorCount = 0 Then
                Try
                    ' The file is saved and the request row inserted only when u.FolderExists
                    ' returns True. Otherwise an error joining the message with
                    ' u.ErrorGetHTML(False) is added.
                    If u.FolderExists(sPath, True) Then
                        oFile.SaveAs(sFileName)
                        d.RemoveParameters()
                        d.AddParameter("@CompanyKey", s.CompanyKey)
                        d.AddParameter("@UserKey", s.UserKey)
                        d.AddParameter("@ImportType", miImportType)
                        d.AddParameter("@Delimiter", miDelimiter)
                        d.AddParameter("@TextQualifier", miTextQualifier)
                        d.AddParameter("@FileName", imgFile)
                        d.AddParameter("@OriginalFileName", oFile.WinSafeFileName)
                        d.ExecNonQuery("sptImportInsert")

                        msSuccessMsg = "Your file has been scheduled for import.<br>You will receive an email when the import has been completed<br>This is typically 2 to 3 minutes"
                    Else
                        u.ErrorAdd("The system was unable to save the file" + u.ErrorGetHTML(False))
                    End If
                Catch ex As Exception
                    ' A failure while saving or inserting is recorded as an error, and
                    ' msSuccessMsg stays empty because it is set only after the insert.
                    u.ErrorAdd(ex.Message)
                End Try
            End If
			Finally
				oUp.Dispose()
			End Try
        End If

		' Tabs and buttons are set on every request, after any upload handling.
		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
			.AddCrumb("Data Exchange", "default.aspx")
			.AddCrumb("Standard File Import")
		End With
		With ctlFormButtons
			.AddButton("Upload ", "SendFile();")
		End With
		AddSecondButton()
	End Sub
	
	Protected Function DelimiterDD() As String
		Return u.DDSetSelected(msDelimiterDD, miDelimiter)
	End Function
	
	Protected Function ImportTypeDD() As String
		Dim sReturn As String
		sReturn = "<option value='0'>Select an Import Type</option>"

		sReturn &= "<option value='0'>--- Master Files ---</option>"
		sReturn &= "<option value='7'>Payment Terms</option>"
        sReturn &= "<option value='25'>Project Types</option>"
        sReturn &= "<option value='26'>Classes</option>"
        sReturn &= "<option value='27'>Production Status Codes</option>"
        sReturn &= "<option value='28'>Departments</option>"

        sReturn &= "<option value='0'>--- Project Files ---</option>"
		sReturn &= "<option value='14'>Project Tasks</option>"
		sReturn &= "<option value='15'>Project Creative Briefs</option>"
		sReturn &= "<option value='16'>Project Estimates</option>"
		sReturn &= "<option value='17'>Project Change Orders</option>"

        sReturn &= "<option value='0'>--- Transactions ---</option>"
		sReturn &= "<option value='21'>Time Sheets</option>"
		sReturn &= "<option value='22'>Expense Reports</option>"
		sReturn &= "<option value='12'>Vendor Invoices</option>"
		sReturn &= "<option value='20'>Vendor Payments</option>"
		sReturn &= "<option value='11'>" & s.LangS("Client") & " Invoices</option>"
		sReturn &= "<option value='19'>" & s.LangS("Client") & " Payments</option>"
		
		Return u.DDSetSelected(sReturn, miImportType)
	End Function
End Class
End Namespace
