Imports System.Linq
Imports System.Web
Imports System.Math
Imports System.Net.Mail
Imports log4net
Imports Google.GData.Calendar
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports EWSoftware.PDI.Data


Partial Public Class Functions

#Region "Validator Functions"
    ''' <summary>
    ''' Returns the value if it's valid for a 1099FormType, -1 if not
    ''' </summary>
    ''' <param name="value">Value to be checked</param>
    ''' <returns></returns>
    Public Function valid1099Form(value As String) As Integer
        ' Blank and "NONE" both map to 0, so an empty cell is accepted as no 1099 form. Only
        ' unknown text yields -1. A Nothing value throws here, because ToUpper is called on it.
        Select Case value.ToUpper
            Case ""
                Return 0
            Case "NONE"
                Return 0
            Case "MISC"
                Return 1
            Case "INT"
                Return 2
            Case "NEC"
                Return 3
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    ''' Returns true if the value is a valid Box input for a given 1099 form
    ''' </summary>
    ''' <param name="value">Value of the Box input</param>
    ''' <param name="Type1099">1099 form the Box is assigned to. Can be numeric or "MISC", "INT" or "NEC"</param>
    ''' <returns></returns>
    Public Function valid1099Box(value As String, Type1099 As Object) As Boolean
        ' A numeric form type must lie in 0 to 3. Text is mapped by name, and anything
        ' valid1099Form rejects with -1 fails.
        If IsNumeric(Type1099) Then
            If Type1099 < 0 Or Type1099 > 3 Then Return False
        Else
            Type1099 = valid1099Form(Type1099)
            If Type1099 < 0 Then Return False
        End If

        ' Select Case on an Object compares by late binding, so a numeric string such as "2" still
        ' matches Case 2. A numeric value like "1.5" passes the range check above but matches no
        ' case and returns False.
        Select Case Type1099
            Case 0  'None
                ' With no 1099 form, only an empty box or "0" is accepted.
                If value = "" Or value = "0" Then Return True Else Return False
            Case 1  'MISC
                ' Box codes are matched as exact two-digit strings, so "1", "01 " or "1.0" are
                ' rejected. Only "01" counts.
                Select Case value
                    Case "01"
                        Return True
                    Case "02"
                        Return True
                    Case "03"
                        Return True
                    Case "05"
                        Return True
                    Case "06"
                        Return True
                    Case "07"
                        Return True
                    Case "08"
                        Return True
                    Case "10"
                        Return True
                    Case "13"
                        Return True
                    Case "14"
                        Return True
                    Case Else
                        Return False
                End Select
            Case 2  'INT
                Select Case value
                    Case "01"
                        Return True
                    Case "02"
                        Return True
                    Case "03"
                        Return True
                    Case "05"
                        Return True
                    Case "06"
                        Return True
                    Case Else
                        Return False
                End Select
            Case 3  'NEC
                Select Case value
                    Case "01"
                        Return True
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select

    End Function
    ''' <summary>
    ''' Returns the value if it's valid for a BankAccountType, 0 if not
    ''' </summary>
    ''' <param name="value">Value to be checked</param>
    ''' <returns></returns>
    Public Function validBankAccountType(value As String, Optional overrideIfBlank As Long = -1) As Integer
        ' Len of Nothing is 0, so a Nothing value also returns overrideIfBlank.
        If Len(value) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        ' Len counts spaces, so a value of "   " passes the blank check above and reaches the
        ' database as an empty string after Trim. The text is also cut to 100 characters, so two
        ' inputs that differ only after character 100 resolve to the same key.
        d.AddParameter("@BankAccountType", Left(value.Trim, 100))
        d.ExecNonQuery("sptBankAccountTypeValid")
        ' A zero or negative return value becomes 0, so 0 always means "not valid" and never
        ' passes a negative code to the caller.
        If d.ReturnValue > 0 Then Return d.ReturnValue Else Return 0
    End Function
    ''' <summary>
    ''' Returns the value if it's valid for a BillAtType, -1 if blank, -2 if not valid
    ''' </summary>
    ''' <param name="value">Value to be checked</param>
    ''' <returns></returns>
    Public Function validBillAtType(value As String) As Integer
        ' Blank (-1) is kept apart from unrecognised text (-2), so callers can tell a missing
        ' value from a wrong one. "commission only" must match with exactly one inner space.
        Select Case value.ToLower()
            Case "gross"
                Return 0
            Case "net"
                Return 1
            Case "commission only"
                Return 2
            Case ""
                Return -1
            Case Else
                Return -2
        End Select
    End Function
    ''' <summary>
    ''' Returns a validated and fixed UserKey given a UserID and a CompanyKey
    ''' </summary>
    ''' <param name="userID">UserID to be validated and fixed</param>
    ''' <param name="companyKey">CompanyKey of the company which userID is related to</param>
    ''' <returns></returns>
    Public Function validUserID(companyKey As Long, userID As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If Len(userID) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserID", Left(userID.Trim, 100))
        d.ExecNonQuery("sptUserValid")
        If d.ReturnValue > 0 Then Return d.ReturnValue Else Return 0
    End Function
    ''' <summary>
    ''' Returns a validated and fixed UserKey given a UserFullName or Email and a Works CompanyKey
    ''' </summary>
    ''' <param name="FullNameOrEmail">User FullName or Email to be validated and fixed</param>
    ''' <param name="UserType">Employee, Contact or All</param>
    ''' <param name="companyKey">Works CompanyKey</param>
    ''' <returns></returns>
    ''' <remarks>If UserFullName is empty, it will be fixed. If it's not empty and can't fix it, will return 0 </remarks>
    Public Function validUser(companyKey As Long, FullNameOrEmail As String, Optional ByVal UserType As UserType = UserType.All, Optional ByVal overrideIfBlank As Long = -1, Optional ByVal localUserKey As Long = 0) As Long
        ' A blank name with no local key is the only case that returns overrideIfBlank. Every
        ' other path returns a key or 0.
        If Len(FullNameOrEmail) = 0 And localUserKey = 0 Then Return overrideIfBlank
        Dim dv As DataView
        ' A positive localUserKey takes precedence, and the name is ignored. A blank name with a
        ' local key still gets looked up instead of returning overrideIfBlank.
        If localUserKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@UserKey", SqlDbType.Int, localUserKey)
            dv = d.ExecuteDataView("sptUserGet")
        Else
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@FullName", Left(FullNameOrEmail.Trim, 100))
            dv = d.ExecuteDataView("sptUserGetByFullName")
        End If

        ' A failed lookup returns 0, not overrideIfBlank. That keeps "not found" distinct from
        ' "left blank" whenever the caller's default is nonzero.
        If Not d.Populated Then Return 0

        ' The company filter also applies to rows fetched by localUserKey. A key that belongs to
        ' another company resolves to 0.
        Select Case UserType
            Case UserType.Contact
                dv.RowFilter = "OwnerCompanyKey = " & companyKey
            Case UserType.Employee
                dv.RowFilter = "CompanyKey = " & companyKey
            ' All tries the employee match first and falls back to the contact match only when no
            ' employee row survives the filter. A user who matches both ways resolves to the
            ' employee row.
            Case UserType.All
                dv.RowFilter = "CompanyKey = " & companyKey
                If dv.Count = 0 Then dv.RowFilter = "OwnerCompanyKey = " & companyKey
        End Select

        ' Several matching users resolve to the first row left after filtering.
        If dv.Count > 0 Then
            Return u.OverrideNull(dv(0)("UserKey"), 0)
        Else
            Return 0L
        End If
    End Function
    ''' <summary>
    ''' Returns a validated UserKey given a UserFullName or Email and a CompanyKey and a ProjectKey
    ''' </summary>
    ''' <param name="FullNameOrEmail">User FullName or Email to be validated and fixed</param>
    ''' <param name="companyKey">Works CompanyKey</param>
    ''' <param name="projectKey">Project Number in Works</param>
    ''' <returns></returns>
    ''' <remarks>This function will search the user withing the company assigned to the project</remarks>
    Public Function validTeamMember(companyKey As Long, FullNameOrEmail As String, projectKey As Long, Optional ByVal UserType As UserType = UserType.All, Optional ByVal overrideIfBlank As Long = -1, Optional ByVal localUserKey As Long = 0) As Long
        ' The blank rule is checked again here, so a blank name never reaches the project checks.
        If Len(FullNameOrEmail) = 0 And localUserKey = 0 Then Return overrideIfBlank
        Dim retUserKey As Long = 0
        Dim validUserKey As Long = validUser(companyKey, FullNameOrEmail, UserType, overrideIfBlank, localUserKey)
        Dim FoundValid As Boolean = False

        ' Not found from validUser (0) skips both project checks and returns 0.
        If validUserKey > 0 Then
            Dim drUser As DataRow = GetUserRow(validUserKey)
            Dim drProject As DataRow = GetProjectRow(projectKey)
            If Not IsNothing(drUser) And Not IsNothing(drProject) Then
                ' A user counts as a team member outright when the user's company is the project's
                ' company. Otherwise the project assignment lookup below decides.
                If drUser("CompanyKey") = drProject("CompanyKey") Then
                    FoundValid = True
                    retUserKey = drUser("UserKey")
                End If
            End If
            ' Any user the lookup can't confirm for this project returns 0, even though validUser
            ' found the name.
            If Not FoundValid Then   'Try to find assigned project user within the company assigned to the project
                Dim drUserProject As DataRow = GetAssignedProjectUser(projectKey, validUserKey)
                If IsNothing(drUserProject) Then
                    retUserKey = 0
                Else
                    ' The assigned user's key comes from the assignment row, not from the name
                    ' lookup.
                    retUserKey = u.OverrideBlank(drUserProject("UserKey"), 0, "")
                End If
            End If
        End If

        Return retUserKey 'then return the validUser
    End Function
    ''' <summary>
    ''' Returns a validated and fixed CompanyKey given a CompanyName and the UserCompanyKey (Owner Company) who owns that customer
    ''' </summary>
    ''' <param name="companyKey">Works CompanyKey</param>
    ''' <param name="CompanyName">Company name to be validated and fixed</param>
    ''' <returns></returns>
    ''' <remarks>If CompanyName is empty, it will be fixed. If its not empty and can't fix it, will return 0 </remarks>
    Public Function validCompanyName(companyKey As Long,
                                     CompanyName As String,
                                     Optional ByVal overrideIfBlank As Long = -1,
                                     Optional ByVal localCompanyKey As Long = 0) As Long

        If Len(CompanyName) = 0 And localCompanyKey = 0 Then Return overrideIfBlank
        Dim dr As DataRow

        ' A local key is accepted only if that company's OwnerCompanyKey equals companyKey. A
        ' company owned by someone else returns 0 before its key is read.
        If localCompanyKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", localCompanyKey)
            dr = d.ExecuteDataRow("sptCompanyGet")
            If d.Populated Then
                If Not u.OverrideBlank(dr("OwnerCompanyKey"), 0, "") = companyKey Then
                    Return 0
                End If
            End If
        Else
            d.RemoveParameters()
            d.AddParameter("@OwnerCompanyKey", companyKey)
            d.AddParameter("@CompanyName", Left(CompanyName.Trim, 100))
            dr = d.ExecuteDataRow("sptCompanyGetbyCompanyName")
        End If

        ' A missing row from either branch ends here as 0.
        If dr Is Nothing Then Return 0


        Return u.OverrideNull(dr("CompanyKey"))

    End Function
    ''' <summary>
    ''' Returns a valid CompanyKey given a Company phone number
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <param name="CompanyPhone">Phone number of the company to be found</param>
    ''' <returns></returns>
    Public Function validCompanyPhone(companyKey As Long, CompanyPhone As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If Len(CompanyPhone) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@Phone", Left(CompanyPhone.Trim, 100))
        d.AddParameter("@OwnerCompanyKey", companyKey)

        Dim dr As DataRow = d.ExecuteDataRow("sptCompanyGetbyPhone")
        ' The first matching company is used when several share the phone number.
        If dr Is Nothing Then Return 0

        Return u.OverrideNull(dr("CompanyKey"))
    End Function
    ''' <summary>
    ''' Returns a validated and fixed CF_FSID given a FieldSetID and a CompanyKey
    ''' </summary>
    ''' <param name="FieldSetID">FieldSetID to be validated and fixed</param>
    ''' <param name="companyKey">CompanyKey of the company which the field set is related to</param>
    ''' <returns></returns>
    Public Function validFieldSetID(companyKey As Long, FieldSetID As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If Len(FieldSetID) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' FSID is cut to 50 characters, not the 100 used for names.
        d.AddParameter("@FSID", Left(FieldSetID.Trim, 50))
        Dim dr As DataRow = d.ExecuteDataRow("spCF_tFieldSetGetByFSID")
        If dr Is Nothing Then Return 0

        Return u.OverrideNull(dr("FieldSetKey"))
    End Function
    ''' <summary>
    ''' Returns a validated and fixed LeadStatusKey given a LeadStatusName and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <param name="LeadStatusName">LeadStatusName to be found</param>
    ''' <returns></returns>
    Public Function validLeadStatusName(companyKey As Long, LeadStatusName As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If Len(LeadStatusName) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@LeadStatusName", Left(LeadStatusName.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptLeadStatusGetByName")
        If dr Is Nothing Then Return 0

        Return u.OverrideNull(dr("LeadStatusKey"))
    End Function
    ''' <summary>
    ''' Returns a validated and fixed LeadStageKey given a LeadStageName and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <param name="LeadStageName">LeadStageName to be found</param>
    ''' <returns></returns>
    Public Function validLeadStageName(companyKey As Long, LeadStageName As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If Len(LeadStageName) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@LeadStageName", Left(LeadStageName.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptLeadStageGetByName")
        If dr Is Nothing Then Return 0

        Return u.OverrideNull(dr("LeadStageKey"))
    End Function
    ''' <summary>
    ''' Returns a validated and fixed LeadOutcomeKey given a LeadOutcome and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <param name="LeadOutcome">LeadOutcome to be found</param>
    ''' <returns></returns>
    Public Function validLeadOutcome(companyKey As Long, LeadOutcome As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If Len(LeadOutcome) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@LeadOutcome", Left(LeadOutcome.Trim, 100))
        Dim dr As DataRow = d.ExecuteDataRow("sptLeadOutcomeGetByName")
        If dr Is Nothing Then Return 0

        Return u.OverrideNull(dr("LeadOutcomeKey"))
    End Function
    ''' <summary>
    ''' Returns a validated LeadKey given a LeadSubject and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <param name="LeadSubject">LeadSubject to be found</param>
    ''' <returns></returns>
    Public Function validLeadSubject(companyKey As Long, LeadSubject As String, Optional ByVal overrideIfBlank As Long = -1, Optional ContactCompanyKey As Long = -1, Optional ByVal localLeadKey As Long = 0) As Long
        If Len(LeadSubject) = 0 And localLeadKey = 0 Then Return overrideIfBlank
        Dim dv As DataView
        If localLeadKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@LeadKey", localLeadKey)
            dv = d.ExecuteDataView("sptLeadGet")
            If d.Populated Then
                ' Reads the first row of the underlying table rather than the view, before any
                ' RowFilter applies. A lead from another company returns 0.
                If Not u.OverrideBlank(dv.Table.Rows(0).Item("CompanyKey"), 0, "") = companyKey Then
                    Return 0
                End If
            End If
        Else
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@LeadSubject", Left(LeadSubject.Trim, 100))
            dv = d.ExecuteDataView("sptLeadGetBySubject")
        End If
        ' Reached by both branches, so an empty result by key or by subject returns 0.
        If Not d.Populated Then Return 0
        If ContactCompanyKey > 0 Then
            ' A positive ContactCompanyKey keeps only leads for that contact company. The default
            ' of -1 leaves all matches, so a subject shared by several leads resolves to whichever
            ' row comes first.
            dv.RowFilter = "ContactCompanyKey = " & ContactCompanyKey
        End If
        If dv.Count = 0 Then Return 0

        Return u.OverrideNull(dv(0)("LeadKey"), 0)
    End Function
    ''' <summary>
    ''' Returns a validated LeadKey given a LeadID and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <param name="LeadID">LeadID to be found</param>
    ''' <returns></returns>
    Public Function validLeadID(companyKey As Long, LeadID As String, Optional ByVal overrideIfBlank As Long = -1, Optional ByVal localLeadKey As Long = 0) As Long
        If Len(LeadID) = 0 And localLeadKey = 0 Then Return overrideIfBlank
        Dim dv As DataView
        If localLeadKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@LeadKey", localLeadKey)
            dv = d.ExecuteDataView("sptLeadGet")
            If d.Populated Then
                If Not u.OverrideBlank(dv.Table.Rows(0).Item("CompanyKey"), 0, "") = companyKey Then
                    Return 0
                End If
            End If
        Else
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@LeadID", Left(LeadID.Trim, 100))

            dv = d.ExecuteDataView("sptLeadGetByID")
        End If
        ' The first matching lead is used when the ID is not unique.
        If Not d.Populated Then Return 0

        Return u.OverrideNull(dv(0)("LeadKey"), 0)
    End Function
    ''' <summary>
    ''' Returns a validated User LeadKey given a User FullName or Email and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <param name="FullNameOrEmail">User FullName or Email to be found</param>
    ''' <returns></returns>
    Public Function validUserLead(companyKey As Long, FullNameOrEmail As String, Optional ByVal overrideIfBlank As Long = -1, Optional ByVal localUserLeadKey As Long = 0) As Long
        ' Unlike validUser, a positive localUserLeadKey is checked against CompanyKey directly,
        ' and a mismatch returns 0.
        If FullNameOrEmail.Length = 0 And localUserLeadKey = 0 Then Return overrideIfBlank
        Dim dr As DataRow
        If localUserLeadKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@UserLeadKey", localUserLeadKey)
            dr = d.ExecuteDataRow("sptUserLeadGet")
            If d.Populated Then
                If Not u.OverrideBlank(dr("CompanyKey"), 0, "") = companyKey Then Return 0
            End If
        Else
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            ' The name is passed as given, without Trim or the 100-character cut, so surrounding
            ' spaces reach the lookup.
            d.AddParameter("@FullName", FullNameOrEmail)
            dr = d.ExecuteDataRow("sptUserLeadGetByFullName")
        End If
        If Not d.Populated Then Return 0

        Return dr("UserLeadKey")
    End Function
    ''' <summary>
    ''' Returns a validated ClientDivisionKey given a ClientDivisionName, ClientKey and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <returns></returns>
    Public Function validClientDivision(companyKey As Long, clientKey As Long, ClientDivisionName As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If ClientDivisionName.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ClientKey", clientKey)
        ' The division name is passed untrimmed.
        d.AddParameter("@DivisionName", ClientDivisionName)
        Dim dr As DataRow = d.ExecuteDataRow("sptClientDivisionGetByName")
        ' Not found returns 0. A blank name never reaches this point.
        If Not d.Populated Then Return 0
        Return dr("ClientDivisionKey")
    End Function
    ''' <summary>
    ''' Returns a validated ClientDivisionKey given a ClientDivisionName and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <returns></returns>
    Public Function validClientDivisionName(companyKey As Long, ClientDivisionName As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If ClientDivisionName.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@DivisionName", ClientDivisionName)
        Dim dr As DataRow = d.ExecuteDataRow("sptClientDivisionGetByNameAPI")
        If Not d.Populated Then Return 0
        Return dr("ClientDivisionKey")
    End Function
    ''' <summary>
    ''' Returns a validated ClientProductKey given a ClientProductName, ClientKey and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <returns></returns>
    Public Function validClientProduct(companyKey As Long, clientKey As Long, clientDivisionKey As Long, ClientProductName As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If ClientProductName.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ClientKey", clientKey)
        d.AddParameter("@ClientDivisionKey", u.DBValue(clientDivisionKey, -1))
        d.AddParameter("@ProductName", ClientProductName)
        Dim dr As DataRow = d.ExecuteDataRow("sptClientProductGetByName")
        If Not d.Populated Then Return 0
        Return dr("ClientProductKey")
    End Function
    ''' <summary>
    ''' Returns a validated ClientProductKey given a ClientProductName and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">UserCompanyKey of the owner company</param>
    ''' <returns></returns>
    Public Function validClientProductName(companyKey As Long, ClientProductName As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If ClientProductName.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProductName", ClientProductName)
        Dim dr As DataRow = d.ExecuteDataRow("sptClientProductGetByNameAPI")
        If Not d.Populated Then Return 0
        Return dr("ClientProductKey")
    End Function
    ''' <summary>
    ''' Returns the Folder key given a Name and a UserKey
    ''' </summary>
    ''' <param name="userKey">User unique key</param>
    ''' <param name="folderName">Name of the Folder</param>
    ''' <param name="entity">Entity of the Folder</param>
    ''' <returns></returns>
    Public Function validFolderAdd(userKey As Long, folderName As String, entity As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        ' The return value goes back unchanged, with no clamp to 0 as in the other lookups. A zero
        ' or negative value from the procedure reaches the caller as is.
        If Len(folderName) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        ' Folder names are cut to 200 characters.
        d.AddParameter("@FolderName", Left(folderName.Trim, 200))
        d.AddParameter("@Entity", entity)
        d.ExecNonQuery("sptCMFolderAddValid")
        Return d.ReturnValue
    End Function
    ''' <summary>
    ''' Returns the value if it's valid for a Approval Status, 0 if not
    ''' </summary>
    ''' <param name="value">Value to be checked</param>
    ''' <returns></returns>
    Public Function validExpenseReportApprovalStatus(value As String) As Integer
        ' Blank counts as "unsubmitted" (1), so 0 is returned only for text that matches none of
        ' the four statuses.
        Select Case value.ToLower()
            Case "", "unsubmitted"
                Return 1
            Case "submitted"
                Return 2
            Case "rejected"
                Return 3
            Case "approved"
                Return 4
            Case Else
                Return 0
        End Select
    End Function
    ''' <summary>
    ''' Returns a validated and fixed MarketingListKey given a marketing list name and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">CompanyKey of the company which marketing list is owner company</param>
    ''' <param name="listName">Marketing List name to be validated and fixed</param>
    ''' <returns>Marketing List Key</returns> 
    Public Function validMarketingList(companyKey As Long, listName As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If Len(listName) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' List names are cut to 500 characters.
        d.AddParameter("@ListName", Left(listName.Trim, 500))
        d.ExecNonQuery("sptMarketingListValid")
        If d.ReturnValue > 0 Then Return d.ReturnValue Else Return 0
    End Function
    ''' <summary>
    ''' Returns a valid and fixed SecurityGroup given a SecurityGroup name
    ''' </summary>
    ''' <param name="securityGroup">SecurityGroup term to be checked </param>
    ''' <returns></returns>
    Public Function validSecurityGroup(companyKey As Long, securityGroup As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        ' .Length throws on Nothing, unlike the Len checks elsewhere, so callers must pass a
        ' string, even an empty one. The same holds for every method below that tests .Length.
        If securityGroup.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' Only active groups are loaded. An inactive group with a matching name returns 0.
        d.AddParameter("@Active", 1L)
        Dim dv As DataView = d.ExecuteDataView("sptSecurityGroupGetCompanyList")
        ' Single quotes are doubled so that a group name containing an apostrophe still forms a
        ' valid RowFilter literal instead of breaking the expression.
        dv.RowFilter = "GroupName = '" & securityGroup.Replace("'", "''") & "'"
        If dv.Count = 0 Then
            Return 0
        Else
            Return dv(0)("SecurityGroupKey")
        End If
    End Function
    ''' <summary>
    ''' Returns a validated and fixed ServiceKey given a service code and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">CompanyKey of the company which service is owned by</param>
    ''' <param name="serviceCode">Service code to be validated and fixed</param>
    ''' <returns>Service Key</returns>
    Public Function validService(companyKey As Long, serviceCode As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If serviceCode.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' The text may be a service name or a code, and it is passed untrimmed.
        d.AddParameter("@ServiceNameOrCode", serviceCode)
        d.ExecNonQuery("sptServiceValid")
        If d.ReturnValue > 0 Then Return d.ReturnValue Else Return 0
    End Function

    Public Function validProjectService(projectKey As Long, serviceKey As Long) As Long
        ' A zero serviceKey returns 0 without querying the project. This method has no blank
        ' default.
        If u.OverrideBlank(serviceKey, 0, "") = 0 Then Return 0
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@ServiceKey", serviceKey)
        d.ExecNonQuery("sptProjectServiceValid")
        If d.ReturnValue > 0 Then Return d.ReturnValue Else Return 0
    End Function
    ''' <summary>
    ''' Returns a validated and fixed TitleKey given a title name and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">CompanyKey of the company which title is owned by</param>
    ''' <param name="titleNameOrID">Title name to be validated and fixed</param>
    ''' <returns></returns>
    Public Function validTitle(companyKey As Long, titleNameOrID As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If titleNameOrID.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' The text may be a title name or an ID, and it is passed untrimmed.
        d.AddParameter("@TitleNameOrID", titleNameOrID)
        d.ExecNonQuery("sptTitleValid")
        If d.ReturnValue > 0 Then Return d.ReturnValue Else Return 0
    End Function
    ''' <summary>
    ''' Returns a validated and fixed SkillKey given a skill name and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">CompanyKey of the company which skill is owned by</param>
    ''' <param name="skillName">Skill name to be validated and fixed</param>
    ''' <returns></returns>
    Public Function validSkill(companyKey As Long, skillName As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If Len(skillName) = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' Skill names are cut to 300 characters.
        d.AddParameter("@SkillName", Left(skillName.Trim, 300))
        d.ExecNonQuery("sptSkillValid")
        If d.ReturnValue > 0 Then Return d.ReturnValue Else Return 0
    End Function
    ''' <summary>
    ''' Returns a validated and fixed PurchaseOrderKey given a purchase number and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">CompanyKey of the owner company assigned to the purchase order number</param>
    ''' <param name="purchaseOrderNumber">PO Number to be validated and fixed</param>
    ''' <returns>PO Key</returns>
    Public Function validPurchaseOrder(companyKey As Long, purchaseOrderNumber As String, Optional ByVal restrictToKind As Integer = 0, Optional ByVal overrideIfBlank As Long = -1) As Long
        ' restrictToKind defaults to 0, which still filters to POKind = 0 rows. Only a negative
        ' value turns the filter off. For example, -1 returns the first matching PO of any kind,
        ' while the default skips POs of any other kind.
        If purchaseOrderNumber.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@PurchaseOrderNumber", purchaseOrderNumber)
        Dim dv As DataView = d.ExecuteDataView("sptPurchaseOrderValid")
        If d.Populated Then
            If Not restrictToKind < 0 Then
                ' Several POs with the same number resolve to the first row of the allowed kind.
                dv.RowFilter = "POKind = " & u.OverrideBlank(restrictToKind, 0, "")
            End If
            If dv.Count > 0 Then Return dv(0)("PurchaseOrderKey") Else Return 0
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Returns a validated and fixed CF_tSpecSheet SpecSheetKey given a solution id and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">CompanyKey of the owner company assigned to the solution id</param>
    ''' <param name="id">Solution ID to be validated and fixed</param>
    ''' <returns>Solution key</returns>
    Public Function validSpecSheet(companyKey As Long, id As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If id.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ID", id)
        Dim dv As DataView = d.ExecuteDataView("sptSpecSheetValid")
        If d.Populated Then
            If dv.Count > 0 Then Return dv(0)("SpecSheetKey") Else Return 0
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Returns a validated and fixed CompanyMediaKey given a station id, a mediaKind and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">CompanyKey of the owner company assigned to the station id</param>
    ''' <param name="id">Station ID</param>
    ''' <param name="mediaKind">Media Kind</param>
    ''' <returns>Company media key</returns>
    Public Function validCompanyMediaID(companyKey As Long, id As String, mediaKind As Short, Optional ByVal overrideIfBlank As Long = -1) As Long
        If id.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@MediaKind", mediaKind)
        d.AddParameter("@StationID", id)
        Dim dv As DataView = d.ExecuteDataView("sptCompanyMediaGetByStationID")
        If d.Populated Then
            ' Both the populated flag and a non-empty view are required before the first row is
            ' read.
            If dv.Count > 0 Then Return dv(0)("CompanyMediaKey") Else Return 0
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Uses the same procedure as validCompanyMediaID but returns the whole row and has no blank
    ''' check. An empty id is still sent to the lookup.
    ''' </summary>
    Public Function getCompanyMediaByID(companyKey As Long, id As String, mediaKind As Short) As DataRow
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@MediaKind", mediaKind)
        d.AddParameter("@StationID", id)
        Return d.ExecuteDataRow("sptCompanyMediaGetByStationID")
    End Function
    ''' <summary>
    ''' Returns a validated and fixed JournalEntryKey given a journal number and a CompanyKey
    ''' </summary>
    ''' <param name="companyKey">CompanyKey of the owner company assigned to the journal entry</param>
    ''' <param name="journalNumber">Journal Number to be validated and fixed</param>
    ''' <returns>Journal Entry Key</returns>
    Public Function validJournalEntry(companyKey As Long, journalNumber As String, Optional ByVal overrideIfBlank As Long = -1) As Long
        If journalNumber.Length = 0 Then Return overrideIfBlank
        d.RemoveParameters()
        d.AddParameter("@JournalNumber", journalNumber)
        d.AddParameter("@CompanyKey", companyKey)
        Dim dr As DataRow = d.ExecuteDataRow("sptJournalEntryGet")
        ' Only the populated flag guards the row read. Any other outcome returns 0.
        If d.Populated Then Return dr("JournalEntryKey") Else Return 0
    End Function

#End Region

End Class
