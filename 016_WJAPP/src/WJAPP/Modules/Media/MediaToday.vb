' Serves the media Today page, its open-item counts and lists, and the media traffic grid as
' remote calls. Each public method passes its ASObject request to initRequest, checks rights,
' fills the shared data object and returns setResponse. Open items come from one stored procedure
' selected by an OpenItemQuery value. Order searches are built as SQL text, with optional
' custom-field columns joined from a temporary table. Saves update order header and detail rows,
' then call LogEvent and POUpdatedRTN. Every database step uses the one db object and calls
' RemoveParameters before adding its own parameters.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Purchasing

Namespace WJAPP.Modules.Media
    Partial Public Class MediaToday
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Entry call for the media Today page. It needs the menu_todayMedia right before anything
        ''' is returned.
        ''' </summary>
        Public Function loadToday(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            If Not hasRight("menu_todayMedia", True) Then Return setResponseAccessDenied()

            ' Setup data is packaged only when loaded("loaded") is false, so repeat calls skip it
            ' and return only what the rest of the method adds. Field, right and preference names
            ' are comma-separated lists.
            If Not loaded("loaded") Then
                Dim teamMemberFields As String = "w_zipcode,w_citycode,w_unittype,w_location," & "mediaTodaySection"
                Dim rights As String = "adminUserSettings,adminsetup_media,media_editio,media_editestimate,media_editbc,calUseCalendar," & "purch_editvoucher,billingusetimesheet,media_discrepancy,media_mixanalysis,media_recap,acct_ap_accruedorder," & "caladdmeetings,media_viewio,media_viewbo,addCompanies,media_editplan"
                Dim preferences As String = "RestrictToGLCompany,LoadNext50Conversations"
                ' Tab options are separated by a pipe rather than a comma.
                Dim tabOptions As String = "myTasks|mediaToday"

                packageSetup(data, teamMemberFields, rights, preferences, tabOptions, "")
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns setup data for the traffic grid and the list of custom-field definitions for
        ''' purchase order detail lines.
        ''' </summary>
        Public Function loadMediaTraffic(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not loaded("loaded") Then
                Dim teamMemberFields As String = ""
                Dim rights As String = "adminUserSettings,media_editbc,media_editio"
                Dim preferences As String = "UseGLCompany,UseClass"
                Dim tabOptions As String = "boTraffic|ioTraffic"

                packageSetup(data, teamMemberFields, rights, preferences, tabOptions, "")
            End If

            ' The rights check below is driven by the order kind in criteria, so the caller must
            ' send POKind. The check is made after the setup package has been added to data.
            Dim criteria As ASObject = parms("criteria")

            'Verify the user has the right to evaluate in the current context
            Dim hasIORight As Boolean = False
            ' Only the two order kinds set hasIORight. Any other value, or a missing one, leaves
            ' it False and the request is refused.
            Select Case criteria("POKind")
                Case PurchaseOrder.POKind.InsertionOrder
                    hasIORight = hasRight("media_editio", True)
                Case PurchaseOrder.POKind.BroadcastOrder
                    hasIORight = hasRight("media_editbc", True)
            End Select

            If Not hasIORight Then Return setResponseAccessDenied()

            'GET Custom Fields List
            Dim fieldList As New ArrayList()

            Dim cf As New CFManager
            Dim fields As DataTable
            Dim field As ASObject

            ' Field definitions are listed for this company with PO_Detail as the associated
            ' entity. getOrders runs the same lookup when custom columns are requested.
            db.RemoveParameters(False)
            db.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
            db.AddParameter("@AssociatedEntity", "PO_Detail", 0, 0)

            fields = db.ExecuteDataTable("spCF_tFieldDefGetList")
            For Each row As DataRow In fields.Rows
                ' Each row becomes an ASObject, and its FieldName gets a CF_ prefix. For example,
                ' Color becomes CF_Color, which matches the "CF_" test that getOrders and
                ' saveOrder apply to the requested column list.
                field = getASObjectFromDataRow(row, False)

                'Update the FieldName so that it is unique to this list
                field("FieldName") = "CF_" & field("FieldName")

                fieldList.Add(field)
            Next

            ' Sent as an array. If no definitions exist it is empty.
            data.Add("fieldList", fieldList.ToArray())

            Return setResponse()
        End Function

        ''' <summary>
        ''' Setup-only call for the open items list tab. It adds nothing to data beyond the setup
        ''' package.
        ''' </summary>
        Public Function loadItemList(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not loaded("loaded") Then
                Dim teamMemberFields As String = "w_zipcode,w_citycode,w_unittype,w_location"
                Dim rights As String = "adminUserSettings,media_editbc,media_editio"
                Dim preferences As String = ""
                Dim tabOptions As String = "myTasks|openItemsList"

                packageSetup(data, teamMemberFields, rights, preferences, tabOptions, "")
            End If

            Return setResponse()
        End Function

        Private Enum OpenItemQuery
            UnapprovedBroadcastOrders = 1
            UnapprovedInsertionOrders = 2
            BOSpaceClose = 3
            IOSpaceClose = 4
            BOMaterialsDue = 5
            IOMaterialsDue = 6
            OpenBroadcastOrders = 7
            OpenInsertionOrders = 8
            BOUnapprovedVouchers = 9
            IOUnapprovedVouchers = 10
        End Enum
        ''' <summary>
        ''' Builds one count per open-item list that the caller enables in settings. Each count is a
        ''' separate stored-procedure call, so only the enabled lists cost a query.
        ''' </summary>
        Public Function getOpenItemsCounts(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Either order right is enough to get counts. The counts themselves are not filtered
            ' by right here.
            If Not hasRight("media_editbc", True) AndAlso Not hasRight("media_editio", True) Then Return setResponseAccessDenied()

            Dim settings As ASObject = parms("settings")
            Dim counts As New ASObject()
            ' When OrdersNeedingAttentionDate is blank, the cutoff is today plus 14 days. On the
            ' 1st of a month, for example, the cutoff is the 15th.
            Dim DueDate As DateTime = OverrideBlank(settings("OrdersNeedingAttentionDate"), Today.AddDays(14), "")
            ' refreshCounts is sent to the procedure as @ClearCache.
            Dim refreshCounts As Boolean = OverrideBlank(parms("refreshCounts"), False, "")

            ' A list is counted only when its setting equals 1. Lists left out of settings get no
            ' entry in counts at all, not a zero.
            If settings("UnapprovedBroadcastOrders") = 1 Then
                counts("UnapprovedBroadcastOrders") = getItemCount(OpenItemQuery.UnapprovedBroadcastOrders, refreshCounts:=refreshCounts)
            End If
            If settings("UnapprovedInsertionOrders") = 1 Then
                counts("UnapprovedInsertionOrders") = getItemCount(OpenItemQuery.UnapprovedInsertionOrders, refreshCounts:=refreshCounts)
            End If

            ' Only the space-close and materials-due lists receive the DueDate cutoff. The other
            ' lists are called without an as-of date.
            If settings("BOSpaceClose") = 1 Then
                counts("BOSpaceClose") = getItemCount(OpenItemQuery.BOSpaceClose, DueDate, refreshCounts)
            End If
            If settings("IOSpaceClose") = 1 Then
                counts("IOSpaceClose") = getItemCount(OpenItemQuery.IOSpaceClose, DueDate, refreshCounts)
            End If

            If settings("BOMaterialsDue") = 1 Then
                counts("BOMaterialsDue") = getItemCount(OpenItemQuery.BOMaterialsDue, DueDate, refreshCounts)
            End If
            If settings("IOMaterialsDue") = 1 Then
                counts("IOMaterialsDue") = getItemCount(OpenItemQuery.IOMaterialsDue, DueDate, refreshCounts)
            End If

            If settings("OpenBroadcastOrders") = 1 Then
                counts("OpenBroadcastOrders") = getItemCount(OpenItemQuery.OpenBroadcastOrders, refreshCounts:=refreshCounts)
            End If
            If settings("OpenInsertionOrders") = 1 Then
                counts("OpenInsertionOrders") = getItemCount(OpenItemQuery.OpenInsertionOrders, refreshCounts:=refreshCounts)
            End If

            If settings("BOUnapprovedVouchers") = 1 Then
                counts("BOUnapprovedVouchers") = getItemCount(OpenItemQuery.BOUnapprovedVouchers, refreshCounts:=refreshCounts)
            End If
            If settings("IOUnapprovedVouchers") = 1 Then
                counts("IOUnapprovedVouchers") = getItemCount(OpenItemQuery.IOUnapprovedVouchers, refreshCounts:=refreshCounts)
            End If

            ' counts holds one numeric entry per enabled list, keyed by the same names as the
            ' settings flags.
            data.Add("openItemsCounts", counts)

            Return setResponse()
        End Function
        Private Function getItemCount(OpenItemQuery As OpenItemQuery, Optional ByVal AsOfDate As Date = Nothing, Optional refreshCounts As Boolean = False) As Integer
            Dim Counts As Integer = 0
            db.RemoveParameters(False)
            db.AddParameter("@ListEnum", OpenItemQuery, 0, 0)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@CountOnly", 1, 0, 0)
            ' An omitted AsOfDate keeps the Date default. In that case @AsOfDate is not sent at
            ' all and the procedure gets no value for it.
            If Not AsOfDate = Nothing Then
                db.AddParameter("@AsOfDate", AsOfDate, 0, 0)
            End If
            ' DBBoolValue converts the flag before it is sent as @ClearCache.
            db.AddParameter("@ClearCache", DBBoolValue(refreshCounts), 0, 0)
            db.ExecNonQuery("spTodayMediaOpenItems")
            Counts = db.ReturnValue

            Return Counts
        End Function

        ''' <summary>
        ''' Returns the rows of a single open-item list after checking the right that matches its
        ''' order kind.
        ''' </summary>
        Public Function getOpenItemList(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' A blank openItemQuery becomes 0. Zero matches no Case below, so the request is
            ' refused.
            Dim OpenItemQuery As OpenItemQuery = OverrideBlank(parms("openItemQuery"), 0, "")

            'Verify the user has the right to evaluate in the current context
            Dim hasIORight As Boolean = False
            ' Broadcast lists require media_editbc and insertion lists require media_editio.
            ' Unlike getOpenItemsCounts, one right does not unlock both.
            Select Case OpenItemQuery
                Case OpenItemQuery.BOMaterialsDue, OpenItemQuery.BOSpaceClose, OpenItemQuery.OpenBroadcastOrders, OpenItemQuery.BOUnapprovedVouchers, OpenItemQuery.UnapprovedBroadcastOrders
                    hasIORight = hasRight("media_editbc", True)
                Case OpenItemQuery.IOMaterialsDue, OpenItemQuery.IOSpaceClose, OpenItemQuery.OpenInsertionOrders, OpenItemQuery.IOUnapprovedVouchers, OpenItemQuery.UnapprovedInsertionOrders
                    hasIORight = hasRight("media_editio", True)
            End Select

            If Not hasIORight Then Return setResponseAccessDenied()

            ' Passing the enum value selects the private overload. AsOfDate is left out, so no
            ' @AsOfDate is sent for lists requested this way.
            data.Add("openItemsList", getOpenItemList(OpenItemQuery))

            Return setResponse()
        End Function
        Private Function getOpenItemList(OpenItemQuery As OpenItemQuery, Optional ByVal AsOfDate As Date = Nothing) As DataTable
            db.RemoveParameters(False)
            db.AddParameter("@ListEnum", OpenItemQuery, 0, 0)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@CountOnly", 0, 0, 0)
            If Not AsOfDate = Nothing Then
                db.AddParameter("@AsOfDate", AsOfDate, 0, 0)
            End If
            ' The table is held in dt as well as returned.
            dt = db.ExecuteDataTable("spTodayMediaOpenItems")

            Return dt
        End Function

        ''' <summary>
        ''' Searches open order lines for the traffic grid. The columns string decides whether
        ''' custom-field columns are joined in.
        ''' </summary>
        Public Function searchOrders(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim criteria As ASObject = parms("criteria")

            ' columns is passed through to getOrders, where any "CF_" entry triggers the
            ' custom-field merge.
            Dim columns As String = OverrideBlank(parms("columns"))

            Dim hasIORight As Boolean = False
            ' A blank POKind is treated as kind 1 for the rights check. getOrders applies the same
            ' default, so the check and the query agree on the kind.
            Select Case OverrideBlank(criteria("POKind"), 1, "")
                Case PurchaseOrder.POKind.InsertionOrder
                    hasIORight = hasRight("media_editio", True)
                Case PurchaseOrder.POKind.BroadcastOrder
                    hasIORight = hasRight("media_editbc", True)
            End Select

            If hasIORight Then
                ' The result is added to data under "orders". getOrders also adds "fieldList" to
                ' data as a side effect.
                addTable(getOrders(criteria, columns), "orders", "")
            Else
                Return setResponseAccessDenied()
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Builds and runs the order-line search. The query is assembled from four strings: the
        ''' select list, the from clause, the where clause and the order clause. They are
        ''' concatenated only at the end, so the custom-field step can still extend both the select
        ''' list and the joins. User-supplied strings go into sqlParams, while numeric keys are
        ''' written into the text.
        ''' </summary>
        Private Function getOrders(criteria As ASObject, cols As String)
            'use preferences to determine if data should be restricted to GL company
            permissions.loadPreferences(companyKey, "RestrictToGLCompany")
            ' When the company preference is set, results are limited to the GL companies listed
            ' for this user in tUserGLCompanyAccess.
            Dim restrictToGLCompany As Boolean = OverrideBlank(permissions.Pref("RestrictToGLCompany"), False, "")

            'tabs
            Dim POKind As Byte = OverrideBlank(criteria("POKind"), 1, "")

            Dim orderNumber As String = OverrideBlank(criteria("OrderNumber"))
            Dim status As String = OverrideBlank(criteria("Status"))
            Dim GLCompanyKey As String = OverrideBlank(criteria("GLCompanyKey"))
            ' For each numeric key, 0 means no filter. Only values greater than 0 add a condition
            ' below.
            Dim CompanyMediaKey As Long = OverrideBlank(criteria("CompanyMediaKey"), 0, "")
            Dim VendorKey As Long = OverrideBlank(criteria("VendorKey"), 0, "")
            Dim ClassKey As Long = OverrideBlank(criteria("ClassKey"), 0, "")
            Dim MediaEstimateKey As Long = OverrideBlank(criteria("MediaEstimateKey"), 0, "")
            Dim MediaPlanKey As Long = OverrideBlank(criteria("MediaPlanKey"), 0, "")
            Dim ProjectKey As Long = OverrideBlank(criteria("ProjectKey"), 0, "")

            ' Date bounds stay strings. Blank means no bound, and non-blank values are sent as
            ' parameters rather than written into the text.
            Dim StartDateBegin As String = OverrideBlank(criteria("StartDateBegin"))
            Dim StartDateEnd As String = OverrideBlank(criteria("StartDateEnd"))

            Dim EndDateBegin As String = OverrideBlank(criteria("EndDateBegin"))
            Dim EndDateEnd As String = OverrideBlank(criteria("EndDateEnd"))

            Dim UserDate1Begin As String = OverrideBlank(criteria("UserDate1Begin"))
            Dim UserDate1End As String = OverrideBlank(criteria("UserDate1End"))

            Dim UserDate2Begin As String = OverrideBlank(criteria("UserDate2Begin"))
            Dim UserDate2End As String = OverrideBlank(criteria("UserDate2End"))

            ' For these two flags, -1 means no filter, so 0 and 1 both count as a filter value.
            Dim Printed As Integer = OverrideBlank(criteria("Printed"), -1, "")
            Dim MaterialsSent As Integer = OverrideBlank(criteria("MaterialsSent"), -1, "")

            Dim ClientKey As Long = OverrideBlank(criteria("ClientKey"), 0, "")
            Dim CampaignKey As Long = OverrideBlank(criteria("CampaignKey"), 0, "")

            ' Holds parameter names and values until the custom-field step is done. They are added
            ' to db only just before the final query.
            Dim sqlParams As New Dictionary(Of String, Object)

            ' UserDate1 and UserDate2 are returned as SpaceClose and MaterialsDue, and the search
            ' criteria filter on those same two columns. MaterialsSent is returned as 0 when it is
            ' null.
            Dim sql As String = "SELECT
                po.PurchaseOrderKey, pod.PurchaseOrderDetailKey, po.PurchaseOrderNumber, v.CompanyName AS VendorName, v.VendorID, po.Status,
                pod.LineNumber, cm.Name AS CompanyMediaName, pod.ShortDescription, pod.LongDescription,
                pod.UserDate1 AS SpaceClose, pod.UserDate2 AS MaterialsDue,
                ISNULL(pod.MaterialsSent,0) AS MaterialsSent, pod.MaterialsSentDate,
                po.Description, po.SpecialInstructions, po.DeliveryInstructions, pod.DetailOrderDate, pod.DetailOrderEndDate,  
                cc.CustomerID, cc.CompanyName, cam.CampaignID, cam.CampaignName, po.POKind, po.ProjectKey AS HeaderProjectKey "

            ' Vendor and detail use inner joins, so every row is one order line with its vendor.
            ' Media, project, client, campaign and media-plan tables use left joins, so lines
            ' without them are still returned with nulls.
            Dim fromClause As String = "FROM
			    tPurchaseOrder po (nolock)
			    INNER JOIN tCompany v (nolock) ON po.VendorKey = v.CompanyKey
                INNER JOIN tPurchaseOrderDetail pod (nolock) ON po.PurchaseOrderKey = pod.PurchaseOrderKey
                LEFT JOIN tCompanyMedia cm (nolock) ON po.CompanyMediaKey = cm.CompanyMediaKey 
                LEFT JOIN tProject p (nolock) ON po.ProjectKey = p.ProjectKey
                LEFT JOIN tCompany cc (nolock) ON p.ClientKey = cc.CompanyKey
				LEFT JOIN tCampaign cam (nolock) ON p.CampaignKey = cam.CampaignKey 
                LEFT JOIN tMediaPlanDetail mpd (nolock) on mpd.PurchaseOrderDetailKey	=  pod.PurchaseOrderDetailKey			 
		        LEFT JOIN tMediaPlanVendor mpv (nolock) on mpd.MediaPlanVendorKey = mpv.MediaPlanVendorKey
	            LEFT JOIN tMediaPlan mp (nolock) on mpv.MediaPlanKey = mp.MediaPlanKey	
"

            ' Always limited to this company, the requested order kind and orders not closed.
            Dim whereClause As String = "WHERE
                po.CompanyKey = " & companyKey.ToString & " AND
                po.POKind = " & POKind & " AND
                po.Closed = 0 "

            ' Lines are grouped by order number, then listed in line order.
            Dim orderClause As String = "ORDER BY
                po.PurchaseOrderNumber,
                pod.LineNumber"

            ' Uses a subquery on the session user's GL company access rows. It does not use the
            ' GLCompanyKey criteria.
            If restrictToGLCompany Then
                whereClause &= " AND po.GLCompanyKey In (Select GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey.ToString & ") "
            End If

            'save selection
            If GLCompanyKey.Length > 0 Then whereClause &= "AND po.GLCompanyKey In (" & AddListParameters(sqlParams, "@GLCompanyKey", GLCompanyKey) & ") "
            ' The value was read into a Long, so the text written here is always a number.
            If VendorKey > 0 Then whereClause &= "AND po.VendorKey = " & VendorKey.ToString & " "
            If CompanyMediaKey > 0 Then whereClause &= "AND po.CompanyMediaKey = " & CompanyMediaKey.ToString & " "
            If ClassKey > 0 Then whereClause &= "AND po.ClassKey = " & ClassKey.ToString & " "
            If MediaEstimateKey > 0 Then whereClause &= "AND po.MediaEstimateKey = " & MediaEstimateKey.ToString & " "
            ' Filters on the media plan reached through the plan detail, vendor and plan joins.
            ' Lines not linked to a plan drop out when this key is set.
            If MediaPlanKey > 0 Then whereClause &= "AND mp.MediaPlanKey = " & MediaPlanKey.ToString & " "
            If ProjectKey > 0 Then whereClause &= "AND po.ProjectKey = " & ProjectKey.ToString & " "
            ' Status may be a comma-separated list. AddListParameters turns it into one parameter
            ' per value.
            If status.Length > 0 Then whereClause &= "AND po.Status In (" & AddListParameters(sqlParams, "@Status", status) & ") "
            ' Case-insensitive contains match: both sides are lowered. For example, "io-12"
            ' matches order number IO-1234.
            If orderNumber.Length > 0 Then
                whereClause &= "AND LOWER(po.PurchaseOrderNumber) LIKE '%' + @OrderNumber + '%' "
                sqlParams("@OrderNumber") = orderNumber.ToLower
            End If

            'criteria
            If StartDateBegin.Length > 0 Then
                ' Begin and end bounds are both inclusive (>= and <=), and each one can be given
                ' on its own.
                whereClause &= "AND pod.DetailOrderDate >= @StartDateBegin "
                sqlParams("@StartDateBegin") = StartDateBegin
            End If
            If StartDateEnd.Length > 0 Then
                whereClause &= "AND pod.DetailOrderDate <= @StartDateEnd "
                sqlParams("@StartDateEnd") = StartDateEnd
            End If

            If EndDateBegin.Length > 0 Then
                whereClause &= "AND pod.DetailOrderEndDate >= @EndDateBegin "
                sqlParams("@EndDateBegin") = EndDateBegin
            End If
            If EndDateEnd.Length > 0 Then
                whereClause &= "AND pod.DetailOrderEndDate <= @EndDateEnd "
                sqlParams("@EndDateEnd") = EndDateEnd
            End If

            If UserDate1Begin.Length > 0 Then
                whereClause &= "AND pod.UserDate1 >= @UserDate1Begin "
                sqlParams("@UserDate1Begin") = UserDate1Begin
            End If
            If UserDate1End.Length > 0 Then
                whereClause &= "AND pod.UserDate1 <= @UserDate1End "
                sqlParams("@UserDate1End") = UserDate1End
            End If

            If UserDate2Begin.Length > 0 Then
                whereClause &= "AND pod.UserDate2 >= @UserDate2Begin "
                sqlParams("@UserDate2Begin") = UserDate2Begin
            End If
            If UserDate2End.Length > 0 Then
                whereClause &= "AND pod.UserDate2 <= @UserDate2End "
                sqlParams("@UserDate2End") = UserDate2End
            End If

            ' Null Printed is treated as 0, so unprinted orders match Printed = 0.
            If Printed >= 0 Then whereClause &= "AND ISNULL(po.Printed, 0) = " & Printed.ToString & " "
            If MaterialsSent >= 0 Then whereClause &= "AND ISNULL(pod.MaterialsSent, 0) <> 1"

            ' Client and campaign are filtered through the order's project. Orders without a
            ' project drop out when either key is set.
            If ClientKey > 0 Then whereClause &= "AND p.ClientKey = " & ClientKey.ToString & " "
            If CampaignKey > 0 Then whereClause &= "AND p.CampaignKey = " & CampaignKey.ToString & " "

            ' #tCustomFields1 is a SQL Server local temporary table, visible only on the
            ' connection that created it. The connection is therefore kept open across the
            ' custom-field step and the main query, then restored after the query.
            db.AutoCloseConnection = False

            'Custom Field stuff*
            Dim fieldList As New ArrayList()
            Dim fields As DataTable
            Dim field As ASObject

            ' The custom-field work runs only when some requested column starts with "CF_".
            If cols.IndexOf("CF_") > -1 Then
                Dim cf As New CFManager
                ' Called with the company's purchase order detail scope, so that #tCustomFields1,
                ' which the from clause joins below, is filled for this company's order lines.
                cf.mergeSPCustomFields(db, companyKey, cols, "PO_Detail", "tPurchaseOrderDetail", "PO_Detail", "PurchaseOrderKey IN (SELECT PurchaseOrderKey FROM tPurchaseOrder (nolock) WHERE CompanyKey = " & companyKey.ToString & ")", "PO_Detail")

                ' Adds every column of the custom-field row, plus CFList.
                sql &= ", cf1.* "
                ' CFList concatenates the field names of the line's field set. FOR XML PATH('')
                ' builds a string that starts with a comma, and STUFF removes that first
                ' character. For fields A and B the result is "CF_PO_Detail_A,CF_PO_Detail_B".
                sql &= ", STUFF(( SELECT ',' +  'CF_PO_Detail_'+ FieldName"
                sql &= " FROM tObjectFieldSet o (nolock)"
                sql &= " INNER JOIN tFieldSetField fsf (nolock) on o.FieldSetKey = fsf.FieldSetKey"
                sql &= " INNER JOIN tFieldDef fd (nolock) on fd.FieldDefKey = fsf.FieldDefKey"
                sql &= " WHERE ObjectFieldSetKey = cf1.CustomFieldKey"
                sql &= " FOR XML PATH('')), 1, 1, '') AS CFList "

                ' A left join, so lines with no custom-field row are still returned.
                fromClause &= "  LEFT JOIN #tCustomFields1 cf1 ON pod.CustomFieldKey = cf1.CustomFieldKey "

                ' This lookup clears the db parameters. That is why sqlParams are added only after
                ' this block.
                db.RemoveParameters(False)
                db.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                db.AddParameter("@AssociatedEntity", "PO_Detail", 0, 0)

                fields = db.ExecuteDataTable("spCF_tFieldDefGetList")
                For Each row As DataRow In fields.Rows
                    field = getASObjectFromDataRow(row, False)

                    'Update the FieldName so that it is unique to this list
                    field("FieldName") = "CF_" & field("FieldName")

                    fieldList.Add(field)
                Next
            End If

            ' Every collected name/value pair is attached now. The CommandType.Text query can then
            ' reference @OrderNumber, @Status0 and the other names written into the where clause.
            db.RemoveParameters(False)
            For Each sqlParam As KeyValuePair(Of String, Object) In sqlParams
                db.AddParameter(sqlParam.Key, sqlParam.Value, 0, 0)
            Next
            ' Runs as plain text: select list, joins, filters and ordering in that order.
            dt = db.ExecuteDataTable(CommandType.Text, sql & fromClause & whereClause & orderClause)

            db.AutoCloseConnection = True

            ' fieldList stays empty unless custom columns were requested, so searchOrders always
            ' returns the key.
            data.Add("fieldList", fieldList.ToArray())

            Return dt
        End Function

        'Adds one parameter per comma separated value and returns the parameter names for an IN list
        Private Function AddListParameters(sqlParams As Dictionary(Of String, Object), prefix As String, values As String) As String
            ' Parameter names are the prefix plus a running index. For example, prefix @Status
            ' with values "'O', 'A'" stores @Status0 = O and @Status1 = A and returns
            ' "@Status0,@Status1".
            Dim names As New List(Of String)
            For Each value As String In values.Split(","c)
                Dim name As String = prefix & names.Count.ToString
                ' Spaces are trimmed first, then single quotes, so a quoted list item and a bare
                ' one produce the same value.
                sqlParams(name) = value.Trim.Trim("'"c)
                names.Add(name)
            Next
            Return String.Join(",", names)
        End Function

        ''' <summary>
        ''' Loads the saved grid column sets and the custom-field definitions the traffic grid needs
        ''' to build its columns.
        ''' </summary>
        Public Function loadMediaTrafficCF(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim cols As String = parms("columns")

            'Check if Custom Fields are being requested 
            Dim useCustomFields As Boolean = (cols.IndexOf("CF_") > -1)

            'Retreive grid col set
            db.RemoveParameters(False)
            ' Column sets are read for the grdMediaTraffic grid, for this company and user.
            db.AddParameter("@Entity", "grdMediaTraffic", 0, 0)
            db.AddParameter("@EntityKey", companyKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)

            addTable(db.ExecuteDataTable("sptGridColSetGet"), "colSets", "")

            'Setup the custom fields
            Dim cf As New CFManager

            ' fieldList here comes from the loader on CFManager. It replaces any fieldList entry
            ' already in data.
            data("fieldList") = cf.loadFieldDefs("PO_Detail", companyKey)
            data("fieldMap") = cf.loadFieldDefTypeMap("PO_Detail", companyKey)

            Dim CFfieldSetList As New ArrayList

            Dim CFfieldSetKey As Long = cf.getFieldSetKey("PO_Detail", companyKey, 0)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Reuses the user Today loader with the same request and copies only its events and
        ''' calendar list into this response.
        ''' </summary>
        Public Function getEvents(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim result As ASObject = User.Today.loadTodayMeetingsAndTime(request)

            data("events") = result("events")
            data("calendarList") = result("calendarList")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the activity feed for one day, optionally limited to the calling user.
        ''' </summary>
        Public Function getDailyFeed(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' actionDate is read twice. As a Date it drives the time-zone offset, and as text it
            ' is sent to the procedure as @FeedDate. When the parameter is blank, both fall back
            ' to today.
            Dim ActionDate As Date = OverrideBlank(parms("actionDate"), Today)
            Dim ActionDateStr As String = OverrideBlank(parms("actionDate"), Today.ToShortDateString)
            Dim currentUserOnly As Boolean = OverrideBlank(parms("currentUserOnly"), False, "")
            ' A blank projectOption becomes 0.
            data("dailyFeed") = getDailyFeed(ActionDateStr, OverrideBlank(parms("projectOption"), 0, ""), ActionDate, currentUserOnly)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Lists action-log rows for the feed date, then converts them for display in the user's
        ''' time zone.
        ''' </summary>
        Private Function getDailyFeed(ActionDate As String, projectOption As Long, currentDate As Date, Optional currentUserOnly As Boolean = False) As DataTable
            Dim tzrow As DataRow = f.GetUserRow(userKey)
            ' The offset is taken at currentDate, so the offset in force on that day is used, not
            ' today's.
            Dim utcOffset As TimeSpan = getTimeZoneOffset(currentDate, tzrow("TimeZone"))

            Dim uk As Long
            ' -1 is sent instead of a user key when the feed is not limited to the caller. The
            ' same value is sent for department and GL company.
            If currentUserOnly Then uk = userKey Else uk = -1

            db.RemoveParameters(False)
            db.AddParameter("@UserKey", uk, 0, 0)
            db.AddParameter("@DepartmentKey", -1, 0, 0)
			db.AddParameter("@ProjectOption", projectOption, 0, 0)
			db.AddParameter("@GLCompanyKey", -1, 0, 0)
			db.AddParameter("@SessionUserKey", userKey, 0, 0)
            db.AddParameter("@FeedDate", ActionDate, 0, 0)
            ' Only whole hours are sent. TimeSpan.Hours drops minutes, so an offset of 5:30 is
            ' sent as 5.
            db.AddParameter("@UTCOffsetHours", utcOffset.Hours, 0, 0)
            db.AddParameter("@ShowBlankProjects", 1, 0, 0)
			dt = db.ExecuteDataTable("sptActionLogGetList")
			' ActionDate values are converted to the user's time zone after the query.
			TableToLocalTime(dt, "ActionDate", tzrow("TimeZone"), 0, Nothing)

			' EntitySubject is rewritten by ActivityToConversation before the table is returned.
			ActivityToConversation(dt, "EntitySubject")
			Return dt
        End Function

        ''' <summary>
        ''' Maps a recurring-transaction entity name to the right needed to create it. Any name not
        ''' listed, including a blank one, gives False.
        ''' </summary>
        Private Function canGenerate(entity As String) As Boolean
            'Does the user have the right to create this kind of transaction.
            Dim canGen As Boolean = False
            Select Case entity
                Case "VOUCHER"
                    canGen = hasRight("purch_editvoucher", True)
                Case "PAYMENT"
                    canGen = hasRight("purch_editpayment", True)
                Case "INVOICE"
                    canGen = hasRight("billingeditinvoice", True)
                Case "RECEIPT"
                    canGen = hasRight("billingpayments", True)
                Case "GENJRNL"
                    canGen = hasRight("gl_journalentry", True)
            End Select
            Return canGen
        End Function
        ''' <summary>
        ''' Generates one recurring transaction, after checking the right for its stored entity
        ''' type.
        ''' </summary>
        Public Function generate(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            db.RemoveParameters(False)
            ' A blank RecurTranKey becomes 0. The parameter is not removed before
            ' sptRecurTranGenerate, so both the entity lookup and the generation use it.
            db.AddParameter("@RecurTranKey", OverrideBlank(parms("recurTran")("RecurTranKey"), 0, ""), 0, 0)
            ' The entity is read from tRecurTran, not taken from the request. A key with no row
            ' yields "", which canGenerate refuses.
            If Not canGenerate(OverrideNull(db.ExecScalar(CommandType.Text, "select Entity from tRecurTran (nolock) where RecurTranKey = @RecurTranKey"), "")) Then
                appendError("You do not have the right to create this kind of transaction", "row", "", "")
                Return setResponse()
            End If
            Try
                ' A failure is reported as an error on the response instead of being thrown.
                db.ExecNonQuery("sptRecurTranGenerate")
            Catch ex As Exception
                appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
            End Try
            ' The generated key is read from db.ReturnValue and returned as newKey.
            data.Add("newKey", db.ReturnValue)
            Return setResponse()
        End Function
        'Bulk generate multiple at once
        Public Function generateMultiple(request As ASObject) As ASObject
            ' Always True. OR-ing it into rowErr below marks that at least one item was refused.
            Dim RowErrorFlag As Boolean = True
            If Not initRequest(request, True, False) Then Return response
            ' Each item must carry Entity and RecurTranKey. Results are written back into the same
            ' item objects and returned as returnItems.
            Dim selItms As Array = parms("selectedItems")
            Dim entity As String = ""
            ' An empty selection adds nothing to data, not even returnItems.
            If selItms.Length = 0 Then
                'NOP
            ElseIf selItms.Length = 1 Then
                ' A single item reports its own rights error directly, not the summary message
                ' used for several items.
                entity = OverrideBlank(selItms(0)("Entity"), "")
                If canGenerate(entity) Then
                    db.RemoveParameters(False)
                    db.AddParameter("@RecurTranKey", OverrideBlank(selItms(0)("RecurTranKey"), 0, ""), 0, 0)
                    Try
                        db.ExecNonQuery("sptRecurTranGenerate")
                    Catch ex As Exception
                        appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
                    End Try
                    ' NewKey is set from ReturnValue after the Try block, whether or not
                    ' generation raised.
                    selItms(0)("NewKey") = db.ReturnValue
                Else
                    appendError("You do not have the right to create this kind of transaction", "row", "", "")
                End If
                data.Add("returnItems", selItms)
            Else
                ' Items are processed in order and independently. A refused or failed item does
                ' not stop the rest.
                Dim index As Int16
                Dim rowErr As Boolean = False
                ' index is an Int16, so this loop counts up to 32767.
                For index = 0 To selItms.Length - 1
                    entity = OverrideBlank(selItms(index)("Entity"), "")
                    If canGenerate(entity) Then
                        'Process the generation.
                        db.RemoveParameters(False)
                        db.AddParameter("@RecurTranKey", OverrideBlank(selItms(index)("RecurTranKey"), 0, ""), 0, 0)
                        Try
                            db.ExecNonQuery("sptRecurTranGenerate")
                            selItms(index)("NewKey") = db.ReturnValue
                        Catch ex As Exception
                            appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
                        End Try
                    Else
                        ' Refused items are not given a NewKey. They only set the flag for the
                        ' single summary error added after the loop.
                        rowErr = rowErr Or RowErrorFlag
                    End If
                Next

                data.Add("returnItems", selItms)
                If rowErr Then
                    appendError("Some transactions could not be created because you do not have the right to do so", "row", "", "")
                End If
            End If
            Return setResponse()
        End Function
        Public Function processListAction(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim listEnum As Integer = OverrideBlank(parms("listEnum"), 0, "")
            Dim actionKey As Integer = OverrideBlank(parms("actionKey"), 0, "")
            Dim items As Array = parms("items")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves the header text, the line text and the line's materials-sent state from the
        ''' traffic grid, then any custom fields. Afterwards it logs the change and calls
        ''' POUpdatedRTN.
        ''' </summary>
        Public Function saveOrder(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            'Save Order
            Dim order As ASObject = parms("order")
            ' The header and detail keys must both be present. They are checked together against
            ' the company before anything is written.
            Dim POKey As Long = OverrideBlank(order("PurchaseOrderKey"))
            Dim PODKey As Long = OverrideBlank(order("PurchaseOrderDetailKey"))

            ' Text values pass through SQLValue and are then written directly into the UPDATE
            ' statements below.
            Dim Description As String = SQLValue(OverrideBlank(order("Description")), False)
            Dim SpecialInstructions As String = SQLValue(OverrideBlank(order("SpecialInstructions")), False)
            Dim DeliveryInstructions As String = SQLValue(OverrideBlank(order("DeliveryInstructions")), False)

            Dim ShortDescription As String = SQLValue(OverrideBlank(order("ShortDescription")), False)
            Dim LongDescription As String = SQLValue(OverrideBlank(order("LongDescription")), False)

            ' A blank MaterialsSent becomes 0.
            Dim MaterialsSent As Long = OverrideBlank(order("MaterialsSent"), 0, "")
            Dim MaterialsSentDate As String = SQLValue(OverrideBlank(order("MaterialsSentDate")), False)

            Dim HeaderProjectKey As Long = OverrideBlank(order("HeaderProjectKey"))

            Dim sqlCheckTable As String
            Dim dueDateCount As Integer
            Dim CustomFieldChangedFlag As Boolean = False
            Dim columnsParam = parms("columns")

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@PurchaseOrderKey", POKey, 0, 0)
            db.AddParameter("@PurchaseOrderDetailKey", PODKey, 0, 0)

            ' The kind is read only when the detail belongs to that header and the header belongs
            ' to this company. Any mismatch returns 0, which hasTrafficRight refuses.
            Dim POKind As Integer = OverrideNull(db.ExecScalar(CommandType.Text, "SELECT po.POKind FROM tPurchaseOrder po (nolock)
                INNER JOIN tPurchaseOrderDetail pod (nolock) ON pod.PurchaseOrderKey = po.PurchaseOrderKey
                WHERE po.CompanyKey = @CompanyKey AND po.PurchaseOrderKey = @PurchaseOrderKey AND pod.PurchaseOrderDetailKey = @PurchaseOrderDetailKey"), 0)

            ' The right is chosen from the stored kind, not from anything in the request.
            If Not hasTrafficRight(POKind) Then Return setResponseAccessDenied()

            db.RemoveParameters(False)

            ' Header fields are updated with the company key in the WHERE clause.
            db.ExecNonQuery(CommandType.Text, "UPDATE tPurchaseOrder
                SET Description = " & Description & ", SpecialInstructions = " & SpecialInstructions & ", DeliveryInstructions = " & DeliveryInstructions _
                & " WHERE CompanyKey = " & companyKey.ToString & " AND PurchaseOrderKey = " & POKey.ToString, True)

            ' The detail is matched on both the header key and the detail key.
            db.ExecNonQuery(CommandType.Text, "UPDATE tPurchaseOrderDetail
                SET ShortDescription = " & ShortDescription & ", LongDescription = " & LongDescription _
                 & " , MaterialsSent = " & MaterialsSent & ", MaterialsSentDate = " & MaterialsSentDate _
                & " WHERE PurchaseOrderKey = " & POKey.ToString & " AND PurchaseOrderDetailKey = " & PODKey.ToString, True)

            ''Update tPurchaseOrder's MaterialsSent status if tpurchaseOrderDetail's materials sent flag is updated.
            db.RemoveParameters(False)
            db.AddParameter("purchaseOrderKey", POKey.ToString, 0, 0)

            ' Counts this order's lines still marked unsent after the update above.
            sqlCheckTable = "SELECT count(*) from tPurchaseOrderDetail WHERE PurchaseOrderKey = @purchaseOrderKey AND  MaterialsSent = 0"
            dueDateCount = db.ExecScalar(CommandType.Text, sqlCheckTable)

            ' When no line is left unsent the header is flagged as sent. For example, if the last
            ' of three lines is saved as sent, the count is 0 and the header gets MaterialsSent =
            ' 1. This method only ever sets the header flag; it never clears it.
            If dueDateCount = 0 Then
                db.RemoveParameters(False)
                db.AddParameter("purchaseOrderKey", POKey.ToString, 0, 0)
                db.AddParameter("@CompanyKey", companyKey, 0, 0)
                db.ExecNonQuery(CommandType.Text, "UPDATE tPurchaseOrder SET MaterialsSent = 1 WHERE CompanyKey = @CompanyKey AND PurchaseOrderKey = @purchaseOrderKey", True)
            End If

            Dim Description2 As String = ""
            Dim entitySubject As String = ""
            ' The subject text depends on the stored kind: 1 gives "Insertion Order " and 2 gives
            ' "Broadcast Order ". The log description stays blank when the request has no order
            ' number.
            If POKind = 1 Then entitySubject = "Insertion Order "
            If POKind = 2 Then entitySubject = "Broadcast Order "
            If OverrideBlank(order("PurchaseOrderNumber"), "") <> "" Then
                Description2 = entitySubject & order("PurchaseOrderNumber") & " was updated"
            End If

            LogEvent(companyKey, userKey, entitySubject, POKey, "Updated", HeaderProjectKey, Description2, OverrideBlank(order("PurchaseOrderNumber")), OverrideBlank(order("VendorID")), 0)

            'Handle Custom Fields
            If columnsParam.IndexOf("CF_") > -1 Then
                ' Custom fields are saved only when the requested columns include a "CF_" column.
                CustomFieldChangedFlag = True
            End If

            If CustomFieldChangedFlag = True Then
                Dim cfm As New CFManager

                Dim FieldSetKey As Long = cfm.getFieldSetKey("PO_Detail", companyKey, 0)
                ' Loads the existing values for the line's CustomFieldKey, or for 0 when the line
                ' has none.
                Dim CustomField As ASObject = cfm.loadCF(FieldSetKey, OverrideNull(order("CustomFieldKey"), 0), False, CInt(userKey), "", False, 0)

                ' The key returned by the update is sent back as CustomFieldKey.
                data("CustomFieldKey") = cfm.updateMergedCustomFields(CustomField, "PO_Detail", order, userKey, columnsParam, "PO_Detail")
            End If

            ' Runs last, after all header, line and custom-field writes.
            POUpdatedRTN(POKey, POKind)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Marks the materials as sent for a set of orders and their unsent lines. Afterwards it
        ''' logs each order once and calls POUpdatedRTN for it.
        ''' </summary>
        Public Function setMaterialsSent(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim purchaseOrderKeysList As New List(Of String)
            ' Keys arrive as one comma-separated string.
            Dim purchaseOrderKeysStr As String = OverrideBlank(parms("PurchaseOrderKeys"), "").ToString()
            Dim purchaseOrderKeysArr() As String = purchaseOrderKeysStr.Split(","c)
            Dim parsed As Integer
            For Each k As String In purchaseOrderKeysArr
                ' Only entries that parse as positive integers are kept. For example, "12, x, -3,
                ' 7" keeps 12 and 7, so the IN list built below holds only digits and commas.
                If Integer.TryParse(k.Trim(), parsed) AndAlso parsed > 0 Then
                    purchaseOrderKeysList.Add(parsed.ToString())
                End If
            Next
            ' With no usable keys, the response is returned without touching the database.
            If purchaseOrderKeysList.Count = 0 Then
                Return setResponse()
            Else
                db.RemoveParameters(False)
                db.AddParameter("@CompanyKey", companyKey, 0, 0)
                ' Keys that do not belong to this company return no row. They are dropped from
                ' everything that follows.
                Dim results As DataTable = db.ExecuteDataTable(CommandType.Text, "SELECT PurchaseOrderKey, POKind FROM tPurchaseOrder (nolock) WHERE CompanyKey = @CompanyKey AND PurchaseOrderKey IN (" & String.Join(",", purchaseOrderKeysList) & ")")

                Dim pokLookup As New Dictionary(Of Long, Integer)
                'Validate purchase order keys and right of each type
                For Each row As DataRow In results.Rows
                    ' A null kind becomes 0, which hasTrafficRight refuses.
                    Dim rowKind As Integer = OverrideNull(row("POKind"), 0L)
                    ' One order of a kind the user may not edit refuses the whole request, before
                    ' any update runs.
                    If Not hasTrafficRight(rowKind) Then Return setResponseAccessDenied()
                    pokLookup(row("PurchaseOrderKey")) = rowKind
                Next

                ' Returns without updating when none of the keys matched this company.
                If pokLookup.Count = 0 Then Return setResponse()

                ' The IN list is rebuilt from the verified keys only.
                Dim purchaseOrderKeysJoined As String = String.Join(",", pokLookup.Keys)

                'Now that we are authorized, update the orders
                Dim sqlSetHeaderToSent As String = "UPDATE tPurchaseOrder SET MaterialsSent = 1 WHERE CompanyKey = @CompanyKey AND PurchaseOrderKey IN (" & purchaseOrderKeysJoined & ")"
                'Set Header material sent to sent for those header whose detail material sent was updated.
                db.RemoveParameters(False)
                db.AddParameter("@CompanyKey", companyKey, 0, 0)
                ' Headers are flagged as sent for every verified order, with the company key also
                ' in the WHERE clause.
                db.ExecNonQuery(CommandType.Text, sqlSetHeaderToSent, True)

                'Set detail to sent if that's the current status
                Dim sqlSetDetailToSent As String = " UPDATE tPurchaseOrderDetail " &
                        " SET MaterialsSent = 1, MaterialsSentDate = convert(varchar, getdate(), 23) " &
                        "WHERE PurchaseOrderKey IN (" & purchaseOrderKeysJoined & ")" &
                        " AND isnull(MaterialsSent,0) = 0 " &
                        " AND isnull(MaterialsSentDate,'') = '1900-01-01 00:00:00'"
                db.RemoveParameters(False)
                ' Only lines still unsent and matching the date test are updated. They get today's
                ' date in style 23 (yyyy-mm-dd).
                db.ExecNonQuery(CommandType.Text, sqlSetDetailToSent, True)

                ' SelectedOrders supplies the order number, vendor and project used for logging.
                ' Rows whose key was not verified are skipped.
                Dim selectedOrders As Array = parms("SelectedOrders")
                Dim description As String = ""
                Dim entitySubject As String = ""
                Dim currentOrderKey As Long = 0
                Dim pok As Long
                For Each rowASObject As ASObject In selectedOrders
                    Dim purchaseOrderKey As Long = OverrideBlank(rowASObject("PurchaseOrderKey"), 0, "")
                    If Not pokLookup.ContainsKey(purchaseOrderKey) Then Continue For

                    pok = pokLookup(purchaseOrderKey)
                    If pok = PurchaseOrder.POKind.InsertionOrder Then
                        entitySubject = "Insertion Order "
                    End If
                    If pok = PurchaseOrder.POKind.BroadcastOrder Then
                        entitySubject = "Broadcast Order "
                    End If
                    If OverrideBlank(rowASObject("PurchaseOrderNumber"), "") <> "" Then
                        description = entitySubject & rowASObject("PurchaseOrderNumber") & " was updated"
                    End If
                    ' Logging happens only when the key differs from the previous row. Rows 5, 5,
                    ' 8 log order 5 and order 8 once each, but 5, 8, 5 logs order 5 twice.
                    If currentOrderKey <> OverrideBlank(rowASObject("PurchaseOrderKey"), 0, "") Then
                        LogEvent(companyKey, userKey, entitySubject, OverrideBlank(rowASObject("PurchaseOrderKey"), 0, ""), "Updated", OverrideBlank(rowASObject("HeaderProjectKey"), 0, ""), description, OverrideBlank(rowASObject("PurchaseOrderNumber")), OverrideBlank(rowASObject("VendorID")), 0)
                        POUpdatedRTN(OverrideBlank(rowASObject("PurchaseOrderKey"), 0, ""), pok)
                        currentOrderKey = OverrideBlank(rowASObject("PurchaseOrderKey"), 0, "")
                    End If
                Next

                Return setResponse()
            End If
        End Function

        ''' <summary>
        ''' Maps an order kind to its right. Any other kind, including 0, gives False.
        ''' </summary>
        Private Function hasTrafficRight(poKind As Integer) As Boolean
            Select Case poKind
                Case PurchaseOrder.POKind.InsertionOrder : Return hasRight("media_editio", True)
                Case PurchaseOrder.POKind.BroadcastOrder : Return hasRight("media_editbc", True)
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Passes the session company and user to the shared PurchaseOrder routine. isDeleted
        ''' defaults to False for the update paths in this class.
        ''' </summary>
        Private Sub POUpdatedRTN(POKey As Long, poKind As PurchaseOrder.POKind, Optional isDeleted As Boolean = False)
            PurchaseOrder.POUpdatedRTN(companyKey, userKey, POKey, poKind, isDeleted)
        End Sub

    End Class
End Namespace
