' Serves team and team-membership data through APIBase, with one handler override each for delete,
' get, post and put. Reads fill a RemoteObjectRequest with parameters, pass it to the admin Team
' module, and cut the returned table down to a column set chosen from the query string. Writes
' send each posted row, mapped by addTeamFields, through an EDI importer built for team imports.
' Keys go out encrypted and incoming teamKey and userKey values are decrypted before use. Results
' and failures go through the base class's appendSuccess, appendError and errors, sharing parms,
' data, gridKey and the company and user keys with it.
Imports System.IO
Imports System.Web
Imports com.TheSilentGroup
Imports GALTEVIO.Framework.units
Imports GALTEVIO.Framework

Namespace WJAPP.API
    Public Class Teams
        Inherits APIBase


        ''' <summary>
        ''' The path is kept for getHandler, which splits it on slashes.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub
        ''' <summary>
        ''' Nothing is deleted unless the AllowAPIDeletes setting yields True; otherwise the request
        ''' is answered with responseInvalid.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            Dim bAllowDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
            If bAllowDelete = False Then
                responseInvalid()
            Else
                Dim t As New WJAPP.Modules.Admin.Team
                Dim m As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)
                Dim ret As New Fluorine.ASObject
                Try

                    ' A delete needs a non-empty teamKey; a missing query string, a missing key or
                    ' an empty value each add -504 to errors and skip deleteTeam.
                    If request.QueryString.HasKeys Then
                        If request.QueryString("teamKey") IsNot Nothing Then
                            If request.QueryString("teamKey").Length > 0 Then
                                m.clearParams()
                                m.addParam("TeamKey", Decrypt(request.QueryString("teamKey")))
                                t.deleteTeam(m)

                                ret.Add("message", "Team Deleted.")

                                appendSuccess(ret)
                            Else
                                errors.Add("-504")
                            End If

                        Else
                            errors.Add("-504")
                        End If

                    Else
                        errors.Add("-504")
                    End If
                Catch ex As Exception
                    ' Any exception from decryption or deleteTeam is reported as a 500 with its
                    ' message instead of escaping the handler.
                    appendError("Unknown error: " & ex.Message, "", 500L, Nothing)
                Finally
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Picks one lookup from the first recognised query key in the order teamKey, email,
        ''' userKey, userId, and falls back to the company-wide list when there is none. For
        ''' example, ?email=x returns TeamKey, TeamName, UserName, Active and Email, ?teamKey=x
        ''' returns TeamKey and UserID, and ?foo=1 or no query returns the list with TeamKey and
        ''' UserID.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim m As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)
            Dim path_parts() = u.OverrideBlank(path).Split("/")
            Dim teamKey As Long = 0I

            Dim t As New WJAPP.Modules.Admin.Team
            Dim teams As New DataTable
            Dim retTeams As New DataTable

            Dim retData As New Fluorine.ASObject
            Dim cols() As String = {"TeamKey", "UserID"}
            Try
                If request.QueryString.HasKeys Then
                    ' Any query string switches to these columns, except a teamKey lookup or one with
                    ' no recognised key, which narrow back to TeamKey and UserID.
                    cols = {"TeamKey", "TeamName", "UserName", "Active", "Email"}
                    If request.QueryString("teamKey") IsNot Nothing Then
                        If request.QueryString("teamKey").Length > 0 Then
                            cols = {"TeamKey", "UserID"}
                            ' The teamKey arrives encrypted and is decrypted before being sent as
                            ' both TeamKey and the Long local.
                            teamKey = Decrypt(request.QueryString("teamKey"))
                            m.clearParams()
                            m.addParam("Entity", "TeamKey")
                            m.addParam("TeamKey", teamKey)
                            m.addParam("CompanyKey", companyKey)
                            retData = t.getTeamUserData(m)

                        Else
                            errors.Add("-504")
                        End If
                    ElseIf request.QueryString("email") IsNot Nothing Then
                        If request.QueryString("email").Length > 0 Then

                            m.clearParams()
                            m.addParam("Entity", "Email")
                            ' Unlike userKey, email and userId are passed through as given, with
                            ' no decryption.
                            m.addParam("EntityKey", u.OverrideBlank(request.QueryString("email")))
                            retData = t.getTeamUserData(m)


                        Else
                            errors.Add("-504")
                        End If
                    ElseIf request.QueryString("userKey") IsNot Nothing Then

                        If request.QueryString("userKey").Length > 0 Then
                            Dim iUserKey As String = Decrypt(u.OverrideBlank(request.QueryString("userKey")))
                            m.clearParams()
                            m.addParam("Entity", "UserKey")
                            m.addParam("EntityKey", iUserKey)
                            retData = t.getTeamUserData(m)

                        Else
                            errors.Add("-504")
                        End If
                    ElseIf request.QueryString("userId") IsNot Nothing Then

                        If request.QueryString("userId").Length > 0 Then
                            m.clearParams()
                            m.addParam("Entity", "UserId")
                            m.addParam("EntityKey", u.OverrideBlank(request.QueryString("userId")))
                            retData = t.getTeamUserData(m)

                        Else
                            errors.Add("-504")
                        End If
                    Else
                        cols = {"TeamKey", "UserID"}
                        m.clearParams()
                        m.addParam("CompanyKey", companyKey)
                        retData = t.getTeamUserList(m)
                    End If
                Else
                    m.clearParams()
                    m.addParam("CompanyKey", companyKey)
                    retData = t.getTeamUserList(m)

                End If
                ' The module's result must carry a table under data, then table. ToTable with
                ' False keeps duplicate rows and keeps only the chosen columns, in their order. A
                ' missing column throws and ends in the 500 handler below.
                teams = retData("data")("table")
                Dim dv As New DataView(teams)
                retTeams = dv.ToTable(False, cols)

                ' When isZap resolves to 1, the rows are wrapped in a one-element list, so team
                ' holds a list containing the row list rather than the rows themselves.
                If u.OverrideBlank(request.QueryString("isZap"), 0L, "") = 1 Then
                    Dim zapArray As New ArrayList
                    zapArray.Add(getArrayListFromDataTable(retTeams, Nothing, Nothing))
                    data.Add("team", zapArray)
                Else
                    data.Add("team", getArrayListFromDataTable(retTeams, Nothing, Nothing))
                End If


            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, "", 500L, Nothing)
            Finally
            End Try
        End Sub
        ''' <summary>
        ''' Posted rows arrive in parms("array"). A batch of 101 or more rows is refused as a whole
        ''' with TOO_MANY_REQUESTS, an empty batch with BAD_REQUEST, and 1 to 100 rows are processed
        ''' one at a time.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim edi As WJAPP.Framework.EDI = New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Teams, companyKey, userKey)

            Dim data As New Fluorine.ASObject
            Dim retData As New Fluorine.ASObject
            Dim objRow As New Fluorine.ASObject
            If parms("array").Length > 100 Then
                data.Clear()
                ' CInt turns the string into the integer code -500 passed to responseErrors.
                data.Add("error", responseErrors(CInt("-500"), "teams", Nothing))
                appendError(data)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            ElseIf parms("array").Length = 0 Then
                data.Clear()
                data.Add("error", responseErrors(CInt("-501"), "teams", Nothing))
                appendError(data)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Else
                For Each row In parms("array")


                    ' Fresh objects for each row keep one row's fields and results from leaking
                    ' into the next.
                    data = New Fluorine.ASObject
                    retData = New Fluorine.ASObject
                    objRow = New Fluorine.ASObject
                    addTeamFields(objRow, row)
                    ' ProcessData does the actual insert or validation; its result may carry
                    ' TeamKey, errors or both.
                    retData = edi.ProcessData(objRow, False)
                    If retData.ContainsKey("TeamKey") Then
                        data.Add("teamKey", Encrypt(retData("TeamKey")))
                    End If
                    If retData.ContainsKey("errors") Then
                        Dim errData As New Fluorine.ASObject
                        ' gridKey is set from the row before responseErrors builds the error; rows
                        ' with a blank gridKey leave whatever value gridKey already had.
                        If u.OverrideBlank(row("gridKey")).Length > 0 Then
                            gridKey = row("gridKey")
                        End If


                        errData.Add("error", responseErrors(retData, "teams", APIBase.StatusCodes.BAD_REQUEST))

                        appendError(errData)
                    Else
                        ' On success the original posted row is echoed back alongside the
                        ' encrypted teamKey. On error the key gathered in data is not sent.
                        data.Add("data", row)
                        appendSuccess(data)
                    End If
                Next
            End If


        End Sub
        ''' <summary>
        ''' Follows the same batch limits and per-row flow as postHandler, except for the team-name
        ''' check below.
        ''' </summary>
        Public Overrides Sub putHandler()

            Dim edi As WJAPP.Framework.EDI = New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Teams, companyKey, userKey)

            Dim data As New Fluorine.ASObject
            Dim retData As New Fluorine.ASObject
            Dim objRow As New Fluorine.ASObject
            If parms("array").Length > 100 Then
                data.Clear()
                data.Add("error", responseErrors(CInt("-500"), "teams", Nothing))
                appendError(data)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            ElseIf parms("array").Length = 0 Then
                data.Clear()
                data.Add("error", responseErrors(CInt("-501"), "teams", Nothing))
                appendError(data)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Else
                For Each row In parms("array")
                    data = New Fluorine.ASObject
                    retData = New Fluorine.ASObject
                    objRow = New Fluorine.ASObject

                    ' When a teamName is supplied and the name check does not return a positive
                    ' value, the row is given a teamKey of -1 before its fields are copied and
                    ' passed to ProcessData.
                    If Not IsNothing(row("teamName")) Then
                        If Not ag.ValidTeamName(Me.companyKey, row("teamName"), -1L) > 0 Then
                            objRow("teamKey") = -1
                        End If
                    End If

                    addTeamFields(objRow, row)
                    retData = edi.ProcessData(objRow, False)

                    If retData.ContainsKey("TeamKey") Then
                        data.Add("teamKey", Encrypt(retData("TeamKey")))
                    End If


                    If retData.ContainsKey("errors") Then
                        Dim errData As New Fluorine.ASObject
                        If u.OverrideBlank(row("gridKey")).Length > 0 Then
                            gridKey = row("gridKey")
                        End If
                        errData.Add("error", responseErrors(retData, "teams", APIBase.StatusCodes.BAD_REQUEST))

                        appendError(errData)
                    Else

                        data.Add("data", row)

                        appendSuccess(data)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Copies request fields into the import row under the importer's names and records
        ''' isImport. Both userID and userKey feed the same UserKey field, the second call passing
        ''' True.
        ''' </summary>
        Private Sub addTeamFields(dest As Fluorine.ASObject, src As Object)
            dest("isImport") = Me.isImport

            addField(dest, src, "TeamName", "teamName", False, Nothing)
            addField(dest, src, "UserKey", "userID", False, Nothing)
            addField(dest, src, "UserKey", "userKey", True, Nothing)

        End Sub
    End Class
End Namespace
