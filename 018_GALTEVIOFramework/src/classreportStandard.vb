' Holds report settings and address mappings. ReportGenerator only nests two enumerations.
' AddressField stores the data field name for each address part, and its constructor assigns every
' one of them.
Imports GALTEVIO.Framework.Reports

Public Class ReportGenerator
    ''' <summary>
    ''' Mode values start at 1, so a Mode of zero matches no named member.
    ''' </summary>
    Enum Mode
        Listing = 1
        DynamicReport = 2
        CustomReport = 3
        StandardReport = 4
    End Enum
    ''' <summary>
    ''' ExportFormats has no explicit values, so ScreenOnly is 0 and XLS is 4.
    ''' </summary>
    Enum ExportFormats
        ScreenOnly
        OLAP
        PDF
        HTML
        XLS
    End Enum

End Class

Public Class AddressField
    Public addressBlockDataField As String = ""
    Public addr1DataField As String = ""
    Public addr2DataField As String = ""
    Public addr3DataField As String = ""
    Public cityDataField As String = ""
    Public stateDataField As String = ""
    Public zipDataField As String = ""
    Public countryDataField As String = ""

    ''' <summary>
    ''' Country is optional and defaults to an empty string, so callers passing seven arguments
    ''' leave it blank.
    ''' </summary>
    Public Sub New(ByVal addressBlockDataField As String, _
                   ByVal addr1DataField As String, _
                   ByVal addr2DataField As String, _
                   ByVal addr3DataField As String, _
                   ByVal cityDataField As String, _
                   ByVal stateDataField As String, _
                   ByVal zipDataField As String, _
                   Optional ByVal countryDataField As String = "")
        Me.addressBlockDataField = addressBlockDataField
        Me.addr1DataField = addr1DataField
        Me.addr2DataField = addr2DataField
        Me.addr3DataField = addr3DataField
        Me.cityDataField = cityDataField
        Me.stateDataField = stateDataField
        Me.zipDataField = zipDataField
        Me.countryDataField = countryDataField
    End Sub
End Class
