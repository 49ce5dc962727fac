' Renders a DataView as HTML table markup. Columns come from DataItem objects and grouping levels
' from Group objects, both kept in the order markup or code assigns them. CreateChildControls
' walks the view once, writing grid headers, group headers and footers, detail cells, subtotals
' and a grand total into StringBuilders. Those pieces are joined into one or two tables and added
' as a single LiteralControl, so nothing inside the grid is a live server control. Sort,
' RowFilter, paging, selection and column settings are read only while that markup is built, so
' they must be set before DataBind or EnsureChildControls runs. Templates become text through
' TemplateToText, and bracketed names in text, link and URL patterns are filled from PageVariables
' first and from the current row second.
Imports GALTEVIO.Modules
#Region " Imports "

Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Web.HttpContext
Imports System.Globalization
#End Region

Namespace Global.GALTEVIO.Framework.Controls

	''' <summary>
	'''     Templated grid that renders a DataView as an HTML table.
	''' </summary>
	''' <remarks>
	'''     Supports groups, subtotals, paging and a scrolling list mode.
	''' </remarks>

	<ParseChildren(True)> Public Class DataGrid
		Inherits Control
		Implements INamingContainer

#Region " Internal Variables "

		''' <summary>
		''' When s is Nothing at build time, CreateChildControls takes the hosting page's s, and it
		''' throws an ApplicationException if that is Nothing too.
		''' </summary>
		Public s As DBSession
		''' <summary>
		''' u is handed the grid's s at the start of every CreateChildControls call, before any of
		''' its members are used there.
		''' </summary>
		Private u As New Utilities

		Private moDefaultTemplate As ITemplate
		Private moItemHeaderTemplate As ITemplate
		Private moItemFooterTemplate As ITemplate
		Private moGridHeaderTemplate As ITemplate
		Private moGridFooterTemplate As ITemplate
		Private moGroupHeaderTemplate As ITemplate
		Private moGroupFooterTemplate As ITemplate
		Private moGroupSeparatorTemplate As ITemplate
		''' <summary>
		''' Holds only the most recently assigned column; the full column list is malItems.
		''' </summary>
		Private moDataItem As DataItem
		Private moGroup As Group

		''' <summary>
		''' Column order here is render order: each entry yields one cell per row, and the entry
		''' count is used as the colspan of every full-width row.
		''' </summary>
		Private malItems As New ArrayList
		''' <summary>
		''' Ordered outermost first, so a change in the group at index 0 restarts every group after
		''' it.
		''' </summary>
		Private malGroups As New ArrayList
		Private mdvDataSource As DataView
		Private mbShowHeader As Boolean = True
		Private msHeaderCSS As String = "listheader"
		''' <summary>
		''' Holds the class of the last detail row written and flips between DetailCSS1 and
		''' DetailCSS2 for each rendered row; starting empty gives the first row DetailCSS1. Because
		''' it is a field, a second build on the same instance continues the alternation where the
		''' first stopped.
		''' </summary>
		Private msDetailCSS As String = ""
		Private msDetailCSS1 As String = "list1"
		Private msDetailCSS2 As String = "list2"
		Private mbShowSeparator As Boolean = False
		Private msSeparatorCSS As String = "line"
		Private msGridHeaderCSS As String = "listheader"
		Private msGridFooterCSS As String = "listfooter"
		Private mbShowTotals As Boolean = False
		Private msBlankImagePath As String = ""
		Private msTotalCSS As String = "listfooter"
		Private miBorder As Short = 0
		Private miCellSpacing As Short = 0
		Private miCellPadding As Short = 0
		Private msNoDataMsg As String = ""
		Private msChildKeyField As String = ""
		Private msHeight As String = ""
		Private msWidth As String = ""
		Private msSelectedField As String = ""
		Private msSelectedValue As String = ""
		Private msSelectedCSS As String = "listselected"
		Private msHeaderAlign As String = "center"
		Private msIgnoreTotalField As String = ""
		Private msIgnoreTotalValue As String = ""
		''' <summary>
		''' Only "=" and "&lt;&gt;" are acted on; any other value leaves every row counted.
		''' </summary>
		Private msIgnoreTotalCompare As String = "="
		Private msBoldField As String = ""
		Private msBoldValue As String = ""
		''' <summary>
		''' Only "=" and "&lt;&gt;" are acted on; any other value bolds no row.
		''' </summary>
		Private msBoldCompare As String = "="
		Private mbSeparatorOnBottom As Boolean = False
		Private mbHideColumns As Boolean = False
		Private mlTheme As Long = 0
		''' <summary>
		''' Pixel height of the scrolling div around the detail table; 300 yields "height:300px".
		''' </summary>
		Private mlScrollHeight As Long = 300
		''' <summary>
		''' CreateChildControls clears this for paging and for some user agents, which changes the
		''' setting for the rest of the instance's life, not just one build.
		''' </summary>
		Private mbScrollingList As Boolean = True
		''' <summary>
		''' Minimum filtered record count before the split scrolling layout is used; with 16, a view
		''' of 15 rows still renders as one plain table.
		''' </summary>
		Private mlScrollStart As Long = 16
		Private msSortString As String = ""
		Private msFilterString As String = ""
		''' <summary>
		''' Set during CreateChildControls to the view's row count after Sort and RowFilter are
		''' applied, and to 0 when there is no data source.
		''' </summary>
		Private mlRecordCount As Long = 0

		Private msImagePath As String = "../images/"
		Private mbCheckDirty As Boolean = False
		''' <summary>
		''' A checkbox column bound to a field renders checked when the trimmed field text equals
		''' this value; the default is "1".
		''' </summary>
		Private sCheckValue As String = "1"

		Private mbShowHeaderGroupRow As Boolean = False

#End Region

