' Defines the objects a GL account report is sent to the client as: a report header, a tree of
' account rows and column definitions, each a Fluorine ASObject dictionary. Every property setter
' writes both a private field and a dictionary entry under a fixed key, so only values that a
' constructor or caller actually set are serialised, while getters read the field.
' GLAccountNode.CalcDiff walks the row tree bottom-up, deriving difference and percentage entries
' from amount or parent-total entries that callers must put into each node's dictionary
' beforehand.
Imports System.Web
Imports com.TheSilentGroup

Namespace Reports

    ''' <summary>
    ''' Represents the data structure for a GL Account Report
    ''' </summary>
    ''' <remarks>Holds the JSON structure of the GL Account Report which is returned to the client platform.</remarks>
    Public Class GLAccountReport
        Inherits Fluorine.ASObject

#Region "Class Variables"
        ''' <summary>
        ''' Defaults live only in the fields; the dictionary gets an entry only when the matching
        ''' setter runs.
        ''' </summary>
        Private _label As String = ""
        Private _glCompanyKeys As String = ""
        Private _officeKeys As String = ""
        Private _classKeys As String = ""
        ''' <summary>
        ''' Unlike the other key strings this starts as Nothing, not an empty string.
        ''' </summary>
        Private _departmentKeys As String
        Private _numColumns As Integer = 0
        Private _gridData As Array
        Private _columnDefinitions As ArrayList
#End Region

#Region "Properties"
        ''' <summary>
        ''' The getter reads only the field, so writing the label key straight through Item leaves
        ''' this property unchanged.
        ''' </summary>
        Public Property Label As String
            Get
                Return _label
            End Get
            Set(ByVal Value As String)
                Me.Item("label") = Value
                _label = Value
            End Set
        End Property

        Public Property GLCompanyKeys As String
            Get
                Return _glCompanyKeys
            End Get
            Set(ByVal Value As String)
                Me.Item("glCompanyKeys") = Value
                _glCompanyKeys = Value
            End Set
        End Property

        Public Property OfficeKeys As String
            Get
                Return _officeKeys
            End Get
            Set(ByVal Value As String)
                Me.Item("officeKeys") = Value
                _officeKeys = Value
            End Set
        End Property

        Public Property ClassKeys As String
            Get
                Return _classKeys
            End Get
            Set(ByVal Value As String)
                ' The dictionary key here is ClassKeys with a capital C, unlike the camel-case
                ' keys of the other properties; client code reads it under that name.
                Me.Item("ClassKeys") = Value
                _classKeys = Value
            End Set
        End Property

        Public Property DepartmentKeys As String
            Get
                Return _departmentKeys
            End Get
            Set(ByVal Value As String)
                Me.Item("departmentKeys") = Value
                _departmentKeys = Value
            End Set
        End Property

        Public Property NumColumns As Integer
            Get
                Return _numColumns
            End Get
            Set(ByVal Value As Integer)
                Me.Item("numColumns") = Value
                _numColumns = Value
            End Set
        End Property

        Public Property GridData As Array
            Get
                ' A fresh empty array is returned but not stored, so the field stays Nothing and
                ' no gridData entry is written.
                If _gridData Is Nothing Then Return New Object() {}
                Return _gridData
            End Get
            Set(ByVal Value As Array)
                Me.Item("gridData") = Value
                _gridData = Value
            End Set
        End Property

        Public Property ColumnDefinitions As ArrayList
            Get
                ' The empty ArrayList returned when none was set is not kept; items added to it
                ' are lost and no columnDefinitions entry is written.
                If _columnDefinitions Is Nothing Then Return New ArrayList
                Return _columnDefinitions
            End Get
            Set(ByVal Value As ArrayList)
                Me.Item("columnDefinitions") = Value
                _columnDefinitions = Value
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Represents the data structure for each level of a GL Account Dataset.
    ''' </summary>
    ''' <remarks>Holds the JSON structure of the GL Account Report which is returned to the client platform.
    ''' Creates the ASObject for the client.</remarks>
    Public Class GLAccountNode
        Inherits Fluorine.ASObject

