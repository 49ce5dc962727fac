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

End Class
