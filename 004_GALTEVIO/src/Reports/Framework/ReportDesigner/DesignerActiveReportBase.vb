' Extends ActiveReportBase for designer-built reports. At report start it hooks every section's
' Format event and passes the short date pattern down to sub-reports. During formatting, text
' boxes bound to a registered address block get their text built from seven address fields of the
' current record. After that, an optional caller-supplied delegate sees every control.
' addressFieldList and subReports must be set before the report starts to take effect.
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Collections

Namespace Reports.Framework.ReportDesigner

    Partial Public Class DesignerActiveReportBase
        Inherits ActiveReportBase

        ''' <summary>
        ''' Maps an address block's data field name to its AddressField; it is filled at report
        ''' start.
        ''' </summary>
        Dim htAddressFieldList As Hashtable
        Public addressFieldList As Array
        Public subReports As Hashtable
        Public formatControlFunction As FormatControlCall

        Delegate Sub FormatControlCall(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section, ctl As Object)

        Sub New()
            MyBase.New()
            htAddressFieldList = New Hashtable
        End Sub


        Private Sub DesignerActiveReportBase_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
            Me.addNumericControlEventHandlers(Nothing)
            'Add event handler to sections to set address fields
            addAllSectionEventHandler()
            If Me.subReports IsNot Nothing Then
                ' Each entry's value must be a SubReport whose Report is a
                ' DesignerActiveReportBase, because the assignment to rp depends on it.
                For Each subRpt In subReports
                    Dim objectDE = CType(subRpt, DictionaryEntry)
                    Dim item = CType(objectDE.Value, GrapeCity.ActiveReports.SectionReportModel.SubReport)
                    Dim rp As DesignerActiveReportBase = item.Report
                    rp.shortDatePattern = Me.shortDatePattern
                Next
            End If
        End Sub

        Private Sub addAllSectionEventHandler()
            If Me.addressFieldList IsNot Nothing Then
                If Me.addressFieldList.Length > 0 Then
                    For i As Int16 = 0 To Me.addressFieldList.Length - 1
                        ' Hashtable.Add throws on a duplicate key, so two address fields with the
                        ' same addressBlockDataField make report start fail with an
                        ' ArgumentException.
                        htAddressFieldList.Add(Me.addressFieldList(i).addressBlockDataField, Me.addressFieldList(i))
                    Next
                End If
            End If
            ' Every section, including headers and footers, gets the same handler.
            For Each obj As Section In Me.Sections
                AddHandler obj.Format, AddressOf formatControls
            Next
        End Sub

        Private Sub formatControls(sender As Object, e As EventArgs)
            For Each ctl As Object In sender.Controls
                Dim fld As AddressField
                ' The Count check skips the lookup when no address fields were registered.
                ' Controls are accessed late-bound, so DataField and Text are resolved at run
                ' time.
                If TypeOf (ctl) Is GrapeCity.ActiveReports.SectionReportModel.TextBox AndAlso htAddressFieldList.Count > 0 Then
                    If htAddressFieldList.Contains(ctl.DataField) Then
                        fld = DirectCast(htAddressFieldList(ctl.DataField), AddressField)
                        If fld IsNot Nothing Then
                            With fld
                                ctl.Text = Me.formatAddress(m.OverrideBlank(Me.Fields(.addr1DataField).Value),
                                    m.OverrideBlank(Me.Fields(.addr2DataField).Value),
                                    m.OverrideBlank(Me.Fields(.addr3DataField).Value),
                                    m.OverrideBlank(Me.Fields(.cityDataField).Value),
                                    m.OverrideBlank(Me.Fields(.stateDataField).Value),
                                    m.OverrideBlank(Me.Fields(.zipDataField).Value),
                                    m.OverrideBlank(Me.Fields(.countryDataField).Value))
                            End With
                        End If
                    End If
                End If
                ' The delegate runs for every control in the section, whatever its type, and after
                ' any address text has been set, so it can override that text.
                If formatControlFunction IsNot Nothing Then
                    formatControlFunction(sender, ctl)
                End If
            Next
        End Sub

    End Class

End Namespace
