' Builds a report column description as a key-value object for the client. Each property setter
' stores a private field and also writes a matching camelCase entry through the ASObject indexer.
' The getters read only the private fields, so a property can be read on the server even when the
' client received no entry for it. The constructors only call those same setters, so the overload
' chosen decides which keys exist.
Imports com.TheSilentGroup.Fluorine

Namespace Reports.Framework

    ''' <summary>
    ''' Definition of one report column for the client. Only properties that have been assigned
    ''' appear as ASObject entries. The field initializers alone send nothing.
    ''' </summary>
    Public Class ColumnDefinition
        Inherits ASObject

        ''' <summary>
        ''' Sent to the client as the enum's value under the "operation" key.
        ''' </summary>
        Enum GroupTotalOperation
            ''' <summary>
            ''' No values are given, so NONE is 0 and SUM is 1; reordering or inserting members
            ''' changes what the client receives for existing columns.
            ''' </summary>
            NONE
            SUM
        End Enum

        ''' <summary>
        ''' Each field mirrors one entry; these initial values only matter to server-side getters,
        ''' since an unassigned property has no entry at all.
        ''' </summary>
        Dim _id As String = ""
        Dim _label As String = ""
        Dim _field As String = ""
        Dim _order As Integer = 0
        Dim _format As String = ""
        Dim _width As Integer = 0
        ''' <summary>
        ''' The default constructor never assigns TotalOperation, so a column built that way has no
        ''' "operation" key while the getter still reports NONE.
        ''' </summary>
        Dim _totalOperation As GroupTotalOperation = GroupTotalOperation.NONE
        Dim _groupHeading As String = ""
        Dim _isClickable As Boolean = False
        ''' <summary>
        ''' These keys have no initializer and default to 0 until assigned.
        ''' </summary>
        Dim _glCompanyKey As Long
        Dim _officeKey As Long
        Dim _classKey As Long
        Dim _departmentKey As Long
        ''' <summary>
        ''' Both dates start at DateTime.MinValue. They reach the client only after they are
        ''' assigned.
        ''' </summary>
        Dim _startDate As DateTime = DateTime.MinValue
        Dim _endDate As DateTime = DateTime.MinValue
        ''' <summary>
        ''' DataColumnIndex reads as 0 both when unassigned and when assigned 0, but only the
        ''' assigned case writes a "dataColumnIndex" entry.
        ''' </summary>
        Dim _dataColumnIndex As Integer = 0


#Region "constructors"
        ''' <summary>
        ''' Adds no entries, so the client sees only the properties set afterwards.
        ''' </summary>
        Sub New() 'Default constructor
        End Sub

        ''' <summary>
        ''' Each overload with arguments sets TotalOperation, so "operation" is always present even
        ''' when it is NONE.
        ''' </summary>
        Sub New(Label As String, Field As String)
            ' Assigning through the properties instead of the fields is what creates the entries;
            ' setting _label directly would leave the client without "label".
            Me.Label = Label
            Me.Field = Field
            Me.TotalOperation = GroupTotalOperation.NONE
        End Sub

        ''' <summary>
        ''' A call such as New("Amount", "amt", 3) resolves here because 3 is an Integer, giving the
        ''' entries label, field, order and operation.
        ''' </summary>
        Sub New(Label As String, Field As String, Order As Integer)
            Me.Label = Label
            Me.Field = Field
            Me.Order = Order
            Me.TotalOperation = GroupTotalOperation.NONE
        End Sub

        ''' <summary>
        ''' New("Amount", "amt", "C2") produces four entries: label, field, format and operation
        ''' holding NONE; order and width stay absent though their getters return 0.
        ''' </summary>
        Sub New(Label As String, Field As String, Format As String, Optional TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            Me.Label = Label
            Me.Field = Field
            Me.Format = Format
            Me.TotalOperation = TotalOperation
        End Sub

        ''' <summary>
        ''' New("Total", "amt", 2, "C2", GroupTotalOperation.SUM) yields five entries, with
        ''' operation holding SUM.
        ''' </summary>
        Sub New(Label As String, Field As String, Order As Integer, Format As String, Optional TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            Me.Label = Label
            Me.Field = Field
            Me.Order = Order
            Me.Format = Format
            Me.TotalOperation = TotalOperation
        End Sub

        ''' <summary>
        ''' This overload and the next differ only in the type of the third argument. A String
        ''' selects Format, and an Integer selects Order.
        ''' </summary>
        Sub New(Label As String, Field As String, Format As String, Width As Integer, Optional TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            ' New("Amount", "amt", "N0", 120) lands here, while New("Amount", "amt", 1, 120) goes
            ' to the Order and Width overload below.
            Me.Label = Label
            Me.Field = Field
            Me.Format = Format
            Me.Width = Width
            Me.TotalOperation = TotalOperation
        End Sub

        Sub New(Label As String, Field As String, Order As Integer, Width As Integer, Optional TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            Me.Label = Label
            Me.Field = Field
            Me.Order = Order
            Me.Width = Width
            Me.TotalOperation = TotalOperation
        End Sub

        ''' <summary>
        ''' Only this overload fills order, format and width together, giving six entries.
        ''' </summary>
        Sub New(Label As String, Field As String, Order As Integer, Format As String, Width As Integer, Optional TotalOperation As GroupTotalOperation = GroupTotalOperation.NONE)
            Me.Label = Label
            Me.Field = Field
            Me.Order = Order
            Me.Format = Format
            Me.Width = Width
            Me.TotalOperation = TotalOperation
        End Sub
