''' <summary>
''' These tests exercise mobile phone pages and a report filter by reaching their non-public members
''' through reflection, with no web server running. SetField assigns a field declared anywhere in
''' the target's type chain, Invoke calls an instance method by name, and Serve builds a loopback
''' HttpContext whose response writes into a given writer. Serve installs that context both as
''' HttpContext.Current and in the page's own fields, so text the page writes can be read back from
''' the writer. Every test that calls Serve clears HttpContext.Current afterward: in a Finally
''' block, or, in the Default test, before the page runs.
''' </summary>
Public Class PageTests

    ''' <summary>
    ''' Only instance members are matched, public or not. Static members are never found through
    ''' these flags.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Private Shared Sub SetField(target As Object, name As String, value As Object)
        Dim t As Type = target.GetType()
        Do
            ' DeclaredOnly searches one level at a time. A private field declared on a base class
            ' is not returned when searching from a derived type, so the loop walks up BaseType
            ' until some level declares the name.
            Dim fi As FieldInfo = t.GetField(name, Flags Or BindingFlags.DeclaredOnly)
            If fi IsNot Nothing Then fi.SetValue(target, value) : Return
            t = t.BaseType
        Loop While t IsNot Nothing
        ' Reached only when no type in the chain declares the field. A misspelled name fails
        ' loudly instead of being ignored.
        Throw New MissingFieldException(name)
    End Sub

    Private Shared Function Invoke(target As Object, name As String, ParamArray args() As Object) As Object
        ' GetMethod is given no parameter types, so the name must match exactly one instance
        ' method. The args are passed positionally.
        Return target.GetType().GetMethod(name, Flags).Invoke(target, args)
    End Function

    ''' <summary>A request for the page, served the way ASP.NET hands it to the page (its context set).</summary>
    Private Shared Function Serve(page As System.Web.UI.Page, query As String, output As TextWriter) As HttpContext
        ' The query text becomes the request's query string, for example "m=dropAllUsers" in the
        ' Default test. The response writes into the given output.
        Dim ctx As New HttpContext(New HttpRequest("page.aspx", "http://127.0.0.1/page.aspx", query), New HttpResponse(output))
        HttpContext.Current = ctx
        ' The page's own fields get the same context, request and response. The Default test
        ' relies on this, because it clears HttpContext.Current before the page runs.
        SetField(page, "_context", ctx)
        SetField(page, "_request", ctx.Request)
        SetField(page, "_response", ctx.Response)
        Return ctx
    End Function

    <Fact>
    Public Sub ReportFilter_BuildsSavedSearchConditionsIntoWhereText()
        Dim rf As New WJMobile.Common.reportFilter()
        ' dataTypes maps field names to TypeCode values stored as Integer. A field missing from
        ' this map yields no condition, as the "Missing" case shows.
        Dim types As New Hashtable From {{"ClientName", CInt(TypeCode.String)}, {"Amount", CInt(TypeCode.Decimal)}, {"DueDate", CInt(TypeCode.DateTime)}}
        SetField(rf, "dataTypes", types)
        Dim conditions As New DataTable()
        For Each c In {"FieldName", "Condition", "Value1", "Value2"}
            conditions.Columns.Add(c)
        Next
        ' Each call adds a new row to the shared table and passes that row, which
        ' DataRowCollection.Add returns, to sFormatCondition.
        Dim cond = Function(field As String, condition As String, v1 As String, v2 As String) As String
                       Return CStr(Invoke(rf, "sFormatCondition", conditions.Rows.Add(field, condition, v1, v2)))
                   End Function

        ' The single quote in the value is doubled inside the quoted literal.
        Assert.Equal("[ClientName] = 'Ruby''s Cafe'", cond("ClientName", "Equal To", "Ruby's Cafe", ""))
        Assert.Equal("[ClientName] LIKE 'Ac%'", cond("ClientName", "Begins With", "Ac", ""))
        Assert.Equal("[Amount] BETWEEN 10 AND 20", cond("Amount", "Between", "10", "20"))
        ' "Any Of" splits the value on "|" and quotes each text item, doubling inner quotes:
        ' "A|B's" gives 'A','B''s'.
        Assert.Equal("[ClientName] IN ('A','B''s')", cond("ClientName", "Any Of", "A|B's", ""))
        ' The expected date is built with ToShortDateString, so it matches the current culture's
        ' format.
        Assert.Equal("[DueDate] > '" & #3/4/2024#.ToShortDateString() & "'", cond("DueDate", "Is After", #3/4/2024#.ToString(), ""))
        ' A number field searched with text, or a field the view does not have, adds no condition.
        Assert.Equal("", cond("Amount", "Equal To", "ten", ""))
        Assert.Equal("", cond("Missing", "Equal To", "1", ""))
    End Sub

    <Fact>
    Public Sub ReportFilter_AnyOfAndBlankConditionsOnNumberFieldsAreBuilt()
        Dim rf As New WJMobile.Common.reportFilter()
        SetField(rf, "dataTypes", New Hashtable From {{"Amount", CInt(TypeCode.Decimal)}, {"DueDate", CInt(TypeCode.DateTime)}})
        Dim conditions As New DataTable()
        For Each c In {"FieldName", "Condition", "Value1", "Value2"}
            conditions.Columns.Add(c)
        Next
        Dim cond = Function(field As String, condition As String, v1 As String) As String
                       Return CStr(Invoke(rf, "sFormatCondition", conditions.Rows.Add(field, condition, v1, "")))
                   End Function

        ' Decimal items are left unquoted, while DateTime items are quoted as given.
        Assert.Equal("[Amount] IN (10,20)", cond("Amount", "Any Of", "10|20"))
        Assert.Equal("[DueDate] IN ('2024-03-04','2024-03-05')", cond("DueDate", "Any Of", "2024-03-04|2024-03-05"))
        ' The trailing space after IS NULL is part of the expected text.
        Assert.Equal("[Amount] IS NULL ", cond("Amount", "Is Blank", ""))
        ' A number condition that needs a value still adds nothing without one.
        Assert.Equal("", cond("Amount", "Equal To", ""))
    End Sub

    <Fact>
    Public Sub Save_WithTheEndBeforeTheStartAnswersWithTheError()
        Dim pages As System.Web.UI.Page() = {New WJMobile.Phone.expenseReports(), New WJMobile.Phone.TimeEntry()}
        For Each page In pages
            Dim output As New StringWriter()
            Serve(page, "", output)
            Try
                ' An EndTime of 9 with a StartTime of 10 puts the end before the start.
                SetField(page, "parms", New com.TheSilentGroup.Fluorine.ASObject From {{"StartTime", 10}, {"EndTime", 9}})
                Invoke(page, If(TypeOf page Is WJMobile.Phone.TimeEntry, "saveData", "save"))
                Assert.Contains("cannot be less than", output.ToString())
            Finally
                HttpContext.Current = Nothing
            End Try
        Next
    End Sub

    <Fact>
    Public Sub Contacts_SaveOfAContactNotAmongTheCompanysContactsIsRefused()
        Dim page As New WJMobile.Phone.contacts()
        Dim output As New StringWriter()
        Serve(page, "", output)
        Try
            ' No database answers here, so contact 5 is not one of company 1's contacts.
            Dim contact As New com.TheSilentGroup.Fluorine.ASObject From {{"UserKey", 5}, {"CompanyKey", 3}, {"BAddressKey", 7}, {"BAddress1", "1 Main St"}, {"updateBusinessAddress", True}}
            SetField(page, "parms", New com.TheSilentGroup.Fluorine.ASObject From {{"data", contact}})
            ' The page's company key is the Long 1, which differs from the CompanyKey 3 sent in
            ' the contact.
            SetField(page, "companyKey", 1L)
            Invoke(page, "updateData")
            Assert.Contains("do not have the right to update this contact", output.ToString())
        Finally
            HttpContext.Current = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub Contacts_DeleteOfAContactNotAmongTheCompanysContactsIsRefused()
        Dim page As New WJMobile.Phone.contacts()
        Dim output As New StringWriter()
        Serve(page, "", output)
        Try
            ' No database answers here, so contact 5 is not one of company 1's contacts.
            SetField(page, "parms", New com.TheSilentGroup.Fluorine.ASObject From {{"UserKey", 5}})
            SetField(page, "companyKey", 1L)
            Invoke(page, "deleteData")
            Assert.Contains("do not have the right to delete this contact", output.ToString())
        Finally
            HttpContext.Current = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub Calendar_SummaryMarksEveryDayOfAMultiDayEvent()
        Dim page As New WJMobile.Phone.calendar()
        Dim calMgr As New GALTEVIO.Framework.MobileCalendarManager(1, 1, "test")
        SetField(calMgr, "useMilitaryTime", True)
        SetField(page, "calMgr", calMgr)
        Dim summary As New Hashtable()
        Dim eventDays As New com.TheSilentGroup.Fluorine.ASObject()
        Dim folder As New com.TheSilentGroup.Fluorine.ASObject From {{"section", "My Calendars"}, {"userKey", 1}, {"folderKey", 1}}
        ' The event runs from 10:00 on the 4th to 9:00 on the 6th, which is 47 hours. It is still
        ' marked on three calendar days, because days are counted by date and not by 24-hour
        ' spans.
        Dim ev As New com.TheSilentGroup.Fluorine.ASObject From {{"calendarKey", 5}, {"data", New com.TheSilentGroup.Fluorine.ASObject From {{"EventStart", #3/4/2024 10:00#}, {"EventEnd", #3/6/2024 9:00#}}}}
        Invoke(page, "addSummaryEvent", summary, eventDays, folder, ev, New Hashtable())
        ' eventDays is keyed by "yyyy-MM" and holds a Hashtable keyed by the two-digit day.
        Dim days As Hashtable = eventDays("2024-03")
        ' The keys are sorted because a Hashtable's key order is not defined.
        Assert.Equal({"04", "05", "06"}, days.Keys.Cast(Of String)().OrderBy(Function(k) k).ToArray())
    End Sub

    <Fact>
    Public Sub Attachment_ThumbnailKeepsTheImageShapeWithinTheTargetSize()
        ' The Guid in "N" form gives each run its own temporary file.
        Dim file As String = Path.Combine(Path.GetTempPath(), "wjmobile-thumb-" & Guid.NewGuid().ToString("N") & ".png")
        ' A 400 by 100 image has a 4:1 shape, so a target size of 200 should scale it to 200 by
        ' 50.
        Using bmp As New Bitmap(400, 100)
            bmp.Save(file, Imaging.ImageFormat.Png)
        End Using
        Try
            Dim page As New WJMobile.Phone.attachment()
            Dim ctx As HttpContext = Serve(page, "", New StringWriter())
            SetField(page, "fullPath", file)
            SetField(page, "attachmentFile", New FileInfo(file))
            SetField(page, "targetSize", 200L)
            Dim captured As New MemoryStream()
            ' The Filter captures the bytes the response sends. The Flush below pushes buffered
            ' output through it before the bytes are read.
            ctx.Response.Filter = captured
            Invoke(page, "displayThumbnail")
            Assert.Equal("image/jpg", ctx.Response.ContentType)
            ctx.Response.Flush()
            Using img As Image = Image.FromStream(New MemoryStream(captured.ToArray()))
                Assert.Equal(New Size(200, 50), img.Size)
            End Using
        Finally
            HttpContext.Current = Nothing
            ' The temporary file is removed even when an assertion fails.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub Default_PostOfAnUnknownMethodRunsNoActionAndAnswersEmpty()
        Dim page As New WJMobile.Phone._default()
        Dim output As New StringWriter()
        Dim ctx As HttpContext = Serve(page, "m=dropAllUsers", output)
        ' Setting the request's method field makes the request report POST for the unknown method
        ' "dropAllUsers".
        SetField(ctx.Request, "http_method", "POST")
        ' The page reaches its request through its own context; the app settings are read as outside a web host.
        HttpContext.Current = Nothing
        Invoke(page, "Page_Load", page, EventArgs.Empty)
        Dim json As String = output.ToString()
        ' The reply must hold an empty "data" object and no "errors" text, which shows no action
        ' ran and no error was reported.
        Assert.Contains("""data"":{}", json)
        Assert.DoesNotContain("errors", json)
    End Sub

End Class
