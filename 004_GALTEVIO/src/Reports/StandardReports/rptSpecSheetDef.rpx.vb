' Prints one field set's field definitions as a spec sheet. The page header repeats the set name,
' and each Detail band shows labelled boxes bound to one definition's columns. Before each band
' prints, Detail_Format rewrites the bound values: flag columns become Yes or No, and the three
' display-when condition rows are shown only when DisplayWhen is 1. The option list and default
' value are also replaced with text passed through StripHTML. InitializeComponent must run before
' any formatting, because the handlers touch controls it creates.
Namespace Reports.StandardReports
''' <summary>
''' One Detail band is printed per field definition, with the field set name repeated in the page
''' header. KeepTogether on Detail keeps a definition from splitting across pages.
''' </summary>
Public Class rptSpecSheetDef
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Declared WithEvents so Detail_Format can attach to it. The band is 9.78 in tall under a 0.52
    ''' in header on 11 in paper, so each definition fills most of a page unless CanShrink reduces
    ''' the band.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents txtDisplayTypeName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' This box is bound to the FieldName column, not to a field value.
    ''' </summary>
    Public WithEvents txtFieldValue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCaption As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to ValueList, but Detail_Format always overwrites its value, so the raw column never
    ''' prints here.
    ''' </summary>
    Private WithEvents txtValueList As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to Active, but Detail_Format always replaces the value with Yes or No.
    ''' </summary>
    Private WithEvents txtActive As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtRequired As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtHint As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' This box, Label10, txtDisplayWhenMatchType and txtDisplayWhenValue form the condition rows
    ''' that Detail_Format hides whenever DisplayWhen is not 1.
    ''' </summary>
    Private WithEvents txtDisplayWhenFieldDefName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDisplayWhenValue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDefaultValue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    ''' <summary>
    ''' The only control in the page header, so the field set name is reprinted at the top of every
    ''' page.
    ''' </summary>
    Private WithEvents txtFieldSetName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Has no controls and zero height, so it adds no space to the page.
    ''' </summary>
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents Label15 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtDisplayViewMode As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDoNotCopy As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Right-aligned, running from 0.588 to 2.706 in, so it sits like a label just left of
    ''' txtDisplayWhenValue at 2.807 in.
    ''' </summary>
    Private WithEvents txtDisplayWhenMatchType As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDisplayWhen As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label13 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Sub InitializeComponent()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDisplayTypeName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFieldValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCaption = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtValueList = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActive = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRequired = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtHint = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDisplayWhenFieldDefName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDisplayWhenValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDefaultValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label15 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDisplayViewMode = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDoNotCopy = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDisplayWhenMatchType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDisplayWhen = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtFieldSetName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.txtDisplayTypeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtValueList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRequired, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHint, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDisplayWhenFieldDefName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDisplayWhenValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDefaultValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDisplayViewMode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDoNotCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDisplayWhenMatchType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDisplayWhen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFieldSetName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDisplayTypeName, Me.txtFieldValue, Me.txtCaption, Me.txtValueList, Me.txtActive, Me.txtRequired, Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.Label6, Me.Label7, Me.txtHint, Me.Label10, Me.txtDisplayWhenFieldDefName, Me.txtDisplayWhenValue, Me.txtDefaultValue, Me.Label12, Me.Label15, Me.txtDescription, Me.Label8, Me.txtDisplayViewMode, Me.txtDoNotCopy, Me.Label9, Me.txtDisplayWhenMatchType, Me.txtDisplayWhen, Me.Label13})
        Me.Detail.Height = 9.783573!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtDisplayTypeName
        '
        Me.txtDisplayTypeName.CanShrink = True
        Me.txtDisplayTypeName.DataField = "DisplayTypeName"
        Me.txtDisplayTypeName.DistinctField = ""
        Me.txtDisplayTypeName.Height = 0.1870002!
        Me.txtDisplayTypeName.Left = 2.818!
        Me.txtDisplayTypeName.Name = "txtDisplayTypeName"
        Me.txtDisplayTypeName.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 0, 2)
        Me.txtDisplayTypeName.Style = "color: Black; font-size: 12pt; font-weight: normal"
        Me.txtDisplayTypeName.SummaryGroup = ""
        Me.txtDisplayTypeName.Text = "txtDisplayTypeName"
        Me.txtDisplayTypeName.Top = 1.458!
        Me.txtDisplayTypeName.Width = 4.307!
        '
        'txtFieldValue
        '
        Me.txtFieldValue.CanShrink = True
        Me.txtFieldValue.DataField = "FieldName"
        Me.txtFieldValue.DistinctField = ""
        Me.txtFieldValue.Height = 0.218!
        Me.txtFieldValue.Left = 2.818!
        Me.txtFieldValue.Name = "txtFieldValue"
        Me.txtFieldValue.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 2, 0, 2)
        Me.txtFieldValue.Style = "color: Black; font-size: 12pt; font-weight: bold; text-align: left; vertical-align" &
    ": middle"
        Me.txtFieldValue.SummaryGroup = ""
        Me.txtFieldValue.Text = "txtFieldName"
        Me.txtFieldValue.Top = 0.8129998!
        Me.txtFieldValue.Width = 3.078001!
        '
        'txtCaption
        '
        Me.txtCaption.DataField = "Caption"
        Me.txtCaption.DistinctField = ""
        Me.txtCaption.Height = 0.2!
        Me.txtCaption.Left = 2.818!
        Me.txtCaption.Name = "txtCaption"
        Me.txtCaption.Style = "color: Black; font-size: 12pt"
        Me.txtCaption.SummaryGroup = ""
        Me.txtCaption.Text = "txtCaption"
        Me.txtCaption.Top = 1.147!
        Me.txtCaption.Width = 4.307!
        '
        'txtValueList
        '
        Me.txtValueList.DataField = "ValueList"
        Me.txtValueList.DistinctField = ""
        Me.txtValueList.Height = 0.1970001!
        Me.txtValueList.Left = 2.818!
        Me.txtValueList.Name = "txtValueList"
        Me.txtValueList.Style = "color: Black; font-size: 12pt"
        Me.txtValueList.SummaryGroup = ""
        Me.txtValueList.Text = "txtValueList"
        Me.txtValueList.Top = 2.375!
        Me.txtValueList.Width = 4.307!
        '
        'txtActive
        '
        Me.txtActive.DataField = "Active"
        Me.txtActive.DistinctField = ""
        Me.txtActive.Height = 0.1659993!
        Me.txtActive.Left = 2.812!
        Me.txtActive.Name = "txtActive"
        Me.txtActive.Style = "color: Black; font-size: 12pt"
        Me.txtActive.SummaryGroup = ""
        Me.txtActive.Text = "txtActive"
        Me.txtActive.Top = 3.625!
        Me.txtActive.Width = 1.0!
        '
        'txtRequired
        '
        Me.txtRequired.DataField = "Required"
        Me.txtRequired.DistinctField = ""
        Me.txtRequired.Height = 0.1970001!
        Me.txtRequired.Left = 2.818!
        Me.txtRequired.Name = "txtRequired"
        Me.txtRequired.Style = "color: Black; font-size: 12pt"
        Me.txtRequired.SummaryGroup = ""
        Me.txtRequired.Text = "txtRequired"
        Me.txtRequired.Top = 3.011!
        Me.txtRequired.Width = 1.0!
        '
        'Label1
        '
        Me.Label1.Height = 0.2289997!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 1.573!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 12pt; text-align: right"
        Me.Label1.Text = "Display Type:"
        Me.Label1.Top = 1.458!
        Me.Label1.Width = 1.151!
        '
        'Label2
        '
        Me.Label2.DataField = ""
        Me.Label2.Height = 0.218!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 1.661!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "color: Black; font-size: 12pt; font-weight: bold; text-align: right; vertical-align" &
    ": middle"
        Me.Label2.Text = "Field Name:"
        Me.Label2.Top = 0.8329997!
        Me.Label2.Width = 1.063!
        '
        'Label3
        '
        Me.Label3.Height = 0.228!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 1.308999!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-size: 12pt; text-align: right"
        Me.Label3.Text = "Caption:"
        Me.Label3.Top = 1.147!
        Me.Label3.Width = 1.409417!
        '
        'Label4
        '
        Me.Label4.Height = 0.2500003!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 1.569!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 12pt; text-align: right"
        Me.Label4.Text = "Options:"
        Me.Label4.Top = 2.375!
        Me.Label4.Width = 1.154999!
        '
        'Label5
        '
        Me.Label5.Height = 0.1760011!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 1.718!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 12pt; text-align: right"
        Me.Label5.Text = "Active:"
        Me.Label5.Top = 3.614999!
        Me.Label5.Width = 1.0!
        '
        'Label6
        '
        Me.Label6.Height = 0.2070001!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 1.724!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 12pt; text-align: right"
        Me.Label6.Text = "Required:"
        Me.Label6.Top = 3.001!
        Me.Label6.Width = 1.0!
        '
        'Label7
        '
        Me.Label7.Height = 0.1970001!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 1.712!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-size: 12pt; text-align: right"
        Me.Label7.Text = "Hint:"
        Me.Label7.Top = 2.066!
        Me.Label7.Width = 1.0!
        '
        'txtHint
        '
        Me.txtHint.DataField = "Hint"
        Me.txtHint.DistinctField = ""
        Me.txtHint.Height = 0.1970001!
        Me.txtHint.Left = 2.812!
        Me.txtHint.Name = "txtHint"
        Me.txtHint.Style = "color: Black; font-size: 12pt"
        Me.txtHint.SummaryGroup = ""
        Me.txtHint.Text = "txtHint"
        Me.txtHint.Top = 2.066!
        Me.txtHint.Width = 4.313001!
        '
        'Label10
        '
        Me.Label10.Height = 0.2070001!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 0.863!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "font-size: 12pt; text-align: right"
        Me.Label10.Text = "This Field:"
        Me.Label10.Top = 4.479!
        Me.Label10.Width = 1.793!
        '
        'txtDisplayWhenFieldDefName
        '
        Me.txtDisplayWhenFieldDefName.DataField = "DisplayWhenFieldDefName"
        Me.txtDisplayWhenFieldDefName.DistinctField = ""
        Me.txtDisplayWhenFieldDefName.Height = 0.2070001!
        Me.txtDisplayWhenFieldDefName.Left = 2.807!
        Me.txtDisplayWhenFieldDefName.Name = "txtDisplayWhenFieldDefName"
        Me.txtDisplayWhenFieldDefName.Style = "color: Black; font-size: 12pt"
        Me.txtDisplayWhenFieldDefName.SummaryGroup = ""
        Me.txtDisplayWhenFieldDefName.Text = "txtDisplayWhenFieldDefName"
        Me.txtDisplayWhenFieldDefName.Top = 4.479!
        Me.txtDisplayWhenFieldDefName.Width = 4.318001!
        '
        'txtDisplayWhenValue
        '
        Me.txtDisplayWhenValue.DataField = "DisplayWhenValue"
        Me.txtDisplayWhenValue.DistinctField = ""
        Me.txtDisplayWhenValue.Height = 0.1870001!
        Me.txtDisplayWhenValue.Left = 2.807!
        Me.txtDisplayWhenValue.Name = "txtDisplayWhenValue"
        Me.txtDisplayWhenValue.Style = "color: Black; font-size: 12pt"
        Me.txtDisplayWhenValue.SummaryGroup = ""
        Me.txtDisplayWhenValue.Text = "txtDisplayWhenValue"
        Me.txtDisplayWhenValue.Top = 4.792!
        Me.txtDisplayWhenValue.Width = 3.978583!
        '
        'txtDefaultValue
        '
        Me.txtDefaultValue.DataField = "DefaultValue"
        Me.txtDefaultValue.DistinctField = ""
        Me.txtDefaultValue.Height = 0.1970001!
        Me.txtDefaultValue.Left = 2.818!
        Me.txtDefaultValue.Name = "txtDefaultValue"
        Me.txtDefaultValue.Style = "color: Black; font-size: 12pt"
        Me.txtDefaultValue.SummaryGroup = ""
        Me.txtDefaultValue.Text = "txtDefaultValue"
        Me.txtDefaultValue.Top = 2.698!
        Me.txtDefaultValue.Width = 4.307!
        '
        'Label12
        '
        Me.Label12.Height = 0.1970001!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 1.318!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = "font-size: 12pt; text-align: right"
        Me.Label12.Text = "Default Value:"
        Me.Label12.Top = 2.698!
        Me.Label12.Width = 1.405999!
        '
        'Label15
        '
        Me.Label15.Height = 0.2499998!
        Me.Label15.HyperLink = Nothing
        Me.Label15.Left = 1.724!
        Me.Label15.Name = "Label15"
        Me.Label15.Style = "font-size: 12pt; text-align: right"
        Me.Label15.Text = "Description:"
        Me.Label15.Top = 1.75!
        Me.Label15.Width = 1.0!
        '
        'txtDescription
        '
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.DistinctField = ""
        Me.txtDescription.Height = 0.1970001!
        Me.txtDescription.Left = 2.818!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Style = "color: Black; font-size: 12pt"
        Me.txtDescription.SummaryGroup = ""
        Me.txtDescription.Text = "txtDescription"
        Me.txtDescription.Top = 1.75!
        Me.txtDescription.Width = 4.307001!
        '
        'Label8
        '
        Me.Label8.DataField = ""
        Me.Label8.Height = 0.2070001!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 0.06800029!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "color: Black; font-size: 12pt; text-align: right"
        Me.Label8.Text = "Include While in View-Only Mode:"
        Me.Label8.Top = 3.323!
        Me.Label8.Width = 2.662!
        '
        'txtDisplayViewMode
        '
        Me.txtDisplayViewMode.DataField = "DisplayViewMode"
        Me.txtDisplayViewMode.DistinctField = ""
        Me.txtDisplayViewMode.Height = 0.2070001!
        Me.txtDisplayViewMode.Left = 2.818!
        Me.txtDisplayViewMode.Name = "txtDisplayViewMode"
        Me.txtDisplayViewMode.Style = "color: Black; font-size: 12pt"
        Me.txtDisplayViewMode.SummaryGroup = ""
        Me.txtDisplayViewMode.Text = "txtDisplayViewMode"
        Me.txtDisplayViewMode.Top = 3.323!
        Me.txtDisplayViewMode.Width = 4.307!
        '
        'txtDoNotCopy
        '
        Me.txtDoNotCopy.DataField = "DoNotCopy"
        Me.txtDoNotCopy.DistinctField = ""
        Me.txtDoNotCopy.Height = 0.1970001!
        Me.txtDoNotCopy.Left = 2.807!
        Me.txtDoNotCopy.Name = "txtDoNotCopy"
        Me.txtDoNotCopy.Style = "color: Black; font-size: 12pt"
        Me.txtDoNotCopy.SummaryGroup = ""
        Me.txtDoNotCopy.Text = "txtDoNotCopy"
        Me.txtDoNotCopy.Top = 3.896!
        Me.txtDoNotCopy.Width = 4.318001!
        '
        'Label9
        '
        Me.Label9.Height = 0.1970001!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 0.583!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "font-size: 12pt; text-align: right"
        Me.Label9.Text = "Do Not Copy This Field:"
        Me.Label9.Top = 3.896!
        Me.Label9.Width = 2.128999!
        '
        'txtDisplayWhenMatchType
        '
        Me.txtDisplayWhenMatchType.DataField = "DisplayWhenMatchType"
        Me.txtDisplayWhenMatchType.DistinctField = ""
        Me.txtDisplayWhenMatchType.Height = 0.1870001!
        Me.txtDisplayWhenMatchType.Left = 0.588!
        Me.txtDisplayWhenMatchType.Name = "txtDisplayWhenMatchType"
        Me.txtDisplayWhenMatchType.Style = "color: Black; font-size: 12pt; text-align: right"
        Me.txtDisplayWhenMatchType.SummaryGroup = ""
        Me.txtDisplayWhenMatchType.Text = "txtDisplayWhenMatchType"
        Me.txtDisplayWhenMatchType.Top = 4.792!
        Me.txtDisplayWhenMatchType.Width = 2.118!
        '
        'txtDisplayWhen
        '
        Me.txtDisplayWhen.DataField = "DisplayWhen"
        Me.txtDisplayWhen.DistinctField = ""
        Me.txtDisplayWhen.Height = 0.1659994!
        Me.txtDisplayWhen.Left = 2.812!
        Me.txtDisplayWhen.Name = "txtDisplayWhen"
        Me.txtDisplayWhen.Style = "color: Black; font-size: 12pt"
        Me.txtDisplayWhen.SummaryGroup = ""
        Me.txtDisplayWhen.Text = "txtDisplayWhen"
        Me.txtDisplayWhen.Top = 4.187!
        Me.txtDisplayWhen.Width = 1.625!
        '
        'Label13
        '
        Me.Label13.Height = 0.2599996!
        Me.Label13.HyperLink = Nothing
        Me.Label13.Left = 1.237!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = "font-size: 12pt; text-align: right"
        Me.Label13.Text = "Display When:"
        Me.Label13.Top = 4.177001!
        Me.Label13.Width = 1.469!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFieldSetName})
        Me.PageHeader.Height = 0.5228334!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtFieldSetName
        '
        Me.txtFieldSetName.DataField = "FieldSetName"
        Me.txtFieldSetName.DistinctField = ""
        Me.txtFieldSetName.Height = 0.315!
        Me.txtFieldSetName.Left = 0.06200001!
        Me.txtFieldSetName.Name = "txtFieldSetName"
        Me.txtFieldSetName.Style = "color: Black; font-size: 16pt; font-weight: bold; text-align: center"
        Me.txtFieldSetName.SummaryGroup = ""
        Me.txtFieldSetName.Text = "txtFieldSetName"
        Me.txtFieldSetName.Top = 0.062!
        Me.txtFieldSetName.Width = 7.125!
        '
        'PageFooter
        '
        Me.PageFooter.CanShrink = True
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rptSpecSheetDef
        '
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.470916!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" &
            "l; font-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: i" &
            "talic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtDisplayTypeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtValueList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRequired, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHint, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDisplayWhenFieldDefName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDisplayWhenValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDefaultValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDisplayViewMode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDoNotCopy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDisplayWhenMatchType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDisplayWhen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFieldSetName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    ''' <summary>
    ''' Builds the whole layout; the Format handler relies on the controls created here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Empty, so nothing is prepared before the first record is read.
    ''' </summary>
    Private Sub rptSpecSheetDef_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

    End Sub

    ''' <summary>
    ''' Runs once per record before its band is rendered, reading the current row through Fields and
    ''' overwriting the bound values of the matching boxes.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format

        'Output "Active" Value as "Yes" or "No"
        If m.OverrideNull(Fields("Active").Value, 0) = 1 Then
            ' These boxes are bound to the raw flag columns, so assigning Value here replaces the
            ' stored number with Yes/No. Only a value of exactly 1 prints Yes; zero, any other
            ' number or a null prints No.
            txtActive.Value = "Yes"
        Else
            txtActive.Value = "No"
        End If

        'Output "Required" Value as "Yes" or "No"
        If m.OverrideNull(Fields("Required").Value, 0) = 1 Then
            txtRequired.Value = "Yes"
        Else
            txtRequired.Value = "No"
        End If

        'Output "DisplayViewMode" Value as "Yes" or "No"
        If m.OverrideNull(Fields("DisplayViewMode").Value, 0) = 1 Then
            txtDisplayViewMode.Value = "Yes"
        Else
            txtDisplayViewMode.Value = "No"
        End If

        'Output "DoNotCopy" Value as "Yes" or "No"
        If m.OverrideNull(Fields("DoNotCopy").Value, 0) = 1 Then
            txtDoNotCopy.Value = "Yes"
        Else
            txtDoNotCopy.Value = "No"
        End If

        ' Both branches set the visibility of the condition rows, so each record decides it afresh
        ' and a hidden row never carries over to the next field definition.
        If m.OverrideNull(Fields("DisplayWhen").Value, 0) = 1 Then
            ' The DisplayWhen flag itself is printed as Yes or No, like the four flags above.
            txtDisplayWhen.Value = "Yes"

            ' The label and the three condition boxes are made visible together, so a condition
            ' never prints without its caption.
            Label10.Visible = True
            txtDisplayWhenFieldDefName.Visible = True
            txtDisplayWhenMatchType.Visible = True
            txtDisplayWhenValue.Visible = True

            'Display MatchType
            If m.OverrideNull(Fields("DisplayWhenMatchType").Value, 0) = 1 Then
                ' Only match codes 1, 2 and 3 get a label here; any other code leaves this box as
                ' it was bound.
                txtDisplayWhenMatchType.Value = "Equals:"
            ElseIf m.OverrideNull(Fields("DisplayWhenMatchType").Value, 0) = 2 Then
                ' For example, code 2 prints "Contains:" directly in front of the DisplayWhenValue
                ' text.
                txtDisplayWhenMatchType.Value = "Contains:"
            ElseIf m.OverrideNull(Fields("DisplayWhenMatchType").Value, 0) = 3 Then
                txtDisplayWhenMatchType.Value = "Is Blank:"
            End If
        Else
            txtDisplayWhen.Value = "No"

            'If DisplayWhen = No then suppress all of the details.
            Label10.Visible = False
            txtDisplayWhenFieldDefName.Visible = False
            txtDisplayWhenMatchType.Visible = False
            txtDisplayWhenValue.Visible = False
        End If

        ' Reused for both cleaned strings below.
        Dim lClean As String

        ' Option lists and default values may hold markup, so they are stripped before display
        ' rather than printed as bound.
        lClean = m.StripHTML(m.OverrideNull(Fields("ValueList").Value), False, True)
        ' Replaces the ValueList value that the box was bound to.
        txtValueList.Value = lClean

        lClean = m.StripHTML(m.OverrideNull(Fields("DefaultValue").Value), False, True)
        ' Replaces the DefaultValue value that the box was bound to, using the same StripHTML
        ' arguments as the option list.
        txtDefaultValue.Value = lClean
    End Sub
End Class
End Namespace
