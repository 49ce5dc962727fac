' Remote handlers for review approvals and project files, each returning early with the current
' response when initRequest fails. getData runs two procedures with one shared parameter set and
' returns their results as "header" and "items". getProjectFiles resolves a project key from a
' project number when no key is given, then returns the project's file list under "table".
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace DA

    Public Class DigitalAssets
        Inherits RemoteObjectHandler

        ' Get details about a review upload.
        Function getData(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim approvalKey As Long = u.OverrideBlank(parms("ApprovalKey"), 0, "")

            d.RemoveParameters()

            d.AddParameter("@ApprovalKey", approvalKey)
            d.AddParameter("@UserKey", userKey)

            ' Both procedures run with the same ApprovalKey and UserKey parameters, so they
            ' describe the same approval.
            addTable(d.ExecuteDataTable("sptApprovalGet"), "header")
            addTable(d.ExecuteDataTable("sptApprovalGetReply"), "items")

            Return setResponse()

        End Function

        ' Get files for an active project.
        Function getProjectFiles(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
            Dim projectNumber As String = u.OverrideBlank(parms("projectNumber"))
            Dim newUserKey As Long = u.OverrideBlank(parms("userKey"), userKey, "")
            Dim projectStatus As Integer = u.OverrideBlank(parms("projectActiveStatus"), 1, "")

            ' For a Long, comparing with Nothing means comparing with 0, so a missing key triggers
            ' a lookup by projectNumber and projectActiveStatus, whose default is 1.
            If projectKey = Nothing Then
                Dim func As New Functions
                projectKey = func.ValidProject(companyKey, projectNumber, userKey, projectStatus)
                If projectKey = Nothing Then
                    ' The error is recorded, but the file query still runs with a project key of
                    ' 0.
                    appendError("Invalid project", "row")
                End If
            End If

            d.RemoveParameters()

            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@UserKey", userKey)
            addTable(d.ExecuteDataTable("sptDAFileGetProjectList"), "table")

            setEndTime()
            Return response
        End Function

    End Class

End Namespace
