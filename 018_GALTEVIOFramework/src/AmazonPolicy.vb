' Holds a policy string and its signature as two public fields.
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Public Class AmazonPolicy
    Public signature As String = "" : Public policy As String = ""
End Class