#End Region

        Public Property ID As String
            Set(value As String)
                ' The getter returns the field, so code that edits Me("id") directly will not
                ' change what ID returns.
                Me("id") = value
                _id = value
            End Set
            Get
                Return _id
            End Get
        End Property

        Public Property Label As String
            Set(value As String)
                Me("label") = value
                _label = value
            End Set
            Get
                Return _label
            End Get
        End Property

        Public Property Field As String
            Set(value As String)
                Me("field") = value
                _field = value
            End Set
            Get
                Return _field
            End Get
        End Property

        Public Property Order As Integer
            Set(value As Integer)
                ' Assigning 0 still creates the "order" entry, so a key's presence reflects
                ' assignment, not a nonzero value.
                Me("order") = value
                _order = value
            End Set
            Get
                Return _order
            End Get
        End Property

        Public Property Format As String
            Set(value As String)
                Me("format") = value
                _format = value
            End Set
            Get
                Return _format
            End Get
        End Property

        Public Property Width As Integer
            Set(ByVal value As Integer)
                Me("width") = value
                _width = value
            End Set
            Get
                Return _width
            End Get
        End Property

        Public Property TotalOperation As GroupTotalOperation
            Set(value As GroupTotalOperation)
                ' The client key is "operation", not "totalOperation".
                Me("operation") = value
                _totalOperation = value
            End Set
            Get
                Return _totalOperation
            End Get
        End Property

        Public Property GroupHeading As String
            Set(ByVal value As String)
                Me("groupHeading") = value
                _groupHeading = value
            End Set
            Get
                Return _groupHeading
            End Get
        End Property

        Public Property IsClickable As Boolean
            Set(ByVal value As Boolean)
                ' Setting the same property twice overwrites the single entry under its key rather
                ' than adding a second one.
                Me("isClickable") = value
                _isClickable = value
            End Set
            Get
                Return _isClickable
            End Get
        End Property

        Public Property GLCompanyKey As Long
            Set(ByVal value As Long)
                ' Assigning 0 explicitly looks the same as leaving the key unset to the getter,
                ' but only the assignment sends "glCompanyKey" to the client.
                Me("glCompanyKey") = value
                _glCompanyKey = value
            End Set
            Get
                Return _glCompanyKey
            End Get
        End Property

        Public Property OfficeKey As Long
            Set(ByVal value As Long)
                Me("officeKey") = value
                _officeKey = value
            End Set
            Get
                Return _officeKey
            End Get
        End Property

        Public Property ClassKey As Long
            Set(ByVal value As Long)
                Me("classKey") = value
                _classKey = value
            End Set
            Get
                Return _classKey
            End Get
        End Property

        Public Property DepartmentKey As Long
            Set(ByVal value As Long)
                Me("departmentKey") = value
                _departmentKey = value
            End Set
            Get
                Return _departmentKey
            End Get
        End Property

        Public Property StartDate As DateTime
            Set(ByVal value As DateTime)
                ' Assigning DateTime.MinValue explicitly sends that value, whereas leaving the
                ' date unset sends nothing.
                Me("startDate") = value
                _startDate = value
            End Set
            Get
                Return _startDate
            End Get
        End Property

        Public Property EndDate As DateTime
            Set(ByVal value As DateTime)
                Me("endDate") = value
                _endDate = value
            End Set
            Get
                Return _endDate
            End Get
        End Property

        Public Property DataColumnIndex As Integer
            Set(ByVal value As Integer)
                ' The key string is independent of the property name, so renaming DataColumnIndex
                ' keeps "dataColumnIndex", while editing the string changes what the client
                ' receives.
                Me("dataColumnIndex") = value
                _dataColumnIndex = value
            End Set
            Get
                Return _dataColumnIndex
            End Get
        End Property

    End Class

End Namespace
