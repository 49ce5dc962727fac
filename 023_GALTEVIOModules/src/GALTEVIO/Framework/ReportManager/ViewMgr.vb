' Reads the report view definitions from Views.xml in the application's physical root and caches
' them in Application state. LoadViews keeps them as a DataTable under "Views", and LoadViewXML
' keeps the raw XML text under "ViewXML". The constructor calls LoadViews, so mDV is always set
' before LoadView filters a copy of it for one view key. Every instance shares the same cached
' table, so later instances never read the file again.
Option Strict Off

Imports GALTEVIO.Modules
Imports System.Linq
Imports System.Web
Imports System.Xml

Namespace Global.GALTEVIO.Framework.ReportManager
    Public Class ViewMgr
        Private d As DAL
        Private u As Utilities
        Private mlViewKey As Long
        ''' <summary>
        ''' Default view of the shared cached table, set by LoadViews; LoadView relies on it.
        ''' </summary>
        Private mDV As DataView


        ''' <summary>
        ''' Loading in the constructor is what makes LoadView usable straight away; this needs a
        ''' current HttpContext.
        ''' </summary>
        Public Sub New()
            d = New DAL()
            u = New Utilities()
            LoadViews()
        End Sub

        ''' <summary>
        ''' Only the first call in the application parses the file. Later calls get the cached
        ''' table, and every column is a String because Columns.Add(name) is called with no type.
        ''' </summary>
        Public Function LoadViews() As DataView
            Dim dt As New DataTable
            If System.Web.HttpContext.Current.Application("Views") Is Nothing Then
                Dim rootXML As New XmlDocument()
                rootXML.Load(u.EndsWith(System.Web.HttpContext.Current.Request.PhysicalApplicationPath, "\") & "Views.xml")
                Dim rootnode As XmlElement = rootXML.DocumentElement

                dt.TableName = "VIEWS"
                dt.Columns.Add("ViewKey")
                dt.Columns.Add("Name")
                dt.Columns.Add("Description")
                dt.Columns.Add("Entity")
                dt.Columns.Add("RootTable")
                dt.Columns.Add("CFKeyField")
                dt.Columns.Add("Entity2")
                dt.Columns.Add("RootTable2")
                dt.Columns.Add("RootTableCFKey2")
                dt.Columns.Add("CFKeyField2")
                dt.Columns.Add("CFLabel2")
                dt.Columns.Add("LongDescription")
                dt.Columns.Add("Type")
                dt.Columns.Add("Hidden")

                Dim lcounter As Integer
                Dim sViewKey As String
                Dim sName As String
                Dim sDescription As String
                Dim sEntity As String
                Dim sRootTable As String
                Dim sCustomField As String
                Dim sEntity2 As String
                Dim sRootTable2 As String
                Dim sCustomField2 As String
                Dim sCustomField2Label As String
                Dim sCustomField2Field As String
                Dim sLongDescription As String
                Dim sType As String
                Dim sHidden As String
                For lcounter = 0 To rootnode.ChildNodes.Count - 1
                    Dim node As XmlNode = rootnode.ChildNodes(lcounter)
                    If Not IsNothing(node) Then
                        Dim objNode As XmlNode
                        sViewKey = node.Name.ToString()
                        ' Mid(…, 2) drops the first character of the element name, so an element
                        ' named V12 gives ViewKey "12". XML element names can't begin with a
                        ' digit, which is why the key needs a leading letter.
                        sViewKey = Mid(sViewKey, 2)
                        sName = u.XMLGetAttrValue(node, "Name")
                        sDescription = u.XMLGetAttrValue(node, "Description")
                        sEntity = u.XMLGetAttrValue(node, "Entity")
                        sRootTable = u.XMLGetAttrValue(node, "RootTable")
                        sCustomField = u.XMLGetAttrValue(node, "CFKeyField")
                        sEntity2 = u.XMLGetAttrValue(node, "Entity2")
                        sRootTable2 = u.XMLGetAttrValue(node, "RootTable2")
                        sCustomField2 = u.XMLGetAttrValue(node, "RootTableCFKey2")
                        sCustomField2Field = u.XMLGetAttrValue(node, "CFKeyField2")
                        sCustomField2Label = u.XMLGetAttrValue(node, "CFLabel2")
                        sType = u.XMLGetAttrValue(node, "Type")
                        ' Hidden gets "0" as the fallback value passed to OverrideBlank when the
                        ' attribute is blank.
                        sHidden = u.OverrideBlank(u.XMLGetAttrValue(node, "Hidden"), "0", "")

                        ' LongDescription comes from a child element's text rather than an
                        ' attribute, and becomes "" when that element is absent.
                        objNode = node.SelectSingleNode("LongDescription")
                        If Not IsNothing(objNode) Then
                            sLongDescription = objNode.InnerText
                        Else
                            sLongDescription = ""
                        End If
                        objNode = Nothing

                        Dim dr As DataRow = dt.NewRow
                        dr.BeginEdit()
                        dr("ViewKey") = sViewKey
                        dr("Name") = sName
                        dr("Description") = sDescription
                        dr("Entity") = sEntity
                        dr("RootTable") = sRootTable
                        dr("CFKeyField") = sCustomField
                        dr("Entity2") = sEntity2
                        dr("RootTable2") = sRootTable2
                        dr("RootTableCFKey2") = sCustomField2
                        dr("CFLabel2") = sCustomField2Label
                        dr("CFKeyField2") = sCustomField2Field
                        dr("LongDescription") = sLongDescription
                        dr("Type") = sType
                        dr("Hidden") = sHidden
                        dr.EndEdit()
                        dt.Rows.Add(dr)
                    End If
                Next
                ' The table is stored under the Application lock so that other requests never see
                ' a half-written entry.
                System.Web.HttpContext.Current.Application.Lock()
                System.Web.HttpContext.Current.Application("Views") = dt
                System.Web.HttpContext.Current.Application.UnLock()
            Else
                ' This table is shared by every request, so mDV is its shared DefaultView; this is
                ' why LoadView filters a copy instead of mDV.
                dt = CType(System.Web.HttpContext.Current.Application("Views"), DataTable)
            End If

            mDV = dt.DefaultView
            Return mDV
        End Function

        ''' <summary>
        ''' Returns the root element of a fresh XmlDocument on every call, so callers can change the
        ''' DOM without touching the cache. Only the string is cached.
        ''' </summary>
        Public Function LoadViewXML() As XmlElement
            Dim rootXML As New XmlDocument()
            Dim xmlString As String

            If Not IsNothing(System.Web.HttpContext.Current.Application("ViewXML")) Then
                xmlString = CType(System.Web.HttpContext.Current.Application("ViewXML"), String)
                rootXML.LoadXml(xmlString)
            End If

            ' A missing cache entry and an empty string both cause the file to be read again and
            ' its OuterXml to be stored.
            If IsNothing(xmlString) Then
                rootXML.Load(u.EndsWith(System.Web.HttpContext.Current.Request.PhysicalApplicationPath, "\") & "Views.xml")
                System.Web.HttpContext.Current.Application.Lock()
                System.Web.HttpContext.Current.Application("ViewXML") = rootXML.OuterXml
                System.Web.HttpContext.Current.Application.UnLock()
            Else
                If xmlString.Length = 0 Then
                    rootXML.Load(u.EndsWith(System.Web.HttpContext.Current.Request.PhysicalApplicationPath, "\") & "Views.xml")
                    System.Web.HttpContext.Current.Application.Lock()
                    System.Web.HttpContext.Current.Application("ViewXML") = rootXML.OuterXml
                    System.Web.HttpContext.Current.Application.UnLock()
                End If
            End If

            Return rootXML.DocumentElement
        End Function

        ''' <summary>
        ''' Filters a copy so that the shared view's RowFilter is never changed. ViewKey 12 gives
        ''' the filter "ViewKey = 12" against the string column; the first match is returned, or
        ''' Nothing if there is none.
        ''' </summary>
        Public Function LoadView(ByVal ViewKey As Long) As DataRowView
            Dim dv As DataView = mDV.Table.Copy.DefaultView
            dv.RowFilter = "ViewKey = " & ViewKey
            If dv.Count > 0 Then
                Return dv(0)
            Else
                Return Nothing
            End If
        End Function
    End Class
End Namespace
