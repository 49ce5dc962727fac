' Builds a tree of general-ledger report rows, where each node is a keyed object whose typed
' properties are copied into its own entries so the keyed view matches the property values once
' they are set. Every constructor gives the node a fresh key from GLProfitAndLoss.NextKey and
' reuses it as the node key. Children are held in a private list that is written back into the
' "children" entry after each change, and the reference-taking AddChild keeps a trailing total row
' last. CalcDiff walks the tree children first and stores column differences and percentages on
' each node. It reads parent totals, category totals or plain amounts depending on the node's
' flags.
Imports com.TheSilentGroup.Fluorine
Imports System.Collections

Namespace Reports.Framework

    ''' <summary>
    ''' Parent and Category mark subtotal rows that CalcDiff reads from parentTotal and
    ''' categoryTotal entries, Total marks a closing row that AddChild keeps last, and other nodes
    ''' are read from their amount entries.
    ''' </summary>
    Public Class GLAccountNode
        Inherits ASObject

        ''' <summary>
        ''' Left Nothing until first needed; the children getter and both AddChild overloads create
        ''' it on demand, including after RemoveAllChildren.
        ''' </summary>
        Private _children As ArrayList
        Private _glAccountKey As Long = 0
        Private _nodeKey As Long = 0
        ''' <summary>
        ''' These fields start with defaults, but the matching keyed entries do not exist until
        ''' their setter runs; for example _active is True on a new node, yet it has no "active"
        ''' entry.
        ''' </summary>
        Dim _label As String = ""
        Dim _id As String = ""
        Dim _bold As Boolean = False
        Dim _category As Boolean = False
        Dim _total As Boolean = False
        Dim _active As Boolean = True
        ''' <summary>
        ''' Stays 0 unless a positive value is assigned through Group.
        ''' </summary>
        Dim _group As Integer
        Dim _parent As Boolean = False
        Dim _removeIfZero As Boolean = False
        Dim _drillDownAID As String = ""
        ''' <summary>
        ''' Created on the first CalcDiff call on this node and kept for later calls; each node in
        ''' the tree makes its own.
        ''' </summary>
        Dim u As GALTEVIO.Framework.Utilities

        ''' <summary>
        ''' Each constructor draws a new key from GLProfitAndLoss.NextKey and copies it into
        ''' NodeKey, so a fresh node has equal GLAccountKey and NodeKey; the overloads differ only
        ''' in which flags they set.
        ''' </summary>
        Sub New() 'Default constructor
            Me.GLAccountKey = GLProfitAndLoss.NextKey
            Me.NodeKey = Me.GLAccountKey
        End Sub

        Sub New(Label As String, ID As String, Bold As Boolean)
            Me.Label = Label
            Me.ID = ID
            Me.Bold = Bold
            Me.GLAccountKey = GLProfitAndLoss.NextKey
            Me.NodeKey = Me.GLAccountKey
        End Sub

        Sub New(Label As String, Bold As Boolean, Category As Boolean)
            Me.Label = Label
            Me.Bold = Bold
            Me.Category = Category
            Me.GLAccountKey = GLProfitAndLoss.NextKey
            Me.NodeKey = Me.GLAccountKey
        End Sub

        Sub New(Total As Boolean, Bold As Boolean, Label As String)
            Me.Label = Label
            Me.Bold = Bold
            Me.Total = Total
            Me.GLAccountKey = GLProfitAndLoss.NextKey
            Me.NodeKey = Me.GLAccountKey
        End Sub

        Sub New(Total As Boolean, Bold As Boolean, Label As String, ID As String)
            Me.Label = Label
            Me.Bold = Bold
            Me.Total = Total
            Me.ID = ID
            Me.GLAccountKey = GLProfitAndLoss.NextKey
            Me.NodeKey = Me.GLAccountKey
        End Sub

        ''' <summary>
        ''' Group is applied only when positive, so the default 0 leaves both _group and the "group"
        ''' entry untouched.
        ''' </summary>
        Sub New(Label As String, Bold As Boolean, Category As Boolean, Optional Group As Integer = 0)
            Me.Label = Label
            Me.Category = Category
            Me.Bold = Bold
            If Group > 0 Then Me.Group = Group
            Me.GLAccountKey = GLProfitAndLoss.NextKey
            Me.NodeKey = Me.GLAccountKey
        End Sub

        Sub New(Label As String, ID As String, Bold As Boolean, Category As Boolean, Optional Group As Integer = 0)
            Me.Label = Label
            Me.ID = ID
            Me.Category = Category
            Me.Bold = Bold
            If Group > 0 Then Me.Group = Group
            Me.GLAccountKey = GLProfitAndLoss.NextKey
            Me.NodeKey = Me.GLAccountKey
        End Sub

        ''' <summary>
        ''' Works bottom-up: children first, then this node. reverse swaps which column is current
        ''' and which is the base, while budgetYTD compares columns 3 and 4 instead and writes its
        ''' results under keys ending in "2". For example, a plain node with amount1 150 and amount2
        ''' 120 gets diff 30 and a diffPct built from 30 against 120, scaled by 100; with reverse it
        ''' gets diff -30.
        ''' </summary>
        Sub CalcDiff(Optional reverse As Boolean = False, Optional hideSub As Boolean = False, Optional sumSubTotals As Boolean = False, Optional budgetYTD As Boolean = False)
            Dim col As Double, prevCol As Double
            If u Is Nothing Then
                u = New GALTEVIO.Framework.Utilities
            End If
            Dim strSuffix As String = IIf(budgetYTD = True, "2", "")
            ' children returns an array even when no list exists yet, so this check works on a
            ' leaf.
            If children.Length > 0 Then
                For Each node As GLAccountNode In Me.children
                    node.CalcDiff(reverse, hideSub, sumSubTotals, budgetYTD)
                Next
            End If
            ' Parent is tested before Category, so a node with both flags uses the parent totals.
            If Me.Parent Then
                If budgetYTD = True Then
                    col = u.OverrideBlank(Me("parentTotal3"), 0, "", 2)
                    prevCol = u.OverrideBlank(Me("parentTotal4"), 0, "", 2)
                Else
                    If reverse Then
                        col = u.OverrideBlank(Me("parentTotal2"), 0, "", 2)
                        prevCol = u.OverrideBlank(Me("parentTotal1"), 0, "", 2)
                    Else
                        col = u.OverrideBlank(Me("parentTotal1"), 0, "", 2)
                        prevCol = u.OverrideBlank(Me("parentTotal2"), 0, "", 2)
                    End If
                End If
                Me.Add("parentDiff" & strSuffix, col - prevCol)
                Me.Add("parentDiffPct" & strSuffix, u.SafeDiv(Me("parentDiff" & strSuffix), prevCol, 0.0) * 100)
                ' Parent rows also copy their results into the plain diff keys, so code reading
                ' "diff" or "diff2" finds a value on them; category rows get only their
                ' categoryDiff keys.
                Me("diff" & strSuffix) = Me("parentDiff" & strSuffix)
                Me("diffPct" & strSuffix) = Me("parentDiffPct" & strSuffix)
            ElseIf Me.Category Then
                If budgetYTD = True Then
                    col = u.OverrideBlank(Me("categoryTotal3"), 0, "", 2)
                    prevCol = u.OverrideBlank(Me("categoryTotal4"), 0, "", 2)
                Else
                    If reverse Then
                        col = u.OverrideBlank(Me("categoryTotal2"), 0, "", 2)
                        prevCol = u.OverrideBlank(Me("categoryTotal1"), 0, "", 2)
                    Else
                        col = u.OverrideBlank(Me("categoryTotal1"), 0, "", 2)
                        prevCol = u.OverrideBlank(Me("categoryTotal2"), 0, "", 2)
                    End If
                End If
                Me.Add("categoryDiff" & strSuffix, col - prevCol)
                Me.Add("categoryDiffPct" & strSuffix, u.SafeDiv(Me("categoryDiff" & strSuffix), prevCol, 0.0) * 100)
            Else
                If budgetYTD = True Then
                    col = u.OverrideBlank(Me("amount3"), 0, "", 2)
                    prevCol = u.OverrideBlank(Me("amount4"), 0, "", 2)
                Else
                    If reverse Then
                        col = u.OverrideBlank(Me("amount2"), 0, "", 2)
                        prevCol = u.OverrideBlank(Me("amount1"), 0, "", 2)
                    Else
                        col = u.OverrideBlank(Me("amount1"), 0, "", 2)
                        prevCol = u.OverrideBlank(Me("amount2"), 0, "", 2)
                    End If
                End If

                Me.Add("diff" & strSuffix, col - prevCol)
                Me.Add("diffPct" & strSuffix, u.SafeDiv(Me("diff" & strSuffix), prevCol, 0.0) * 100)
            End If

        End Sub

        ''' <summary>
        ''' Adds Node and returns it. If the current last child is a total row, the new node goes
        ''' just before it, so [A, Total] plus B becomes [A, B, Total]; only the last child is
        ''' checked. The "children" entry is reassigned after each change so it points at the
        ''' current list.
        ''' </summary>
        Function AddChild(ByRef Node As GLAccountNode) As GLAccountNode
            If _children Is Nothing Then
                _children = New ArrayList
            End If
            If _children.Count > 0 Then
                Dim item As GLAccountNode = _children.Item(_children.Count - 1)
                If item.Total Then
                    _children.Insert(_children.Count - 1, Node)
                Else
                    _children.Add(Node)
                End If
            Else
                _children.Add(Node)
            End If
            Me("children") = _children
            AddChild = Node
        End Function

        ''' <summary>
        ''' Creates and appends a default node with its own new key. Unlike the other overload, it
        ''' does not look for a trailing total row, so the new node can land after one.
        ''' </summary>
        Function AddChild() As GLAccountNode
            Dim Node As New GLAccountNode
            If _children Is Nothing Then
                _children = New ArrayList
            End If
            _children.Add(Node)
            Me("children") = _children
            AddChild = Node
        End Function

        ''' <summary>
        ''' ArrayList.Remove drops only the first entry equal to Node.
        ''' </summary>
        Sub RemoveChild(ByRef Node As GLAccountNode)
            _children.Remove(Node)
            Me("children") = _children
        End Sub

        ''' <summary>
        ''' Clears both the list and the entry; the children getter then rebuilds an empty list and
        ''' returns a zero-length array.
        ''' </summary>
        Sub RemoveAllChildren()
            _children = Nothing
            Me("children") = Nothing
        End Sub

        Public Property Label As String
            Set(value As String)
                Me("label") = value
                _label = value
            End Set
            Get
                Return _label
            End Get
        End Property

        Public Property ID As String
            Set(value As String)
                Me("id") = value
                _id = value
            End Set
            Get
                Return _id
            End Get
        End Property

        Public Property Bold As Boolean
            Set(value As Boolean)
                Me("bold") = value
                _bold = value
            End Set
            Get
                Return _bold
            End Get
        End Property

        Public Property Category As Boolean
            Set(value As Boolean)
                Me("category") = value
                _category = value
            End Set
            Get
                Return _category
            End Get
        End Property

        Public Property Total As Boolean
            Set(value As Boolean)
                Me("total") = value
                _total = value
            End Set
            Get
                Return _total
            End Get
        End Property

        Public Property Active As Boolean
            Set(ByVal value As Boolean)
                Me("active") = value
                _active = value
            End Set
            Get
                Return _active
            End Get
        End Property

        ''' <summary>
        ''' Values of zero or below are ignored, so the previous group stays in place.
        ''' </summary>
        Public Property Group As Integer
            Set(ByVal value As Integer)
                If value > 0 Then
                    Me("group") = value
                    _group = value
                End If
            End Set
            Get
                Return _group
            End Get
        End Property

        Public Property Parent As Boolean
            Set(ByVal value As Boolean)
                Me("parent") = value
                _parent = value
            End Set
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' The keyed entry is written as "_removeIfZero", with the leading underscore, unlike the
        ''' other properties; readers of the keyed view must use that name.
        ''' </summary>
        Public Property RemoveIfZero As Boolean
            Set(ByVal value As Boolean)
                Me("_removeIfZero") = value
                _removeIfZero = value
            End Set
            Get
                Return _removeIfZero
            End Get
        End Property

        ''' <summary>
        ''' Returns a new array copied from the list on every call, so editing the returned array
        ''' does not change the tree; use AddChild and RemoveChild instead.
        ''' </summary>
        Public ReadOnly Property children As GLAccountNode()
            Get
                If _children Is Nothing Then
                    _children = New ArrayList
                End If
                Return _children.ToArray(GetType(GLAccountNode))
            End Get
        End Property

        Public Property GLAccountKey As Long
            Set(value As Long)
                Me("glAccountKey") = value
                _glAccountKey = value
            End Set
            Get
                Return _glAccountKey
            End Get
        End Property

        Public Property NodeKey As Long
            Set(value As Long)
                Me("nodeKey") = value
                _nodeKey = value
            End Set
            Get
                Return _nodeKey
            End Get
        End Property

        Public Property DrillDownAID As String
            Set(value As String)
                Me("drillDownAID") = value
                _drillDownAID = value
            End Set
            Get
                Return _drillDownAID
            End Get
        End Property

    End Class

End Namespace
