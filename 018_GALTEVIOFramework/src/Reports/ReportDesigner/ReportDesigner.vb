' Serves a report layout designer over Fluorine AMF requests, reading and writing layouts through
' stored procedures on the shared data helper d. Each public entry point calls initRequest first,
' returns the prepared response at once if that fails, and otherwise finishes with setResponse.
' getData loads one layout as four result sets, adds them to the response, and adds the font list.
' The protected helpers write a layout header, its page settings, its sections and its items.
' Every database call clears d's parameter list before adding its own, because one parameter
' collection is shared by all of them.
Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup.Fluorine.AMF3

Namespace Reports.ReportDesigner
    Public Class ReportDesigner
        Inherits GALTEVIO.Framework.TransactionEntryBase

        ''' <summary>
        ''' Table 0 is added under "layout". Tables 1 to 3 are grouped under the entity name, so
        ''' Entity "billing" gives data("billing") holding report, sections and items.
        ''' </summary>
        Public Overrides Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request) = False Then Return response

            ' Relies on sptLayoutGetDetail returning at least four result sets; with fewer, the
            ' Tables(n) lookups below throw, because this method has no Try.
            Dim ds As DataSet = GetReportDetail(parms("LayoutKey"), parms("Entity"))
            addTable(ds.Tables(0), "layout")
            Dim report As New ASObject
            report.Add("report", ds.Tables(1))
            report.Add("sections", ds.Tables(2))
            report.Add("items", ds.Tables(3))
            data.Add(parms("Entity"), report)

            Dim f As New Functions

            addTable(f.getFontList(), "fonts")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the stored procedure's whole DataSet unchanged; getData decides how the tables
        ''' are split.
        ''' </summary>
        Protected Function GetReportDetail(ByVal LayoutKey As Long, ByVal Entity As String) As DataSet
            With d
                .RemoveParameters()
                .AddParameter("@LayoutKey", LayoutKey)
                .AddParameter("@Entity", Entity)
                Dim ds As DataSet = .ExecuteDataset("sptLayoutGetDetail")
                Return ds
            End With
        End Function

        Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request) = False Then Return response

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the key from sptLayoutUpdate's return value, or -9999 if anything throws; the
        ''' message then goes to appendError instead of propagating.
        ''' </summary>
        Protected Function UpdateLayoutHeader(ByVal layout As ASObject) As Long
            Dim layoutKey As Long = -9999
            Try
                With d
                    .RemoveParameters()
                    ' A missing LayoutKey is sent as 0, and the company comes from the request
                    ' state rather than from the layout object.
                    .AddParameter("@LayoutKey", u.DBValue(layout("LayoutKey"), 0))
                    .AddParameter("@CompanyKey", companyKey)
                    .AddParameter("@LayoutName", u.DBValue(layout("LayoutName")))
                    ' Entity is always written as "billing", whatever the layout object holds.
                    .AddParameter("@Entity", "billing")
                    ' Blank flags fall back to fixed defaults: Active 1, TaskDetailOption 0,
                    ' TaskShowTransactions 0 and EstLineFormat 2.
                    .AddParameter("@Active", u.OverrideBlank(layout("Active"), 1))
                    .AddParameter("@TaskDetailOption", u.OverrideBlank(layout("TaskDetailOption"), 0))
                    .AddParameter("@TaskShowTransactions", u.OverrideBlank(layout("TaskShowTransactions"), 0))
                    .AddParameter("@EstLineFormat", u.OverrideBlank(layout("EstLineFormat"), 2))
                    .ExecNonQuery("sptLayoutUpdate")
                    layoutKey = .ReturnValue
                End With
            Catch ex As Exception
                appendError(ex.Message)
            End Try
            Return layoutKey
        End Function

        ''' <summary>
        ''' Returns sptLayoutReportUpdate's return value, or -9999 when the report is Nothing, its
        ''' Entity is blank, or the call throws.
        ''' </summary>
        Protected Function UpdateLayoutReport(ByVal report As ASObject, ByVal layoutKey As Long) As Long
            Dim reportKey As Long = -9999
            Dim ba As AMF3.ByteArray
            ' The watermark is copied into a plain Byte array so that it can be sent as an Image
            ' parameter.
            If Not report Is Nothing Then ba = report("Watermark")
            Dim baLength As Long = 0
            If Not ba Is Nothing Then baLength = ba.Length
            ' With no watermark, baLength is 0, so this declares bImage(-1), an empty array, and
            ' the loop never runs. A 3-byte watermark gives bImage(2), filled at indexes 0 to 2 by
            ' three ReadByte calls.
            Dim bImage(baLength - 1) As Byte
            For z As Long = 0 To baLength - 1
                bImage(z) = ba.ReadByte()
            Next

            ' The byte copy above runs outside this Try, so a failure there is not routed to
            ' appendError.
            Try
                If Not report Is Nothing Then
                    ' A report without an Entity is skipped entirely, leaving reportKey at -9999.
                    If OverrideBlank(report("Entity")) <> "" Then
                        With d
                            .RemoveParameters()
                            .AddParameter("@LayoutReportKey", u.DBValue(report("LayoutReportKey"), 0))
                            .AddParameter("@LayoutKey", u.DBValue(layoutKey))
                            .AddParameter("@Entity", u.DBValue(report("Entity")))
                            .AddParameter("@PaperType", u.DBValue(report("PaperType")))
                            .AddParameter("@PaperWidth", u.DBValue(report("PaperWidth")))
                            .AddParameter("@PaperHeight", u.DBValue(report("PaperHeight")))
                            .AddParameter("@PaperOrientation", u.DBValue(report("PaperOrientation")))

                            .AddParameter("@MarginTop", u.DBValue(report("MarginTop")))
                            .AddParameter("@MarginBottom", u.DBValue(report("MarginBottom")))
                            .AddParameter("@MarginLeft", u.DBValue(report("MarginLeft")))
                            .AddParameter("@MarginRight", u.DBValue(report("MarginRight")))

                            ' An empty array is still passed when there is no watermark, so the
                            ' parameter is always present.
                            .AddParameter("@Watermark", SqlDbType.Image, bImage)
                            .AddParameter("@WatermarkSizeMode", u.DBValue(report("WatermarkSizeMode")))

                            .AddParameter("@WatermarkAlignment", u.DBValue(report("WatermarkAlignment")))

                            .ExecNonQuery("sptLayoutReportUpdate")
                            reportKey = .ReturnValue
                        End With
                    End If
                End If
            Catch ex As Exception
                appendError(ex.Message)
            End Try
            Return reportKey
        End Function

        ''' <summary>
        ''' Writes one section row under the given report key and returns nothing. The caller learns
        ''' of failure only through the message appendError records.
        ''' </summary>
        Protected Sub UpdateLayoutSection(ByVal section As ASObject, ByVal reportKey As Long)
            Try
                With d
                    .RemoveParameters()
                    .AddParameter("@LayoutReportKey", u.DBValue(reportKey))
                    .AddParameter("@ElementID", u.DBValue(section("ElementID")))
                    .AddParameter("@ParentID", u.DBValue(section("ParentID")))
                    .AddParameter("@ReportTag", u.DBValue(section("ReportTag")))
                    .AddParameter("@Type", u.DBValue(section("Type")))
                    .AddParameter("@Name", u.DBValue(section("Name")))

                    .AddParameter("@BackColor", u.DBValue(section("BackColor")))
                    .AddParameter("@BorderColor", u.DBValue(section("BorderColor")))
                    .AddParameter("@BorderStyle", u.DBValue(section("BorderStyle")))
                    ' Border sides, and the other on/off flags, go through DBBoolValue, while
                    ' measurements and colours go through DBValue.
                    .AddParameter("@BorderLeft", u.DBBoolValue(section("BorderLeft")))
                    .AddParameter("@BorderRight", u.DBBoolValue(section("BorderRight")))
                    .AddParameter("@BorderTop", u.DBBoolValue(section("BorderTop")))
                    .AddParameter("@BorderBottom", u.DBBoolValue(section("BorderBottom")))
                    .AddParameter("@BorderThickness", u.DBValue(section("BorderThickness")))

                    .AddParameter("@Shadow", u.DBBoolValue(section("Shadow")))

                    .AddParameter("@X", u.DBValue(section("X")))
                    .AddParameter("@Y", u.DBValue(section("Y")))
                    .AddParameter("@Height", u.DBValue(section("Height")))
                    .AddParameter("@Width", u.DBValue(section("Width")))
                    .AddParameter("@CanGrow", u.DBBoolValue(section("CanGrow")))
                    .AddParameter("@CanShrink", u.DBBoolValue(section("CanShrink")))
                    .AddParameter("@PrintAtBottom", u.DBBoolValue(section("PrintAtBottom")))

                    .ExecNonQuery("sptLayoutSectionUpdate")
                End With
            Catch ex As Exception
                appendError(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Writes one design item (text, line, shape, image or data field) under the given report
        ''' key, using the same byte-copy pattern for ImageData as the watermark.
        ''' </summary>
        Protected Sub UpdateLayoutItems(ByVal item As ASObject, ByVal reportKey As Long)
            Dim ba As AMF3.ByteArray
            ba = item("ImageData")
            Dim baLength As Long = 0
            If Not ba Is Nothing Then baLength = ba.Length
            ' As with the watermark, a missing image gives an empty array. Here, however, item
            ' itself is read without a Nothing check and outside the Try.
            Dim bImage(baLength - 1) As Byte
            For z As Long = 0 To baLength - 1
                bImage(z) = ba.ReadByte()
            Next

            Try
                With d
                    .RemoveParameters()
                    ' reportKey is passed as-is, unlike the section helper, which wraps it in
                    ' DBValue.
                    .AddParameter("@LayoutReportKey", reportKey)

                    .AddParameter("@ElementID", u.DBValue(item("ElementID")))
                    .AddParameter("@ParentID", u.DBValue(item("ParentID")))
                    .AddParameter("@ReportTag", u.DBValue(item("ReportTag")))

                    .AddParameter("@Type", u.DBValue(item("Type")))
                    .AddParameter("@Name", u.DBValue(item("Name")))
                    .AddParameter("@BackColor", u.DBValue(item("BackColor")))
                    .AddParameter("@BorderColor", u.DBValue(item("BorderColor")))
                    .AddParameter("@BorderStyle", u.DBValue(item("BorderStyle")))
                    .AddParameter("@BorderLeft", u.DBBoolValue(item("BorderLeft")))
                    .AddParameter("@BorderRight", u.DBBoolValue(item("BorderRight")))
                    .AddParameter("@BorderTop", u.DBBoolValue(item("BorderTop")))
                    .AddParameter("@BorderBottom", u.DBBoolValue(item("BorderBottom")))
                    .AddParameter("@BorderThickness", u.DBValue(item("BorderThickness")))

                    .AddParameter("@Shadow", u.DBBoolValue(item("Shadow")))

                    .AddParameter("@X", u.DBValue(item("X")))
                    .AddParameter("@Y", u.DBValue(item("Y")))
                    .AddParameter("@Height", u.DBValue(item("Height")))
                    .AddParameter("@Width", u.DBValue(item("Width")))
                    .AddParameter("@Text", u.DBValue(item("Text")))

                    .AddParameter("@ForeColor", u.DBValue(item("ForeColor")))

                    .AddParameter("@FontFamily", u.DBValue(item("FontFamily")))
                    .AddParameter("@FontSize", u.DBValue(item("FontSize")))
                    .AddParameter("@FontItalic", u.DBBoolValue(item("FontItalic")))
                    .AddParameter("@FontBold", u.DBBoolValue(item("FontBold")))
                    .AddParameter("@FontUnderline", u.DBBoolValue(item("FontUnderline")))
                    .AddParameter("@TextAlign", u.DBValue(item("TextAlign")))

                    .AddParameter("@LineColor", u.DBValue(item("LineColor")))
                    .AddParameter("@LineStyle", u.DBValue(item("LineStyle")))
                    .AddParameter("@LineWeight", u.DBValue(item("LineWeight")))
                    .AddParameter("@X1", u.DBValue(item("X1")))
                    .AddParameter("@Y1", u.DBValue(item("Y1")))
                    .AddParameter("@X2", u.DBValue(item("X2")))
                    .AddParameter("@Y2", u.DBValue(item("Y2")))
                    .AddParameter("@CornerRadius", u.DBValue(item("CornerRadius")))
                    ' ShapeType uses OverrideBlank with no default, and DecimalPlaces below falls
                    ' back to 0.
                    .AddParameter("@ShapeType", u.OverrideBlank(item("ShapeType")))

                    .AddParameter("@ImageData", SqlDbType.Image, bImage)
                    .AddParameter("@ImageAlignment", u.DBValue(item("ImageAlignment")))
                    .AddParameter("@ImageMode", u.DBValue(item("ImageMode")))

                    .AddParameter("@DataField", u.DBValue(item("DataField")))

                    .AddParameter("@ConfigData", u.DBValue(item("ConfigData")))

                    .AddParameter("@WordWrap", u.DBBoolValue(item("WordWrap")))
                    .AddParameter("@CanGrow", u.DBBoolValue(item("CanGrow")))
                    .AddParameter("@CanShrink", u.DBBoolValue(item("CanShrink")))

                    .AddParameter("@DataType", u.DBValue(item("DataType")))
                    .AddParameter("@DecimalPlaces", u.OverrideBlank(item("DecimalPlaces"), 0))
                    .AddParameter("@ShowCurrencySymbol", u.DBBoolValue(item("ShowCurrencySymbol")))

                    .ExecNonQuery("sptLayoutItemsUpdate")
                End With
            Catch ex As Exception
                appendError(ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Deletes a layout through sptLayoutDelete, sending LayoutKey as 0 when it is blank.
        ''' Refusals arrive as negative return codes.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request) = False Then Return response


            With d
                .RemoveParameters()

                .AddParameter("@LayoutKey", OverrideBlank(parms("LayoutKey"), 0))

                .ExecNonQuery("sptLayoutDelete")
                ' Zero or positive return values add no error. Each known negative code names the
                ' record that still uses the layout.
                If .ReturnValue < 0 Then
                    Dim errorMessage As String = ""
                    Select Case .ReturnValue
                        Case -1         'project
                            errorMessage = "a Project"
                        Case -2         'Company
                            errorMessage = "a Company"
                        Case -3         'Campaign
                            errorMessage = "a Campaign"
                        ' -4 records its own message and leaves errorMessage empty, so the generic
                        ' message below is not added a second time.
                        Case -4         'default layout
                            appendError("This layout could not be deleted because it is the Default Layout in your company preferences")
                        Case -5         'Invoice
                            errorMessage = "an Invoice"
                        Case -6         'Opportunity
                            errorMessage = "an Opportunity"
                        Case -7         'Estimate
                            errorMessage = "an Estimate"
                    End Select
                    ' A negative code not listed above, such as -8, leaves errorMessage empty, so
                    ' no error is recorded.
                    If errorMessage.Length > 0 Then appendError("This layout could not be deleted because it is linked to " & errorMessage)
                End If
            End With

            Return setResponse()
        End Function

        ''' <summary>
        ''' Duplicates a layout and reports the new key. The request key is read as "layoutKey",
        ''' exactly as written here.
        ''' </summary>
        Public Function copyLayout(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request) = False Then Return response

            Dim layoutkey As Long = OverrideBlank(parms("layoutKey"), 0)
            ' Keys of 0 or less, including a blank key that OverrideBlank turns into 0, skip the
            ' copy, and newLayoutKey is then not set.
            If layoutkey > 0 Then
                With d
                    .RemoveParameters()

                    .AddParameter("@LayoutKey", layoutkey)
                    .ExecNonQuery("sptLayoutCopy")
                    ' A null return value from sptLayoutCopy is reported as 0.
                    response("newLayoutKey") = OverrideNull(d.ReturnValue, 0)
                End With
            End If

            Return setResponse()
        End Function
    End Class
End Namespace