#Region "Class Variables"
        ''' <summary>
        ''' Child rows in display order, mirrored into the dictionary as children whenever the child
        ''' methods change the list.
        ''' </summary>
        Private _children As ArrayList
        Private _glAccountKey As Integer = 0
        Private _label As String = ""
        Private _id As String = ""
        Private _bold As Boolean = False
        Private _category As Boolean = False
        Private _total As Boolean = False
        Private _active As Boolean = True
        Private _group As Integer
        Private _parent As Boolean = False
        Private _removeIfZero As Boolean = False
        Private _drillDownAID As String = ""
#End Region
        Private u As Utilities
        ''' <summary>
        ''' Leaves every property at its field default with no dictionary entries; callers set what
        ''' the client needs.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Overloads are told apart by parameter type order: (String, String, Boolean) sets an ID,
        ''' (String, Boolean, Boolean) a category flag, (Boolean, Boolean, String) a total flag.
        ''' </summary>
        Public Sub New(ByVal Label As String, ByVal ID As String, ByVal Bold As Boolean)
            Me.Label = Label
            Me.ID = ID
            Me.Bold = Bold
        End Sub

        ''' <summary>
        ''' With three arguments VB picks this overload over the one with an optional Group, which
        ''' behaves the same when Group is left at 0.
        ''' </summary>
        Public Sub New(ByVal Label As String, ByVal Bold As Boolean, ByVal Category As Boolean)
            Me.Label = Label
            Me.Bold = Bold
            Me.Category = Category
        End Sub

        Public Sub New(ByVal Total As Boolean, ByVal Bold As Boolean, ByVal Label As String)
            Me.Label = Label
            Me.Bold = Bold
            Me.Total = Total
        End Sub

        Public Sub New(ByVal Total As Boolean, ByVal Bold As Boolean, ByVal Label As String, ByVal ID As String)
            Me.Label = Label
            Me.Bold = Bold
            Me.Total = Total
            Me.ID = ID
        End Sub

        ''' <summary>
        ''' Group is applied only when above zero, the same check the Group setter makes.
        ''' </summary>
        Public Sub New(ByVal Label As String, ByVal Bold As Boolean, ByVal Category As Boolean, Optional ByVal Group As Integer = 0)
            Me.Label = Label
            Me.Category = Category
            Me.Bold = Bold
            If Group > 0 Then Me.Group = Group
        End Sub

        Public Sub New(ByVal Label As String, ByVal ID As String, ByVal Bold As Boolean, ByVal Category As Boolean, Optional ByVal Group As Integer = 0)
            Me.Label = Label
            Me.ID = ID
            Me.Category = Category
            Me.Bold = Bold
            If Group > 0 Then Me.Group = Group
        End Sub

        ''' <summary>
        ''' Runs on children first, recursively, so a total child's diff exists before it is copied
        ''' upward. A Parent node then derives its difference from parentTotal entries, a
        ''' non-category row from amount entries, and a category that is not a Parent gets only the
        ''' categoryDiff copies. Entries are written with Add, which throws if the key exists, so
        ''' each node can go through CalcDiff once per budgetYTD setting.
        ''' </summary>
        Public Sub CalcDiff(Optional ByVal reverse As Boolean = False, Optional ByVal hideSub As Boolean = False, Optional ByVal sumSubTotals As Boolean = False, Optional ByVal budgetYTD As Boolean = False)
            If u Is Nothing Then u = New Utilities
            ' With budgetYTD every key gets a 2 suffix, such as diff2, diffPct2, parentDiff2 and
            ' categoryDiff2, so period and YTD results sit side by side.
            Dim yearSuffix As String = IIf(budgetYTD, "2", "")
            For Each node In children
                node.CalcDiff(reverse, hideSub, sumSubTotals, budgetYTD)
                ' If several children are totals, the last one's values remain, since each
                ' overwrites the categoryDiff keys.
                If node.Total Then
                    ' When a child is a total row, its diff and diffPct are copied into this
                    ' node's categoryDiff keys.
                    If Not Me.ContainsKey("categoryDiff" & yearSuffix) Then Me.Add("categoryDiff" & yearSuffix, node.Item("diff" & yearSuffix)) Else Me.Item("categoryDiff" & yearSuffix) = node.Item("diff" & yearSuffix)
                    If Not Me.ContainsKey("categoryDiffPct" & yearSuffix) Then Me.Add("categoryDiffPct" & yearSuffix, node.Item("diffPct" & yearSuffix)) Else Me.Item("categoryDiffPct" & yearSuffix) = node.Item("diffPct" & yearSuffix)
                End If
            Next
            ' Parent is checked first, so a node flagged both Parent and Category computes from
            ' its parentTotal entries.
            If Me.Parent Then
                Dim amt1 As Double
                Dim amt2 As Double
                ' The budget YTD comparison always takes parentTotal3 against parentTotal4 and
                ' ignores reverse.
                If budgetYTD Then
                    amt1 = u.OverrideBlank(Me.Item("parentTotal3"), 0.0, "", 2)
                    amt2 = u.OverrideBlank(Me.Item("parentTotal4"), 0.0, "", 2)
                Else
                    If reverse Then
                        amt1 = u.OverrideBlank(Me.Item("parentTotal2"), 0.0, "", 2)
                        amt2 = u.OverrideBlank(Me.Item("parentTotal1"), 0.0, "", 2)
                    Else
                        amt1 = u.OverrideBlank(Me.Item("parentTotal1"), 0.0, "", 2)
                        amt2 = u.OverrideBlank(Me.Item("parentTotal2"), 0.0, "", 2)
                    End If
                End If
                ' hideSub puts the parent's own difference in diff and diffPct; otherwise it goes
                ' into the parentDiff keys, and sumSubTotals then also copies it into diff and
                ' diffPct.
                If hideSub Then
                    Me.Add("diff" & yearSuffix, amt1 - amt2)
                    Me.Add("diffPct" & yearSuffix, u.SafeDiv(Me.Item("diff" & yearSuffix), amt2, 0.0) * 100)
                Else
                    Me.Add("parentDiff" & yearSuffix, amt1 - amt2)
                    Me.Add("parentDiffPct" & yearSuffix, u.SafeDiv(Me.Item("parentDiff" & yearSuffix), amt2, 0.0) * 100)
                    ' Item assignment is used here, not Add, so an existing diff entry is replaced
                    ' instead of raising.
                    If sumSubTotals Then Me.Item("diff" & yearSuffix) = Me.Item("parentDiff" & yearSuffix)
                    If sumSubTotals Then Me.Item("diffPct" & yearSuffix) = Me.Item("parentDiffPct" & yearSuffix)
                End If
            ElseIf Not Me.Category Then
                Dim amt1 As Double
                Dim amt2 As Double
                ' Same operand choice as for parents, but reading amount1 to amount4.
                If budgetYTD Then
                    amt1 = u.OverrideBlank(Me.Item("amount3"), 0.0, "", 2)
                    amt2 = u.OverrideBlank(Me.Item("amount4"), 0.0, "", 2)
                Else
                    ' If amt1 and amt2 come out as 120 and 100 the diff is 20; with reverse the
                    ' two entries swap, giving 100 and 120 and a diff of -20, and the other amount
                    ' becomes SafeDiv's second argument.
                    If reverse Then
                        amt1 = u.OverrideBlank(Me.Item("amount2"), 0.0, "", 2)
                        amt2 = u.OverrideBlank(Me.Item("amount1"), 0.0, "", 2)
                    Else
                        amt1 = u.OverrideBlank(Me.Item("amount1"), 0.0, "", 2)
                        amt2 = u.OverrideBlank(Me.Item("amount2"), 0.0, "", 2)
                    End If
                End If
                Me.Add("diff" & yearSuffix, amt1 - amt2)
                Me.Add("diffPct" & yearSuffix, u.SafeDiv(Me.Item("diff" & yearSuffix), amt2, 0.0) * 100)
            End If
        End Sub
#Region "Children Functions"
        ''' <summary>
        ''' Keeps a total row last: if the current last child is a total, the new node goes just
        ''' before it. For example children A, Total plus B gives A, B, Total; with no children or a
        ''' non-total last child the node is appended. Returns the same node.
        ''' </summary>
        Public Function AddChild(ByRef Node As GLAccountNode) As GLAccountNode
            If _children Is Nothing Then _children = New ArrayList
            If _children.Count > 0 Then
                Dim lastNode As GLAccountNode = _children(_children.Count - 1)
                If lastNode.Total Then
                    _children.Insert(_children.Count - 1, Node)
                Else
                    _children.Add(Node)
                End If
            Else
                _children.Add(Node)
            End If
            ' Reassigns the dictionary entry so the serialised children match the list.
            Me.Item("children") = _children
            Return Node
        End Function

        ''' <summary>
        ''' Appends a new empty node without the total-row check, so it can land after a total row;
        ''' the caller fills in the returned node.
        ''' </summary>
        Public Function AddChild() As GLAccountNode
            Dim tmpNode As New GLAccountNode
            If _children Is Nothing Then _children = New ArrayList
            _children.Add(tmpNode)
            Me.Item("children") = _children
            Return tmpNode
        End Function

        ''' <summary>
        ''' Needs the list to exist already, created by AddChild or the children getter; a node not
        ''' in the list is left alone by ArrayList.Remove.
        ''' </summary>
        Public Sub RemoveChild(ByRef Node As GLAccountNode)
            _children.Remove(Node)
            Me.Item("children") = _children
        End Sub

        ''' <summary>
        ''' Clears the list and sets the dictionary entry to Nothing rather than removing the key.
        ''' </summary>
        Public Sub RemoveAllChildren()
            _children = Nothing
            Me.Item("children") = Nothing
        End Sub

        ''' <summary>
        ''' Returns a new typed array copied from the list, so changing the array does not change
        ''' the children; on first use it creates an empty list without touching the dictionary.
        ''' </summary>
        Public ReadOnly Property children As GLAccountNode()
            Get
                If _children Is Nothing Then _children = New ArrayList
                Return _children.ToArray(GetType(GLAccountNode))
            End Get
        End Property

#End Region


#Region "Dataset Properties "
        Public Property Label As String
            Get
                Return _label
            End Get
            Set(ByVal Value As String)
                Me.Item("label") = Value
                _label = Value
            End Set
        End Property

        Public Property ID As String
            Get
                Return _id
            End Get
            Set(ByVal Value As String)
                Me.Item("id") = Value
                _id = Value
            End Set
        End Property

        Public Property Bold() As Boolean
            Get
                Return _bold
            End Get
            Set(ByVal Value As Boolean)
                Me.Item("bold") = Value
                _bold = Value
            End Set
        End Property

        Public Property Category As Boolean
            Get
                Return _category
            End Get
            Set(ByVal Value As Boolean)
                Me.Item("category") = Value
                _category = Value
            End Set
        End Property

        Public Property Total As Boolean
            Get
                Return _total
            End Get
            Set(ByVal Value As Boolean)
                Me.Item("total") = Value
                _total = Value
            End Set
        End Property

        Public Property Active As Boolean
            Get
                Return _active
            End Get
            Set(ByVal Value As Boolean)
                Me.Item("active") = Value
                _active = Value
            End Set
        End Property

        Public Property Group As Integer
            Get
                Return _group
            End Get
            Set(ByVal Value As Integer)
                ' Zero or negative values are ignored, so a group once set cannot be cleared
                ' through this setter.
                If Value > 0 Then
                    Me.Item("group") = Value
                    _group = Value
                End If
            End Set
        End Property

        Public Property Parent As Boolean
            Get
                Return _parent
            End Get
            Set(ByVal Value As Boolean)
                Me.Item("parent") = Value
                _parent = Value
            End Set
        End Property

        Public Property RemoveIfZero As Boolean
            Get
                Return _removeIfZero
            End Get
            Set(value As Boolean)
                ' The dictionary key keeps the leading underscore, _removeIfZero, unlike the other
                ' keys.
                Me.Item("_removeIfZero") = value
                _removeIfZero = value
            End Set
        End Property


        ''' <summary>
        ''' Exposed as Long but stored in an Integer field, so a value outside Integer range raises
        ''' OverflowException on the field assignment after the dictionary entry has already been
        ''' written.
        ''' </summary>
        Public Property GLAccountKey As Long
            Get
                Return _glAccountKey
            End Get
            Set(ByVal Value As Long)
                Me.Item("glAccountKey") = Value
                _glAccountKey = Value
            End Set
        End Property


        Public Property DrillDownAID As String
            Get
                Return _drillDownAID
            End Get
            Set(ByVal Value As String)
                Me.Item("drillDownAID") = Value
                _drillDownAID = Value
            End Set
        End Property

