' Returns the text of a file under the site's api folder as polling data. The last segment of the
' request path names the file, and the text is handed to the base class through pollingData and
' isPolling.
Imports System.Web
Imports System.IO
Namespace WJAPP.API
	Public Class PollingX
		Inherits APIBase

		Public Sub New(path As String)
			Me.path = path
		End Sub

		Public Overrides Sub getHandler()
			Dim method As String = ""
			Try
				Dim ctrlIDList As Array = u.OverrideBlank(path).Split("/")
				Dim token As String = ""
				Dim pollingDataFromFile As String

				Dim basedir As String = HttpContext.Current.Server.MapPath("~")
				method = path.Substring(path.LastIndexOf("/") + 1)
				Dim apiDir As String = System.IO.Path.GetFullPath(basedir & "\api\")
				Dim filePath As String = System.IO.Path.GetFullPath(apiDir & method)
				If Not filePath.StartsWith(apiDir, StringComparison.OrdinalIgnoreCase) Then
					Throw New FileNotFoundException("Could not find file '" & method & "'.")
				End If
				Using reader As New StreamReader(filePath)
					pollingDataFromFile = reader.ReadToEnd
				End Using
				pollingData = pollingDataFromFile
				isPolling = True
			Catch ex As Exception
				' Only a missing file records a 400 error. Every failure is then rethrown as a new
				' plain Exception, which drops the original.
				If ex.Message.Contains("Could not find file") Then
					appendError("invalid request for " & method, "", 400)
				End If

				Throw New Exception
			End Try
		End Sub

		Public Overrides Sub postHandler()
		End Sub

		Public Overrides Sub putHandler()
		End Sub

		Public Overrides Sub deleteHandler()
		End Sub
	End Class
End Namespace
