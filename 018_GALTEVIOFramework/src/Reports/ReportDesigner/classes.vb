' Plain data classes describe a report layout: a report with paper size, margins, an optional
' watermark and its sections, each section with its items, and items that carry text, line, shape
' and image settings side by side. Every position and size is stored as a Short count of twips.
' Each matching Inches property converts that value on read through
' ReportDesignerUtils.twipsToInches, so the twips field is the only stored value.
' ReportDesignerUtils also turns stored integer colors into System.Drawing colors and parses a
' delimited settings string into an ASObject.
Imports com.TheSilentGroup.Fluorine

Namespace Reports.ReportDesigner
''' <summary>
''' Page setup and section references for one report; every size and margin field is in twips.
''' </summary>
Public Class LayoutReport
    Public layoutReportKey As Long
    Public layoutKey As Long
    Public entity As String = ""
    Public paperType As String = ""
    ''' <summary>
    ''' Holding twips in a Short caps any size at 32767, about 22.75 inches; a width of 12240 reads
    ''' back through paperWidthInches as 8.5.
    ''' </summary>
    Public paperWidth As Short
    Public ReadOnly Property paperWidthInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(paperWidth)
        End Get
    End Property
    Public paperHeight As Short
    Public ReadOnly Property paperHeightInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(paperHeight)
        End Get
    End Property
    Public paperOrientation As String = ""
    Public marginTop As Short
    Public ReadOnly Property marginTopInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(marginTop)
        End Get
    End Property
    Public marginBottom As Short
    Public ReadOnly Property marginBottomInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(marginBottom)
        End Get
    End Property
    Public marginLeft As Short
    Public ReadOnly Property marginLeftInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(marginLeft)
        End Get
    End Property
    Public marginRight As Short
    Public ReadOnly Property marginRightInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(marginRight)
        End Get
    End Property

    Public watermark As Byte()
    Public watermarkSizeMode As String = ""
    Public watermarkAlignment As String = ""

    ''' <summary>
    ''' Untyped Array, so elements must be cast when read; the five named section fields below are
    ''' separate references.
    ''' </summary>
    Public sections As Array
    Public reportHeaderSection As LayoutSection
    Public reportFooterSection As LayoutSection
    Public pageHeaderSection As LayoutSection
    Public pageFooterSection As LayoutSection
    Public detailSection As LayoutSection
End Class

''' <summary>
''' A report band; x, y, height and width are twips, and items holds its contents as an untyped
''' Array.
''' </summary>
Public Class LayoutSection
    'OR SECTION
    Public elementID As Long
    Public parentID As Long
    Public reportTag As String = ""
    Public type As String = ""
    Public name As String = ""
    Public backColor As Long
    Public borderColor As Long
    Public borderStyle As String = ""
    Public borderLeft As Boolean
    Public borderRight As Boolean
    Public borderTop As Boolean
    Public borderBottom As Boolean
    Public borderThickness As Short
    Public shadow As Boolean

    'OR UTILITY
    Public x As Short
    Public ReadOnly Property xInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(x)
        End Get
    End Property
    Public y As Short
    Public ReadOnly Property yInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(y)
        End Get
    End Property
    Public height As Short
    Public ReadOnly Property heightInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(height)
        End Get
    End Property
    Public width As Short
    Public ReadOnly Property widthInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(width)
        End Get
    End Property

    'UI Only
    Public canGrow As Boolean
    Public canShrink As Boolean
    Public printAtBottom As Boolean
    Public items As Array

    ''' <summary>
    ''' Starts True for every new section unless the caller clears it.
    ''' </summary>
    Public autoGenSection As Boolean = True
End Class

