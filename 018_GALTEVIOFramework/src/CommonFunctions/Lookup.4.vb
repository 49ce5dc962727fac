' Builds and runs the office lookup query for the remote lookup service. Request parameters and
' shared state (companyKey, userKey, dbSafeUpperValue, validateInput) choose between three query
' shapes. When restrictToGLCompany is true, offices come through tGLCompanyAccess. Otherwise they
' come straight from tOffice. The shared sql field must be filled before execQuery, whose result
' setResponse returns.
Imports System.Data.SqlClient

Imports GALTEVIO.Framework.Common
Imports GALTEVIO.Framework.Database

Namespace CommonFunctions

	Partial Public Class Lookup
		Inherits RemoteObjectHandler

		Public Function office(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			' If the request fails initialisation, the prepared response is returned and no query
			' is built.
			If Not initRequest(request, True, False) Then Return response

			' Missing parameters default to the "reports" mode, all offices rather than active
			' only, and GL company key 0.
			Dim searchMode As String = u.OverrideBlank(parms("searchMode"),
													   "reports")
			Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"),
														False, "")
			Dim glCompanyKey As Long = u.OverrideBlank(parms("glCompanyKey"),
													   0L, "")

			sql = ""
			If restrictToGLCompany() Then
				Select Case searchMode
					Case "reports"
						' Reports mode also requires a tUserGLCompanyAccess row for the current
						' user. DISTINCT collapses offices reached through several GL companies.
						' FormattedName turns OfficeName "Main" with OfficeID "01" into "Main-01",
						' and gives just "Main" when the ID is blank.
						sql += "select distinct o.*,
									CASE 
										WHEN ISNULL(o.OfficeID, '') <> '' THEN ISNULL(o.OfficeName, '') + '-' + ISNULL(o.OfficeID, '') 
										ELSE ISNULL(o.OfficeName, '')
									END AS FormattedName 
								from tOffice o (nolock) 
								inner join tGLCompanyAccess glca (nolock) on o.OfficeKey = glca.EntityKey and glca.Entity = 'tOffice' 
								inner join tUserGLCompanyAccess uglca (nolock) on glca.GLCompanyKey = uglca.GLCompanyKey 
								Where o.CompanyKey = " & companyKey & "
								and uglca.UserKey = " & userKey & "
								"
						' A key of 0 keeps offices from every GL company the user can reach.
						If glCompanyKey > 0 Then
							sql += " and glca.GLCompanyKey = " & glCompanyKey & "
									"
						End If


						If activeOnly Then
							sql += " AND o.Active = 1
									"
						End If

						If dbSafeUpperValue.Length > 0 Then
							' With validateInput the name must match exactly; otherwise any name
							' containing the text matches.
							If validateInput Then
								sql += " AND UPPER(o.OfficeName) = '" & dbSafeUpperValue & "' 
									"
							Else
								sql += " AND UPPER(o.OfficeName) like '%" & dbSafeUpperValue & "%' 
									"
							End If
						End If

						sql += " order by o.OfficeID, o.OfficeName
							   "
					' Other modes skip the user check and always filter by glCompanyKey, so the
					' default 0 only returns offices linked to GL company 0.
					Case Else
						sql += "select distinct o.*,
									CASE 
										WHEN ISNULL(o.OfficeID, '') <> '' THEN ISNULL(o.OfficeName, '') + '-' + ISNULL(o.OfficeID, '') 
										ELSE ISNULL(o.OfficeName, '')
									END AS FormattedName 
								from tOffice o (nolock) 
								inner join tGLCompanyAccess glca (nolock) on o.OfficeKey = glca.EntityKey and glca.Entity = 'tOffice' 
								Where o.CompanyKey = " & companyKey & "
								and glca.GLCompanyKey = " & glCompanyKey & "
								"

						If activeOnly Then
							sql += " AND o.Active = 1
									"
						End If

						If dbSafeUpperValue.Length > 0 Then
							If validateInput Then
								sql += " AND UPPER(o.OfficeName) = '" & dbSafeUpperValue & "' 
									"
							Else
								sql += " AND UPPER(o.OfficeName) like '%" & dbSafeUpperValue & "%' 
									"
							End If
						End If

						sql += " order by o.OfficeID, o.OfficeName
							   "
				End Select
			Else
				sql += "select *,
							CASE 
								WHEN ISNULL(OfficeID, '') <> '' THEN ISNULL(OfficeName, '') + '-' + ISNULL(OfficeID, '') 
								ELSE ISNULL(OfficeName, '')
							END AS FormattedName 
						from tOffice (nolock) 
						Where CompanyKey = " & companyKey & "
						"

				If activeOnly Then
					sql += " AND Active = 1
							"
				End If

				' An exact match needs both validateInput and non-empty text; every other case
				' falls back to LIKE.
				If validateInput AndAlso dbSafeUpperValue.Length > 0 Then
					sql += " AND UPPER(OfficeName) = '" & dbSafeUpperValue & "' 
							"
				Else
					sql += " AND UPPER(OfficeName) like '%" & dbSafeUpperValue & "%' 
							"
				End If

				sql += " order by OfficeID, OfficeName
						"
			End If

			execQuery()

			Return setResponse()
		End Function

	End Class

End Namespace
