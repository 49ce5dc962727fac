' Answers desktop dashboard requests for an account balance, today's calendar events, current
' weather with a forecast, and a location search. Each public handler first calls initRequest and
' returns the prepared response at once if it fails. Otherwise it adds a table through addTable or
' puts keys into the data Hashtable, and records failures with appendError. getWeather builds one
' entry per forecast day with findIcon and createHighLow. GetMSVal loads a company metrics session
' the first time it is needed and keeps it in moMetricSession.
#Region " Imports "

Imports com.TheSilentGroup.Fluorine
Imports System.Web.Mail
Imports System.Security.Cryptography

#End Region

Partial Public Class Desktop
  Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Private Vars "


#Region " Server Specific "
#End Region

#End Region

#Region " Util Functions "

  ''' <summary>
  ''' Loads the CompanyMetrics session for companyKey on the first call and caches it in
  ''' moMetricSession, so later calls on this instance reuse it, then returns the named value with
  ''' defaultVal as the fallback.
  ''' </summary>
  Private Function GetMSVal(ByVal name As String, ByVal defaultVal As String) As String

    If moMetricSession Is Nothing Then
      moMetricSession = New Framework.DBSession
      moMetricSession.Load("CompanyMetrics", companyKey, False)
    End If
    Return moMetricSession.Session(name, defaultVal)

  End Function
  ''' <summary>
  ''' Overload that takes a Long default; it uses the same cached session and the same first-time
  ''' load.
  ''' </summary>
  Private Function GetMSVal(ByVal name As String, ByVal defaultVal As Long) As String

    If moMetricSession Is Nothing Then
      moMetricSession = New Framework.DBSession
      moMetricSession.Load("CompanyMetrics", companyKey, False)
    End If
    Return moMetricSession.Session(name, defaultVal)

  End Function

#End Region

#Region " Web Services "

  ''' <summary>
  ''' Account balance meter.
  ''' </summary>
  ''' <param name="request">The action component request</param>
  Public Function metricsAccountBalance(ByVal request As ASObject) As ASObject

    If Not initRequest(request, True, False) Then Return response

    Try
      ' Clears parameters left on d by an earlier call before this call's parameters are added.
      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", companyKey, 0, 0)
      d.AddParameter("@GLAccountType", u.OverrideBlank(Me.parms("GLAccountType"), 0, ""), 0, 0)
      d.AddParameter("@GLCompanyKey", u.OverrideBlank(Me.parms("GLCompanyKey"), 0, ""), 0, 0)
      d.AddParameter("@UserKey", userKey, 0, 0)
      dt = d.ExecuteDataTable("sptGLAccountGetBalance")
      ' Only the first error is recorded, and addTable still runs afterwards with whatever dt
      ' holds.
      If d.ErrorCount > 0 Then appendError(d.Errors()(0), "row", "", "")
      addTable(dt, "table", "")
    Catch ex As Exception
      appendError(ex.Message, "row", "", "")
    End Try

    ' Exceptions above are recorded as errors, so a failure returns a response without the table.
    Return setResponse()

  End Function

  Public Function getTodaysEvents(ByVal request As ASObject) As ASObject

    If Not initRequest(request, True, False) Then
      Return response
    End If

    Dim funcs As New GALTEVIO.Framework.Functions
    ' The caller's timezone index turns local midnight of today into a UTC start time for the
    ' query.
    Dim lTimezoneIndex As Long = Me.parms("timezoneIndex")
    Dim dtEventStart As DateTime = u.ToUTCTime(Today.ToShortDateString, lTimezoneIndex)
    ' The window covers the local day up to 23:59, e.g. a UTC start of 05:00 gives an end of 04:59
    ' the next day.
    Dim dtEventEnd As DateTime = dtEventStart.AddDays(1).AddMinutes(-1)

    'Get the list of events for today
    Dim dv As New DataView
    Dim dt As New DataTable

    d.RemoveParameters(False)
    d.AddParameter("@UserKey", userKey, 0, 0)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@ProjectKey", 0, 0, 0)
    d.AddParameter("@StartDate", dtEventStart, 0, 0)
    d.AddParameter("@EndDate", dtEventEnd, 0, 0)
    d.AddParameter("@LoggedUserKey", userKey, 0, 0)
    dv = d.ExecuteDataView("sptCalendarGetEvents")

    Dim cr As New GALTEVIO.Framework.Calendar.Recurrence()
    ' Recurrence works on a copy of the table, so rows added to dv in the loop below do not feed
    ' back into its event set.
    cr.mdvEvents = dv.Table.Copy.DefaultView
    ' The loop marks or adds rows but removes none; the RowFilter after it decides what is
    ' returned.
    For Each drv As DataRowView In dv
      If funcs.IsAttendee(drv("EventLevel"), drv("Visibility"), drv("IsAssigned"), drv("IsAttendee"), True) Then
        'handling recurrence events
        If drv("Recurring") = 1 Then
          ' The recurrence window is set from the local date (Today) rather than the UTC bounds,
          ' with the timezone index passed separately.
          cr.dteStartDate = Today.ToShortDateString
          cr.dteEndDate = CDate(Today.ToShortDateString).AddDays(1).AddMinutes(-1)
          cr.mlTimeZoneIndex = lTimezoneIndex
          cr.GetEvents(drv)

          Dim lCalendarKey As Long = drv("CalendarKey")
          Dim sSubject As String = u.OverrideNull(drv("Subject"))

          ' Each expanded occurrence becomes a new row with Recurring 0, Deleted 2 and AllDayEvent
          ' 0, so it passes the final filter while the source row, with Recurring 1, is filtered
          ' out.
          For Each dr As DataRow In cr.dtResult.Rows
            With dv.AddNew
              .Item("CalendarKey") = lCalendarKey
              .Item("EventStart") = dr("EventStart")
              .Item("EventEnd") = dr("EventEnd")
              .Item("Subject") = sSubject
              .Item("Recurring") = 0
              .Item("Deleted") = 2
              .Item("AllDayEvent") = 0
              .Item("IsAllDay") = u.OverrideNull(drv("IsAllDay"), 0)
              .EndEdit()
            End With
          Next
          ' Resets the recurrence results before the next recurring row is expanded.
          cr.Clear()
        ElseIf u.OverrideNull(drv("AllDayEvent"), 0) = 1 Then
          'Handling all events
          With dv.AddNew
            ' An all-day source row is copied with AllDayEvent 0, so the copy passes the filter
            ' and the original row is dropped.
            .Item("CalendarKey") = u.OverrideNull(drv("CalendarKey"), 0)
            ' Start and end are moved to local time using the event's own TimeZoneIndex, or the
            ' SystemTimeZoneIndex app setting when that is null, then back to UTC with the
            ' caller's index.
            .Item("EventStart") = u.ToUTCTime(u.ToLocalTime(u.OverrideNull(drv("EventStart")), u.OverrideNull(drv("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35, "")), -1, #1/1/1900#, False), lTimezoneIndex)
            .Item("EventEnd") = u.ToUTCTime(u.ToLocalTime(u.OverrideNull(drv("EventEnd")), u.OverrideNull(drv("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35, "")), -1, #1/1/1900#, False), lTimezoneIndex)
            .Item("Subject") = u.OverrideNull(drv("Subject"))
            .Item("Recurring") = 0
            .Item("Deleted") = u.OverrideNull(drv("Deleted"), 0)
            .Item("AllDayEvent") = 0
            .Item("IsAllDay") = u.OverrideNull(drv("IsAllDay"), 0)
            .EndEdit()
          End With
        End If
      Else    'remove non-attendees from the dv
        ' Rows for non-attendees are marked Deleted 1 instead of being removed, which would
        ' disturb the For Each over dv.
        drv("Deleted") = 1
      End If
    Next
    ' Keeps non-recurring, non-all-day rows that are not marked deleted and overlap the window; an
    ' event from 23:00 to 01:00 across the end boundary is kept, because its start is at or before
    ' the end and its end is at or after the start.
    dv.RowFilter = "Recurring = 0 and Deleted <> 1 and AllDayEvent = 0" _
                  & " and EventStart <= '" & dtEventEnd & "' AND EventEnd >= '" & dtEventStart & "'"
    dv.Sort = "EventStart"


    ' ToTable copies only the rows that pass the filter, in EventStart order.
    dt = dv.ToTable
    addTable(dt, "table", "")
    setEndTime()

    Return response

  End Function

  Public Function getWeather(ByVal request As ASObject) As ASObject

    Dim sCityCode As String
    Dim sUnitType As String
    Dim sQuery As String, sQuery2 As String
    Dim aoResult As ASObject, aoData As ASObject, aoTemp As ASObject

    Dim aForecast As New ArrayList
    Dim aTemp As ASObject
    Dim htTemp As New Hashtable

    Dim ser As New Framework.Converters.WJsonSerializer

    Dim HATE_IE As Boolean = False

    Try
      If Not initRequest(request, True, False) Then
        Return response
      End If

      ' Without a citycode, one is resolved from the zipcode and echoed back in data as citycode,
      ' so the client can send it next time.
      sCityCode = u.OverrideBlank(Me.parms("citycode"))
      If sCityCode.Length = 0 Then
        sCityCode = getLocation(Me.parms("zipcode"), True)
        DirectCast(data, Hashtable).Add("citycode", sCityCode)
      End If

      ' A unittype of 0 selects english units and any other value selects metric.
      If Me.parms("unittype") = 0 Then
        sUnitType = "english"
      Else
        sUnitType = "metric"
      End If

      sQuery = WEATHERSERVER & "?m=live&citycode=" & sCityCode & "&unittype=" & sUnitType
      ' Only the temperature field "t" from the live response is used; icon, condition and URL are
      ' sent as blanks.
      aoTemp = New ASObject
      'get back xml
      aoResult = ser.DeserializeObject(Framework.HTTPService.Send(sQuery, "", Framework.HTTPService.HTTPMethod.HTTP_GET, "application/xml; charset=utf8", "", False, "", "", False, True, True, True))
      aoTemp.Add("CurrIcon", "")
      aoTemp.Add("Condition", "")
      aoTemp.Add("Temperature", aoResult("t"))
      aoTemp.Add("WebUrl", "")
      DirectCast(data, Hashtable).Add("live", aoTemp)
      ' The forecast is fetched again only when refreshForecast is set or the client sent no
      ' forecast; otherwise the client's forecast is echoed unchanged.
      If refreshForecast Or u.OverrideBlank(Me.parms("forecast")).Length = 0 Then
        sQuery2 = WEATHERSERVER & "?m=forecast&citycode=" & sCityCode & "&unittype=" & sUnitType

        Dim fcxml As String = Framework.HTTPService.Send(sQuery2, "", Framework.HTTPService.HTTPMethod.HTTP_GET, "application/xml; charset=utf8", "", False, "", "", False, True, True, True)
        aoData = ser.DeserializeObject(fcxml)
        Dim today As Date = Me.today

        ' Each "dfp" entry is keyed by the ticks of its date, so day and night periods for one
        ' date merge into one entry.
        For Each a As Object In aoData("dfp")
          Dim fdls As Date = a("fdls")
          ' Assigning the short date string back to a Date drops the time of day, so both periods
          ' of a date share one Ticks key.
          fdls = fdls.ToShortDateString
          Dim lTicks As Long = fdls.Ticks
          ' A second period for the same date overwrites the HOLDER fields, and createHighLow then
          ' fills in TempLow or TempHigh.
          If htTemp.Contains(lTicks) Then
            htTemp(lTicks)("HOLDER_ForecastDate") = a("fdls")
            htTemp(lTicks)("HOLDER_Temp") = Math.Round(a("t"))
            htTemp(lTicks)("HOLDER_Description") = a("dd")
            htTemp(lTicks)("HOLDER_ShortDescription") = a("sd")
            htTemp(lTicks)("IsNightTime") = a("intp")
            createHighLow(htTemp(lTicks))
          Else
            ' The first period of a date creates the entry; Date comes from a counter that starts
            ' at Me.today and advances once per new date, so it follows the order in which dates
            ' first appear, not fdls.
            aTemp = New ASObject
            aTemp.Add("ShortTitle", CDate(a("fdls")).ToString("ddd"))
            aTemp.Add("DayName", a(""))
            aTemp.Add("Date", today)
            today = today.AddDays(1)
            aTemp.Add("WebUrl", a(""))
            aTemp.Add("Image", findIcon(a("sd")))
            aTemp.Add("HOLDER_ForecastDate", a("fdls"))
            aTemp.Add("HOLDER_Temp", Math.Round(a("t")))
            aTemp.Add("HOLDER_Description", a("dd"))
            aTemp.Add("HOLDER_ShortDescription", a("sd"))
            aTemp.Add("IsNightTime", a("intp"))
            createHighLow(aTemp)
            htTemp.Add(lTicks, aTemp)
          End If
        Next

        'at this point we have the whole forecast in a hashtable...
        'the array will contain high/low items...
        'so we need to convert all to high low forecasts
        Dim alKeys As System.Collections.ICollection = htTemp.Keys
        ' Keys are copied and sorted so the forecast is in ascending date order, because Hashtable
        ' enumeration order is not defined.
        Dim lKeysArray(htTemp.Count - 1) As Long
        alKeys.CopyTo(lKeysArray, 0)
        Array.Sort(lKeysArray)
        For Each lKey As Long In lKeysArray
          aForecast.Add(htTemp(lKey))
        Next
        DirectCast(data, Hashtable).Add("forecast", aForecast)
      Else
        DirectCast(data, Hashtable).Add("forecast", Me.parms("forecast"))
      End If

    Catch ex As Exception
      ' A failure is recorded as an error, and keys already added to data stay in the response.
      appendError(ex.Message, "row", "", "")
    End Try
    setEndTime()
    Return response

  End Function

  ''' <summary>
  ''' Maps a short description to an icon name by successive replacements whose order matters, e.g.
  ''' "Chance of Rain Showers" becomes "Rain Showers" and then "rain".
  ''' </summary>
  Private Function findIcon(ByVal shortDesc As String) As String
    Dim sTempDesc As String = shortDesc.Replace("of ", "")
    sTempDesc = sTempDesc.Replace("Chance ", "")
    sTempDesc = sTempDesc.Replace("Mostly ", "")
    sTempDesc = sTempDesc.Replace("30% ", "")
    sTempDesc = sTempDesc.Replace("40% ", "")
    sTempDesc = sTempDesc.Replace("50% ", "")
    sTempDesc = sTempDesc.Replace("60% ", "")
    sTempDesc = sTempDesc.Replace("70% ", "")
    sTempDesc = sTempDesc.Replace("80% ", "")
    sTempDesc = sTempDesc.Replace("Clearing", "sunny")
    sTempDesc = sTempDesc.Replace("Clear", "sunny")
    sTempDesc = sTempDesc.Replace("Fair", "sunny")
    sTempDesc = sTempDesc.Replace("Very Hot", "sunny")
    sTempDesc = sTempDesc.Replace("Hot and Humid", "sunny")
    sTempDesc = sTempDesc.Replace("Warm and Humid", "sunny")
    sTempDesc = sTempDesc.Replace("Windy", "wind")
    sTempDesc = sTempDesc.Replace("Heavy Snow", "snow")
    sTempDesc = sTempDesc.Replace("Snow Showers", "snow")
    sTempDesc = sTempDesc.Replace("Snow Shower", "snow")
    sTempDesc = sTempDesc.Replace("Very Cold", "snow")
    sTempDesc = sTempDesc.Replace("Partly Sunny", "partlysunny")
    sTempDesc = sTempDesc.Replace("Partly Cloudy", "partlysunny")
    sTempDesc = sTempDesc.Replace("Increasing Clouds", "partlysunny")
    sTempDesc = sTempDesc.Replace("Clearing", "partlysunny")
    sTempDesc = sTempDesc.Replace("Mostly Clear", "partlysunny")
    sTempDesc = sTempDesc.Replace("Mostly Cloudy", "partlysunny")
    sTempDesc = sTempDesc.Replace("Unknown", "cloudy")
    sTempDesc = sTempDesc.Replace("Nowcast", "cloudy")
    sTempDesc = sTempDesc.Replace("Foggy", "cloudy")
    sTempDesc = sTempDesc.Replace("Fog", "cloudy")
    sTempDesc = sTempDesc.Replace("Hazy", "cloudy")
    sTempDesc = sTempDesc.Replace("Scattered Thunderstorms", "lightning")
    sTempDesc = sTempDesc.Replace("Thunderstorms", "lightning")
    sTempDesc = sTempDesc.Replace("Rain Showers", "rain")
    sTempDesc = sTempDesc.Replace("Rain Shower", "rain")
    sTempDesc = sTempDesc.Replace("Heavy Rain", "heavyrain")
    sTempDesc = sTempDesc.Replace("Headline", "heavyrain")
    sTempDesc = sTempDesc.Replace("Sleet", "cloudysnow")
    sTempDesc = sTempDesc.Replace("Frozen Mix", "cloudysnow")
    sTempDesc = sTempDesc.Replace("Freezing Rain", "cloudysnow")
    sTempDesc = sTempDesc.Replace("Freezing Drizzle", "cloudysnow")
    sTempDesc = sTempDesc.Replace("Frozen Drizzle", "cloudysnow")
    sTempDesc = sTempDesc.Replace("Scattered Showers", "lightrain")
    sTempDesc = sTempDesc.Replace("Drizzle", "lightrain")
    sTempDesc = sTempDesc.Replace("Storms", "windyrainy")
    sTempDesc = sTempDesc.Replace("Light Snow", "flurry")
    sTempDesc = sTempDesc.Replace("Flurries", "flurry")
    ' Unmatched words keep their text with hyphens and lower case, e.g. "Light Rain" gives
    ' "light-rain".
    sTempDesc = sTempDesc.Replace(" ", "-")
    sTempDesc = sTempDesc.ToLower()
    Return sTempDesc
  End Function

  ''' <summary>
  ''' Day periods set TempHigh and Prediction. A night period sets TempLow, and sets the predictions
  ''' only while TempHigh is blank, so a later day period for the same date takes them over.
  ''' </summary>
  Private Sub createHighLow(ByVal forecast As ASObject)
    If forecast("IsNightTime") = False Then
      'tempHigh...
      If forecast.ContainsKey("TempHigh") Then
        forecast("TempHigh") = forecast("HOLDER_Temp")
      Else
        forecast.Add("TempHigh", forecast("HOLDER_Temp"))
      End If
      If forecast.ContainsKey("Prediction") Then
        forecast("Prediction") = u.OverrideBlank(forecast("HOLDER_Description"))
      Else
        forecast.Add("Prediction", u.OverrideBlank(forecast("HOLDER_Description")))
      End If
      ' ShortPrediction from a day period never replaces one already set by an earlier period.
      If Not forecast.ContainsKey("ShortPrediction") Then
        forecast.Add("ShortPrediction", forecast("HOLDER_ShortDescription"))
      End If
    Else
      'templow...
      If forecast.ContainsKey("TempLow") Then
        forecast("TempLow") = forecast("HOLDER_Temp")
      Else
        forecast.Add("TempLow", forecast("HOLDER_Temp"))
      End If
      If u.OverrideBlank(forecast("TempHigh")).Length = 0 Then
        If forecast.ContainsKey("Prediction") Then
          forecast("Prediction") = forecast("HOLDER_Description")
        Else
          forecast.Add("Prediction", forecast("HOLDER_Description"))
        End If
        If forecast.ContainsKey("ShortPrediction") Then
          forecast("ShortPrediction") = forecast("HOLDER_ShortDescription")
        Else
          forecast.Add("ShortPrediction", forecast("HOLDER_ShortDescription"))
        End If
        If Not forecast.ContainsKey("TempHigh") Then
          ' An empty TempHigh placeholder keeps the key present for an entry whose only period is
          ' at night.
          forecast.Add("TempHigh", "")
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns the locations found for given string
  ''' </summary>
  ''' <param name="request"></param>
  Public Function locationSearch(ByVal request As ASObject) As ASObject

    Try
      If Not initRequest(request, True, False) Then
        Return response
      End If

      Dim sSearchString As String
      ' The search text is URL-encoded by getLocation.
      sSearchString = Me.parms("searchString")
      ' The list that getLocation returns is converted to an array before it is put into data.
      DirectCast(data, Hashtable).Add("locations", getLocation(sSearchString, False).ToArray())
    Catch ex As Exception
      ' A general message is recorded ahead of the exception text, so the client receives both.
      appendError("The system was not able to get the location", "row", "", "")
      appendError(ex.Message, "row", "", "")
    End Try
    setEndTime()
    Return response

  End Function


#End Region

End Class
