' Builds reports whose layout comes from a DesignerEngine instead of a fixed design, and gives
' derived report classes helpers to adjust that layout at run time. initReport creates the engine
' first. generateReport then asks it for a layout for an entity and layout key, copies over its
' sections, subreports and per-control layout settings, and wires the format callback and the
' section Format events. Only after that step succeeds do the lookup, prefix-rewriting,
' subreport-grouping and hide-and-collapse helpers have anything to work on. Option Strict Off is
' needed because several helpers read properties such as Name, Y1 or Top through Object-typed
' variables by late binding.
Option Strict Off

Imports com.TheSilentGroup.Fluorine
Imports DataDynamics
Imports System.Drawing

Imports GALTEVIO.Framework.Reports.ReportDesigner

Public MustInherit Class DesignerReportBase
	Inherits Reports.StandardReportBase

	''' <summary>
	''' Created in initReport. generateReport, indentControl, getFont and the sections and
	''' subReports properties all read it, so they must not run before initReport.
	''' </summary>
	Protected de As DesignerEngine
	''' <summary>
	''' addAddressField fills this list. generateReport copies it into the report only when it is
	''' not empty, so every addAddressField call must come before generateReport.
	''' </summary>
	Protected addressFieldList As New ArrayList
	''' <summary>
	''' Keyed by control name. It stays Nothing until generateReport succeeds, which is why
	''' getControlLayoutProperties checks it for Nothing first.
	''' </summary>
	Protected controlLayoutProperties As Hashtable

	''' <summary>
	''' These fields are declared WithEvents, so assigning them in generateReport attaches the
	''' overridable _Format handlers at the bottom of the class to the engine's sections. Until then
	''' no handler is wired.
	''' </summary>
	Protected WithEvents reportHeaderSection As ActiveReports.ReportHeader
	Protected WithEvents reportFooterSection As ActiveReports.ReportFooter
	Protected WithEvents pageHeaderSection As ActiveReports.PageHeader
	Protected WithEvents pageFooterSection As ActiveReports.PageFooter
	Protected WithEvents detailSection As ActiveReports.Detail

	''' <summary>
	''' The values start at 1 and there is no member for 0, so an unassigned DisplayOption variable
	''' holds 0 and matches none of the names.
	''' </summary>
	Public Enum DisplayOption As Byte
		NO_DETAIL = 1
		SUB_ITEM_DETAIL = 2
		TRANSACTIONS = 3
		HIDDEN = 4
	End Enum


	Protected Overrides Function initReport(ByVal request As ASObject, Optional ByVal aspxCaller As Boolean = False) As Boolean
		' The engine is built before the base initialization runs. The Boolean result is whatever
		' the base returns.
		de = New DesignerEngine(d, Me)
		Return MyBase.initReport(request, aspxCaller)
	End Function

	Protected Sub generateReport(ByVal entity As String, Optional ByVal layoutKeyField As String = "layoutKey")
		' The layout key is read from parms under the given field name and passed through
		' u.OverrideBlank with 0 and "". The other overload then takes it as a Long, which Option
		' Strict Off allows as an implicit conversion.
		generateReport(entity, u.OverrideBlank(parms(layoutKeyField), 0, ""))
	End Sub

	Protected Sub generateReport(ByVal entity As String, ByVal layoutKey As Long)
		' When de.newReport succeeds, the engine's report becomes rpt and gets the address list,
		' the subreports and the formatControl callback. The section references are then copied
		' over. On failure, one error is added, but only if no error has been recorded yet.
		If de.newReport(entity, layoutKey) Then
			rpt = de.report
			' When the list is empty, rpt.addressFieldList is left untouched rather than set to an
			' empty array.
			If addressFieldList.Count > 0 Then
				rpt.addressFieldList = addressFieldList.ToArray
			End If
			rpt.subReports = subReports
			' This must follow the assignment of rpt, because setFormatControlFunction writes to
			' rpt.
			setFormatControlFunction(AddressOf formatControl)
			With de
				reportHeaderSection = .reportHeaderSection
				reportFooterSection = .reportFooterSection
				pageHeaderSection = .pageHeaderSection
				pageFooterSection = .pageFooterSection
				detailSection = .detailSection
				controlLayoutProperties = .controlLayoutProperties
			End With
		Else
			' LCase makes the entity match case-insensitive, so "Invoice" and "INVOICE" both get
			' the invoice-specific message.
			Select Case LCase(entity)
				Case "estimate" : If Not errorsExist Then appendError("Error loading the report layout. Make sure that the estimate section of the layout has been correctly entered.", "row", "", "")
				Case "invoice" : If Not errorsExist Then appendError("Error loading the report layout. Make sure that the invoice section of the layout has been correctly entered.", "row", "", "")
				Case Else : If Not errorsExist Then appendError("Error loading the report layout", "row", "", "")
			End Select
		End If
	End Sub

	Protected Sub setFormatControlFunction(ByVal fnc As DesignerActiveReportBase.FormatControlCall)
		' The delegate is stored on rpt, so a derived class can call this again later to swap in a
		' different callback.
		rpt.formatControlFunction = fnc
	End Sub

	Protected Function getSection(ByVal name As String) As ActiveReports.Section
		' Returns Nothing for an unknown section name, so callers must check the result before
		' using it.
		If sections.Contains(name) Then
			Return sections(name)
		Else
			Return Nothing
		End If
	End Function

	Protected Function getSectionFieldsByDataField(ByVal section As ActiveReports.Section, ByVal dataField As String) As Array
		' Only TextBox controls are considered. The result is an Object array in section order,
		' and it is empty when nothing matches.
		Dim a As New ArrayList
		For Each ctl As ActiveReports.ARControl In section.Controls
			If TypeOf ctl Is ActiveReports.TextBox Then
				If ctl.DataField = dataField Then
					a.Add(ctl)
				End If
			End If
		Next

		Return a.ToArray
	End Function

	Protected Function getSectionFieldsByDataField(ByVal section As ActiveReports.Section, ByVal dataFields() As String) As Array
		Dim a As New ArrayList
		For Each ctl As ActiveReports.ARControl In section.Controls
			If TypeOf ctl Is ActiveReports.TextBox Then
				' Array.IndexOf matches a control when its DataField equals any entry in
				' dataFields.
				If Array.IndexOf(dataFields, ctl.DataField) >= 0 Then
					a.Add(ctl)
				End If
			End If
		Next

		Return a.ToArray
	End Function

	Protected Function getFieldsByDataField(ByVal dataField As String) As Array
		Dim a As New ArrayList
		' Hashtable enumeration order is not defined, so controls from different sections come
		' back in no guaranteed order.
		Dim e As IDictionaryEnumerator = sections.GetEnumerator
		While e.MoveNext
			a.AddRange(getSectionFieldsByDataField(CType(e.Value, ActiveReports.Section), dataField))
		End While

		Return a.ToArray
	End Function

	Protected Function getSubReport(ByVal name As String) As ActiveReports.SubReport
		' Returns Nothing when no subreport has that name.
		If subReports.Contains(name) Then
			Return subReports(name)
		Else
			Return Nothing
		End If
	End Function

	Protected Function getFieldsByConfigData(ByVal propertyName As String, ByVal value As Object, Optional ByVal section As ActiveReports.Section = Nothing) As Array
		Dim a As New ArrayList
		Dim lp As LayoutItem
		' With no section given, the section named "Detail" is used. That section has to exist,
		' and every named control in it must have a layout entry, because lp is dereferenced
		' without a check.
		If section Is Nothing Then section = getSection("Detail")
		For Each c As Object In section.Controls
			If u.OverrideBlank(c.Name) > "" Then
				lp = getControlLayoutProperties(c.Name)
				' The comparison is late-bound. For example, formatSubreportGroups passes
				' "ShowSubtotal" and True to pick out the textboxes flagged for subtotals.
				If lp.configData.Item(propertyName) = value Then a.Add(c)
			End If
		Next

		Return a.ToArray
	End Function

	Protected Function getControlLayoutProperties(ByVal name As String) As LayoutItem
		' Before generateReport succeeds, or for a name with no entry, the result is Nothing.
		If controlLayoutProperties Is Nothing Then Return Nothing
		If controlLayoutProperties.Contains(name) Then
			Return controlLayoutProperties(name)
		Else
			Return Nothing
		End If
	End Function

	Protected Sub addAddressField(ByVal addressBlockDataField As String, ByVal addr1DataField As String, ByVal addr2DataField As String, ByVal addr3DataField As String, ByVal cityDataField As String, ByVal stateDataField As String, ByVal zipDataField As String, Optional ByVal countryDataField As String = "")
		' Only records the mapping. It takes effect when generateReport hands the list to the
		' report. The country field defaults to "".
		addressFieldList.Add(New AddressField(addressBlockDataField, addr1DataField, addr2DataField, addr3DataField, cityDataField, stateDataField, zipDataField, countryDataField))
	End Sub

	Protected Sub indentControl(ByVal ctl As ActiveReports.ARControl, ByVal indentWidth As Single, Optional ByVal props As LayoutItem = Nothing, Optional ByVal fromRight As Boolean = False)
		' When no layout item is passed, the one stored under the control's name is used. That may
		' be Nothing if the control has no entry.
		If props Is Nothing Then props = getControlLayoutProperties(ctl.Name)
		de.indentControl(ctl, indentWidth, props, fromRight)
	End Sub

	Protected Function getFont(ByVal fontFamily As String, ByVal fontSize As Single, ByVal fontBold As Boolean, ByVal fontItalic As Boolean, ByVal fontUnderline As Boolean) As Font
		Return de.getFont(fontFamily, fontSize, fontBold, fontItalic, fontUnderline)
	End Function

	Protected Sub modifyDataFieldPrefixForSection(ByVal prefix As String, ByVal newPrefix As String, ByVal sectionName As String)
		' If the section is missing, nothing happens.
		Dim sec As ActiveReports.Section = getSection(sectionName)

		Dim s As String
		If sec IsNot Nothing Then
			For Each cntrl As ActiveReports.ARControl In sec.Controls
				If TypeOf cntrl Is ActiveReports.TextBox Then
					s = cntrl.DataField

					' The length check keeps Substring from throwing on short values. Example:
					' prefix "Est" and newPrefix "Inv" turn "EstTotal" into "InvTotal", while "Es"
					' is left unchanged.
					If s.Length >= prefix.Length Then
						If s.Substring(0, prefix.Length) = prefix Then
							cntrl.DataField = newPrefix & s.Substring(prefix.Length)
						End If
					End If
				End If
			Next
		End If
	End Sub

	' createCustomFieldTempTable
	' Create a temporary table and set the fields to the page layout custom fields
	Protected Sub createCustomFieldTempTable(ByVal entity As String, ByVal associatedEntity As String, ByVal prefix As String, ByVal tempTableName As String, ByVal rootKeyField As String, ByVal rootTable As String)

		' Works in three phases. It creates the table with one column per custom field, inserts
		' one row per record key of the root table, then fills each column with one UPDATE per
		' field. Each phase after the first is skipped once an error exists.
		Dim fvs As DataView
		Dim fv As DataRowView
		Dim s As String
		Dim fieldName As String
		Dim displayType As Short

		' Create the temp table and define necessary fields
		s = "CREATE TABLE " & tempTableName & " (CustomFieldKey int null"
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", companyKey, 0, 0)
		fvs = d.ExecuteDataView("spCF_InitLoadFieldSets")
		If (d.Populated) Then
			' Keeps only field sets owned by companyKey for the associated entity. Single quotes
			' are doubled so the value stays a valid literal in the filter expression.
			fvs.RowFilter = "FSOwnerEntityKey = " & companyKey & " AND FSAssociatedEntity = '" & Replace(associatedEntity, "'", "''") & "'"
			For Each fv In fvs
				' The prefix is added to each column name, and "]" is doubled so the name stays
				' inside its brackets. Example: prefix "CF_" with field "a]b" gives the column
				' [CF_a]]b].
				fieldName = Replace(prefix & u.OverrideNull(fv.Item("FieldName")), "]", "]]")
				displayType = u.OverrideNull(fv.Item("DisplayType"), 0)
				' Display types 1 and 2 become decimal(24,4) and 3 becomes datetime. Every other
				' value, including the 0 used for a null type, becomes varchar(8000).
				Select Case CInt(displayType)
					Case 1, 2 : s &= ", [" & fieldName & "] decimal(24,4) null"
					Case 3 : s &= ", [" & fieldName & "] datetime null"
					Case Else : s &= ", [" & fieldName & "] varchar(8000) null"
				End Select
			Next
		End If
		' If no field-set rows were returned, the table has only the CustomFieldKey column.
		s &= ")"
		d.RemoveParameters(False)
		Try
			d.ExecNonQuery(CommandType.Text, s, False)
		Catch
			' A failure here sets errorsExist, and that stops both later phases.
			appendError("Error creating temp tables for custom fields", "row", "", "")
		End Try

		If Not errorsExist Then
			' Insert record keys
			Select Case rootTable
				' tCompany and tUser are filtered on OwnerCompanyKey. tStaff reads its keys from
				' tUser by CompanyKey. Purchase order detail rows join to their header for the
				' company. Any other root table must have a CompanyKey column. Keys of 0 or less
				' are never inserted.
				Case "tCompany", "tUser" : s = "Insert Into " & tempTableName & " (CustomFieldKey) " & "Select " & rootKeyField & " from " & rootTable & " (nolock) Where " & rootKeyField & " > 0 and OwnerCompanyKey = " & companyKey
				Case "tStaff" : s = "Insert Into " & tempTableName & " (CustomFieldKey) " & "Select " & rootKeyField & " from tUser (nolock) Where " & rootKeyField & " > 0 and CompanyKey = " & companyKey
				Case "tPurchaseOrderDetail" : s = "Insert Into " & tempTableName & " (CustomFieldKey) " & "Select pod." & rootKeyField & " from tPurchaseOrderDetail pod (nolock) inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey Where pod." & rootKeyField & " > 0 and po.CompanyKey = " & companyKey
				Case Else : s = "Insert Into " & tempTableName & " (CustomFieldKey) " & "Select " & rootKeyField & " from " & rootTable & " (nolock) Where " & rootKeyField & " > 0 and CompanyKey = " & companyKey
			End Select
			d.RemoveParameters(False)
			Try
				d.ExecNonQuery(CommandType.Text, s, False)
			Catch
				appendError("Error creating temp tables for custom fields", "row", "", "")
			End Try
		End If

		If Not errorsExist Then
			' Set record values
			For Each fv In fvs
				fieldName = u.OverrideNull(fv.Item("FieldName"))
				displayType = u.OverrideNull(fv.Item("DisplayType"), 0)
				' The column name carries the prefix, but the lookup in vCFValues uses the bare
				' field name. Blank or null values are skipped, so those cells stay NULL.
				s = "update " & tempTableName & " set [" & Replace(prefix & fieldName, "]", "]]") & "] = FieldValue" & _
					" From vCFValues" & _
					" Where vCFValues.FieldName = '" & Replace(fieldName, "'", "''") & "' and EntityKey = " & companyKey & " and Entity = '" & Replace(entity, "'", "''") & "' and " & tempTableName & ".CustomFieldKey = vCFValues.CustomFieldKey" & _
					" AND LEN(ISNULL(FieldValue, '')) > 0"
				' A failed update is swallowed so the remaining fields still get filled.
				Try
					d.ExecNonQuery(CommandType.Text, s, False)
				Catch
					' Ignore Error
				End Try
			Next
		End If
	End Sub

	''' <summary>
	''' Restores every control's vertical position from its layout entry and makes it visible again,
	''' undoing the shifts HideControl made. Each control in the section needs a layout entry.
	''' </summary>
	Protected Sub resetControlProperties(ByVal section As ActiveReports.Section)
		Dim props As LayoutItem
		For Each o As Object In section.Controls
			props = getControlLayoutProperties(o.Name)
			' Lines are positioned by their Y1 and Y2 ends, not by Top.
			If TypeOf o Is ActiveReports.Line Then
				o.Y1 = props.y1Inches
				o.Y2 = props.y2Inches
			Else
				o.Top = props.yInches
			End If
			o.Visible = True
		Next
	End Sub

	Protected Sub InsertSubreportGroup(ByVal subReport As ActiveReports.SubReport, ByVal groupField As String, ByVal nameSuffix As String, Optional ByVal font As Font = Nothing)
		' The header and footer get the suffix in their names. The header textbox is named
		' "txtGroupHeader" plus the suffix, which is the name formatSubreportGroups expects as
		' controlName.
		subReport.Report.Sections.InsertGroupHF("GroupHeader" & nameSuffix, "GroupFooter" & nameSuffix)

		Dim groupHeader As ActiveReports.GroupHeader = subReport.Report.Sections("GroupHeader" & nameSuffix)
		Dim groupFooter As ActiveReports.GroupFooter = subReport.Report.Sections("GroupFooter" & nameSuffix)

		Dim txt As New ActiveReports.TextBox
		txt.DataField = groupField
		txt.Name = "txtGroupHeader" & nameSuffix

		groupHeader.DataField = groupField
		groupHeader.CanGrow = True
		groupHeader.CanShrink = True
		groupHeader.Controls.Add(txt)

		groupFooter.CanGrow = True
		groupFooter.CanShrink = True
		' A zero-height footer prints nothing unless formatSubreportGroups later adds subtotal
		' boxes to it.
		groupFooter.Height = 0
	End Sub

	Protected Sub formatSubreportGroups(ByVal groupHeader As ActiveReports.GroupHeader, ByVal detailSection As ActiveReports.Detail, ByVal groupFooter As ActiveReports.GroupFooter, ByVal controlName As String, ByVal controlWidth As Single, ByVal showSubtotal As Boolean, ByVal hideDetail As Boolean, ByRef indentWidth As Single, ByVal indentLevel As Integer, Optional ByVal font As Font = Nothing)
		' The subtotal candidates are the detail textboxes whose layout config has ShowSubtotal
		' equal to True.
		Dim subtotals As Array = getFieldsByConfigData("ShowSubtotal", True, detailSection)

		Dim t As ActiveReports.TextBox
		Dim s As ActiveReports.TextBox
		t = groupHeader.Controls(controlName)
		' Example: indentWidth 0.25 and controlWidth 3 give Left 0.25 and Width 2.75, so the right
		' edge stays at 3.
		t.Left = indentWidth
		t.Width = controlWidth - indentWidth
		If font IsNot Nothing Then
			t.Font = font ' Must be called AFTER the Width is set; otherwise, ActiveReports will shorten the width to match the font size/type.
		Else
			' Without a given font, the current font is rebuilt in bold, keeping its family, size,
			' italic and underline.
			t.Font = getFont(t.Font.FontFamily.Name, t.Font.Size, True, t.Font.Italic, t.Font.Underline)
		End If
		t.CanGrow = True
		t.CanShrink = True

		If showSubtotal Then
			For Each c As ActiveReports.TextBox In subtotals
				s = New ActiveReports.TextBox
				With s
					' The indent level makes the names unique across nesting levels. Example:
					' "txtAmount_subtotal_2".
					.Name = c.Name & "_subtotal_" & indentLevel.ToString
					.Alignment = c.Alignment
					.BackColor = c.BackColor
					If Not hideDetail Then .Border.TopStyle = ActiveReports.BorderLineStyle.Solid
					.Bounds = c.Bounds
					.CanGrow = True
					.CanShrink = True
					.DataField = c.DataField
					If font IsNot Nothing Then
						.Font = font
					Else
						.Font = getFont(c.Font.FontFamily.Name, c.Font.Size, True, c.Font.Italic, c.Font.Underline)
					End If
					.ForeColor = c.ForeColor
					.Height = c.Height
					.Left = c.Left
					.OutputFormat = c.OutputFormat
					' Tying the sum to this group header makes it a running subtotal that restarts
					' for each group value.
					.SummaryFunc = ActiveReports.SummaryFunc.Sum
					.SummaryGroup = groupHeader.Name
					.SummaryType = ActiveReports.SummaryType.SubTotal
					.Padding = c.Padding
					.Tag = "subtotal"
				End With
				If hideDetail Then
					groupHeader.Controls.Add(s)
					' Example: the header text ends at 3.0 (Left 0.25 plus Width 2.75) and the
					' subtotal starts at 2.5. The width shrinks by 0.5 to 2.25, so the text stops
					' where the total begins.
					If t.Left + t.Width > s.Left Then ' Check if control sizes have to be adjusted for total to fit next to element
						t.Width = t.Width - ((t.Left + t.Width) - s.Left)
					End If
				Else
					groupFooter.Controls.Add(s)
				End If
			Next
		End If

		If hideDetail Then
			' With the detail collapsed and hidden, only the group rows with their subtotals
			' print.
			detailSection.Height = 0
			detailSection.Visible = False
		End If
	End Sub

	Protected Sub HideControl(ByVal controlToHide As ActiveReports.ARControl)
		' Hides a control and moves the visible controls below it upward. Controls are split into
		' those beside it in the same vertical band, those below and horizontally overlapping it,
		' and those below to its left or right. A side is moved only when nothing beside the
		' hidden control blocks it.
		Dim Container As ActiveReports.Section = controlToHide.Parent
		Dim ControlsToMoveUpLeftSide As New ArrayList
		Dim ControlsToMoveUpRightSide As New ArrayList
		Dim ControlsToMoveUpFullWidth As New ArrayList
		Dim NoOverlapLeftSide As Boolean = True
		Dim NoOverlapRightSide As Boolean = True
		Dim NoSplit As Boolean = True
		' This starts as the hidden control's height. It is only used as the distance threshold in
		' the check below.
		Dim DistToShiftUpFullWidth As Single = controlToHide.Height
		Dim DistToShiftUpLeftSide As Single = 0
		Dim DistToShiftUpRightSide As Single = 0

		'Loop through all controls looking for ones to move
		For Each c As ActiveReports.ARControl In Container.Controls
			If c.Name <> controlToHide.Name And c.Visible Then
				' Despite its name, this call tests vertical spans. A true result means c sits
				' beside the hidden control, which blocks moving that side.
				If ControlsOverlapHorizontally(c, controlToHide) Then
					If c.Left < controlToHide.Left Then
						NoOverlapLeftSide = False
					ElseIf (c.Left + c.Width) > controlToHide.Left + controlToHide.Width Then
						NoOverlapRightSide = False
					Else
						NoSplit = False
					End If
				ElseIf ControlsOverlapVertically(c, controlToHide) And c.Top > controlToHide.Top Then
					ControlsToMoveUpFullWidth.Add(c)
					' Example: the hidden control has Top 1.0 and Height 0.2. A control at Top 1.3
					' qualifies, because 1.1 is less than 1.2, but one at Top 1.5 does not. For
					' qualifying controls, the smallest Top of those straddling the left or right
					' edge is recorded.
					If c.Top - DistToShiftUpFullWidth < controlToHide.Top + controlToHide.Height Then
						If ((c.Left + c.Width) > controlToHide.Left) And (c.Left <= controlToHide.Left) And (DistToShiftUpLeftSide > c.Top Or DistToShiftUpLeftSide = 0) Then
							DistToShiftUpLeftSide = c.Top
						End If
						If (c.Left < (controlToHide.Left + controlToHide.Width)) And ((c.Left + c.Width) > (controlToHide.Left + controlToHide.Width)) And (DistToShiftUpRightSide > c.Top Or DistToShiftUpRightSide = 0) Then
							DistToShiftUpRightSide = c.Top
						End If
					End If
				ElseIf c.Top > controlToHide.Top Then 'Loop through all controls with an earlier Top property
					If c.Left < controlToHide.Left Then
						ControlsToMoveUpLeftSide.Add(c)
					Else
						ControlsToMoveUpRightSide.Add(c)
					End If
				End If
			End If
		Next

		'Fix if both left and right were split
		If ((Not NoOverlapLeftSide) And (ControlsToMoveUpLeftSide.Count > 0) And (DistToShiftUpLeftSide > 0)) Or ((Not NoOverlapRightSide) And (ControlsToMoveUpRightSide.Count > 0) And (DistToShiftUpRightSide > 0)) Then
			NoSplit = False
		End If
		' When both sides recorded a value, both are set to the smaller one, so the two sides
		' shift together.
		If (DistToShiftUpLeftSide > 0 And DistToShiftUpRightSide > 0) Then
			If DistToShiftUpLeftSide > DistToShiftUpRightSide Then
				DistToShiftUpLeftSide = DistToShiftUpRightSide
			Else
				DistToShiftUpRightSide = DistToShiftUpLeftSide
			End If
		End If

		'Zero out distances if left/right side has no controls
		If NoOverlapLeftSide And ControlsToMoveUpLeftSide.Count = 0 Then DistToShiftUpLeftSide = 0
		' A side with nothing recorded ends up shifting by exactly the hidden control's height.
		' Example: 0 becomes |0 - 0.2| = 0.2.
		DistToShiftUpLeftSide = Math.Abs(DistToShiftUpLeftSide - controlToHide.Height)
		If NoOverlapRightSide And ControlsToMoveUpRightSide.Count = 0 Then DistToShiftUpRightSide = 0
		DistToShiftUpRightSide = Math.Abs(DistToShiftUpRightSide - controlToHide.Height)

		'Move everything up
		If NoOverlapLeftSide Then
			' The controls are typed Object, so Y1, Y2 and Top are reached by late binding.
			For Each c As Object In ControlsToMoveUpLeftSide
				If TypeOf c Is ActiveReports.Line Then
					c.Y1 = c.Y1 - DistToShiftUpLeftSide
					c.Y2 = c.Y2 - DistToShiftUpLeftSide
				Else
					c.Top = c.Top - DistToShiftUpLeftSide
				End If
			Next
		End If
		If NoOverlapRightSide Then
			For Each c As Object In ControlsToMoveUpRightSide
				If TypeOf c Is ActiveReports.Line Then
					c.Y1 = c.Y1 - DistToShiftUpRightSide
					c.Y2 = c.Y2 - DistToShiftUpRightSide
				Else
					c.Top = c.Top - DistToShiftUpRightSide
				End If
			Next
		End If
		If NoSplit Then
			' The full-width group moves by the smaller of the two side distances.
			If DistToShiftUpLeftSide > DistToShiftUpRightSide Then
				DistToShiftUpLeftSide = DistToShiftUpRightSide
			End If
			For Each c As Object In ControlsToMoveUpFullWidth
				If TypeOf c Is ActiveReports.Line Then
					c.Y1 = c.Y1 - DistToShiftUpLeftSide
					c.Y2 = c.Y2 - DistToShiftUpLeftSide
				Else
					c.Top = c.Top - DistToShiftUpLeftSide
				End If
			Next
		End If

		'Hide that which is to be hidden
		controlToHide.Visible = False
	End Sub


	Protected Function ControlsOverlapHorizontally(ByVal Control1 As ActiveReports.ARControl, ByVal Control2 As ActiveReports.ARControl) As Boolean
		'Returns true if the two controls overlap at all in the vertical direction
		Dim Control1Bottom As Single = Control1.Top + Control1.Height
		Dim Control2Bottom As Single = Control2.Top + Control2.Height
		' Touching edges count as overlap. Example: spans 1.0–1.2 and 1.2–1.4 return True.
		If (Control1.Top >= Control2.Top And Control1.Top <= Control2Bottom) Or (Control1.Top <= Control2.Top And Control1Bottom >= Control2.Top) Then
			Return True
		Else
			Return False
		End If
	End Function

	Protected Function ControlsOverlapVertically(ByVal Control1 As ActiveReports.ARControl, ByVal Control2 As ActiveReports.ARControl) As Boolean
		'Returns true if the two controls overlap at all in the horizontal direction
		Dim Control1Right As Single = Control1.Left + Control1.Width
		Dim Control2Right As Single = Control2.Left + Control2.Width
		' Compares Left and Width spans. As above, shared edges count as overlap.
		If (Control1.Left >= Control2.Left And Control1.Left <= Control2Right) Or (Control1.Left <= Control2.Left And Control1Right >= Control2.Left) Then
			Return True
		Else
			Return False
		End If
	End Function


	Protected ReadOnly Property sections As Hashtable
		Get
			' Reading this before initReport throws, because de is still Nothing.
			Return de.sections
		End Get
	End Property

	Protected ReadOnly Property subReports As Hashtable
		Get
			Return de.subReports
		End Get
	End Property

	Protected ReadOnly Property Fields As ActiveReports.FieldCollection
		Get
			' Only meaningful after generateReport has assigned rpt.
			Return rpt.Fields
		End Get
	End Property

	''' <summary>
	''' These empty hooks run through the Handles clauses once generateReport assigns the section
	''' fields. Derived reports override them to change each section as it formats.
	''' </summary>
	Protected Overridable Sub reportHeaderSection_Format(sender As Object, e As EventArgs) Handles reportHeaderSection.Format
	End Sub

	Protected Overridable Sub reportFooterSection_Format(sender As Object, e As EventArgs) Handles reportFooterSection.Format
	End Sub

	Protected Overridable Sub pageHeaderSection_Format(sender As Object, e As EventArgs) Handles pageHeaderSection.Format
	End Sub

	Protected Overridable Sub pageFooterSection_Format(sender As Object, e As EventArgs) Handles pageFooterSection.Format
	End Sub

	Protected Overridable Sub detailSection_Format(sender As Object, e As EventArgs) Handles detailSection.Format
	End Sub

	''' <summary>
	''' generateReport registers this method as the report's format callback. The base version does
	''' nothing.
	''' </summary>
	Protected Overridable Sub formatControl(ByVal section As ActiveReports.Section, ByVal ctl As Object)
	End Sub

End Class
