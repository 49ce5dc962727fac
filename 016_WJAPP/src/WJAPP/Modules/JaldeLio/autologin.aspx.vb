' Sends an authenticated admin user to a hosted customer server, signed in there as a hosted user.
' The cookie "a" is parsed into the user and company keys, and the user must be active. The page
' then loads either a company, chosen by the companyKey query value, or a company contact, chosen
' by CompanyContactKey. A legacy auth token is issued for the company path only when the query
' ticket matches the company's HostedKey, and for the contact path only after an access check on
' the contact's company. With a token, the stored server address is split into host and relative
' path, and the page redirects to either a platinum handoff URL or demologin.aspx on the primary
' or secondary server.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.JaldeLio

	Public Class autologin
		Inherits WJAPP.Framework.MobilePage

		Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
			' The null-conditional access yields Nothing when the cookie is absent, and the
			' response then ends with no body.
			Dim sAuth As String = Request.Cookies("a")?.Value
			If sAuth Is Nothing Then Response.[End]() : Exit Sub
			' CBool accepts "true", "false" and numeric text; other text throws, and no Try
			' surrounds it.
			Dim useHandoff As Boolean = Not String.IsNullOrEmpty(Request.QueryString("plat")) AndAlso CBool(Request.QueryString("plat"))
			If Not u.parseAuth(sAuth, userKey, companyKey, False, Nothing) Then Me.appendError("Invalid Authentication", "", 0L, "") : Response.[End]() : Exit Sub
			Dim desk As New WJAPP.Framework.Desktop
			Dim userInfo As ASObject = desk.checkUserActive(userKey, companyKey, False, False)
			If Not u.OverrideBlank(userInfo("Active"), False, "") Then Me.appendError("Invalid Authentication", "", 0L, "") : Response.[End]() : Exit Sub
			Dim companyContactKey As Long = u.OverrideBlank(Request.QueryString("CompanyContactKey"), 0L, "")
			Dim individual As DataRow
			Dim hostedUserKey As Long
			Dim issueKey As Long = u.OverrideBlank(Request.QueryString("issueKey"), 0L, "")
			Dim BUname As String = u.OverrideBlank(Request.QueryString("buName"), "")
			Dim authToken As String = ""
			Dim link As String = ""
			Dim sPort As String = ""

			' With no CompanyContactKey, the target is a company and the hosted user comes from a
			' signed ticket; otherwise the target is a contact whose row supplies the hosted user.
			If companyContactKey = 0 Then
				' This local shadows the page-level companyKey, so the company comes from the
				' query string and not from the signed-in company.
				Dim companyKey As Long = u.OverrideNull(Request.QueryString("companyKey"), 0L)
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				individual = d.ExecuteDataRow("sptCompanyGet")
				Dim authTicket As GALTEVIO.Framework.AuthTicket.Claims = Nothing
				' Four conditions apply: the company row exists; the query ticket parses for
				' "adminlink"; its legacy format is not "v1-4"; and its CompanyKey equals the
				' row's HostedKey, where a null HostedKey counts as 0.
				If d.Populated AndAlso u.parseAuthTicket(Request.QueryString("a"), authTicket, True, "adminlink") AndAlso authTicket.LegacyFormat <> "v1-4" AndAlso authTicket.CompanyKey = u.OverrideNull(individual("HostedKey"), 0L) Then
					hostedUserKey = authTicket.UserKey
					authToken = u.getLegacyAuthToken(hostedUserKey, individual("HostedKey"), 1L, "")
				Else
					authToken = ""
				End If
			Else
				d.RemoveParameters(False)
				d.AddParameter("@CompanyContactKey", companyContactKey, 0, 0)
				individual = d.ExecuteDataRow("sptCompanyContactGet")
				'Validate company contact's company key for access
				If d.Populated Then
					hostedUserKey = u.OverrideBlank(individual("HostedUserKey"), 0L, "")
					' This exact pair of user key and company key is refused before the general
					' access check runs.
					If userKey = 62 And individual("CompanyKey") = 999 Then Response.Write("You are not allowed to access this company") : Exit Sub
					' Access is checked against tCompany for the contact's company, using the
					' signed-in user and company keys.
					If Not New GALTEVIO.Framework.RemoteObjectHandler(companyKey, userKey).checkAccess("tCompany", u.OverrideNull(individual("CompanyKey"), 0L), "", True, False, False, "") Then Response.Write("You are not allowed to access this company") : Exit Sub
					authToken = u.getLegacyAuthToken(u.OverrideBlank(individual("HostedUserKey"), 0L, ""), individual("HostedKey"), 1L, "")
				Else
					authToken = ""
				End If
			End If

			' Without a token, the page ends with an empty response and no redirect.
			If authToken.Length > 0 Then
				If IsDBNull(individual("ServerAddress")) Then Response.Write("No Server Specified") : Exit Sub
				Dim relativeLocation As String = ""
				Dim serverAddress As String = individual("ServerAddress").ToString
				Dim secondaryRelativeLocation As String = ""
				Dim secondaryServer As String = ""
				'check for relativeLocation within server field
				If serverAddress.Contains("/") Then
					Dim location() As String = serverAddress.Split("/"c)
					relativeLocation = u.EndsWith(serverAddress.Replace(location(0), ""), "/")
					If relativeLocation.StartsWith("/") Then relativeLocation = relativeLocation.Substring(1)
					serverAddress = location(0)
				End If

				'check for servers field
				If u.OverrideBlank(Request.QueryString("SecServer"), 0L, "") <> 0 Then
					secondaryServer = individual("SecondaryAddress").ToString
					If secondaryServer.Contains("/") Then
						Dim location2() As String = secondaryServer.Split("/"c)
						secondaryRelativeLocation = u.EndsWith(secondaryServer.Replace(location2(0), ""), "/")
						If secondaryRelativeLocation.StartsWith("/") Then secondaryRelativeLocation = secondaryRelativeLocation.Substring(1)
						secondaryServer = location2(0)
					End If
				End If

				If useHandoff Then
					' The handoff receives only the host part, with any ":port" removed.
					Dim sHandoff As String = u.SiteAdminLoginHandoff(serverAddress.Split(":"c)(0), hostedUserKey, u.OverrideNull(individual("HostedKey"), 0L), issueKey.ToString, BUname)
					If u.OverrideNull(individual("UseSSL"), 0L) = 1 Then
						If u.OverrideBlank(individual("Port"), 0L, "") <> 443 Then sPort = ":" & individual("Port")
						link = "https://" & u.EndsWith(serverAddress & sPort, "/") & relativeLocation & "platinum?&isk=" & u.Encrypt(issueKey.ToString, True, False, False) & "&bum=" & u.Encrypt(BUname, True, False, False) & "&a=" & authToken & sHandoff
					Else
						If u.OverrideBlank(individual("Port"), 0L, "") <> 80 Then sPort = ":" & individual("Port")
						link = "http://" & u.EndsWith(serverAddress & sPort, "/") & relativeLocation & "platinum?&isk=" & u.Encrypt(issueKey.ToString, True, False, False) & "&bum=" & u.Encrypt(BUname, True, False, False) & "&a=" & authToken & sHandoff
					End If
				Else
					' Demologin links need a positive hostedUserKey; otherwise link stays empty.
					If u.OverrideNull(hostedUserKey, 0L) > 0 Then
						If u.OverrideNull(individual("UseSSL"), 0L) = 1 Then
							If u.OverrideBlank(Request.QueryString("SecServer"), 0L, "") = 0 Then
								If u.OverrideBlank(individual("Port"), 0L, "") <> 443 Then sPort = ":" & individual("Port")
								' Date carries the current UTC time in ticks.
								link = u.BuildLink("https://" & u.EndsWith(serverAddress & sPort, "/") & relativeLocation & "demologin.aspx", "UserKey=" & hostedUserKey & "&Date=" & Now.ToUniversalTime.Ticks, False)
							Else
								If u.OverrideBlank(individual("SecondaryPort"), 0L, "") <> 443 Then sPort = ":" & individual("SecondaryPort")
								' This link always puts SecondaryPort into the host and also
								' passes SecondaryUseSSL as a query value.
								link = u.BuildLink("https://" & u.EndsWith(secondaryServer & ":" & individual("SecondaryPort"), "/") & secondaryRelativeLocation & "demologin.aspx", "UserKey=" & hostedUserKey & "&UseSSL=" & individual("SecondaryUseSSL") & "&Date=" & Now.ToUniversalTime.Ticks, False)
							End If
						Else
							If u.OverrideBlank(Request.QueryString("SecServer"), 0L, "") = 0 Then
								If u.OverrideBlank(individual("Port"), 0L, "") <> 80 Then sPort = ":" & individual("Port")
								link = u.BuildLink("http://" & u.EndsWith(serverAddress & sPort, "/") & relativeLocation & "demologin.aspx", "UserKey=" & hostedUserKey & "&Date=" & Now.ToUniversalTime.Ticks, False)
							Else
								If u.OverrideBlank(individual("SecondaryPort"), 0L, "") <> 80 Then sPort = ":" & individual("SecondaryPort")
								link = u.BuildLink("http://" & u.EndsWith(secondaryServer & sPort, "/") & secondaryRelativeLocation & "demologin.aspx", "UserKey=" & hostedUserKey & "&Date=" & Now.ToUniversalTime.Ticks, False)
							End If
						End If
					End If
				End If
				Response.Redirect(link)
				Exit Sub
			End If
		End Sub
	End Class
End Namespace