#Region " GetSet Properties "

		' Allows you to instruct page to pass along collections of variables to group
		' text lookups.  Needed for subforms to be able to lookup paren field/URL vars
		' on a record save before the data is actually present.
		Public PageVariables As New Hashtable

		''' <summary>
		''' The Local date formats convert only when this object is a SimpleTimeZone at run time;
		''' otherwise they leave the text as is, except LocalDate, which shows "no tz".
		''' </summary>
		Public TimeZone As Win32TimeZone

		Private mbUsePaging As Boolean = False
		''' <summary>
		''' Zero-based page index; CurrentPage exposes it one-based.
		''' </summary>
		Private mlCurrentPage As Long = 0
		''' <summary>
		''' Replaced during rendering whenever paging is on and there are records, so a value set
		''' from outside does not last.
		''' </summary>
		Private mlTotalPages As Long = 0
		Private mlRecordsPerPage As Long = 50

		Public Property UsePaging() As Boolean
			Get
				Return mbUsePaging
			End Get
			Set(ByVal Value As Boolean)
				mbUsePaging = Value
			End Set
		End Property

		''' <summary>
		''' Converts between the one-based number callers use and the zero-based index stored:
		''' setting 3 stores 2, which with 50 per page shows rows 101 to 150.
		''' </summary>
		Public Property CurrentPage() As Long
			Get
				Return mlCurrentPage + 1
			End Get
			Set(ByVal Value As Long)
				mlCurrentPage = Value - 1
			End Set
		End Property

		Public Property TotalPages() As Long
			Get
				Return mlTotalPages
			End Get
			Set(ByVal Value As Long)
				mlTotalPages = Value
			End Set
		End Property

		''' <summary>
		''' Page size for paging: with 50 per page and 120 records, the pages hold 50, 50 and 20
		''' rows.
		''' </summary>
		Public Property RecordsPerPage() As Long
			Get
				Return mlRecordsPerPage
			End Get
			Set(ByVal Value As Long)
				mlRecordsPerPage = Value
			End Set
		End Property


		Public Property ShowHeaderGroupRow() As Boolean
			Get
				Return mbShowHeaderGroupRow
			End Get
			Set(Value As Boolean)
				mbShowHeaderGroupRow = Value
			End Set
		End Property

		Public Property CheckValue() As String
			Get
				Return sCheckValue
			End Get
			Set(ByVal Value As String)
				sCheckValue = Value
			End Set
		End Property


		''' <summary>
		'''     Gets or sets Check Dirty
		''' </summary>
		''' <value>Boolean</value>
		''' <remarks></remarks>
		Public Property CheckDirty() As Boolean
			Get
				Return mbCheckDirty
			End Get
			Set(ByVal Value As Boolean)
				mbCheckDirty = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets ImagePath
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property ImagePath() As String
			Get
				Return msImagePath
			End Get
			Set(ByVal Value As String)
				msImagePath = Value
			End Set
		End Property

		''' <summary>
		''' Written into the DataSource view at render time, and compared with each column's
		''' DataField for the header arrow: "Name" shows sort_up.gif, "Name DESC" shows sort_dn.gif,
		''' and "Name ASC" shows neither.
		''' </summary>
		Public Property Sort() As String
			Get
				Return msSortString
			End Get
			Set(ByVal Value As String)
				msSortString = Value
			End Set
		End Property

		''' <summary>
		''' Written into the DataSource view at render time; an empty string leaves whatever filter
		''' the view already has.
		''' </summary>
		Public Property RowFilter() As String
			Get
				Return msFilterString
			End Get
			Set(ByVal Value As String)
				msFilterString = Value
			End Set
		End Property

		Public ReadOnly Property RecordCount() As Long
			Get
				Return mlRecordCount
			End Get
		End Property

		''' <summary>
		'''     Gets or sets ScrollHeight
		''' </summary>
		''' <value>Long</value>
		''' <remarks></remarks>
		Public Property ScrollHeight() As Long
			Get
				Return mlScrollHeight
			End Get
			Set(ByVal Value As Long)
				mlScrollHeight = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets ScrollStart
		''' </summary>
		''' <value>Long</value>
		''' <remarks></remarks>
		Public Property ScrollStart() As Long
			Get
				Return mlScrollStart
			End Get
			Set(ByVal Value As Long)
				mlScrollStart = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets ScrollingList
		''' </summary>
		''' <value>Boolean</value>
		''' <remarks></remarks>
		Public Property ScrollingList() As Boolean
			Get
				Return mbScrollingList
			End Get
			Set(ByVal Value As Boolean)
				mbScrollingList = Value
			End Set
		End Property 'ScrollingList

		''' <summary>
		''' The TemplateContainer type is the object that data-binding expressions in the template
		''' see, so the per-cell text and current row set on that container are what the template
		''' can bind to.
		''' </summary>
		<TemplateContainer(GetType(ItemTemplate))> Property DefaultTemplate() As ITemplate
			Get
				Return moDefaultTemplate
			End Get
			Set(ByVal Value As ITemplate)
				moDefaultTemplate = Value
			End Set
		End Property

		<TemplateContainer(GetType(ItemHeaderTemplate))> Property ItemHeaderTemplate() As ITemplate
			Get
				Return moItemHeaderTemplate
			End Get
			Set(ByVal Value As ITemplate)
				moItemHeaderTemplate = Value
			End Set
		End Property

		<TemplateContainer(GetType(ItemFooterTemplate))> Property ItemFooterTemplate() As ITemplate
			Get
				Return moItemFooterTemplate
			End Get
			Set(ByVal Value As ITemplate)
				moItemFooterTemplate = Value
			End Set
		End Property

		<TemplateContainer(GetType(GridHeaderTemplate))> Property GridHeaderTemplate() As ITemplate
			Get
				Return moGridHeaderTemplate
			End Get
			Set(ByVal Value As ITemplate)
				moGridHeaderTemplate = Value
			End Set
		End Property

		<TemplateContainer(GetType(GridFooterTemplate))> Property GridFooterTemplate() As ITemplate
			Get
				Return moGridFooterTemplate
			End Get
			Set(ByVal Value As ITemplate)
				moGridFooterTemplate = Value
			End Set
		End Property

		<TemplateContainer(GetType(GroupTemplate))> Property GroupHeaderTemplate() As ITemplate
			Get
				Return moGroupHeaderTemplate
			End Get
			Set(ByVal Value As ITemplate)
				moGroupHeaderTemplate = Value
			End Set
		End Property

		<TemplateContainer(GetType(GroupFooterTemplate))> Property GroupFooterTemplate() As ITemplate
			Get
				Return moGroupFooterTemplate
			End Get
			Set(ByVal Value As ITemplate)
				moGroupFooterTemplate = Value
			End Set
		End Property

		<TemplateContainer(GetType(GroupSeparatorTemplate))> Property GroupSeparatorTemplate() As ITemplate
			Get
				Return moGroupSeparatorTemplate
			End Get
			Set(ByVal Value As ITemplate)
				moGroupSeparatorTemplate = Value
			End Set
		End Property

		''' <summary>
		'''     Adds DataItem Objects to the grid.
		''' </summary>
		''' <value>DataItem</value>
		''' <remarks>Creates data columns in the grid</remarks>
		Property DataItem() As DataItem
			Get
				' Reading returns the last column assigned, not a lookup by name or position.
				Return moDataItem
			End Get
			Set(ByVal Value As DataItem)
				' Every assignment appends another column, so with ParseChildren(True) each nested
				' DataItem element in markup adds one column in document order.
				moDataItem = Value
				malItems.Add(moDataItem)
			End Set
		End Property

		Property Group() As Group
			Get
				Return moGroup
			End Get
			Set(ByVal Value As Group)
				' Every assignment appends another grouping level, so nested Group elements become
				' levels in document order, outermost first.
				moGroup = Value
				malGroups.Add(moGroup)
			End Set
		End Property

		Public Function GetGroup(ByVal index As Integer) As Group
			' An index at or past the end returns Nothing; a negative index reaches ArrayList and
			' throws.
			If Me.malGroups.Count < index + 1 Then Return Nothing
			Return malGroups.Item(index)
		End Function

		Public Sub RemoveGroup(ByVal index As Integer)
			' An index at or past the end is ignored; a negative index reaches ArrayList and
			' throws.
			If Me.malGroups.Count < index + 1 Then Exit Sub
			Me.malGroups.RemoveAt(index)
		End Sub

		''' <summary>
		'''     Gets or sets Dataview data source.
		''' </summary>
		''' <value>DataView</value>
		''' <remarks>DataViews can be filtered and sorted</remarks>
		Public Property DataSource() As DataView
			Get
				Return mdvDataSource
			End Get
			Set(ByVal Value As DataView)
				' The view is changed in place during rendering, because Sort and RowFilter are
				' written into it. Nothing here makes the grid show NoDataMsg, while an empty view
				' shows neither rows nor the message.
				mdvDataSource = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Grid header display property.
		''' </summary>
		''' <value>Boolean</value>
		''' <remarks>Defaults to true</remarks>
		Public Property ShowHeader() As Boolean
			Get
				Return mbShowHeader
			End Get
			Set(ByVal Value As Boolean)
				mbShowHeader = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Hide Columns property.
		''' </summary>
		''' <value>Boolean</value>
		''' <remarks>Defaults to false</remarks>
		Public Property HideColumns() As Boolean
			Get
				Return mbHideColumns
			End Get
			Set(ByVal Value As Boolean)
				mbHideColumns = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Group Separator location property.
		''' </summary>
		''' <value>Boolean</value>
		''' <remarks>Defaults to false</remarks>
		Public Property GroupSeparatorOnBottom() As Boolean
			Get
				Return mbSeparatorOnBottom
			End Get
			Set(ByVal Value As Boolean)
				mbSeparatorOnBottom = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Grid Header css.
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property HeaderCSS() As String
			Get
				Return msHeaderCSS
			End Get
			Set(ByVal Value As String)
				msHeaderCSS = Value
			End Set
		End Property

		Public Property DetailCSS1() As String
			Get
				Return msDetailCSS1
			End Get
			Set(ByVal Value As String)
				msDetailCSS1 = Value
			End Set
		End Property

		Public Property DetailCSS2() As String
			Get
				Return msDetailCSS2
			End Get
			Set(ByVal Value As String)
				msDetailCSS2 = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Show Separator Boolean
		''' </summary>
		''' <value>Boolean</value>
		''' <remarks></remarks>
		Public Property ShowSeparator() As Boolean
			Get
				Return mbShowSeparator
			End Get
			Set(ByVal Value As Boolean)
				mbShowSeparator = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Separator CSS.
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property SeparatorCSS() As String
			Get
				Return msSeparatorCSS
			End Get
			Set(ByVal Value As String)
				msSeparatorCSS = Value
			End Set
		End Property 'SeparatorCSS

		''' <summary>
		'''     Gets or sets Show Grid Header CSS.
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property GridHeaderCSS() As String
			Get
				Return msGridHeaderCSS
			End Get
			Set(ByVal Value As String)
				msGridHeaderCSS = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Grid Footer CSS.
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property GridFooterCSS() As String
			Get
				Return msGridFooterCSS
			End Get
			Set(ByVal Value As String)
				msGridFooterCSS = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Show Totals Boolean.  Turns on Totals row.
		''' </summary>
		''' <value>Boolean</value>
		''' <remarks></remarks>
		Public Property ShowTotals() As Boolean
			Get
				Return mbShowTotals
			End Get
			Set(ByVal Value As Boolean)
				mbShowTotals = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Blank Image Path for Space Files
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property BlankImagePath() As String
			Get
				Return msBlankImagePath
			End Get
			Set(ByVal Value As String)
				msBlankImagePath = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Total Row CSS.
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property TotalCSS() As String
			Get
				Return msTotalCSS
			End Get
			Set(ByVal Value As String)
				msTotalCSS = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Grid Border Property
		''' </summary>
		''' <value>Short</value>
		''' <remarks></remarks>
		Public Property Border() As Short
			Get
				Return miBorder
			End Get
			Set(ByVal Value As Short)
				miBorder = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Cell Spacing Property
		''' </summary>
		''' <value>Short</value>
		''' <remarks></remarks>
		Public Property CellSpacing() As Short
			Get
				Return miCellSpacing
			End Get
			Set(ByVal Value As Short)
				miCellSpacing = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Cell Padding Property
		''' </summary>
		''' <value>Short</value>
		''' <remarks></remarks>
		Public Property CellPadding() As Short
			Get
				Return miCellPadding
			End Get
			Set(ByVal Value As Short)
				miCellPadding = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets No Data Message Property
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property NoDataMsg() As String
			Get
				Return msNoDataMsg
			End Get
			Set(ByVal Value As String)
				msNoDataMsg = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Child Key Field.  Any row without data in
		'''     this field will not be expandable or selectable.
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property ChildKeyField() As String
			Get
				Return msChildKeyField
			End Get
			Set(ByVal Value As String)
				msChildKeyField = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Grid Width
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property Width() As String
			Get
				Return msWidth
			End Get
			Set(ByVal Value As String)
				msWidth = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Grid Height
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property Height() As String
			Get
				Return msHeight
			End Get
			Set(ByVal Value As String)
				msHeight = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Selected Field
		'''     This is a field that determines the row will
		'''     be highlighted as the 'selected' row.
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property SelectedField() As String
			Get
				Return msSelectedField
			End Get
			Set(ByVal Value As String)
				msSelectedField = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Selected Value
		'''     This is the value of the selected field
		'''     that will be treated as a selected row.
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property SelectedValue() As String
			Get
				Return msSelectedValue
			End Get
			Set(ByVal Value As String)
				msSelectedValue = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Selected CSS
		'''     This is the css class of the selected row.
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property SelectedCSS() As String
			Get
				Return msSelectedCSS
			End Get
			Set(ByVal Value As String)
				msSelectedCSS = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Header Alignment
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property HeaderAlign() As String
			Get
				Return msHeaderAlign
			End Get
			Set(ByVal Value As String)
				msHeaderAlign = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Ignore Total Field Name
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property IgnoreTotalField() As String
			Get
				Return msIgnoreTotalField
			End Get
			Set(ByVal Value As String)
				msIgnoreTotalField = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Ignore Total Value
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property IgnoreTotalValue() As String
			Get
				Return msIgnoreTotalValue
			End Get
			Set(ByVal Value As String)
				msIgnoreTotalValue = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Ignore Total Compare
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property IgnoreTotalCompare() As String
			Get
				Return msIgnoreTotalCompare
			End Get
			Set(ByVal Value As String)
				msIgnoreTotalCompare = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Bold Field Name
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property BoldField() As String
			Get
				Return msBoldField
			End Get
			Set(ByVal Value As String)
				msBoldField = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Bold Value
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property BoldValue() As String
			Get
				Return msBoldValue
			End Get
			Set(ByVal Value As String)
				msBoldValue = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Bold Compare
		''' </summary>
		''' <value>String</value>
		''' <remarks></remarks>
		Public Property BoldCompare() As String
			Get
				Return msBoldCompare
			End Get
			Set(ByVal Value As String)
				msBoldCompare = Value
			End Set
		End Property

		''' <summary>
		'''     Gets or sets Theme
		''' </summary>
		''' <value>Long</value>
		''' <remarks></remarks>
		Public Property Theme() As Long
			Get
				Return mlTheme
			End Get
			Set(ByVal Value As Long)
				mlTheme = Value
			End Set
		End Property

#End Region

#Region " DataItem Methods "

		''' <summary>
		'''     Adds DataItem to Grid
		''' </summary>
		''' <param name="di"></param>
		''' <remarks></remarks>
		Public Sub AddDataItem(ByVal di As DataItem)
			' Appends, so the new column becomes the rightmost cell of every row.
			malItems.Add(di)
		End Sub

		''' <summary>
		'''     Adds DataItem to Grid at position
		''' </summary>
		''' <param name="di"></param>
		''' <param name="Index"></param>
		''' <remarks></remarks>
		Public Sub AddDataItem(ByVal di As DataItem, ByVal Index As Integer)
			' Index equal to the column count appends; a larger or negative index makes ArrayList
			' throw.
			malItems.Insert(Index, di)
		End Sub

		''' <summary>
		'''     Gets DataItem based on index
		''' </summary>
		''' <param name="Index"></param>
		''' <returns>DataItem</returns>
		''' <remarks></remarks>
		Public Function GetDataItem(ByVal Index As Integer) As DataItem
			' Returns Nothing for an index past the end; a negative index reaches ArrayList and
			' throws.
			If (malItems.Count - 1) < Index Then Return Nothing
			Return CType(malItems.Item(Index), DataItem)
		End Function

		''' <summary>
		'''     Gets DataItem based on ID.
		''' </summary>
		''' <param name="ItemID"></param>
		''' <returns>DataItem</returns>
		''' <remarks></remarks>
		Public Function GetDataItem(ByVal ItemID As String) As DataItem
			Dim di, diL As DataItem
			Dim i As Short

			' Linear scan that stops at the first column whose ItemID matches, so later duplicates
			' are never returned; Nothing comes back when none matches.
			For i = 0 To malItems.Count - 1
				diL = malItems.Item(i)
				If diL.ItemID = ItemID Then
					di = diL
					Exit For
				End If
			Next i

			Return di
		End Function

		''' <summary>
		'''     Removes DataItem from Grid
		''' </summary>
		''' <param name="Index"></param>
		''' <remarks></remarks>
		Private Function RemoveDataItem(ByVal Index As Integer) As Boolean
			' Returns False instead of throwing for an index at or past the end; a negative index
			' still throws.
			If malItems.Count > Index Then
				malItems.RemoveAt(Index)
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		'''     Removes DataItem from Grid based on index.
		''' </summary>
		''' <param name="index"></param>
		''' <remarks></remarks>
		Public Sub RemoveItem(ByVal index As Long)
			Call RemoveDataItem(index)
		End Sub

		''' <summary>
		'''     Removes DataItem from Grid based on ID.
		''' </summary>
		''' <param name="ID"></param>
		''' <remarks></remarks>
		Public Sub RemoveItem(ByVal ID As String)
			Dim di As DataItem
			Dim i As Short

			' Walks backward so that a removal never shifts an entry still to be visited; every
			' column carrying the ID is removed, not only the first.
			For i = malItems.Count - 1 To 0 Step -1
				di = CType(malItems.Item(i), DataItem)
				If di.ItemID = ID Then RemoveDataItem(i)
			Next
		End Sub

