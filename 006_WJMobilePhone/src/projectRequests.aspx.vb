' Backs the mobile project request pages. Page_Load loads the session for each known page method,
' and approve also fetches the request through setData without sending JSON. setData passes the
' whole incoming request to ProjectRequest.getData and either sends the result or returns it
' serialized. getStatusText turns a numeric status into display text.
Imports WJMobile.Framework
Imports WJMobile.Common
Imports GALTEVIO.Framework.Controls
Imports System.Web
Imports GALTEVIO.Modules.Project
Imports GALTEVIO
Imports com.TheSilentGroup.Fluorine

Public Class projectRequests
    Inherits GALTEVIO.Framework.MobilePage

    Protected listID As String = "ProjectRequest"
    Protected customFieldDisplay As String
    Private ds As DataSet
    Private cf As CustomFields

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A failed initRequest ends handling here, with no method dispatched.
        If initRequest(True) = False Then Exit Sub

        Select Case methodName
            Case "searchPage"
                loadSession()
            Case "viewDetail"
                loadSession()
            Case "viewSpec"
                loadSession()
            Case "approve"
                loadSession()
                setData(False)
        End Select
    End Sub


    Protected Function getSetup() As String
        Dim rf As New reportFilter, oResponse As ASObject
        oResponse = rf.getInitList(userKey, listID)

        Return SerializeASObject(oResponse)
    End Function

    Protected Function setData(Optional ByVal sendJSON As Boolean = False)
        Dim pr As New GALTEVIO.Modules.Project.ProjectRequest()

        oResponse = pr.getData(oRequest)

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If
    End Function
    ''' <summary>
    ''' Maps statuses 1 to 4; any other value yields an empty string.
    ''' </summary>
    Protected Function getStatusText(ByVal StatusID As Integer) As String

        getStatusText = ""
        Select Case StatusID

            Case 1
                getStatusText = "Not Sent for Approval"
            Case 2
                getStatusText = "Sent for Approval"
            Case 3
                getStatusText = "Rejected"
            Case 4
                getStatusText = "Approved"
        End Select


    End Function
    Protected Function getSpecDetails() As String
        Dim pk As Long = u.OverrideBlank(parms("key"), 0L, "")
        Return ""
    End Function
End Class
