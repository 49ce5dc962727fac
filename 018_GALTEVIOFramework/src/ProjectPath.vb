''' <summary>
''' One parsed project location sent by the Mac WebDAV server: client, project number and folder
''' name, and the item path under them.
''' </summary>
Public Class ProjectPath
    Public clientID As String = ""
    Public projectNumber As String = ""
    Public projectFolderName As String = ""
    Public path As String = ""
End Class