#End Region

#Region " Create Child Controls "

		''' <summary>
		'''     Ensures the child controls exist and turns off view state before binding.
		''' </summary>
		Public Overrides Sub DataBind()
			' CreateChildControls builds the whole markup at this point, so properties changed
			' afterwards have no effect unless child controls are created again.
			Me.EnsureChildControls()
			MyBase.EnableViewState = False
			MyBase.DataBind()
		End Sub


		''' <summary>
		'''     This sub does the repeater for the items on the server.
		'''     All data in the items is rendered as literal text.
		''' </summary>
		''' <remarks></remarks>
		Protected Overrides Sub CreateChildControls()
			Dim sb_Header_Paging As StringBuilder
			Dim lStart, lEnd As Long
			Dim oItemTemplate As ItemTemplate
			Dim oHeaderTemplate As ItemHeaderTemplate
			Dim oFooterTemplate As ItemFooterTemplate
			Dim oGridHeaderTemplate As GridHeaderTemplate
			Dim oGridFooterTemplate As GridFooterTemplate
			Dim oGroupTemplate As GroupTemplate
			Dim oGroupFooterTemplate As GroupFooterTemplate
			Dim oGroupSeparatorTemplate As GroupSeparatorTemplate
			Dim oDataItem As DataItem
			Dim oGroup As Group
			Dim drw As DataRowView

			Dim bWriteItem As Boolean = True
			Dim no As Object
			Dim sText As String
			Dim drwPrior As DataRowView = Nothing
			Dim bIsSelectedRow As Boolean = False
			Dim bIgnoreTotal As Boolean = True
			Dim sBoldOpen As String = ""
			Dim sBoldClose As String = ""
			Dim ourLoop As Long
			Dim dValue As Double = 0
			Dim sArr() As String
			Dim sErrorTag As String
			Dim lTotalRecords As Long = 0
			Dim llRowCount As Long = 0
			Dim longValue As Long = 0
			Dim sGridHeaderText As String
			Dim sb_Header As New StringBuilder
			Dim sb_Detail As New StringBuilder
			Dim sb As New StringBuilder
			Dim sHeaderGroupText As String

			' Clearing first means a rebuild replaces the earlier literal instead of adding a
			' second table.
			Controls.Clear()
			Dim uAgent As String = Current.Request.UserAgent
			Dim zCido As System.Globalization.CultureInfo


			' The grid's s may be left unset by the caller; it then comes from the page, and
			' rendering cannot go on without one.
			If IsNothing(Me.s) Then
				Dim mp As Page = Page
				Me.s = mp.s
				If IsNothing(Me.s) Then
					Throw New System.ApplicationException("Session Not Set On Grid")
				End If
			End If

			u.s = s

			' zCido supplies the short date and time patterns used by every date format below.
			zCido = u.ci(s.Culture)

			' User agents containing "Macintosh", "Mac_PowerPC" or "Firefox" turn the scrolling
			' layout off by overwriting the field, so the change persists for this instance.
			If InStr(uAgent, "Macintosh") > 0 Then
				mbScrollingList = False
			End If
			If InStr(uAgent, "Mac_PowerPC") <> 0 Then
				mbScrollingList = False
			End If

			If InStr(uAgent, "Firefox") <> 0 Then
				mbScrollingList = False
			End If


			' Sort and filter are applied before counting, so RecordCount, the page count and the
			' scroll threshold all see the filtered set.
			If mdvDataSource Is Nothing Then
				mlRecordCount = 0
			Else
				If msSortString.Length > 0 Then
					mdvDataSource.Sort = msSortString
				End If

				If msFilterString.Length > 0 Then
					mdvDataSource.RowFilter = msFilterString
				End If
				mlRecordCount = mdvDataSource.Count
			End If


			' This code implements Google Style pageing.
			If mbUsePaging Then
				' Paging always renders a single table, with page links above and below it.
				mbScrollingList = False
				sb_Header_Paging = New StringBuilder

				' Page count is the record count divided by page size, rounded up: 120 records at
				' 50 per page gives Floor(119 / 50) + 1 = 3.
				If mlRecordCount > 0 Then
					Dim i As Long

					' Build out the page line by line as links.
					mlTotalPages = Math.Floor((mlRecordCount - 1) / mlRecordsPerPage) + 1
					' The links row spans all columns; the current page is plain text and the
					' others call SetPage with their number, so page 2 of 3 renders "Page: 1, 2,
					' 3" with 1 and 3 as links.
					sb_Header_Paging.Append("<tr><td align=left " & Attr("colspan", CStr(malItems.Count)) & Attr("class", "listpaging") & ">Page: ")
					For i = 1 To mlTotalPages
						If i = (mlCurrentPage + 1) Then
							sb_Header_Paging.Append(i)
						Else
							sb_Header_Paging.Append("<a class=""ul"" href=""javascript:SetPage(" & i & ");"">" & i & "</a>")
						End If

						If i < mlTotalPages Then
							sb_Header_Paging.Append(", ")
						End If
					Next
					sb_Header_Paging.Append("</td></tr>")

					'Figure out we are going to actually write the line by line records.
					lStart = mlRecordsPerPage * mlCurrentPage
					' lStart is the number of rows before the page; a page past the end falls back
					' to the first page's rows, as CurrentPage 5 with 120 records gives 200, reset
					' to 0.
					If lStart >= mlRecordCount Then
						lStart = 0
					End If
					' lEnd is clipped to the record count: page 3 of 120 rows at 50 per page runs
					' from 100 to 150, clipped to 120.
					lEnd = lStart + mlRecordsPerPage
					If lEnd > mlRecordCount Then
						lEnd = mlRecordCount
					End If
				Else
					' With no records both bounds are 0, so no row passes the page test below.
					lStart = 0
					lEnd = 0
				End If
			End If


			' The grid header template is rendered once, without a data row, and placed in a
			' full-width row only when it produces text.
			If Not (moGridHeaderTemplate Is Nothing) Then

				'gets text for the grid itself.
				oGridHeaderTemplate = New GridHeaderTemplate("")
				moGridHeaderTemplate.InstantiateIn(oGridHeaderTemplate)
				sGridHeaderText = Me.TemplateToText(oGridHeaderTemplate)
				If sGridHeaderText.Length > 0 Then
					sb_Header.Append("<tr><td align=center " & Attr("colspan", CStr(malItems.Count)) & Attr("class", msGridHeaderCSS) & ">" & sGridHeaderText & "</td></tr>")
				End If
			End If

			' Write one header for the top of the grid
			If mbShowHeader Then
				' The group header row walks the columns with its own index: a column without
				' HeaderGroupText gets one blank cell, and one with text spans HeaderGroupColSpan
				' columns and skips those it covers.
				If mbShowHeaderGroupRow = True Then
					Dim ii As Short
					sb_Header.Append("<tr>")
					' Columns Name, Qty, Price with Qty carrying "Cost" and span 2 give a blank
					' cell over Name and one "Cost" cell with colspan 2 over Qty and Price.
					Do While ii < malItems.Count
						oDataItem = CType(malItems.Item(ii), DataItem)
						sb_Header.Append("<td" & Attr("align", "center"))
						If oDataItem.HeaderGroupText.Length = 0 Then
							sb_Header.Append(Attr("class", msHeaderCSS) & Attr("height", "20") & ">&nbsp;</td>" & vbCrLf)
							ii += 1
						Else
							sb_Header.Append(Attr("class", msHeaderCSS) &
											 Attr("height", "20") &
											 Attr("style", "height=20px; border-left: #000000 1px solid; border-right: #000000 1px solid; border-bottom: #000000 1px solid;"))
							' "Client" in header text is replaced by the value of
							' s.LangS("Client") whenever that value is non-empty.
							If s.LangS("Client").Length > 0 Then
								sHeaderGroupText = u.Replace(oDataItem.HeaderGroupText, "Client", s.LangS("Client"))
							Else
								sHeaderGroupText = oDataItem.HeaderGroupText
							End If
							sb_Header.Append(Attr("colspan", CStr(oDataItem.HeaderGroupColSpan)) & ">" & sHeaderGroupText & "</td>" & vbCrLf)
							ii += oDataItem.HeaderGroupColSpan
						End If

					Loop
					sb_Header.Append("</tr>")
				End If

				sb_Header.Append("<tr>")

				For Each oDataItem In malItems

					sb_Header.Append("<td" & Attr("width", oDataItem.Width) & Attr("class", msHeaderCSS & oDataItem.CSSSuffix) & Attr("align", oDataItem.Align) & ">")
					If s.LangS("Client").Length > 0 Then
						sHeaderGroupText = u.Replace(oDataItem.HeaderText, "Client", s.LangS("Client"))
					Else
						sHeaderGroupText = oDataItem.HeaderText
					End If
					' Checkbox columns get a header box: CheckBoxHeaderID "none" suppresses it, an
					' empty ID renders a box named GridCheck that calls SelectClick(), and any
					' other ID renders a box that calls GridCheck with the ID and CheckBoxPrefix.
					If oDataItem.CheckBox.Length > 0 Then
						If oDataItem.CheckBoxHeaderID.Length > 0 Then
							If oDataItem.CheckBoxHeaderID <> "none" Then
								sb_Header.Append("<input type=""checkbox"" name=""" & oDataItem.CheckBoxHeaderID & """ onclick=""GridCheck('" & oDataItem.CheckBoxHeaderID & "','" & oDataItem.CheckBoxPrefix & "');"">")
							End If
						Else
							sb_Header.Append("<input type=""checkbox"" name=""GridCheck"" onclick=""SelectClick();"">")
						End If
					End If
					' HeaderURL turns the header text into a plain link; it does not change Sort
					' itself.
					If oDataItem.HeaderURL.Length > 0 Then
						sb_Header.Append("<a href=""" & oDataItem.HeaderURL & """>" & sHeaderGroupText & "</a>")
					Else
						sb_Header.Append(u.OverrideBlank(sHeaderGroupText, "&nbsp;"))
					End If

					' Sort arrows need an exact text match with the column's DataField, optionally
					' followed by " DESC".
					If msSortString = oDataItem.DataField And msSortString.Length > 0 Then
						sb_Header.Append("&nbsp;<img align=absmiddle src=""" & msImagePath & mlTheme & "/sort_up.gif"">")
					End If
					If msSortString = oDataItem.DataField & " DESC" And msSortString.Length > 0 Then
						sb_Header.Append("&nbsp;<img align=absmiddle src=""" & msImagePath & mlTheme & "/sort_dn.gif"">")
					End If
					sb_Header.Append("</td>" & vbCrLf)
				Next

				' The extra narrow header cell appears under the same condition that later splits
				' header and detail into separate tables.
				If mbScrollingList = True And mlRecordCount >= mlScrollStart Then
					'Put the EOLs back so it doesn't look too odd.
					sb_Header.Append("<td" & Attr("width", "1%") & Attr("class", msHeaderCSS) & ">&nbsp;&nbsp;</td>" & vbCrLf)

				End If

				sb_Header.Append("</tr>")
			End If

			' Display 'No Data' message if necessary'
			If IsNothing(mdvDataSource) Then
				' The message row is written only when there is no data source at all.
				If msNoDataMsg.Length > 0 Then
					sb_Detail.Append("<tr>")
					sb_Detail.Append("<td class=""" & msDetailCSS1 & """ colspan=" & CStr(malItems.Count) & " >")
					sb_Detail.Append(msNoDataMsg)
					sb_Detail.Append("</td>" & vbCrLf)
					sb_Detail.Append("</tr>")
				End If
			Else
				' The total row count is used to spot the last row, where every open group is
				' closed.
				lTotalRecords = CLng(mdvDataSource.Count)
				Dim llRecordIndex As Long = 0

				Dim bUsePage As Boolean

				' Iterate thru each row in the data source.
				For Each drw In mdvDataSource
					' The index is one-based and incremented before the test, so row k is on the
					' page when lStart < k <= lEnd; page 2 at 50 per page covers rows 51 to 100.
					llRecordIndex += 1

					If mbUsePaging Then
						If llRecordIndex > lStart And llRecordIndex <= lEnd Then
							bUsePage = True
						Else
							bUsePage = False
						End If
					Else
						bUsePage = True
					End If

					If bUsePage Then
						' Alternation advances only for rows on the page, so every page starts
						' from wherever the field was left.
						If msDetailCSS = msDetailCSS1 Then
							msDetailCSS = msDetailCSS2
						Else
							msDetailCSS = msDetailCSS1
						End If

						sBoldOpen = ""
						sBoldClose = ""
						' Bold markup is decided once per row and wrapped around each cell's
						' content below; a null field compares as "<NULL>".
						If Len(msBoldField) > 0 Then
							Select Case msBoldCompare
								Case "="
									If u.OverrideNull(drw(msBoldField), "<NULL>") = msBoldValue Then
										sBoldOpen = "<b>"
										sBoldClose = "</b>"
									End If
								Case "<>"
									If u.OverrideNull(drw(msBoldField), "<NULL>") <> msBoldValue Then
										sBoldOpen = "<b>"
										sBoldClose = "</b>"
									End If
							End Select
						End If


						' Footers for closed groups are skipped on the very first row and on the
						' first row of a page, so groups that ended on an earlier page are not
						' closed at the top of this one. drwPrior can be an off-page row.
						If Not (drwPrior Is Nothing) AndAlso Not (mbUsePaging And llRecordIndex = lStart + 1) Then

							Dim ii As Integer
							Dim gg As Group

							' Calculate and write group footers.
							For ii = malGroups.Count - 1 To 0 Step -1
								oGroup = CType(malGroups.Item(ii), Group)
								If oGroup.GroupByField.Length > 0 Then
									' Group values are compared as trimmed text between this row
									' and the previous row; only a group whose own field changed
									' writes a footer here.
									If u.OverrideNull(drw(oGroup.GroupByField).ToString.Trim()) <> u.OverrideNull(drwPrior(oGroup.GroupByField).ToString.Trim()) Then

										Dim iii As Integer
										' Clearing inner groups' saved values forces their headers
										' to print again under the new outer value: with groups
										' Region then City, a new Region reprints the City header
										' even when the city name repeats.
										For iii = ii + 1 To malGroups.Count - 1
											gg = CType(malGroups.Item(iii), Group)
											gg.CurrentGroupValue = ""
										Next

										' Footers come before the header loop below on purpose,
										' because the header loop clears SubTotals for the new
										' group.
										If oGroup.ShowTotals Then
											If Not IsNothing(oGroup.FooterTemplate) Or Not IsNothing(moGroupFooterTemplate) Then

												' This is in integrated with the group footer
												sb_Detail.Append("<tr>")

												For Each oDataItem In malItems
													' One footer cell per column, styled with the
													' group's FooterCSS and FooterHeight.
													sb_Detail.Append("<td" & Attr("width", oDataItem.Width) & Attr("class", oGroup.FooterCSS) & Attr("align", oDataItem.Align) & Attr("height", oGroup.FooterHeight) & ">")
													If oDataItem.ShowSubTotal Then

														' Subtotals are looked up by the column's DataField,
														' so two columns with the same DataField show the
														' same subtotal.
														Select Case oDataItem.FormatString
															Case "Currency"
																sText = u.FormatCurrency(oGroup.SubTotals.Item(oDataItem.DataField), s.Culture, 2)
															Case "Number"
																sText = FormatNumber(oGroup.SubTotals.Item(oDataItem.DataField), oDataItem.DecimalPlaces)
															Case Else
																sText = Format(oGroup.SubTotals.Item(oDataItem.DataField), oDataItem.FormatString)
														End Select

													Else
														sText = "&nbsp;"
													End If

													If oGroup.SubTotalText.Length > 0 And oDataItem.ShowSubTotalText Then
														' SubTotalText is filled from drwPrior, the last row
														' of the group being closed. The template's DataRow
														' at the next line is that same row.
														sText = BuildGroupText(oGroup.SubTotalText, drwPrior)
													End If

													' The footer template gets the formatted cell text,
													' the whole SubTotals collection and the last row of
													' the closed group.
													oGroupFooterTemplate = New GroupFooterTemplate(sText)
													oGroupFooterTemplate.SubTotals = oGroup.SubTotals
													oGroupFooterTemplate.DataRow = drwPrior
													If Not IsNothing(oGroup.FooterTemplate) Then
														oGroup.FooterTemplate.InstantiateIn(oGroupFooterTemplate)
													Else
														moGroupFooterTemplate.InstantiateIn(oGroupFooterTemplate)
													End If
													sb_Detail.Append(TemplateToText(oGroupFooterTemplate))
													sb_Detail.Append("</td>" & vbCrLf)
												Next
												sb_Detail.Append("</tr>")
											End If
										End If

										' At a value change the separator is written whenever
										' either template exists, regardless of
										' GroupSeparatorOnBottom.
										If Not IsNothing(oGroup.SeparatorTemplate) Or Not IsNothing(moGroupSeparatorTemplate) Then
											sb_Detail.Append("<tr>")
											sb_Detail.Append("<td" & Attr("class", oGroup.SeparatorCSS) & Attr("colspan", CStr(malItems.Count)) & " >")

											oGroupSeparatorTemplate = New GroupSeparatorTemplate
											oGroupSeparatorTemplate.SubTotals = oGroup.SubTotals
											oGroupSeparatorTemplate.DataRow = drwPrior

											If Not IsNothing(oGroup.SeparatorTemplate) Then
												oGroup.SeparatorTemplate.InstantiateIn(oGroupSeparatorTemplate)
											Else
												moGroupSeparatorTemplate.InstantiateIn(oGroupSeparatorTemplate)
											End If

											sb_Detail.Append(TemplateToText(oGroupSeparatorTemplate))
											sb_Detail.Append("</td>" & vbCrLf)
											sb_Detail.Append("</tr>")
										End If
									End If
								End If
							Next ii

						End If

						' Write Group Headers
						If malGroups.Count > 0 Then
							' Headers go outermost first, so nested headers appear in group order
							' above the first row of each group.
							For Each no In malGroups

								oGroup = no

								' A header is written when the row's value differs from the value
								' of the last header printed for that group, which starts empty
								' and is reset by outer changes.
								If u.OverrideNull(drw(oGroup.GroupByField).ToString.Trim()) <> u.OverrideNull(oGroup.CurrentGroupValue.ToString.Trim) Then
									oGroup.CurrentGroupValue = drw(oGroup.GroupByField)
									oGroup.PrintedHeader = True
									sb_Detail.Append("<tr>")
									sb_Detail.Append("<td" & Attr("class", oGroup.HeaderCSS) & Attr("height", oGroup.HeaderHeight) & Attr("colspan", CStr(malItems.Count)) & " >")
									' The group value is HTML-encoded before it becomes the
									' template's text.
									oGroupTemplate = New GroupTemplate(System.Web.HttpUtility.HtmlEncode(Convert.ToString(u.OverrideNull(oGroup.CurrentGroupValue))))
									oGroupTemplate.DataRow = drw
									If Not IsNothing(oGroup.HeaderTemplate) Then
										oGroup.HeaderTemplate.InstantiateIn(oGroupTemplate)
									Else
										' When a group has no HeaderTemplate of its own, the
										' grid-level GroupHeaderTemplate is used, so one of the
										' two must be set for every group.
										moGroupHeaderTemplate.InstantiateIn(oGroupTemplate)
									End If
									sb_Detail.Append(TemplateToText(oGroupTemplate))
									sb_Detail.Append("</td>" & vbCrLf)
									sb_Detail.Append("</tr>")

									' Subtotals restart at zero for the new group, and the current
									' row is added to them just below.
									oGroup.SubTotals.Clear()

								End If

								' Each row adds to its group's subtotals right after any header,
								' so a group footer sums every row printed since its header.
								If oGroup.ShowTotals Then
									Dim oObj As Object
									For Each oObj In malItems

										oDataItem = CType(oObj, DataItem)
										If oDataItem.ShowSubTotal Then
											' bIgnoreTotal True means the row counts; with "=" a
											' row whose IgnoreTotalField equals IgnoreTotalValue
											' is left out, with "<>" every other row is, and a
											' null compares as "<NULL>".
											bIgnoreTotal = True
											If Len(msIgnoreTotalField) > 0 Then
												Select Case msIgnoreTotalCompare
													Case "="
														If u.OverrideNull(drw(msIgnoreTotalField), "<NULL>") = msIgnoreTotalValue Then bIgnoreTotal = False
													Case "<>"
														If u.OverrideNull(drw(msIgnoreTotalField), "<NULL>") <> msIgnoreTotalValue Then bIgnoreTotal = False
												End Select
											End If

											If bIgnoreTotal Then
												dValue = 0


												' A DataField such as "Labor|Parts" sums the listed
												' fields, so 10 and 5.5 add up to 15.5; a pipe in
												' first position is not treated as a sum.
												If oDataItem.DataField.IndexOf("|") > 0 Then
													sArr = Split(oDataItem.DataField, "|")
													dValue = 0
													For ourLoop = 0 To UBound(sArr)
														dValue += u.OverrideNull(drw(sArr(ourLoop)), 0, oDataItem.DecimalPlaces)
													Next
												Else

													dValue = u.OverrideNull(drw(oDataItem.DataField), 0, oDataItem.DecimalPlaces)
												End If


												' The subtotal key is the full DataField text, so a
												' summed column is stored under "Labor|Parts", which
												' is the same key the footer reads.
												If oGroup.SubTotals.Contains(oDataItem.DataField) Then
													oGroup.SubTotals.Item(oDataItem.DataField) += dValue
												Else
													oGroup.SubTotals.Add(oDataItem.DataField, dValue)
												End If

											End If

										End If
									Next
								End If
							Next no
						End If

						llRowCount += 1

						' Rows with an empty ChildKeyField value skip the item header, cells, item
						' footer, separator and grand-total step, yet still drive group headers,
						' subtotals and alternation.
						If IsChildPresent(drw) Then

							' The item header row is written only when the instantiated template
							' holds controls.
							If Not (moItemHeaderTemplate Is Nothing) Then
								oHeaderTemplate = New ItemHeaderTemplate("")
								oHeaderTemplate.DataRow = drw
								moItemHeaderTemplate.InstantiateIn(oHeaderTemplate)
								If oHeaderTemplate.HasControls Then
									sb_Detail.Append("<tr>")
									If bIsSelectedRow Then
										sb_Detail.Append("<td" & Attr("class", msSelectedCSS) & Attr("colspan", CStr(malItems.Count)) & " >")
									Else
										sb_Detail.Append("<td" & Attr("class", msDetailCSS) & Attr("colspan", CStr(malItems.Count)) & " >")
									End If
									sb_Detail.Append(TemplateToText(oHeaderTemplate))
									sb_Detail.Append("</td>" & vbCrLf)
									sb_Detail.Append("</tr>")
								End If
							End If

							sb_Detail.Append("<tr>")
							' Selection is decided per row and sets the class of this row's cells
							' and item footer.
							bIsSelectedRow = ProcessSelectedRow(drw)

							For Each oDataItem In malItems

								' Attr leaves out attributes whose value is empty, so unset widths
								' and heights produce no attribute.
								sb_Detail.Append("<td" & Attr("width", oDataItem.Width) & Attr("height", oDataItem.Height) & Attr("valign", oDataItem.VAlign) & Attr("align", oDataItem.Align))
								If bIsSelectedRow Then
									sb_Detail.Append(Attr("class", msSelectedCSS & oDataItem.CSSSuffix) & ">")
								Else
									' Class priority is the selected class, then the column's CSS,
									' then the alternating class, with CSSSuffix appended in every
									' case.
									If oDataItem.CSS.Length > 0 Then
										sb_Detail.Append(Attr("class", oDataItem.CSS & oDataItem.CSSSuffix) & ">")
									Else
										sb_Detail.Append(Attr("class", msDetailCSS & oDataItem.CSSSuffix) & ">")
									End If
								End If

								' bWriteItem False means the cell is written. With HideColumns on,
								' items flagged HideColumn render as "&nbsp;".
								If mbHideColumns = False Then
									bWriteItem = False
								Else
									bWriteItem = oDataItem.HideColumn
								End If

								If bWriteItem = False Then
									If oDataItem.CheckBox.Length > 0 Then
										' A checkbox without a DataField takes its checked state,
										' on postback, from the posted form value under its own
										' name, so ticks survive a round trip.
										If oDataItem.DataField.Length = 0 Then
											If Me.Page.IsPostBack Then
												sGridHeaderText = BuildGroupText(oDataItem.CheckBox, drw)
												' The name is decoded before the form lookup because
												' BuildGroupText HTML-encodes the field values it
												' puts into it.
												sText = "<input type=""checkbox"" value=""1"" name=""" & sGridHeaderText & """ " & u.SetChecked(u.OverrideBlank(Current.Request.Form(System.Web.HttpUtility.HtmlDecode(sGridHeaderText)), 0, ""), "1") & ">"
											Else
												sText = "<input type=""checkbox"" value=""1"" name=""" & BuildGroupText(oDataItem.CheckBox, drw) & """>"
											End If
										Else
											' A bound checkbox is checked when the trimmed field
											' text, with nulls replaced by NullOverride, equals
											' CheckValue.
											If (u.OverrideNull(drw(oDataItem.DataField), oDataItem.NullOverride).Trim) = sCheckValue Then
												sText = "<input type=""checkbox"" checked value=""1"" name=""" & BuildGroupText(oDataItem.CheckBox, drw) & """>"
											Else
												sText = "<input type=""checkbox"" value=""1"" name=""" & BuildGroupText(oDataItem.CheckBox, drw) & """>"
											End If
										End If
									ElseIf oDataItem.TextBox.Length > 0 Then
										' Text box columns render an input only for rows that
										' count toward totals; rows left out by the IgnoreTotal
										' test show the plain value, which is formatted further
										' down.
										bIgnoreTotal = True
										If Len(msIgnoreTotalField) > 0 Then
											Select Case msIgnoreTotalCompare
												Case "="
													If u.OverrideNull(drw(msIgnoreTotalField), "<NULL>") = msIgnoreTotalValue Then bIgnoreTotal = False
												Case "<>"
													If u.OverrideNull(drw(msIgnoreTotalField), "<NULL>") <> msIgnoreTotalValue Then bIgnoreTotal = False
											End Select
										End If

										If bIgnoreTotal Then
											If oDataItem.DataField.Length = 0 Then
												' Without a DataField the input starts empty, named
												' from the TextBox pattern for this row.
												sText = "<input type=""textbox"" " & oDataItem.TextBoxEvents & " class=""" & oDataItem.TextBoxClass & """ value="""" size=""" & oDataItem.TextBoxSize & """ name=""" & BuildGroupText(oDataItem.TextBox, drw) & """>"
											Else
												If oDataItem.DataField.IndexOf("|") > 0 Then
													sArr = Split(oDataItem.DataField, "|")
													dValue = 0
													For ourLoop = 0 To UBound(sArr)
														' Summed text box values use two decimal places per
														' field here, unlike subtotals, which use
														' DecimalPlaces.
														dValue += u.OverrideNull(drw(sArr(ourLoop)), 0, 2)
													Next
													If oDataItem.RoundValues Then
														dValue = Math.Round(dValue, oDataItem.RoundValuesTo)
													End If
													sText = dValue.ToString
												Else
													If oDataItem.RoundValues Then
														' With RoundValues the single field value is read
														' with RoundValuesTo decimal places and is not
														' HTML-encoded.
														sText = u.OverrideNull(drw(oDataItem.DataField), 0, oDataItem.RoundValuesTo)
													Else
														sText = u.OverrideNull(drw(oDataItem.DataField), oDataItem.NullOverride)
														sText = EncodeFieldText(sText, oDataItem.NullOverride)
													End If

												End If
												If oDataItem.FormatString = "ShortDate" Then
													' "&nbsp;" serves as the empty marker here, which
													' gives an empty date input instead of a failed
													' CDate.
													If sText = "&nbsp;" Then
														sText = "<input type=""textbox"" " & oDataItem.TextBoxEvents & " class=""" & oDataItem.TextBoxClass & """ value="""" size=""" & oDataItem.TextBoxSize & """ name=""" & BuildGroupText(oDataItem.TextBox, drw) & """>"
													Else
														' The date is rewritten in the short date pattern of
														' zCido before it is placed in the input.
														sText = "<input type=""textbox"" " & oDataItem.TextBoxEvents & " class=""" & oDataItem.TextBoxClass & """ value=""" & Format(CDate(sText), zCido.DateTimeFormat.ShortDatePattern) & """ size=""" & oDataItem.TextBoxSize & """ name=""" & BuildGroupText(oDataItem.TextBox, drw) & """>"
													End If
												Else
													sText = "<input type=""textbox"" " & oDataItem.TextBoxEvents & " class=""" & oDataItem.TextBoxClass & """ value=""" & sText & """ size=""" & oDataItem.TextBoxSize & """ name=""" & BuildGroupText(oDataItem.TextBox, drw) & """>"
												End If
											End If
										Else
											If oDataItem.DataField.IndexOf("|") > 0 Then
												sArr = Split(oDataItem.DataField, "|")
												dValue = 0
												For ourLoop = 0 To UBound(sArr)
													dValue += u.OverrideNull(drw(sArr(ourLoop)), 0, 2)
												Next
												If oDataItem.RoundValues Then
													dValue = Math.Round(dValue, oDataItem.RoundValuesTo)
												End If
												sText = dValue.ToString
											Else
												If oDataItem.RoundValues Then
													sText = u.OverrideNull(drw(oDataItem.DataField), 0, oDataItem.RoundValuesTo)
												Else
													sText = u.OverrideNull(drw(oDataItem.DataField), oDataItem.NullOverride)
													sText = EncodeFieldText(sText, oDataItem.NullOverride)
												End If
											End If
										End If
									Else
										' The image path joins ImagePath, Theme and the filled
										' pattern: "../images/", theme 2 and "edit.gif" give
										' "../images/2/edit.gif".
										If oDataItem.Image.Length > 0 Then
											sText = "<img src=""" & msImagePath & mlTheme & "/" & BuildGroupText(oDataItem.Image, drw) & """ alt=""" & oDataItem.AltText & """ border=0>"
										Else
											' DisplayText is a pattern whose bracketed names are
											' replaced with encoded page or row values.
											If oDataItem.DisplayText.Length > 0 Then
												sText = BuildGroupText(oDataItem.DisplayText, drw)
											Else
												If oDataItem.DataField.Length > 0 Then
													If oDataItem.BoolCondition Then
														' BoolCondition shows TrueString or FalseString
														' instead of the field's own value.
														If u.DBBool(drw(oDataItem.DataField)) Then
															sText = oDataItem.TrueString
														Else
															sText = oDataItem.FalseString
														End If
													Else
														If oDataItem.DataField.IndexOf("|") > 0 Then
															sArr = Split(oDataItem.DataField, "|")
															dValue = 0
															For ourLoop = 0 To UBound(sArr)
																dValue += u.OverrideNull(drw(sArr(ourLoop)), 0, oDataItem.DecimalPlaces)
															Next
															sText = dValue.ToString
														Else
															sText = u.OverrideNull(drw(oDataItem.DataField), oDataItem.NullOverride)
															sText = EncodeFieldText(sText, oDataItem.NullOverride)
														End If
													End If
												Else
													' "&nbsp;" marks an empty cell; the formatting and
													' linking steps below test for that exact text.
													sText = "&nbsp;"
												End If
											End If
										End If
									End If
									' Formatting applies to every non-text-box cell, but to text
									' box columns only for rows left out of totals, which were
									' rendered as plain text above.
									If oDataItem.FormatString.Length > 0 Then
										If oDataItem.TextBox.Length = 0 Then
											Select Case oDataItem.FormatString
												Case "Currency"
													' An empty Currency or Number cell shows zero in
													' that format instead of a blank.
													If sText = "&nbsp;" Then
														sText = u.FormatCurrency(0, s.Culture, 2)
													Else
														sText = u.FormatCurrency(sText, s.Culture, 2)
													End If
												Case "Number"
													If sText = "&nbsp;" Then
														sText = FormatNumber(0, oDataItem.DecimalPlaces)
													Else
														sText = FormatNumber(sText, oDataItem.DecimalPlaces)

													End If
												Case "ShortDate"
													' Date formats skip the empty marker, so an empty
													' date cell stays blank.
													If sText <> "&nbsp;" Then sText = Format(CDate(sText), zCido.DateTimeFormat.ShortDatePattern)
												Case "ShortDateTime"
													If sText <> "&nbsp;" Then sText = Format(CDate(sText), zCido.DateTimeFormat.ShortDatePattern & " " & zCido.DateTimeFormat.ShortTimePattern)
												Case "LocalDate"
													' Local formats need text that IsDate accepts; other
													' text passes through untouched.
													If IsDate(sText) Then
														If TypeOf TimeZone Is SimpleTimeZone Then
															sText = Format(TimeZone.ToLocalTime(CDate(sText)), zCido.DateTimeFormat.ShortDatePattern)
														Else
															sText = "no tz"
														End If
													End If
												Case "LocalDateTime"
													If IsDate(sText) Then
														If TypeOf TimeZone Is SimpleTimeZone Then
															sText = Format(TimeZone.ToLocalTime(CDate(sText)), zCido.DateTimeFormat.ShortDatePattern & " " & zCido.DateTimeFormat.ShortTimePattern)
														End If
													End If
												Case "LocalTime"
													If IsDate(sText) Then
														If TypeOf TimeZone Is SimpleTimeZone Then
															sText = Format(TimeZone.ToLocalTime(CDate(sText)), zCido.DateTimeFormat.ShortTimePattern)
														End If
													End If
												Case "Email"
													' Email uses the same text as address and visible
													' label.
													If sText.Length > 0 Then sText = "<a href=""mailto:" & sText & """>" & sText & "</a>"
												Case Else
													' Any other FormatString is passed to Format as a
													' pattern.
													sText = Format(sText, oDataItem.FormatString)
											End Select
										Else
											If bIgnoreTotal = False Then
												Select Case oDataItem.FormatString
													Case "Currency"
														If sText = "&nbsp;" Then
															sText = u.FormatCurrency(0, s.Culture, 2)
														Else
															sText = u.FormatCurrency(sText, s.Culture, 2)
														End If
													Case "Number"
														If sText = "&nbsp;" Then
															sText = FormatNumber(0, oDataItem.DecimalPlaces)
														Else
															sText = FormatNumber(sText, oDataItem.DecimalPlaces)
														End If
													Case "ShortDate"
														If sText <> "&nbsp;" Then sText = Format(CDate(sText), zCido.DateTimeFormat.ShortDatePattern)
													Case Else
														sText = Format(sText, oDataItem.FormatString)
												End Select
											End If
										End If
									End If
									' sGridHeaderText is reused here to collect the link's class
									' and target attributes.
									sGridHeaderText = oDataItem.HrefCSS
									If sGridHeaderText.Length > 0 Then
										sGridHeaderText = " class=""" & sGridHeaderText & """"
									End If
									If oDataItem.TargetFrame.Length > 0 Then sGridHeaderText &= " target=""" & oDataItem.TargetFrame & """"
									' The href is HTML-encoded after it is built, so the "&"
									' separators from BuildURL become "&amp;" in the markup.
									If oDataItem.JavaScriptLink.Length > 0 And sText <> "&nbsp;" Then
										sText = "<a" & sGridHeaderText & " href=""" & System.Web.HttpUtility.HtmlEncode(BuildJavaScriptLink(oDataItem.JavaScriptLink, drw)) & """>" & sText & "</a>"
									ElseIf oDataItem.TargetURL.Length > 0 And sText <> "&nbsp;" Then
										sText = "<a" & sGridHeaderText & " href=""" & System.Web.HttpUtility.HtmlEncode(BuildURL(oDataItem.TargetURL, oDataItem.QueryStringIDs, oDataItem.QueryStringVals, drw, oDataItem.EncryptQS)) & """>" & sText & "</a>"
									End If
									' Bold wraps the finished content, link included, so the
									' anchor sits inside the bold tags.
									sText = sBoldOpen & sText & sBoldClose

								Else

									sText = "&nbsp;"

								End If

								' NoWrap wraps whatever content was produced, including the
								' "&nbsp;" of hidden cells.
								If oDataItem.NoWrap Then
									sText = "<nobr>" & sText & "</nobr>"
								End If

								' An item template receives the finished cell text and the row,
								' and its rendered output replaces the plain text.
								If Not (oDataItem.ItemTemplate Is Nothing) Then
									oItemTemplate = New ItemTemplate(sText)
									oItemTemplate.DataRow = drw
									oDataItem.ItemTemplate.InstantiateIn(oItemTemplate)
									sb_Detail.Append(TemplateToText(oItemTemplate))
								Else
									sb_Detail.Append(sText)
								End If

								sb_Detail.Append("</td>" & vbCrLf)

								' Summed ("|") columns are added up again from the row here, the
								' same way as for rows outside the current page.
								If mbShowTotals Then
									If oDataItem.ShowSubTotal Then
										bIgnoreTotal = True
										If Len(msIgnoreTotalField) > 0 Then
											Select Case msIgnoreTotalCompare
												Case "="
													If u.OverrideNull(drw(msIgnoreTotalField), "<NULL>") = msIgnoreTotalValue Then bIgnoreTotal = False
												Case "<>"
													If u.OverrideNull(drw(msIgnoreTotalField), "<NULL>") <> msIgnoreTotalValue Then bIgnoreTotal = False
											End Select
										End If

										If bIgnoreTotal Then
											If oDataItem.DataField.IndexOf("|") > 0 Then
												sArr = Split(oDataItem.DataField, "|")
												dValue = 0
												For ourLoop = 0 To UBound(sArr)
													dValue += u.OverrideNull(drw(sArr(ourLoop)), 0, 2)
												Next
												If oDataItem.RoundValues Then
													dValue = Math.Round(dValue, oDataItem.RoundValuesTo)
												End If
												oDataItem.SubTotal += dValue
											Else
												' A single-field column adds only values that
												' IsNumeric accepts, read with DecimalPlaces.
												If IsNumeric(u.OverrideNull(drw(oDataItem.DataField))) Then oDataItem.SubTotal += u.OverrideNull(drw(oDataItem.DataField), 0, oDataItem.DecimalPlaces)
											End If
										End If
									End If
								End If
							Next
							sb_Detail.Append("</tr>")

							' Begin Item Footer
							If Not moItemFooterTemplate Is Nothing Then
								' The item footer row is written only when its rendered text is
								' non-empty.
								oFooterTemplate = New ItemFooterTemplate("")
								oFooterTemplate.DataRow = drw
								moItemFooterTemplate.InstantiateIn(oFooterTemplate)

								sGridHeaderText = TemplateToText(oFooterTemplate)

								If sGridHeaderText.Length > 0 Then
									sb_Detail.Append("<tr>")
									If bIsSelectedRow Then
										' The footer cell class is the row's class with "_nh"
										' appended.
										sb_Detail.Append("<td class=""" & msSelectedCSS & "_nh"" colspan=" & CStr(malItems.Count) & " >")
									Else
										sb_Detail.Append("<td class=""" & msDetailCSS & "_nh"" colspan=" & CStr(malItems.Count) & " >")
									End If
									sb_Detail.Append(sGridHeaderText)
									sb_Detail.Append("</td>" & vbCrLf)
									sb_Detail.Append("</tr>")
								End If
							End If

							' The separator is a full-width row holding a 1x1 image from
							' BlankImagePath.
							If mbShowSeparator Then
								sb_Detail.Append("<tr><td class=""" & msSeparatorCSS & """ colspan=" & CStr(malItems.Count) & ">")
								sb_Detail.Append("<img src=""" & msBlankImagePath & """ height=1 width=1>")
								sb_Detail.Append("</td>" & vbCrLf)
								sb_Detail.Append("</tr>")
							End If

						End If  ' Child present

						' At the last record, or the last row of a page, every group is closed
						' innermost first, because no later row will trigger a value change.
						If llRecordIndex = lTotalRecords Or (mbUsePaging And llRecordIndex = lEnd) Then
							Dim iiii As Integer
							For iiii = malGroups.Count - 1 To 0 Step -1
								oGroup = CType(malGroups.Item(iiii), Group)
								If oGroup.GroupByField.Length > 0 Then

									If oGroup.ShowTotals Then
										If Not IsNothing(oGroup.FooterTemplate) Or Not IsNothing(moGroupFooterTemplate) Then

											' This is in integrated with the group footer
											sb_Detail.Append("<tr>")

											For Each oDataItem In malItems
												' These footer cells write align, class and height
												' directly, so empty values still appear as empty
												' attributes.
												sb_Detail.Append("<td align=""" & oDataItem.Align & """ class=""" & oGroup.FooterCSS & """ height=""" & oGroup.FooterHeight & """>")
												If oDataItem.ShowSubTotal Then

													Select Case oDataItem.FormatString
														Case "Currency"
															sText = u.FormatCurrency(oGroup.SubTotals.Item(oDataItem.DataField), s.Culture, 2)
														Case "Number"
															sText = FormatNumber(oGroup.SubTotals.Item(oDataItem.DataField), oDataItem.DecimalPlaces)
														Case Else
															sText = Format(oGroup.SubTotals.Item(oDataItem.DataField), oDataItem.FormatString)
													End Select
												Else
													sText = "&nbsp;"
												End If

												If oGroup.SubTotalText.Length > 0 And oDataItem.ShowSubTotalText Then
													sText = BuildGroupText(oGroup.SubTotalText, drwPrior)
												End If

												oGroupFooterTemplate = New GroupFooterTemplate(sText)
												oGroupFooterTemplate.SubTotals = oGroup.SubTotals
												' The current row is the last row of the groups
												' being closed.
												oGroupFooterTemplate.DataRow = drw
												If Not (oGroup.FooterTemplate Is Nothing) Then
													oGroup.FooterTemplate.InstantiateIn(oGroupFooterTemplate)

													sb_Detail.Append(TemplateToText(oGroupFooterTemplate))
												Else
													' With only a grid-level footer template, this
													' end-of-data footer instantiates that template.
													moGroupFooterTemplate.InstantiateIn(oGroupFooterTemplate)
													sb_Detail.Append(TemplateToText(oGroupFooterTemplate))
												End If

												sb_Detail.Append("</td>" & vbCrLf)
											Next
											sb_Detail.Append("</tr>")
										End If
									End If

									' The separator after the final footers is written only when
									' GroupSeparatorOnBottom is set.
									If mbSeparatorOnBottom = True Then
										If Not IsNothing(oGroup.SeparatorTemplate) Or Not IsNothing(moGroupSeparatorTemplate) Then
											sb_Detail.Append("<tr>")
											sb_Detail.Append("<td colspan=""" & CStr(malItems.Count) & """ class=""" & oGroup.SeparatorCSS & """>")
											oGroupSeparatorTemplate = New GroupSeparatorTemplate
											oGroupSeparatorTemplate.SubTotals = oGroup.SubTotals
											oGroupSeparatorTemplate.DataRow = drwPrior
											If Not IsNothing(oGroup.SeparatorTemplate) Then
												oGroup.SeparatorTemplate.InstantiateIn(oGroupSeparatorTemplate)
											Else
												moGroupSeparatorTemplate.InstantiateIn(oGroupSeparatorTemplate)
											End If
											sb_Detail.Append(TemplateToText(oGroupSeparatorTemplate))
											sb_Detail.Append("</td>" & vbCrLf)
											sb_Detail.Append("</tr>")
										End If
									End If
								End If
							Next iiii
						End If
					Else
						' Rows outside the current page still add to the grand totals, without the
						' ChildKeyField check applied to rendered rows.
						If mbShowTotals Then
							For Each oDataItem In malItems
								If oDataItem.ShowSubTotal Then
									bIgnoreTotal = True
									If Len(msIgnoreTotalField) > 0 Then
										Select Case msIgnoreTotalCompare
											Case "="
												If u.OverrideNull(drw(msIgnoreTotalField), "<NULL>") = msIgnoreTotalValue Then bIgnoreTotal = False
											Case "<>"
												If u.OverrideNull(drw(msIgnoreTotalField), "<NULL>") <> msIgnoreTotalValue Then bIgnoreTotal = False
										End Select
									End If

									If bIgnoreTotal Then
										If oDataItem.DataField.IndexOf("|") > 0 Then
											sArr = Split(oDataItem.DataField, "|")
											dValue = 0
											For ourLoop = 0 To UBound(sArr)
												dValue += u.OverrideNull(drw(sArr(ourLoop)), 0, 2)
											Next
											If oDataItem.RoundValues Then
												dValue = Math.Round(dValue, oDataItem.RoundValuesTo)
											End If
											oDataItem.SubTotal += dValue
										Else
											If IsNumeric(u.OverrideNull(drw(oDataItem.DataField))) Then
												oDataItem.SubTotal += u.OverrideNull(drw(oDataItem.DataField), 0, oDataItem.DecimalPlaces)
											End If
										End If

									End If
								End If

							Next
						End If
					End If
					' drwPrior advances on every row, on or off the page, and is what the footer
					' logic compares against.
					drwPrior = drw

				Next
				If mbShowTotals Then
					' The total row appears without paging, or on the last page: with 3 pages that
					' is CurrentPage 3, the index 2. With paging and no records the page count is
					' 0, so the row never appears.
					If mlCurrentPage = (mlTotalPages - 1) Or mbUsePaging = False Then
						sb_Detail.Append("<tr>")
						For Each oDataItem In malItems
							' The grand total row has one cell per column, and only ShowSubTotal
							' columns show a value.
							sb_Detail.Append("<td" & Attr("class", msTotalCSS) & Attr("align", oDataItem.Align) & ">")
							If oDataItem.ShowSubTotal Then
								Select Case oDataItem.FormatString
									Case "Currency"
										sb_Detail.Append(u.FormatCurrency(oDataItem.SubTotal, s.Culture, 2))
									Case "Number"
										sb_Detail.Append(FormatNumber(oDataItem.SubTotal, oDataItem.DecimalPlaces))
									Case Else
										sb_Detail.Append(Format(oDataItem.SubTotal, oDataItem.FormatString))
								End Select
							Else
								sb_Detail.Append("&nbsp;")
							End If
							sb_Detail.Append("</td>" & vbCrLf)
						Next
						sb_Detail.Append("</tr>")
					End If
				End If   'ShowTotals()
			End If

			' The grid footer needs a data source with at least one row, and is skipped when its
			' rendered text is only whitespace.
			If Not (moGridFooterTemplate Is Nothing) Then
				If Not IsNothing(mdvDataSource) Then
					If mdvDataSource.Count > 0 Then
						oGridFooterTemplate = New GridFooterTemplate("")
						moGridFooterTemplate.InstantiateIn(oGridFooterTemplate)
						sGridHeaderText = TemplateToText(oGridFooterTemplate)
						If sGridHeaderText.Trim.Length > 0 Then
							sb_Detail.Append("<tr>")
							sb_Detail.Append("<td" & Attr("colspan", CStr(malItems.Count)) & Attr("class", msGridFooterCSS) & ">" & sGridHeaderText & "</td>" & vbCrLf)
							sb_Detail.Append("</tr>")
						End If
					End If
				End If
			End If

			' The opening table tag is shared by all layouts; empty width or height are left out.
			sb.Append("<table" & Attr("cellpadding", CStr(miCellPadding)) & Attr("cellspacing", CStr(miCellSpacing)))
			sb.Append(Attr("width", msWidth) & Attr("height", msHeight) & Attr("border", CStr(miBorder)) & ">")


			' We are in scrolling list mode.  This causes the grid header to stay put
			' once you turn on the scroll bar on the data.
			If mbScrollingList Then

				' In 'Scrolling list' mode, only scroll once we reach the Start.
				If mlRecordCount >= mlScrollStart Then

					' In the scrolling layout the header stays in its own table above a div of
					' ScrollHeight pixels that holds a second table with the detail rows.
					sb.Append(sb_Header.ToString)
					sb.Append("</table>" & vbCrLf)


					' ScrollHeight is in pixels, e.g. 300 gives "height:300px".
					sb.Append("<div style=""overflow:auto; width:auto; height:" & mlScrollHeight & "px;"">" & vbCrLf)
					sb.Append("<table" & Attr("cellpadding", CStr(miCellPadding)) & Attr("cellspacing", CStr(miCellSpacing)))
					sb.Append(Attr("width", msWidth) & Attr("height", msHeight) & Attr("border", CStr(miBorder)) & ">")
					sb.Append(sb_Detail.ToString)
					sb.Append("</table>" & vbCrLf)
					sb.Append("</div>")
				Else
					sb.Append(sb_Header.ToString)
					sb.Append(sb_Detail.ToString)
					sb.Append("</table>")
				End If

			Else
				' With paging and records, the page links row and a separator sit both above the
				' header and below the detail rows.
				If mbUsePaging And mlRecordCount > 0 Then

					sb.Append(sb_Header_Paging.ToString)
					sb.Append("<tr><td class=""" & msSeparatorCSS & """ colspan=" & CStr(malItems.Count) & "><img src=""" & msBlankImagePath & """ height=1 width=1></td></tr>")

				End If

				sb.Append(sb_Header.ToString)
				sb.Append(sb_Detail.ToString)

				If mbUsePaging And mlRecordCount > 0 Then
					sb.Append("<tr><td class=""" & msSeparatorCSS & """ colspan=" & CStr(malItems.Count) & "><img src=""" & msBlankImagePath & """ height=1 width=1></td></tr>")
					sb.Append(sb_Header_Paging.ToString)
				End If

				sb.Append("</table>")
			End If
			' All markup becomes one LiteralControl, the grid's only child.
			Me.Controls.Add(New LiteralControl(sb.ToString))

		End Sub

#End Region

#Region " Internal Methods "

		Private Function BuildGroupTextNew(ByVal sDisplayText As String,
										 ByRef oRow As DataRowView) As String

			Dim sRet As String = ""
			Dim sArr() As String
			Dim ii As Short
			Dim sVar As String

			If sDisplayText.Length = 0 Then Return ""

			sArr = sDisplayText.Split("|")

			For ii = 0 To sArr.Length - 1
				If CBool(Left(sArr(ii), "[")) Then
					sVar = Mid(sArr(ii), 1, sArr(ii).Length - 2)
					If PageVariables.Contains(sVar) Then
						sRet &= PageVariables(sVar)
					Else
						sRet &= u.OverrideNull(oRow(sVar))
					End If
				End If

			Next

			Return sRet

		End Function

		''' <summary>
		''' Replaces each "[Name]" with the HTML-encoded PageVariables entry of that name, or else
		''' the row's column: "Order [OrderID] for [Client]" with 42 and "A&amp;B" gives "Order 42
		''' for A&amp;amp;B".
		''' </summary>
		Private Function BuildGroupText(ByVal sDisplayText As String,
										ByRef oRow As DataRowView) As String
			Dim i1, i2 As Integer
			Dim sb As New StringBuilder

			i2 = 0
			i1 = InStr(sDisplayText, "[")
			Do While i1 > 0
				' Copies the literal text between the previous "]" and this "[", using one-based
				' positions.
				sb.Append(Mid(sDisplayText, i2 + 1, i1 - i2 - 1))
				' The closing bracket is searched from the opening bracket, so brackets do not
				' nest.
				i2 = InStr(i1, sDisplayText, "]")
				If i2 > 0 Then
					Dim sV As String = Mid(sDisplayText, i1 + 1, i2 - i1 - 1)
					If PageVariables.Contains(sV) Then
						sb.Append(System.Web.HttpUtility.HtmlEncode(Convert.ToString(PageVariables(sV))))
					Else
						' A name that is neither a page variable nor a column makes the
						' DataRowView indexer throw.
						sb.Append(System.Web.HttpUtility.HtmlEncode(Convert.ToString(oRow(sV))))
					End If
					i1 = InStr(i2 + 1, sDisplayText, "[")
				Else
					' An unclosed "[" ends processing: "x[abc" returns "x", dropping the rest.
					Return sb.ToString
				End If
			Loop

			' i2 holds the position of the last "]", or 0 when there was no "[", so this appends
			' the tail or the whole text.
			sb.Append(Mid(sDisplayText, i2 + 1))

			Return sb.ToString
		End Function

		''' <summary>
		''' Fills "[Name]" like BuildGroupText, but JavaScript-string-encodes the values, so O'Brien
		''' becomes O\'Brien; the caller then HTML-encodes the whole link for the href attribute.
		''' </summary>
		Private Function BuildJavaScriptLink(ByVal JavaScriptLink As String,
											 ByRef oRow As DataRowView) As String
			Dim i1, i2 As Integer
			Dim sb As New StringBuilder

			i2 = 0
			i1 = InStr(JavaScriptLink, "[")
			Do While i1 > 0
				sb.Append(Mid(JavaScriptLink, i2 + 1, i1 - i2 - 1))
				i2 = InStr(i1, JavaScriptLink, "]")
				If i2 > 0 Then

					Dim sV As String = Mid(JavaScriptLink, i1 + 1, i2 - i1 - 1)

					If PageVariables.Contains(sV) Then
						sb.Append(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(PageVariables(sV))))
					Else
						sb.Append(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(oRow(sV))))
					End If

					i1 = InStr(i2 + 1, JavaScriptLink, "[")
				Else
					Return sb.ToString
				End If
			Loop

			sb.Append(Mid(JavaScriptLink, i2 + 1))

			Return sb.ToString
		End Function

		''' <summary>
		''' Pairs the pipe-separated names and values into a query string: names "id|mode" and
		''' values "[OrderID]|edit" with OrderID 42 give "id=42&amp;mode=edit".
		''' </summary>
		Private Function BuildURL(ByVal TargetURL As String,
								  ByVal QueryStringIDs As String,
								  ByVal QueryStringVals As String,
								  ByRef oRow As DataRowView,
								  ByVal EncryptQS As Boolean) As String
			Dim sb As New StringBuilder
			Dim vs, vv As Array
			Dim lp As Short, il As Short, l As String

			vs = Split(QueryStringIDs, "|")
			vv = Split(QueryStringVals, "|")
			' Splitting an empty string still yields one element, so this test keeps an empty
			' QueryStringIDs from producing a stray "=".
			If QueryStringIDs.Length > 0 Then


				For lp = LBound(vs) To UBound(vs)
					' No "&" goes before the first pair. Every later pair adds one.
					If lp > LBound(vs) Then sb.Append("&")
					sb.Append(vs(lp) & "=")
					' When there are fewer values than names, the extra names get an empty value,
					' as in "mode=".
					If lp <= UBound(vv) Then
						If Left(vv(lp), 1) = "[" Then
							il = InStr(vv(lp), "]")
							If il > 0 Then
								' The name is taken by dropping the first and last characters, so
								' "]" must end the value: "[OrderID]" gives "OrderID".
								l = Mid(vv(lp), 2, Len(vv(lp)) - 2)
								If PageVariables.Contains(l) Then
									' Page variable values are appended as they are, without URL
									' encoding.
									sb.Append(PageVariables(l))
								Else
									If EncryptQS Then
										' With EncryptQS the raw row value is passed on, and the
										' query string is handed to u.BuildLink as a whole.
										sb.Append(oRow(l))
									Else
										sb.Append(System.Web.HttpUtility.UrlEncode(Convert.ToString(oRow(l))))
									End If
								End If
							End If
						Else
							sb.Append(vv(lp))
						End If
					End If
				Next
			End If
			If EncryptQS = True Then
				Return u.BuildLink(TargetURL, sb.ToString, mbCheckDirty)
			Else
				If mbCheckDirty Then
					' With CheckDirty the URL is wrapped in a checkDirty call, with the URL
					' encoded as a JavaScript string literal.
					Return "javascript:checkDirty('" & System.Web.HttpUtility.JavaScriptStringEncode(TargetURL & "?" & sb.ToString) & "');"

				Else
					' "?" is always added, so a URL with no query names comes back as
					' "page.aspx?".
					Return TargetURL & "?" & sb.ToString
				End If

			End If

		End Function

		''' <summary>
		''' Without a ChildKeyField every row counts as present; with one, a row needs a non-empty
		''' value there to be written.
		''' </summary>
		Private Function IsChildPresent(ByRef oRow As DataRowView) As Boolean
			Dim bRet As Boolean = False

			If msChildKeyField.Length > 0 Then
				If Not IsNothing(oRow) Then

					'This is a really, really, *REALLY* lame way to use this
					If u.OverrideNull(oRow(msChildKeyField)).ToString.Length > 0 Then bRet = True
				End If
			Else
				bRet = True
			End If

			Return bRet
		End Function

		''' <summary>
		''' A row is selected when SelectedField's value matches SelectedValue regardless of case;
		''' both settings must be non-empty, and a null field compares as "&lt;NULL&gt;".
		''' </summary>
		Private Function ProcessSelectedRow(ByRef oRow As DataRowView) As Boolean
			Dim bRet As Boolean = False

			If msSelectedField.Length > 0 And msSelectedValue.Length > 0 Then
				If u.OverrideNull(oRow(msSelectedField), "<NULL>").ToUpper = msSelectedValue.ToUpper Then
					bRet = True
				End If
			End If

			Return bRet
		End Function

		''' <summary>
		''' Data-binds the instantiated container first so its binding expressions are evaluated,
		''' then renders it to a string; a Nothing container gives an empty string.
		''' </summary>
		Private Function TemplateToText(ByVal oTemplate As Control) As String
			If oTemplate Is Nothing Then
				Return ""
			Else
				Dim sw As New StringWriter()
				Dim htmlTextWriter As System.Web.UI.Html32TextWriter = New System.Web.UI.Html32TextWriter(sw)
				Dim sHTML As String

				oTemplate.DataBind()
				oTemplate.RenderControl(htmlTextWriter)
				sHTML = sw.ToString
				htmlTextWriter.Close()
				sw.Close()

				Return sHTML
			End If
		End Function

		Private Function EncodeFieldText(ByVal sText As String,
										 ByVal sNullText As String) As String
			' Text equal to the null replacement stays unencoded, so a replacement such as
			' "&nbsp;" survives as markup.
			If sText = sNullText Then Return sText
			' Anything else is HTML-encoded, so a value of "<b>" shows as text instead of becoming
			' markup.
			Return System.Web.HttpUtility.HtmlEncode(sText)
		End Function

        ''' <summary>
        ''' Builds one attribute with a leading space, as Attr("width", "50%") gives ' width="50%"',
        ''' and nothing for an empty value; the value is inserted without encoding, and Nothing for
        ''' sVal throws on Length.
        ''' </summary>
        Private Function Attr(ByVal sName As String,
            ByVal sVal As String) As String

            If sVal.Length > 0 Then
                Return " " & sName & "=""" & sVal & """"
            Else
                Return ""
            End If

        End Function

#End Region

	End Class 'DataGrid

End Namespace 'GALTEVIO.Framework.Controls
