' Handles revenue forecast requests, where each public handler first runs initRequest and returns
' the response unchanged if it fails, then calls a stored procedure or text SQL and builds its
' reply through addTable, appendError and setResponse. generate saves a new forecast header when
' no key above zero was sent, then runs the item search with that key. recalcLoop and
' regenerateLoop return a table along with the procedure's return value as a flag.
' notifyAccountManagers groups unreviewed detail rows by account manager email and sends one email
' per address. It then sets those rows' ReviewComplete to 2, while markItemsAsReviewed sets it to
' 3.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.XMLTemplateBase


Namespace sales

''' <summary>
''' Overrides the base class's getData, updateData and deleteData and adds forecast-specific
''' handlers, all sharing the parms, response and error state that initRequest prepares.
''' </summary>
Public Class Forecast
    Inherits TransactionEntryBase

    ''' <summary>
    ''' Creates a forecast and populates it. When the incoming key is not above 0, updateHeader
    ''' saves the header first, and findItems runs only if a key above 0 came back; the response
    ''' reports whatever key resulted.
    ''' </summary>
    Public Function generate(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim header As ASObject = parms("item")
        Dim forecastKey As Long = u.OverrideBlank(header("ForecastKey"), 0, "")
        If Not (forecastKey > 0) Then
            forecastKey = updateHeader(header)
            ' The new key is written back into the header because findItems reads ForecastKey from
            ' the same object; without this it would search with the old key.
            header("ForecastKey") = forecastKey
        End If

        If forecastKey > 0 Then
            findItems(header)
        End If

        response("ForecastKey") = forecastKey
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns GLBudgetKey 0 when no forecast key above 0 is sent, when the procedure returns a
    ''' negative value, or when it throws; only a non-negative return value becomes the budget key.
    ''' </summary>
    Public Function createBudget(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim forecastKey As Long = u.OverrideBlank(parms("ForecastKey"), 0, "")
        Dim glBudgetKey As Long
        If forecastKey > 0 Then
            Try
                d.RemoveParameters(False)
                d.AddParameter("@ForecastKey", u.OverrideBlank(parms("ForecastKey"), 0, ""), 0, 0)
                d.AddParameter("@GLBudgetKey", u.OverrideBlank(parms("GLBudgetKey"), 0, ""), 0, 0)
                d.AddParameter("@Gross", u.OverrideBlank(parms("Gross"), 0, ""), 0, 0)
                d.AddParameter("@Net", u.OverrideBlank(parms("Net"), 0, ""), 0, 0)
                d.ExecNonQuery("sptForecastCreateBudget")
                ' If the procedure returns 17, GLBudgetKey is 17. A return of -4 or -2 adds the
                ' matching message, while any other negative value leaves the key at 0 with no
                ' error added.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -4
                            appendError("Please setup default sales, expense and forecast accounts in GL Tracking Options", "row", "", "")
                        Case -2
                            appendError("An error occurred when inserting budget data", "row", "", "")
                    End Select
                Else
                    glBudgetKey = d.ReturnValue
                End If
            Catch ex As Exception
                appendError("The budget could not be created, an unexpected error occurred. " & ex.Message, "row", "", "")
            End Try
        End If
        response("GLBudgetKey") = glBudgetKey
        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs the recalculation procedure once and returns its rows as "table", with its return value
    ''' as RecalcNeeded; with no key above 0 the reply holds only RecalcNeeded 0.
    ''' </summary>
    Public Function recalcLoop(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim forecastKey As Long = u.OverrideBlank(parms("ForecastKey"), 0, "")
        Dim recalcNeeded As Integer
        If forecastKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ForecastKey", parms("ForecastKey"), 0, 0)
            Dim dt As DataTable = d.ExecuteDataTable("sptForecastRecalcLoop")
            addTable(dt, "table", "")
            recalcNeeded = CInt(d.ReturnValue)
        End If
        response("RecalcNeeded") = recalcNeeded
        Return setResponse()
    End Function

    ''' <summary>
    ''' Refreshes updated detail rows through sptForecastRefreshUpdated and returns its rows plus
    ''' RegenerateNeeded from the procedure's return value.
    ''' </summary>
    Public Function regenerateLoop(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim sql As String = ""
        Dim forceRegenerateProjects As Integer = CInt(u.OverrideBlank(parms("ForceRegenerateProjects"), 0, ""))
        Dim forecastKey As Long = u.OverrideBlank(parms("ForecastKey"), 0, "")

        ' When ForceRegenerateProjects is 1, approved and potential project rows of this forecast
        ' are flagged with RegenerateNeeded = 1 before the refresh procedure runs, so the refresh
        ' sees them as needing regeneration.
        If forceRegenerateProjects = 1 Then
            sql = "Update tForecastDetail set RegenerateNeeded = 1 where ForecastKey = " & forecastKey
            sql &= " and Entity in ('tProject-Approved', 'tProject-Potential') "
            d.ExecNonQuery(CommandType.Text, sql, True)
        End If
        Dim regenerateNeeded As Integer
        If forecastKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ForecastKey", parms("ForecastKey"), 0, 0)
            Dim dt As DataTable = d.ExecuteDataTable("sptForecastRefreshUpdated")
            addTable(dt, "table", "")
            regenerateNeeded = CInt(d.ReturnValue)
        End If
        response("RegenerateNeeded") = regenerateNeeded
        Return setResponse()
    End Function

    ''' <summary>
    ''' sptForecastGetDetail yields two result sets: the header in table 0, sent as "forecast", and
    ''' the detail rows in table 1, sent as "forecastDetail".
    ''' </summary>
    Public Overrides Function getData(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        If u.OverrideNull(parms("ForecastKey"), 0) > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ForecastKey", parms("ForecastKey"), 0, 0)
            Dim ds As DataSet = d.ExecuteDataset("sptForecastGetDetail")
            addTable(ds.Tables(0), "forecast", "")
            addTable(ds.Tables(1), "forecastDetail", "")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves the "forecast" header object; the key that updateHeader returns is not placed in the
    ''' response, so the caller gets only errors back.
    ''' </summary>
    Public Overrides Function updateData(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim header As Object = parms("forecast")
        updateHeader(header)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Inserts or updates the header through sptForecastUpdate and returns the procedure's return
    ''' value, which generate treats as the forecast key when it is above 0. CompanyKey and
    ''' CreatedBy come from the request context, not from the item, and exceptions become row errors
    ''' instead of propagating.
    ''' </summary>
    Private Function updateHeader(item As ASObject) As Long
        Try
            d.RemoveParameters(False)
            d.AddParameter("@ForecastKey", u.OverrideBlank(item("ForecastKey"), 0, ""), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ForecastName", u.OverrideBlank(item("ForecastName"), ""), 0, 0)
            d.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(item("GLCompanyKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@StartMonth", u.OverrideBlank(item("StartMonth"), 0, ""), 0, 0)
            d.AddParameter("@StartYear", u.OverrideBlank(item("StartYear"), 0, ""), 0, 0)
            d.AddParameter("@SpreadExpense", u.OverrideBlank(item("SpreadExpense"), 0, ""), 0, 0)
            d.AddParameter("@CreatedBy", userKey, 0, 0)
            d.ExecNonQuery("sptForecastUpdate")
        Catch ex As Exception
            appendError("The record could not be updated, an unexpected error occurred. " & ex.Message, "row", "", "")
        End Try

        Return d.ReturnValue

    End Function

    Private Sub findItems(item As ASObject)
        Try
            d.RemoveParameters(False)
            d.AddParameter("@ForecastKey", u.OverrideBlank(item("ForecastKey"), 0, ""), 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@Opportunities", u.OverrideBlank(item("Opp"), 0, ""), 0, 0)
            d.AddParameter("@PotentialProjects", u.OverrideBlank(item("PotProj"), 0, ""), 0, 0)
            d.AddParameter("@ApprovedProjects", u.OverrideBlank(item("AppProj"), 0, ""), 0, 0)
            d.AddParameter("@Retainers", u.OverrideBlank(item("Ret"), 0, ""), 0, 0)
            d.AddParameter("@Invoices", u.OverrideBlank(item("Inv"), 0, ""), 0, 0)
            d.AddParameter("@JE", 0, 0, 0)
            d.ExecNonQuery("sptForecastFindItems")
        Catch ex As Exception
            appendError("Items for the forecast could not be found, an unexpected error occurred. " & ex.Message, "row", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Calls deleteLine once per item in order; deleteLine has no error handling, so an exception
    ''' in it propagates out of this handler.
    ''' </summary>
    Public Function deleteItems(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim items As Array = parms("items")
        For Each item As ASObject In items
            deleteLine(item)
        Next
        Return setResponse()
    End Function

    ''' <summary>
    ''' The key list starts with "0" so the IN clause is never empty, and each key passes through
    ''' CLng(Val(...)). For example, keys 12 and 40 give "0,12,40", and those rows get
    ''' ReviewComplete 3, the reviewed state that notifyAccountManagers skips.
    ''' </summary>
    Public Function markItemsAsReviewed(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim items As Array = parms("items")
        Dim detailKeys As String = "0"
        For Each item As Object In items
            detailKeys &= "," & CLng(Val(u.OverrideBlank(item("ForecastDetailKey"), "0")))
        Next
        Dim sql As String = "update tForecastDetail set ReviewComplete = 3 where ForecastDetailKey in (" & detailKeys & ")"
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, sql, True)
        Return setResponse()
    End Function

    Private Function updateLine(item As ASObject) As Long
        d.RemoveParameters(False)
        d.AddParameter("@CampaignSegmentKey", u.OverrideBlank(item("CampaignSegmentKey"), 0, ""), 0, 0)
        d.AddParameter("@CampaignKey", u.DBValue(u.OverrideBlank(item("CampaignKey"), 0, ""), 0), 0, 0)
        d.AddParameter("@SegmentName", u.DBValue(item("SegmentName")), 0, 0)
        d.AddParameter("@SegmentDescription", u.DBValue(item("SegmentDescription")), 0, 0)
        d.AddParameter("@DisplayOrder", u.OverrideBlank(item("DisplayOrder"), 0, ""), 0, 0)
        d.AddParameter("@PlanStart", u.DBDateValue(item("PlanStart"), False), 0, 0)
        d.AddParameter("@PlanComplete", u.DBDateValue(item("PlanComplete"), False), 0, 0)
        d.AddParameter("@ProjectTypeKey", u.DBValue(u.OverrideBlank(item("ProjectTypeKey"), 0, ""), 0), 0, 0)
        d.AddParameter("@LeadKey", u.DBValue(u.OverrideBlank(item("LeadKey"), 0, ""), 0), 0, 0)
        d.ExecNonQuery("sptCampaignSegmentUpdate")
        Return d.ReturnValue

    End Function

    ''' <summary>
    ''' Adds an error when sptForecastDelete returns 0 or less; a positive return value is taken as
    ''' a successful delete.
    ''' </summary>
    Public Overrides Function deleteData(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        d.RemoveParameters(False)
        d.AddParameter("@ForecastKey", u.OverrideBlank(parms("ForecastKey"), 0, ""), 0, 0)
        d.ExecNonQuery("sptForecastDelete")
        If d.ReturnValue <= 0 Then
            appendError("The forecast cannot be deleted", "row", "", "")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes one detail row by ForecastDetailKey and ignores the procedure's return value.
    ''' </summary>
    Public Sub deleteLine(item As ASObject)
        d.RemoveParameters(False)
        d.AddParameter("@ForecastDetailKey", u.OverrideBlank(item("ForecastDetailKey"), 0, ""), 0, 0)
        d.ExecNonQuery("sptForecastDetailDelete")
    End Sub

    ''' <summary>
    ''' Builds a map from account manager email to a Hashtable of Type counts. For example, two rows
    ''' of type A and one of type B for the same address produce one email listing "A: 2" and "B:
    ''' 1". Every row not yet at 3 has its key added to the update list, including rows without an
    ''' email address.
    ''' </summary>
    Public Function notifyAccountManagers(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim _header As ASObject = parms("header")
        Dim _items As Array = parms("items")
        Dim _emailsToEmailTo As New Hashtable

        Dim _user As New DBSession()
        Dim _detailKeysSentEmailsFor As String = "0"
        ' Loads the current user so that the sender address can come from the user's own email.
        _user.Load("user", userKey, False)
        Try
            For Each _item As ASObject In _items
                'only notify AM's for things that haven't been marked as reviewed.
                If u.OverrideBlank(_item("ReviewComplete"), 0, "") <> 3 Then
                    'draft notifications
                    _detailKeysSentEmailsFor &= ", " & CLng(Val(u.OverrideNull(_item("ForecastDetailKey"), 0)))

                    'keep track of the type and count, also track email address
                    Dim accountManagerEmail As String = u.OverrideBlank(_item("AccountManagerEmail"), "")
                    If accountManagerEmail.Length > 0 Then
                        If Not _emailsToEmailTo.ContainsKey(accountManagerEmail) Then
                            _emailsToEmailTo.Add(accountManagerEmail, New Hashtable)
                        End If
                        Dim _types As Hashtable = _emailsToEmailTo(accountManagerEmail)
                        If Not _types.ContainsKey(_item("Type")) Then
                            _types.Add(_item("Type"), 0)
                        End If
                        _types(_item("Type")) += 1
                    End If


                End If

            Next
            'build out what we have and send out the emails
            For Each _email As DictionaryEntry In _emailsToEmailTo

                Dim _smtp As New GALTEVIO.Framework.SMTP(companyKey)
                ' The sender is the user's email, or the system email value when the user's email
                ' is blank.
                _smtp.FromAddress = u.OverrideBlank(_user.UserEmail, _user.SystemEmail("system@mailer.example"))
                _smtp.AddTo(CStr(_email.Key), "")
                _smtp.Subject = _header("ForecastName") & " - Please Review"
                _smtp.SetHTMLBody(getNotificationEmailHTMLBody(_header, _email.Value))
                _smtp.SendMail("", "", 0)

            Next
        Catch ex As Exception
            ' Any exception while collecting rows or sending mail returns at once, so no rows are
            ' set to 2, even if some emails were already sent.
            appendError(ex.Message, "row", "", "")
            Return setResponse()
        End Try
        'once the emails have been sent (assuming they don't throw an exception)
        'mark the notifications as sent
        Dim sql As String = "update tForecastDetail set ReviewComplete = 2 "
        ' The same "0"-prefixed list technique as markItemsAsReviewed keeps the IN clause valid
        ' when no rows qualified.
        sql &= " where ForecastDetailKey in ( " & _detailKeysSentEmailsFor & ")"
        sql &= " and ReviewComplete <> 3 " 'filter so we can't notify once marked as reviewed.
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, sql, True)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds the HTML body: a heading linking to launch.aspx with actionid cmForecastEdit and the
    ''' forecast key, the start month and year, and one paragraph per type with its count.
    ''' StartMonth falls back to 1 and StartYear to the current year, so StartMonth 3 reads as
    ''' "March" followed by the year value.
    ''' </summary>
    Private Function getNotificationEmailHTMLBody(forecast As ASObject, types As Hashtable) As String
        Dim _monthNYear As String = MonthName(CInt(u.OverrideBlank(forecast("StartMonth"), 1, "")), False) & " " & u.OverrideBlank(forecast("StartYear"), Now.Year.ToString)
        Dim _link As String = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=cmForecastEdit&actionkey=" & forecast("ForecastKey"), False)
        Dim _types As String = ""
        For Each _type As DictionaryEntry In types
            _types &= "<p style=""text-align:left;margin-left:10px;margin-bottom:0px;margin-top:0px;""><font style=""font-family:Arial;color:#0B333C;"">" & _type.Key.ToString() & ": " & _type.Value.ToString() & "</p>"
        Next
        'build out the email body and return.
        Dim _bodyText As String = "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd""><html xmlns=""http://www.w3.org/1999/xhtml""><head><title></title></head><body>" _
            & "<table style=""width:100%;""><tr><td><h1><a href=""" & _link & """>Please review this Revenue Forecast: " & forecast("ForecastName") & "</a></h1></td></tr></table>" _
            & "<table style=""width:100%;background-color:#eee;border-radius:15px 15px;font-weight: bold;"">" _
            & "<tr><td style=""padding:10px;"">" _
            & "<h2 style=""font-weight: bold;font-size:large;margin-top:0px;margin-bottom:5px;"">" & forecast("ForecastName") & " detail:</h2>" _
            & "<p style=""text-align:left;margin-left:10px;margin-bottom:0px;margin-top:0px;""><font style=""font-family:Arial;color:#0B333C;"">Starting: " & _monthNYear & "</p>" _
            & _types _
        & "</td></tr></table>" _
            & "</body></html>"

        Return _bodyText
    End Function

End Class

End Namespace
