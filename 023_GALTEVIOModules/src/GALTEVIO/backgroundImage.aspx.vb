' Streams a stored background image to the client. The companyKey, userKey and fileName query
' values pick either the company folder or a per-user folder under the FileRoot setting. Nothing
' is written when the file does not exist.
Imports GALTEVIO.Modules
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.IO
Imports System.Web.UI.Page


Imports GALTEVIO
Imports GALTEVIO.Constants
Imports EvreBex.Framework
Imports EvreBex.Framework.DBAccess

Namespace Global.GALTEVIO
	Public Class backgroundImage
		Inherits Framework.Page


		Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

			getBackgroundImage()
		End Sub

		Sub getBackgroundImage
			Dim sFileName As String = ""
			Dim sEncImgFileName As String = ""

			Dim companyKey As Long = OverrideBlank(Request.QueryString("companyKey"), 0, "")
			Dim userKey As Long = OverrideBlank(Request.QueryString("userKey"), 0, "")

			' GetFileName keeps only the last path segment of the supplied name.
			sEncImgFileName = Path.GetFileName(OverrideBlank(Request.QueryString("fileName")))

			If companyKey = 0 And userKey = 0 And sEncImgFileName.Length = 0 Then
				Exit Sub
			End If
			
			' Stops when both the company key and the file name are missing, whatever userKey
			' holds.
			If companyKey = 0 And sEncImgFileName.Length = 0 Then
				Exit Sub
			End If
	
			If userKey = 0 then
				' we are gtting the parent image for a user
				sFileName = EndsWith(GetAppSetting("FileRoot"), "\") & CStr(companyKey) & "\backgroundImages\company\" & sEncImgFileName
			Else
				sFileName = EndsWith(GetAppSetting("FileRoot"), "\") & CStr(companyKey) & "\backgroundImages\user_" & CStr(userKey) & "\" & sEncImgFileName
			End If

			Dim inImg As FileInfo
			inImg = New FileInfo(sFileName)
			If inImg.Exists Then
				
				Response.WriteFile(sFileName)				
				Response.Flush()
				' Response.End stops the page once the file is flushed.
				Response.End()	
			End If		
		End Sub


	End Class
End Namespace
