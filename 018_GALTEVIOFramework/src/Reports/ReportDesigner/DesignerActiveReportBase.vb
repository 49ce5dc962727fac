' Extends the base report so that chosen text boxes are filled with an address built from seven
' other fields, and an optional callback runs for every control of every section as it formats.
' ReportStart loads addressFieldList into a lookup, attaches formatControls to each section's
' Format event and copies shortDatePattern to sub-reports. addressFieldList, subReports and
' formatControlFunction must therefore be set before the report starts.
Imports DataDynamics.ActiveReports
Imports System.Web
Namespace Reports.ReportDesigner

    Partial Public Class DesignerActiveReportBase
        Inherits ActiveReportBase

        ''' <summary>
        ''' Receives each section and each of its controls during formatting; the section is the
        ''' Format event's sender.
        ''' </summary>
        Public Delegate Sub FormatControlCall(ByVal section As Section, ByVal ctl As Object)
        ''' <summary>
        ''' Maps an address block's data field name to its AddressField entry, so formatControls can
        ''' find it per control.
        ''' </summary>
        Private htAddressFieldList As New Hashtable

        Public addressFieldList As Array
        Public subReports As Hashtable
        Public formatControlFunction As FormatControlCall

        Public Sub New()
            MyBase.New()
        End Sub

        Private Sub DesignerActiveReportBase_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
            addNumericControlEventHandlers(Nothing)
            addAllSectionEventHandler()
            ' Each subReports value must be a SubReport whose Report is a
            ' DesignerActiveReportBase, or these assignments fail at run time; the keys are not
            ' used.
            If subReports IsNot Nothing Then
                Dim subReport As DataDynamics.ActiveReports.SubReport
                Dim designSubReportBase As DesignerActiveReportBase
                For Each item As DictionaryEntry In subReports
                    subReport = item.Value
                    designSubReportBase = subReport.Report
                    designSubReportBase.shortDatePattern = shortDatePattern
                Next
            End If
        End Sub

        Private Sub addAllSectionEventHandler()
            If Me.addressFieldList IsNot Nothing Then
                If Me.addressFieldList.Length > 0 Then
                    Dim s As Short
                    For s = 0 To Me.addressFieldList.Length - 1
                        ' Keyed by addressBlockDataField; two entries with the same key make
                        ' Hashtable.Add throw.
                        htAddressFieldList.Add(Me.addressFieldList(s).addressBlockDataField, Me.addressFieldList(s))
                    Next s
                End If
            End If
            Dim secCol As SectionCollection = Me.Sections
            Dim section As Section
            For Each section In secCol
                AddHandler section.Format, AddressOf formatControls
            Next

        End Sub

        Private Sub formatControls(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim addressField As AddressField
            Dim ctl As Object
            For Each ctl In sender.Controls 'These are the defined detail section controls
                If TypeOf ctl Is DataDynamics.ActiveReports.TextBox Then
                    If htAddressFieldList.Count > 0 Then
                        ' Only text boxes whose DataField names a registered address block are
                        ' rewritten, using the entry's seven field values from the current record.
                        If htAddressFieldList.Contains(ctl.DataField) Then
                            addressField = htAddressFieldList(ctl.DataField)
                            If addressField IsNot Nothing Then
                                With addressField
                                    ctl.Text = formatAddress(u.OverrideBlank(Me.Fields(.addr1DataField).Value), u.OverrideBlank(Me.Fields(.addr2DataField).Value), u.OverrideBlank(Me.Fields(.addr3DataField).Value), u.OverrideBlank(Me.Fields(.cityDataField).Value), u.OverrideBlank(Me.Fields(.stateDataField).Value), u.OverrideBlank(Me.Fields(.zipDataField).Value), u.OverrideBlank(Me.Fields(.countryDataField).Value))
                                End With
                            End If
                        End If
                    End If
                End If
                ' Runs for every control, not only text boxes, after any address text has been
                ' set.
                If formatControlFunction IsNot Nothing Then
                    formatControlFunction.Invoke(sender, ctl)
                End If
            Next

        End Sub
    End Class

End Namespace
