' Handles client requests to recalculate labor rates on a project's unbilled time entries, to
' delete a company, and to clear a company's custom logo; it also holds a private check of the
' caller's GL company restriction preference. Each public request method starts with initRequest,
' reads its inputs from parms and returns response, with failures reported through appendError.
' deleteCompany loads the caller's delete and edit rights into the canDeleteCompanies and
' canEditOtherCompanies fields before calling deleteCompanyByKey, which reads them, so those
' fields must be set before any other call to deleteCompanyByKey. All database work goes through
' the shared d object, whose parameter list is cleared before each command.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Drawing.Imaging
Imports GALTEVIO.Framework
Imports Google.Ads.Common

Namespace sales
Partial Public Class Company

    Inherits RemoteObjectHandler
    Implements IValidation

    ' ********************************************************************************
    '   recalcLaborRates
    '	
    '	Not sure how this should handle C012 filtering by clients or other filtering.
    '	Should at least handle it as they have access to see it.
    '
    '	Note: SQL takes care of the C012 security by starting from the C012 table	
    '
    '   Revision History
    '       Date        Reason
    '       9/10/09     Reset error flag before transfer loop
    ' ********************************************************************************
    Public Function recalcLaborRates(ByVal request As ASObject) As ASObject
        Dim projectKey As Int64
        Dim options As ASObject
        Dim recalcPostedToWIP As Integer
        Dim useDateRange As Integer
        Dim errorFlag As Boolean
        Dim ep As DataView
        Dim epr As DataRowView
        Dim timeTranKey As Int64
        Dim newRate As Double
        Dim Functions As Functions

        ' When initRequest fails, response is returned untouched and no database work is done.
        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' Blank or missing keys and options become 0, so an absent DateRange means no date filter
        ' and an absent RecalcPostedToWIP means only entries never posted to WIP are recalculated.
        projectKey = u.OverrideBlank(parms("projectKey"), 0, "")
        options = parms("options")
        recalcPostedToWIP = u.OverrideBlank(options("RecalcPostedToWIP"), 0, "")
        useDateRange = u.OverrideBlank(options("DateRange"), 0, "")

        errorFlag = False

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@OnlyUnbilled", 1, 0, 0)
        ' The date bounds are sent only when DateRange is nonzero; otherwise the procedure gets no
        ' date parameters at all.
        If useDateRange <> 0 Then
            d.AddParameter("@StartDate", options("StartDate"), 0, 0)
            d.AddParameter("@EndDate", options("EndDate"), 0, 0)
        End If
        ep = d.ExecuteDataView("spvWIP_TimeGetProject")

        ' The filter decides which of the two update paths a row can reach. With RecalcPostedToWIP
        ' 0 only rows with both posting keys 0 remain, so every row takes the direct sptTimeUpdate
        ' path. Otherwise a row posted in but not out, such as WIPPostingInKey 57 and
        ' WIPPostingOutKey 0, also passes and goes through sptTimeUpdateTransfer.
        If recalcPostedToWIP = 0 Then
            ep.RowFilter = "WIPPostingInKey = 0 and WIPPostingOutKey = 0"
        Else
            ep.RowFilter = "WIPPostingOutKey = 0"
        End If

        For Each epr In ep
            ' A null posting-in key counts as 0, i.e. not yet posted to WIP.
            timeTranKey = u.OverrideNull(epr("WIPPostingInKey"), 0)

            ' get the new labor rate
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", epr("UserKey"), 0, 0)
            d.AddParameter("@ProjectKey", epr("ProjectKey"), 0, 0)
            d.AddParameter("@TaskKey", epr("TaskKey"), 0, 0)
            d.AddParameter("@ServiceKey", epr("ServiceKey"), 0, 0)
            d.AddParameter("@RateLevel", epr("RateLevel"), 0, 0)
            d.AddParameter("@oHourlyRate", SqlDbType.Money, ParameterDirection.Output)
            d.ExecNonQuery("sptTimeGetRate")

            ' A null rate is read as 0, so the entry is written with a zero rate rather than
            ' skipped.
            newRate = u.OverrideNull(d.GetParameterValue("@oHourlyRate"), 0, 2)

            ' Entries not in WIP are rewritten in place; posted entries instead go through the
            ' transfer procedure, which takes the request's TransferDate and the recalc marker.
            If timeTranKey = 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@TimeKey", epr("TimeKey"), 0, 0)
                d.AddParameter("@ProjectKey", epr("ProjectKey"), 0, 0)
                d.AddParameter("@TaskKey", epr("TaskKey"), 0, 0)
                d.AddParameter("@ServiceKey", epr("ServiceKey"), 0, 0)
                d.AddParameter("@RateLevel", epr("RateLevel"), 0, 0)
                d.AddParameter("@ActualRate", newRate, 0, 0)

                d.ExecNonQuery("sptTimeUpdate")
            Else
                d.RemoveParameters(False)
                d.AddParameter("@TimeKey", epr("TimeKey"), 0, 0)
                d.AddParameter("@ServiceKey", epr("ServiceKey"), 0, 0)
                d.AddParameter("@RateLevel", epr("RateLevel"), 0, 0)
                d.AddParameter("@ActualRate", newRate, 0, 0)
                d.AddParameter("@TransferDate", u.DBValue(options("TransferDate")), 0, 0)
                d.AddParameter("@Comments", DBNull.Value, 0, 0)
                d.AddParameter("@RecalcLaborRate", 1, 0, 0)
                d.ExecNonQuery("sptTimeUpdateTransfer")
            End If
            ' The flag is set after every processed row, so the rollup below runs whenever at
            ' least one filtered row existed, and is skipped when the filter left nothing.
            errorFlag = True
        Next

        If errorFlag Then
            Functions = New Functions
            ' The project rollup runs once after the loop rather than per row, so totals are
            ' refreshed after all rates have changed.
            Functions.ProjectRollup(0, projectKey, 1, 1, 1, 1, 1, 1, 0)
        End If


        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Reads the RestrictToGLCompany preference of the caller's company, using the user's owner
    ''' company when set and the user's own company otherwise; a null preference counts as 0.
    ''' </summary>
    Protected Function restrictToGLCompany() As Boolean

        Dim resultSet As Integer
        Dim sqlquery As String

        sqlquery = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        sqlquery = sqlquery & " from tUser u (nolock) "
        sqlquery = sqlquery & " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        sqlquery = sqlquery & " Where u.UserKey = @UserKey"
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey, 0, 0)
        resultSet = d.ExecScalar(CommandType.Text, sqlquery)

        ' Only a stored value of exactly 1 gives True.
        If resultSet = 1 Then
            Return True

        Else
            Return False

        End If

    End Function

    Public Function deleteCompany(ByVal request As ASObject) As ASObject

        Dim lDeleteCompanyKey As Int64
        Dim Functions As Functions

        If Not initRequest(request, True, False) Then
            Return response
        End If

        lDeleteCompanyKey = u.OverrideBlank(parms("CompanyKey"), 0, "")
        ' A missing, blank or non-positive key returns without checking rights or touching data.
        If lDeleteCompanyKey <= 0 Then
            Return response
        End If

        Functions = New Functions
        ' These rights are stored in class fields rather than passed, because deleteCompanyByKey
        ' reads them from there.
        canDeleteCompanies = Functions.GetUserRight(userKey, "deleteCompanies")
        canEditOtherCompanies = Functions.GetUserRight(userKey, "editOtherCompanies")

        ' The Boolean result is ignored; any refusal reason reaches the client only through errors
        ' appended to response.
        deleteCompanyByKey(lDeleteCompanyKey, userKey, companyKey)


        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Deletes a company in two passes of sptCompanyDelete: a check-only pass that reports blocking
    ''' links, then the real delete after the company's contacts and activities are removed. Returns
    ''' True only when the final delete succeeds and the event is logged.
    ''' </summary>
    Public Function deleteCompanyByKey(ByVal DeleteCompanyKey As Int64, ByVal lUserKey As Int64, ByVal lCompanyKey As Int64) As Boolean

        Dim Functions As Functions
        Dim DBSession As DBSession
        Dim thisRow As DataRow
        Dim userContactOwnerKey As Int64
        Dim companyName As String
        Dim contactOwnerName As String
        Dim Contact As Contact
        Dim Activity As Activity


        ' Without the delete right the method returns False with no error message.
        If Not canDeleteCompanies Then
            Return False
        End If

        Functions = New Functions
        DBSession = New DBSession
        ' The session is loaded for the userKey field, not the lUserKey parameter, and is used
        ' later to log the deletion.
        DBSession.Load("user", userKey, False)

        thisRow = Functions.GetCompanyRow(DeleteCompanyKey)
        ' Name and owner are read before any deletion so the log entry can still show them once
        ' the row is gone.
        companyName = Functions.GetCompanyName(DeleteCompanyKey)
        contactOwnerName = ""
        ' When no row is found the ownership check is skipped and the delete still proceeds.
        If Not thisRow Is Nothing Then
            userContactOwnerKey = u.OverrideNull((thisRow)("ContactOwnerKey"), 0)
            If userContactOwnerKey > 0 Then
                contactOwnerName = Functions.GetUserName(userContactOwnerKey)
            End If

            If Not canEditOtherCompanies Then
                ' Without the right to edit other companies, only the company's contact owner may
                ' delete it; an unowned company (owner 0) is refused for everyone else.
                If userContactOwnerKey <> lUserKey Then
                    Return False
                End If
            End If

        End If

        ' First check to see whether this company is tied to certain other elements which would prevent the company from
        ' being deleted even if the delete fields are checked.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", DeleteCompanyKey, 0, 0)
        ' With @DeleteRestrictOnly 1 the procedure is used only to find links that block deletion,
        ' before any contacts or activities are removed.
        d.AddParameter("@DeleteRestrictOnly", 1, 0, 0)
        d.ExecNonQuery("sptCompanyDelete")

        ' A database error count above 0 returns False with no message of its own. A negative
        ' return value maps to a message; for example -4 appends the Projects message and stops
        ' before anything is deleted.
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -2
                        appendError("The Company could not be deleted because it is tied to one or more Receipts", "row", "", "")
                    Case -3
                        appendError("The Company could not be deleted because it is tied to one or more Client Invoices", "row", "", "")
                    Case -4
                        appendError("The Company could not be deleted because it is tied to one or more Projects", "row", "", "")
                    Case -5
                        appendError("The Company could not be deleted because it is tied to one or more Purchase Orders", "row", "", "")
                    Case -6
                        appendError("The Company could not be deleted because it is tied to one or more Vendor Invoices", "row", "", "")
                    Case -7
                        appendError("The Company could not be deleted because it is tied to one or more Payments", "row", "", "")
                    Case -8
                        appendError("The Company could not be deleted because it is tied to one or more Vendor Invoice Lines", "row", "", "")
                    Case -9
                        appendError("The Company could not be deleted because it is tied to one or more Project Requests", "row", "", "")
                    Case -10
                        appendError("The Company could not be deleted because it is tied to one or more Media Estimates", "row", "", "")
                    Case -11
                        appendError("The Company could not be deleted because it is tied to one or more Campaigns", "row", "", "")
                    Case -12
                        appendError("The Company could not be deleted because it is tied to one or more Publications or Stations", "row", "", "")
                    Case -13
                        appendError("The Company could not be deleted because it is tied to one or more Opportunities", "row", "", "")
                    Case -14
                        appendError("The Company could not be deleted because it is tied to one or more Retainers", "row", "", "")
                    Case Else
                        appendError(d.ReturnValue & ": An unexpected error occurred when deleting the Company", "row", "", "")
                End Select
                ' Nothing in a Boolean function comes back as False.
                Return Nothing
            End If
        Else
            Return False
        End If

        Contact = New Contact
        Activity = New Activity

        ' Delete all contacts and activites tied to this company
        Try
            Contact.deleteAllContactsForACompany(DeleteCompanyKey, userKey, companyKey)
        Catch ex As Exception
            ' ignore the error
        End Try

        Try
            Activity.deleteAllForAnEntity("tCompany", DeleteCompanyKey, userKey, companyKey)
        Catch ex As Exception
            ' ignore the error
        End Try

        ' Passing False makes deleteLogoByKey return at once, so no logo update runs here.
        deleteLogoByKey(DeleteCompanyKey, False)

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", DeleteCompanyKey, 0, 0)
        ' The real delete can still refuse; -20 is a code checked only in this pass. A refusal at
        ' this point comes after contacts and activities have already been removed.
        d.AddParameter("@DeleteRestrictOnly", 0, 0, 0)
        d.ExecNonQuery("sptCompanyDelete")

        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -2
                        appendError("The Company could not be deleted because it is tied to one or more Receipts", "row", "", "")
                    Case -3
                        appendError("The Company could not be deleted because it is tied to one or more Client Invoices", "row", "", "")
                    Case -4
                        appendError("The Company could not be deleted because it is tied to one or more Projects", "row", "", "")
                    Case -5
                        appendError("The Company could not be deleted because it is tied to one or more Purchase Orders", "row", "", "")
                    Case -6
                        appendError("The Company could not be deleted because it is tied to one or more Vendor Invoices", "row", "", "")
                    Case -7
                        appendError("The Company could not be deleted because it is tied to one or more Payments", "row", "", "")
                    Case -8
                        appendError("The Company could not be deleted because it is tied to one or more Vendor Invoice Lines", "row", "", "")
                    Case -9
                        appendError("The Company could not be deleted because it is tied to one or more Project Requests", "row", "", "")
                    Case -10
                        appendError("The Company could not be deleted because it is tied to one or more Media Estimates", "row", "", "")
                    Case -11
                        appendError("The Company could not be deleted because it is tied to one or more Campaigns", "row", "", "")
                    Case -12
                        appendError("The Company could not be deleted because it is tied to one or more Publications or Stations", "row", "", "")
                    Case -13
                        appendError("The Company could not be deleted because it is tied to one or more Opportunities", "row", "", "")
                    Case -14
                        appendError("The Company could not be deleted because it is tied to one or more Retainers", "row", "", "")
                    Case -20
                        appendError("The company could not be deleted because it is tied to transactions or projects", "row", "", "")
                    Case Else
                        appendError(d.ReturnValue & ": An unexpected error occurred when deleting the Company", "row", "", "")
                End Select
                Return False
            Else
                ' The event is written only when the procedure returns a non-negative value, using
                ' the name and owner captured before the deletion.
                Functions.LogEvent(DBSession, "Company", DeleteCompanyKey, "Deleted", 0, "Company " & companyName & " was deleted", contactOwnerName, "", 0)

            End If
        Else
            Return False
        End If


        Return True

    End Function


    ''' <summary>
    ''' Clears the company's custom logo (tCompany.CustomLogo, which updateLogo sets). When the company row
    ''' itself is being deleted (updateCompany False) the logo goes with the row.
    ''' </summary>
    Private Sub deleteLogoByKey(ByVal logoCompanyKey As Long, ByVal updateCompany As Boolean)
        ' Only callers passing True issue the update; the company row itself is kept.
        If Not updateCompany Then Return
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", logoCompanyKey, 0, 0)
        d.ExecNonQuery(CommandType.Text, "Update tCompany SET CustomLogo = NULL WHERE CompanyKey = @CompanyKey", True)
    End Sub

    ' deletes the logo if any
    Public Function deleteLogo(ByVal request As ASObject) As ASObject

        Dim lCompanyKey As Int64

        If Not initRequest(request, True, False) Then
            Return response
        End If

        lCompanyKey = u.OverrideBlank(parms("CompanyKey"), 0, "")
        ' A missing, blank or non-positive key returns without any update.
        If lCompanyKey <= 0 Then
            Return response
        End If

        ' the only reason we want to do it this way is so it handles both the systemy delete
        ' and the deleteing followed by an update of nothing so this function will call the same
        ' thing  wee cant delete the logo yet cuae the company is being deleted
        Try
            ' True makes the logo column be set to NULL now; an exception is turned into an error
            ' entry on the response instead of being thrown to the caller.
            deleteLogoByKey(lCompanyKey, True)
        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try


        setEndTime()
        Return response

    End Function


End Class
End Namespace
