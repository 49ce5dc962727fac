' Serves the billing Today page. Its remote calls load page setup, return counts and rows of the
' open billing lists from spTodayBillingOpenItems, and act on selected rows: they move worksheets
' through statuses, generate, submit or approve invoices, email or mark invoices, reassign
' approvers and generate recurring transactions. Each public call runs initRequest first and
' returns early when it fails, then fills data and answers with setResponse or response.
' OpenItemQuery values are the list identifiers sent to the procedures, and getProcessString maps
' them to cache process IDs. After a list action, updateCache shifts cached counts from the source
' list to the list the items enter, and billingUpdatedRTN passes the change on to Worksheet.
Namespace WJAPP.Modules.Billing

    Public Class BillingToday
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        Public Enum OpenItemQuery
            BillingWorksheetsToApprove = 7
            BillingWorksheetsInReview = 18
            ReadyToCreateInvoices = 19
            WaitingForApproval = 20
            InvoicesToPrintOrEmail = 21
            ScheduledInvoices = 22
            BillingWorksheetsAll = 23
            WaitingToSubmit = 24
            SendInvoiceEmail = 25
            ScheduledTransactions = 27
            PayByCC = 26
            TMUnbilled = -5
            FFUnbilled = -6
            MediaUnbilled = -7
            RetainerUnbilled = -8
            CampaignUnbilled = -9
        End Enum


        Dim s As New GALTEVIO.Framework.DBSession


        ''' <summary>
        ''' Builds the Today billing page. The menu_todayBill right is checked before any data is
        ''' read. On first load it packages user defaults, settings rights, company preferences and
        ''' task lists. On every call it adds report views and the latest currency rates, and
        ''' refreshes the billing schedule.
        ''' </summary>
        Public Function loadToday(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            'Pass in TRUE to load java and css files, and perform data setup
            If Not initRequest(request, True, False) Then Return response
            If Not hasRight("menu_todayBill", True) Then Return setResponseAccessDenied()
            Dim rm As New GALTEVIO.Reports.Framework.Platinum.ReportingManager

            ' The setup block runs only while the client has not yet reported the page as loaded.
            ' Later calls skip straight to the views and currency rates.
            If Not loaded("loaded") Then
                Dim ToLoad As String = "w_zipcode,w_citycode,w_unittype,w_location,billingTodaySection,invoicesToPrintEmailSelected" 'user defaults
                Dim SettingsList As String = "adminUserSettings,purch_editpo,calUseCalendar,billingeditinvoice,billingpayments,billingretainers,billingusetimesheet,cm_editacctinfo,billingviewretainers,useActivities,billingviewinvoice,cbeditbatch,cm_viewclientlist,caladdmeetings,addCompanies"
                Dim PreferenceList As String = "UseMedia,FirstMonth,ReqProjectOnTime,ShowServicesOnGrid,ReqServiceOnTime,RequireUserTimeDetails,RequireCommentsOnTime,DefaultARApprover,UseClass,LoadNext50Conversations"
                Dim mytasksList As String = "myTasks|billingToday|billingToday_7|billingToday_18|billingToday_19|billingToday_23|massBilling"
                ' The defaults, settings and preference lists are comma separated, while the task
                ' list uses pipes. The full task list ends as
                ' myTasks|billingToday|billingToday_7|billingToday_18|billingToday_19|billingToday_23|massBilling|massBillingTM.
                mytasksList = mytasksList + "|massBillingTM"
                Dim logapp As String = ""


                'begin view history code
                Dim rts As New GALTEVIO.Framework.Rights(userKey, False)
                'jump logic
                If u.OverrideBlank(parms("aid")).Length > 0 Then
                    ' A jump from another page passes aid. logapp becomes aid followed by
                    ' _options, so aid 42 gives 42_options, and it is handed to packageSetup
                    ' below.
                    logapp = parms("aid") & "_options"
                    If u.OverrideBlank(parms("reportName")).Length > 0 Then
                        ' When a report name comes with the jump, the visit is also written
                        ' through logAppHistory under Reports with the i-reports type.
                        f.logAppHistory(companyKey, userKey, "Reports", parms("aid"), 0, parms("reportName"), "", "i-reports", False, "")
                    End If

                End If

                packageSetup(data, ToLoad, SettingsList, PreferenceList, mytasksList, logapp)
                ' This indexes data("init"), which must already exist at this point, so the line
                ' has to stay after packageSetup. rts was built for the current userKey.
                data("init")("rights") = rts.loadRights("", "all") 'display rights
            End If


            ' Views and currency rates are added on every call, including reloads where the setup
            ' block above is skipped.
            data.Add("views", rm.views("children"))

            d.RemoveParameters(False)
            ' The company is the only varying filter here. GL company goes in as -1, and currency
            ' and as-of date go in as null, on every call.
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@GLCompanyKey", -1, 0, 0)
            d.AddParameter("@CurrencyID", DBNull.Value, 0, 0)
            d.AddParameter("@AsOfDate", DBNull.Value, 0, 0)

            data.Add("currencyRates", d.ExecuteDataTable("sptCurrencyGetLastRatesAllCurrencies"))

            ' Runs the schedule refresh after the response data is built, on every page load and
            ' not only the first.
            refreshBillingSchedule()

            Return setResponse()
        End Function


        ''' <summary>
        ''' Page setup for the open item list view. It does not check menu_todayBill itself but
        ''' lists it among the settings. It runs packageSetup only on the first load.
        ''' </summary>
        Public Function loadItemList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            'Pass in TRUE to load java and css files, and perform data setup
            If Not initRequest(request, True, False) Then Return response
            If Not loaded("loaded") Then
                Dim ToLoad As String = "w_zipcode,w_citycode,w_unittype,w_location" 'user defaults
                Dim SettingsList As String = "adminUserSettings,billingeditinvoice,billingdeleteworksheet,menu_todayBill"
                Dim PreferenceList As String = "DefaultARApprover,ARInvoiceToPostingDate"
                Dim logapp As String = ""
                Dim mytasksList As String = "myTasks|openItemsList|printBillingWorksheet"
                packageSetup(data, ToLoad, SettingsList, PreferenceList, mytasksList, logapp)
            End If
            Return setResponse()
        End Function


        ''' <summary>
        ''' Returns counts for the lists the user has switched on in the billingToday settings, with
        ''' one spTodayBillingOpenItems call per enabled list. Lists whose setting is not "1" are
        ''' left out of openItemsCounts rather than reported as zero.
        ''' </summary>
        Public Function getOpenItemsCounts(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            'Pass in TRUE to load java and css files, and perform data setup
            If Not initRequest(request, True, False) Then Return response
            Dim Settings As New com.TheSilentGroup.Fluorine.ASObject
            Dim OpenItemsCounts As New com.TheSilentGroup.Fluorine.ASObject
            Dim appSession As New GALTEVIO.Framework.AppSession(CStr(userKey))
            ' Starts from the settings stored for this user under billingToday.
            Settings = appSession.getSettings(userKey, "billingToday")("billingToday")
            ' Settings sent with the request win, and stored values only fill the keys the request
            ' left out. For example, stored {A:1, B:1} merged with sent {B:0} gives {A:1, B:0}.
            If parms.ContainsKey("settings") Then
                Dim newSettings As com.TheSilentGroup.Fluorine.ASObject = parms("settings")
                For Each dicEntry As DictionaryEntry In Settings
                    If Not (newSettings.ContainsKey(dicEntry.Key)) Then
                        newSettings(dicEntry.Key) = dicEntry.Value
                    End If
                Next
                Settings = newSettings

            End If
            ' refreshCounts defaults to False and reaches the procedure as @ClearCache in
            ' getItemCount.
            Settings("refreshCounts") = u.OverrideBlank(parms("refreshCounts"), False, "")
            If Settings("BillingWorksheetsToApprove") = "1" Then
                OpenItemsCounts("BillingWorksheetsToApprove") = getItemCount(OpenItemQuery.BillingWorksheetsToApprove, Settings)
            End If
            If Settings("BillingWorksheetsInReview") = "1" Then
                OpenItemsCounts("BillingWorksheetsInReview") = getItemCount(OpenItemQuery.BillingWorksheetsInReview, Settings)
            End If
            If Settings("ReadyToCreateInvoices") = "1" Then
                OpenItemsCounts("ReadyToCreateInvoices") = getItemCount(OpenItemQuery.ReadyToCreateInvoices, Settings)
            End If
            ' The setting and result key is WaitingToSend, while the query sent is
            ' WaitingToSubmit, value 24.
            If Settings("WaitingToSend") = "1" Then
                OpenItemsCounts("WaitingToSend") = getItemCount(OpenItemQuery.WaitingToSubmit, Settings)
            End If
            If Settings("WaitingForApproval") = "1" Then
                OpenItemsCounts("WaitingForApproval") = getItemCount(OpenItemQuery.WaitingForApproval, Settings)
            End If
            If Settings("InvoicesToPrintOrEmail") = "1" Then
                OpenItemsCounts("InvoicesToPrintOrEmail") = getItemCount(OpenItemQuery.InvoicesToPrintOrEmail, Settings)
            End If
            If Settings("ScheduledInvoices") = "1" Then
                OpenItemsCounts("ScheduledInvoices") = getItemCount(OpenItemQuery.ScheduledInvoices, Settings)
            End If
            If Settings("ScheduledTransactions") = "1" Then
                OpenItemsCounts("ScheduledTransactions") = getItemCount(OpenItemQuery.ScheduledTransactions, Settings)
            End If
            If Settings("PayByCC") = 1 Then
                OpenItemsCounts("PayByCC") = getItemCount(OpenItemQuery.PayByCC, Settings)
            End If

            data.Add("openItemsCounts", OpenItemsCounts)
            Return setResponse()
        End Function

        Private Function getItemCount(ByVal OpenItemQuery As OpenItemQuery, ByVal Settings As com.TheSilentGroup.Fluorine.ASObject) As Integer
            Dim itemCount As Integer = 0

            d.RemoveParameters(False)
            d.AddParameter("@ListEnum", OpenItemQuery, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CountOnly", 1, 0, 0)
            d.AddParameter("@IncludeAllApprovers", u.OverrideBlank(Settings("IncludeAllApprovers"), 0, ""), 0, 0)
            d.AddParameter("@ClearCache", u.DBBoolValue(Settings("refreshCounts")), 0, 0)

            d.ExecNonQuery("spTodayBillingOpenItems")

            ' The count arrives as the procedure's return value rather than a result set, which is
            ' why a non-query call is used.
            itemCount = d.ReturnValue


            Return itemCount
        End Function

        Public Function getOpenItemList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            'Pass in TRUE to load java and css files, and perform data setup
            If Not initRequest(request, True, False) Then Return response
            ' openItemQuery defaults to 0 and is cast straight to OpenItemQuery. The matching rows
            ' are returned as openItemsList.
            Dim queryType As OpenItemQuery = CType(u.OverrideBlank(parms("openItemQuery"), 0, ""), OpenItemQuery)
            data.Add("openItemsList", getOpenItemList(queryType))
            Return setResponse()
        End Function
        Private Function getOpenItemList(ByVal OpenItemQuery As OpenItemQuery) As DataTable
            d.RemoveParameters(False)
            d.AddParameter("@ListEnum", OpenItemQuery, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CountOnly", 0, 0, 0)
            If parms("options") IsNot Nothing Then
                d.AddParameter("@StartDate", parms("options")("StartDate"), 0, 0)
                d.AddParameter("@EndDate", parms("options")("EndDate"), 0, 0)
                d.AddParameter("@InvoiceKeys", parms("options")("InvoiceKeys"), 0, 0)
                d.AddParameter("@IncludeAllApprovers", parms("options")("IncludeAllApprovers"), 0, 0)
            End If
            dt = d.ExecuteDataTable("spTodayBillingOpenItems")

            Return dt
        End Function

        ''' <summary>
        ''' Hands the same request to the user Today module to load meetings and time. Only its
        ''' events and calendarList are copied into this response.
        ''' </summary>
        Public Function getEvents(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim cList As com.TheSilentGroup.Fluorine.ASObject
            cList = WJAPP.Modules.User.Today.loadTodayMeetingsAndTime(request)
            data("events") = cList("events")
            data("calendarList") = cList("calendarList")

            Return setResponse()
        End Function

        Public Function loadReviewerList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim queryType As Long = u.OverrideBlank(parms("openItemQuery"), 0, "")
            d.RemoveParameters(False)
            d.AddParameter("@ListEnum", queryType, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CountOnly", 0, 0, 0)
            dt = d.ExecuteDataTable("spTodayBillingReviewerList")
            data("reviewerList") = dt
            Return setResponse()
        End Function
        ''' <summary>
        ''' Sends the same parameter set as loadReviewerList to spTodayBillingClientList to get the
        ''' clients for one list.
        ''' </summary>
        Public Function loadClientList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim queryType As Long = u.OverrideBlank(parms("openItemQuery"), 0, "")
            d.RemoveParameters(False)
            d.AddParameter("@ListEnum", queryType, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CountOnly", 0, 0, 0)
            dt = d.ExecuteDataTable("spTodayBillingClientList")
            data("clientList") = dt
            Return setResponse()
        End Function
        Public Function getDailyFeed(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            'Pass in TRUE to load java and css files, and perform data setup
            If Not initRequest(request, True, False) Then Return response

            ' actionDate is read once as a Date, used for the time zone offset, and once as text,
            ' sent as @FeedDate. Both default to today.
            Dim actionDate As Date = u.OverrideBlank(parms("actionDate"), Today)
            Dim feedDate As String = u.OverrideBlank(parms("actionDate"), Today.ToShortDateString)
            Dim currentUserOnly As Boolean = u.OverrideBlank(parms("currentUserOnly"), False, "")
            ' projectOption defaults to 0 and is passed through as @ProjectOption. currentUserOnly
            ' defaults to False.
            data("dailyFeed") = getDailyFeed(feedDate, u.OverrideBlank(parms("projectOption"), 0, ""), actionDate, currentUserOnly)


            Return setResponse()
        End Function

        ''' <summary>
        ''' Loads one day of the action log from sptActionLogGetList. It adjusts the dates to the
        ''' user's time zone and reshapes the subjects before returning the table.
        ''' </summary>
        Private Function getDailyFeed(ByVal ActionDate As String, ByVal projectOption As Long, ByVal currentDate As Date, Optional ByVal currentUserOnly As Boolean = False) As DataTable
            Dim userRow As DataRow = f.GetUserRow(userKey)
            ' This is the offset of the user's TimeZone on currentDate. Only tsOff.Hours is sent,
            ' so an offset of 5 hours 30 minutes reaches the procedure as 5.
            Dim tsOff As TimeSpan = u.getTimeZoneOffset(currentDate, userRow("TimeZone"))
            Dim userFilter As Long
            ' @UserKey is -1 when the feed is not limited to the caller. @SessionUserKey carries
            ' the caller in both cases.
            If currentUserOnly Then
                userFilter = userKey
            Else
                userFilter = -1
            End If
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userFilter, 0, 0)
            d.AddParameter("@DepartmentKey", -1, 0, 0)
            d.AddParameter("@ProjectOption", projectOption, 0, 0)
            d.AddParameter("@GLCompanyKey", -1, 0, 0)
            d.AddParameter("@SessionUserKey", userKey, 0, 0)
            d.AddParameter("@FeedDate", ActionDate, 0, 0)
            d.AddParameter("@UTCOffsetHours", tsOff.Hours, 0, 0)
            d.AddParameter("@ShowBlankProjects", 1, 0, 0)
            dt = d.ExecuteDataTable("sptActionLogGetList")
            ' ActionDate values are shifted with the user's TimeZone after the query, and
            ' EntitySubject goes through ActivityToConversation, so the returned table differs
            ' from the raw procedure output.
            u.TableToLocalTime(dt, "ActionDate", userRow("TimeZone"), 0, Nothing)

            u.ActivityToConversation(dt, "EntitySubject")

            Return dt
        End Function

        ''' <summary>
        ''' Maps the Entity of a recurring transaction to the right needed to create it. VOUCHER and
        ''' PAYMENT need purchasing rights, INVOICE and RECEIPT need billing rights, and GENJRNL
        ''' needs the journal entry right. Any other entity, including an empty one, returns False.
        ''' </summary>
        Private Function canGenerate(ByVal entity As String) As Boolean
            Dim ret As Boolean = False
            Select Case entity
                Case "VOUCHER"
                    ret = hasRight("purch_editvoucher", True)
                Case "PAYMENT"
                    ret = hasRight("purch_editpayment", True)
                Case "INVOICE"
                    ret = hasRight("billingeditinvoice", True)
                Case "RECEIPT"
                    ret = hasRight("billingpayments", True)
                Case "GENJRNL"
                    ret = hasRight("gl_journalentry", True)
            End Select
            Return ret
        End Function


        ''' <summary>
        ''' Generates one recurring transaction. It reads the transaction's Entity from tRecurTran
        ''' and, if canGenerate refuses, returns a row error. Otherwise it runs sptRecurTranGenerate
        ''' and returns the return value as newKey.
        ''' </summary>
        Public Function generate(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            d.RemoveParameters(False)
            d.AddParameter("@RecurTranKey", u.OverrideBlank(parms("recurTran")("RecurTranKey"), 0, ""), 0, 0)
            ' The right is checked against the Entity stored in tRecurTran, not against a value
            ' sent by the client.
            If Not canGenerate(u.OverrideNull(d.ExecScalar(CommandType.Text, "select Entity from tRecurTran (nolock) where RecurTranKey = @RecurTranKey"), "")) Then
                appendError("You do not have the right to create this kind of transaction", "row", "", "")
                Return setResponse()
            End If
            ' The parameters are rebuilt for the generate call because the lookup above used its
            ' own @RecurTranKey list.
            d.RemoveParameters(False)
            d.AddParameter("@RecurTranKey", u.OverrideBlank(parms("recurTran")("RecurTranKey"), 0, ""), 0, 0)
            Try
                d.ExecNonQuery("sptRecurTranGenerate")

            Catch ex As Exception
                appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
            End Try
            data.Add("newKey", d.ReturnValue)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Generates the recurring transactions selected in the grid and returns the same items
        ''' with NewKey set on those created. Rights are checked per item from the Entity the client
        ''' sent.
        ''' </summary>
        Public Function generateMultiple(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            Dim singleTransToGenerate As Boolean = True
            Dim selectedItems As Array
            Dim entity As String
            Dim oneWorked As Boolean

            If Not initRequest(request, True, False) Then Return response

            selectedItems = parms("selectedItems")
            entity = ""

            ' An empty selection returns at once, with no returnItems.
            If selectedItems.Length = 0 Then Return setResponse()

            ' A single item reports a missing right as its own error. With several items, the loop
            ' below gathers all missing rights into one message.
            If selectedItems.Length = 1 Then
                entity = u.OverrideBlank(selectedItems(0)("Entity"), "")
                If canGenerate(entity) Then

                    d.RemoveParameters(False)
                    d.AddParameter("@RecurTranKey", u.OverrideBlank(selectedItems(0)("RecurTranKey"), 0, ""), 0, 0)
                    Try
                        d.ExecNonQuery("sptRecurTranGenerate")

                    Catch ex As Exception
                        appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
                    End Try
                    selectedItems(0)("NewKey") = d.ReturnValue
                Else
                    appendError("You do not have the right to create this kind of transaction", "row", "", "")
                End If

                data.Add("returnItems", selectedItems)
                Return setResponse()
            End If

            ' Each item is tried on its own. A failure in sptRecurTranGenerate adds an error and
            ' moves on, so in this loop NewKey is set only on items that were generated.
            For nx As Int16 = 0 To selectedItems.Length - 1
                entity = u.OverrideBlank(selectedItems(nx)("Entity"), "")
                If canGenerate(entity) Then
                    d.RemoveParameters(False)
                    d.AddParameter("@RecurTranKey", u.OverrideBlank(selectedItems(nx)("RecurTranKey"), 0, ""), 0, 0)
                    Try
                        d.ExecNonQuery("sptRecurTranGenerate")
                        selectedItems(nx)("NewKey") = d.ReturnValue
                    Catch ex As Exception
                        appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
                    End Try
                Else
                    ' Because singleTransToGenerate is always True, oneWorked becomes True as soon
                    ' as any item lacks the right. It drives the single message after the loop.
                    oneWorked = oneWorked Or singleTransToGenerate
                End If
            Next
            data.Add("returnItems", selectedItems)
            If oneWorked Then
                appendError("Some transactions could not be created because you do not have the right to do so", "row", "", "")
            End If

            Return setResponse()
        End Function


        ''' <summary>
        ''' Forwards to Worksheet.billingUpdatedRTN with this call's company and user. With no
        ''' arguments it reports a worksheet change with entity key 0, not deleted.
        ''' </summary>
        Private Sub billingUpdatedRTN(Optional ByVal entityKey As Long = 0, Optional ByVal entity As Worksheet.RTNUpdateEntity = Worksheet.RTNUpdateEntity.Worksheet, Optional ByVal isDeleted As Boolean = False)
            Worksheet.billingUpdatedRTN(Me.companyKey, Me.userKey, entityKey, entity, isDeleted)
        End Sub

        ''' <summary>
        ''' Applies the action chosen on a Today list to the selected items, and listEnum picks the
        ''' branch. Worksheet lists change worksheet status, ReadyToCreateInvoices creates invoices,
        ''' and WaitingToSubmit and WaitingForApproval submit or approve invoices. The remaining
        ''' lists do nothing, while each acting branch then updates the cached counts and calls
        ''' billingUpdatedRTN.
        ''' </summary>
        Public Function processListAction(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim listEnum As Integer = u.OverrideBlank(parms("listEnum"), 0, "")
            Dim actionKey As Integer = u.OverrideBlank(parms("actionKey"), 0, "")
            Dim items As Array = parms("items")
            ' AvalaraEnabled is read once from the company preferences and used as a truth value.
            ' A value of 0 or blank turns off the address checks and tax calculation below.
            Dim avalaraEnabled As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
            Select Case listEnum
                ' Worksheet branch: newStatus starts at 2 and may be replaced below. Every item is
                ' then sent through Worksheet.updateWorksheetStatus with that one status.
                Case OpenItemQuery.BillingWorksheetsInReview, OpenItemQuery.BillingWorksheetsToApprove
                    Dim rts As New GALTEVIO.Framework.Rights(Me.userKey, False)
                    Dim newStatus As Integer = 2 'in review...
                    Dim response As com.TheSilentGroup.Fluorine.ASObject
                    Dim w As New Worksheet()
                    Dim rm As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                    ' From the to-approve list (value 7), actionKey 1 gives status 4 and any other
                    ' actionKey gives 3. From the in-review list the status stays 2 unless the
                    ' user holds billingeditinvoice, which makes it 4.
                    If listEnum = 7 Then
                        newStatus = IIf(actionKey = 1, 4, 3)
                    End If
                    If listEnum = OpenItemQuery.BillingWorksheetsInReview Then
                        If rts.hasRight("billingeditinvoice", True) Then
                            newStatus = 4
                        End If
                    End If

                    ' The one request object rm receives the parameters for each item before that
                    ' item's status update. An error from a worksheet is added against its
                    ' EntityKey, and the loop continues.
                    For Each itm As com.TheSilentGroup.Fluorine.ASObject In items
                        rm.addParam("billingKey", itm("EntityKey"))
                        rm.addParam("billingID", itm("BillingID"))
                        rm.addParam("userKey", Me.userKey)
                        rm.addParam("projectKey", u.OverrideBlank(itm("ProjectKey"), 0, ""))
                        rm.addParam("status", newStatus)
                        rm.addParam("approvalComments", itm("ApprovalComments"))
                        response = w.updateWorksheetStatus(rm)

                        If Me.responseErrorsExist(response) Then
                            appendError(getResponseErrorMessage(response), "row", itm("EntityKey"), "billingWorksheet")
                        End If

                    Next

                    ' The count of the whole selection is moved in the cache. For example, 3
                    ' worksheets approved from list 7 get status 4, and 3 is moved from
                    ' BillingWorksheetsToApprove to ReadyToCreateInvoices.
                    updateCache(CType(listEnum, OpenItemQuery), items.Length, newStatus)
                    billingUpdatedRTN()
                ' Invoice creation branch. options carries the billing status, invoice date,
                ' posting date and create-as-approved flag, shared by all items.
                Case OpenItemQuery.ReadyToCreateInvoices 'generate client invoices
                    Dim options As com.TheSilentGroup.Fluorine.ASObject = parms("options")
                    ' With AvalaraEnabled on, every item is checked before any invoice is created.
                    ' Its GL company must have an address (error -701), and its client must have
                    ' one (error -702). The first failure returns at once.
                    If avalaraEnabled Then

                        For Each itm As com.TheSilentGroup.Fluorine.ASObject In items
                            Dim clientCompany As com.TheSilentGroup.Fluorine.ASObject
                            Dim clientAddress As com.TheSilentGroup.Fluorine.ASObject
                            Dim newCompanyKey As Integer = 0

                            'Fetch project from the billing id
                            d.RemoveParameters(False)
                            d.AddParameter("@BillingKey", itm("EntityKey"), 0, 0)
                            dt = d.ExecuteDataTable("sptBillingGet")
                            'If the billing key has a project key, get company key from project table. else, get it from billing table
                            Dim projectKey As Long = u.OverrideBlank(dt.Rows(0)("ProjectKey"), 0, "")
                            Dim newClientKey As Integer
                            ' The worksheet's ProjectKey decides the source. With a project, the
                            ' GL company and client come from the project row; otherwise they come
                            ' from the worksheet row itself.
                            If projectKey > 0 Then
                                clientCompany = u.getASObjectFromDataRow(f.GetProjectRow(itm("ProjectKey")), False)
                                newCompanyKey = u.OverrideBlank(clientCompany("GLCompanyKey"), 0, "")
                                newClientKey = clientCompany("ClientKey")
                            Else
                                newCompanyKey = u.OverrideBlank(dt.Rows(0)("GLCompanyKey"), 0, "")
                                newClientKey = u.OverrideBlank(dt.Rows(0)("ClientKey"), 0, "")
                            End If

                            clientAddress = f.GetCompanyAddress(newCompanyKey, companyKey)
                            If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                                appendError("-701", "row", u.OverrideBlank(itm("EntityKey"), 0, ""), "billingWorksheet")
                                Return setResponse()
                            End If

                            clientAddress = f.GetClientAddress(newClientKey, 0)
                            If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                                appendError("-702", "row", u.OverrideBlank(itm("EntityKey"), 0, ""), "billingWorksheet")
                                Return setResponse()
                            End If
                        Next
                    End If
                    Dim newInvoiceKey As Long

                    ' The second pass creates one invoice per worksheet through
                    ' spBillingInvoiceBill. It then logs the invoice, calculates taxes if enabled,
                    ' and runs the advance bill step.
                    For Each operation As com.TheSilentGroup.Fluorine.ASObject In items
                        ' #tBilling is a session temp table, so the connection must stay open
                        ' between creating it and running spBillingInvoiceBill.
                        d.AutoCloseConnection = False 'this way, the connection is open until the last query
                        d.RemoveParameters(False)
                        Try
                            ' CREATE fails when the table already exists on the kept-open
                            ' connection from an earlier item, and that error is ignored. The
                            ' TRUNCATE then empties any rows left by the earlier item.
                            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tBilling(BillingKey int NULL, DisplayOrder int NULL, BillingCount int NULL, CampaignSegmentKey INT NULL, SegmentDisplayOrder INT NULL, ProjectKey INT NULL, CampaignKey INT NULL)", True)
                        Catch
                        End Try
                        Try
                            d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tBilling", True)
                        Catch
                        End Try

                        ' The timeout is raised to 1200 for the invoice generation call only, and
                        ' the parameters are rebuilt after it.
                        d.CommandTimeOut = 1200
                        d.RemoveParameters(False)
                        d.AddParameter("@TopBillingKey", operation("EntityKey"), 0, 0)
                        d.AddParameter("@UserKey", userKey, 0, 0)
                        d.AddParameter("@BillingStatusKey", u.DBValue(options("ProjectBillingStatusKey")), 0, 0)
                        d.AddParameter("@InvoiceDate", u.DBValue(options("InvoiceDate")), 0, 0)
                        d.AddParameter("@PostingDate", u.DBValue(options("PostingDate")), 0, 0)
                        d.AddParameter("@CreateAsApproved", u.OverrideBlank(options("CreateAsApproved"), 0, ""), 0, 0)

                        d.ExecNonQuery("spBillingInvoiceBill")
                        ' A negative return value is an error code and is added as the row error
                        ' for that worksheet. A value of zero or more is taken as the new invoice
                        ' key.
                        newInvoiceKey = d.ReturnValue

                        If newInvoiceKey < 0 Then
                            appendError(newInvoiceKey, "row", operation("EntityKey"), "billingWorksheet")
                        Else
                            Dim invoiceRow As DataRow

                            'update the project status if checked
                            If u.OverrideBlank(options("ProjectBillingStatusKey"), 0, "") > 0 Then
                                ' When a project billing status was chosen, the worksheet is read
                                ' again to find its project, and a Project Billing Status Changed
                                ' event is logged on it. Worksheets without a project log nothing.
                                Dim projectBillingStatus As String = f.GetBillingStatusName(u.OverrideBlank(options("ProjectBillingStatusKey"), 0, ""))
                                Dim actionLogEvent As String = "Billing Status was changed To " & projectBillingStatus
                                d.RemoveParameters(False)
                                d.AddParameter("@BillingKey", operation("EntityKey"), 0, 0)
                                dt = d.ExecuteDataTable("sptBillingGet")
                                Dim projectKey As Long = u.OverrideBlank(dt.Rows(0)("ProjectKey"), 0, "")
                                If projectKey > 0 Then
                                    Dim projectRow As DataRow = f.GetProjectRow(projectKey)
                                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Status Changed", projectKey, actionLogEvent, u.OverrideBlank(projectRow("ProjectNumber"), ""), "", 0)
                                End If
                            End If

                            ' The generated event is logged only when the invoice row exists and
                            ' its CompanyKey matches this company.
                            invoiceRow = Me.GetInvoiceRow(newInvoiceKey)
                            If invoiceRow IsNot Nothing Then
                                If u.OverrideBlank(invoiceRow("CompanyKey"), 0, "") = companyKey Then
                                    f.LogEvent(userKey, "Client Invoice", invoiceRow("InvoiceKey"), "Generated", u.OverrideNull(invoiceRow("ProjectKey"), 0), "Client Invoice " & u.OverrideNull(invoiceRow("InvoiceNumber")) & " was generated", u.OverrideNull(invoiceRow("InvoiceNumber"), "Worksheet " & operation("BillingID")), "", 0)
                                End If
                            End If

                            ' Taxes are calculated with deleteInvoice set. If the response has
                            ' errors, sptInvoiceDelete removes the new invoice and the call
                            ' returns with the first message. Invoices created for earlier items
                            ' stay, and the cache update and billingUpdatedRTN below are skipped.
                            If avalaraEnabled Then
                                Dim rm As New GALTEVIO.Framework.RemoteObjectRequest(request)
                                Dim invoiceResponse As com.TheSilentGroup.Fluorine.ASObject
                                Dim invc As New ClientInvoice()
                                rm.addParam("invoiceKey", newInvoiceKey)
                                rm.addParam("newTransaction", True)
                                rm.addParam("deleteInvoice", True)
                                invoiceResponse = invc.calculateTaxesAvalara(rm)
                                If invoiceResponse.ContainsKey("errors") Then
                                    d.RemoveParameters(False)
                                    d.AddParameter("@InvoiceKey", newInvoiceKey, 0, 0)
                                    d.ExecNonQuery("sptInvoiceDelete")
                                    appendError(invoiceResponse("errors")(0)("message"), "row", "", "")
                                    Return setResponse()
                                End If

                            End If


                            ' spBillingApplyAdvanceBill gets the worksheet and the new invoice
                            ' key. It runs only for invoices that were created and passed the tax
                            ' step.
                            d.RemoveParameters(False)
                            d.AddParameter("@TopBillingKey", operation("EntityKey"), 0, 0)
                            d.AddParameter("@NewInvoiceKey", newInvoiceKey, 0, 0)
                            d.ExecNonQuery("spBillingApplyAdvanceBill")


                        End If
                    Next


                    ' Status is not used for this list. updateCache moves the count to
                    ' InvoicesToPrintOrEmail.
                    updateCache(CType(listEnum, OpenItemQuery), items.Length, 0)
                    billingUpdatedRTN(, Worksheet.RTNUpdateEntity.Invoice)
                ' Submits each invoice for approval through ClientInvoice, reusing one request
                ' object. Error messages in the ClientInvoice response are copied to the row only
                ' when AvalaraEnabled is on.
                Case OpenItemQuery.WaitingToSubmit
                    Dim rm As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                    Dim invc As New Modules.Billing.ClientInvoice()
                    For Each itm As com.TheSilentGroup.Fluorine.ASObject In CType(parms("items"), Object())
                        rm.addParam("InvoiceKey", itm("EntityKey"))
                        invc.submitForApproval(rm)
                        If avalaraEnabled Then
                            If invc.response("errors") IsNot Nothing Then
                                If invc.response("errors").Count > 0 Then
                                    For Each errObj As com.TheSilentGroup.Fluorine.ASObject In invc.response("errors")
                                        appendError(errObj("message"), "row", u.OverrideBlank(itm("EntityKey"), 0, ""), "invoice")
                                    Next
                                End If
                            End If
                        End If
                    Next
                    updateCache(CType(listEnum, OpenItemQuery), items.Length, 0)
                    billingUpdatedRTN(, Worksheet.RTNUpdateEntity.Invoice)
                ' Follows the same pattern as submitting, but approves each invoice. Cached counts
                ' then move from WaitingForApproval to InvoicesToPrintOrEmail.
                Case OpenItemQuery.WaitingForApproval
                    Dim rm As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                    Dim invc As New Modules.Billing.ClientInvoice()
                    For Each itm As com.TheSilentGroup.Fluorine.ASObject In CType(parms("items"), Object())
                        rm.addParam("InvoiceKey", itm("EntityKey"))
                        invc.approve(rm)
                        If avalaraEnabled Then
                            If invc.response("errors") IsNot Nothing Then
                                If invc.response("errors").Count > 0 Then
                                    For Each errObj As com.TheSilentGroup.Fluorine.ASObject In invc.response("errors")
                                        appendError(errObj("message"), "row", u.OverrideBlank(itm("EntityKey"), 0, ""), "invoice")
                                    Next
                                End If
                            End If
                        End If
                    Next
                    updateCache(CType(listEnum, OpenItemQuery), items.Length, 0)
                    billingUpdatedRTN(, Worksheet.RTNUpdateEntity.Invoice)

                ' These lists have no action here and go straight to the response, with no cache
                ' change.
                Case OpenItemQuery.InvoicesToPrintOrEmail, OpenItemQuery.TMUnbilled, OpenItemQuery.FFUnbilled, OpenItemQuery.RetainerUnbilled, OpenItemQuery.CampaignUnbilled

                Case OpenItemQuery.ScheduledInvoices

                Case OpenItemQuery.BillingWorksheetsAll

            End Select

            Return setResponse()
        End Function
        ''' <summary>
        ''' Moves cached counts after an action by giving the source list, the list the items enter
        ''' and the count to updateCacheInDB. In-review worksheets go to to-approve on status 2 or
        ''' ready-to-create on status 4, and to-approve moves only on 4. Ready-to-create goes to
        ''' print or email, waiting-to-submit goes to waiting-for-approval, and waiting-for-approval
        ''' goes to print or email. Any other list or status changes nothing.
        ''' </summary>
        Public Sub updateCache(ByVal fromProcess As OpenItemQuery, ByVal count As Integer, ByVal status As Integer)
            Dim toProcessID As String
            Select Case fromProcess
                Case OpenItemQuery.BillingWorksheetsInReview
                    If status = 2 Then
                        toProcessID = getProcessString(OpenItemQuery.BillingWorksheetsToApprove)
                        updateCacheInDB(toProcessID, getProcessString(fromProcess), count)
                    ElseIf status = 4 Then
                        toProcessID = getProcessString(OpenItemQuery.ReadyToCreateInvoices)
                        updateCacheInDB(toProcessID, getProcessString(fromProcess), count)
                    End If
                Case OpenItemQuery.BillingWorksheetsToApprove
                    If status = 4 Then
                        toProcessID = getProcessString(OpenItemQuery.ReadyToCreateInvoices)
                        updateCacheInDB(toProcessID, getProcessString(fromProcess), count)
                    End If

                Case OpenItemQuery.ReadyToCreateInvoices
                    toProcessID = getProcessString(OpenItemQuery.InvoicesToPrintOrEmail)
                    updateCacheInDB(toProcessID, getProcessString(fromProcess), count)
                Case OpenItemQuery.WaitingToSubmit
                    toProcessID = getProcessString(OpenItemQuery.WaitingForApproval)
                    updateCacheInDB(toProcessID, getProcessString(fromProcess), count)
                Case OpenItemQuery.WaitingForApproval
                    toProcessID = getProcessString(OpenItemQuery.InvoicesToPrintOrEmail)
                    updateCacheInDB(toProcessID, getProcessString(fromProcess), count)
                Case OpenItemQuery.InvoicesToPrintOrEmail

                Case OpenItemQuery.ScheduledInvoices

                Case OpenItemQuery.BillingWorksheetsAll

            End Select
        End Sub

        ''' <summary>
        ''' Gives the cache process ID for a list. Lists without an ID, such as
        ''' BillingWorksheetsAll, return an empty string, which expireCache skips. WaitingToSubmit
        ''' maps to today.billing.WaitingForSubmit, and CampaignUnbilled maps to
        ''' today.billing.campaignFFUnbilled.
        ''' </summary>
        Public Function getProcessString(ByVal fromProcess As OpenItemQuery) As String
            Dim returnString As String = ""
            Select Case fromProcess
                Case OpenItemQuery.BillingWorksheetsToApprove
                    returnString = "today.billing.BillingWorksheetsToApprove"
                Case OpenItemQuery.BillingWorksheetsInReview
                    returnString = "today.billing.BillingWorksheetsInReview"
                Case OpenItemQuery.ReadyToCreateInvoices
                    returnString = "today.billing.ReadyToCreateInvoices"
                Case OpenItemQuery.WaitingForApproval
                    returnString = "today.billing.WaitingForApproval"
                Case OpenItemQuery.InvoicesToPrintOrEmail
                    returnString = "today.billing.InvoicesToPrintOrEmail"
                Case OpenItemQuery.ScheduledInvoices
                    returnString = "today.billing.ScheduledInvoices"
                Case OpenItemQuery.WaitingToSubmit
                    returnString = "today.billing.WaitingForSubmit"
                Case OpenItemQuery.SendInvoiceEmail
                    returnString = "SendInvoiceEmail"
                Case OpenItemQuery.PayByCC
                    returnString = "PayByCC"
                Case OpenItemQuery.TMUnbilled
                    returnString = "today.billing.tmUnbilled"
                Case OpenItemQuery.CampaignUnbilled
                    returnString = "today.billing.campaignFFUnbilled"
                Case OpenItemQuery.FFUnbilled
                    returnString = "today.billing.ffUnbilled"
                Case OpenItemQuery.MediaUnbilled
                    returnString = "today.billing.mediaUnbilledAmount"
                Case OpenItemQuery.RetainerUnbilled
                    returnString = "today.billing.retainerUnbilled"
                Case OpenItemQuery.BillingWorksheetsAll

            End Select
            Return returnString
        End Function

        ''' <summary>
        ''' Expires the caller's cached entries for three worksheet lists and the five unbilled
        ''' lists. The invoice list entries are left as they are.
        ''' </summary>
        Public Function expireBillingTodayCache(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response

            expireCache(getProcessString(OpenItemQuery.BillingWorksheetsInReview))
            expireCache(getProcessString(OpenItemQuery.BillingWorksheetsToApprove))
            expireCache(getProcessString(OpenItemQuery.ReadyToCreateInvoices))
            expireCache(getProcessString(OpenItemQuery.TMUnbilled))
            expireCache(getProcessString(OpenItemQuery.FFUnbilled))
            expireCache(getProcessString(OpenItemQuery.MediaUnbilled))
            expireCache(getProcessString(OpenItemQuery.RetainerUnbilled))
            expireCache(getProcessString(OpenItemQuery.CampaignUnbilled))

            Return setResponse()
        End Function

        ''' <summary>
        ''' Writes a cache row for entity tUser and the current user with the given process ID, an
        ''' expiration of Now and placeholder data. An empty process ID skips the call.
        ''' </summary>
        Public Sub expireCache(ByVal processID As String)

            If processID.Length > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@Entity", "tUser", 0, 0)
                d.AddParameter("@EntityKey", userKey, 0, 0)
                d.AddParameter("@ProcessID", processID, 0, 0)
                d.AddParameter("@Expiration", Now, 0, 0)
                d.AddParameter("ProcessData", "dummy", 0, 0)
                d.ExecNonQuery("sptCacheUpdate")
            End If

        End Sub

        ''' <summary>
        ''' Sends the from and to process IDs and the count to sptCacheAddToProcessCount for the
        ''' current user. How the counts change is left to that procedure.
        ''' </summary>
        Private Sub updateCacheInDB(ByVal toProcessID As String, ByVal fromProcessID As String, ByVal count As Integer)
            d.RemoveParameters(False)
            d.AddParameter("@Entity", "tUser", 0, 0)
            d.AddParameter("@EntityKey", userKey, 0, 0)
            d.AddParameter("@ToProcessID", toProcessID, 0, 0)
            d.AddParameter("@FromProcessID", fromProcessID, 0, 0)
            d.AddParameter("@AddAmount", count, 0, 0)
            d.ExecNonQuery("sptCacheAddToProcessCount")
        End Sub


        ''' <summary>
        ''' Reads the key fields of one invoice. processListAction checks the row for Nothing, then
        ''' compares its CompanyKey before logging the generated event.
        ''' </summary>
        Function GetInvoiceRow(ByVal InvoiceKey As Long) As DataRow
            Dim sql As String = "Select InvoiceKey, ProjectKey, InvoiceNumber, companyKey from tInvoice (nolock) where InvoiceKey = " & InvoiceKey

            d.RemoveParameters(False)
            Return d.ExecuteDataRow(CommandType.Text, sql)

        End Function


        ''' <summary>
        ''' Lists the open projects of this company with their client name. An optional search text
        ''' is matched anywhere in project number, project name, customer ID or company name,
        ''' ignoring case and surrounding spaces. Results are ordered by client name, then project
        ''' number.
        ''' </summary>
        Public Function searchProjects(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim searchText As String = u.OverrideBlank(parms("SearchText"), "")
            searchText = searchText.Trim()

            Dim sql As String = "Select p.ProjectKey, p.ProjectNumber + ' ' + p.ProjectName as ProjectFullName " & vbCrLf
            sql &= " ,c.CompanyName " & vbCrLf
            sql &= " from tProject p  (nolock) " & vbCrLf
            sql &= " inner join tCompany c (nolock) on p.ClientKey = c.CompanyKey " & vbCrLf
            sql &= " where p.CompanyKey = " & companyKey & vbCrLf
            sql &= " and ISNULL(p.Closed, 0) = 0 " & vbCrLf

            ' The LIKE filter is added, and @SearchText bound, only when text remains after
            ' trimming. Both checks use the same length test, so they stay in step.
            If searchText.Length > 0 Then
                sql &= "  and ( " & vbCrLf
                sql &= " UPPER(LTRIM(RTRIM(p.ProjectNumber))) LIKE @SearchText" & vbCrLf
                sql &= " or UPPER(LTRIM(RTRIM(p.ProjectName))) LIKE @SearchText" & vbCrLf
                sql &= " or UPPER(LTRIM(RTRIM(c.CustomerID))) LIKE @SearchText" & vbCrLf
                sql &= " or UPPER(LTRIM(RTRIM(c.CompanyName))) LIKE @SearchText" & vbCrLf
                sql &= "  ) " & vbCrLf
            End If

            ' With the preference on, projects are limited to the GL companies the user can
            ' access. A project without a GL company counts as GL company 0.
            If restrictToGLCompany() Then
                sql &= " AND isnull(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey =" & userKey & ") "
            End If

            sql &= " order by c.CompanyName, p.ProjectNumber " & vbCrLf
            Dim projectlist As DataTable
            d.RemoveParameters(False)
            If searchText.Length > 0 Then
                ' The search text is upper cased and wrapped in wildcards, so "ab" becomes %AB%
                ' and matches any of the four columns containing it.
                d.AddParameter("@SearchText", "%" & UCase(searchText) & "%", 0, 0)
            End If
            projectlist = d.ExecuteDataTable(CommandType.Text, sql)
            data.Add("projects", projectlist)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Reads RestrictToGLCompany from the preferences of the user's owner company, or of the
        ''' user's own company when there is none. Only a value of 1 returns True.
        ''' </summary>
        Protected Function restrictToGLCompany() As Boolean
            Dim sql As String = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
            sql &= " from tUser u (nolock) "
            sql &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
            sql &= " Where u.UserKey = " & userKey
            d.RemoveParameters(False)
            Dim rs As Integer = d.ExecScalar(CommandType.Text, sql)
            If rs = 1 Then Return True

            Return False
        End Function

        ''' <summary>
        ''' Emails invoices grouped by contact. Each contact gets one message with a report of its
        ''' invoices attached and its invoice email addresses as CC, and a status is written back on
        ''' the contact. The updated contacts list is returned.
        ''' </summary>
        Public Function emailInvoice(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim func As New GALTEVIO.Framework.Functions
            Dim dbs As New GALTEVIO.Framework.DBSession
            ' dbs is loaded as the current user. It supplies the sender fallback, the SMTP session
            ' and the user name in the email-sent event.
            dbs.Load("user", Me.userKey, False)

            Dim contactList As Array = parms("contacts")

            Dim toAddress As String
            Dim toAddressName As String
            Dim CCList() As String
            Dim invoiceList As Array
            Dim invoiceNumbers As String
            Dim invoiceKeys As String
            Dim emailMessage As String = u.StripHTML(u.OverrideBlank(parms("emailMessage")), False, False)
            Dim includeComment As Boolean = u.OverrideBlank(parms("includeComment"), False, "")
            ' FromEmail from the request comes first and the permissions email is the fallback. If
            ' the result is still empty, the system address is used further down.
            Dim fromEmail As String = u.OverrideBlank(parms("FromEmail"), permissions.Email)
            Dim reportName As String
            For Each con As com.TheSilentGroup.Fluorine.ASObject In contactList
                ' Status codes written here are 200 for sent, 2 for no report file, and 3 for a
                ' failed send with StatusMessage. Contacts at 200 or above are skipped, so a
                ' repeated call does not send to them again.
                If u.OverrideBlank(con("Status"), 0, "") >= 200 Then
                    Continue For
                End If
                toAddress = u.OverrideNull(con("ContactEmail"))
                toAddressName = u.OverrideNull(con("ContactName"))

                If u.OverrideBlank(con("InvoiceEmails")).Length > 0 Then
                    ' InvoiceEmails holds name:address pairs joined by pipes, so two pairs joined
                    ' by | give two CC entries.
                    CCList = Split(u.OverrideNull(con("InvoiceEmails")), "|")
                Else
                    ' ReDim to -1 gives an empty array, so the CC loop below runs zero times.
                    ReDim CCList(-1)
                End If

                invoiceList = con("Invoices")
                ' Each contact starts from the shared message. When includeComment is set, the
                ' header comments of that contact's own invoices are appended, each after a blank
                ' line.
                Dim contactMessage As String = emailMessage

                invoiceNumbers = ""
                invoiceKeys = ""
                ' Builds comma separated keys for the report and comma-space separated numbers for
                ' the subject. For example, two invoices give keys "11,12" and numbers "1001,
                ' 1002".
                For Each cp As com.TheSilentGroup.Fluorine.ASObject In invoiceList
                    If invoiceKeys.Length > 0 Then
                        invoiceKeys = invoiceKeys & ","
                    End If
                    If invoiceNumbers.Length > 0 Then
                        invoiceNumbers = invoiceNumbers & ", "
                    End If
                    invoiceNumbers = invoiceNumbers & cp("InvoiceNumber")
                    invoiceKeys = invoiceKeys & cp("EntityKey")
                    If (includeComment And (u.OverrideBlank(cp("HeaderComment"))).Length > 0) Then
                        contactMessage = contactMessage & vbCrLf & vbCrLf & u.OverrideBlank(cp("HeaderComment"))
                    End If
                Next

                ' One report file is produced per contact, covering all of its invoices. An empty
                ' file name means there is no attachment, and the contact gets status 2 without
                ' any email being sent.
                reportName = RunEmailReport(request, invoiceKeys)
                If u.OverrideBlank(reportName).Length = 0 Then
                    'an attachment is not found
                    con("Status") = 2
                Else
                    Dim sm As New GALTEVIO.Framework.SMTP(dbs, Nothing)
                    With sm
                        .AddTo(toAddress, toAddressName)
                        Dim toInfo As String = toAddressName + " <" + toAddress + ">"
                        For Each s As String In CCList
                            Dim parts() As String = Split(s, ":")
                            ' Each CC entry is name:address, so parts(1) is the address and
                            ' parts(0) the name. The pair is also added to toInfo for the event
                            ' text.
                            .AddCc(parts(1), parts(0))
                            toInfo = toInfo + "; " + parts(0) + " <" + parts(1) + ">"
                        Next

                        ' The subject is plural when the contact has more than one invoice:
                        ' "Invoice Numbers: 1001, 1002" versus "Invoice Number: 1001".
                        .Subject = "Invoice Number" & IIf(invoiceList.Length > 1, "s", "") & ": " & invoiceNumbers
                        .Body = contactMessage
                        .From = fromEmail
                        .SendIndividual = False ' send just one message.

                        If .From.Length = 0 Then
                            .From = dbs.SystemEmail("system@billing.example")
                        End If

                        'append the file attachment if found
                        If Len(u.GetAppSetting("CommonFilePath")) > 0 Then
                            'save report files to the CommonFilePath if so configured. else save to the report_files folder
                            If u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
                                ' With CommonFilePath set and SaveReportsLocal 0, the file is
                                ' attached from report_files under that path. In every other case
                                ' it comes from the application's report_files folder.
                                .AddAttachment(u.EndsWith(u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") + "report_files", "\") & reportName)
                            Else
                                .AddAttachment(u.EndsWith(u.MapPath("report_files"), "\") & reportName)
                            End If
                        Else
                            .AddAttachment(u.EndsWith(u.MapPath("report_files"), "\") & reportName)
                        End If


                        ' On success, an Email Sent event is logged for every invoice of the
                        ' contact, naming the sender and all recipients collected in toInfo.
                        If .SendMail("", "", 0, False, 0, True, True) Then

                            For Each invoice As com.TheSilentGroup.Fluorine.ASObject In invoiceList
                                func.LogEvent(dbs, "Client Invoice", invoice("EntityKey"), "Email Sent", 0, "Invoice " & invoice("InvoiceNumber") & " was emailed by " & dbs.UserName & " to " & toInfo, "", "", 0)
                            Next
                            con("Status") = 200
                        Else
                            con("Status") = 3
                            con("StatusMessage") = .LastError
                        End If
                    End With

                End If
            Next


            data.Add("contacts", contactList)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Runs the standard billing invoice report for the given comma separated invoice keys,
        ''' marked as emailed, and returns the generated file name. It replaces
        ''' request("parameters") on the caller's request object, so each call overwrites the
        ''' previous value.
        ''' </summary>
        Private Function RunEmailReport(ByVal request As com.TheSilentGroup.Fluorine.ASObject, ByVal Key As String) As String
            Dim params As New com.TheSilentGroup.Fluorine.ASObject
            params("InvoiceKeys") = Key
            request("parameters") = params
            Dim report As New GALTEVIO.Reports.StandardReports.BillingInvoice(True)
            report.InvoiceSendStatus = GALTEVIO.Reports.StandardReports.BillingInvoice.INVOICE_SEND_STATUS.emailed
            Dim response As com.TheSilentGroup.Fluorine.ASObject = report.run(request)
            Return response("fileName")
        End Function

        ''' <summary>
        ''' Flags invoices as printed when Printed is 1, otherwise as emailed. Keys arrive as a
        ''' comma separated string, and only entries that parse as whole numbers are kept, so "12,
        ''' x, 15" updates invoices 12 and 15.
        ''' </summary>
        Public Function markInvoices(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim keys As String = u.OverrideBlank(parms("InvoiceKeys"), "")
            Dim printed As Long = u.OverrideBlank(parms("Printed"), 0, "")


            If keys.Length = 0 Then Return response

            Dim invoiceKeyList As New Generic.List(Of String)
            For Each keyStr As String In keys.Split(","c)
                Dim invoiceKey As Long
                If Long.TryParse(keyStr.Trim, invoiceKey) Then
                    invoiceKeyList.Add(invoiceKey.ToString)
                End If
            Next
            If invoiceKeyList.Count = 0 Then Return response

            Dim sql As String
            sql = "update tInvoice set "
            If printed = 1 Then
                sql &= " Printed = 1 "
            Else
                sql &= " Emailed = 1 "
            End If
            ' The IN list is text built from the parsed numbers, while the company is a parameter.
            ' Invoices of other companies or with a status other than 4 are left unchanged.
            sql &= " where CompanyKey = @CompanyKey and InvoiceStatus = 4 and InvoiceKey in (" & String.Join(",", invoiceKeyList) & ")"

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.ExecNonQuery(CommandType.Text, sql, True)

            billingUpdatedRTN(, Worksheet.RTNUpdateEntity.Worksheet) 'updates billing today cache too
            Return response
        End Function

        ''' <summary>
        ''' Sets a new approver on the selected worksheets of this company that are in status 1, 2
        ''' or 3. A non-numeric key, no keys, or a missing or non-numeric user stops the call with
        ''' data("error") before anything is written. Blank entries, as in "5,,7", are skipped.
        ''' </summary>
        Public Function reassignWorksheets(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim billingKeysStr As String = u.OverrideBlank(parms("BillingKeys"), "")

            Dim billingKeys As New Generic.List(Of Integer)
            For Each billingKeyStr As String In billingKeysStr.Split(","c)
                If billingKeyStr.Trim.Length = 0 Then
                    Continue For
                End If
                Dim billingKey As Integer
                If Integer.TryParse(billingKeyStr.Trim, billingKey) = False Then
                    data("error") = "Worksheets are not valid"
                    Return response
                End If
                billingKeys.Add(billingKey)
            Next

            If billingKeys.Count = 0 Then
                data("error") = "No Worksheets have been selected"
                Return response
            End If

            Dim reassignUserKeyStr As String = u.OverrideBlank(parms("ReassignUserKey"), "").Trim
            If reassignUserKeyStr.Length = 0 Then
                data("error") = "No user has been selected"
                Return response
            End If

            Dim reassignUserKey As Integer
            If Integer.TryParse(reassignUserKeyStr, reassignUserKey) = False Then
                data("error") = "User is not valid"
                Return response
            End If

            Try
                ' Keys are sent as parameters in batches of 1000, which keeps each statement below
                ' the SQL Server limit of 2100 parameters per command. For 2500 keys, the batches
                ' start at 0, 1000 and 2000, and the last one covers 2000 to 2499.
                For nx As Integer = 0 To billingKeys.Count - 1 Step 1000
                    Dim sqlParamNames As New Generic.List(Of String)

                    d.RemoveParameters(False)
                    d.AddParameter("@ReassignUserKey", reassignUserKey, 0, 0)
                    d.AddParameter("@CompanyKey", companyKey, 0, 0)

                    Dim sql As String

                    For nx2 As Integer = nx To Math.Min(nx + 999, billingKeys.Count - 1)
                        ' Parameter names carry the key's position in the full list, such as
                        ' @BillingKey1000 for the first key of the second batch.
                        sqlParamNames.Add("@BillingKey" & nx2)
                        d.AddParameter("@BillingKey" & nx2, billingKeys(nx2), 0, 0)
                    Next

                    sql = "UPDATE tBilling SET Approver = @ReassignUserKey"
                    sql &= " WHERE CompanyKey = @CompanyKey"
                    sql &= " AND BillingKey IN (" & String.Join(",", sqlParamNames) & ")"
                    sql &= " AND Status IN (1, 2, 3) "
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Next
                billingUpdatedRTN(, Worksheet.RTNUpdateEntity.Worksheet)
            Catch ex As Exception
                ' Any database error stops the remaining batches and is returned as data("error").
                ' Batches already run are not undone here.
                data("error") = ex.Message
            End Try
            setEndTime()
            Return response
        End Function


        ''' <summary>
        ''' Runs sptBillingScheduleRefresh for the company. The returned table is not used.
        ''' </summary>
        Private Sub refreshBillingSchedule()
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.ExecuteDataTable("sptBillingScheduleRefresh")
        End Sub
    End Class

End Namespace
