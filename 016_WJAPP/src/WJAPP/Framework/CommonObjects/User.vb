' Returns a single table of people or contacts for a diary-style picker, chosen by the request's
' type. The three project types call stored procedures keyed by ProjectKey, while "contacts"
' searches by the current company and user.
Imports com.TheSilentGroup.Fluorine

Imports WJAPI.Framework

Namespace WJAPP.Framework.CommonObjects

    Public Class User
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        Public Function loadEmailsByProject(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, True) Then
                Return response
            Else

                ' The type is lowercased, so matching ignores case. An unmatched type adds no
                ' table but still returns a response.
                Select Case parms("type").ToString.ToLower
                    Case "team"
                        d.RemoveParameters(False)
                        ' A missing ProjectKey falls back to 0 and is passed as a number
                        ' parameter.
                        d.AddParameter("@ProjectKey", OverrideBlank(parms("ProjectKey"), 0, ""), 0, ParameterValue.Number)
                        addTable(d.ExecuteDataTable("sptActivityGetDiaryTeam"), "table", "")
                    Case "staff"
                        d.RemoveParameters(False)
                        d.AddParameter("@ProjectKey", OverrideBlank(parms("ProjectKey"), 0, ""), 0, ParameterValue.Number)
                        addTable(d.ExecuteDataTable("sptActivityGetDiaryEmployees"), "table", "")
                    Case "clientcontact", "client contacts"
                        d.RemoveParameters(False)
                        d.AddParameter("@ProjectKey", OverrideBlank(parms("ProjectKey"), 0, ""), 0, ParameterValue.Number)
                        addTable(d.ExecuteDataTable("sptActivityGetDiaryClient"), "table", "")
                    Case "contacts"
                        d.RemoveParameters(False)
                        ' This branch ignores ProjectKey and passes an empty search term.
                        d.AddParameter("@CompanyKey", companyKey, 0, ParameterValue.Number)
                        d.AddParameter("@UserKey", userKey, 0, ParameterValue.Number)
                        d.AddParameter("@SearchTerm", "", 0, ParameterValue.Number)
                        addTable(d.ExecuteDataTable("sptUserContactSearch"), "table", "")
                End Select

                Return setResponse
            End If
        End Function

    End Class

End Namespace
