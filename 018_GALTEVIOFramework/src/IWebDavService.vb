''' <summary>
''' Returns security rows as a DataTable for a user, project and path, and updates or deletes the
''' security path.
''' </summary>
Public Interface IWebDavService
  Function getSecurity(ByVal userKey As Long, ByVal projectNumber As String, ByVal path As String, Optional ByVal nullPath As Boolean = False) As DataTable
  Sub updateSecurityPath()
  Sub deleteSecurityPath()

End Interface
