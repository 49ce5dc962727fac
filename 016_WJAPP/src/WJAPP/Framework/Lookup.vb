' Declares the state of a partial Lookup class built on RemoteObjectHandler: five folder flags,
' default prompt options, and request and session references.
Imports System.Web
Imports GALTEVIO.Framework

Namespace WJAPP.Framework
Partial Public Class Lookup

    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' All five flags start as False, the Boolean default.
    ''' </summary>
    Protected useCompanyFolders, useContactFolders, useOppFolders, useLeadFolders, useActivityFolders As Boolean

    Dim promptEmpty As Boolean = True
    Dim promptAll As Boolean = False
    Dim promptAllText As String = "All"
    Dim promptAllID As String = "All"
    ''' <summary>
    ''' The "All" value of -1 and the blank value of 0 keep the two prompts distinct as numbers.
    ''' </summary>
    Dim promptAllValue As Long = -1
    Dim promptBlank As Boolean = False
    Dim promptBlankText As String = "Is Blank"
    Dim promptBlankValue As Long = 0

    Dim ro As GALTEVIO.Framework.RemoteObjectRequest
    Dim s As GALTEVIO.Framework.AppSession

End Class
End Namespace
