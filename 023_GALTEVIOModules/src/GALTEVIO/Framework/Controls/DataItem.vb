' Holds the settings for one column of a data list as a plain property bag. Each public property
' reads and writes one private field with no validation, conversion or side effects, so whatever a
' caller assigns is returned unchanged. The defaults set in the field initializers are the only
' logic here, and a consumer that never sets a property sees those values. Text, link, checkbox,
' text box, subtotal and header-group settings all sit side by side on the same instance, and
' nothing here stops several of them from being set together.
Option Strict On

Imports GALTEVIO.Modules
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Global.GALTEVIO.Framework.Controls
''' <summary>
''' Has no base class, so it is not a control and keeps no view state; a value set on it lasts only
''' as long as the instance does.
''' </summary>
Public Class DataItem

#Region " Constructor "
    ''' <summary>
    ''' Empty constructor; every starting value comes from the field initializers below, so a new
    ''' instance is usable without further setup.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

#Region " Column "

#Region " Public properties "
    Public Property HrefCSS() As String
        Get
            Return msHrefCSS
        End Get
        Set(ByVal Value As String)
            msHrefCSS = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True unless changed, because its field starts as True, unlike every other Boolean
    ''' setting here, which starts as False.
    ''' </summary>
    Public Property EncryptQS() As Boolean
        Get
            Return mbEncryptQS
        End Get
        Set(ByVal Value As Boolean)
            mbEncryptQS = Value
        End Set
    End Property

    Public Property NoWrap() As Boolean
        Get
            Return mbNoWrap
        End Get
        Set(ByVal Value As Boolean)
            mbNoWrap = Value
        End Set
    End Property

    Public Property CSSSuffix() As String
        Get
            Return msCSSSufix
        End Get
        Set(ByVal Value As String)
            msCSSSufix = Value
        End Set
    End Property

    Public Property ItemID() As String
        Get
            Return msItemID
        End Get
        Set(ByVal Value As String)
            msItemID = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds raw attribute text exactly as given; nothing here encodes or checks it, so a caller
    ''' replacing it must supply complete, well-formed text.
    ''' </summary>
    Public Property TextBoxEvents() As String
        Get
            Return msTextBoxEvents
        End Get
        Set(ByVal Value As String)
            msTextBoxEvents = Value
        End Set
    End Property

    Public Property TextBoxClass() As String
        Get
            Return msTextBoxClass
        End Get
        Set(ByVal Value As String)
            msTextBoxClass = Value
        End Set
    End Property

    Public Property TextBox() As String
        Get
            Return msTextBox
        End Get
        Set(ByVal Value As String)
            msTextBox = Value
        End Set
    End Property

    ''' <summary>
    ''' Int16 under Option Strict On, so an Integer value must be converted explicitly, and nothing
    ''' above 32767 can be stored; the default is 12.
    ''' </summary>
    Public Property TextBoxSize() As Int16
        Get
            Return miTextBoxSize
        End Get
        Set(ByVal Value As Int16)
            miTextBoxSize = Value
        End Set
    End Property

    ' Properties for rounding decimal values
    Public Property RoundValues() As Boolean
        Get
            Return mbRoundValues
        End Get
        Set(ByVal Value As Boolean)
            mbRoundValues = Value
        End Set
    End Property


    ''' <summary>
    ''' Kept separately from DecimalPlaces; both start at 2, and changing one does not change the
    ''' other.
    ''' </summary>
    Public Property RoundValuesTo() As Int16
        Get
            Return mlRoundValuesTo
        End Get
        Set(ByVal Value As Int16)
            mlRoundValuesTo = Value
        End Set
    End Property


    Public Property HeaderGroupText() As String
        Get
            Return msHeaderGroupText
        End Get
        Set(ByVal Value As String)
            msHeaderGroupText = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1; the setter stores zero or negative numbers as they are.
    ''' </summary>
    Public Property HeaderGroupColSpan() As Int16
        Get
            Return mlHeaderGroupColspan
        End Get
        Set(ByVal Value As Int16)
            mlHeaderGroupColspan = Value
        End Set
    End Property

    Public Property DataField() As String
        Get
            Return msDataField
        End Get
        Set(ByVal Value As String)
            msDataField = Value
        End Set
    End Property

    Public Property HeaderText() As String
        Get
            Return msHeaderText
        End Get
        Set(ByVal Value As String)
            msHeaderText = Value
        End Set
    End Property

    Public Property HeaderURL() As String
        Get
            Return msHeaderURL
        End Get
        Set(ByVal Value As String)
            msHeaderURL = Value
        End Set
    End Property

    Public Property Align() As String
        Get
            Return msAlign
        End Get
        Set(ByVal Value As String)
            msAlign = Value
        End Set
    End Property


    Public Property FormatString() As String
        Get
            Return msFormatString
        End Get
        Set(ByVal Value As String)
            msFormatString = Value

        End Set
    End Property

    Public Property TargetFrame() As String
        Get
            Return msTargetFrame
        End Get
        Set(ByVal Value As String)
            msTargetFrame = Value

        End Set
    End Property

    Public Property TargetURL() As String
        Get
            Return msTargetURL
        End Get
        Set(ByVal Value As String)
            msTargetURL = Value

        End Set
    End Property


    ''' <summary>
    ''' Held as one string, as is QueryStringVals; the class neither splits them nor checks that
    ''' they line up.
    ''' </summary>
    Public Property QueryStringIDs() As String
        Get
            Return msQueryStringIDs
        End Get
        Set(ByVal Value As String)
            msQueryStringIDs = Value
        End Set
    End Property

    Public Property QueryStringVals() As String
        Get
            Return msQueryStringVals
        End Get
        Set(ByVal Value As String)
            msQueryStringVals = Value
        End Set
    End Property

    Public Property JavaScriptLink() As String
        Get
            Return msJavaScriptLink
        End Get
        Set(ByVal Value As String)
            msJavaScriptLink = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text, not as a Unit; Width starts empty while Height starts as "20".
    ''' </summary>
    Public Property Width() As String
        Get
            Return msWidth
        End Get
        Set(ByVal Value As String)
            msWidth = Value
        End Set
    End Property

    Public Property Height() As String
        Get
            Return msHeight
        End Get
        Set(ByVal Value As String)
            msHeight = Value
        End Set
    End Property

    Public Property ShowSubTotal() As Boolean
        Get
            Return mbShowSubTotal
        End Get
        Set(ByVal Value As Boolean)
            mbShowSubTotal = Value
        End Set
    End Property

    ''' <summary>
    ''' Separate from ShowSubTotal; both start as False, and setting one leaves the other as it was.
    ''' </summary>
    Public Property ShowSubTotalText() As Boolean
        Get
            Return mbShowSubtotalText
        End Get
        Set(ByVal Value As Boolean)
            mbShowSubtotalText = Value
        End Set
    End Property

    Public Property HideColumn() As Boolean
        Get
            Return mbHideColumn
        End Get
        Set(ByVal Value As Boolean)
            mbHideColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' Only a flag; the texts kept beside it are TrueString and FalseString, which default to "Yes"
    ''' and "No".
    ''' </summary>
    Public Property BoolCondition() As Boolean
        Get
            Return mbBoolCondition
        End Get
        Set(ByVal Value As Boolean)
            mbBoolCondition = Value
        End Set
    End Property

    Public Property TrueString() As String
        Get
            Return msTrueString
        End Get
        Set(ByVal Value As String)
            msTrueString = Value
        End Set
    End Property

    Public Property FalseString() As String
        Get
            Return msFalseString
        End Get
        Set(ByVal Value As String)
            msFalseString = Value
        End Set
    End Property

    Public Property DisplayText() As String
        Get
            Return msDisplayText
        End Get
        Set(ByVal Value As String)
            msDisplayText = Value
        End Set
    End Property

    Public Property Image() As String
        Get
            Return msImage
        End Get
        Set(ByVal Value As String)
            msImage = Value
        End Set
    End Property

    Public Property AltText() As String
        Get
            Return msAltText
        End Get
        Set(ByVal Value As String)
            msAltText = Value
        End Set
    End Property

    ''' <summary>
    ''' The TemplateContainer attribute tells the ASP.NET page parser that content in this template
    ''' runs inside an ItemTemplate control, so a binding expression's Container is typed as that
    ''' class and can reach its DataText and DataRow. The field behind it starts as Nothing, so a
    ''' caller has to check before instantiating it.
    ''' </summary>
    <TemplateContainer(GetType(ItemTemplate))> _
    Public Property ItemTemplate() As ITemplate
        Get
            Return moItemTemplate
        End Get
        Set(ByVal Value As ITemplate)
            moItemTemplate = Value
        End Set
    End Property

    Public Property CSS() As String
        Get
            Return msCSS
        End Get
        Set(ByVal Value As String)
            msCSS = Value
        End Set
    End Property

    ''' <summary>
    ''' Neither SubTotal nor GrandTotal is reset anywhere in this class; both start at 0, and an
    ''' instance reused for a second pass keeps the totals left by the first unless a caller sets
    ''' them back.
    ''' </summary>
    Public Property SubTotal() As Double
        Get
            Return mdSubTotal
        End Get
        Set(ByVal Value As Double)
            mdSubTotal = Value
        End Set
    End Property

    Public Property GrandTotal() As Double
        Get
            Return mdGrandTotal
        End Get
        Set(ByVal Value As Double)
            mdGrandTotal = Value
        End Set
    End Property

    Public Property VAlign() As String
        Get
            Return msVAlign
        End Get
        Set(ByVal Value As String)
            msVAlign = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the HTML entity for a non-breaking space, not to an empty string.
    ''' </summary>
    Public Property NullOverride() As String
        Get
            Return msNullOverride
        End Get
        Set(ByVal Value As String)
            msNullOverride = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 2; as an Int16 it also stores negative values without complaint.
    ''' </summary>
    Public Property DecimalPlaces() As Int16
        Get
            Return mlDecimalPlaces
        End Get
        Set(ByVal Value As Int16)
            mlDecimalPlaces = Value
        End Set
    End Property

    Public Property CheckBox() As String
        Get
            Return msCheckBox
        End Get
        Set(ByVal Value As String)
            msCheckBox = Value
        End Set
    End Property

    Public Property CheckBoxPrefix() As String
        Get
            Return msCheckBoxPrefix
        End Get
        Set(ByVal Value As String)
            msCheckBoxPrefix = Value
        End Set
    End Property

    Public Property CheckBoxHeaderID() As String
        Get
            Return msCheckBoxHeaderID
        End Get
        Set(ByVal Value As String)
            msCheckBoxHeaderID = Value
        End Set
    End Property
#End Region

#Region " Private variables "
    ''' <summary>
    ''' Most string fields start as "" rather than Nothing, so an unset value compares equal to an
    ''' empty string; a setter can still store Nothing.
    ''' </summary>
    Private msDataField As String = ""
    Private msHeaderText As String = ""
    Private msHeaderURL As String = ""
    Private msWidth As String = ""
    ''' <summary>
    ''' The one size field with a non-empty default.
    ''' </summary>
    Private msHeight As String = "20"
    Private msAlign As String = ""
    Private msFormatString As String = ""
    ''' <summary>
    ''' No initializer, so this starts as False, as does every Boolean field here except
    ''' mbEncryptQS.
    ''' </summary>
    Private mbShowSubTotal As Boolean
    Private msTargetFrame As String = ""
    Private msTargetURL As String = ""
    Private msQueryStringIDs As String = ""
    Private msQueryStringVals As String = ""
    Private msJavaScriptLink As String = ""
    Private msDisplayText As String = ""
    Private msImage As String = ""
    Private msAltText As String = ""
    ''' <summary>
    ''' Starts as Nothing; there is no default template.
    ''' </summary>
    Private moItemTemplate As ITemplate
    Private msCSS As String = ""
    Private mdSubTotal As Double = 0
    Private mdGrandTotal As Double = 0
    Private msVAlign As String = ""
    Private msNullOverride As String = "&nbsp;"
    Private mbShowSubtotalText As Boolean = False
    Private mbHideColumn As Boolean = False
    Private mbBoolCondition As Boolean = False
    Private msTrueString As String = "Yes"
    Private msFalseString As String = "No"
    Private mlDecimalPlaces As Int16 = 2
    Private msCheckBox As String = ""
    Private msCheckBoxPrefix As String = ""
    Private msCheckBoxHeaderID As String = ""
    Private msHeaderGroupText As String = ""
    ''' <summary>
    ''' Starts at 1 rather than 0.
    ''' </summary>
    Private mlHeaderGroupColspan As Int16 = 1
    Private msTextBox As String = ""
    Private miTextBoxSize As Int16 = 12
    Private mbRoundValues As Boolean = False
    Private mlRoundValuesTo As Int16 = 2
    'Property variables for text box
    Private msTextBoxClass As String = "textbox"
    ''' <summary>
    ''' Defaults to an inline attribute string that calls a script function named SetDirty on
    ''' change; the text is kept as written, with no encoding.
    ''' </summary>
    Private msTextBoxEvents As String = "onchange=SetDirty();"
    Private msItemID As String = ""
    Private msCSSSufix As String = ""
    Private mbNoWrap As Boolean = False
    Private mbEncryptQS As Boolean = True
    Private msHrefCSS As String = ""
#End Region

#End Region

End Class
End Namespace
