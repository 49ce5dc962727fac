' Holds immutable descriptions of API field security. A condition pairs a kind and a name with an
' expected outcome, and a rule attaches a list of conditions to a surface, an entity and a JSON
' path within that entity.
Imports System
Imports System.Collections.Generic

Namespace WJAPP.API
    ''' <summary>
    ''' Declares how one API field's security metadata relates to runtime field-security
    ''' behavior.
    ''' </summary>
    Public NotInheritable Class APIFieldSecurityCondition
        Public Sub New(kind As APIFieldSecurityConditionKind, name As String, Optional expected As Boolean = True)
            Me.Kind = kind
            Me.Name = name
            Me.Expected = expected
        End Sub

        Public ReadOnly Property Kind As APIFieldSecurityConditionKind
        Public ReadOnly Property Name As String
        ''' <summary>
        ''' The context's Evaluate ignores this value, and Allows compares against its own expected
        ''' argument.
        ''' </summary>
        Public ReadOnly Property Expected As Boolean
    End Class

    Public NotInheritable Class APIFieldSecurityRule
        Public Sub New(surface As APIFieldSecuritySurface, entity As String, jsonPath As String, ParamArray conditions As APIFieldSecurityCondition())
            Me.Surface = surface
            Me.Entity = entity
            Me.JsonPath = jsonPath
            ' If Nothing is passed explicitly for the array, the rule gets an empty list, and
            ' callers cannot add or remove conditions through Conditions.
            Me.Conditions = Array.AsReadOnly(If(conditions, New APIFieldSecurityCondition() {}))
        End Sub

        Public ReadOnly Property Surface As APIFieldSecuritySurface
        Public ReadOnly Property Entity As String
        Public ReadOnly Property JsonPath As String
        Public ReadOnly Property Conditions As IList(Of APIFieldSecurityCondition)
    End Class
End Namespace