''' <summary>
''' One flat class serves every element kind; only the field group that fits type is meaningful, and
''' the rest keep their defaults of empty string, zero or False.
''' </summary>
Public Class LayoutItem
    'IN CLASS OR SECTION
    Public layoutReportKey As Long
    Public elementID As Long
    Public parentID As Long
    Public reportTag As String = ""
    Public type As String = ""
    Public name As String = ""
    Public backColor As Long
    Public borderColor As Long
    Public borderStyle As String = ""
    Public borderLeft As Boolean
    Public borderRight As Boolean
    Public borderTop As Boolean
    Public borderBottom As Boolean
    Public borderThickness As Short
    Public shadow As Boolean

    Public x As Short
    Public ReadOnly Property xInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(x)
        End Get
    End Property
    Public y As Short
    Public ReadOnly Property yInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(y)
        End Get
    End Property
    Public height As Short
    Public ReadOnly Property heightInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(height)
        End Get
    End Property
    Public width As Short
    Public ReadOnly Property widthInches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(width)
        End Get
    End Property

    'OR TEXT BOX/LABEL
    Public text As String = ""
    Public foreColor As Long
    Public fontFamily As String = ""
    Public fontSize As Short
    Public fontItalic As Boolean
    Public fontBold As Boolean
    Public fontUnderline As Boolean
    Public textAlign As String = ""

    'OR LINE
    Public lineColor As Long
    Public lineStyle As String = ""
    Public lineWeight As Short
    ''' <summary>
    ''' Line end points are twips like x and y, so an x1 of 720 reads back through x1Inches as 0.5.
    ''' </summary>
    Public x1 As Short
    Public ReadOnly Property x1Inches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(x1)
        End Get
    End Property
    Public y1 As Short
    Public ReadOnly Property y1Inches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(y1)
        End Get
    End Property
    Public x2 As Short
    Public ReadOnly Property x2Inches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(x2)
        End Get
    End Property
    Public y2 As Short
    Public ReadOnly Property y2Inches As Single
        Get
            Return ReportDesignerUtils.twipsToInches(y2)
        End Get
    End Property

    'OR SHAPE
    Public cornerRadius As Short
    Public shapeType As String = ""

    'OR IMAGE
    Public imageAlignment As String = ""
    Public imageMode As String = ""
    Public dataField As String = ""
    ''' <summary>
    ''' Key/value settings, the same shape that ReportDesignerUtils.loadConfigData builds from a "*"
    ''' and "|" delimited string.
    ''' </summary>
    Public configData As ASObject
    Public wordWrap As Boolean

    'UI Only
    Public canGrow As Boolean
    Public canShrink As Boolean

    Public imageData As Byte()
    Public dataType As String = ""
    Public decimalPlaces As Short
    Public showCurrencySymbol As Boolean

End Class

Public Class ReportDesignerUtils
    ''' <summary>
    ''' Default sentinel for intToColor: a stored -1, whose bytes would otherwise read as opaque
    ''' white, means transparent instead.
    ''' </summary>
    Public Const TRANSPARENT_VALUE As Int32 = -1

    Public Shared Function twipsToInches(ByVal twips As Short) As Single
        ' VB "/" divides as floating point rather than integer division, so 1440 gives 1.0, 720
        ' gives 0.5 and -360 gives -0.25.
        Return twips / 1440
    End Function

    ''' <summary>
    ''' Only transparentColor (-1 by default) maps to Transparent. Any other value keeps its red,
    ''' green and blue bytes, but its own alpha byte is replaced by the alpha argument, so 0xFF0000
    ''' becomes opaque red by default.
    ''' </summary>
    Public Shared Function intToColor(ByVal value As Int32, Optional ByVal transparentColor As Int32 = TRANSPARENT_VALUE, Optional ByVal alpha As Int32 = 255) As System.Drawing.Color
        If value = transparentColor Then
            Return System.Drawing.Color.Transparent
        End If
        ' Color.FromArgb(value) reads all four bytes of value; the outer call keeps its RGB and
        ' substitutes alpha, which must lie in 0 to 255 or FromArgb throws ArgumentException.
        Return System.Drawing.Color.FromArgb(alpha, System.Drawing.Color.FromArgb(value))
    End Function

    ''' <summary>
    ''' Parses entries separated by "*", each a key and a value split by "|"; for example
    ''' "a|x*b|true" yields two keys. A blank input yields an empty ASObject.
    ''' </summary>
    Public Shared Function loadConfigData(ByVal value As String) As ASObject
        Dim config As New ASObject
        Dim utils As New Utilities
        If utils.OverrideBlank(value).Length = 0 Then
            Return config
        End If
        ' Splits the raw string, not the OverrideBlank result checked above.
        Dim items = value.Split("*"c)
        Dim itemDetail As String()
        For i As Int32 = 0 To items.Length - 1
            itemDetail = utils.OverrideBlank(items(i)).Split("|"c)
            ' Entries with no "|" or with more than one are skipped silently, so "a|b|c" adds
            ' nothing.
            If itemDetail.Length = 2 Then
                ' ToLower makes the check case-insensitive, so "TRUE" and "False" both take the
                ' OverrideBlank path with its extra arguments.
                If utils.OverrideBlank(itemDetail(1)).ToLower = "true" Or utils.OverrideBlank(itemDetail(1)).ToLower = "false" Then
                    config(itemDetail(0)) = utils.OverrideBlank(itemDetail(1), False, "")
                Else
                    ' Other values are stored exactly as split, with no trimming or conversion.
                    ' Keys are never altered either, and a repeated key is overwritten by the
                    ' later entry.
                    config(itemDetail(0)) = itemDetail(1)
                End If
            End If
        Next
        ' Returns the filled object; skipped entries add no key.
        Return config
    End Function
End Class
End Namespace
