' Turns rows of an imported DataTable into company, address, contact and calendar-event records.
' The company and contact methods each take one DataRow, while the calendar methods walk every row
' of DataSource. Cells are read through GetField, GetStrippedField and GetYesNo, which look
' columns up by upper-cased name, so an absent column behaves like a blank cell or a fixed
' default. Company, address and contact writes are built as SQL text from the non-empty fields and
' end with a Select @@Identity, so one call both inserts and returns the new key; calendar events
' go through a stored procedure inside one transaction. Messages go to u.ErrorAdd and are read
' back through ErrorCount and ErrorString, and IsOpenLine uses the delimiter and qualifier
' settings to tell whether a text line stops inside a quoted field.
Imports GALTEVIO.Modules
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports Google.Ads.Common
Imports System.Data.SqlClient

Namespace Global.GALTEVIO
Public Class Import

#Region "Properties"
	''' <summary>
	''' Quote character consulted by IsOpenLine; the StringQualifier property switches it between a
	''' double quote and empty text.
	''' </summary>
	Dim ksStringQualifier As String = """"
	''' <summary>
	''' Field separator consulted by IsOpenLine; the Delimiter property replaces this comma default.
	''' </summary>
	Dim ksDelimiter As String = ","
	Dim ksLineDelimiter As String = vbCrLf
	Dim ksCrLf As String = "<BR>"
	''' <summary>
	''' The imported table. GetYesNo and the custom-field loops read Me.Data directly, so DataSource
	''' must be set before any company or contact method runs, not only before the calendar methods.
	''' </summary>
	Dim Data As DataTable
	Dim mlNumTitles As Integer
	Dim msLines As String
	Dim msTitles As String
	Dim msOutputString As String
	Dim mlCompanyKey As Integer
	Dim msFileName As String = ""
	''' <summary>
	''' Built with DAL's parameterless constructor here; New(sConn) replaces it with one built from
	''' the given connection string.
	''' </summary>
	Dim d As New DAL
	Dim msConn As String
	Dim mbUseTextQualifier As Boolean = True
	''' <summary>
	''' Filled by GetAccounts; while it is Nothing, GetAccount yields 0 for every account number.
	''' </summary>
	Dim dvAccounts As DataView
	''' <summary>
	''' Gate the custom-field steps: when True, the company methods work through moCFH and the
	''' contact methods through moCFD.
	''' </summary>
	Dim mbHasCFHeader As Boolean
	Dim mbHasCFDetail As Boolean
	Dim moCFH As GALTEVIO.Framework.Controls.CustomFields
	Dim moCFD As GALTEVIO.Framework.Controls.CustomFields
	''' <summary>
	''' Key of the custom-field set last created or loaded for a company (mlCFDKey likewise for a
	''' contact). InsertCompany and InsertContact reset it to 0 first, so 0 reaches CustomFieldKey
	''' when custom fields are off; the update methods assign it only inside their custom-field
	''' branch.
	''' </summary>
	Dim mlCFHKey As Long = 0
	Dim mlCFDKey As Long = 0
	''' <summary>
	''' Index handed to tz.ToUTCTime by ImportCalendarEvents, which replaces it with the user's
	''' stored value whenever sptUserGetInfo returns a row.
	''' </summary>
	Dim mlTimeZoneIndex As Long = 35
	Dim tz As Win32TimeZone
	Dim u As New Utilities

	Public WriteOnly Property CompanyKey() As Long
		Set(ByVal Value As Long)
			mlCompanyKey = Value
		End Set
	End Property
	Dim mlUserKey As Long
	Public WriteOnly Property UserKey() As Long
		Set(ByVal Value As Long)
			mlUserKey = Value
		End Set
	End Property

	Public WriteOnly Property FileName() As String
		Set(ByVal Value As String)
			msFileName = Value
		End Set
	End Property
	Public WriteOnly Property TimeZoneIndex() As Integer
		Set(ByVal Value As Integer)
			mlTimeZoneIndex = Value
		End Set
	End Property
	''' <summary>
	''' Code 1 turns quoting off and code 2 selects the double quote; any other value leaves both
	''' the qualifier and mbUseTextQualifier as they were. With quoting off the qualifier is empty
	''' text, so IsOpenLine never finds an open field.
	''' </summary>
	Public WriteOnly Property StringQualifier() As Short
		Set(ByVal Value As Short)
			Select Case Value
				Case 1	'NONE
					mbUseTextQualifier = False
					ksStringQualifier = ""
				Case 2	' DOUBLE QUOTE
					mbUseTextQualifier = True
					ksStringQualifier = """"
			End Select
		End Set
	End Property
	Public WriteOnly Property UseTextQualifier() As Boolean

		Set(ByVal Value As Boolean)
			mbUseTextQualifier = Value
		End Set
	End Property
	''' <summary>
	''' Codes 1, 2 and 3 pick comma, asterisk and tab; any other code, 0 included, falls back to a
	''' comma.
	''' </summary>
	Public WriteOnly Property Delimiter() As Short
		Set(ByVal Value As Short)
			Select Case Value
				Case 1	'' COMMA
					ksDelimiter = ","
				Case 2	'' ASTERISK
					ksDelimiter = "*"
				Case 3	'' TAB
					ksDelimiter = vbTab
				Case Else
					ksDelimiter = ","
			End Select
		End Set
	End Property
	Public WriteOnly Property LineDelimiter() As String
		Set(ByVal Value As String)
			ksLineDelimiter = Value
		End Set
	End Property
	Public WriteOnly Property OutputLineFeed() As String
		Set(ByVal Value As String)
			ksCrLf = Value
		End Set
	End Property
	Public ReadOnly Property ResultString() As String
		Get
			Return msOutputString
		End Get
	End Property
	''' <summary>
	''' Both error properties read from u, which ValidateContact and ValidateCalendarEvents reset
	''' with ErrorClearAll on entry.
	''' </summary>
	Public ReadOnly Property ErrorString() As String
		Get
			Return u.ErrorGetHTML(False)
		End Get
	End Property
	Public ReadOnly Property ErrorCount() As Long
		Get
			Return u.ErrorCount
		End Get
	End Property
	Public Property DataSource() As DataTable
		Get
			Return Me.Data
		End Get
		Set(ByVal value As DataTable)
			Me.Data = value
		End Set
	End Property