#End Region

    End Class

#Region "Column Definition Class"
    ''' <summary>
    ''' Every constructor except the parameterless one sets TotalOperation, so those objects always
    ''' carry an operation entry.
    ''' </summary>
    Public Class ColumnDefinition
        Inherits Fluorine.ASObject

#Region "Class Variables"
        Private _id As String = ""
        Private _label As String = ""
        Private _field As String = ""
        Private _order As Integer = 0
        Private _format As String = ""
        Private _width As Integer = 0
        Private _totalOperation As GroupTotalOperation = GroupTotalOperation.NONE
        Private _groupHeading As String = ""
        Private _isClickable As Boolean = False
        Private _glCompanyKey As Long
        Private _officeKey As Long
        Private _classKey As Long
        Private _departmentKey As Long
        ''' <summary>
        ''' Nothing for a Date gives the type's default value, not a null reference, and there is no
        ''' dictionary entry until the setter runs.
        ''' </summary>
        Private _startDate As Date = Nothing
        Private _endDate As Date = Nothing
#End Region

#Region "Properties"
        Public Property ID As String
            Get
                Return _id
            End Get
            Set(ByVal Value As String)
                Me.Item("id") = Value
                _id = Value
            End Set
        End Property

        Public Property Label As String
            Get
                Return _label
            End Get
            Set(ByVal Value As String)
                Me.Item("label") = Value
                _label = Value
            End Set
        End Property

        Public Property Field As String
            Get
                Return _field
            End Get
            Set(ByVal Value As String)
                Me.Item("field") = Value
                _field = Value
            End Set
        End Property

        Public Property Order As Integer
            Get
                Return _order
            End Get
            Set(ByVal Value As Integer)
                Me.Item("order") = Value
                _order = Value
            End Set
        End Property

        Public Property Format As String
            Get
                Return _format
            End Get
            Set(ByVal Value As String)
                Me.Item("format") = Value
                _format = Value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(ByVal Value As Integer)
                Me.Item("width") = Value
                _width = Value
            End Set
        End Property

        Public Property TotalOperation As GroupTotalOperation
            Get
                Return _totalOperation
            End Get
            Set(ByVal Value As GroupTotalOperation)
                ' Serialised under the key operation, holding the enum value itself.
                Me.Item("operation") = Value
                _totalOperation = Value
            End Set
        End Property

        Property GroupHeading() As String
            Get
                Return _groupHeading
            End Get
            Set(ByVal Value As String)
                Me.Item("groupHeading") = Value
                _groupHeading = Value
            End Set
        End Property

        Public Property IsClickable() As Boolean
            Get
                Return _isClickable
            End Get
            Set(ByVal Value As Boolean)
                Me.Item("isClickable") = Value
                _isClickable = Value
            End Set
        End Property

        Public Property GLCompanyKey As Long
            Get
                Return _glCompanyKey
            End Get
            Set(ByVal Value As Long)
                Me.Item("glCompanyKey") = Value
                _glCompanyKey = Value
            End Set
        End Property

        Public Property OfficeKey As Long
            Get
                Return _officeKey
            End Get
            Set(ByVal Value As Long)
                Me.Item("officeKey") = Value
                _officeKey = Value
            End Set
        End Property

        Public Property ClassKey As Long
            Get
                Return _classKey
            End Get
            Set(ByVal Value As Long)
                Me.Item("classKey") = Value
                _classKey = Value
            End Set
        End Property

        Public Property DepartmentKey As Long
            Get
                Return _departmentKey
            End Get
            Set(ByVal Value As Long)
                Me.Item("departmentKey") = Value
                _departmentKey = Value
            End Set
        End Property

        Public Property StartDate() As Date
            Get
                Return _startDate
            End Get
            Set(ByVal Value As Date)
                Me.Item("startDate") = Value
                _startDate = Value
            End Set
        End Property

        Public Property EndDate() As Date
            Get
                Return _endDate
            End Get
            Set(ByVal Value As Date)
                Me.Item("endDate") = Value
                _endDate = Value
            End Set
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates no dictionary entries at all, not even operation.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Overloads are told apart by parameter types and order: an Integer right after Field is
        ''' Order, a String there is Format, and a trailing Integer is Width.
        ''' </summary>
        Public Sub New(ByVal Label As String, ByVal Field As String)
            Me.Label = Label
            Me.Field = Field
            TotalOperation = GroupTotalOperation.NONE
        End Sub

        Public Sub New(ByVal Label As String, ByVal Field As String, ByVal Order As Integer)
            Me.Label = Label
            Me.Field = Field
            Me.Order = Order
            TotalOperation = GroupTotalOperation.NONE
        End Sub

        Public Sub New(ByVal Label As String, ByVal Field As String, ByVal Format As String, Optional ByVal TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            Me.Label = Label
            Me.Field = Field
            Me.Format = Format
            Me.TotalOperation = TotalOperation
        End Sub

        Public Sub New(ByVal Label As String, ByVal Field As String, ByVal Order As Integer, ByVal Format As String, Optional ByVal TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            Me.Label = Label
            Me.Field = Field
            Me.Order = Order
            Me.Format = Format
            Me.TotalOperation = TotalOperation
        End Sub

        Public Sub New(ByVal Label As String, ByVal Field As String, ByVal Format As String, ByVal Width As Integer, Optional ByVal TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            Me.Label = Label
            Me.Field = Field
            Me.Format = Format
            Me.Width = Width
            Me.TotalOperation = TotalOperation
        End Sub

        Public Sub New(ByVal Label As String, ByVal Field As String, ByVal Order As Integer, ByVal Width As Integer, Optional ByVal TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            Me.Label = Label
            Me.Field = Field
            Me.Order = Order
            Me.Width = Width
            Me.TotalOperation = TotalOperation
        End Sub

        Public Sub New(ByVal Label As String, ByVal Field As String, ByVal Order As Integer, ByVal Format As String, ByVal Width As Integer, Optional ByVal TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            Me.Label = Label
            Me.Field = Field
            Me.Order = Order
            Me.Format = Format
            Me.Width = Width
            Me.TotalOperation = TotalOperation
        End Sub
#End Region

        ''' <summary>
        ''' NONE is 0 and SUM is 1 by default numbering; NONE is also the default for every column.
        ''' </summary>
        Public Enum GroupTotalOperation
            NONE
            SUM
        End Enum

    End Class
#End Region
End Namespace
