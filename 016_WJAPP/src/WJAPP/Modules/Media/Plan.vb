' Serves remote requests that read and edit media plans, together with their vendor lines, detail
' lines, vouchers and voucher detail lines, and that release detail lines into orders or vouchers.
' Most public entry points follow one sequence: initRequest, which returns the raw response on
' failure, then checkAccess, then packageSetup when the client has not loaded setup yet, then
' stored procedure calls on the shared db object, whose results go into data and out through
' setResponse. Batch edits wrap the request in a DataManager, authorize every line with
' canEditLines, and hand per-line insert, update and delete routines to updateDM. Release, voucher
' creation and the bulk plan save stage rows in worker or temp tables under a key, then call a
' procedure that reads them. updateData sets the bImport flag, which switches updateDetailLine to
' its import variant; prepImport and validateData check import rows through IValidation.
Imports GALTEVIO.Framework.RemoteObjectHandler
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Media
''' <summary>
''' Request data arrives as ASObject maps and parameter arrays. Errors are collected through
''' appendError rather than thrown, so later steps can test errorsExist and the client receives
''' every message in one response.
''' </summary>
Public Class Plan
    Inherits RemoteObjectHandler
    Implements IValidation

    ''' <summary>
    ''' Starts False and is set to True only by updateData, and nothing sets it back. Any
    ''' updateDetailLine call made by this instance after that point sends the extra key and ID
    ''' parameters, uses the API procedure, and keys its errors by ChildGridKey.
    ''' </summary>
    Private bImport As Boolean = False
    Sub New()
        MyBase.New()
    End Sub
    Sub New(companyKey As Integer, userKey As Integer)
        MyBase.New(companyKey, userKey)
    End Sub


    ''' <summary>
    ''' Returns only the setup package, with no plan rows. The CLIENT check uses key 0 and the
    ''' media_editplan right, so it asks whether the user may edit plans at all rather than whether
    ''' they may edit one plan.
    ''' </summary>
    Function initPlans(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response


        If Not checkAccess("CLIENT", 0, "media_editplan") Then Return setResponseAccessDenied()


        If Not loaded() = True Then
            ' The lists are passed exactly as written. getPlan adds useActivities to the first
            ' list, while getDetails and getVoucher pass mediaPlanDetails as the last name instead
            ' of productionCampDash. packageSetup runs only when loaded() is not True, so a client
            ' that already holds setup skips this work.
            packageSetup(data, , "adminCreateProject,adminUserSettings,prjEditCampaign,prjViewCampaign,media_editplan", "projectSetup,UseGLCompany,RequireGLCompany,UseItems,RequireItems", "productionCampDash")
        End If

        Return setResponse()

    End Function


    ''' <summary>
    ''' Prepares the form for a new plan. It applies the same CLIENT-level gate as initPlans, then
    ''' returns a blank plan that carries only default values.
    ''' </summary>
    Function loadAddPlan(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        If Not checkAccess("CLIENT", 0, "media_editplan") Then Return setResponseAccessDenied()

        If Not loaded() = True Then
            ' Unlike initPlans, this call passes an empty string as the second argument instead of
            ' leaving it out.
            packageSetup(data, "", "adminCreateProject,adminUserSettings,prjEditCampaign,prjViewCampaign,media_editplan", "projectSetup,UseGLCompany,RequireGLCompany,UseItems,RequireItems", "productionCampDash")
        End If

        'default values
        Dim plan As New ASObject
        ' New plans start active, with POKind 1, which getOrderType renders as "Insertion Order".
        plan("Active") = 1
        plan("POKind") = 1
        data.Add("plan", plan)


        Return setResponse()

    End Function

    ''' <summary>
    ''' Lists every plan of the session's company and sends no setup package. Access is checked only
    ''' at CLIENT level, because no single plan key is involved.
    ''' </summary>
    Function getPlans(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response


        If Not checkAccess("CLIENT", 0, "media_editplan") Then Return setResponseAccessDenied()


        ' Every method builds its own parameter list on the shared db object, so leftovers from an
        ' earlier call must be cleared first. Without this, an earlier call's parameters would
        ' also be sent to this procedure.
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        dt = db.ExecuteDataTable("sptMediaPlanGetList")
        ' addTable places the table under "plans" in the response. Other methods instead call
        ' data.Add directly.
        addTable(dt, "plans")

        Return setResponse()
    End Function


    ''' <summary>
    ''' Loads one plan for editing, along with the plan's vendor lines. The access check runs on the
    ''' plan key itself.
    ''' </summary>
    Function getPlan(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        ' A missing or blank MediaPlanKey becomes 0, which is then handed to checkAccess and to
        ' the procedures as is.
        Dim mediaPlanKey As Long = OverrideBlank(parms("MediaPlanKey"), 0)

        If Not checkAccess("tMediaPlan", mediaPlanKey, "media_editplan") Then Return setResponseAccessDenied()

        If Not loaded() = True Then
            packageSetup(data, , "adminCreateProject,adminUserSettings,prjEditCampaign,prjViewCampaign,media_editplan,useActivities", "projectSetup,UseGLCompany,RequireGLCompany,UseItems,RequireItems", "productionCampDash")
        End If

        db.RemoveParameters()
        db.AddParameter("@MediaPlanKey", mediaPlanKey)
        Dim plan As New ASObject
        plan = db.ExecuteASObject("sptMediaPlanGet")
        data.Add("plan", plan)
        ' History is logged only when sptMediaPlanGet returned a row, and a blank PlanID is logged
        ' as an empty string.
        If db.Populated Then
            f.logAppHistory(companyKey, userKey, "Media", "media.plan.edit", mediaPlanKey, OverrideBlank(plan("PlanID"), ""), , "i-media")
        End If
        'this is use for the layout have a totall 
        Dim dt1 As DataTable = db.ExecuteDataTable("sptMediaPlanVendorGetList")
        ' sptMediaPlanVendorGetList runs without a RemoveParameters call after sptMediaPlanGet, so
        ' it receives the same @MediaPlanKey value. The vendor table is added to data alongside
        ' the plan.
        data.Add("vendors", dt1)

        Return setResponse()
    End Function
    ''' <summary>
    ''' Plain lookup by key, for callers that are not remote requests. No initRequest or access
    ''' check runs here, and the procedure's object is returned directly instead of a response.
    ''' </summary>
    Function getPlan(ByVal mediaPlanKey As Long) As ASObject

        db.RemoveParameters()
        db.AddParameter("@MediaPlanKey", mediaPlanKey)
        Return db.ExecuteASObject("sptMediaPlanGet")

    End Function

    ''' <summary>
    ''' Loads one vendor line with its detail lines and vouchers, and authorizes against the vendor
    ''' line key.
    ''' </summary>
    Function getDetails(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim mediaPlanVendorKey As Long = OverrideBlank(parms("MediaPlanVendorKey"), 0)

        If Not checkAccess("tMediaPlanVendor", mediaPlanVendorKey, "media_editplan") Then Return setResponseAccessDenied()

        If Not loaded() = True Then
            packageSetup(data, , "adminCreateProject,adminUserSettings,prjEditCampaign,prjViewCampaign,media_editplan", "projectSetup,UseGLCompany,RequireGLCompany,UseItems,RequireItems", "mediaPlanDetails")
        End If


        db.RemoveParameters()
        db.AddParameter("@MediaPlanVendorKey", mediaPlanVendorKey)
        Dim mediaPlanVendor As New ASObject
        mediaPlanVendor = db.ExecuteASObject("sptMediaPlanVendorGet")
        data.Add("vendor", mediaPlanVendor)

        ' The detail and voucher lists reuse the @MediaPlanVendorKey parameter that is still set
        ' from sptMediaPlanVendorGet, since nothing clears it between the three calls.
        Dim dt As DataTable = db.ExecuteDataTable("sptMediaPlanDetailGetList")
        data.Add("details", dt)

        Dim vouchers As DataTable = db.ExecuteDataTable("sptMediaPlanVendorGetVoucherList")
        data.Add("vouchers", vouchers)

        Return setResponse()
    End Function

    Function getVoucher(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim mediaPlanVoucherKey As Long = OverrideBlank(parms("MediaPlanVoucherKey"), 0)

        If Not checkAccess("tMediaPlanVoucher", mediaPlanVoucherKey, "media_editplan") Then Return setResponseAccessDenied()

        If Not loaded() = True Then
            packageSetup(data, , "adminCreateProject,adminUserSettings,prjEditCampaign,prjViewCampaign,media_editplan", "projectSetup,UseGLCompany,RequireGLCompany,UseItems,RequireItems", "mediaPlanDetails")
        End If


        db.RemoveParameters()
        db.AddParameter("@MediaPlanVoucherKey", mediaPlanVoucherKey)
        Dim mediaPlanVoucher As New ASObject
        mediaPlanVoucher = db.ExecuteASObject("sptMediaPlanVoucherGet")
        data.Add("voucher", mediaPlanVoucher)

        Dim dt As DataTable = db.ExecuteDataTable("sptMediaPlanVoucherGetDetails")
        data.Add("details", dt)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists detail lines open for release across the session's company. The setup package here
    ''' adds FirstMonth to the second list.
    ''' </summary>
    Function getOpenDetails(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        If Not loaded() = True Then
            packageSetup(data, , "adminCreateProject,adminUserSettings,prjEditCampaign,prjViewCampaign,media_editplan", "projectSetup,UseGLCompany,RequireGLCompany,UseItems,RequireItems,FirstMonth", "mediaPlanDetails")
        End If

        ' The options object has to be present, because each later lookup indexes into it.
        Dim options As ASObject = parms("options")

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        ' Each date is added only when it is non-blank, and it is sent as the client's text
        ' without parsing. If a date is left out, the procedure runs without that parameter.
        If OverrideBlank(options("StartDate"), "").Length > 0 Then
            db.AddParameter("@StartDate", OverrideBlank(options("StartDate"), ""))
        End If
        If OverrideBlank(options("EndDate"), "").Length > 0 Then
            db.AddParameter("@EndDate", OverrideBlank(options("EndDate"), ""))
        End If
        Dim dt As DataTable = db.ExecuteDataTable("sptMediaPlanDetailGetReleaseList")

        data.Add("details", dt)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Lists detail lines of one plan that a voucher can be applied to. The result can be narrowed
    ''' by vendor and by an optional date range.
    ''' </summary>
    Function getDetailsToApply(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim options As ASObject = parms("options")
        ' A missing VendorKey is sent as 0 rather than being left out, unlike the optional dates.
        Dim vendorKey As Long = OverrideBlank(options("VendorKey"), 0)
        Dim mediaPlanKey As Long = OverrideBlank(options("MediaPlanKey"), 0)

        ' A plan key of 0 or less is refused before checkAccess runs, so a request without a plan
        ' never reaches the procedure.
        If mediaPlanKey <= 0 OrElse Not checkAccess("tMediaPlan", mediaPlanKey, "media_editplan") Then Return setResponseAccessDenied()

        If Not loaded() = True Then
            packageSetup(data, , "adminCreateProject,adminUserSettings,prjEditCampaign,prjViewCampaign,media_editplan", "projectSetup,UseGLCompany,RequireGLCompany,UseItems,RequireItems,FirstMonth", "mediaPlanDetails")
        End If

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@MediaPlanKey", mediaPlanKey)
        db.AddParameter("@VendorKey", vendorKey)
        If OverrideBlank(options("StartDate"), "").Length > 0 Then
            db.AddParameter("@StartDate", OverrideBlank(options("StartDate"), ""))
        End If
        If OverrideBlank(options("EndDate"), "").Length > 0 Then
            db.AddParameter("@EndDate", OverrideBlank(options("EndDate"), ""))
        End If

        Dim dt As DataTable = db.ExecuteDataTable("sptMediaPlanDetailGetApplyList")
        data.Add("details", dt)

        Return setResponse()

    End Function

    Function getMediaPlanVendor(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim mediaPlanVendorKey As Long = OverrideBlank(parms("MediaPlanVendorKey"), 0)

        If Not checkAccess("tMediaPlanVendor", mediaPlanVendorKey, "media_editplan") Then Return setResponseAccessDenied()

        db.RemoveParameters()
        db.AddParameter("@MediaPlanVendorKey", mediaPlanVendorKey)
        db.AddParameter("@IncludeNetGrossCounts", 1)
        Dim mediaPlanVendor As New ASObject
        mediaPlanVendor = db.ExecuteASObject("sptMediaPlanVendorGet")

        data.Add("vendor", mediaPlanVendor)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the change history of one detail line, with its DateAdded values converted to the
    ''' user's local time.
    ''' </summary>
    Function getDetailHistory(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim mediaPlanDetailKey As Long = OverrideBlank(parms("MediaPlanDetailKey"), 0)

        If Not checkAccess("tMediaPlanDetail", mediaPlanDetailKey, "media_editplan") Then Return setResponseAccessDenied()

        db.RemoveParameters()

        ' Typed as SQL int, so the Long key must fit in 32 bits.
        db.AddParameter("@MediaPlanDetailKey", SqlDbType.Int, 16, mediaPlanDetailKey)

        Dim dt As DataTable = db.ExecuteDataTable("sptMediaPlanDetailHistoryGetList")

        ' A fresh DBSession is loaded for the current user to read their TimeZoneIndex.
        ' TableToLocalTime then rewrites the DateAdded column of dt before the table is sent.
        Dim userSession As New DBSession
        userSession.LoadUser(Me.userKey)
        TableToLocalTime(dt, "DateAdded", userSession.TimeZoneIndex)

        data.Add("details", dt)

        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Same pattern as getDetailHistory, but for voucher detail lines, authorized on
    ''' tMediaPlanVoucherDtl.
    ''' </summary>
    Function getVoucherDetailHistory(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim mediaPlanVoucherDetailKey As Long = OverrideBlank(parms("MediaPlanVoucherDetailKey"), 0)

        If Not checkAccess("tMediaPlanVoucherDtl", mediaPlanVoucherDetailKey, "media_editplan") Then Return setResponseAccessDenied()

        db.RemoveParameters()
        db.AddParameter("@MediaPlanVoucherDetailKey", SqlDbType.Int, 16, mediaPlanVoucherDetailKey)
        Dim dt As DataTable = db.ExecuteDataTable("sptMediaPlanVoucherDetailHistoryGetList")

        Dim userSession As New DBSession
        userSession.LoadUser(Me.userKey)
        TableToLocalTime(dt, "DateAdded", userSession.TimeZoneIndex)

        data.Add("details", dt)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves the plan header that the client sends under "plan". The procedure's return value is
    ''' either the saved key or a negative error code.
    ''' </summary>
    Function updatePlan(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim item As ASObject = parms("plan")

        If Not checkAccess("tMediaPlan", OverrideBlank(item("MediaPlanKey"), 0), "media_editplan") Then Return setResponseAccessDenied()

        Dim newKey As Long = 0
        db.RemoveParameters()
        ' Int and VarChar sizes are given explicitly for most fields. Description is passed
        ' untyped, and a blank one becomes an empty string rather than going through DBValue.
        db.AddParameter("@MediaPlanKey", SqlDbType.Int, 16, OverrideBlank(item("MediaPlanKey"), 0))
        db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        db.AddParameter("@ProjectKey", SqlDbType.Int, 16, OverrideBlank(item("ProjectKey"), 0))
        db.AddParameter("@PlanID", SqlDbType.VarChar, 50, DBValue(item("PlanID")))
        db.AddParameter("@EstimateLinkID", SqlDbType.VarChar, 50, DBValue(item("EstimateLinkID")))
        ' A missing Active flag defaults to 1, which matches the default loadAddPlan sends.
        db.AddParameter("@Active", SqlDbType.Int, 16, OverrideBlank(item("Active"), 1))
        db.AddParameter("@Description", OverrideBlank(item("Description"), ""))
        db.AddParameter("@PlanName", SqlDbType.VarChar, 50, DBValue(item("PlanName")))
        db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(item("CurrencyID")))


        db.ExecNonQuery("sptMediaPlanUpdate")

        ' For example, a return of 57 leaves newKey at 57, and a return of -1 adds the duplicate
        ' Plan ID message while newKey stays 0. Negative codes other than -1 and -2 add no message
        ' but still leave the key at 0.
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("The Plan ID already exists", "row")
                Case -2
                    appendError("The CurrencyID type can not be changed", "row")
            End Select
        Else
            newKey = db.ReturnValue
        End If

        ' The key is written both to data and straight onto response, so the client can read it
        ' from either place.
        data.Add("MediaPlanKey", newKey)
        response("MediaPlanKey") = newKey

        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes one plan after requiring a positive key and edit access.
    ''' </summary>
    Function deletePlan(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim mediaPlanKey As Long = OverrideBlank(parms("MediaPlanKey"), 0)
        If mediaPlanKey <= 0 OrElse Not checkAccess("tMediaPlan", mediaPlanKey, "media_editplan") Then Return setResponseAccessDenied()

        db.RemoveParameters()
        db.AddParameter("@MediaPlanKey", mediaPlanKey)
        db.ExecNonQuery("sptMediaPlanDelete")

        ' A return of -1 is reported with the code "-10" rather than as text. Any value other than
        ' -1 adds no error.
        Select Case db.ReturnValue
            Case -1
                appendError("-10", "row")
            Case 0
                'delete success
        End Select


        Return setResponse()
    End Function

    '
    'media plan vendor
    '
    Function updateVendor(ByVal request As ASObject) As ASObject

        ' Applies a batch of inserted, updated and deleted vendor lines that the client sends
        ' under "vendor".
        If Not initRequest(request, validateTicket:=True) Then Return response

        If Not checkAccess("CLIENT", 0, "media_editplan") Then Return setResponseAccessDenied()

        Dim dm As New DataManager(parms("vendor"))

        ' All lines are authorized before updateDM runs, so one line the user may not touch
        ' refuses the whole batch, and nothing is written.
        If Not canEditLines(dm, "MediaPlanVendorKey", "tMediaPlanVendor", "MediaPlanKey", "tMediaPlan") Then Return setResponseAccessDenied()

        ' The same routine handles both inserts and updates, and the batch is saved under the name
        ' "vendors". Whatever updateDM returns is sent back to the client as keyMap.
        response("keyMap") = updateDM(dm, "vendors", "MediaPlanVendorKey", AddressOf updateVendorLine, AddressOf updateVendorLine, AddressOf deleteVendorLine)

        Return setResponse()


    End Function


    ''' <summary>
    ''' Authorizes a batch in two passes. Inserted and updated lines must carry a positive parent
    ''' key that passes checkAccess on the parent entity. Updated and deleted lines must carry a
    ''' positive key of their own that passes checkAccess on the line entity. Inserted lines are not
    ''' checked by their own key. For example, an inserted vendor line with MediaPlanKey 0 makes
    ''' this return False, and so does a deleted line whose key is missing.
    ''' </summary>
    Private Function canEditLines(ByVal dm As DataManager, ByVal keyField As String, ByVal keyEntity As String, ByVal parentField As String, ByVal parentEntity As String) As Boolean

        ' A null array means the DataManager holds no lines of that kind, so it is skipped rather
        ' than failing.
        For Each a As Array In {dm.insertedItems, dm.updatedItems}
            If a Is Nothing Then Continue For
            For Each item As ASObject In a
                Dim pk As Long = OverrideBlank(item(parentField), 0)
                ' The right name passed here is a single space, not media_editplan, so only access
                ' to the entity row itself is asked for.
                If pk <= 0 OrElse Not checkAccess(parentEntity, pk, " ") Then Return False
            Next
        Next

        For Each a As Array In {dm.updatedItems, dm.deletedItems}
            If a Is Nothing Then Continue For
            For Each lineItem As ASObject In a
                Dim key As Long = OverrideBlank(lineItem(keyField), 0)
                If key <= 0 OrElse Not checkAccess(keyEntity, key, " ") Then Return False
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Sends one vendor line for insert or update. A key of 0 is passed as given, and the
    ''' procedure's return value goes back to updateDM.
    ''' </summary>
    Private Function updateVendorLine(ByVal item As ASObject) As Long
        Dim mediaPlanVendorKey As Long = OverrideBlank(item("MediaPlanVendorKey"), 0)

        db.RemoveParameters()
        db.AddParameter("@MediaPlanVendorKey", mediaPlanVendorKey)
        db.AddParameter("@MediaPlanKey", DBValue(OverrideBlank(item("MediaPlanKey"), 0)))
        db.AddParameter("@VendorID", DBValue(OverrideBlank(item("VendorID"), "")))
        db.AddParameter("@VendorKey", DBValue(OverrideBlank(item("VendorKey"), 0)))
        ' StationID and ItemLinkID are typed VarChar 50; the remaining parameters are passed
        ' untyped.
        db.AddParameter("@StationID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(item("StationID"), "")))
        db.AddParameter("@StationKey", DBValue(OverrideBlank(item("StationKey"), 0)))
        db.AddParameter("@ItemLinkID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(item("ItemLinkID"), "")))
        db.AddParameter("@ItemKey", DBValue(OverrideBlank(item("ItemKey"), 0)))
        db.ExecNonQuery("sptMediaPlanVendorUpdate")
        ' Codes -1 and -2 are reported as text codes against the line's key under the entity
        ' mediaplanVendor. Other negative values add no error but are still returned.
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-1", "row", OverrideBlank(item("MediaPlanVendorKey"), 0), "mediaplanVendor")
                Case -2
                    appendError("-2", "row", OverrideBlank(item("MediaPlanVendorKey"), 0), "mediaplanVendor")
            End Select
        End If

        Return db.ReturnValue
    End Function

    ''' <summary>
    ''' Deletes one vendor line; a return of -1 is reported as "-10" against that line's key.
    ''' </summary>
    Private Function deleteVendorLine(ByVal item As ASObject) As Long
        Dim mediaPlanVendorKey As Long = OverrideBlank(item("MediaPlanVendorKey"), 0)

        db.RemoveParameters()
        db.AddParameter("@MediaPlanVendorKey", mediaPlanVendorKey)
        db.ExecNonQuery("sptMediaPlanVendorDelete")

        Select Case db.ReturnValue
            Case -1
                appendError("-10", "row", mediaPlanVendorKey, "mediaplanVendor")
            Case 0
                'delete success
        End Select

        Return db.ReturnValue
    End Function

    'media plan detail
    Function updateDetail(ByVal request As ASObject) As ASObject

        ' Same flow as updateVendor, except that the parent of each detail line is its vendor line
        ' rather than the plan.
        If Not initRequest(request, validateTicket:=True) Then Return response

        If Not checkAccess("CLIENT", 0, "media_editplan") Then Return setResponseAccessDenied()

        Dim dm As New DataManager(parms("detail"))

        If Not canEditLines(dm, "MediaPlanDetailKey", "tMediaPlanDetail", "MediaPlanVendorKey", "tMediaPlanVendor") Then Return setResponseAccessDenied()

        response("keyMap") = updateDM(dm, "detail", "MediaPlanDetailKey", AddressOf updateDetailLine, AddressOf updateDetailLine, AddressOf deleteDetailLine)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves one detail line. When bImport is False it calls sptMediaPlanDetailUpdate with the
    ''' line's own and vendor keys. When bImport is True it also sends plan, vendor, station and
    ''' item keys and IDs, and calls sptMediaPlanDetailUpdateAPI instead. updateData reaches this
    ''' routine through updateDM on its line-by-line path.
    ''' </summary>
    Private Function updateDetailLine(ByVal item As ASObject) As Long


        Dim mediaPlanDetailKey As Long = OverrideBlank(item("MediaPlanDetailKey"), 0)

        db.RemoveParameters()
        db.AddParameter("@MediaPlanDetailKey", mediaPlanDetailKey)
        db.AddParameter("@MediaPlanVendorKey", DBValue(OverrideBlank(item("MediaPlanVendorKey"), 0)))
        ' In import mode, these keys are sent because a line being imported can name its plan,
        ' vendor, station and item directly, rather than through an existing vendor line.
        If bImport Then
            db.AddParameter("@MediaPlanKey", DBValue(OverrideBlank(item("MediaPlanKey"), 0)))
            db.AddParameter("@VendorKey", DBValue(OverrideBlank(item("VendorKey"), 0)))
            db.AddParameter("@StationKey", DBValue(OverrideBlank(item("StationKey"), 0)))
            db.AddParameter("@ItemKey", DBValue(OverrideBlank(item("ItemKey"), 0)))
        End If
        db.AddParameter("@SpotLinkID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(item("SpotLinkID"), "")))
        db.AddParameter("@StartDate", DBValue(item("StartDate")))
        db.AddParameter("@EndDate", DBValue(item("EndDate")))
        db.AddParameter("@Description", DBValue(item("Description")))
        db.AddParameter("@OrderDays", DBValue(item("OrderDays")))
        db.AddParameter("@OrderTime", DBValue(item("OrderTime")))
        db.AddParameter("@OrderLength", DBValue(item("OrderLength")))
        db.AddParameter("@Date1", DBValue(item("Date1")))
        db.AddParameter("@Date2", DBValue(item("Date2")))
        ' Missing numbers default to 0.0. Cost, Gross and AmountToBill use the four-argument
        ' OverrideBlank form with 2 as the last argument, the same form createVoucher uses for
        ' AmountToApply, while Quantity, UnitCost and Markup do not.
        db.AddParameter("@Quantity", OverrideBlank(item("Quantity"), 0.0R))
        db.AddParameter("@UnitCost", OverrideBlank(item("UnitCost"), 0.0R))
        db.AddParameter("@Cost", OverrideBlank(item("Cost"), 0.0R, "", 2))
        db.AddParameter("@Markup", OverrideBlank(item("Markup"), 0.0R))
        db.AddParameter("@Gross", OverrideBlank(item("Gross"), 0.0R, "", 2))
        db.AddParameter("@AmountToBill", OverrideBlank(item("AmountToBill"), 0.0R, "", 2))
        db.AddParameter("@Status", DBValue(item("Status")))
        db.AddParameter("@LineNumber", DBValue(item("LineNumber")))
        db.AddParameter("@OrderLinkID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(item("OrderLinkID"), "")))

        If bImport Then
            db.AddParameter("@VendorID", DBValue(OverrideBlank(item("VendorID"), "")))
            db.AddParameter("@ItemID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(item("ItemID"), "")))
            db.AddParameter("@StationID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(item("StationID"), "")))
            db.ExecNonQuery("sptMediaPlanDetailUpdateAPI")
        Else
            db.ExecNonQuery("sptMediaPlanDetailUpdate")
        End If


        ' In normal mode, -1 is passed through as a code, and any other negative value becomes a
        ' message carrying the number. For example, -7 becomes "Error -7 while updating the
        ' record". Errors are filed against the line's MediaPlanDetailKey.
        If Not bImport Then
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("-1", "row", OverrideBlank(item("MediaPlanDetailKey"), 0), "mediaplanDetail")
                    Case Else
                        appendError("Error " & db.ReturnValue & " while updating the record", "row", OverrideBlank(item("MediaPlanDetailKey"), 0), "mediaplanDetail")
                End Select
            End If
        Else
            ' In import mode, errors are filed against the client's ChildGridKey with the entity
            ' mediaplanDetailAPI, because an imported line may not have a key yet. updateData
            ' checks for this entity when it regroups errors for the import response. Only -1,
            ' -201, -102 and -101 are passed through as bare codes.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("-1", "row", OverrideBlank(item("ChildGridKey"), ""), "mediaplanDetailAPI")
                    Case -201
                        appendError("-201", "row", OverrideBlank(item("ChildGridKey"), ""), "mediaplanDetailAPI")
                    Case -102
                        appendError("-102", "row", OverrideBlank(item("ChildGridKey"), ""), "mediaplanDetailAPI")
                    Case -101
                        appendError("-101", "row", OverrideBlank(item("ChildGridKey"), ""), "mediaplanDetailAPI")
                    Case Else
                        appendError("Error " & db.ReturnValue & " while updating the record", "row", OverrideBlank(item("ChildGridKey"), ""), "mediaplanDetailAPI")
                End Select
            End If
        End If
        ' Returned to updateDM as the result for this line.
        Return db.ReturnValue


    End Function

    ''' <summary>
    ''' Deletes one detail line. A return of -1 is reported as "-10", a return of -2 as "-11", and 0
    ''' adds nothing.
    ''' </summary>
    Private Function deleteDetailLine(ByVal item As ASObject)

        Dim mediaPlanDetailKey As Long = OverrideBlank(item("MediaPlanDetailKey"), 0)

        db.RemoveParameters()
        db.AddParameter("@MediaPlanDetailKey", mediaPlanDetailKey)
        db.ExecNonQuery("sptMediaPlanDetailDelete")

        Select Case db.ReturnValue
            Case -1
                appendError("-10", "row", mediaPlanDetailKey, "mediaplanDetail")
            Case -2
                appendError("-11", "row", mediaPlanDetailKey, "mediaplanDetail")
            Case 0
                'delete success
        End Select

    End Function

    '
    'media plan voucher
    '
    Function updateVoucher(ByVal request As ASObject) As ASObject

        ' Applies a batch of vouchers that the client sends under "voucher"; each voucher's parent
        ' is its plan.
        If Not initRequest(request, validateTicket:=True) Then Return response

        If Not checkAccess("CLIENT", 0, "media_editplan") Then Return setResponseAccessDenied()

        Dim dm As New DataManager(parms("voucher"))

        If Not canEditLines(dm, "MediaPlanVoucherKey", "tMediaPlanVoucher", "MediaPlanKey", "tMediaPlan") Then Return setResponseAccessDenied()

        response("keyMap") = updateDM(dm, "vouchers", "MediaPlanVoucherKey", AddressOf updateVoucherLine, AddressOf updateVoucherLine, AddressOf deleteVoucherLine)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Sends one voucher for insert or update. CompanyKey comes from the session, not from the
    ''' line, so a client cannot choose another company here.
    ''' </summary>
    Private Function updateVoucherLine(ByVal item As ASObject) As Long
        Dim mediaPlanVoucherKey As Long = OverrideBlank(item("MediaPlanVoucherKey"), 0)

        db.RemoveParameters()
        db.AddParameter("@MediaPlanVoucherKey", mediaPlanVoucherKey)
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@VendorKey", DBValue(item("VendorKey")))
        db.AddParameter("@MediaCompanyKey", DBValue(item("MediaCompanyKey")))
        db.AddParameter("@MediaPlanKey", DBValue(item("MediaPlanKey")))
        db.AddParameter("@InvoiceNumber", DBValue(item("InvoiceNumber")))
        db.AddParameter("@InvoiceDate", DBValue(item("InvoiceDate")))
        db.AddParameter("@PostingDate", DBValue(item("PostingDate")))
        db.AddParameter("@LinkID", DBValue(item("LinkID")))
        ' A missing BottomLineInvoice flag is sent as 0; the other fields go through DBValue as
        ' given.
        db.AddParameter("@BottomLineInvoice", OverrideBlank(item("BottomLineInvoice"), 0))
        db.AddParameter("@CurrencyID", DBValue(item("CurrencyID")))

        db.ExecNonQuery("sptMediaPlanVoucherUpdate")

        ' Each of the codes -1 to -4 is passed back as the same text code against the voucher key.
        ' Other values add nothing.
        Select Case db.ReturnValue
            Case -1
                appendError("-1", "row", OverrideBlank(item("MediaPlanVoucherKey"), 0), "mediaplanVoucher")
            Case -2
                appendError("-2", "row", OverrideBlank(item("MediaPlanVoucherKey"), 0), "mediaplanVoucher")
            Case -3
                appendError("-3", "row", OverrideBlank(item("MediaPlanVoucherKey"), 0), "mediaplanVoucher")
            Case -4
                appendError("-4", "row", OverrideBlank(item("MediaPlanVoucherKey"), 0), "mediaplanVoucher")
        End Select

        Return db.ReturnValue
    End Function

    ''' <summary>
    ''' Deletes one voucher; a return of -1 is reported as "-10" against that voucher's key.
    ''' </summary>
    Private Function deleteVoucherLine(ByVal item As ASObject) As Long
        Dim mediaPlanVoucherKey As Long = OverrideBlank(item("MediaPlanVoucherKey"), 0)

        db.RemoveParameters()
        db.AddParameter("@MediaPlanVoucherKey", mediaPlanVoucherKey)
        db.ExecNonQuery("sptMediaPlanVoucherDelete")

        Select Case db.ReturnValue
            Case -1
                appendError("-10", "row", mediaPlanVoucherKey, "mediaplanVoucher")
            Case 0
                'delete success
        End Select

        Return db.ReturnValue
    End Function

    '
    'media plan voucher detail
    '
    Function updateVoucherDetail(ByVal request As ASObject) As ASObject

        ' Applies a batch of voucher detail lines, whose parent is their voucher.
        If Not initRequest(request, validateTicket:=True) Then Return response

        If Not checkAccess("CLIENT", 0, "media_editplan") Then Return setResponseAccessDenied()

        Dim dm As New DataManager(parms("detail"))

        If Not canEditLines(dm, "MediaPlanVoucherDetailKey", "tMediaPlanVoucherDtl", "MediaPlanVoucherKey", "tMediaPlanVoucher") Then Return setResponseAccessDenied()


        ' A second check covers inserted and updated lines that point at a plan detail line: that
        ' detail line must also pass checkAccess. A key of 0 or less is let through here, because
        ' such a line is not tied to any detail line.
        For Each a As Array In {dm.insertedItems, dm.updatedItems}
            If a Is Nothing Then Continue For
            For Each vdItem As ASObject In a
                Dim pmdk As Long = OverrideBlank(vdItem("MediaPlanDetailKey"), 0)
                If pmdk > 0 AndAlso Not checkAccess("tMediaPlanDetail", pmdk, " ") Then Return setResponseAccessDenied()
            Next
        Next

        response("keyMap") = updateDM(dm, "details", "MediaPlanVoucherDetailKey", AddressOf updateVoucherDetailLine, AddressOf updateVoucherDetailLine, AddressOf deleteVoucherDetailLine)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves one voucher detail line and returns the procedure's value. If the call throws, the
    ''' exception message becomes the line's error, and the routine returns 0, the default value of
    ''' _Return.
    ''' </summary>
    Private Function updateVoucherDetailLine(ByVal item As ASObject) As Long


        Dim _Return As Long
        Dim mpvdKey As Long = OverrideBlank(item("MediaPlanVoucherDetailKey"), 0)
        Try

            db.RemoveParameters()
            db.AddParameter("@MediaPlanVoucherDetailKey", mpvdKey)
            db.AddParameter("@MediaPlanVoucherKey", OverrideBlank(item("MediaPlanVoucherKey"), 0))
            db.AddParameter("@MediaPlanDetailKey", OverrideBlank(item("MediaPlanDetailKey"), 0))

            db.AddParameter("@CompanyKey", companyKey)
            ' The session's UserKey is passed along with the company, which the other line
            ' routines do not do.
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@SpotLinkID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(item("SpotLinkID"), "")))
            db.AddParameter("@LinkID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(item("LinkID"), "")))
            db.AddParameter("@Cost", OverrideBlank(item("Cost"), 0.0R, "", 2))
            db.AddParameter("@LastVoucher", OverrideBlank(item("LastVoucher"), 0))

            db.ExecNonQuery("sptMediaPlanVoucherDetailUpdate")
            _Return = db.ReturnValue
            ' Every negative return is reported as the same code "-1", whatever its value.
            If _Return < 0 Then
                appendError("-1", "row", OverrideBlank(item("MediaPlanVoucherDetailKey"), 0), "mediaplanVoucherDetail")
            End If
        Catch ex As Exception
            appendError(ex.Message, "row", OverrideBlank(item("MediaPlanVoucherDetailKey"), 0), "mediaplanVoucherDetail")
        End Try

        Return _Return

    End Function

    ''' <summary>
    ''' Deletes one voucher detail line; a return of -1 is reported as "-10".
    ''' </summary>
    Private Function deleteVoucherDetailLine(ByVal item As ASObject) As Long
        Dim mediaPlanVoucherDetailKey As Long = OverrideBlank(item("MediaPlanVoucherDetailKey"), 0)

        db.RemoveParameters()
        db.AddParameter("@MediaPlanVoucherDetailKey", mediaPlanVoucherDetailKey)
        db.ExecNonQuery("sptMediaPlanVoucherDetailDelete")

        Select Case db.ReturnValue
            Case -1
                appendError("-10", "row", mediaPlanVoucherDetailKey, "mediaplanVoucherDetail")
            Case 0
                'delete success
        End Select
        Return db.ReturnValue
    End Function

    ''' <summary>
    ''' Shared by every instance, so all threads in the application domain take their release stamps
    ''' through one lock.
    ''' </summary>
    Private Shared ReadOnly releaseStampLock As New Object
    ''' <summary>
    ''' Holds the last stamp handed out. It starts at 0, so the first call takes the current clock.
    ''' </summary>
    Private Shared lastReleaseStamp As Long = 0

    ''' <summary>
    ''' Returns whole seconds since 1970-01-01 UTC, forced to be strictly greater than the last
    ''' stamp handed out. For example, if the last stamp was 1000 and the clock still reads 1000,
    ''' the call returns 1001; a second call in the same second returns 1002. This also covers a
    ''' clock that moves backward. Uniqueness holds only among callers that share these Shared
    ''' fields.
    ''' </summary>
    Private Shared Function nextReleaseStamp() As Long
        SyncLock releaseStampLock
            ' Convert.ToInt64 rounds the fractional seconds to the nearest whole number, with ties
            ' going to the even value.
            Dim t As Long = Convert.ToInt64((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, 0)).TotalSeconds)
            If t <= lastReleaseStamp Then t = lastReleaseStamp + 1
            lastReleaseStamp = t
            Return t
        End SyncLock
    End Function

    ''' <summary>
    ''' Releases the detail lines listed under "details" into orders. releaseDetails reports any
    ''' failure through appendError, and the response is built afterward.
    ''' </summary>
    Function createOrders(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response
        releaseDetails(parms("details"))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Releases one batch in four steps. It first stamps each selected detail line with one shared
    ''' key in a DataTable, then bulk-copies the table into tMediaPlanReleaseOrderWorker. It then
    ''' calls sptMediaPlanDetailCreateOrders with that stamp. Finally, it always deletes the batch's
    ''' worker rows, whether the release succeeded or not.
    ''' </summary>
    Private Sub releaseDetails(ByVal details As Array)
        Dim dt As New DataTable
        Dim dr As DataRow
        ' The stamp is taken once, so every row of this release shares it. That shared value is
        ' the key by which both the procedure and endReleaseBatch find the batch.
        Dim timeStamp As Long = nextReleaseStamp()
        Dim batchOpen As Boolean = False
        ' The columns are untyped, so they hold strings until SqlBulkCopy converts them. With no
        ' ColumnMappings set, SqlBulkCopy maps columns by ordinal, so this column order must match
        ' the worker table.
        dt.Columns.Add(New DataColumn("CompanyKey"))
        dt.Columns.Add(New DataColumn("MediaPlanDetailKey"))
        dt.Columns.Add(New DataColumn("TimeStamp"))
        For Each item In details
            dr = dt.NewRow()
            dr("CompanyKey") = companyKey
            ' A line without a MediaPlanDetailKey still becomes a row, with the value 0.
            dr("MediaPlanDetailKey") = OverrideBlank(item("MediaPlanDetailKey"), 0)
            dr("TimeStamp") = timeStamp
            dt.Rows.Add(dr)
        Next
        Try

            ' Set before the bulk copy, so that even a copy that fails partway leads to cleanup in
            ' Finally.
            batchOpen = True
            ' The bulk copy opens its own connection from the ConnectionString setting, separate
            ' from db. Its rows are therefore already written by the time the procedure runs on
            ' db.
            Using bulkCopy As New SqlClient.SqlBulkCopy(GetAppSetting("ConnectionString"))
                ' Allows up to 300 seconds for large batches; the cleanup delete uses the same
                ' limit.
                bulkCopy.BulkCopyTimeout = 300
                bulkCopy.DestinationTableName = "tMediaPlanReleaseOrderWorker"
                bulkCopy.WriteToServer(dt)
            End Using

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@PODate", Today)
            db.AddParameter("@TimeStamp", timeStamp)

            db.ExecNonQuery(CommandType.StoredProcedure, "sptMediaPlanDetailCreateOrders", True)

            Dim rt As Long = db.ReturnValue

            ' A negative return becomes a readable message from releaseErrorMessage. The code
            ' itself is passed as the error key, under the type releaseFailed.
            If rt < 0 Then
                appendError(releaseErrorMessage(rt), "release", rt, "releaseFailed")
            End If

        Catch ex As Exception

            ' Any exception, whether from the bulk copy or from the procedure, is turned into one
            ' release error that includes the exception text.
            appendError("The release did not finish: " & ex.Message & " Orders that were already created were saved. Check the list before releasing again.", "release", 0, "releaseFailed")

        Finally


            ' Cleanup runs on success, on a negative return and on an exception alike, so no
            ' stamped rows are left behind. Resetting AutoCloseConnection restores db's default
            ' for later calls.
            If batchOpen Then endReleaseBatch(timeStamp)
            db.AutoCloseConnection = True

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the worker rows of one company and stamp on a separate connection. Any exception is
    ''' absorbed, so a failed cleanup cannot replace the release's own result or error.
    ''' </summary>
    Private Sub endReleaseBatch(ByVal timeStamp As Long)
        Try

            Using cn As New SqlClient.SqlConnection(GetAppSetting("ConnectionString"))
                cn.Open()
                Using cm As New SqlClient.SqlCommand("delete tMediaPlanReleaseOrderWorker where CompanyKey = @c and [Timestamp] = @ts", cn)
                    cm.CommandTimeout = 300
                    cm.Parameters.AddWithValue("@c", companyKey)
                    cm.Parameters.AddWithValue("@ts", CInt(timeStamp))
                    cm.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns a negative return from sptMediaPlanDetailCreateOrders into a message. -100 means
    ''' another release of the same plans is running. -1, -2, -3 and -8 name the reason one order
    ''' failed. Any other code is embedded in a general message; for example, -5 yields a message
    ''' containing "Error code -5".
    ''' </summary>
    Private Function releaseErrorMessage(ByVal retVal As Long) As String

        Select Case retVal
            Case -100
                Return "A release for one of these media plans is already running. Please wait for it to finish before releasing again."
            Case -1
                Return "The release stopped before it finished because an order could not be created. This purchase order number has already been used. Orders already created were saved; fix the problem and release the rest."
            Case -2
                Return "The release stopped before it finished because an order could not be created. The Project Status on the selected project does not allow Expenses to be added. Orders already created were saved; fix the problem and release the rest."
            Case -3
                Return "The release stopped before it finished because an order could not be created. The Media Estimate belongs to a different company. Orders already created were saved; fix the problem and release the rest."
            Case -8
                Return "The release stopped before it finished because an order could not be created. The Vendor ID is invalid for this GLCompany. Orders already created were saved; fix the problem and release the rest."
            Case Else
                Return "The release stopped before it finished because an order could not be created. Error code " & retVal.ToString() & ". Orders already created were saved; fix the problem and release the rest."
        End Select
    End Function

    ''' <summary>
    ''' Creates a vendor invoice from the selected detail lines. It writes them into a temp table
    ''' named #detail and then calls sptMediaPlanDetailCreateVoucher on the same connection.
    ''' </summary>
    Function createVoucher(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim options As ASObject = parms("options")
        Dim details As Array = parms("details")

        Dim sqlInsert As String = "create table #detail (MediaPlanDetailKey int null, AmountToApply money null, LastVoucher int null) "

        Dim mpdKey As Long
        Dim amountToApply As Double
        Dim lastVoucher As Long
        ' InvoiceDate is taken from options without OverrideBlank, so the value must convert to
        ' DateTime.
        Dim invoiceDate As DateTime = options("InvoiceDate")
        Dim invoiceNumber As String = OverrideBlank(options("InvoiceNumber"), "")
        Dim mediaPlanKey As Long = OverrideBlank(options("MediaPlanKey"), 0)
        Dim vendorKey As Long = OverrideBlank(options("VendorKey"), 0)

        ' Keeps db's connection open across the following calls. A SQL Server temp table lives
        ' only as long as its session, and it must still exist when the later inserts and the
        ' procedure run.
        db.AutoCloseConnection = False
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, sqlInsert, True)

        For Each item In details
            mpdKey = OverrideBlank(item("MediaPlanDetailKey"), 0)
            amountToApply = OverrideBlank(item("AmountToApply"), 0.0R, "", 2)
            lastVoucher = OverrideBlank(item("LastVoucher"), 0)

            sqlInsert = "insert #detail ( MediaPlanDetailKey, AmountToApply , LastVoucher) values ( "
            ' For example, key 12, amount 150.5 and LastVoucher 1 produce "insert #detail (
            ' MediaPlanDetailKey, AmountToApply , LastVoucher) values ( 12, 150.5, 1 ) ".
            sqlInsert = sqlInsert & mpdKey & ", " & amountToApply & ", " & lastVoucher & " ) "
            db.ExecNonQuery(CommandType.Text, sqlInsert, True)

        Next

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@MediaPlanKey", mediaPlanKey)
        db.AddParameter("@VendorKey", vendorKey)
        db.AddParameter("@InvoiceDate", invoiceDate)
        db.AddParameter("@InvoiceNumber", invoiceNumber)

        db.ExecNonQuery(CommandType.StoredProcedure, "sptMediaPlanDetailCreateVoucher", True)
        ' Only -1, -2 and -3 are mapped to messages; any other value adds no error.
        Select Case db.ReturnValue
            Case -1
                appendError("The vendor is inactive", "row")
            Case -2
                appendError("Invoice number already exists", "row")
            Case -3
                appendError("Project status is not accepting costs", "row")
        End Select

        ' Restores the default once the procedure has run, so later calls on db close their
        ' connection again.
        db.AutoCloseConnection = True


        Return setResponse()
    End Function
    ''' <summary>
    ''' Same staging and procedure flow as createVoucher, but it uses
    ''' sptMediaPlanDetailCreateVoucherMP. It authorizes the plan and every detail line before
    ''' anything is written.
    ''' </summary>
    Function createMPVoucher(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim options As ASObject = parms("options")
        Dim details As Array = parms("details")

        Dim sqlInsert As String = "create table #detail (MediaPlanDetailKey int null, AmountToApply money null, LastVoucher int null) "

        Dim mpdKey As Long
        Dim amountToApply As Double
        Dim lastVoucher As Long
        Dim invoiceDate As DateTime = options("InvoiceDate")
        Dim invoiceNumber As String = OverrideBlank(options("InvoiceNumber"), "")
        Dim mediaPlanKey As Long = OverrideBlank(options("MediaPlanKey"), 0)
        Dim vendorKey As Long = OverrideBlank(options("VendorKey"), 0)

        ' A plan key of 0 or less, or a plan the user cannot edit, refuses the whole request
        ' before the temp table is created.
        If mediaPlanKey <= 0 OrElse Not checkAccess("tMediaPlan", mediaPlanKey, "media_editplan") Then Return setResponseAccessDenied()

        ' Each detail line must have a positive key that passes checkAccess. The first failure
        ' returns access denied, so a partly authorized list never reaches the temp table.
        For Each item In details
            mpdKey = OverrideBlank(item("MediaPlanDetailKey"), 0)
            If mpdKey <= 0 OrElse Not checkAccess("tMediaPlanDetail", mpdKey, " ") Then Return setResponseAccessDenied()
        Next

        db.AutoCloseConnection = False
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, sqlInsert, True)

        For Each item In details
            mpdKey = OverrideBlank(item("MediaPlanDetailKey"), 0)
            amountToApply = OverrideBlank(item("AmountToApply"), 0.0R, "", 2)
            lastVoucher = OverrideBlank(item("LastVoucher"), 0)

            sqlInsert = "insert #detail ( MediaPlanDetailKey, AmountToApply , LastVoucher) values ( "
            sqlInsert = sqlInsert & mpdKey & ", " & amountToApply & ", " & lastVoucher & " ) "
            db.ExecNonQuery(CommandType.Text, sqlInsert, True)

        Next

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@MediaPlanKey", mediaPlanKey)
        db.AddParameter("@VendorKey", vendorKey)
        db.AddParameter("@InvoiceDate", invoiceDate)
        db.AddParameter("@InvoiceNumber", invoiceNumber)

        db.ExecNonQuery(CommandType.StoredProcedure, "sptMediaPlanDetailCreateVoucherMP", True)
        ' Only -1 is mapped to a message; other return values add nothing.
        If db.ReturnValue = -1 Then
            appendError("The invoice number is already used", "row")
        End If
        db.AutoCloseConnection = True


        Return setResponse()
    End Function
    ''' <summary>
    ''' Maps a POKind value to a display name. 0, and any unlisted value such as 3, gives "Purchase
    ''' Order"; 1 gives Insertion, 2 Broadcast and 4 Interactive.
    ''' </summary>
    Function getOrderType(ByVal pOKind As Integer) As String

        Select Case pOKind
            Case 0
                Return "Purchase Order"
            Case 1
                Return "Insertion Order"
            Case 2
                Return "Broadcast Order"
            Case 4
                Return "Interactive Order"
            Case Else
                Return "Purchase Order"
        End Select


    End Function

    ''' <summary>
    ''' Loads one company media record by key, after an access check on tCompanyMedia.
    ''' </summary>
    Function getCompanyMedia(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim companyMediaKey As Long = OverrideBlank(parms("CompanyMediaKey"), 0)

        If Not checkAccess("tCompanyMedia", companyMediaKey, "media_editplan") Then Return setResponseAccessDenied()
        Dim companyMedia As New ASObject
        db.RemoveParameters()
        db.AddParameter("@CompanyMediaKey", companyMediaKey)
        companyMedia = db.ExecuteASObject("sptCompanyMediaGet")

        data.Add("companyMedia", companyMedia)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns a plan with its detail list nested inside the plan object, under "details", rather
    ''' than as a separate entry in data.
    ''' </summary>
    Function getData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response


        Dim mediaPlanKey As Long = OverrideBlank(parms("MediaPlanKey"), 0)
        If Not checkAccess("tMediaPlan", mediaPlanKey, "media_editplan") Then Return setResponseAccessDenied()

        db.RemoveParameters()
        db.AddParameter("@MediaPlanKey", mediaPlanKey)

        Dim mediaplan As ASObject = db.ExecuteASObject("sptMediaPlanGet")

        data("mediaplan") = mediaplan

        ' Uses the @MediaPlanKey parameter that is still set from sptMediaPlanGet.
        Dim dt As DataTable = db.ExecuteDataTable("sptMediaPlanDetailGetPlanList")
        data("mediaplan")("details") = dt


        Return setResponse()
    End Function


    ''' <summary>
    ''' Saves a whole plan in one call. It first saves the header through the private updatePlan. It
    ''' then writes the detail lines either in bulk, through tMediaPlanDetailWorker and
    ''' sptMediaPlanDetailUpdateAPIWorker, or line by line, through updateDM in import mode. The
    ''' line work runs in a db transaction that is rolled back if any error was appended. Worker
    ''' rows for this plan and stamp are deleted both before and after the save.
    ''' </summary>
    Function updateData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Dim mediaPlan As ASObject = parms("MediaPlan")
        Dim linesObject As ASObject = parms("lines")
        If Not checkAccess("tMediaPlan", OverrideBlank(mediaPlan("MediaPlanKey"), 0), "media_editplan") Then Return setResponseAccessDenied()

        ' The stamp is the current number of whole seconds since 1970 UTC, taken directly rather
        ' than through nextReleaseStamp.
        Dim elapsed As TimeSpan = DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, 0)
        Dim timeStamp As Long = Convert.ToInt64(elapsed.TotalSeconds)

        ' Set before any line is saved and never reset, so every updateDetailLine call from this
        ' instance runs in import mode.
        bImport = True
        Dim isImport As Boolean = OverrideBlank(mediaPlan("isImport"), False)

        ' The response starts out marked as passed validation; nothing later in this method
        ' changes that value.
        response("validationPassed") = 1 'by default vaidation = True

        ' The header is saved before BeginTransaction, so the rollbacks below cover only the line
        ' work, not the header. planItem is the saved key, or 0 if the header failed.
        Dim planItem As Long = updatePlan(mediaPlan, True)

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@MediaPlanKey", planItem)
        db.AddParameter("@TimeStamp", timeStamp)
        ' Clears any worker rows already held under this company, plan and stamp, so that stale
        ' rows are not applied along with the new ones.
        db.ExecNonQuery("sptMediaPlanDetailWorkerDelete")

        db.BeginTransaction()
        Dim success As Boolean = True
        Try


            ' The lines are processed only when the header saved without errors and returned a
            ' positive key. Otherwise headerFailed is set on the response.
            If Not errorsExist And planItem > 0 Then

                ' bImport was set to True just above, so this test reduces to Not isImport.
                ' Callers without the isImport flag take the bulk path, and import callers take
                ' the DataManager path.
                If bImport And Not isImport Then


                        ' The lines object must carry an insertedDataTable that has a TimeStamp
                        ' column. Every row gets this call's stamp, so the worker procedure can
                        ' find exactly these rows.
                        For Each dr As DataRow In linesObject("insertedDataTable").Rows
                            dr("TimeStamp") = timeStamp
                        Next

                        ' The bulk copy runs on its own connection, outside db's transaction. A
                        ' rollback therefore does not remove these rows; only the worker delete at
                        ' the end of the method does.
                        Using bulkCopy As New SqlClient.SqlBulkCopy(GetAppSetting("ConnectionString"))
                            bulkCopy.BulkCopyTimeout = 300
                            bulkCopy.DestinationTableName = "tMediaPlanDetailWorker"
                            bulkCopy.WriteToServer(linesObject("insertedDataTable"))
                        End Using

                        db.RemoveParameters()
                        db.AddParameter("@CompanyKey", companyKey)
                        db.AddParameter("@MediaPlanKey", planItem)
                        db.AddParameter("@PlanID", DBValue(mediaPlan("PlanID")))
                        db.AddParameter("@TimeStamp", timeStamp)

                        ' Applies the staged rows to the plan. A negative return is an error code,
                        ' and each code is mapped to a message below.
                        db.ExecNonQuery("sptMediaPlanDetailUpdateAPIWorker")

                        If (db.ReturnValue < 0) Then

                        Select Case db.ReturnValue
                            Case -1
                                appendError("An item is required because Purchase Order Detail lines have already been generated for the media plan.", "row")
                            Case -2
                                appendError("The item type does not match the media kind and Purchase Order Detail lines have already been generated", "row")
                            Case -3
                                appendError("An OrderLinkID on an existing Order Detail line cannot be changed.", "row")
                            Case -4
                                    appendError("The media plan detail key does not match for the given SpotLinkID during this update", "row")
                                Case -5
                                    db.RemoveParameters()
                                    db.AddParameter("@CompanyKey", companyKey)
                                    db.AddParameter("@MediaPlanKey", planItem)
                                    db.AddParameter("@TimeStamp", timeStamp)
                                Dim dtErr As DataTable = db.ExecuteDataTable("sptMediaPlanDetailWorkerGetErrors")

                                If Not dtErr Is Nothing AndAlso dtErr.Rows.Count > 0 Then
                                    For Each rw As DataRow In dtErr.Rows
                                        Dim msg As String = OverrideNull(rw("errMsg"), "The line references an invalid item, vendor, or station/publication.")
                                        appendError("Line " & OverrideNull(rw("lineNumber"), "") & " (SpotLinkID " & OverrideNull(rw("spotLinkID"), "") & "): " & msg, "row")
                                    Next
                                Else
                                    appendError("One or more lines reference an invalid item, vendor, or station/publication.", "row")
                                End If
                                Case Else
                                    appendError("An unexpected error occurred", "row")
                                End Select
                            ' Every negative code also adds "not imported" under mediaplan, so the
                            ' client sees that the plan as a whole was not saved.
                            appendError("not imported", "mediaplan", 0)

                        End If

                Else

                    ' On the line-by-line path, setParentKey writes MediaPlanKey onto the lines
                    ' using planItem. This way, lines of a plan created a moment ago carry the key
                    ' that the header save just returned.
                    Dim dm As New DataManager(linesObject)
                    dm.setParentKey("MediaPlanKey", 0, planItem)
                    response("keyMap") = updateDM(dm, "lines", "MediaPlanDetailKey", AddressOf updateDetailLine, AddressOf updateDetailLine, AddressOf deleteDetailLine)

                End If
            Else
                response("headerFailed") = 1
            End If
            ' Any appended error, whether from the header or from the lines, rolls back the line
            ' work and blocks the commit below.
            If errorsExist Or planItem <= 0 Then
                db.RollbackTransaction()
                success = False
                ' For imports whose first error came from updateDetailLine in import mode, the
                ' errors are regrouped. Each error becomes its own entry under "details", keyed by
                ' ChildGridKey, which is copied from rowIndex, and its type is copied into entity.
                ' For example, errors at rowIndex 3 and 7 become two detail entries with one error
                ' each. The flat error list is then replaced by a single "not imported" error.
                If isImport And response("errors").count > 0 Then
                    If OverrideNull(response("errors")(0)("errorType"), "") = "mediaplanDetailAPI" Then
                        Dim details As New ArrayList

                    For i As Integer = 0 To (response("errors").Count - 1)
                        Dim newdetail As New ASObject
                        Dim newErrors As New ArrayList
                        Dim errors As ASObject = response("errors")(i)
                        errors("ChildGridKey") = response("errors")(i)("rowIndex")
                        errors("entity") = response("errors")(i)("errorType")
                        newErrors.Add(errors)
                        newdetail.Add("errors", newErrors)
                        newdetail("ChildGridKey") = response("errors")(i)("rowIndex")
                            details.Add(newdetail)
                        Next
                        response("details") = details.ToArray
                        response("errors") = New ArrayList
                        appendError("not imported", "mediaplan", 0)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception rolls back the line work and is logged with the PlanID. The client
            ' receives only a general message, without the exception text.
            db.RollbackTransaction()
            success = False
            logDebug("MediaPlan API save failed for PlanID " & OverrideBlank(mediaPlan("PlanID")) & ": " & ex.Message)
            appendError("The media plan could not be saved due to an unexpected error.", "row")
        End Try

        ' Commits only when no error was appended and no exception occurred.
        If success Then
            db.CommitTransaction()
        End If

        ' Runs after the commit or rollback, so the worker rows are removed whatever the outcome.
        ' If the header failed, planItem is 0 here.
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@MediaPlanKey", planItem)
        db.AddParameter("@TimeStamp", timeStamp)
        db.ExecNonQuery("sptMediaPlanDetailWorkerDelete")

        ' The client gets the saved plan key, or 0 if the header did not save.
        response("MediaPlanKey") = planItem

        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes a plan through the same procedure as deletePlan, but it reports -1 as a readable
    ''' message instead of the code "-10".
    ''' </summary>
    Function deleteData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response


        Dim mediaPlanKey As Long = OverrideBlank(parms("MediaPlanKey"), 0)
        If mediaPlanKey <= 0 OrElse Not checkAccess("tMediaPlan", mediaPlanKey, "media_editplan") Then Return setResponseAccessDenied()

        db.RemoveParameters()
        db.AddParameter("@MediaPlanKey", mediaPlanKey)
        db.ExecNonQuery("sptMediaPlanDelete")

        Select Case db.ReturnValue
            Case -1
                appendError("This record cannot be deleted because it is linked to order details or vendor invoice details")
            Case 0
        End Select


        Return setResponse()

    End Function

    ''' <summary>
    ''' Sends the same parameters to sptMediaPlanUpdate as the public updatePlan, but reports -1 and
    ''' -2 as codes filed against the plan key under the entity mediaplan. It returns the saved key,
    ''' or 0 on any negative return.
    ''' </summary>
    Private Function updatePlan(ByVal item As ASObject, ByVal isAPI As Boolean) As Long
        Dim planItem As Long = 0
        db.RemoveParameters()
        db.AddParameter("@MediaPlanKey", SqlDbType.Int, 16, OverrideBlank(item("MediaPlanKey"), 0))
        db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        db.AddParameter("@ProjectKey", SqlDbType.Int, 16, OverrideBlank(item("ProjectKey"), 0))
        db.AddParameter("@PlanID", SqlDbType.VarChar, 50, DBValue(item("PlanID")))
        db.AddParameter("@EstimateLinkID", SqlDbType.VarChar, 50, DBValue(item("EstimateLinkID")))
        db.AddParameter("@Active", SqlDbType.Int, 16, OverrideBlank(item("Active"), 1))
        db.AddParameter("@Description", OverrideBlank(item("Description"), ""))
        db.AddParameter("@PlanName", SqlDbType.VarChar, 50, DBValue(item("PlanName")))
        db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(item("CurrencyID")))

        db.ExecNonQuery("sptMediaPlanUpdate")

        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-1", "row", OverrideBlank(item("MediaPlanKey"), 0), "mediaplan")
                Case -2
                    appendError("-2", "row", OverrideBlank(item("MediaPlanKey"), 0), "mediaplan")
            End Select
        Else
            planItem = db.ReturnValue
        End If

        Return planItem
    End Function

    ''' <summary>
    ''' Changes the description and/or the active flag of several plans with one UPDATE statement.
    ''' The plans come as a comma-separated list of keys. For example, keys "5, 9" with changeActive
    ''' set and activeStatus 0 produce "UPDATE tMediaPlan SET Active = 0 WHERE MediaPlanKey in
    ''' (5,9)".
    ''' </summary>
    Function updateMultiple(ByVal request As ASObject) As ASObject

        If Not initRequest(request, validateTicket:=True) Then Return response

        Try

            Dim options As ASObject = parms("options")
            Dim keys As String = parms("keys")

            Dim keyList As New List(Of String)
            For Each keyPart As String In If(keys, "").Split(","c)
                Dim keyValue As Long
                ' Only parts that parse as Long are added, re-formatted from the parsed value, so
                ' the IN list holds plain integers.
                If Long.TryParse(keyPart.Trim(), keyValue) Then keyList.Add(keyValue.ToString())
                ' Every part must pass the edit check; the first refusal ends the request before
                ' anything is updated.
                If Not checkAccess("tMediaPlan", keyValue, "media_editplan") Then Return setResponseAccessDenied()
            Next

            Dim items As String = ""

            ' If a flag is missing, CBool(Nothing) gives False, so that field is left unchanged.
            If CBool(options("changeDescription")) Then
                If items.Length > 0 Then items = items & ", "
                ' The description is formatted for SQL by SQLValue, not by a parameter.
                items = items & "Description = " & SQLValue(options("Description"), False)
            End If

            If CBool(options("changeActive")) Then
                If items.Length > 0 Then items = items & ", "
                ' Any activeStatus other than 0 sets Active to 1.
                If options("activeStatus") = 0 Then
                    items = items & "Active = 0"
                Else
                    items = items & "Active = 1"
                End If
            End If

            ' Nothing runs when no change was requested or no key parsed. Exceptions from the
            ' statement become an appended error instead of a fault.
            If items.Length > 0 AndAlso keyList.Count > 0 Then
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, "UPDATE tMediaPlan SET " & items & " WHERE MediaPlanKey in (" & String.Join(",", keyList) & ")", True)
            End If


        Catch ex As Exception
            appendError(ex.Message)
        End Try


        Return setResponse()


    End Function

    ''' <summary>
    ''' Prepares one import row before validation. For the header, it checks the lengths of PlanID
    ''' and PlanName and resolves the project. For a detail row, it either reads an existing line's
    ''' vendor and POKind, or resolves item, station and vendor from their ID text, in that order.
    ''' Each resolved key is set as an entity key, and -1 marks a missing value. It returns True
    ''' only when the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

        Dim vendorKey As Long = 0
        Dim itemKey As Long = 0
        Dim mediaPlanKey As Long = 0
        Dim mediaPlanDetailKey As Long = 0
        Dim mediaPlanVendorKey As Long = 0
        Dim _itemType As Long


        Dim tablename As String = ""
        Dim vendorid As String = ""
        Dim itemid As String = ""
        Dim stationid As String = ""
        Dim companymediakey As Long = 0

        With validation

            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Header Then
                'header fields

                .setFieldValue("Import", True)
                mediaPlanKey = .getFieldValue("MediaPlanKey", 0)

                ' PlanID may be at most 50 characters, the VarChar size sent by updatePlan, and
                ' PlanName may be at most 300.
                .validLength("PlanID", 50)
                .validLength("PlanName", 300)
                ' ValidProjectNumber resolves the ProjectKey field's value for this company, and
                ' the result is set as the row's project entity key.
                Dim pk As Long = ValidProjectNumber(.companyKey, .getFieldValue("ProjectKey"))
                .setEntityKey("ProjectKey", pk)
            Else
                .setFieldValue("Import", True)
                mediaPlanDetailKey = .getFieldValue("MediaPlanDetailKey", 0)
                ' An existing detail line keeps its stored vendor line. Item, station and vendor
                ' resolution is skipped, and a key that matches no row becomes a row error.
                If mediaPlanDetailKey > 0 Then

                    db.RemoveParameters() 'reset paramaters
                    db.AddParameter("@MediaPlanDetailKey", mediaPlanDetailKey)
                    Dim dtDetail As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptMediaPlanDetailGet")
                    If db.Populated Then
                        mediaPlanVendorKey = OverrideNull(dtDetail("MediaPlanVendorKey"), 0)
                        _itemType = OverrideNull(dtDetail("POKind"), 0)
                        .setEntityKey("MediaPlanVendorKey", mediaPlanVendorKey)
                    Else
                        .addRowError("Invalid mediaPlanDetailKey")
                    End If
                Else

                    _itemType = 0

                    ' The ItemKey field holds item ID text. It is resolved through ValidItem; if
                    ' it is blank, the row gets an error and the item key is set to -1.
                    itemid = OverrideBlank(validation.getFieldValue("ItemKey"), "")
                    'check if we got a itemID then try and get that item instead of the one that originally came through
                    If itemid.Length = 0 Then
                        itemKey = 0
                        .addRowError("itemID is required")
                        .setEntityKey("ItemKey", -1)
                    Else
                        itemKey = ValidItem(.companyKey, itemid)
                        .setEntityKey("ItemKey", itemKey)
                    End If

                    ' The item is loaded to read its type. Only types 1 and 2 pass, which the
                    ' message names Print and Broadcast. If the item has no row, the row gets an
                    ' error.
                    If itemKey > 0 Then
                        db.RemoveParameters()

                        ' itemKey is a Long, so the statement contains only a numeric literal.
                        tablename = "select * from tItem (nolock) where ItemKey = " & itemKey
                        Dim dtItem As DataRow = db.ExecuteDataRow(CommandType.Text, tablename)

                        If db.Populated Then
                            _itemType = OverrideNull(dtItem("ItemType"), 0)

                            If Not (_itemType = 1 Or _itemType = 2) Then
                                .addRowError("Invalid item, items can only be 1 (Print) or 2 (Broadcast)")
                            End If
                        Else
                            .addRowError("Invalid itemKey")
                        End If


                    End If

                    ' The StationKey field holds station ID text. At this point vendorid still has
                    ' its empty initial value, and the station lookup receives the item type found
                    ' above.
                    stationid = OverrideBlank(validation.getFieldValue("StationKey"), "")

                    If stationid.Length = 0 Then
                        companymediakey = 0
                        .addRowError("stationID is required")
                        .setEntityKey("StationKey", -1)
                    Else
                        companymediakey = ValidCompanyMedia(.companyKey, _itemType, vendorid, .getFieldValue("StationKey"))
                        .setEntityKey("StationKey", companymediakey)

                    End If

                    vendorid = OverrideBlank(validation.getFieldValue("VendorKey"), "")
                    'check if we got a vendorid then try and get that item instead of the one that originally came through
                    vendorKey = -1
                    ' If no vendor ID is given, the vendor is taken from the resolved station's
                    ' company media row. For example, station 42 yields that row's VendorID and
                    ' VendorKey. If there is no station, or no row, vendorKey stays -1 and the row
                    ' gets an error saying a vendor or station is required.
                    If vendorid.Length = 0 Then
                        If companymediakey > 0 Then

                            db.RemoveParameters()
                            db.AddParameter("@CompanyMediaKey", companymediakey)
                            Dim dtCompanyMedia As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptCompanyMediaGet")
                            If db.Populated Then
                                vendorid = OverrideBlank(dtCompanyMedia("VendorID"), "")
                                vendorKey = OverrideBlank(dtCompanyMedia("VendorKey"), -1)
                            End If
                        End If
                        If vendorKey > 0 Then
                            .setEntityKey("VendorKey", vendorKey)
                        Else
                            .addRowError("vendorID or stationID is required")
                            .setEntityKey("VendorKey", -1)
                        End If

                    Else
                        vendorKey = ValidVendor(.companyKey, vendorid)
                        .setEntityKey("VendorKey", vendorKey)
                    End If


                    'add in the items we have already found / used.. this will hopefully help the processor to coninue
                    .setFieldValue("VendorID", vendorid)
                    ' The resolved IDs are written back into the row so that later steps see the
                    ' values actually used.
                    .setFieldValue("ItemID", itemid)
                    .setFieldValue("StationID", stationid)

                End If

                ' These number and date checks apply to new and existing lines alike. EndDate,
                ' Date1 and Date2 are checked only when the import includes those columns.
                .validNumber("LineNumber")
                .validNumber("Quantity")
                .validNumber("UnitCost")
                .validNumber("Cost")
                .validNumber("Markup")
                .validNumber("Gross")
                .validNumber("AmountToBill")
                .validDate("StartDate")

                If .columnExists("EndDate") Then .validDate("EndDate")

                If .columnExists("Date1") Then .validDate("Date1")
                If .columnExists("Date2") Then .validDate("Date2")

            End If

            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' Checks required fields. For the header, PlanID and PlanName are required only for a new
    ''' plan, meaning key 0. For each row, StartDate, Cost, Gross and AmountToBill are required, and
    ''' the Markup column must be present; its error message calls it commission.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

        Dim planKey As Long = 0

        Try

            With validation

                If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Header Then
                    'header fields
                    planKey = .getFieldValue("MediaPlanKey", 0)
                    If planKey = 0 Then
                        .required("PlanID")
                        .required("PlanName")
                    End If
                Else
                    Dim mpdKey As Long = .getFieldValue("MediaPlanDetailKey", 0)

                    .required("StartDate")
                    .required("Cost")
                    .required("Gross")
                    .required("AmountToBill")
                    If Not .columnExists("Markup") Then
                        .addRowError("The field commission is required")
                    End If
                End If

                Return Not .rowErrorsExist
            End With
        Catch ex As Exception
            ' An exception is recorded both as a response error and as a row error, and the row
            ' fails validation.
            appendError(ex.Message)
            validation.addRowError(ex.Message)
            Return False
        End Try
    End Function
End Class
End Namespace
