' Backs a user's own profile screen for a remote client. getData returns the user's record, read
' system messages and the company's lab list, plus whether an LDAPServer setting is present.
' update saves the profile fields and then applies lab selections whether or not the profile save
' reported an error. Lab choices live in the user's DBSession under "LAB_" plus the LabID:
' updateDORLEMEXLabs writes those keys and getLabs reads them back, so both must build the key the
' same way. generateUserToken issues a new private and public token pair for the caller or, with
' admin access, for another employee.
Imports GALTEVIO.Framework
Imports WJ.wjdb
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class MyInfoDORLEMEX
	Inherits RemoteObjectHandler


	Public Function getData(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim useLDAP As Boolean = True
		' The flag turns false only when the LDAPServer setting comes back as an empty string from
		' OverrideBlank.
		If OverrideBlank(GetAppSetting("LDAPServer")).Length = 0 Then
			useLDAP = False
		End If

		' Parameters are cleared before every stored procedure call so values from an earlier call
		' are not sent again.
		db.RemoveParameters()
		db.AddParameter("@UserKey", userKey)
		dt = db.ExecuteDataTable("sptUserGet")

		addTable(dt, "UserData")

        getSystemMessages()

        getLabs()

		response.Item("UseLDAP") = useLDAP

		Return setResponse()
	End Function

	Protected Sub getSystemMessages()
		db.RemoveParameters()
		db.AddParameter("@UserKey", userKey)
		Dim dv As DataView = db.ExecuteDataView("sptSystemMessageGetReadDORLEMEX")
		addTable(dv.Table, "SystemMessages")
	End Sub

    Protected Sub getLabs()
        ' A fresh session is loaded so the lab flags reflect what was last saved, not anything
        ' pending in memory.
        Dim userSession As New DBSession
        userSession.Load("user", userKey)

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        Dim dv As DataView = db.ExecuteDataView("sptLabGetCompanyList")
        If db.Populated Then
            For Each row In dv.Table.Rows
                ' A missing session key reads as 0, so only labs the user explicitly turned on get
                ' UserHasLab = 1.
                If userSession.Session("LAB_" & row("LabID"), 0) = 1 Then
                    row("UserHasLab") = 1
                End If
            Next
        End If

        ' Company activation takes precedence: HasLab = 1 gives "Activated For Company" whatever
        ' the user flag is, while HasLab = 0 with UserHasLab = 1 gives selected = 1 and "Activated
        ' For User".
        If db.Populated Then
            For Each row In dv.Table.Rows
                If row("HasLab") = 1 Then
                    row("selected") = 1
                    row("Activated") = "Activated For Company"
                Else
                    row("Activated") = "Not Activated"
                End If

                If row("UserHasLab") = 1 And row("HasLab") = 0 Then
                    row("selected") = 1
                    row("Activated") = "Activated For User"
                End If


            Next
        End If

        addTable(dv.Table, "DORLEMEXLabs")

    End Sub


    Public Function update(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		' Lab updates below run even when updateUser has appended an error.
		updateUser(parms("user"))

        updateDORLEMEXLabs(parms("labs"))

		Return response
	End Function

	''' <summary>
	''' The password format is checked before anything is written, so a rejected password stops the
	''' whole profile save.
	''' </summary>
	Public Function updateUser(ByVal user)
		Dim userFunctions = New Functions()
		Dim userSession As New DBSession
		userSession.Load("user", userKey)

		Dim newPassword As String = OverrideBlank(user("NewPassword"), "")
		Dim newEmailPassword As String = OverrideBlank(user("NewEmailPassword"), "")

		Dim newTimeZone As Long = user("TimeZoneIndex")
		Dim oldTimeZone As Long = user("OldTimeZoneIndex")

		Dim errMsg As String = ""
		If newPassword.Length > 0 Then
			If userFunctions.ValidatePasswordFormat(newPassword, user("UserID").ToString.Trim, userKey, errMsg) < 0 Then
				appendError(errMsg)
				Return response
			End If
		End If

		db.RemoveParameters()
		db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
		db.AddParameter("@FirstName", SqlDbType.VarChar, 100, DBValue(user("FirstName")))
		db.AddParameter("@LastName", SqlDbType.VarChar, 100, DBValue(user("LastName")))
		db.AddParameter("@Salutation", SqlDbType.VarChar, 10, DBValue(user("Salutation")))
		db.AddParameter("@Phone1", SqlDbType.VarChar, 50, DBValue(user("Phone1")))
		db.AddParameter("@Phone2", SqlDbType.VarChar, 50, DBValue(user("Phone2")))
		db.AddParameter("@Cell", SqlDbType.VarChar, 50, DBValue(user("Cell")))
		db.AddParameter("@Fax", SqlDbType.VarChar, 50, DBValue(user("Fax")))
		db.AddParameter("@Pager", SqlDbType.VarChar, 50, DBValue(user("Pager")))
		db.AddParameter("@Title", SqlDbType.VarChar, 50, DBValue(user("Title")))
		db.AddParameter("@Email", SqlDbType.VarChar, 100, DBValue(user("Email")))
		' Position and ContactMethod are always sent as null, whatever the client supplies.
		db.AddParameter("@Position", SqlDbType.VarChar, 50, DBNull.Value)
		db.AddParameter("@UserID", SqlDbType.VarChar, 100, DBValue(user("UserID").ToString.Trim))
		' Only a non-empty password is encrypted; an empty one goes through DBValue as it stands.
		If newPassword.Length > 0 Then
			newPassword = Encrypt(newPassword)
		End If
		db.AddParameter("@NewPassword", SqlDbType.VarChar, 500, DBValue(newPassword))
		db.AddParameter("@ContactMethod", DBNull.Value)
		db.AddParameter("@InOutStatus", SqlDbType.VarChar, 10, DBValue(user("InOutStatus")))
		db.AddParameter("@BackupApprover", SqlDbType.VarChar, 10, DBValue(user("BackupApprover")))
		db.AddParameter("@InOutNotes", SqlDbType.VarChar, 100, DBValue(user("InOutNotes")))
		db.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, DBValue(user("TimeZoneIndex")))
		db.AddParameter("@DefaultReminderTime", SqlDbType.Int, 16, user("DefaultReminderTime"))
		db.AddParameter("@SystemMessage", SqlDbType.TinyInt, 16, user("SystemMessage"))
		db.AddParameter("@SyncMLDirection", user("SyncMLDirection"))
		db.AddParameter("@CalendarReminder", user("CalendarReminder"))
		db.AddParameter("@DefaultCalendarColor", user("DefaultCalendarColor"))

		db.AddParameter("@EmailMailBox", user("EmailMailBox"))
		db.AddParameter("@EmailUserID", user("EmailUserID"))

		If newEmailPassword.Length > 0 Then
			newEmailPassword = Encrypt(newEmailPassword)
		End If
		db.AddParameter("@NewEmailPassword", newEmailPassword)

		db.ExecNonQuery("sptUserMyInfoUpdateDORLEMEX")
		''looking for negative return value on the stored proc- result in an error for the user
		If db.ReturnValue < 0 Then
			Select Case db.ReturnValue
				Case -1
					appendError("There is already a user with the same User ID")
				Case -2
					appendError("This password has already been used")
			End Select
		Else


			' Both time zone indexes come from the client, so calendar events shift only when the
			' client reports a change.
			If newTimeZone <> oldTimeZone Then
				userFunctions.ChangeTimeZoneCalendarEvents(userKey, oldTimeZone, newTimeZone)
			End If
			' A blank email leaves the cached LoggedEmail as it was.
			If OverrideBlank(user("Email"), "").Length > 0 Then
				userSession.SetValue("LoggedEmail", user("Email"), False)

			End If
			userSession.SetValue("LoggedTimeZoneIndex", newTimeZone, False)

			userSession.SetValue("LoggedDefaultReminderTime", user("DefaultReminderTime"), False)
			userSession.SetValue("AutoMaximize", user("AutoMaximize"), False)
			userSession.SetValue("CollapseSchedule", user("CollapseSchedule"), False)

			userSession.SetValue("ProjectDefaultSection", user("ProjectDefaultSection"), False)

			' All the SetValue calls above are persisted together by this single Save.
			userSession.Save()

		End If

		Return response


	End Function

	''' <summary>
	''' Only the "updatedItems" array is processed; each row sets its LAB_ session flag and is
	''' passed to labUpdated, with a missing LabKey sent as 0.
	''' </summary>
	Private Sub updateDORLEMEXLabs(ByVal items As ASObject)

		Dim userSession As New DBSession
		Dim labItem As New Lab()
		userSession.Load("user", userKey)

		If items IsNot Nothing Then
			If items("updatedItems") IsNot Nothing Then
				Dim updatedRows As Array = items("updatedItems")
				For i As Long = 0 To updatedRows.Length - 1
					Dim rowItem As ASObject = updatedRows(i)

					userSession.SetValue("LAB_" & rowItem("LabID"), rowItem("selected"))

					labItem.labUpdated(OverrideNull(rowItem("LabKey"), 0), rowItem("LabID"), rowItem("selected"), companyKey, userKey)
                Next

                ' The session is saved before getLabs because getLabs loads its own session from
                ' the store and would otherwise miss the new flags.
                userSession.Save()

                getLabs()
            End If

        End If
    End Sub

    ''' <summary>
    ''' The target defaults to the caller; the adminemployee access check runs only when another
    ''' employee's key is given.
    ''' </summary>
    Public Function generateUserToken(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim employeeKey As Long = OverrideBlank(parms("employeeKey"), userKey, "")
        If employeeKey <> userKey AndAlso checkAccess("tUser", employeeKey, "adminemployee", True, False, False, "") = False Then Return setResponseAccessDenied()

        ' The private token combines the current ticks, the target key and the company key, so
        ' each call yields a different token.
        Dim privateToken = Encrypt(Now.Ticks & "|" & OverrideBlank(parms("employeeKey"), userKey, "") & "|" & companyKey, True, True)
        ' Only the hash goes back to the client, while both values are stored with
        ' sptUserPreferenceUpdateToken.
        Dim publicToken As String = ComputeHash(privateToken)

        data.Add("publicUserToken", publicToken)


        db.RemoveParameters()
        db.AddParameter("UserKey", OverrideBlank(parms("employeeKey"), userKey, ""))
        db.AddParameter("PrivateUserToken", privateToken)
        db.AddParameter("PublicUserToken", publicToken)
        db.ExecNonQuery("sptUserPreferenceUpdateToken")


        Return response
    End Function


End Class
End Namespace
