' Holds the settings and data for one general-ledger report grid: a label, filter key strings for
' companies, offices, classes and departments, a column count, the grid rows and the column
' definitions. Each setter stores the value both in its field and in a keyed entry of the object,
' so the two views match.
Imports com.TheSilentGroup.Fluorine
Imports System.Collections

Namespace Reports.Framework

    Public Class GLAccountReport
        Inherits ASObject

        Dim _label As String = ""
        Dim _glCompanyKeys As String = ""
        Dim _officeKeys As String = ""
        Dim _classKeys As String = ""
        ''' <summary>
        ''' Has no initializer, so DepartmentKeys returns Nothing until it is set, while the other
        ''' key strings start empty.
        ''' </summary>
        Dim _departmentKeys As String
        Dim _numColumns As Integer = 0
        Dim _gridData As Array
        Dim _columnDefinitions As ArrayList

        Public Property Label As String
            Set(value As String)
                Me("label") = value
                _label = value
            End Set
            Get
                Return _label
            End Get
        End Property

        Public Property GLCompanyKeys As String
            Set(value As String)
                Me("glCompanyKeys") = value
                _glCompanyKeys = value
            End Set
            Get
                Return _glCompanyKeys
            End Get
        End Property

        Public Property OfficeKeys As String
            Set(value As String)
                Me("officeKeys") = value
                _officeKeys = value
            End Set
            Get
                Return _officeKeys
            End Get
        End Property

        Public Property ClassKeys As String
            Set(value As String)
                ' The entry key is "ClassKeys" with a capital C, unlike the camel-case keys of the
                ' other properties.
                Me("ClassKeys") = value
                _classKeys = value
            End Set
            Get
                Return _classKeys
            End Get
        End Property

        Public Property DepartmentKeys As String
            Set(value As String)
                Me("departmentKeys") = value
                _departmentKeys = value
            End Set
            Get
                Return _departmentKeys
            End Get
        End Property

        Public Property NumColumns As Integer
            Set(value As Integer)
                Me("numColumns") = value
                _numColumns = value
            End Set
            Get
                Return _numColumns
            End Get
        End Property

        Public Property GridData As Array
            Set(ByVal value As Array)
                Me("gridData") = value
                _gridData = value
            End Set
            Get
                If _gridData Is Nothing Then
                    ' objs(-1) declares a zero-length array. It is returned fresh and not stored,
                    ' so the field and the "gridData" entry stay unset.
                    Dim objs(-1) As Object
                    Return objs
                End If
                Return _gridData
            End Get
        End Property

        Public Property ColumnDefinitions As ArrayList
            Set(ByVal value As ArrayList)
                Me("columnDefinitions") = value
                _columnDefinitions = value
            End Set
            Get
                If _columnDefinitions Is Nothing Then
                    ' The empty list is not kept, so items added to it are lost; assign a list
                    ' through the setter to keep it.
                    Return New ArrayList
                End If
                Return _columnDefinitions
            End Get
        End Property

    End Class

End Namespace
