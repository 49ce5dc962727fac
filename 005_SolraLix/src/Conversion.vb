''' <summary>
''' Runs one named step of a database and site upgrade, chosen by an ID string of the form
''' "path|key", and records when that step starts and ends in tConversion. startConversion sends
''' control to one worker method. Each worker reaches the database through the shared DAL instance d
''' and writes progress to tConversionLog through writeToLog. Most workers report failure by
''' throwing, which startConversion turns into lastError and a False result; the recurring step
''' instead returns False. updateStartDate clears the shared errorsExist flag and updateEndDate
''' stamps EndDate only while that flag is still False, so each step must call them in that order.
''' The recurrence conversion shares many class-level pattern fields that GetSettings fills for each
''' calendar row, so a value set for one row stays for the next unless GetSettings resets it.
''' </summary>
Public Class Conversion

  ''' <summary>
  ''' Shared data-access object used by every method. The constructor builds it from the settings;
  ''' if it is still Nothing, updateStartDate, updateEndDate, writeToLog and errorHandler each
  ''' create one with the default DAL constructor.
  ''' </summary>
  Dim d As DAL
  Dim u As New Utilities
  ''' <summary>
  ''' Lower-cased key half of the conversion ID. It is the WHERE value for every tConversion update
  ''' and the ConversionID of every log row.
  ''' </summary>
  Dim msConversionID As String
  ''' <summary>
  ''' Path half of the conversion ID. getConversionFolder resolves it under the conversion folder to
  ''' find scripts and XML maps.
  ''' </summary>
  Dim msConvPath As String
  Dim mlServer As String
  ''' <summary>
  ''' Cleared by updateStartDate; updateEndDate writes EndDate only while this is False.
  ''' </summary>
  Dim errorsExist As Boolean = False
  Private moSettings As Config
  Private msAppPath As String
  ''' <summary>
  ''' Set by startConversion and by the worker catch blocks. It holds an exception message, which
  ''' for rethrown worker errors is the inner stack trace.
  ''' </summary>
  Public lastError As String
  Dim miEveryDay As Integer
  Dim miDays As Integer
  Dim miWeeks As Integer
  Dim mbEveryWeekDay As Boolean
  Dim msFreq As String
  Dim msRecurRangeStart As String
  Private miNoEndDate As Integer
  Private miEndAfterDays As Integer = 0
  Private msRecurRangeEndDate As String
  Dim msDayPattern As String
  Dim mbDayPattern As Boolean = False
  Dim mbDayPatternNumber As Boolean = False
  Dim mbDayPatternWeekday As Boolean = False
  Dim msWeekPattern As String
  Dim mbWeekPattern As Boolean = False
  Dim msMonthPattern As String
  Dim mbMonthPattern As Boolean = False
  Dim mbMonthDayPattern As Boolean = False 'Leave False 
  Dim mbMonthWeekPattern As Boolean = False 'Leave False         
  Dim msYearPattern As String
  Dim mbYearPattern As Boolean = False
  Dim mbYearDatePattern As Boolean = False 'Leave False
  Dim mbYearMonthPattern As Boolean = False 'Leave False
  Dim mbYearWeekPattern As Boolean = False 'Leave False
  ''' <summary>
  ''' Reloaded from the RecurringSettings XML of each calendar row before GetSettings reads the
  ''' attributes of its root element.
  ''' </summary>
  Dim Settings As New System.Xml.XmlDocument
  Dim us As System.Xml.XmlElement
  ''' <summary>
  ''' Fallback XML passed to OverrideNull when a row's settings are loaded; it has an empty settings
  ''' root.
  ''' </summary>
  Dim msSettings As String = "<settings></settings>"
  Dim miMonthDays As Integer
  Dim miRecurringCount As Integer
  Dim msRangeEnd As String
  Dim miPattern As Integer
  Dim mdteEventStart As DateTime
  Dim mdteEventEnd As DateTime
  Private miDayofWeek As Integer
  Dim msDays As String
  Dim msMonthDays As String
  Dim miMonths As Integer
  Dim mbSettingsExist As Boolean = False
  Dim mbSunday As Boolean = False
  Dim mbMonday As Boolean = False
  Dim mbTuesday As Boolean = False
  Dim mbWednesday As Boolean = False
  Dim mbThursday As Boolean = False
  Dim mbFriday As Boolean = False
  Dim mbSaturday As Boolean = False
  Private mlTimeZoneIndex As Long
  Dim mbRangeEndByDate As Boolean = False
  Dim mbRangeEndOccurence As Boolean = False
  Dim mbRangeNoEnd As Boolean
  Dim miDayRange As Integer
  Dim miWeekRange As Integer
  Dim miMonthRange As Integer
  Dim msRangeEndType As String
  Private miDay As Integer
  Dim mlCalendarTypeKey As Long
  Dim miEventLevel As Integer
  Dim mlParentKey As Long
  Dim miOldRecurring As Integer = 0
  Dim msLocalDate As String = ""


  ''' <summary>
  ''' When objSettings is Nothing, d stays Nothing here, and only the helpers that check for Nothing
  ''' create a default DAL later.
  ''' </summary>
  Public Sub New(ByRef objSettings As Config, ByVal AppPath As String)
    moSettings = objSettings
    msAppPath = AppPath
    If Not IsNothing(moSettings) Then
      With moSettings
        d = New DAL(Common.BuildConnString(.DBServer, .DBDatabase, .DBUserID, .DBPassword))
      End With
    End If
  End Sub
  ''' <summary>
  ''' Splits the ID on "|" into a folder part and a step key, then runs that step between the start
  ''' and end stamps. For example "upgrade\105|105ConvertDB" gives msConvPath "upgrade\105" and key
  ''' "105convertdb". An ID without "|" has no element 1, so it throws, and the catch logs it and
  ''' returns False. "105test" returns True without stamping, and an unknown key returns False
  ''' without stamping. A worker that throws skips updateEndDate, so EndDate stays unset for a
  ''' failed step.
  ''' </summary>
  Public Function startConversion(ByVal conversionID As String) As Boolean
    Dim returnValue As Boolean

    Try
      ' Set on the shared DAL before any step runs, so every command the step issues uses this
      ' timeout.
      d.CommandTimeOut = 12000
      Dim convIDArray As String() = conversionID.Split("|"c)
      msConversionID = convIDArray(1).ToString.ToLower()  'tConversion.ConversionKey.  // Case sensitive field in Database
      msConvPath = convIDArray(0).ToString()

      Select Case msConversionID.ToLower
        Case "105test"
          Return True
        Case "105conversionvbs"
          updateStartDate()
          execVBS()
          updateEndDate()
          Return True
        Case "105webconfig"
          updateStartDate()
          updateWebConfig()
          updateEndDate()
          Return True
        Case "105convertdb"
          updateStartDate()
          convertMain()
          updateEndDate()
          Return True
        Case "105recurring"
          updateStartDate()
          ' A failed recurrence conversion returns before updateEndDate, so the step keeps its
          ' StartDate but gets no EndDate.
          If convertRecurring() = False Then
            Return False
          End If
          updateEndDate()
          Return True
        Case "105activities"
          updateStartDate()
          convertActivities()
          updateEndDate()
          Return True
        Case "105userdefined"
          ' The user-defined step also runs UpdateFields after convertUserDefined.
          ' convertUserDefined can return early after logging a stored-procedure error, and
          ' UpdateFields still runs in that case.
          updateStartDate()
          convertUserDefined()
          UpdateFields()
          updateEndDate()
          Return True
        Case Else
          Return False
      End Select
    Catch ex As Exception
      writeToLog(msConversionID, ex.Message)
      lastError = ex.Message
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Stamps StartDate with the database server's clock. Single quotes in the key are doubled so the
  ''' key stays inside the SQL string literal. A database error is caught and dropped, so a failed
  ''' stamp does not stop the step.
  ''' </summary>
  Private Sub updateStartDate()
    Dim err As String
    Try
      If d Is Nothing Then
        d = New DAL
      End If
      ' Reset at the start of every step, so the EndDate gate in updateEndDate reflects only this
      ' run.
      errorsExist = False
      d.ExecNonQuery(CommandType.Text, "UPDATE tConversion SET StartDate = GETDATE() WHERE ConversionID = '" & Replace(msConversionID, "'", "''") & "'")
    Catch ex As Exception
      err = ex.Message
    End Try
  End Sub
  ''' <summary>
  ''' Stamps EndDate with server time only when errorsExist is False. Errors from the update are
  ''' caught and dropped like those of updateStartDate.
  ''' </summary>
  Private Sub updateEndDate()
    Dim err As String
    Try
      If Not errorsExist Then
        If d Is Nothing Then
          d = New DAL
        End If
        d.ExecNonQuery(CommandType.Text, "UPDATE tConversion SET EndDate = GETDATE() WHERE ConversionID = '" & Replace(msConversionID, "'", "''") & "'")
      End If
    Catch ex As Exception
      err = ex.Message
    End Try
  End Sub
  ''' <summary>
  ''' Inserts one key/message row into tConversionLog, doubling single quotes in both values. It
  ''' swallows its own errors, so calling it from a catch block never raises a second exception.
  ''' </summary>
  Private Sub writeToLog(ByVal key As String, ByVal value As String)
    Dim err As String
    Try
      If d Is Nothing Then
        d = New DAL
      End If
      d.ExecNonQuery(CommandType.Text, "INSERT INTO tConversionLog (ConversionID, Message) VALUES ('" & Replace(key, "'", "''") & "','" & Replace(value, "'", "''") & "')")
    Catch ex As Exception
      err = ex.Message
    End Try
  End Sub
  ''' <summary>
  ''' Starts conversion.vbs from the resolved conversion folder through the WScript.Shell COM
  ''' object. The path is wrapped in double quotes (Chr(34)) so a folder with spaces stays one
  ''' argument. Run is called without its wait argument, so it returns once the script is launched
  ''' and the EndDate stamp that follows records the launch rather than the script's finish.
  ''' </summary>
  Private Sub execVBS()
    Dim WshShell As Object
    WshShell = CreateObject("WScript.Shell")
    WshShell.Run(Chr(34) & System.IO.Path.Combine(getConversionFolder(), "conversion.vbs") & Chr(34))
    WshShell = Nothing
  End Sub
  ''' <summary>
  ''' Adds request handlers to the web.config in moSettings.Path, in one of two layouts chosen by
  ''' the server version string in the registry. The "Version 7.0" branch adds named entries under
  ''' system.webServer/handlers and skips any name that already exists. The other branch appends two
  ''' unnamed entries under system.web/httpHandlers. A failed save is logged, written to tConversion
  ''' by errorHandler, and rethrown.
  ''' </summary>
  Private Sub updateWebConfig()
    Dim configDoc As New System.Xml.XmlDocument
    Dim root, compNode, newComp As System.Xml.XmlElement
    Dim prnNode, handlerNode As System.Xml.XmlNode
    Dim RegVersion As Microsoft.Win32.RegistryKey
    Dim sVersion As String

    ' If the InetStp key is absent, OpenSubKey returns Nothing and the next line throws;
    ' startConversion then logs the step as failed.
    RegVersion = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\InetStp", False)
    sVersion = RegVersion.GetValue("VersionString")

    configDoc.Load(u.EndsWith(moSettings.Path, "\") & "web.config")

    ' The comparison is an exact string match, so a value such as "Version 7.5" takes the
    ' httpHandlers branch below.
    If sVersion = "Version 7.0" Then
      ' The parent element is created before the handlers check, because the lookup of
      ' system.webServer for the handlers parent needs it to exist.
      If configDoc.SelectSingleNode("configuration/system.webServer") Is Nothing Then
        prnNode = configDoc.SelectSingleNode("configuration")
        root = u.XMLAppendChild(configDoc, prnNode, "system.webServer", "", False)
      End If
      If configDoc.SelectSingleNode("configuration/system.webServer/handlers") Is Nothing Then
        prnNode = configDoc.SelectSingleNode("configuration/system.webServer")
        root = u.XMLAppendChild(configDoc, prnNode, "handlers", "", False)
      End If
      ' Each of the five handler names is added only when nodeExists finds no add entry with that
      ' name, so running the step again does not duplicate them.
      handlerNode = configDoc.SelectSingleNode("configuration/system.webServer/handlers")
      If Not nodeExists(handlerNode, "CalDAVGet") Then
        handlerNode.AppendChild(addCalDavCmd(configDoc, handlerNode, "CalDAVGet", "*.ics", "GET"))
      End If

      If Not nodeExists(handlerNode, "CalDAVPropFind") Then
        handlerNode.AppendChild(addCalDavCmd(configDoc, handlerNode, "CalDAVPropFind", "*", "PROPFIND"))
      End If
      If Not nodeExists(handlerNode, "CalDAVReport") Then
        handlerNode.AppendChild(addCalDavCmd(configDoc, handlerNode, "CalDAVReport", "*", "REPORT"))
      End If
      If Not nodeExists(handlerNode, "CalDAVPut") Then
        handlerNode.AppendChild(addCalDavCmd(configDoc, handlerNode, "CalDAVPut", "*", "PUT"))
      End If
      If Not nodeExists(handlerNode, "CalDAVDelete") Then
        handlerNode.AppendChild(addCalDavCmd(configDoc, handlerNode, "CalDAVDelete", "*", "DELETE"))
      End If
      Try
        ' A failed save here is logged and rethrown, as in the other branch, so the step gets no
        ' EndDate.
        configDoc.Save(u.EndsWith(moSettings.Path, "\") & "web.config")
      Catch ex As Exception
        ' errorHandler stores the exception message in tConversion.Message before the stack trace
        ' is logged. The rethrow carries the stack trace as its message.
        errorHandler(ex)
        writeToLog(msConversionID, ex.StackTrace)
        lastError = ex.StackTrace
        Throw New Exception(ex.StackTrace)
      End Try

    Else
      If configDoc.SelectSingleNode("configuration/system.web") Is Nothing Then
        prnNode = configDoc.SelectSingleNode("configuration")
        root = u.XMLAppendChild(configDoc, prnNode, "system.web", "", False)
      End If
      If configDoc.SelectSingleNode("configuration/system.web/httpHandlers") Is Nothing Then
        prnNode = configDoc.SelectSingleNode("configuration/system.web")
        root = u.XMLAppendChild(configDoc, prnNode, "httpHandlers", "", False)
      End If
      If configDoc.SelectSingleNode("configuration/system.web/httpHandlers") Is Nothing Then
        prnNode = configDoc.SelectSingleNode("configuration/system.webServer")
        root = u.XMLAppendChild(configDoc, prnNode, "staticContent", "", False)
      End If

      ' Two entries are built: one mapping PROPFIND, REPORT, PUT and DELETE on every path, and one
      ' mapping GET on *.ics, both to the same handler type. Unlike the first branch, this one
      ' appends both entries without looking for existing ones.
      handlerNode = configDoc.SelectSingleNode("configuration/system.web/httpHandlers")
      newComp = configDoc.CreateElement("add")
      u.XMLSetAttrValue(configDoc, newComp, "verb", "PROPFIND, REPORT, PUT, DELETE")
      u.XMLSetAttrValue(configDoc, newComp, "path", "*")
      u.XMLSetAttrValue(configDoc, newComp, "type", "GALTEVIO.Framework.CommonFunctions.WJHttpHandler")
      Dim iCS As System.Xml.XmlElement
      iCS = configDoc.CreateElement("add")
      u.XMLSetAttrValue(configDoc, iCS, "verb", "GET")
      u.XMLSetAttrValue(configDoc, iCS, "path", "*.ics")
      u.XMLSetAttrValue(configDoc, iCS, "type", "GALTEVIO.Framework.CommonFunctions.WJHttpHandler")
      handlerNode.AppendChild(newComp)
      handlerNode.AppendChild(iCS)
      Try
        configDoc.Save(u.EndsWith(moSettings.Path, "\") & "web.config")

      Catch ex As Exception
        errorHandler(ex)
        writeToLog(msConversionID, ex.StackTrace)
        lastError = ex.StackTrace
        Throw New Exception(ex.StackTrace)
      End Try
    End If
  End Sub
  Private Sub setIISTimeout()
  End Sub
  ''' <summary>
  ''' Resolves msConvPath against "&lt;Path&gt;\conversion\" and rejects any result outside that
  ''' folder. For example, with Path "C:\app" and msConvPath "..\x", the full path is "C:\app\x",
  ''' which does not start with "C:\app\conversion\", so an ArgumentException is thrown. A rooted
  ''' msConvPath replaces the base in Path.Combine and is caught by the same check. The trailing
  ''' backslash on the base also rejects a sibling such as "C:\app\conversion2\". The comparison
  ''' ignores case to match Windows path rules.
  ''' </summary>
  Private Function getConversionFolder() As String
    Dim baseFolder As String = System.IO.Path.GetFullPath(u.EndsWith(moSettings.Path, "\") & "conversion\")
    Dim folder As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(baseFolder, msConvPath))
    If Not folder.StartsWith(baseFolder, System.StringComparison.OrdinalIgnoreCase) Then
      Throw New System.ArgumentException("Invalid conversion path: " & msConvPath)
    End If
    Return folder
  End Function
  ''' <summary>
  ''' Builds one handler add element with fixed module, processor, access and precondition
  ''' attributes plus the given name, path and verb. It does not attach the element; the caller
  ''' appends it to the handlers node.
  ''' </summary>
  Private Function addCalDavCmd(ByRef doc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlNode, ByVal name As String, ByVal path As String, ByVal verb As String) As System.Xml.XmlElement
    Dim newCalDav As System.Xml.XmlElement = doc.CreateElement("add")
    u.XMLSetAttrValue(doc, newCalDav, "name", name)
    u.XMLSetAttrValue(doc, newCalDav, "path", path)
    u.XMLSetAttrValue(doc, newCalDav, "verb", verb)
    u.XMLSetAttrValue(doc, newCalDav, "modules", "IsapiModule")
    u.XMLSetAttrValue(doc, newCalDav, "scriptProcessor", "C:\Windows\Microsoft.NET\Framework\v2.0.50727\aspnet_isapi.dll")
    u.XMLSetAttrValue(doc, newCalDav, "resourceType", "Unspecified")
    u.XMLSetAttrValue(doc, newCalDav, "requireAccess", "Script")
    u.XMLSetAttrValue(doc, newCalDav, "preCondition", "classicMode,runtimeVersionv2.0,bitness32")
    u.XMLSetAttrValue(doc, newCalDav, "type", "GALTEVIO.Framework.CommonFunctions.WJHttpHandler")
    Return newCalDav
  End Function
  ''' <summary>
  ''' Reports whether any add child of parent has a name attribute exactly equal to name. When no
  ''' add child has a name attribute at all it returns False at once; otherwise it checks each add
  ''' in document order and falls through to False if none match.
  ''' </summary>
  Private Function nodeExists(ByVal parent As System.Xml.XmlNode, ByVal name As String) As Boolean
    If parent.SelectNodes("add/@name").Count = 0 Then
      Return False
    End If
    For Each iNode As System.Xml.XmlNode In parent.SelectNodes("add")
      If iNode.SelectSingleNode(".").Attributes.Item("name").Value = name Then
        Return True
      End If
      nodeExists = False
    Next
  End Function
  ''' <summary>
  ''' Rebuilds the recurrence columns of tCalendar from each recurring row's RecurringSettings XML.
  ''' The columns follow iCalendar-style rule parts: frequency, interval, set position, month day,
  ''' month and weekday flags. It first clears these columns on every row, then writes one UPDATE
  ''' per recurring row that has settings. Any exception is logged and turns into a False result
  ''' rather than a throw.
  ''' </summary>
  Private Function convertRecurring() As Boolean
    Dim sql As String
    Dim row As System.Data.DataRowView
    Dim view As DataView
    Dim count As Long
    Dim recurringSettings As String

    Try
      d.RemoveParameters()
      ' The clear runs on the whole table, not only recurring rows, so a rerun starts from NULL
      ' columns and rows that are no longer recurring keep no old rule.
      d.ExecNonQuery(CommandType.Text, "UPDATE tCalendar " &
                    "SET Freq = NULL, Interval = NULL, BySetPos = NULL, ByMonthDay = NULL, " &
                    "ByMonth = NULL, Su = NULL, Mo = NULL, Tu = NULL, We = NULL, Th = NULL, Fr = NULL, Sa = NULL")
      d.RemoveParameters()
      ' The row set is read once before the loop, so the per-row updates below do not change what
      ' is iterated.
      view = d.ExecuteDataView(CommandType.Text, "SELECT * FROM tCalendar (nolock) WHERE Recurring = 1")
      If d.Populated Then
        writeToLog(msConversionID, view.Count.ToString & " calendar events to convert")
        For Each row In view
          count += 1
          ' Rows with empty RecurringSettings get no UPDATE and keep the NULLs from the clear
          ' above, but they still count toward the progress log.
          recurringSettings = u.OverrideNull(row("RecurringSettings"))
          'UPDATE the new freq colums
          If recurringSettings.Length > 0 Then
            ' Pattern selects the branch in both GetSettings and the SQL builder: 1 daily, 2
            ' weekly, 3 monthly, 4 yearly. Any other value matches no branch there.
            miPattern = u.OverrideNull(row("Pattern"), 0)
            Settings.LoadXml(u.OverrideNull(recurringSettings, msSettings))
            GetSettings(row)
            sql = "UPDATE tCalendar SET "
            ' Every clause, including this first one, ends with a comma; the trailing comma is
            ' removed once after the pattern clauses are added.
            sql = sql & "Freq = '" & msFreq & "',"
            msRangeEndType = u.OverrideNull(row("RecurringEndType"), "")
            If msRangeEndType = "NoEndDate" Then
              mbRangeNoEnd = True
              msRecurRangeEndDate = ""
            ElseIf msRangeEndType = "Occurence" Then
              mbRangeEndOccurence = True
              msRecurRangeEndDate = ""
            ElseIf msRangeEndType = "Date" Then
              mbRangeEndByDate = True
            End If
            miRecurringCount = u.OverrideNull(row("RecurringCount"), 0)
            msRecurRangeEndDate = u.OverrideNull(row("RecurringEndDate"), "")

            Select Case miPattern
              Case 1 'Daily
                ' Daily rules take one of two forms: every N days as an Interval, or every weekday
                ' as the five Mo–Fr flags with no Interval.
                If mbDayPatternNumber Then
                  sql = sql & "Interval = " & miDays.ToString & ","
                Else
                  sql = sql & "Mo = 1, Tu = 1, We = 1, Th = 1, Fr = 1,"
                End If
              Case 2
                ' Weekly rules write the interval and one flag for each day named in WeekDays. For
                ' example Weeks "2" and WeekDays "Monday, Wednesday" give "Interval = 2,Mo = 1,We
                ' = 1,".
                sql = sql & "Interval = " & miWeeks.ToString & ","
                If mbSunday Then
                  sql = sql & "Su = 1,"
                End If
                If mbMonday Then
                  sql = sql & "Mo = 1,"
                End If
                If mbTuesday Then
                  sql = sql & "Tu = 1,"
                End If
                If mbWednesday Then
                  sql = sql & "We = 1,"
                End If
                If mbThursday Then
                  sql = sql & "Th = 1,"
                End If
                If mbFriday Then
                  sql = sql & "Fr = 1,"
                End If
                If mbSaturday Then
                  sql = sql & "Sa = 1,"
                End If
              Case 3 'Monthly
                ' A day-of-month rule writes the day number and the month interval. Otherwise the
                ' rule is the nth (or last) of some kind of day.
                If mbMonthDayPattern Then  'MONTHLY BYDAY			
                  sql = sql & "ByMonthDay = " & miDays.ToString & ","
                  sql = sql & "Interval = " & miMonths.ToString & ","
                Else 'MONTHLY BYDAY of Week
                  Dim newWeekRange As Integer
                  ' WeekRange 1–4 means the first to fourth occurrence, and 5 means the last,
                  ' which is written as -1.
                  If miWeekRange = 5 Then
                    newWeekRange = -1
                  Else
                    newWeekRange = miWeekRange
                  End If

                  Select Case miDayRange '1-day, 2-weekday, 3-weekend day, 4-Sunday, 5-Monday, 6-Tuesday, 7-Wednesday, 8-Thursday, 9-Friday, 10-Saturday
                    Case 1
                      ' For a plain day the position becomes the month day itself, so WeekRange 5
                      ' gives ByMonthDay = -1, the last day of the month. Every other DayRange
                      ' value writes weekday flags plus BySetPos. For example WeekRange 5,
                      ' DayRange 2 and Months 1 give "Mo = 1, Tu = 1, We = 1, Th = 1, Fr =
                      ' 1,BySetPos = -1,Interval = 1,", the last weekday of each month.
                      sql = sql & "ByMonthDay = " & newWeekRange.ToString & ","
                    Case 2
                      sql &= "Mo = 1, Tu = 1, We = 1, Th = 1, Fr = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 3
                      sql &= "Su = 1, Sa = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 4
                      sql &= "Su = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 5
                      sql &= "Mo = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 6
                      sql &= "Tu = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 7
                      sql &= "We = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 8
                      sql &= "Th = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 9
                      sql &= "Fr = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 10
                      sql &= "Sa = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                  End Select
                  sql = sql & "Interval = " & miMonths.ToString & ","
                End If
              Case 4
                ' A yearly date rule writes the day number, and a yearly week rule reuses the
                ' monthly position logic. Neither writes an Interval. Both get ByMonth from
                ' MonthRange after this block; for example Day 25 and MonthRange 12 give
                ' "ByMonthDay = 25,ByMonth = 12,".
                If mbYearDatePattern Then
                  sql = sql & "ByMonthDay = " & miDay.ToString & ","
                Else 'YEARLY BYDAY of Week
                  Dim newWeekRange As Integer
                  If miWeekRange = 5 Then
                    newWeekRange = -1
                  Else
                    newWeekRange = miWeekRange
                  End If

                  Select Case miDayRange '1-day, 2-weekday, 3-weekend day, 4-Sunday, 5-Monday, 6-Tuesday, 7-Wednesday, 8-Thursday, 9-Friday, 10-Saturday
                    Case 1
                      sql = sql & "ByMonthDay = " & newWeekRange.ToString & ","
                    Case 2
                      sql &= "Mo = 1, Tu = 1, We = 1, Th = 1, Fr = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 3
                      sql &= "Su = 1, Sa = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 4
                      sql &= "Su = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 5
                      sql &= "Mo = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 6
                      sql &= "Tu = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 7
                      sql &= "We = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 8
                      sql &= "Th = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 9
                      sql &= "Fr = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                    Case 10
                      sql &= "Sa = 1,"
                      sql = sql & "BySetPos = " & newWeekRange.ToString & ","
                  End Select
                End If
                sql = sql & "ByMonth = " & miMonthRange.ToString & ","
            End Select
            'Clean up remaining comma from sql statement
            If sql.Substring(sql.Length - 1) = "," Then
              sql = sql.Substring(0, sql.Length - 1)
            End If

            ' A NULL CalendarKey becomes 0 in the WHERE clause.
            sql = sql & " WHERE CalendarKey = " & u.OverrideNull(row("CalendarKey"), 0).ToString
            d.ExecNonQuery(CommandType.Text, sql)
          End If
          ' Writes progress every 100 rows. For example 250 rows log at 100 and 200, and nothing
          ' is logged for the last 50.
          If count Mod 100 = 0 Then
            writeToLog(msConversionID, "Converted " & count & " of " & view.Count & " events")
          End If
        Next
      End If

    Catch ex As Exception
      writeToLog(msConversionID, ex.Message)
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Reads the root attributes of Settings into the class-level pattern fields for the current
  ''' miPattern. Only the four top-level pattern flags are reset on every call. Sub-pattern flags,
  ''' weekday flags and counts are reset or assigned only inside the branch for the row's pattern,
  ''' so fields owned by other patterns keep whatever an earlier row left in them.
  ''' </summary>
  Private Sub GetSettings(ByVal row As DataRowView)
    'Select patterns first because they can change the rangeend
    mbDayPattern = False
    mbWeekPattern = False
    mbMonthPattern = False
    mbYearPattern = False

    us = Settings.DocumentElement
    Select Case miPattern
      Case 1  'Day pattern
        msFreq = "DAILY"
        mbDayPattern = True
        msDayPattern = u.OverrideBlank(us.GetAttribute("DayPattern"), "")
        Select Case msDayPattern
          Case "DayNumber"
            ' If DayPattern is neither "DayNumber" nor "WeekDay", both flags keep their values
            ' from an earlier row.
            mbDayPatternNumber = True
            mbDayPatternWeekday = False
          Case "WeekDay"
            mbDayPatternNumber = False
            mbDayPatternWeekday = True
        End Select
        miDays = u.OverrideBlank(us.GetAttribute("Day"), 1, "")

      Case 2 'week pattern
        msFreq = "WEEKLY"
        mbWeekPattern = True
        miWeeks = u.OverrideBlank(us.GetAttribute("Weeks"), 1, "")
        ' A Weeks value of 0 is raised to 1, so a weekly rule never gets Interval = 0.
        If miWeeks = 0 Then
          miWeeks = 1
        End If
        msDays = u.OverrideBlank(us.GetAttribute("WeekDays"), "")
        mbSunday = False
        mbMonday = False
        mbTuesday = False
        mbWednesday = False
        mbThursday = False
        mbFriday = False
        mbSaturday = False

        ' Each day is found by substring search anywhere in WeekDays, so the separator and the
        ' order of the names do not matter.
        If InStr(msDays, "Sunday") > 0 Then
          mbSunday = True
        End If
        If InStr(msDays, "Monday") > 0 Then
          mbMonday = True
        End If
        If InStr(msDays, "Tuesday") > 0 Then
          mbTuesday = True
        End If
        If InStr(msDays, "Wednesday") > 0 Then
          mbWednesday = True
        End If
        If InStr(msDays, "Thursday") > 0 Then
          mbThursday = True
        End If
        If InStr(msDays, "Friday") > 0 Then
          mbFriday = True
        End If
        If InStr(msDays, "Saturday") > 0 Then
          mbSaturday = True
        End If

      Case 3 'Month Pattern
        msFreq = "MONTHLY"
        mbMonthPattern = True
        mbMonthDayPattern = False
        mbMonthWeekPattern = False
        msMonthPattern = u.OverrideBlank(us.GetAttribute("MonthPattern"), "")
        ' Months is read for both monthly forms and becomes the Interval in either case.
        miMonths = u.OverrideBlank(us.GetAttribute("Months"), 1, "")
        Select Case msMonthPattern
          Case "Day"
            mbMonthDayPattern = True
            miMonthRange = u.OverrideBlank(us.GetAttribute("MonthRange"), 0, "") 'Day position - minus 1
            miDays = u.OverrideBlank(us.GetAttribute("Days"), 1, "")
          Case "Week"
            mbMonthWeekPattern = True
            ' WeekRange and DayRange are read only for the "Week" form; for the "Day" form they
            ' keep earlier values, which the SQL builder does not use on that path.
            miWeekRange = u.OverrideBlank(us.GetAttribute("WeekRange"), "")
            miDayRange = u.OverrideBlank(us.GetAttribute("DayRange"), "")
        End Select
      Case 4 'year pattern
        msFreq = "YEARLY"
        mbYearPattern = True
        mbYearDatePattern = False
        mbYearWeekPattern = False
        msYearPattern = u.OverrideBlank(us.GetAttribute("YearPattern"), "")
        Select Case msYearPattern
          Case "Date"
            mbYearDatePattern = True
            miDay = u.OverrideBlank(us.GetAttribute("Day"), 1, "")
          Case "Week"
            mbYearWeekPattern = True
            miWeekRange = u.OverrideBlank(us.GetAttribute("WeekRange"), "")
            miDayRange = u.OverrideBlank(us.GetAttribute("DayRange"), "")
            miDay = u.OverrideBlank(us.GetAttribute("Day"), 1, "")
        End Select
        ' MonthRange is read for every yearly rule regardless of YearPattern and is written as
        ' ByMonth.
        miMonthRange = u.OverrideBlank(us.GetAttribute("MonthRange"), 1, "") 'The old date year range.
    End Select
  End Sub

  ''' <summary>
  ''' Takes every activity whose parent has a positive RootActivityKey and walks down from each
  ''' through setRootKey to rewrite root keys below it. The driving set is read once before the
  ''' loop. On an error the 1-based position of the failing row is logged with the message and the
  ''' exception is rethrown to startConversion.
  ''' </summary>
  Private Sub convertActivities()
    d.RemoveParameters()
    Dim view As DataView
    Dim row As DataRowView
    Dim c As Long = 0
    Dim vcount As Long
    Dim sql As String = "Select a.ActivityKey, a.ParentActivityKey, a.RootActivityKey, pa.RootActivityKey as ParentRootActivityKey" &
                        " from tActivity a (nolock)"
    sql = sql & " inner join tActivity pa (nolock) on a.ParentActivityKey = pa.ActivityKey" &
                " Where pa.RootActivityKey > 0"
    view = d.ExecuteDataView(CommandType.Text, sql)
    vcount = view.Count
    writeToLog(msConversionID, "Activity Count " & vcount)
    Try

      For Each row In view
        c += 1
        setRootKey(row("ParentRootActivityKey"), row("ParentRootActivityKey"))
      Next
    Catch ex As Exception
      writeToLog(msConversionID, "Error On " & c & " " & ex.Message)
      Throw
    End Try

  End Sub
  ''' <summary>
  ''' Loads the activities whose parent's RootActivityKey equals parentKey. It updates
  ''' RootActivityKey to rootKey wherever a row's root differs from its parent's, then recurses with
  ''' that row's ActivityKey as the new parentKey. Recursion depth follows the depth of the activity
  ''' tree, and a cycle among these keys would recurse without end. d.RemoveParameters runs first so
  ''' no parameters from an earlier command reach these text queries.
  ''' </summary>
  Private Sub setRootKey(ByVal rootKey As Long, ByVal parentKey As Long)
    d.RemoveParameters()
    Dim row As DataRowView
    Dim view As DataView
    Dim sql As String = "Select a.ActivityKey, a.ParentActivityKey, a.RootActivityKey, pa.RootActivityKey as ParentRootActivityKey from tActivity a (nolock)"
    sql = sql & " inner join tActivity pa (nolock) on a.ParentActivityKey = pa.ActivityKey Where pa.RootActivityKey = " & parentKey
    view = d.ExecuteDataView(CommandType.Text, sql)

    For Each row In view
      If row("RootActivityKey") <> row("ParentRootActivityKey") Then
        d.ExecNonQuery(CommandType.Text, "Update tActivity Set RootActivityKey = " & rootKey & " Where ActivityKey = " & row("ActivityKey"))
      End If
      setRootKey(rootKey, row("ActivityKey"))
    Next

  End Sub
  ''' <summary>
  ''' Moves legacy per-company user-defined terms into custom-field records. It creates the mapping
  ''' table and a tString backup if they are missing. For each company with custom singular terms,
  ''' and each Contact/Lead/Project term not yet mapped, it creates a uniquely named field
  ''' definition, finds or creates a field set, links them, copies the non-empty legacy values into
  ''' field values, and records a cnvCustTermsMap row. It then deletes the 40 legacy StringIDs and
  ''' calls convertFields. A stored-procedure error logs and returns early, skipping the deletion
  ''' and convertFields; other exceptions are rethrown with the stack trace as message.
  ''' </summary>
  Private Sub convertUserDefined()
    Dim assocEntity, fieldDefName, companyTable As String
    Dim companies As DataRow
    Dim partnerFDNR As DataRow
    Dim displayOrderRow As DataRow
    Dim companyField As DataRow
    Dim fieldRow As DataRow
    Dim inputType As Integer
    Dim fieldDefKey As Long
    Dim fieldSetKey As Long
    Dim maxlen As Integer
    Dim fieldsize As Integer
    Dim fieldSet As Boolean = False
    Dim oldAssoc As String = ""
    Try
      ' The IF NOT EXISTS guards keep an existing mapping table and backup on a rerun, so terms
      ' already mapped stay excluded by the Not Exists filter below.
      d.ExecNonQuery(CommandType.Text, "IF NOT EXISTS(select 1 from sysobjects where name = 'cnvCustTermsMap')" &
                                      "CREATE TABLE cnvCustTermsMap(" &
                                      " [CompanyKey] [int] NOT NULL," &
                                      " [UDField] [varchar](500) NOT NULL," &
                                      " [CFField] [varchar](500) NOT NULL," &
                                      "[Entity] [varchar](50) NOT NULL," &
                                      " [StringID] [varchar](50) NULL," &
                                      " [FieldDefKey] [int] NULL," &
                                      " [FieldSetKey] [int] NULL) ON [PRIMARY]")
      'Terms are stored twice in the 10.5 DB, keep a copy of tString before they are removed
      d.ExecNonQuery(CommandType.Text, "IF NOT EXISTS(select 1 from sysobjects where name = 'cnvString') SELECT * INTO cnvString FROM tString")

      companies = d.ExecuteDataRow(CommandType.Text,
                              "SELECT DISTINCT CompanyKey FROM tStringCompany (NOLOCK) " &
                              "WHERE StringSingular IS NOT NULL")
      If d.Populated Then
        ' Iterates the whole table behind the returned row, so every company with custom singular
        ' terms is processed, not just the first one.
        For Each companyKey In companies.Table.Rows
          writeToLog(msConversionID, "Processing For Company " & companyKey("CompanyKey"))
          partnerFDNR = d.ExecuteDataRow(CommandType.Text,
                              "SELECT sc.* FROM tStringCompany sc (NOLOCK) " &
                              "INNER JOIN tString s (NOLOCK) ON sc.StringID = s.StringID " &
                              " WHERE sc.StringSingular IS NOT NULL " &
                              "AND sc.CompanyKey = " & companyKey("CompanyKey") &
                              " AND (sc.StringID LIKE 'Contact%' OR sc.StringID LIKE 'Lead%' OR sc.StringID LIKE 'Project%') " &
                              " AND Not Exists (SELECT * FROM cnvCustTermsMap WHERE CompanyKey = sc.CompanyKey AND StringID = sc.StringID) " &
                              " ORDER BY s.StringGroupKey, s.DisplayOrder")
          If d.Populated Then
            For Each partner In partnerFDNR.Table.Rows
              fieldSet = False

              ' Sets oldAssoc to the name prefix (Company, Contact, Opportunity or Project).
              ' StringIDs outside the 40 listed ones, such as another ID that starts with
              ' "Contact", return an empty entity and are skipped without a mapping row.
              assocEntity = getDefAssociatedEntityMapping(partner("StringID"), oldAssoc)
              If assocEntity <> "" Then
                ' A term with a dropdown list becomes display type 7 with zero sizes and the list
                ' as ValueList. Any other term becomes type 4 with size 35 and a maximum of 8000.
                If Len(u.OverrideBlank(partner("StringDropDown"))) > 0 Then
                  inputType = 7
                  maxlen = 0
                  fieldsize = 0
                Else
                  inputType = 4
                  maxlen = 8000
                  fieldsize = 35
                End If

                ' Example: oldAssoc "Company" and StringSingular "Region Code" give
                ' "Company_UD_Region_Code", which checkFieldDefName then strips of punctuation and
                ' suffixes if the name is already taken.
                fieldDefName = checkFieldDefName(oldAssoc & "_UD_" & partner("StringSingular").ToString.Replace(" ", "_"), assocEntity, companyKey("CompanyKey"), 1)

                d.RemoveParameters()
                d.AddParameter("@OwnerEntityKey", companyKey("CompanyKey"), 0, 0)
                d.AddParameter("@AssociatedEntity", assocEntity, 0, 0)
                d.AddParameter("@FieldName", fieldDefName, 0, 0)
                d.AddParameter("@Description", DBNull.Value, 0, 0)
                d.AddParameter("@DisplayType", inputType, 0, 0)
                d.AddParameter("@Caption", partner("StringSingular"), 0, 0)
                d.AddParameter("@Hint", DBNull.Value, 0, 0)
                d.AddParameter("@Size", fieldsize, 0, 0)
                d.AddParameter("@MinSize", 0, 0, 0)
                d.AddParameter("@MaxSize", maxlen, 0, 0)
                d.AddParameter("@TextRows", 0, 0, 0)
                d.AddParameter("@ValueList", u.OverrideBlank(partner("StringDropDown")), 0, 0)
                d.AddParameter("@Required", 0, 0, 0)
                d.AddParameter("@Active", 1, 0, 0)
                d.AddParameter("@OnlyAuthorEdit", 0, 0, 0)
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("spCF_tFieldDefInsert")
                If d.ErrorCount = 0 Then
                  fieldDefKey = d.GetIdentity("@oIdentity")
                  ' An identity of -1 is treated as an existing definition. Its key is looked up
                  ' by name, and fieldSet is set so the definition is not linked to a field set
                  ' again and the error check below is bypassed.
                  If fieldDefKey = -1 Then
                    fieldRow = d.ExecuteDataRow(CommandType.Text,
                             "SELECT FieldDefKey FROM tFieldDef WHERE OwnerEntityKey = " & companyKey("CompanyKey") &
                             " AND AssociatedEntity = '" & assocEntity & "' AND Active = 1 AND FieldName = '" & u.DBSafe(fieldDefName) & "'")
                    fieldDefKey = fieldRow("FieldDefKey")
                    fieldSet = True
                  End If
                  ' The field set is keyed by the record entity (Company, Contact, Lead, Project),
                  ' not by the AssociatedEntity of the definition. The first active set found is
                  ' reused, and a new one is named after the term's caption.
                  companyTable = getAssociatedEntityMapping(partner("StringID"))
                  fieldRow = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tFieldSet WHERE OwnerEntityKey = " & companyKey("CompanyKey") &
                           " AND AssociatedEntity = '" & companyTable & "' AND Active = 1 ")
                  If d.Populated Then
                    fieldSetKey = fieldRow("FieldSetKey")
                  Else
                    d.RemoveParameters()
                    d.AddParameter("@OwnerEntityKey", companyKey("CompanyKey"), 0, 0)
                    d.AddParameter("@AssociatedEntity", companyTable, 0, 0)
                    d.AddParameter("@FieldSetName", partner("StringSingular"), 0, 0)
                    d.AddParameter("@Active", 1, 0, 0)
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("spCF_tFieldSetInsert")
                    If d.ErrorCount = 0 Then
                      fieldSetKey = d.GetIdentity("@oIdentity")
                    Else
                      Throw New Exception("spCF_tFieldSetInsert - ERROR")
                    End If
                  End If
                  ' The next display order is one past the highest in the set, or 1 for an empty
                  ' set because ISNULL turns the missing maximum into 0.
                  displayOrderRow = d.ExecuteDataRow(CommandType.Text,
                      "SELECT ISNULL(MAX(DisplayOrder),0) + 1 AS NextDisplayOrder FROM tFieldSetField WHERE FieldSetKey = " & fieldSetKey)
                  If Not fieldSet Then
                    d.RemoveParameters()
                    d.AddParameter("@FieldSetKey", fieldSetKey, 0, 0)
                    d.AddParameter("@FieldDefKey", fieldDefKey, 0, 0)
                    d.AddParameter("@DisplayOrder", displayOrderRow("NextDisplayOrder"), 0, 0)
                    d.ExecNonQuery("spCF_tFieldSetFieldInsert")
                  End If
                  If d.ErrorCount = 0 Or fieldSet Then
                    ' Selects the legacy column and its key for this company. For "Lead3" and
                    ' company 42 the query is "SELECT CustomFieldKey, LeadKey,User3 FROM tLead
                    ' WHERE ISNULL(User3,'') <> '' AND CompanyKey = 42".
                    companyField = d.ExecuteDataRow(CommandType.Text,
                        "SELECT CustomFieldKey, " & getKey(partner("StringID")) & "," & getUserDefinedField(partner("StringID")) &
                        " FROM " & getUserDefinedTable(partner("StringID")) &
                        " WHERE ISNULL(" & getUserDefinedField(partner("StringID")) & ",'') <> ''" &
                        " AND " & getCompanyField(partner("StringID")) & " = " & companyKey("CompanyKey")
                        )
                    If Not companyField Is Nothing Then
                      For Each customdata In companyField.Table.Rows
                        If Len(u.OverrideBlank(customdata(getUserDefinedField(partner("StringID"))))) > 0 Then
                          ' A record without a CustomFieldKey first gets an object field set
                          ' inserted for this field set. Any error there logs and ends the whole
                          ' method.
                          If u.OverrideNull(customdata("CustomFieldKey"), 0) = 0 Then
                            d.RemoveParameters()
                            d.AddParameter("@FieldSetKey", fieldSetKey, 0, 0)
                            d.AddIdentity("@oIdentity")
                            d.ExecNonQuery("spCF_tObjectFieldSetInsert")
                            If d.ErrorCount <> 0 Then
                              writeToLog(msConversionID, "spCF_tObjectFieldSetInsert - ERROR")
                              Return
                            End If
                          End If
                          ' Upserts the legacy value as this record's field value. Any error logs
                          ' and ends the whole method, leaving the remaining terms and companies
                          ' unconverted.
                          d.RemoveParameters()
                          d.AddParameter("@Entity", getUserDefinedTable(partner("StringID")), 0, 0)
                          d.AddParameter("@EntityKey", customdata(getKey(partner("StringID"))), 0, 0)
                          d.AddParameter("@FieldSetKey", fieldSetKey, 0, 0)
                          d.AddParameter("@FieldDefKey", fieldDefKey, 0, 0)
                          d.AddParameter("@FieldValue", customdata(getUserDefinedField(partner("StringID"))), 0, 0)
                          d.ExecuteDataRow("spCF_tFieldValueInsertUpdate")
                          If d.ErrorCount > 0 Then
                            writeToLog(msConversionID, "spCF_tFieldValueInsertUpdate - ERROR")
                            Return
                          End If
                        End If
                      Next
                    End If
                  Else
                    writeToLog(msConversionID, "spCF_tFieldSetFieldInsert - ERROR")
                    Return
                  End If
                Else
                  writeToLog(msConversionID, "spCF_tFieldDefInsert - ERROR")
                  Return
                End If
                ' The mapping row lists the legacy column, the generated field name, the legacy
                ' table, the StringID and both keys. convertFields reads it to rewrite reports,
                ' and the Not Exists filter reads it to skip this term on a rerun.
                d.ExecNonQuery(CommandType.Text,
                                  "INSERT INTO cnvCustTermsMap VALUES ( " &
                                  companyKey("CompanyKey") &
                                  ",'" & getUserDefinedField(partner("StringID")) &
                                  "','" & u.DBSafe(fieldDefName) &
                                  "','" & getUserDefinedTable(partner("StringID")) &
                                  "','" & partner("StringID") &
                                  "'," & fieldDefKey &
                                  "," & fieldSetKey & ")")
              End If 'assocEntity
            Next 'partner
          End If
        Next
      End If
      writeToLog(msConversionID, "Removing StringIDs")
      ' All 40 legacy IDs are deleted whether or not each one produced a mapping; the cnvString
      ' copy taken earlier keeps the original rows.
      d.ExecNonQuery(CommandType.Text, "DELETE tString WHERE StringID IN ( " &
                    " 'ContactCUser1', 'ContactCUser10', 'ContactCUser2', 'ContactCUser3', 'ContactCUser4', 'ContactCUser5', 'ContactCUser6', 'ContactCUser7', " &
                    " 'ContactCUser8', 'ContactCUser9', 'ContactUser1', 'ContactUser10', 'ContactUser2', 'ContactUser3', 'ContactUser4', 'ContactUser5', " &
                    " 'ContactUser6', 'ContactUser7', 'ContactUser8', 'ContactUser9', 'Lead1', 'Lead10', 'Lead2', 'Lead3', " &
                    " 'Lead4', 'Lead5', 'Lead6', 'Lead7', 'Lead8', 'Lead9', 'Project1', 'Project10', " &
                    " 'Project2', 'Project3', 'Project4', 'Project5', 'Project6', 'Project7', 'Project8', 'Project9' ) ")
      'Convert the Fields
      convertFields()
    Catch ex As Exception
      writeToLog(msConversionID, "ERROR - " & ex.Message)
      lastError = ex.Message
      ' The rethrown exception carries the stack trace as its message, and that becomes lastError
      ' in startConversion.
      Throw New Exception(ex.StackTrace)
    End Try

  End Sub

  ''' <summary>
  ''' Rewrites report definitions so legacy user-defined column labels point at the new custom
  ''' fields, guided by "User Defined Conversion.xml" in the conversion folder. For each company in
  ''' tReport it builds a lookup from cnvCustTermsMap. Then, for each view and field node in the
  ''' XML, it rewrites FieldDefinition, ConditionDefinition and GroupByDefinition of that company's
  ''' reports of types 0 and 1. Each report row is written back once after all its fields are
  ''' processed.
  ''' </summary>
  Private Sub convertFields()
    Dim document As New System.Xml.XmlDocument
    Dim viewNode As System.Xml.XmlNode
    Dim fieldNode As System.Xml.XmlNode
    Dim viewKey As Integer

    Dim viewView As DataView
    Dim viewRow As DataRowView
    Dim companyView As DataView
    Dim companyRow As DataRowView
    Dim sql As String
    Dim fieldDefinition As String
    Dim conditionDefinition As String
    Dim groupByDefinition As String
    Dim companyKey As Integer
    Dim cv2Label As String
    Dim viewUDName As String
    Dim reportKey As Integer
    Dim numberCopies As Integer
    Dim hashTable As New Collections.Hashtable

    Try
      Dim viewValue As String
      document.Load(System.IO.Path.Combine(getConversionFolder(), "User Defined Conversion.xml"))
      sql = "select distinct(CompanyKey) from tReport (nolock)"
      d.RemoveParameters()
      companyView = d.ExecuteDataView(CommandType.Text, sql)
      For Each companyRow In companyView
        companyKey = u.OverrideNull(companyRow("CompanyKey"), 0)
        sql = "select * from cnvCustTermsMap (nolock) where CompanyKey = " & companyKey.ToString
        d.RemoveParameters()
        Dim CF2View As DataView = d.ExecuteDataView(CommandType.Text, sql)
        ' The lookup is rebuilt for each company so one company's field names never reach another
        ' company's reports.
        hashTable.Clear()
        For Each CF2Row As DataRowView In CF2View
          ' The key joins the legacy table and column. For example "tCompany" and "UserDefined3"
          ' give "tCompanyUserDefined3", and "tLead" and "User3" give "tLeadUser3", matching the
          ' keys built in the loop below. When two mapping rows share a key, the first one read is
          ' kept.
          viewValue = Trim(u.OverrideNull(CF2Row("Entity"))) & Trim(u.OverrideNull(CF2Row("UDField")))
          If Not hashTable.Contains(viewValue) Then
            hashTable.Add(viewValue, Trim(u.OverrideNull(CF2Row("CFField"))))
          End If
        Next
        For Each viewNode In document.DocumentElement.SelectNodes("view")
          viewKey = Convert.ToInt32(u.XMLGetAttrValue(viewNode, "viewKey"))
          sql = "select ReportKey, FieldDefinition, ConditionDefinition, GroupByDefinition from tReport (nolock)" &
                " where ViewKey =" & viewKey.ToString &
                " and ReportType in (0,1) and CompanyKey = " & companyKey.ToString
          d.RemoveParameters()
          viewView = d.ExecuteDataView(CommandType.Text, sql)
          numberCopies = 0
          For Each viewRow In viewView
            fieldDefinition = u.OverrideNull(viewRow("FieldDefinition"))
            conditionDefinition = u.OverrideNull(viewRow("ConditionDefinition"))
            groupByDefinition = u.OverrideNull(viewRow("GroupByDefinition"))
            reportKey = u.OverrideNull(viewRow("ReportKey"), 0)
            For Each fieldNode In viewNode.SelectNodes("field")
              Dim tableValue As String
              tableValue = u.XMLGetAttrValue(fieldNode, "entity")
              Dim imageCounter As Integer = 10
              ' Counts down from 10 to 1 so that "X 10" is replaced before "X 1". Counting up
              ' would turn "X 10" into the label for 1 followed by "0".
              While imageCounter >= 1
                viewValue = ""
                Select Case tableValue
                  Case "tCompany"
                    viewValue = "tCompanyUserDefined" & imageCounter.ToString
                  Case "tProject"
                    viewValue = "tProjectUserDefined" & imageCounter.ToString
                  Case "tUser"
                    viewValue = "tUserUserDefined" & imageCounter.ToString
                  Case "tLead"
                    viewValue = "tLeadUser" & imageCounter.ToString
                End Select

                If hashTable.ContainsKey(viewValue) Then
                  viewUDName = u.XMLGetAttrValue(fieldNode, "viewUDName") & " " & imageCounter.ToString
                  ' The new label is "CF_" plus the node's cf2Label plus the generated field name
                  ' stored in CFField, with no separator between them. When the lookup has no
                  ' entry, the label stays empty and no replacement happens.
                  cv2Label = "CF_" & u.XMLGetAttrValue(fieldNode, "cf2Label") + hashTable.Item(viewValue)
                Else
                  cv2Label = ""
                End If

                If cv2Label.Length > 0 Then
                  fieldDefinition = fieldDefinition.Replace(viewUDName, cv2Label)
                  conditionDefinition = conditionDefinition.Replace(viewUDName, cv2Label)
                  groupByDefinition = groupByDefinition.Replace(viewUDName, cv2Label)
                End If
                imageCounter -= 1
              End While

            Next
            ' Every report of the view is written back, whether or not any text changed. Each
            ' value goes through u.DBSafe before it is put into the SQL string.
            d.ExecNonQuery(CommandType.Text, "update tReport set FieldDefinition = '" & u.DBSafe(fieldDefinition) & "', ConditionDefinition = '" & u.DBSafe(conditionDefinition) & "', GroupByDefinition = '" & u.DBSafe(groupByDefinition) & "' where ReportKey = " & reportKey.ToString)
            numberCopies += 1
          Next
          writeToLog(msConversionID, "        " & numberCopies.ToString & " definitions were updated for " & u.XMLGetAttrValue(viewNode, "viewName") & " (" & u.XMLGetAttrValue(viewNode, "viewKey") & ")")

        Next
      Next
    Catch ex As Exception
      writeToLog(msConversionID, ex.Message)
      lastError = ex.Message
      Throw New Exception(ex.StackTrace)
    End Try
  End Sub
  ''' <summary>
  ''' Renames fields inside report definitions using the old/new pairs of "View Field
  ''' Conversion.xml". For every view it changes all tReport rows of types 0 and 1 for that view,
  ''' across all companies. Pairs are applied in document order, so a later pair can match text that
  ''' an earlier pair produced.
  ''' </summary>
  Private Sub UpdateFields()
    Dim document As New System.Xml.XmlDocument
    Dim viewNode As System.Xml.XmlNode
    Dim fieldNode As System.Xml.XmlNode
    Dim viewKey As Integer

    Dim viewView As DataView
    Dim viewRow As DataRowView
    Dim sql As String
    Dim fieldDefinition As String
    Dim conditionDefinition As String
    Dim groupByDefinition As String
    Dim oldName As String
    Dim newName As String
    Dim reportKey As Integer
    Dim numberCopies As Integer
    Try
      document.Load(System.IO.Path.Combine(getConversionFolder(), "View Field Conversion.xml"))
      For Each viewNode In document.DocumentElement.SelectNodes("view")
        writeToLog(msConversionID, "Converting view: " & u.XMLGetAttrValue(viewNode, "viewName") & " (" & u.XMLGetAttrValue(viewNode, "viewKey") & ")")
        viewKey = Convert.ToInt32(u.XMLGetAttrValue(viewNode, "viewKey"))
        sql = "Select ReportKey, FieldDefinition, ConditionDefinition, GroupByDefinition from tReport (nolock)" &
              " where ViewKey =" & viewKey.ToString &
              " and ReportType in (0,1)"
        d.RemoveParameters()
        viewView = d.ExecuteDataView(CommandType.Text, sql)
        numberCopies = 0
        For Each viewRow In viewView
          fieldDefinition = u.OverrideNull(viewRow("FieldDefinition"))
          conditionDefinition = u.OverrideNull(viewRow("ConditionDefinition"))
          groupByDefinition = u.OverrideNull(viewRow("GroupByDefinition"))
          reportKey = u.OverrideNull(viewRow("ReportKey"), 0)
          For Each fieldNode In viewNode.SelectNodes("field")
            oldName = u.XMLGetAttrValue(fieldNode, "old")
            newName = u.XMLGetAttrValue(fieldNode, "new")
            ' "Type" and "Name" are matched only right after '="', so a longer name containing
            ' them is left alone. For example old "Name" and new "FullName" replace '="Name' with
            ' '="FullName' but not "CompanyName".
            If oldName = "Type" Or oldName = "Name" Then
              oldName = "=""" & oldName
              newName = "=""" & newName
            End If
            fieldDefinition = fieldDefinition.Replace(oldName, newName)
            conditionDefinition = conditionDefinition.Replace(oldName, newName)
            groupByDefinition = groupByDefinition.Replace(oldName, newName)
          Next
          d.ExecNonQuery(CommandType.Text, "update tReport set FieldDefinition = '" & u.DBSafe(fieldDefinition) & "', ConditionDefinition = '" & u.DBSafe(conditionDefinition) & "', GroupByDefinition = '" & u.DBSafe(groupByDefinition) & "' where ReportKey = " & reportKey.ToString)
          numberCopies += 1
        Next
        writeToLog(msConversionID, "        " & numberCopies.ToString & " definitions were updated for " & u.XMLGetAttrValue(viewNode, "viewName") & " (" & u.XMLGetAttrValue(viewNode, "viewKey") & ")")

      Next

    Catch ex As Exception
      writeToLog(msConversionID, ex.Message)
      lastError = ex.Message
      Throw New Exception(ex.StackTrace)
    End Try
  End Sub
  ''' <summary>
  ''' Returns the AssociatedEntity used for the new field definition and sets defName to the name
  ''' prefix. Company, contact and project terms all map to "General", and lead terms to "Lead". Any
  ''' other StringID returns an empty string and leaves defName unchanged.
  ''' </summary>
  Private Function getDefAssociatedEntityMapping(ByVal stringID As String, ByRef defName As String) As String
    getDefAssociatedEntityMapping = ""
    Select Case stringID
      Case "ContactCUser1", "ContactCUser10", "ContactCUser2", "ContactCUser3", "ContactCUser4", "ContactCUser5", "ContactCUser6", "ContactCUser7", "ContactCUser8", "ContactCUser9"
        getDefAssociatedEntityMapping = "General"
        defName = "Company"
      Case "ContactUser1", "ContactUser10", "ContactUser2", "ContactUser3", "ContactUser4", "ContactUser5", "ContactUser6", "ContactUser7", "ContactUser8", "ContactUser9"
        'Put Contact in since we'll be using tUser assocentity
        getDefAssociatedEntityMapping = "General"
        defName = "Contact"
      Case "Lead1", "Lead10", "Lead2", "Lead3", "Lead4", "Lead5", "Lead6", "Lead7", "Lead8", "Lead9"
        getDefAssociatedEntityMapping = "Lead"
        defName = "Opportunity"
      Case "Project1", "Project10", "Project2", "Project3", "Project4", "Project5", "Project6", "Project7", "Project8", "Project9"
        getDefAssociatedEntityMapping = "General"
        defName = "Project"
    End Select
  End Function
  ''' <summary>
  ''' Returns the record entity used to find or create the field set, and is empty for any StringID
  ''' not listed.
  ''' </summary>
  Private Function getAssociatedEntityMapping(ByVal stringID As String) As String
    getAssociatedEntityMapping = ""
    Select Case stringID
      Case "ContactCUser1", "ContactCUser10", "ContactCUser2", "ContactCUser3", "ContactCUser4", "ContactCUser5", "ContactCUser6", "ContactCUser7", "ContactCUser8", "ContactCUser9"
        getAssociatedEntityMapping = "Company"
      Case "ContactUser1", "ContactUser10", "ContactUser2", "ContactUser3", "ContactUser4", "ContactUser5", "ContactUser6", "ContactUser7", "ContactUser8", "ContactUser9"
        getAssociatedEntityMapping = "Contact"
      Case "Lead1", "Lead10", "Lead2", "Lead3", "Lead4", "Lead5", "Lead6", "Lead7", "Lead8", "Lead9"
        getAssociatedEntityMapping = "Lead"
      Case "Project1", "Project10", "Project2", "Project3", "Project4", "Project5", "Project6", "Project7", "Project8", "Project9"
        getAssociatedEntityMapping = "Project"
    End Select
  End Function
  ''' <summary>
  ''' Returns the key column of the legacy table for the term, used both in the SELECT and as the
  ''' EntityKey of each copied value.
  ''' </summary>
  Private Function getKey(ByVal stringID As String) As String
    getKey = ""
    Select Case stringID
      Case "ContactCUser1", "ContactCUser10", "ContactCUser2", "ContactCUser3", "ContactCUser4", "ContactCUser5", "ContactCUser6", "ContactCUser7", "ContactCUser8", "ContactCUser9"
        getKey = "CompanyKey"
      Case "ContactUser1", "ContactUser10", "ContactUser2", "ContactUser3", "ContactUser4", "ContactUser5", "ContactUser6", "ContactUser7", "ContactUser8", "ContactUser9"
        getKey = "UserKey"
      Case "Lead1", "Lead10", "Lead2", "Lead3", "Lead4", "Lead5", "Lead6", "Lead7", "Lead8", "Lead9"
        getKey = "LeadKey"
      Case "Project1", "Project10", "Project2", "Project3", "Project4", "Project5", "Project6", "Project7", "Project8", "Project9"
        getKey = "ProjectKey"
    End Select
  End Function

  ''' <summary>
  ''' Maps the numeric suffix of a term to its legacy column. Lead terms use UserN and the other
  ''' groups use UserDefinedN; for example "Project7" gives "UserDefined7" and "Lead7" gives
  ''' "User7".
  ''' </summary>
  Private Function getUserDefinedField(ByVal stringID As String) As String
    getUserDefinedField = ""
    Select Case stringID
      Case "ContactCUser1", "ContactUser1", "Lead1", "Project1"
        If stringID = "Lead1" Then
          getUserDefinedField = "User1"
        Else
          getUserDefinedField = "UserDefined1"
        End If
      Case "ContactCUser2", "ContactUser2", "Lead2", "Project2"
        If stringID = "Lead2" Then
          getUserDefinedField = "User2"
        Else
          getUserDefinedField = "UserDefined2"
        End If
      Case "ContactCUser3", "ContactUser3", "Lead3", "Project3"
        If stringID = "Lead3" Then
          getUserDefinedField = "User3"
        Else
          getUserDefinedField = "UserDefined3"
        End If
      Case "ContactCUser4", "ContactUser4", "Lead4", "Project4"
        If stringID = "Lead4" Then
          getUserDefinedField = "User4"
        Else
          getUserDefinedField = "UserDefined4"
        End If
      Case "ContactCUser5", "ContactUser5", "Lead5", "Project5"
        If stringID = "Lead5" Then
          getUserDefinedField = "User5"
        Else
          getUserDefinedField = "UserDefined5"
        End If
      Case "ContactCUser6", "ContactUser6", "Lead6", "Project6"
        If stringID = "Lead6" Then
          getUserDefinedField = "User6"
        Else
          getUserDefinedField = "UserDefined6"
        End If
      Case "ContactCUser7", "ContactUser7", "Lead7", "Project7"
        If stringID = "Lead7" Then
          getUserDefinedField = "User7"
        Else
          getUserDefinedField = "UserDefined7"
        End If
      Case "ContactCUser8", "ContactUser8", "Lead8", "Project8"
        If stringID = "Lead8" Then
          getUserDefinedField = "User8"
        Else
          getUserDefinedField = "UserDefined8"
        End If
      Case "ContactCUser9", "ContactUser9", "Lead9", "Project9"
        If stringID = "Lead9" Then
          getUserDefinedField = "User9"
        Else
          getUserDefinedField = "UserDefined9"
        End If
      Case "ContactCUser10", "ContactUser10", "Lead10", "Project10"
        If stringID = "Lead10" Then
          getUserDefinedField = "User10"
        Else
          getUserDefinedField = "UserDefined10"
        End If
    End Select
  End Function
  ''' <summary>
  ''' Company and contact terms filter legacy rows by OwnerCompanyKey; lead and project terms, and
  ''' any other ID, filter by CompanyKey.
  ''' </summary>
  Private Function getCompanyField(ByVal stringID As String) As String
    getCompanyField = ""
    Select Case stringID
      Case "ContactCUser1", "ContactCUser10", "ContactCUser2", "ContactCUser3", "ContactCUser4", "ContactCUser5", "ContactCUser6", "ContactCUser7", "ContactCUser8", "ContactCUser9", _
      "ContactUser1", "ContactUser10", "ContactUser2", "ContactUser3", "ContactUser4", "ContactUser5", "ContactUser6", "ContactUser7", "ContactUser8", "ContactUser9"
        getCompanyField = "OwnerCompanyKey"
      Case Else
        getCompanyField = "CompanyKey"
    End Select
  End Function

  Private Function getUserDefinedTable(ByVal stringID As String) As String
    getUserDefinedTable = ""
    Select Case stringID
      Case "ContactCUser1", "ContactCUser10", "ContactCUser2", "ContactCUser3", "ContactCUser4", "ContactCUser5", "ContactCUser6", "ContactCUser7", "ContactCUser8", "ContactCUser9"
        getUserDefinedTable = "tCompany"
      Case "ContactUser1", "ContactUser10", "ContactUser2", "ContactUser3", "ContactUser4", "ContactUser5", "ContactUser6", "ContactUser7", "ContactUser8", "ContactUser9"
        getUserDefinedTable = "tUser"
      Case "Lead1", "Lead10", "Lead2", "Lead3", "Lead4", "Lead5", "Lead6", "Lead7", "Lead8", "Lead9"
        getUserDefinedTable = "tLead"
      Case "Project1", "Project10", "Project2", "Project3", "Project4", "Project5", "Project6", "Project7", "Project8", "Project9"
        getUserDefinedTable = "tProject"
    End Select
  End Function

  ''' <summary>
  ''' Strips the listed punctuation from the proposed name. If an active definition with that name
  ''' already exists for the same owner and entity, it appends id and tries again with id + 1. The
  ''' suffix is appended to the already suffixed name, so if "Company_UD_Region" and
  ''' "Company_UD_Region1" are both taken the result is "Company_UD_Region12".
  ''' </summary>
  Private Function checkFieldDefName(fieldName As String, ae As String, companyKey As Long, Optional ByVal id As Integer = 1) As String
    Dim fieldDef As DataRow

    fieldName = fieldName.Replace("`", "")
    fieldName = fieldName.Replace("!", "")
    fieldName = fieldName.Replace("@", "")
    fieldName = fieldName.Replace("#", "")
    fieldName = fieldName.Replace("$", "")
    fieldName = fieldName.Replace("%", "")
    fieldName = fieldName.Replace("^", "")
    fieldName = fieldName.Replace("&", "")
    fieldName = fieldName.Replace("*", "")
    fieldName = fieldName.Replace("(", "")
    fieldName = fieldName.Replace(")", "")
    fieldName = fieldName.Replace("+", "")
    fieldName = fieldName.Replace("=", "")
    fieldName = fieldName.Replace("{", "")
    fieldName = fieldName.Replace("}", "")
    fieldName = fieldName.Replace("[", "")
    fieldName = fieldName.Replace("]", "")
    fieldName = fieldName.Replace("|", "")
    fieldName = fieldName.Replace(":", "")
    fieldName = fieldName.Replace(";", "")
    fieldName = fieldName.Replace("""", "")
    fieldName = fieldName.Replace("'", "")
    fieldName = fieldName.Replace("<", "")
    fieldName = fieldName.Replace(">", "")
    fieldName = fieldName.Replace(",", "")
    fieldName = fieldName.Replace(".", "")
    fieldName = fieldName.Replace("?", "")

    d.RemoveParameters()

    fieldDef = d.ExecuteDataRow(CommandType.Text,
           "SELECT FieldDefKey FROM tFieldDef WHERE OwnerEntityKey = " & companyKey &
           " AND AssociatedEntity = '" & ae & "' AND Active = 1 AND FieldName = '" & fieldName & "'")
    ' No row returned, or an empty table, means the name is free and is returned as is.
    If Not (fieldDef Is Nothing) Then
      If fieldDef.Table.Rows.Count > 0 Then
        Return checkFieldDefName(fieldName & id, ae, companyKey, id + 1)
      Else
        Return fieldName
      End If
    Else
      Return fieldName
    End If
  End Function
  Private Sub convertDB()

  End Sub
  ''' <summary>
  ''' Runs the two conversion stored procedures in order, logging start and finish with the local
  ''' clock. An error from either one propagates to startConversion, so the finish line is not
  ''' logged and EndDate is not stamped.
  ''' </summary>
  Private Sub convertMain()
    writeToLog(msConversionID, "Starting " & Now.ToString)

    d.RemoveParameters()

    ' Activity Project Backfill - from phase I
    d.ExecNonQuery("spConvertDB10500")

    ' Reply Definition conversion 
    d.ExecNonQuery("spConvertDB10500tActivity")

    writeToLog(msConversionID, "Completed " & Now.ToString)
  End Sub

  ''' <summary>
  ''' Writes the exception message into tConversion.Message for the current step, doubling single
  ''' quotes. It has no Try block, so a database error here escapes from the catch block that called
  ''' it.
  ''' </summary>
  Private Sub errorHandler(ByVal ex As Exception)
    If d Is Nothing Then
      d = New DAL
    End If

    d.ExecNonQuery(CommandType.Text,
                   "UPDATE tConversion " &
                   "SET Message = '" & Replace(ex.Message, "'", "''") & "' " &
                   "WHERE ConversionID = '" & Replace(msConversionID, "'", "''") & "'")
  End Sub
End Class
