Public Class PagesTests

    ''' <summary>An object's field values as spCF_GetFieldData returns them, loaded into the control.</summary>
    Private Shared Function Loaded(fields As DataTable) As CustomFields
        Dim cf As New CustomFields()
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        GetType(CustomFields).GetField("mdvFields", flags).SetValue(cf, fields.DefaultView)
        GetType(CustomFields).GetField("mbIsPopulated", flags).SetValue(cf, True)
        GetType(CustomFields).GetField("mlObjectFieldSetKey", flags).SetValue(cf, 7L)
        Return cf
    End Function

    <Fact>
    Public Sub CustomFields_RenderForInput_WritesLabelledInputsAndSeparators()
        ' Read before the control's data objects bring in the web configuration, which has no key ring.
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim fields As New DataTable()
        For Each c In {"FieldName", "Caption", "Hint", "FieldValue"}
            fields.Columns.Add(c, GetType(String))
        Next
        For Each c In {"DisplayType", "Required", "OnlyAuthorEdit", "Size", "MaxSize"}
            fields.Columns.Add(c, GetType(Integer))
        Next
        fields.Rows.Add("Section", "Delivery", "", "", CustomFields.STCFDisplayType.Separator, 0, 0, 0, 0)
        fields.Rows.Add("PONumber", "PO Number", "", "A&B", CustomFields.STCFDisplayType.TextBox, 1, 0, 20, 30)

        Dim html As String = Loaded(fields).RenderForInput()

        Assert.StartsWith("<tr><td height=20 class=""formsubsectionheader"" colspan=2>Delivery</td>", html)
        Assert.Contains("<td class=""formlabel"">PO Number &nbsp;<img src=""../images/0/required.gif"" ></td>", html)
        Assert.Contains("<input type=""text"" class=""textbox"" name=""CF_PONumber"" size=""20"" maxlength=""30"" value=""A&amp;B"">", html)
        ' Nothing is written for a field set that was never loaded.
        Assert.Equal("", New CustomFields().RenderForInput())
    End Sub

    ''' <summary>A page's protected method, run on a page made without its constructor (Mono's Page reads the web configuration there).</summary>
    Private Shared Function PageCall(pageType As Type, method As String, ParamArray args As Object()) As Object
        Dim page As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(pageType)
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        GetType(GALTEVIO.Framework.Page).GetField("u", flags).SetValue(page, New GALTEVIO.Framework.Utilities())
        Return pageType.GetMethod(method, flags).Invoke(page, args)
    End Function

    ' Text that users entered is written into the review and approval pages as text.
    <Fact>
    Public Sub ReviewAndApproval_FormatUserText_EncodesIt()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim items As New DataTable()
        items.Columns.Add("Description", GetType(String))
        items.Rows.Add("Tom & Jerry" & vbCrLf & "Width < 10 cm")
        Assert.Equal("<tr><td class=""formlabel"">Tom &amp; Jerry<br>Width &lt; 10 cm</td></tr>",
                     PageCall(GetType(GALTEVIO.Modules.Approve.approve_digitalart), "FormatDescription", items.DefaultView(0)))

        Dim lines As New DataTable()
        lines.Columns.Add("LineType", GetType(Integer))
        lines.Columns.Add("LineLevel", GetType(Integer))
        lines.Columns.Add("LineSubject", GetType(String))
        lines.Rows.Add(2, 1, "Banners <300x250> & print")
        Assert.Equal("<div style=""margin-left:10px"">Banners &lt;300x250&gt; &amp; print</div>",
                     InRequest(Function() PageCall(GetType(GALTEVIO.Modules.Approval.approve_invoice), "FormatSubject", lines.DefaultView(0))))
    End Sub

    ' A no-detail summary line (1) holds a sub item detail line (2), which holds line 3: both are hidden.
    <Fact>
    Public Sub InvoiceLine_HiddenFlags_HideGrandchildrenOfNoDetailSummary()
        Dim lines As New DataTable()
        For Each c In {"InvoiceLineKey", "ParentLineKey", "DisplayOption", "DOHidden"}
            lines.Columns.Add(c, GetType(Integer))
        Next
        lines.Columns.Add("LineSubject", GetType(String))
        lines.Rows.Add(1, 0, 1, 0, "Design")
        lines.Rows.Add(2, 1, 2, 0, "Layout")
        lines.Rows.Add(3, 2, 2, 0, "Proofs")
        PageCall(GetType(GALTEVIO.Modules.Billing.invoice_line), "setHiddenFlags", New DataView(lines) With {.Sort = "InvoiceLineKey"})

        Assert.Equal({0, 1, 1}, lines.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("DOHidden"))).ToArray())
    End Sub

    ' Week zoom from Monday 22 Dec 2025 over two slots: the week across New Year stays one slot,
    ' and the last slot runs to its Sunday.
    <Fact>
    Public Sub ScheduleTaskAssign_WeekZoom_KeepsTheNewYearWeekWhole()
        Dim t As Type = GetType(GALTEVIO.Modules.Project.ScheduleTaskAssign)
        Dim svc As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(t)
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim days As Integer = CInt(t.GetMethod("getNumDays", flags).Invoke(svc, New Object() {#12/22/2025#, 1, 2}))
        Dim hours(days + 1) As Double
        For i As Integer = 1 To days
            hours(i) = 1
        Next
        Dim slots = CType(t.GetMethod("getZoomTotalHours", flags).Invoke(svc, New Object() {hours, #12/22/2025#, "1", 2, days}), Double())

        Assert.Equal({7.0, 7.0}, slots.Skip(1).Take(2).ToArray())
    End Sub

End Class
