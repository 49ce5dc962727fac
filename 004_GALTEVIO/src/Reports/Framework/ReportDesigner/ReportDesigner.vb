' Serves a report layout designer client over Fluorine remoting: it loads one layout's detail with
' the available font list, deletes or copies a layout, and provides helpers that write a layout
' header, its report settings, sections and items through stored procedures. Each public entry
' point calls initRequest first and touches the database only when that succeeds; otherwise it
' hands back the prepared response unchanged. All database work goes through the inherited d
' helper: its parameter list is cleared before each procedure call, and its ReturnValue carries a
' new key or a status code back. The key produced by each save helper is meant to feed the next
' one, going from layout key to report key to sections and items.
Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup.Fluorine.AMF3


Namespace Reports.Framework.ReportDesigner
    Public Class ReportDesigner
        Inherits GALTEVIO.Framework.TransactionEntryBase

        ''' <summary>
        ''' Returns the result of sptLayoutGetDetail as four tables. Table 0 goes out as "layout",
        ''' and tables 1 to 3 are grouped under one object. The font list is added after them. The
        ''' procedure must return at least four result sets, because reading ds.Tables(3) from a
        ''' shorter set raises an exception.
        ''' </summary>
        Public Overrides Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True, False) Then
                ' CLng and CStr convert the raw request values, so a LayoutKey that is not numeric
                ' throws here rather than being passed on to the procedure.
                Dim ds As DataSet = GetReportDetail(CLng(parms("LayoutKey")), CStr(parms("Entity")))

                addTable(ds.Tables(0), "layout", "")

                'Add report, section and layout to return object
                '
                Dim layout As New ASObject
                layout.Add("report", ds.Tables(1))
                layout.Add("sections", ds.Tables(2))
                layout.Add("items", ds.Tables(3))

                ' The grouped report, sections and items are stored under the Entity value the
                ' client sent. The client therefore finds them under the same key it used in the
                ' request.
                data.Add(parms("Entity"), layout)

                'Get list of available custom fonts 
                '
                Dim fn As New GALTEVIO.Framework.Functions
                addTable(fn.getFontList, "fonts", "")

                ' The response is built only after every table has been added, so anything added
                ' after this line would not reach the client.
                Return setResponse()
            Else
                ' bad transaction, no danger/warning/information processing to do, return error
                ' response to client
                Return response
            End If
        End Function

        ''' <summary>
        ''' Clears the previous call's parameters before adding its own. Without that, parameters
        ''' left over from an earlier procedure on the shared d helper would be sent to
        ''' sptLayoutGetDetail.
        ''' </summary>
        Protected Function GetReportDetail(ByVal LayoutKey As Long, ByVal Entity As String) As DataSet
            'add parameters for sql stored procedures
            '
            d.RemoveParameters(False)
            d.AddParameter("@LayoutKey", LayoutKey, 0, 0)
            d.AddParameter("@Entity", Entity, 0, 0)

            Dim ds As DataSet = d.ExecuteDataset("sptLayoutGetDetail")

            Return ds
        End Function

        Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            ' all requests verify that a valid transaction object is present
            ' in the request, with a processing type code (insert, update, delete, etc.).
            '
            If initRequest(request, True, False) Then

                Return setResponse()
            Else
                ' bad transaction, no danger/warning/information processing to do, return error
                ' response to client
                Return response
            End If
        End Function

        ''' <summary>
        ''' Saves the layout header through sptLayoutUpdate and returns the layout key from the
        ''' procedure's return value. It returns -9999 when any step throws, and the exception
        ''' message goes through appendError instead of propagating. Entity is always sent as
        ''' "billing", whatever the layout object holds.
        ''' </summary>
        Protected Function UpdateLayoutHeader(ByVal layout As ASObject) As Long
            Dim layoutKey As Long = -9999

            Try
                d.RemoveParameters(False)
                d.AddParameter("@LayoutKey", u.DBValue(layout("LayoutKey"), 0L), 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@LayoutName", u.DBValue(layout("LayoutName")), 0, 0)
                d.AddParameter("@Entity", "billing", 0, 0)
                ' The four option fields each pass a different second argument to u.OverrideBlank:
                ' 1 for Active, 0 for the two task fields and 2 for EstLineFormat.
                d.AddParameter("@Active", u.OverrideBlank(layout("Active"), 1, ""), 0, 0)
                d.AddParameter("@TaskDetailOption", u.OverrideBlank(layout("TaskDetailOption"), 0, ""), 0, 0)
                d.AddParameter("@TaskShowTransactions", u.OverrideBlank(layout("TaskShowTransactions"), 0, ""), 0, 0)
                d.AddParameter("@EstLineFormat", u.OverrideBlank(layout("EstLineFormat"), 2, ""), 0, 0)
                d.ExecNonQuery("sptLayoutUpdate")

                ' ReturnValue is read only after ExecNonQuery completes. If any earlier line
                ' throws, layoutKey keeps -9999, which lets a caller tell a failed save from a
                ' real key.
                layoutKey = d.ReturnValue
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            Return layoutKey
        End Function

        ''' <summary>
        ''' Saves the report-level page setup and watermark for a layout and returns the report key
        ''' from sptLayoutReportUpdate. It returns -9999 when report is Nothing, when Entity is
        ''' blank, or when the save throws. Only the last of those cases records an error.
        ''' </summary>
        Protected Function UpdateLayoutReport(ByVal report As ASObject, ByVal layoutKey As Long) As Long
            Dim reportKey As Long = -9999

            ' The cast and the byte copy below run outside the Try. An exception raised here goes
            ' to the caller instead of through appendError.
            Dim watermark As ByteArray = If(report Is Nothing, Nothing, CType(report("Watermark"), ByteArray))
            Dim length As Long = 0
            If watermark IsNot Nothing Then length = watermark.Length
            ' The array's upper bound is length - 1. A 3-byte watermark gives bounds 0 to 2, and a
            ' missing one gives bound -1, which is a zero-length array. In that case the loop
            ' below runs no iterations.
            Dim arrWatermark(CInt(length - 1)) As Byte

            For i As Long = 0 To length - 1
                ' Each ReadByte call takes the next byte from the ByteArray's current position, so
                ' the copy depends on that position starting at the first byte.
                arrWatermark(CInt(i)) = watermark.ReadByte
            Next

            Try
                If report IsNot Nothing Then
                    ' A blank Entity skips the save entirely and leaves reportKey at -9999 without
                    ' appending any error.
                    If u.OverrideBlank(report("Entity")) <> "" Then
                        d.RemoveParameters(False)
                        d.AddParameter("@LayoutReportKey", u.DBValue(report("LayoutReportKey"), 0L), 0, 0)
                        ' layoutKey comes from the caller, normally the key returned by
                        ' UpdateLayoutHeader, so the header has to be saved before its report.
                        d.AddParameter("@LayoutKey", u.DBValue(layoutKey), 0, 0)
                        d.AddParameter("@Entity", u.DBValue(report("Entity")), 0, 0)
                        d.AddParameter("@PaperType", u.DBValue(report("PaperType")), 0, 0)
                        d.AddParameter("@PaperWidth", u.DBValue(report("PaperWidth")), 0, 0)
                        d.AddParameter("@PaperHeight", u.DBValue(report("PaperHeight")), 0, 0)
                        d.AddParameter("@PaperOrientation", u.DBValue(report("PaperOrientation")), 0, 0)
                        d.AddParameter("@MarginTop", u.DBValue(report("MarginTop")), 0, 0)
                        d.AddParameter("@MarginBottom", u.DBValue(report("MarginBottom")), 0, 0)
                        d.AddParameter("@MarginLeft", u.DBValue(report("MarginLeft")), 0, 0)
                        d.AddParameter("@MarginRight", u.DBValue(report("MarginRight")), 0, 0)
                        ' The image bytes use a different AddParameter overload with an explicit
                        ' SqlDbType.Image. When there is no watermark, an empty array is sent.
                        d.AddParameter("@Watermark", SqlDbType.Image, arrWatermark)
                        d.AddParameter("@WatermarkSizeMode", u.DBValue(report("WatermarkSizeMode")), 0, 0)
                        d.AddParameter("@WatermarkAlignment", u.DBValue(report("WatermarkAlignment")), 0, 0)
                        d.ExecNonQuery("sptLayoutReportUpdate")

                        reportKey = d.ReturnValue
                    End If
                End If
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            Return reportKey
        End Function

        ''' <summary>
        ''' Writes one section row through sptLayoutSectionUpdate under the given report key. It
        ''' returns nothing, and a failure is recorded through appendError while the caller
        ''' continues.
        ''' </summary>
        Protected Sub UpdateLayoutSection(ByVal section As ASObject, ByVal reportKey As Long)
            Try
                d.RemoveParameters(False)
                d.AddParameter("@LayoutReportKey", u.DBValue(reportKey), 0, 0)
                d.AddParameter("@ElementID", u.DBValue(section("ElementID")), 0, 0)
                d.AddParameter("@ParentID", u.DBValue(section("ParentID")), 0, 0)
                d.AddParameter("@ReportTag", u.DBValue(section("ReportTag")), 0, 0)

                d.AddParameter("@Type", u.DBValue(section("Type")), 0, 0)
                d.AddParameter("@Name", u.DBValue(section("Name")), 0, 0)

                d.AddParameter("@BackColor", u.DBValue(section("BackColor")), 0, 0)

                d.AddParameter("@BorderColor", u.DBValue(section("BorderColor")), 0, 0)
                d.AddParameter("@BorderStyle", u.DBValue(section("BorderStyle")), 0, 0)
                ' Each Boolean flag goes through u.DBBoolValue and is then converted with CLng
                ' before being sent.
                d.AddParameter("@BorderLeft", CLng(u.DBBoolValue(section("BorderLeft"))), 0, 0)
                d.AddParameter("@BorderRight", CLng(u.DBBoolValue(section("BorderRight"))), 0, 0)
                d.AddParameter("@BorderTop", CLng(u.DBBoolValue(section("BorderTop"))), 0, 0)
                d.AddParameter("@BorderBottom", CLng(u.DBBoolValue(section("BorderBottom"))), 0, 0)
                d.AddParameter("@BorderThickness", u.DBValue(section("BorderThickness")), 0, 0)
                d.AddParameter("@Shadow", CLng(u.DBBoolValue(section("Shadow"))), 0, 0)

                d.AddParameter("@X", u.DBValue(section("X")), 0, 0)
                d.AddParameter("@Y", u.DBValue(section("Y")), 0, 0)
                d.AddParameter("@Height", u.DBValue(section("Height")), 0, 0)
                d.AddParameter("@Width", u.DBValue(section("Width")), 0, 0)
                d.AddParameter("@CanGrow", CLng(u.DBBoolValue(section("CanGrow"))), 0, 0)
                d.AddParameter("@CanShrink", CLng(u.DBBoolValue(section("CanShrink"))), 0, 0)
                d.AddParameter("@PrintAtBottom", CLng(u.DBBoolValue(section("PrintAtBottom"))), 0, 0)

                d.ExecNonQuery("sptLayoutSectionUpdate")
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try
        End Sub

        ''' <summary>
        ''' Writes one report item through sptLayoutItemsUpdate under the given report key. It
        ''' covers text, line, shape, image and data-bound fields in a single call. Failures inside
        ''' the Try are recorded through appendError.
        ''' </summary>
        Protected Sub UpdateLayoutItems(ByVal item As ASObject, ByVal reportKey As Long)
            ' As in UpdateLayoutReport, the image copy happens before the Try, so an exception
            ' from the cast or the read escapes to the caller.
            Dim imageData As ByteArray = CType(item("ImageData"), ByteArray)
            Dim length As Long = 0
            If imageData IsNot Nothing Then length = imageData.Length
            Dim arrData(CInt(length - 1)) As Byte

            For i As Long = 0 To length - 1
                arrData(CInt(i)) = imageData.ReadByte
            Next

            Try
                d.RemoveParameters(False)

                ' Unlike the section save, the report key is passed as-is here rather than through
                ' u.DBValue.
                d.AddParameter("@LayoutReportKey", reportKey, 0, 0)
                d.AddParameter("@ElementID", u.DBValue(item("ElementID")), 0, 0)
                d.AddParameter("@ParentID", u.DBValue(item("ParentID")), 0, 0)
                d.AddParameter("@ReportTag", u.DBValue(item("ReportTag")), 0, 0)

                d.AddParameter("@Type", u.DBValue(item("Type")), 0, 0)
                d.AddParameter("@Name", u.DBValue(item("Name")), 0, 0)

                d.AddParameter("@BackColor", u.DBValue(item("BackColor")), 0, 0)

                d.AddParameter("@BorderColor", u.DBValue(item("BorderColor")), 0, 0)
                d.AddParameter("@BorderStyle", u.DBValue(item("BorderStyle")), 0, 0)
                d.AddParameter("@BorderLeft", CLng(u.DBBoolValue(item("BorderLeft"))), 0, 0)
                d.AddParameter("@BorderRight", CLng(u.DBBoolValue(item("BorderRight"))), 0, 0)
                d.AddParameter("@BorderTop", CLng(u.DBBoolValue(item("BorderTop"))), 0, 0)
                d.AddParameter("@BorderBottom", CLng(u.DBBoolValue(item("BorderBottom"))), 0, 0)
                d.AddParameter("@BorderThickness", u.DBValue(item("BorderThickness")), 0, 0)
                d.AddParameter("@Shadow", CLng(u.DBBoolValue(item("Shadow"))), 0, 0)

                d.AddParameter("@X", u.DBValue(item("X")), 0, 0)
                d.AddParameter("@Y", u.DBValue(item("Y")), 0, 0)
                d.AddParameter("@Height", u.DBValue(item("Height")), 0, 0)
                d.AddParameter("@Width", u.DBValue(item("Width")), 0, 0)
                d.AddParameter("@Text", u.DBValue(item("Text")), 0, 0)

                d.AddParameter("@ForeColor", u.DBValue(item("ForeColor")), 0, 0)
                d.AddParameter("@FontFamily", u.DBValue(item("FontFamily")), 0, 0)
                d.AddParameter("@FontSize", u.DBValue(item("FontSize")), 0, 0)
                d.AddParameter("@FontItalic", CLng(u.DBBoolValue(item("FontItalic"))), 0, 0)
                d.AddParameter("@FontBold", CLng(u.DBBoolValue(item("FontBold"))), 0, 0)
                d.AddParameter("@FontUnderline", CLng(u.DBBoolValue(item("FontUnderline"))), 0, 0)
                d.AddParameter("@TextAlign", u.DBValue(item("TextAlign")), 0, 0)

                d.AddParameter("@LineColor", u.DBValue(item("LineColor")), 0, 0)
                d.AddParameter("@LineStyle", u.DBValue(item("LineStyle")), 0, 0)
                d.AddParameter("@LineWeight", u.DBValue(item("LineWeight")), 0, 0)
                d.AddParameter("@X1", u.DBValue(item("X1")), 0, 0)
                d.AddParameter("@Y1", u.DBValue(item("Y1")), 0, 0)
                d.AddParameter("@X2", u.DBValue(item("X2")), 0, 0)
                d.AddParameter("@Y2", u.DBValue(item("Y2")), 0, 0)

                d.AddParameter("@CornerRadius", u.DBValue(item("CornerRadius")), 0, 0)
                ' ShapeType and DecimalPlaces go through u.OverrideBlank instead of u.DBValue.
                ' DecimalPlaces passes 0 as the second argument.
                d.AddParameter("@ShapeType", u.OverrideBlank(item("ShapeType")), 0, 0)

                d.AddParameter("@ImageData", SqlDbType.Image, arrData)
                d.AddParameter("@ImageAlignment", u.DBValue(item("ImageAlignment")), 0, 0)
                d.AddParameter("@ImageMode", u.DBValue(item("ImageMode")), 0, 0)

                d.AddParameter("@DataField", u.DBValue(item("DataField")), 0, 0)
                d.AddParameter("@ConfigData", u.DBValue(item("ConfigData")), 0, 0)
                d.AddParameter("@WordWrap", CLng(u.DBBoolValue(item("WordWrap"))), 0, 0)
                d.AddParameter("@CanGrow", CLng(u.DBBoolValue(item("CanGrow"))), 0, 0)
                d.AddParameter("@CanShrink", CLng(u.DBBoolValue(item("CanShrink"))), 0, 0)
                d.AddParameter("@DataType", u.DBValue(item("DataType")), 0, 0)
                d.AddParameter("@DecimalPlaces", u.OverrideBlank(item("DecimalPlaces"), 0, ""), 0, 0)
                d.AddParameter("@ShowCurrencySymbol", CLng(u.DBBoolValue(item("ShowCurrencySymbol"))), 0, 0)
                d.AddParameter("@URL", u.DBValue(item("URL")), 0, 0)

                d.ExecNonQuery("sptLayoutItemsUpdate")
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try
        End Sub

        ''' <summary>
        ''' Deletes a layout through sptLayoutDelete and turns a negative return value into a
        ''' message for the client. Zero or a positive value adds no error. setResponse runs in
        ''' every case once initRequest succeeds.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True, False) Then
                d.RemoveParameters(False)
                ' LayoutKey passes through u.OverrideBlank with 0 as the second argument before
                ' being sent.
                d.AddParameter("@LayoutKey", u.OverrideBlank(parms("LayoutKey"), 0, ""), 0, 0)
                d.ExecNonQuery("sptLayoutDelete")

                If d.ReturnValue < 0 Then
                    Dim reason As String = ""
                    ' Each code from -1 to -7 except -4 names the kind of record that still links
                    ' to the layout. For example, -3 produces "This layout could not be deleted
                    ' because it is linked to a Campaign". A negative code outside that list
                    ' leaves reason empty, so no error is added.
                    Select Case d.ReturnValue
                        Case -1
                            reason = "a Project"
                        Case -2
                            reason = "a Company"
                        Case -3
                            reason = "a Campaign"
                        Case -4
                            ' -4 appends its own full message and leaves reason empty, which stops
                            ' the generic "linked to" message from being added as well.
                            appendError("This layout could not be deleted because it is the Default Layout in your company preferences", "row", "", "")
                        Case -5
                            reason = "an Invoice"
                        Case -6
                            reason = "an Opportunity"
                        Case -7
                            reason = "an Estimate"
                    End Select
                    If reason.Length > 0 Then
                        appendError("This layout could not be deleted because it is linked to " + reason, "row", "", "")
                    End If
                End If

                Return setResponse()
            Else
                Return response
            End If
        End Function

        ''' <summary>
        ''' Duplicates a layout through sptLayoutCopy and returns the new key to the client as
        ''' newLayoutKey.
        ''' </summary>
        Public Function copyLayout(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True, False) Then
                ' The request key is read as "layoutKey", starting with a lowercase l, unlike the
                ' "LayoutKey" used by getData and deleteData.
                Dim layoutKey As Long = u.OverrideBlank(parms("layoutKey"), 0, "")

                ' Only a positive key is copied. For zero or a negative key, the procedure is not
                ' called and no newLayoutKey is set.
                If layoutKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@LayoutKey", layoutKey, 0, 0)
                    d.ExecNonQuery("sptLayoutCopy")

                    ' The new key is written into response before setResponse runs. u.OverrideNull
                    ' is given 0 as its second argument for the return value.
                    response("newLayoutKey") = u.OverrideNull(d.ReturnValue, 0)
                End If

                Return setResponse()
            Else
                ' bad transaction, no danger/warning/information processing to do, return error
                ' response to client
                Return response
            End If
        End Function

    End Class
End Namespace