#End Region


	''' <summary>
	''' Checks one row before it is written and returns False when u.ErrorCount is above zero
	''' afterwards, after adding "Contact is not valid". With CompanyKey blank, a blank CompanyName
	''' makes first and last names required; with UserKey blank, first and last names must come as a
	''' pair. u.ErrorClearAll runs first.
	''' </summary>
	Public Function ValidateContact(ByVal row As DataRow) As Boolean

		Dim sSQL As String
		Dim lLineNumber As Short = 1
		Dim sValue As String
		u.ErrorClearAll()

		If Len(u.OverrideNull(GetField(row, "CompanyKey"))) = 0 Then
			If Len(u.OverrideNull(GetField(row, "CompanyName"))) = 0 Then
				u.Required(GetField(row, "Contact_FirstName"), "Line Number: " & CStr(lLineNumber) & "  A First Name is required if no Company Name is specified")
				u.Required(GetField(row, "Contact_LastName"), "Line Number: " & CStr(lLineNumber) & "  A Last Name is required if no Company Name is specified")
			Else
				u.Required(GetField(row, "CompanyName"), "Line Number: " & CStr(lLineNumber) & "  A Company name must be specified")
			End If
		End If
		' Example with UserKey blank: first name "Ann" and no last name adds one message; both
		' blank adds none here, since each rule fires only when its partner is filled in.
		If Len(u.OverrideNull(GetField(row, "UserKey"))) = 0 Then
			If Len(u.OverrideNull(GetField(row, "Contact_FirstName"))) > 0 Then
				u.Required(GetField(row, "Contact_LastName"), "Line Number: " & CStr(lLineNumber) & "  A Last Name is required if a First Name is specified")
			End If
			If Len(u.OverrideNull(GetField(row, "Contact_LastName"))) > 0 Then
				u.Required(GetField(row, "Contact_FirstName"), "Line Number: " & CStr(lLineNumber) & "  A First Name is required if a Last Name is specified")
			End If
		End If
		' The lower-cased value is searched for inside the pipe-separated list with InStr, so
		' "Interest" passes and "W2" adds the 1099 message.
		If Len(u.OverrideNull(GetField(row, "1099Type"))) > 0 Then
			If InStr("none|independent contractor|interest", GetField(row, "1099Type").ToLower) < 1 Then
				u.ErrorAdd("Line Number: " & CStr(lLineNumber) & "  The 1099 Designation is not a valid value")
			End If
		End If
		' Lengths are checked only for columns present in the table; each overlong value adds its
		' own message naming the actual and allowed length.
		ValidLength(row, lLineNumber, "CompanyName", 100)
		ValidLength(row, lLineNumber, "VendorID", 50)
		ValidLength(row, lLineNumber, "CustomerID", 50)
		ValidLength(row, lLineNumber, "Address1", 100)
		ValidLength(row, lLineNumber, "Address2", 100)
		ValidLength(row, lLineNumber, "Address3", 100)
		ValidLength(row, lLineNumber, "City", 100)
		ValidLength(row, lLineNumber, "State", 50)
		ValidLength(row, lLineNumber, "PostalCode", 50)
		ValidLength(row, lLineNumber, "BAddress1", 100)
		ValidLength(row, lLineNumber, "BAddress2", 100)
		ValidLength(row, lLineNumber, "BAddress3", 100)
		ValidLength(row, lLineNumber, "BCity", 100)
		ValidLength(row, lLineNumber, "BState", 50)
		ValidLength(row, lLineNumber, "BPostalCode", 50)
		ValidLength(row, lLineNumber, "WebSite", 100)
		ValidLength(row, lLineNumber, "DefaultSalesAccount", 100)
		ValidLength(row, lLineNumber, "Phone", 20)
		ValidLength(row, lLineNumber, "Fax", 20)
		ValidLength(row, lLineNumber, "UserDefined1", 250)
		ValidLength(row, lLineNumber, "UserDefined2", 250)
		ValidLength(row, lLineNumber, "UserDefined3", 250)
		ValidLength(row, lLineNumber, "UserDefined4", 250)
		ValidLength(row, lLineNumber, "UserDefined5", 250)
		ValidLength(row, lLineNumber, "UserDefined6", 250)
		ValidLength(row, lLineNumber, "UserDefined7", 250)
		ValidLength(row, lLineNumber, "UserDefined8", 250)
		ValidLength(row, lLineNumber, "UserDefined9", 250)
		ValidLength(row, lLineNumber, "UserDefined10", 250)
		ValidLength(row, lLineNumber, "Comments", 2000)
		ValidLength(row, lLineNumber, "EINNumber", 30)

		ValidLength(row, lLineNumber, "Contact_FirstName", 100)
		ValidLength(row, lLineNumber, "Contact_LastName", 100)
		ValidLength(row, lLineNumber, "Contact_Salutation", 10)
		ValidLength(row, lLineNumber, "Contact_Phone1", 50)
		ValidLength(row, lLineNumber, "Contact_Phone2", 50)
		ValidLength(row, lLineNumber, "Contact_Cell", 50)
		ValidLength(row, lLineNumber, "Contact_Fax", 50)
		ValidLength(row, lLineNumber, "Contact_Pager", 50)
		ValidLength(row, lLineNumber, "Contact_Title", 50)
		ValidLength(row, lLineNumber, "Contact_Email", 100)
		ValidLength(row, lLineNumber, "Contact_SystemID", 100)
		ValidLength(row, lLineNumber, "Contact_UserDefined1", 250)
		ValidLength(row, lLineNumber, "Contact_UserDefined2", 250)
		ValidLength(row, lLineNumber, "Contact_UserDefined3", 250)
		ValidLength(row, lLineNumber, "Contact_UserDefined4", 250)
		ValidLength(row, lLineNumber, "Contact_UserDefined5", 250)
		ValidLength(row, lLineNumber, "Contact_UserDefined6", 250)
		ValidLength(row, lLineNumber, "Contact_UserDefined7", 250)
		ValidLength(row, lLineNumber, "Contact_UserDefined8", 250)
		ValidLength(row, lLineNumber, "Contact_UserDefined9", 250)
		ValidLength(row, lLineNumber, "Contact_UserDefined10", 250)

		If u.ErrorCount > 0 Then
			u.ErrorAdd("Contact is not valid")
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Creates a company from one row and returns its new CompanyKey. Order matters: the
	''' custom-field set is saved first so its key can go into the company row, the company insert
	''' then returns its key, and only after that are the default and billing address rows inserted,
	''' since each carries that key and is linked back through ManageAddressKeys.
	''' </summary>
	Public Function InsertCompany(ByVal row As DataRow) As Long

		Dim sSQLCompany As String
		Dim sSQLCompanyFields As String
		Dim sSQLCompanyVals As String
		Dim sSQLAddress As String
		Dim sSQLAddressVals As String
		Dim oCmd As SqlCommand
		Dim oRS As DataRow
		Dim oRSAddress As DataRow
		Dim iCount As Integer
		Dim sBSQL As String
		Dim bUseAddress As Boolean = False
		Dim sSQLAddress_B As String
		Dim sSQLAddressVals_B As String
		Dim bUseAddress_B As Boolean = False
		Dim bAddressesDifferent As Boolean = False

		mlCFHKey = 0

		If mbHasCFHeader Then
			mlCFHKey = moCFH.CreateNew
			' loop across all fields and update custom fields
			For iCount = 0 To Me.Data.Columns.Count - 1
				If Data.Columns(iCount).ColumnName.Length > 10 Then
					If Left(Data.Columns(iCount).ColumnName, 10).ToUpper = "CFCOMPANY_" Then
						' get rid of the CFCOMPANY_ prefix...
						moCFH.UpdateField(Mid(Data.Columns(iCount).ColumnName, 11), GetField(row, Data.Columns(iCount).ColumnName))
					End If
				End If
			Next iCount
			moCFH.Validated = True
			moCFH.ForceUpdate = True
			moCFH.UpdateDatabase()
		End If

		' Fields and values are appended in lockstep, each fragment ending in " ,", so positions
		' match and the fixed tail added later closes both lists without a trailing comma. With no
		' CompanyName the name becomes first and last name joined by a space: "Ann" and "Lee" give
		' 'Ann Lee', and two blanks give a single space.
		sSQLCompanyFields &= "CompanyName ,"
		If Len(GetStrippedField(row, "CompanyName")) > 0 Then
			sSQLCompanyVals &= "'" & GetStrippedField(row, "CompanyName") & "' ,"
		Else
			sSQLCompanyVals &= "'" & GetStrippedField(row, "Contact_FirstName") & " " &
				GetStrippedField(row, "Contact_LastName") & "' ,"
		End If

		' Vendor is written on every insert: a non-empty cell goes through GetYesNo, so YES, TRUE
		' or 1 give 1 and any other text 0, while a blank or absent cell gives 0.
		sSQLCompanyFields &= "Vendor ,"
		If Len(GetStrippedField(row, "Vendor")) > 0 Then
			sSQLCompanyVals &= GetYesNo(row, "Vendor") & " ,"
		Else
			sSQLCompanyVals &= "0 ,"
		End If

		If Len(GetStrippedField(row, "VendorID")) > 0 Then
			sSQLCompanyFields &= "VendorID ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "VendorID") & "' ,"
		End If

		If Len(GetStrippedField(row, "EINNumber")) > 0 Then
			sSQLCompanyFields &= "EINNumber ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "EINNumber") & "' ,"
		End If

		' 1099Form maps "misc" to 1, "int" to 2 and any other text to 0, ignoring case; Box1099 is
		' written alongside it, as '' when the 1099Box column is blank or absent.
		If Len(GetStrippedField(row, "1099Form")) > 0 Then
			sSQLCompanyFields &= "Type1099 ,"
			Select Case GetStrippedField(row, "1099Form").ToLower
				Case "misc"
					sSQLCompanyVals &= "1 ,"
				Case "int"
					sSQLCompanyVals &= "2 ,"
				Case Else
					sSQLCompanyVals &= "0 ,"
			End Select
			sSQLCompanyFields &= "Box1099 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "1099Box") & "' ,"
		End If

		If Len(GetStrippedField(row, "Client")) > 0 Then
			sSQLCompanyFields &= "BillableClient ,"
			sSQLCompanyVals &= GetYesNo(row, "Client") & " ,"
		End If

		If Len(GetStrippedField(row, "ClientID")) > 0 Then
			sSQLCompanyFields &= "CustomerID ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "ClientID") & "' ,"
		End If

		' Account numbers become GLAccountKey values through GetAccount, which gives 0 when the
		' number is not in dvAccounts or GetAccounts has not run, so the key column then receives
		' 0.
		If Len(GetStrippedField(row, "DefaultExpenseAccount")) > 0 Then
			sSQLCompanyFields &= "DefaultExpenseAccountKey ,"
			sSQLCompanyVals &= "" & GetAccount(GetStrippedField(row, "DefaultExpenseAccount")) & " ,"
		End If

		If Len(GetStrippedField(row, "DefaultSalesAccount")) > 0 Then
			sSQLCompanyFields &= "DefaultSalesAccountKey ,"
			sSQLCompanyVals &= "" & GetAccount(GetStrippedField(row, "DefaultSalesAccount")) & " ,"
		End If

		' Numeric columns go through SqlNumber, so "12.50" is written as 12.5 and a non-numeric
		' cell as the bare word NULL.
		If Len(GetStrippedField(row, "HourlyRate")) > 0 Then
			sSQLCompanyFields &= "HourlyRate ,"
			sSQLCompanyVals &= SqlNumber(GetStrippedField(row, "HourlyRate")) & " ,"
		End If

		If Len(GetStrippedField(row, "TermsPercent")) > 0 Then
			sSQLCompanyFields &= "TermsPercent ,"
			sSQLCompanyVals &= SqlNumber(GetStrippedField(row, "TermsPercent")) & " ,"
		End If

		If Len(GetStrippedField(row, "TermsDays")) > 0 Then
			sSQLCompanyFields &= "TermsDays ,"
			sSQLCompanyVals &= SqlNumber(GetStrippedField(row, "TermsDays")) & " ,"
		End If

		If Len(GetStrippedField(row, "TermsNet")) > 0 Then
			sSQLCompanyFields &= "TermsNet ,"
			sSQLCompanyVals &= SqlNumber(GetStrippedField(row, "TermsNet")) & " ,"
		End If

		If Len(GetStrippedField(row, "WebSite")) > 0 Then
			sSQLCompanyFields &= "WebSite ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "WebSite") & "' ,"
		End If

		If Len(GetStrippedField(row, "Phone")) > 0 Then
			sSQLCompanyFields &= "Phone ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "Phone") & "' ,"
		End If

		If Len(GetStrippedField(row, "Fax")) > 0 Then
			sSQLCompanyFields &= "Fax ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "Fax") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined1")) > 0 Then
			sSQLCompanyFields &= "UserDefined1 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined1") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined2")) > 0 Then
			sSQLCompanyFields &= "UserDefined2 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined2") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined3")) > 0 Then
			sSQLCompanyFields &= "UserDefined3 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined3") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined4")) > 0 Then
			sSQLCompanyFields &= "UserDefined4 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined4") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined5")) > 0 Then
			sSQLCompanyFields &= "UserDefined5 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined5") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined6")) > 0 Then
			sSQLCompanyFields &= "UserDefined6 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined6") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined7")) > 0 Then
			sSQLCompanyFields &= "UserDefined7 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined7") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined8")) > 0 Then
			sSQLCompanyFields &= "UserDefined8 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined8") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined9")) > 0 Then
			sSQLCompanyFields &= "UserDefined9 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined9") & "' ,"
		End If

		If Len(GetStrippedField(row, "UserDefined10")) > 0 Then
			sSQLCompanyFields &= "UserDefined10 ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "UserDefined10") & "' ,"
		End If

		If Len(GetStrippedField(row, "Comments")) > 0 Then
			sSQLCompanyFields &= "Comments ,"
			sSQLCompanyVals &= "'" & GetStrippedField(row, "Comments") & "' ,"
		End If

		' CustomFieldKey is included on every insert; it is 0 when mbHasCFHeader is False because
		' mlCFHKey was reset at the top.
		sSQLCompanyFields &= "CustomFieldKey ,"
		sSQLCompanyVals &= "" & mlCFHKey & " ,"

		sSQLCompanyFields &= "Active, OwnerCompanyKey, ContactOwnerKey, DateAdded, DateUpdated"
		' DateAdded and DateUpdated are both set to local time minus ten minutes, formatted as
		' sortable ISO 8601 text in the invariant culture.
		sSQLCompanyVals &= "1 ," & CStr(mlCompanyKey) & ", " & mlUserKey & ", '" & Now.AddMinutes(-10).ToString("s", System.Globalization.CultureInfo.InvariantCulture) & "'," & " '" & Now.AddMinutes(-10).ToString("s", System.Globalization.CultureInfo.InvariantCulture) & "'"

		' The Select @@Identity in the same batch returns the identity value generated by the
		' insert, which ExecuteDataRow hands back as the CompanyKey column of one row.
		sBSQL = "Insert Into tCompany (" & sSQLCompanyFields & ") Values (" & sSQLCompanyVals & ")" & vbCrLf &
			" Select @@Identity as CompanyKey"

		oRS = d.ExecuteDataRow(CommandType.Text, sBSQL)
		Dim newCompanyKey As Long = oRS.Item("CompanyKey")

		' Any non-empty default address column sets bUseAddress, so a row that has only City still
		' produces a default address.
		If Len(GetStrippedField(row, "Address1")) > 0 Then
			bUseAddress = True
			sSQLAddress &= "Address1 ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "Address1") & "' ,"
		End If
		If Len(GetStrippedField(row, "Address2")) > 0 Then
			bUseAddress = True
			sSQLAddress &= "Address2 ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "Address2") & "' ,"
		End If
		If Len(GetStrippedField(row, "Address3")) > 0 Then
			bUseAddress = True
			sSQLAddress &= "Address3 ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "Address3") & "' ,"
		End If
		If Len(GetStrippedField(row, "City")) > 0 Then
			bUseAddress = True
			sSQLAddress &= "City ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "City") & "' ,"
		End If
		If Len(GetStrippedField(row, "State")) > 0 Then
			bUseAddress = True
			sSQLAddress &= "State ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "State") & "' ,"
		End If
		If Len(GetStrippedField(row, "PostalCode")) > 0 Then
			bUseAddress = True
			sSQLAddress &= "PostalCode ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "PostalCode") & "' ,"
		End If
		If Len(GetStrippedField(row, "Country")) > 0 Then
			bUseAddress = True
			sSQLAddress &= "Country ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "Country") & "' ,"
		End If
		' Billing columns map onto the same tAddress columns. bAddressesDifferent is raised only
		' when a non-empty billing value differs from its default counterpart; blank billing cells
		' are not compared. Example: BAddress1 equal to Address1 and nothing else in billing
		' leaves the flag False, while any billing value whose default counterpart is blank counts
		' as different.
		If Len(GetStrippedField(row, "BAddress1")) > 0 Then
			bUseAddress_B = True
			sSQLAddress_B &= "Address1 ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BAddress1") & "' ,"
			If GetStrippedField(row, "BAddress1") <> GetStrippedField(row, "Address1") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BAddress2")) > 0 Then
			bUseAddress_B = True
			sSQLAddress_B &= "Address2 ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BAddress2") & "' ,"
			If GetStrippedField(row, "BAddress2") <> GetStrippedField(row, "Address2") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BAddress3")) > 0 Then
			bUseAddress_B = True
			sSQLAddress_B &= "Address3 ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BAddress3") & "' ,"
			If GetStrippedField(row, "BAddress3") <> GetStrippedField(row, "Address3") Then
				bAddressesDifferent = True
			End If
		End If

		If Len(GetStrippedField(row, "BCity")) > 0 Then
			bUseAddress_B = True
			sSQLAddress_B &= "City ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BCity") & "' ,"
			If GetStrippedField(row, "BCity") <> GetStrippedField(row, "City") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BState")) > 0 Then
			bUseAddress_B = True
			sSQLAddress_B &= "State ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BState") & "' ,"
			If GetStrippedField(row, "BState") <> GetStrippedField(row, "State") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BPostalCode")) > 0 Then
			bUseAddress_B = True
			sSQLAddress_B &= "PostalCode ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BPostalCode") & "' ,"
			If GetStrippedField(row, "BPostalCode") <> GetStrippedField(row, "PostalCode") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BCountry")) > 0 Then
			bUseAddress_B = True
			sSQLAddress_B &= "Country ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BCountry") & "' ,"
			If GetStrippedField(row, "BCountry") <> GetStrippedField(row, "Country") Then
				bAddressesDifferent = True
			End If
		End If
		' Both address tails tie the row to the new company with Entity and EntityKey NULL and
		' name it Billing or Default; Active is appended only when the insert actually runs.
		sSQLAddress_B &= "OwnerCompanyKey, CompanyKey, Entity, EntityKey, AddressName,"
		sSQLAddressVals_B &= "" & CStr(mlCompanyKey) & ", " & newCompanyKey & ", " & "NULL, " & "NULL, " & "'Billing',"

		sSQLAddress &= "OwnerCompanyKey, CompanyKey, Entity, EntityKey, AddressName,"
		sSQLAddressVals &= "" & CStr(mlCompanyKey) & ", " & newCompanyKey & ", " & "NULL, " & "NULL" & ", " & "'Default',"

		' The default address is inserted and linked before the billing one, so when both exist
		' ManageAddressKeys fills DefaultAddressKey from the first and BillingAddressKey from the
		' second.
		If bUseAddress Then
			sSQLAddress &= "Active"
			sSQLAddressVals &= "1"
			sBSQL = "Insert Into tAddress (" & sSQLAddress & ") Values (" & sSQLAddressVals & ")" & vbCrLf &
				" Select @@Identity as AddressKey"
			oRSAddress = d.ExecuteDataRow(CommandType.Text, sBSQL)
			Dim newAddressKey As Long = oRSAddress.Item("AddressKey")
			ManageAddressKeys(newCompanyKey, newAddressKey, "Default")
			bUseAddress = False
		End If
		' A billing address equal to the default in every given field is not stored; when there is
		' no default address, the billing row inserted here also becomes the default through
		' ManageAddressKeys.
		If bUseAddress_B And bAddressesDifferent Then
			sSQLAddress_B &= "Active"
			sSQLAddressVals_B &= "1"
			sBSQL = "Insert Into tAddress (" & sSQLAddress_B & ") Values (" & sSQLAddressVals_B & ")" & vbCrLf &
				" Select @@Identity as AddressKey"
			oRSAddress = d.ExecuteDataRow(CommandType.Text, sBSQL)
			Dim newAddressKey As Long = oRSAddress.Item("AddressKey")
			ManageAddressKeys(newCompanyKey, newAddressKey, "Billing")
			bUseAddress_B = False
		End If

		Return u.OverrideNull(oRS("CompanyKey"), 0)

	End Function

	''' <summary>
	''' Links an address to a company without overwriting existing links, reading both key columns
	''' first. A Default call fills DefaultAddressKey only when it is null; a Billing call fills
	''' BillingAddressKey when that is null and, if the company still has no default,
	''' DefaultAddressKey too, so one address can serve both. An existing BillingAddressKey makes a
	''' Billing call change nothing. KeyType is compared case-sensitively; other text has no effect.
	''' </summary>
	Public Sub ManageAddressKeys(ByVal CK As Integer, ByVal AddressKey As Long, ByVal KeyType As String)

		Dim ods As DataRow
		Dim SQL As String
		' The (nolock) table hint reads the company row without taking shared locks.
		SQL = "Select DefaultAddressKey, BillingAddressKey from tCompany (nolock) where CompanyKey = " & CK
		ods = d.ExecuteDataRow(CommandType.Text, SQL)
		If KeyType = "Default" Then
			If ods.IsNull("DefaultAddressKey") Then
				d.ExecNonQuery(CommandType.Text, "Update tCompany Set DefaultAddressKey = " & AddressKey & "Where CompanyKey = " & CK, True)
			End If
		End If
		If KeyType = "Billing" Then
			If ods.IsNull("BillingAddressKey") Then
				d.ExecNonQuery(CommandType.Text, "Update tCompany Set BillingAddressKey = " & AddressKey & "Where CompanyKey = " & CK, True)
				If ods.IsNull("DefaultAddressKey") Then
					d.ExecNonQuery(CommandType.Text, "Update tCompany Set DefaultAddressKey = " & AddressKey & "Where CompanyKey = " & CK, True)
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Updates an existing company from one row; blank or absent cells leave stored values alone,
	''' since only non-empty fields enter the SET list. Custom fields are written first, into the
	''' set named by CustomFieldKey when it is positive or a new set otherwise. Addresses are then
	''' updated in place or inserted, depending on the keys already stored on the company row.
	''' </summary>
	Public Sub UpdateCompany(ByVal CompanyKey As Long, ByVal CustomFieldKey As Long, ByVal row As DataRow)

		Dim sSQL As String
		Dim sSetStr As String
		Dim sAddressSetStr_B As String
		Dim sAddressSetStr As String
		Dim sBSQL As String
		Dim sBSQL_B As String
		Dim sSQLCompanyFields As String
		Dim sSQLCompanyVals As String
		Dim bUseAddress_B As Boolean = False
		Dim bUseAddress As Boolean = False
		Dim bAddressesDifferent As Boolean = False
		Dim sSQLAddressVals As String
		Dim sSQLAddress As String
		Dim sSQLAddressVals_B As String
		Dim sSQLAddress_B As String

		Dim iCount As Integer

		If mbHasCFHeader Then
			' A positive key loads the existing set through GetData before UpdateField is applied;
			' ForceUpdate is not set on this path, unlike in InsertCompany.
			If CustomFieldKey > 0 Then
				' load CF anyway...
				moCFH.ObjectFieldSetKey = CustomFieldKey
				moCFH.GetData()
				mlCFHKey = CustomFieldKey
			Else
				mlCFHKey = moCFH.CreateNew()
			End If

			' loop across all fields and update custom fields
			For iCount = 0 To Me.Data.Columns.Count - 1
				If Data.Columns(iCount).ColumnName.Length > 10 Then
					If Left(Data.Columns(iCount).ColumnName, 10).ToUpper = "CFCOMPANY_" Then
						' get rid of the CFCOMPANY_ prefix...
						moCFH.UpdateField(Mid(Data.Columns(iCount).ColumnName, 11), GetField(row, Data.Columns(iCount).ColumnName))
					End If
				End If
			Next iCount
			moCFH.Validated = True
			moCFH.UpdateDatabase()
		End If

		sSetStr = ""
		If Len(GetStrippedField(row, "CompanyName")) > 0 Then
			sSetStr &= "CompanyName = '" & GetStrippedField(row, "CompanyName") & "' ,"
		End If
		' A VendorID also marks the company as a vendor, and a ClientID further down marks it as a
		' billable client; neither flag is set back to 0 by this method.
		If Len(GetStrippedField(row, "VendorID")) > 0 Then
			sSetStr &= "Vendor = 1, VendorID = '" & GetStrippedField(row, "VendorID") & "' ,"
		End If
		If Len(GetStrippedField(row, "EINNumber")) > 0 Then
			sSetStr &= "EINNumber = '" & GetStrippedField(row, "EINNumber") & "' ,"
		End If
		If Len(GetStrippedField(row, "1099Form")) > 0 Then
			Select Case GetStrippedField(row, "1099Form").ToLower
				Case "misc"
					sSetStr &= "Type1099 = 1 ,"
				Case "int"
					sSetStr &= "Type1099 = 2 ,"
				Case Else
					sSetStr &= "Type1099 = 0 ,"
			End Select
			sSetStr &= "Box1099 = '" & GetStrippedField(row, "1099Box") & "' ,"
		End If
		If Len(GetStrippedField(row, "ClientID")) > 0 Then
			sSetStr &= "BillableClient = 1, CustomerID = '" & GetStrippedField(row, "ClientID") & "' ,"
		End If
		If Len(GetStrippedField(row, "DefaultExpenseAccount")) > 0 Then
			sSetStr &= "DefaultExpenseAccountKey = " & GetAccount(GetStrippedField(row, "DefaultExpenseAccount")) & " ,"
		End If
		If Len(GetStrippedField(row, "DefaultSalesAccount")) > 0 Then
			sSetStr &= "DefaultSalesAccountKey = " & GetAccount(GetStrippedField(row, "DefaultSalesAccount")) & " ,"
		End If
		If Len(GetStrippedField(row, "TermsPercent")) > 0 Then
			sSetStr &= "TermsPercent = " & SqlNumber(GetStrippedField(row, "TermsPercent")) & " ,"
		End If
		If Len(GetStrippedField(row, "TermsDays")) > 0 Then
			sSetStr &= "TermsDays = " & SqlNumber(GetStrippedField(row, "TermsDays")) & " ,"
		End If
		If Len(GetStrippedField(row, "TermsNet")) > 0 Then
			sSetStr &= "TermsNet = " & SqlNumber(GetStrippedField(row, "TermsNet")) & " ,"
		End If
		If Len(GetStrippedField(row, "WebSite")) > 0 Then
			sSetStr &= "WebSite = '" & GetStrippedField(row, "WebSite") & "' ,"
		End If
		If Len(GetStrippedField(row, "Phone")) > 0 Then
			sSetStr &= "Phone = '" & GetStrippedField(row, "Phone") & "' ,"
		End If
		If Len(GetStrippedField(row, "Fax")) > 0 Then
			sSetStr &= "Fax = '" & GetStrippedField(row, "Fax") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined1")) > 0 Then
			sSetStr &= "UserDefined1 = '" & GetStrippedField(row, "UserDefined1") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined2")) > 0 Then
			sSetStr &= "UserDefined2 = '" & GetStrippedField(row, "UserDefined2") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined3")) > 0 Then
			sSetStr &= "UserDefined3 = '" & GetStrippedField(row, "UserDefined3") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined4")) > 0 Then
			sSetStr &= "UserDefined4 = '" & GetStrippedField(row, "UserDefined4") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined5")) > 0 Then
			sSetStr &= "UserDefined5 = '" & GetStrippedField(row, "UserDefined5") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined6")) > 0 Then
			sSetStr &= "UserDefined6 = '" & GetStrippedField(row, "UserDefined6") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined7")) > 0 Then
			sSetStr &= "UserDefined7 = '" & GetStrippedField(row, "UserDefined7") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined8")) > 0 Then
			sSetStr &= "UserDefined8 = '" & GetStrippedField(row, "UserDefined8") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined9")) > 0 Then
			sSetStr &= "UserDefined9 = '" & GetStrippedField(row, "UserDefined9") & "' ,"
		End If
		If Len(GetStrippedField(row, "UserDefined10")) > 0 Then
			sSetStr &= "UserDefined10 = '" & GetStrippedField(row, "UserDefined10") & "' ,"
		End If
		If Len(GetStrippedField(row, "Comments")) > 0 Then
			sSetStr &= "Comments = '" & GetStrippedField(row, "Comments") & "' ,"
		End If

		' With no plain company field given, the method stops here: custom fields saved above stay
		' saved, but CustomFieldKey is not linked, DateUpdated is untouched and the address steps
		' below are skipped even when address columns hold values.
		If Len(sSetStr) = 0 Then Return

		' mlCFHKey is assigned above only when mbHasCFHeader is True; otherwise it still holds the
		' value a previous call left in the field.
		If mlCFHKey > 0 Then
			sSetStr &= "CustomFieldKey = " & CStr(mlCFHKey) & " ,"
		End If

		sSetStr &= "DateUpdated = '" & Now.AddMinutes(-10).ToString("s", System.Globalization.CultureInfo.InvariantCulture) & "'"

		sSQL = "Update tCompany Set " & sSetStr & " Where CompanyKey = " & CompanyKey

		d.ExecNonQuery(CommandType.Text, sSQL, True)

		'************************* Insert Addresses ****************************
		If Len(GetStrippedField(row, "Address1")) > 0 Then
			bUseAddress = True
			sAddressSetStr &= "Address1 = '" & GetStrippedField(row, "Address1") & "' ,"
			sSQLAddress &= "Address1 ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "Address1") & "' ,"
		End If
		If Len(GetStrippedField(row, "Address2")) > 0 Then
			bUseAddress = True
			sAddressSetStr &= "Address2 = '" & GetStrippedField(row, "Address2") & "' ,"
			sSQLAddress &= "Address2 ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "Address2") & "' ,"
		End If
		If Len(GetStrippedField(row, "Address3")) > 0 Then
			bUseAddress = True
			sAddressSetStr &= "Address3 = '" & GetStrippedField(row, "Address3") & "' ,"
			sSQLAddress &= "Address3 ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "Address3") & "' ,"
		End If
		If Len(GetStrippedField(row, "City")) > 0 Then
			bUseAddress = True
			sAddressSetStr &= "City = '" & GetStrippedField(row, "City") & "' ,"
			sSQLAddress &= "City ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "City") & "' ,"
		End If
		If Len(GetStrippedField(row, "State")) > 0 Then
			bUseAddress = True
			sAddressSetStr &= "State = '" & GetStrippedField(row, "State") & "' ,"
			sSQLAddress &= "State ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "State") & "' ,"
		End If
		If Len(GetStrippedField(row, "PostalCode")) > 0 Then
			bUseAddress = True
			sAddressSetStr &= "PostalCode = '" & GetStrippedField(row, "PostalCode") & "' ,"
			sSQLAddress &= "PostalCode ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "PostalCode") & "' ,"
		End If
		If Len(GetStrippedField(row, "Country")) > 0 Then
			bUseAddress = True
			sAddressSetStr &= "Country = '" & GetStrippedField(row, "Country") & "' ,"
			sSQLAddress &= "Country ,"
			sSQLAddressVals &= "'" & GetStrippedField(row, "Country") & "' ,"
		End If

		' Billing fields follow the same double collection and use the same difference test as
		' InsertCompany: only non-empty billing values are compared with their default
		' counterparts.
		If Len(GetStrippedField(row, "BAddress1")) > 0 Then
			bUseAddress_B = True
			sAddressSetStr_B &= "Address1= '" & GetStrippedField(row, "BAddress1") & "' ,"
			sSQLAddress_B &= "Address1 ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BAddress1") & "' ,"
			If GetStrippedField(row, "BAddress1") <> GetStrippedField(row, "Address1") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BAddress2")) > 0 Then
			bUseAddress_B = True
			sAddressSetStr_B &= "Address2= '" & GetStrippedField(row, "BAddress2") & "' ,"
			sSQLAddress_B &= "Address2 ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BAddress2") & "' ,"
			If GetStrippedField(row, "BAddress2") <> GetStrippedField(row, "Address2") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BAddress3")) > 0 Then
			bUseAddress_B = True
			sAddressSetStr_B &= "Address3= '" & GetStrippedField(row, "BAddress3") & "' ,"
			sSQLAddress_B &= "Address3 ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BAddress3") & "' ,"
			If GetStrippedField(row, "BAddress3") <> GetStrippedField(row, "Address3") Then
				bAddressesDifferent = True
			End If
		End If

		If Len(GetStrippedField(row, "BCity")) > 0 Then
			bUseAddress_B = True
			sAddressSetStr_B &= "City = '" & GetStrippedField(row, "BCity") & "' ,"
			sSQLAddress_B &= "City ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BCity") & "' ,"
			If GetStrippedField(row, "BCity") <> GetStrippedField(row, "City") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BState")) > 0 Then
			bUseAddress_B = True
			sAddressSetStr_B &= "State = '" & GetStrippedField(row, "BState") & "' ,"
			sSQLAddress_B &= "State ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BState") & "' ,"
			If GetStrippedField(row, "BState") <> GetStrippedField(row, "State") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BPostalCode")) > 0 Then
			bUseAddress_B = True
			sAddressSetStr_B &= "PostalCode = '" & GetStrippedField(row, "BPostalCode") & "' ,"
			sSQLAddress_B &= "PostalCode ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BPostalCode") & "' ,"
			If GetStrippedField(row, "BPostalCode") <> GetStrippedField(row, "PostalCode") Then
				bAddressesDifferent = True
			End If
		End If
		If Len(GetStrippedField(row, "BCountry")) > 0 Then
			bUseAddress_B = True
			sAddressSetStr_B &= "Country = '" & GetStrippedField(row, "BCountry") & "' ,"
			sSQLAddress_B &= "Country ,"
			sSQLAddressVals_B &= "'" & GetStrippedField(row, "BCountry") & "' ,"
			If GetStrippedField(row, "BCountry") <> GetStrippedField(row, "Country") Then
				bAddressesDifferent = True
			End If
		End If

		sSQLAddress_B &= "OwnerCompanyKey, CompanyKey, Entity, EntityKey, AddressName,"
		sSQLAddressVals_B &= "" & CStr(mlCompanyKey) & ", " & CompanyKey & ", " & "NULL, " & "NULL, " & "'Billing',"

		sSQLAddress &= "OwnerCompanyKey, CompanyKey, Entity, EntityKey, AddressName,"
		sSQLAddressVals &= "" & CStr(mlCompanyKey) & ", " & CompanyKey & ", " & "NULL, " & "NULL" & ", " & "'Default',"

		' Active = 1 closes both SET lists, so a row with no default address fields still runs an
		' update that sets Active on an existing default address.
		sAddressSetStr &= "Active = 1"
		sAddressSetStr_B &= "Active = 1"

		sSQLAddress_B &= "Active"
		sSQLAddressVals_B &= "1"

		sSQLAddress &= "Active"
		sSQLAddressVals &= "1"

		'*************End of Insert Addresses ***************


		Dim ods As DataRow
		Dim SQLGet As String
		SQLGet = "Select DefaultAddressKey, BillingAddressKey from tCompany (nolock) where CompanyKey = " & CompanyKey

		' Both keys are read once, before any insert, so a default address inserted below does not
		' change which billing branch is taken; ManageAddressKeys reads them again itself.
		ods = d.ExecuteDataRow(CommandType.Text, SQLGet)

		' An existing default address is updated in place with the given fields plus Active = 1.
		' Otherwise, when default address fields are given, a new default address is inserted and linked.
		If u.OverrideNull(ods("DefaultAddressKey"), 0) > 0 Then
			d.ExecuteDataRow(CommandType.Text, "Update tAddress Set " & sAddressSetStr & " Where AddressKey = " & ods("DefaultAddressKey"))
		ElseIf bUseAddress Then

			'**********Insert Address************
			sBSQL = "Insert Into tAddress (" & sSQLAddress & ") Values (" & sSQLAddressVals & ")" & vbCrLf &
				"    Select @@Identity as AddressKey"
			Dim oRS As DataRow = d.ExecuteDataRow(CommandType.Text, sBSQL)
			Dim newAddressKey As Long = oRS.Item("AddressKey")
			ManageAddressKeys(CompanyKey, newAddressKey, "Default")
			'**********************************
		End If

		' An existing billing address is updated in place whether or not it differs from the
		' default; a new one is inserted only when bAddressesDifferent is True. When
		' BillingAddressKey and DefaultAddressKey name the same row, as ManageAddressKeys can
		' arrange, both updates hit that row and the billing values, applied last, remain.
		If bUseAddress_B Then
			If u.OverrideNull(ods("BillingAddressKey"), 0) > 0 Then
				sBSQL_B = "Update tAddress Set " & sAddressSetStr_B & " Where AddressKey = " & ods("BillingAddressKey")
				d.ExecuteDataRow(CommandType.Text, sBSQL_B)
			Else

				If bAddressesDifferent Then
					'**********Insert Address B************
					sBSQL = "Insert Into tAddress (" & sSQLAddress_B & ") Values (" & sSQLAddressVals_B & ")" & vbCrLf &
						"    Select @@Identity as AddressKey"
					Dim oRS As DataRow = d.ExecuteDataRow(CommandType.Text, sBSQL)
					Dim newAddressKey As Long = oRS.Item("AddressKey")
					ManageAddressKeys(CompanyKey, newAddressKey, "Billing")
					bUseAddress = False
					'**********************************
				End If
			End If
		End If

	End Sub


	''' <summary>
	''' Creates a contact in tUser under the given CompanyKey and returns the new UserKey. It
	''' mirrors InsertCompany: the CFCONTACT_ custom-field set is saved first so its key lands in
	''' CustomFieldKey, then only non-empty Contact_ columns are added under their names without the
	''' prefix. A row with no contact fields still inserts a record holding the fixed columns.
	''' </summary>
	Public Function InsertContact(ByVal CompanyKey As Long, ByVal row As DataRow) As Long

		Dim sSQL As String
		Dim oCmd As SqlCommand
		Dim ods As DataRow
		Dim sSQLFields As String
		Dim sSQLVals As String
		Dim iCount As Integer
		Dim sBSQL As String

		mlCFDKey = 0

		If mbHasCFDetail Then
			mlCFDKey = moCFD.CreateNew()
			' loop across all fields and update custom fields
			For iCount = 0 To Me.Data.Columns.Count - 1
				If Data.Columns(iCount).ColumnName.Length > 10 Then
					If Left(Data.Columns(iCount).ColumnName, 10).ToUpper = "CFCONTACT_" Then
						' get rid of the CFCONTACT_ prefix...
						moCFD.UpdateField(Mid(Data.Columns(iCount).ColumnName, 11), GetField(row, Data.Columns(iCount).ColumnName))
					End If
				End If
			Next iCount
			moCFD.Validated = True
			moCFD.ForceUpdate = True
			moCFD.UpdateDatabase()
		End If

		If Len(GetStrippedField(row, "Contact_FirstName")) > 0 Then
			sSQLFields &= "FirstName ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_FirstName") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_LastName")) > 0 Then
			sSQLFields &= "LastName ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_LastName") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Salutation")) > 0 Then
			sSQLFields &= "Salutation ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_Salutation") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Phone1")) > 0 Then
			sSQLFields &= "Phone1 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_Phone1") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Phone2")) > 0 Then
			sSQLFields &= "Phone2 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_Phone2") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Cell")) > 0 Then
			sSQLFields &= "Cell ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_Cell") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Fax")) > 0 Then
			sSQLFields &= "Fax ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_Fax") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Pager")) > 0 Then
			sSQLFields &= "Pager ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_Pager") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Title")) > 0 Then
			sSQLFields &= "Title ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_Title") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Email")) > 0 Then
			sSQLFields &= "Email ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_Email") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_SystemID")) > 0 Then
			sSQLFields &= "SystemID ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_SystemID") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_HourlyRate")) > 0 Then
			sSQLFields &= "HourlyRate ,"
			sSQLVals &= SqlNumber(GetStrippedField(row, "Contact_HourlyRate")) & " ,"
		End If
		If Len(GetStrippedField(row, "Contact_HourlyCost")) > 0 Then
			sSQLFields &= "HourlyCost ,"
			sSQLVals &= SqlNumber(GetStrippedField(row, "Contact_HourlyCost")) & " ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined1")) > 0 Then
			sSQLFields &= "UserDefined1 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined1") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined2")) > 0 Then
			sSQLFields &= "UserDefined2 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined2") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined3")) > 0 Then
			sSQLFields &= "UserDefined3 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined3") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined4")) > 0 Then
			sSQLFields &= "UserDefined4 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined4") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined5")) > 0 Then
			sSQLFields &= "UserDefined5 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined5") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined6")) > 0 Then
			sSQLFields &= "UserDefined6 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined6") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined7")) > 0 Then
			sSQLFields &= "UserDefined7 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined7") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined8")) > 0 Then
			sSQLFields &= "UserDefined8 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined8") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined9")) > 0 Then
			sSQLFields &= "UserDefined9 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined9") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined10")) > 0 Then
			sSQLFields &= "UserDefined10 ,"
			sSQLVals &= "'" & GetStrippedField(row, "Contact_UserDefined10") & "' ,"
		End If

		sSQLFields &= "CustomFieldKey ,"
		sSQLVals &= "" & mlCFDKey & " ,"

		' The fixed tail sets Active and ShowHints to 1, OwnerCompanyKey to mlCompanyKey, and both
		' dates to the same ten-minutes-earlier sortable timestamp used for companies.
		sSQLFields &= "CompanyKey, Active, ShowHints, OwnerCompanyKey, DateAdded, DateUpdated"
		sSQLVals &= CStr(CompanyKey) & ", 1, 1 ," & mlCompanyKey & ", '" & Now.AddMinutes(-10).ToString("s", System.Globalization.CultureInfo.InvariantCulture) & "'," & " '" & Now.AddMinutes(-10).ToString("s", System.Globalization.CultureInfo.InvariantCulture) & "'"

		sBSQL = "Insert Into tUser (" & sSQLFields & ") Values (" & sSQLVals & ")" & vbCrLf &
			" Select @@Identity as UserKey"

		Dim oRS As DataRow = d.ExecuteDataRow(CommandType.Text, sBSQL)
		Return u.OverrideNull(oRS("UserKey"), 0)

	End Function

	''' <summary>
	''' Updates the tUser row keyed by UserKey, writing only non-empty Contact_ fields so blank
	''' cells keep their stored values. Custom fields are handled as in UpdateCompany: a positive
	''' CustomFieldKey loads that set, otherwise a new one is created, and CFCONTACT_ columns are
	''' copied into it before the SQL runs.
	''' </summary>
	Public Sub UpdateContact(ByVal UserKey As Long, ByVal CustomFieldKey As Long, ByVal row As DataRow)

		Dim sSQL As String
		Dim sSetStr As String
		Dim iCount As Integer

		If mbHasCFDetail Then
			If CustomFieldKey > 0 Then
				' load CF anyway...
				moCFD.ObjectFieldSetKey = CustomFieldKey
				moCFD.GetData()
				mlCFDKey = CustomFieldKey
			Else
				mlCFDKey = moCFD.CreateNew()
			End If
			' loop across all fields and update custom fields
			For iCount = 0 To Me.Data.Columns.Count - 1
				If Data.Columns(iCount).ColumnName.Length > 10 Then
					If Left(Data.Columns(iCount).ColumnName, 10).ToUpper = "CFCONTACT_" Then
						' get rid of the CFCONTACT_ prefix...
						moCFD.UpdateField(Mid(Data.Columns(iCount).ColumnName, 11), GetField(row, Data.Columns(iCount).ColumnName))
					End If
				End If
			Next
			moCFD.Validated = True
			moCFD.UpdateDatabase()
		End If

		If Len(GetStrippedField(row, "Contact_FirstName")) > 0 Then
			sSetStr &= "FirstName = '" & GetStrippedField(row, "Contact_FirstName") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_LastName")) > 0 Then
			sSetStr &= "LastName = '" & GetStrippedField(row, "Contact_LastName") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Salutation")) > 0 Then
			sSetStr &= "Salutation = '" & GetStrippedField(row, "Contact_Salutation") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Phone1")) > 0 Then
			sSetStr &= "Phone1 = '" & GetStrippedField(row, "Contact_Phone1") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Phone2")) > 0 Then
			sSetStr &= "Phone2 = '" & GetStrippedField(row, "Contact_Phone2") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Cell")) > 0 Then
			sSetStr &= "Cell = '" & GetStrippedField(row, "Contact_Cell") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Fax")) > 0 Then
			sSetStr &= "Fax = '" & GetStrippedField(row, "Contact_Fax") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Pager")) > 0 Then
			sSetStr &= "Pager = '" & GetStrippedField(row, "Contact_Pager") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Title")) > 0 Then
			sSetStr &= "Title = '" & GetStrippedField(row, "Contact_Title") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_Email")) > 0 Then
			sSetStr &= "Email = '" & GetStrippedField(row, "Contact_Email") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_SystemID")) > 0 Then
			sSetStr &= "SystemID = '" & GetStrippedField(row, "Contact_SystemID") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_HourlyRate")) > 0 Then
			sSetStr &= "HourlyRate = " & SqlNumber(GetStrippedField(row, "Contact_HourlyRate")) & " ,"
		End If
		If Len(GetStrippedField(row, "Contact_HourlyCost")) > 0 Then
			sSetStr &= "HourlyCost = " & SqlNumber(GetStrippedField(row,
				"Contact_HourlyCost")) & " ,"
		End If

		If Len(GetStrippedField(row, "Contact_UserDefined1")) > 0 Then
			sSetStr &= "UserDefined1 = '" & GetStrippedField(row, "Contact_UserDefined1") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined2")) > 0 Then
			sSetStr &= "UserDefined2 = '" & GetStrippedField(row, "Contact_UserDefined2") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined3")) > 0 Then
			sSetStr &= "UserDefined3 = '" & GetStrippedField(row, "Contact_UserDefined3") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined4")) > 0 Then
			sSetStr &= "UserDefined4 = '" & GetStrippedField(row, "Contact_UserDefined4") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined5")) > 0 Then
			sSetStr &= "UserDefined5 = '" & GetStrippedField(row, "Contact_UserDefined5") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined6")) > 0 Then
			sSetStr &= "UserDefined6 = '" & GetStrippedField(row, "Contact_UserDefined6") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined7")) > 0 Then
			sSetStr &= "UserDefined7 = '" & GetStrippedField(row, "Contact_UserDefined7") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined8")) > 0 Then
			sSetStr &= "UserDefined8 = '" & GetStrippedField(row, "Contact_UserDefined8") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined9")) > 0 Then
			sSetStr &= "UserDefined9 = '" & GetStrippedField(row, "Contact_UserDefined9") & "' ,"
		End If
		If Len(GetStrippedField(row, "Contact_UserDefined10")) > 0 Then
			sSetStr &= "UserDefined10 = '" & GetStrippedField(row, "Contact_UserDefined10") & "' ,"
		End If
		' Unlike UpdateCompany, CustomFieldKey is appended before the emptiness check, so whenever
		' mlCFDKey is positive the update runs and at least sets CustomFieldKey and DateUpdated.
		If mlCFDKey > 0 Then
			sSetStr &= "CustomFieldKey = " & CStr(mlCFDKey) & " ,"
		End If

		If Len(sSetStr) = 0 Then Return

		sSetStr &= "DateUpdated = '" & Now.AddMinutes(-10).ToString("s", System.Globalization.CultureInfo.InvariantCulture) & "'"

		sSQL = "Update tUser Set " & sSetStr & " Where UserKey = " & UserKey

		d.ExecNonQuery(CommandType.Text, sSQL, True)

	End Sub

	''' <summary>
	''' Checks every row of Data in one pass and returns False if u.ErrorCount is above zero at the
	''' end; u.ErrorClearAll runs first. A row either has an EventDate, with optional start and end
	''' times checked together with it, or must carry both StartTime and EndTime itself, a missing
	''' one adding its own message.
	''' </summary>
	Private Function ValidateCalendarEvents() As Boolean
		Dim sSQL As String
		Dim sValue As String
		u.ErrorClearAll()

		Dim row As DataRow
		Dim lLineNumber As Long = 1
		For Each row In Me.Data.Rows

			lLineNumber = lLineNumber + 1
			u.Required(Me.GetField(row, "Subject"), "Line Number: " & CStr(lLineNumber) & "  A subject is required")

			' Example: EventDate "D" with StartTime "9:00 AM" is checked as "D 9:00 AM"; with no
			' EventDate a blank StartTime adds "A Starting Time is required".
			If Len(GetField(row, "EventDate")) > 0 Then
				If Len(GetField(row, "StartTime")) > 0 Then
					u.ValidateDate(GetField(row, "EventDate") & " " & GetField(row, "StartTime"), "Line Number: " & CStr(lLineNumber) & "  The Starting Time is not a valid date format")
				End If
				If Len(GetField(row, "EndTime")) > 0 Then
					u.ValidateDate(GetField(row, "EventDate") & " " & GetField(row, "EndTime"), "Line Number: " & CStr(lLineNumber) & "  The Ending Time is not a valid date format")
				End If
			Else
				If Len(GetField(row, "StartTime")) > 0 Then
					u.ValidateDate(GetField(row, "StartTime"), "Line Number: " & CStr(lLineNumber) & "  The Starting Time is not a valid date format")
				Else
					u.ErrorAdd("Line Number: " & CStr(lLineNumber) & "  A Starting Time is required")
				End If
				If Len(GetField(row, "EndTime")) > 0 Then
					u.ValidateDate(GetField(row, "EndTime"), "Line Number: " & CStr(lLineNumber) & "  The Ending Time is not a valid date format")
				Else
					u.ErrorAdd("Line Number: " & CStr(lLineNumber) & "  An Ending Time is required")
				End If
			End If
			' RecurringNumber must be numeric whenever given; values below 1 are rejected only
			' when Recurring reads yes, and a missing Recurring column counts as no because 0 is
			' passed to GetYesNo. This message carries no line number.
			If Len(GetField(row, "RecurringNumber")) > 0 Then
				If u.ValidateNumber(GetField(row, "RecurringNumber"), "Line Number: " & CStr(lLineNumber) & "  The Quantity is not numeric") Then
					If CLng(GetField(row, "RecurringNumber")) < 1 And GetYesNo(row, "Recurring", 0) = 1 Then
						u.ErrorAdd("The Recurring number must be greater than 1")
					End If
				End If
			End If

			ValidLength(row, lLineNumber, "Subject", 100)
			ValidLength(row, lLineNumber, "Location", 100)
			ValidLength(row, lLineNumber, "Description", 4000)
			ValidLength(row, lLineNumber, "AuthorID", 50)
		Next

		If u.ErrorCount > 0 Then
			Return False
		End If

		Return True

	End Function

	''' <summary>
	''' Writes every row of Data through spImportCalendarEvent inside one transaction, committing
	''' only when u.ErrorCount is zero after the loop and rolling the whole batch back otherwise.
	''' Times are passed through tz.ToUTCTime with the importing user's time zone index. CDate
	''' throws on text it cannot parse, so rows are expected to have passed ValidateCalendarEvents
	''' first.
	''' </summary>
	Private Sub ImportCalendarEvents()
		Dim StartTime As String
		Dim EndTime As String
		Dim row As DataRow
		Dim tz As New Framework.Functions
		tz.LoadTimeZones()

		' get the default Timezone from the user
		d.RemoveParameters(False)
		' sptUserGetInfo is called with mlUserKey; when it returns a row its TimeZoneIndex
		' replaces mlTimeZoneIndex, with 35 given to OverrideNull as the alternative; with no row,
		' the value set through TimeZoneIndex is kept.
		d.AddParameter("@UserKey", mlUserKey, 0, 0)
		Dim ods As DataRow
		ods = d.ExecuteDataRow("sptUserGetInfo")

		If ods IsNot Nothing Then
			mlTimeZoneIndex = u.OverrideNull(ods.Item("TimeZoneIndex"), 35)
		End If

		d.BeginTransaction()
		Dim lLineNumber As Long = 1
		For Each row In Me.Data.Rows
			lLineNumber = lLineNumber + 1
			' With an EventDate, OverrideBlank is handed "12:00 AM" for StartTime and "11:59 PM"
			' for EndTime, so EndTime "5:00 PM" alone gives "D 12:00 AM" to "D 5:00 PM". Without
			' an EventDate the time cells must hold full date-times.
			If Len(GetField(row, "EventDate")) > 0 Then
				StartTime = Me.GetField(row, "EventDate") & " " & u.OverrideBlank(Me.GetField(row, "StartTime"), "12:00 AM")
				EndTime = Me.GetField(row, "EventDate") & " " & u.OverrideBlank(Me.GetField(row, "EndTime"), "11:59 PM")
			Else
				StartTime = Me.GetField(row, "StartTime")
				EndTime = Me.GetField(row, "EndTime")
			End If

			d.RemoveParameters(False)
			d.AddParameter("@Subject", u.DBValue(Me.GetField(row, "Subject")), 0, 0)
			d.AddParameter("@Location", u.DBValue(Me.GetField(row, "Location")), 0, 0)
			d.AddParameter("@Description", u.DBValue(Me.GetField(row, "Description")), 0, 0)
			' StartDate and EndDate keep only the date part, the short date string being parsed
			' back to local midnight, while StartTime and EndTime pass the full value; all four
			' use mlTimeZoneIndex.
			d.AddParameter("@StartDate", tz.ToUTCTime(CDate(CDate(StartTime).ToShortDateString), mlTimeZoneIndex), 0, 0)
			d.AddParameter("@EndDate", tz.ToUTCTime(CDate(CDate(EndTime).ToShortDateString), mlTimeZoneIndex), 0, 0)
			d.AddParameter("@StartTime", tz.ToUTCTime(CDate(StartTime), mlTimeZoneIndex), 0, 0)
			d.AddParameter("@EndTime", tz.ToUTCTime(CDate(EndTime), mlTimeZoneIndex), 0, 0)
			d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
			d.AddParameter("@UserKey", mlUserKey, 0, 0)
			' Recurrence values are passed only for rows whose Recurring cell reads yes, true or
			' 1; other rows, including those with no Recurring column, send 0 for all three.
			If GetYesNo(row, "Recurring", 0) = 1 Then
				d.AddParameter("@Recurring", 1, 0, 0)
				d.AddParameter("@RecurringInterval", u.OverrideBlank(GetField(row, "RecurringInterval"), 1, ""), 0, 0)
				d.AddParameter("@RecurringNumber", u.OverrideBlank(GetField(row, "RecurringNumber"), 0, ""), 0, 0)
			Else
				d.AddParameter("@Recurring", 0, 0, 0)
				d.AddParameter("@RecurringInterval", 0, 0, 0)
				d.AddParameter("@RecurringNumber", 0, 0, 0)
			End If
			d.AddParameter("@AuthorID", u.DBValue(GetField(row, "AuthorID")), 0, 0)
			d.AddParameter("@ReminderTime", u.OverrideBlank(GetField(row, "ReminderTime"), 0, ""), 0, 0)

			' Events whose tz.ToUTCTime start is earlier than Now.ToUniversalTime are sent with
			' ReminderSent = 1, later ones with 0.
			If tz.ToUTCTime(CDate(StartTime), mlTimeZoneIndex) < Now.ToUniversalTime Then
				d.AddParameter("@ReminderSent", 1, 0, 0)
			Else
				d.AddParameter("@ReminderSent", 0, 0, 0)
			End If

			d.ExecNonQuery("spImportCalendarEvent")

			' Only a return value of -1 gets a message, for the author; other negative values add
			' no error and so do not cause a rollback.
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						u.ErrorAdd("Line Number: " & lLineNumber & " The Author specified is not valid")
				End Select
			End If
		Next

		' u.ErrorClearAll is not called in this method, so a nonzero count left from an earlier
		' step also rolls back the whole batch.
		If u.ErrorCount > 0 Then
			d.RollbackTransaction()
		Else
			d.CommitTransaction()
		End If

	End Sub

	''' <summary>
	''' Looks up GLAccountKey by exact AccountNumber in the cached list. Callers pass
	''' GetStrippedField output, whose doubled apostrophes match the RowFilter quoting rule, so
	''' "A'1" is filtered as 'A''1'. The filter stays set on the shared view after the call, and
	''' with several matches the first row of the view wins.
	''' </summary>
	Private Function GetAccount(ByVal AccountNumber As String) As Long

		Dim dr As DataRowView

		If dvAccounts Is Nothing Then Return 0

		dvAccounts.RowFilter = "AccountNumber = '" & AccountNumber & "'"

		If dvAccounts.Count = 0 Then Return 0

		dr = dvAccounts.Item(0)

		Return dr("GLAccountKey")

	End Function

	''' <summary>
	''' Loads the GL accounts of mlCompanyKey into dvAccounts, so mlCompanyKey must be set first;
	''' GetAccount returns 0 until this has run. Parameters are removed both before and after the
	''' call.
	''' </summary>
	Private Sub GetAccounts()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
		dvAccounts = d.ExecuteDataView("sptGLAccountGetList")
		d.RemoveParameters(False)
	End Sub

	''' <summary>
	''' Returns "1" for YES, TRUE or 1 in any case with surrounding spaces trimmed, "0" for any
	''' other value including a blank, and BlankOverride as text when the column is missing. The
	''' column test uses Me.Data rather than the row's own table, so the row must come from
	''' DataSource.
	''' </summary>
	Public Function GetYesNo(ByVal row As DataRow, ByVal Field As String, Optional ByVal BlankOverride As Integer = 1) As String
		Dim sVal As String
		If Me.Data.Columns.Contains(Field.ToUpper) Then
			sVal = u.OverrideNull(row(Field.ToUpper)).Trim.ToUpper
			If sVal = "YES" Or sVal = "TRUE" Or sVal = "1" Then
				Return "1"
			Else
				Return "0"
			End If
		Else
			Return CStr(BlankOverride)
		End If

	End Function

	''' <summary>
	''' Adds one message per overlong value, naming field, line, actual and allowed length; a
	''' missing column is skipped. Example: an 11-character Contact_Salutation against the limit of
	''' 10 reports 11 characters.
	''' </summary>
	Public Sub ValidLength(ByVal row As DataRow, ByVal LineNumber As Long, ByVal Field As String, ByVal Length As Long)
		If row.Table.Columns.Contains(Field.ToUpper) Then
			If u.OverrideNull(row(Field.ToUpper)).Length > Length Then
				u.ErrorAdd("The value in field " & Field & " on line " & LineNumber & " is longer (" & CStr(u.OverrideNull(row(Field.ToUpper)).Length) & " characters) than the allowed value of " & CStr(Length))
			End If
		End If
	End Sub

	''' <summary>
	''' Columns are looked up by the upper-cased field name; a missing column gives "", the same as
	''' a blank cell, so callers cannot tell the two apart.
	''' </summary>
	Public Function GetField(ByVal row As DataRow, ByVal Field As String) As String
		If row.Table.Columns.Contains(Field.ToUpper) Then
			Return u.OverrideNull(row(Field.ToUpper))
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Same lookup as GetField, but every apostrophe is doubled, the form needed inside the quoted
	''' SQL literals the company, address and contact methods build: Joe's becomes Joe''s.
	''' </summary>
	Public Function GetStrippedField(ByVal row As DataRow, ByVal Field As String) As String
		If row.Table.Columns.Contains(Field.ToUpper) Then
			Return Replace(u.OverrideNull(row(Field.ToUpper)), "'", "''")

		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Numeric text is parsed with CDbl and written back in the invariant culture, so the decimal
	''' separator is always a dot; non-numeric or empty text becomes the bare word NULL, which
	''' callers insert without quotes.
	''' </summary>
	Private Function SqlNumber(ByVal Value As String) As String
		If IsNumeric(Value) Then
			Return CDbl(Value).ToString(System.Globalization.CultureInfo.InvariantCulture)
		End If
		Return "NULL"
	End Function

	''' <summary>
	''' Keeps every setting at its field default and the DAL created by the field initializer.
	''' </summary>
	Public Sub New()
		' SET DEFAULTS
	End Sub

	Public Sub New(ByVal sConn As String)
		' SET DEFAULTS
		msConn = sConn
		d = New DAL(sConn)
	End Sub
	''' <summary>
	''' Returns True when a line of delimited text stops inside a qualified field. A field opens
	''' when a qualifier is the first character or follows a delimiter, and closes when a delimiter
	''' follows a qualifier or the qualifier is the last character. Example with comma and double
	''' quote: "a,b gives True, "a",b gives False. With the qualifier set to none nothing opens, and
	''' an empty line gives False.
	''' </summary>
	Public Function IsOpenLine(ByRef sLine As Object) As Boolean
		Dim iCount As Integer
		Dim bOpen As Boolean = False
		Dim sMid As String = ""
		Dim sPrevMid As String = ""
		Dim lLen As Long

		lLen = Len(sLine)

		For iCount = 1 To lLen
			sMid = Mid(sLine, iCount, 1)
			' Qualifiers in the middle of a field do not change the state; only qualifier and
			' delimiter pairs and the line edges do, with sPrevMid carrying the previous character
			' between iterations.
			If bOpen Then
				If iCount = lLen And sMid = ksStringQualifier Then
					bOpen = False
				Else
					If sMid = ksDelimiter And sPrevMid = ksStringQualifier Then
						bOpen = False
					End If
				End If
			Else
				If iCount = 1 And sMid = ksStringQualifier Then
					bOpen = True
				Else
					If sMid = ksStringQualifier And sPrevMid = ksDelimiter Then
						bOpen = True
					End If
				End If
			End If
			sPrevMid = sMid
		Next
		Return bOpen
	End Function

	Private Function AppendError(ByRef sErr As String)
		u.ErrorAdd(sErr)
	End Function

End Class
End Namespace
