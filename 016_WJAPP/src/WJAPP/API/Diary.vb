' Serves diary data read-only: a GET with a diaryKey query value is decrypted to a number, passed
' as ActivityKey to the production module's loadThread, and the returned thread table is sent back
' as a list under "diary", while POST, PUT and DELETE are refused.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class Diary
    Inherits WJAPP.API.APIBase

    Public Sub New(ByVal path As String)
        Me.path = path
    End Sub

    Public Overrides Sub getHandler()

        Dim incidentKey As Long = 0

        Try
            If request.QueryString.HasKeys Then
                'Diary Key
                If Not request.QueryString("diaryKey") Is Nothing Then
                    ' A missing or empty diaryKey leaves data unset.
                    If (request.QueryString("diaryKey") & "").Length > 0 Then
                        incidentKey = Decrypt(request.QueryString("diaryKey"))

                        data = getDiary(incidentKey)
                    End If
                End If
            Else

            End If
        Catch ex As Exception
            ' Any failure, such as a key that won't decrypt or a result without a thread table, is
            ' reported through appendError instead of being thrown.
            appendError("Unknown error: " & ex.Message)
        End Try
    End Sub

    Private Function getDiary(ByVal lDiaryKey) As ASObject
        Dim result As ASObject = New ASObject
        Dim request As GALTEVIO.Framework.RemoteObjectRequest = New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)
        Dim prd As WJAPP.Modules.Projects.Production = New WJAPP.Modules.Projects.Production(True)

        Dim results As ASObject
        Dim diaryAL As New ArrayList
        Dim diaBusiness As New WJAPP.Modules.Projects.Diary

        ' Clearing first means ActivityKey is the only parameter sent.
        request.clearParams()
        request.addParam("ActivityKey", lDiaryKey)
        results = prd.loadThread(request)

        diaryAL = getArrayListFromDataTable(results.Item("data").Item("thread"))
        result.Add("diary", diaryAL)

        Return result

    End Function

    Public Overrides Sub postHandler()
        ' Only GET is supported.
        responseInvalid()
    End Sub

    Public Overrides Sub putHandler()
        responseInvalid()
    End Sub

    Public Overrides Sub deleteHandler()
        responseInvalid()
    End Sub
End Class
End Namespace
