' Holds report layout data as plain public-field classes: a report with paper, margins, watermark
' and five named sections, sections with geometry, border and an items array, and items with text,
' line, shape, image and data-field attributes. Positions and sizes are stored in twips, and
' read-only inch properties convert them through the shared twipsToInches, which the
' namespace-level import lets every class call unqualified. None of the classes has a constructor
' or validation, so callers fill the fields directly. ReportDesignerUtils also maps integer
' colours to System.Drawing colours and parses the delimited string that becomes an item's
' configData.
Imports System.Drawing
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework.ReportDesigner.ReportDesignerUtils

Namespace Reports.Framework.ReportDesigner
  Public Class LayoutReport
    Public layoutReportKey As Long
    Public layoutKey As Long
    Public entity As String = ""
    Public paperType As String = ""
    Public paperWidth As Short
    Public paperHeight As Short
    Public paperOrientation As String = ""
    Public marginTop As Short
    Public marginBottom As Short
    Public marginLeft As Short
    Public marginRight As Short
    Public watermark As Byte()
    Public watermarkSizeMode As String = ""
    Public watermarkAlignment As String = ""
    ''' <summary>
    ''' Untyped array, so the element type isn't enforced by the compiler; the five section fields
    ''' below are held separately from it.
    ''' </summary>
    Public sections As Array

    Public reportHeaderSection As LayoutSection
    Public reportFooterSection As LayoutSection
    Public pageHeaderSection As LayoutSection
    Public pageFooterSection As LayoutSection
    Public detailSection As LayoutSection

    ''' <summary>
    ''' Short twip fields widen to Integer for twipsToInches, e.g. a paperWidth of 12240 twips reads
    ''' as 8.5 inches.
    ''' </summary>
    Public ReadOnly Property paperWidthInches As Single
      Get
        Return twipsToInches(paperWidth)
      End Get
    End Property

    Public ReadOnly Property paperHeightInches As Single
      Get
        Return twipsToInches(paperHeight)
      End Get
    End Property

    Public ReadOnly Property marginTopInches As Single
      Get
        Return twipsToInches(marginTop)
      End Get
    End Property

    Public ReadOnly Property marginBottomInches As Single
      Get
        Return twipsToInches(marginBottom)
      End Get
    End Property

    Public ReadOnly Property marginLeftInches As Single
      Get
        Return twipsToInches(marginLeft)
      End Get
    End Property

    Public ReadOnly Property marginRightInches As Single
      Get
        Return twipsToInches(marginRight)
      End Get
    End Property


  End Class
  Public Class LayoutSection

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
    Public x As Integer
    Public y As Integer
    Public height As Integer
    Public width As Integer
    Public canGrow As Boolean
    Public canShrink As Boolean
    Public printAtBottom As Boolean
    Public keepTogether As Boolean

    ''' <summary>
    ''' Untyped array whose contents this class does not check.
    ''' </summary>
    Public items As Array

    ''' <summary>
    ''' Starts True for every new section unless a caller clears it.
    ''' </summary>
    Public autoGenSection As Boolean = True

    'Readonly properties that convert the measurements in twips to inches
    Public ReadOnly Property xInches As Single
      Get
        Return twipsToInches(x)
      End Get
    End Property

    Public ReadOnly Property yInches As Single
      Get
        Return twipsToInches(y)
      End Get
    End Property

    Public ReadOnly Property heightInches As Single
      Get
        Return twipsToInches(height)
      End Get
    End Property

    Public ReadOnly Property widthInches As Single
      Get
        Return twipsToInches(width)
      End Get
    End Property


  End Class
  Public Class LayoutItem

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
    Public x As Integer
    Public y As Integer
    Public height As Integer
    Public width As Integer
    Public text As String = ""
    Public foreColor As Long
    Public fontFamily As String = ""
    Public fontSize As Short
    Public fontItalic As Boolean
    Public fontBold As Boolean
    Public fontUnderline As Boolean
    Public textAlign As String = ""
    Public lineColor As Long
    Public lineStyle As String = ""
    Public lineWeight As Short
    ''' <summary>
    ''' Endpoint coordinates, kept apart from x/y/width/height and converted to inches the same way
    ''' by the properties below.
    ''' </summary>
    Public x1 As Integer
    Public y1 As Integer
    Public x2 As Integer
    Public y2 As Integer
    Public cornerRadius As Integer
    Public shapeType As String = ""
    Public imageAlignment As String = ""
    Public imageMode As String = ""
    Public dataField As String = ""
    ''' <summary>
    ''' Filled from a delimited string by loadConfigData.
    ''' </summary>
    Public configData As ASObject
    Public wordWrap As Boolean
    Public canGrow As Boolean
    Public canShrink As Boolean
    Public imageData As Byte()
    Public dataType As String = ""
    Public decimalPlaces As Short
    Public showCurrencySymbol As Boolean
    Public url As String = ""

    'Readonly properties that convert the measurements in twips to inches
    Public ReadOnly Property xInches As Single
      Get
        Return twipsToInches(x)
      End Get
    End Property

    Public ReadOnly Property yInches As Single
      Get
        Return twipsToInches(y)
      End Get
    End Property

    Public ReadOnly Property heightInches As Single
      Get
        Return twipsToInches(height)
      End Get
    End Property

    Public ReadOnly Property widthInches As Single
      Get
        Return twipsToInches(width)
      End Get
    End Property

    Public ReadOnly Property x1Inches As Single
      Get
        Return twipsToInches(x1)
      End Get
    End Property

    Public ReadOnly Property y1Inches As Single
      Get
        Return twipsToInches(y1)
      End Get
    End Property

    Public ReadOnly Property x2Inches As Single
      Get
        Return twipsToInches(x2)
      End Get
    End Property

    Public ReadOnly Property y2Inches As Single
      Get
        Return twipsToInches(y2)
      End Get
    End Property


  End Class
  Public Class ReportDesignerUtils

    ''' <summary>
    ''' Same value as intToColor's default transparentColor.
    ''' </summary>
    Public Const TRANSPARENT_VALUE As Integer = -1

    Public Shared Function twipsToInches(twips As Integer) As Single
      ' VB "/" divides as floating point, so fractions survive before narrowing to Single: 720
      ' twips gives 0.5 inch, 0 gives 0.
      Return twips / 1440
    End Function

    Public Shared Function intToColor(value As Integer, Optional ByVal transparentColor As Integer = -1, Optional ByVal alpha As Integer = 255) As Color
      ' transparentColor marks a transparent colour; its default of -1 is the same value as TRANSPARENT_VALUE.
      If value = transparentColor Then
        Return Color.Transparent
      Else
        ' The inner FromArgb reads value as packed ARGB, and the outer call replaces its alpha, so
        ' &HFF0000 comes back as opaque red even though its own alpha byte is 0; an alpha outside
        ' 0 to 255 makes FromArgb throw.
        Return Color.FromArgb(alpha, Color.FromArgb(value))
      End If
    End Function

    Public Shared Function loadConfigData(value As String) As ASObject
      Dim config As New ASObject
      Dim obj As New GALTEVIO.Framework.Utilities

      ' An empty input gives back an empty ASObject rather than Nothing.
      If obj.OverrideBlank(value).Length = 0 Then
        Return config
      End If

      ' Input is a "*"-separated list of "key|value" pairs, e.g. "visible|true*format|0.00".
      Dim sectionArray As String() = value.Split("*"c)
      For x As Integer = 0 To sectionArray.Length - 1
        Dim itemArray As String() = obj.OverrideBlank(sectionArray(x)).Split("|"c)
        ' Only pieces that split into exactly two parts are stored; a piece with no "|" or with
        ' more than one is skipped silently. A repeated key is written again, so the later pair
        ' replaces the earlier one.
        If itemArray.Length = 2 Then
          ' The match ignores case, so "True" and "FALSE" also take this branch; Or evaluates both
          ' calls even when the first is true.
          If obj.OverrideBlank(itemArray(1)).ToLower = "true" Or obj.OverrideBlank(itemArray(1)).ToLower = "false" Then
            config(itemArray(0)) = obj.OverrideBlank(itemArray(1), False, "")
          Else
            ' Any other value is stored as the raw string, so "0.00" stays text and is not
            ' converted to a number.
            config(itemArray(0)) = itemArray(1)
          End If
        End If
      Next

      Return config
    End Function

  End Class

End Namespace
