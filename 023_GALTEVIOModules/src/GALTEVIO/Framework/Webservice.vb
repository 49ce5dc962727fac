' Base web service that gives each derived service its own new DAL, DBSession and Functions
' instances as protected fields.
Imports GALTEVIO.Modules
Imports Microsoft.VisualBasic
Imports System.Web.Services

Namespace Global.GALTEVIO.Framework
Public Class Webservice
  Inherits System.Web.Services.WebService

  Protected d As New GALTEVIO.Framework.DAL
  Protected s As New GALTEVIO.Framework.DBSession
  Protected f As New GALTEVIO.Framework.Functions

End Class
End Namespace
