' Provides the project staff rate endpoint. GET lists the users assigned to one project together
' with their rate data. PUT updates rates for a batch of user and project pairs. GET finds the
' project either by an encrypted key or by project number, reads the team data from the Projects
' Setup module and removes personal columns from the result. PUT resolves each row's userName and
' projectNumber to keys and looks up the existing assignment. It then stores the resolved keys
' back onto the request row and hands the mapped fields to the EDI importer.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    Public Class ProjectStaffRates
        Inherits APIBase

        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()

        End Sub

        Public Overrides Sub getHandler()
            Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)
            Dim pathPieces As Array = u.OverrideBlank(path).Split("/"c)
            Dim projectKey As Long = 0
            Dim projectNumber As String = String.Empty
            Dim ps As New Modules.Projects.Setup(True)
            Dim staffRatesTable As New DataTable
            Dim key As String
            Try
                If request.QueryString.HasKeys Then
                    ' The encrypted key takes precedence: projectNumber is checked only when key
                    ' is absent, and an empty key records -2 without falling back to
                    ' projectNumber.
                    If request.QueryString("key") IsNot Nothing Then
                        If request.QueryString("key").Length > 0 Then
                            key = request.QueryString("key")
                            projectKey = Decrypt(key)
                            ro.clearParams()
                            ro.addParam("projectKey", projectKey)
                            Dim projectResponse = ps.getTeamData(ro)
                            staffRatesTable = projectResponse("data")("projectAssignedUsers")
                        Else
                            addError("-2", "projects")
                        End If
                    Else
                        If request.QueryString("projectNumber") IsNot Nothing Then
                            If request.QueryString("projectNumber").Length > 0 Then
                                projectNumber = request.QueryString("projectNumber").ToString
                                ' The project number is resolved to a key for this company before
                                ' the same team-data call used on the key path.
                                projectKey = ag.ValidProjectNumber(companyKey, projectNumber, 0)
                                ro.clearParams()
                                ro.addParam("projectKey", projectKey)
                                Dim dictTmp As ASObject = ps.getTeamData(ro)
                                staffRatesTable = dictTmp("data")("projectAssignedUsers")
                            Else
                                addError("-7", "projects")
                            End If
                        Else
                            addError("-6", "projects")
                        End If
                    End If
                Else
                    ' With no query keys at all, error -6 is recorded, the same as when neither
                    ' key nor projectNumber is supplied.
                    addError("-6", "projects")
                End If
                ' A table with no columns is still the empty one created above, so nothing is
                ' added to data.
                If staffRatesTable.Columns.Count > 0 Then
                ' Names, user ID and email are removed from the output;
                ' DataColumnCollection.Remove throws if a column is absent, which surfaces as the
                ' generic 500 below.
                staffRatesTable.Columns.Remove("firstName")
                staffRatesTable.Columns.Remove("lastName")
                staffRatesTable.Columns.Remove("userID")
                staffRatesTable.Columns.Remove("email")
                ' With isZap=1 the row list is nested inside a single-element array, giving
                ' [[r1,r2]] instead of [r1,r2].
                If u.OverrideBlank(request.QueryString("isZap"), 0L) = 1 Then
                    Dim jsonArray As New ArrayList
                    jsonArray.Add(getArrayListFromDataTable(staffRatesTable))
                    data.Add("projectStaffRates", jsonArray)
                Else
                    data.Add("projectStaffRates", getArrayListFromDataTable(staffRatesTable))
                End If
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, "", 500)
            Finally

            End Try
        End Sub

        Public Overrides Sub postHandler()

        End Sub

        Public Overrides Sub putHandler()
            Dim ed As New Framework.EDI(Framework.EDI.ImportType.ProjectStaffRates, companyKey, userKey)
            Dim response As New ASObject
            Dim responseData As New ASObject
            Dim responseDataTmp As New ASObject
            ' More than 100 rows gives -500 and an empty array gives -501, both with status 400,
            ' and no row is processed.
            If parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", responseErrors(-500, "projectstaffrates"))
                appendError(response)
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            ElseIf parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", responseErrors(-501, "projectstaffrates"))
                appendError(response)
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Else
                For Each projectStaffRateRequest In parms("array")
                    response = New ASObject
                    responseDataTmp = New ASObject
                    responseData = New ASObject
                    Dim projectKey As Integer = 0
                    ' This local userKey hides the class field for the rest of the loop body; the
                    ' importer was already built with the caller's key above.
                    Dim userKey As Integer = 0

                    ' A blank userName is rejected with -5 and the row is echoed back, then the
                    ' loop moves to the next row.
                    If u.OverrideBlank(projectStaffRateRequest("userName"), "") <> "" Then
                        userKey = ag.validUser(companyKey, projectStaffRateRequest("userName"))
                    Else
                        Dim error_response As New ASObject
                        error_response.Clear()
                        error_response.Add("error", responseErrors(-5, "projectstaffrates"))
                        error_response.Add("data", projectStaffRateRequest)
                        appendError(error_response)
                        Continue For
                    End If

                    ' A blank projectNumber is rejected with -7 in the same way, before any lookup
                    ' runs.
                    If u.OverrideBlank(projectStaffRateRequest("projectNumber"), "") <> "" Then
                        projectKey = ag.ValidProjectNumber(companyKey, projectStaffRateRequest("projectNumber"), -1)
                    Else
                        Dim error_response As New ASObject
                        error_response.Clear()
                        error_response.Add("error", responseErrors(-7, "projectstaffrates"))
                        error_response.Add("data", projectStaffRateRequest)
                        appendError(error_response)
                        Continue For
                    End If
                    ' The assignment for this project and user is read so that its AssignmentKey
                    ' can be passed to the importer.
                    Dim dsAPU = ag.GetAssignedProjectUser(projectKey, userKey)
                    Dim drAPU = u.getASObjectFromDataRow(dsAPU)
                    ' The resolved keys are written onto the caller's own row, so a success entry
                    ' echoes them along with the original fields.
                    projectStaffRateRequest("projectKey") = projectKey
                    setProjectResponseKey(projectStaffRateRequest, projectKey)
                    projectStaffRateRequest("userKey") = userKey
                    projectStaffRateRequest("assignmentKey") = drAPU("AssignmentKey")

                    addProjectStaffRatesFields(responseData, projectStaffRateRequest)

                    responseDataTmp = ed.ProcessData(responseData, True)

                    If responseDataTmp.ContainsKey("errors") Then
                        Dim error_response As New ASObject
                        ' A non-blank gridKey is kept on the instance while this row's error entry
                        ' is built, and it is not reset for later rows.
                        If u.OverrideBlank(projectStaffRateRequest("gridKey")).Length > 0 Then
                            Me.gridKey = projectStaffRateRequest("gridKey")
                        End If
                        error_response.Add("error", responseErrors(responseDataTmp, "projectStatusCodes", APIBase.StatusCodes.BAD_REQUEST))
                        appendError(error_response)
                    Else
                        ' A successful row echoes the updated request object, including the keys
                        ' filled in above.
                        response.Add("data", projectStaffRateRequest)
                        appendSuccess(response)
                    End If

                Next
            End If
        End Sub

        Private Sub addProjectStaffRatesFields(dest As ASObject, src As Object)
            ' Only the names, the hourly rate and AssignmentKey reach the importer; the projectKey
            ' and userKey placed on the row are not copied.
            dest("isImport") = Me.isImport
            addField(dest, src, "ProjectNumber", "projectNumber")
            addField(dest, src, "UserName", "userName")
            addField(dest, src, "HourlyRate", "hourlyRate")
            addField(dest, src, "AssignmentKey", "assignmentKey")
        End Sub
    End Class
End Namespace
