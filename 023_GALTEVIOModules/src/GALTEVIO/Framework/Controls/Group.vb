' Describes one grouping level for a data list: the field to group by, the value currently being
' grouped, CSS classes and heights for header, footer and separator rows, a subtotal table and
' three templates. Each property reads or writes one field with no checks, so state that changes
' during use, such as CurrentGroupValue, PrintedHeader and SubTotals, is left to the caller to set
' and reset. The templates are tied by attribute to GroupTemplate, GroupFooterTemplate and
' GroupSeparatorTemplate, and the last two expose their own SubTotals tables.
Option Strict On

Imports GALTEVIO.Modules
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI

Namespace Global.GALTEVIO.Framework.Controls
Public Class Group

#Region " Constructor "
    Public Sub New()

    End Sub
#End Region

#Region " Public Properties "
    Public Property GroupByField() As String
        Get
            Return msGroupByField
        End Get
        Set(ByVal Value As String)
            msGroupByField = Value
        End Set
    End Property


    ''' <summary>
    ''' Typed as Object so a value of any column type fits; it starts as an empty string, not
    ''' Nothing.
    ''' </summary>
    Public Property CurrentGroupValue() As Object
        Get
            Return moCurrentGroupValue
        End Get
        Set(ByVal Value As Object)
            moCurrentGroupValue = Value
        End Set
    End Property

    Public Property ShowTotals() As Boolean
        Get
            Return mbShowTotals
        End Get
        Set(ByVal Value As Boolean)
            mbShowTotals = Value
        End Set
    End Property

    Public Property HeaderCSS() As String
        Get
            Return msHeaderCSS
        End Get
        Set(ByVal Value As String)
            msHeaderCSS = Value
        End Set
    End Property

    Public Property FooterCSS() As String
        Get
            Return msFooterCSS
        End Get
        Set(ByVal Value As String)
            msFooterCSS = Value
        End Set
    End Property

    Public Property SeparatorCSS() As String
        Get
            Return msSeparatorCSS
        End Get
        Set(ByVal Value As String)
            msSeparatorCSS = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new empty Hashtable, but the setter accepts Nothing and, unlike the template
    ''' classes' SubTotals, the getter does not recreate the table, so it can then return Nothing.
    ''' </summary>
    Public Property SubTotals() As Hashtable
        Get
            Return mhtSubTotals
        End Get
        Set(ByVal value As Hashtable)
            mhtSubTotals = value
        End Set
    End Property

    Public Property CustomTemplate() As Boolean
        Get
            Return mbCustomTemplate
        End Get
        Set(ByVal Value As Boolean)
            mbCustomTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' A flag only; nothing in the class sets it, so it stays False until a caller changes it.
    ''' </summary>
    Public Property PrintedHeader() As Boolean
        Get
            Return mbPrintedHeader
        End Get
        Set(ByVal Value As Boolean)
            mbPrintedHeader = Value
        End Set
    End Property

    ''' <summary>
    ''' The TemplateContainer attribute makes the page parser type Container inside this template as
    ''' GroupTemplate, giving binding expressions its DataText and DataRow.
    ''' </summary>
    <TemplateContainer(GetType(GroupTemplate))> _
    Public Property HeaderTemplate() As ITemplate
        Get
            Return moHeaderTemplate
        End Get
        Set(ByVal Value As ITemplate)
            moHeaderTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' Footer content binds against GroupFooterTemplate, which adds a SubTotals table to DataText
    ''' and DataRow.
    ''' </summary>
    <TemplateContainer(GetType(GroupFooterTemplate))> _
    Public Property FooterTemplate() As ITemplate
        Get
            Return moFooterTemplate
        End Get
        Set(ByVal Value As ITemplate)
            moFooterTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' Separator content binds against GroupSeparatorTemplate, which also exposes SubTotals and
    ''' DataRow.
    ''' </summary>
    <TemplateContainer(GetType(GroupSeparatorTemplate))> _
    Public Property SeparatorTemplate() As ITemplate
        Get
            Return moSeparatorTemplate
        End Get
        Set(ByVal Value As ITemplate)
            moSeparatorTemplate = Value
        End Set
    End Property

    Public Property HeaderHeight() As String
        Get
            Return msHeaderHeight
        End Get
        Set(ByVal Value As String)
            msHeaderHeight = Value
        End Set
    End Property

    Public Property FooterHeight() As String
        Get
            Return msFooterHeight
        End Get
        Set(ByVal Value As String)
            msFooterHeight = Value
        End Set
    End Property

    Public Property SubTotalText() As String
        Get
            Return msSubTotalText
        End Get
        Set(ByVal Value As String)
            msSubTotalText = Value
        End Set
    End Property
#End Region

#Region " Private Members "
    Private msGroupByField As String = ""
    Private moCurrentGroupValue As Object = ""
    Private mbShowTotals As Boolean = False
    ''' <summary>
    ''' Header, footer and separator CSS classes each have a preset name, so a caller need not set
    ''' them; the separator name is spelled as it stands.
    ''' </summary>
    Private msHeaderCSS As String = "listgroupheader"
    Private msFooterCSS As String = "listgroupfooter"
    Private msSeparatorCSS As String = "listseperator"
    Private moHeaderTemplate As ITemplate
    Private moFooterTemplate As ITemplate
    Private moSeparatorTemplate As ITemplate
    Private mhtSubTotals As New Hashtable
    Private mbCustomTemplate As Boolean = False
    Private mbPrintedHeader As Boolean = False
    ''' <summary>
    ''' Heights are stored as text, both "20" by default.
    ''' </summary>
    Private msHeaderHeight As String = "20"
    Private msFooterHeight As String = "20"
    Private msSubTotalText As String = ""
#End Region

End Class
End Namespace
