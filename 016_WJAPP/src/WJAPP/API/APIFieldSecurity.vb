' Removes protected fields from an outgoing record when the caller fails the security rules that
' guard them. Apply picks the catalog rules for one surface and entity, and ApplyRules groups any
' rule set by JSON path. A path survives only if every rule in its group passes. A rule passes
' when any one of its conditions evaluates, through the caller-supplied context, to its expected
' value. Paths that fail are deleted in place from the nested dictionaries and lists of the record
' by removePath, which understands "[]" array steps, "**" any-depth steps and a trailing "*"
' prefix on the last segment.
Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API

    Public NotInheritable Class APIFieldSecurity

        Private Sub New()
        End Sub

        ''' <summary>
        ''' This property and ApprovalEntities return the catalog's own sequences unfiltered.
        ''' </summary>
        Public Shared ReadOnly Property Rules() As IEnumerable(Of APIFieldSecurityRule)
            Get
                Return APIFieldSecurityCatalog.Rules
            End Get
        End Property

        Public Shared ReadOnly Property ApprovalEntities() As IEnumerable(Of String)
            Get
                Return APIFieldSecurityCatalog.ApprovalEntities
            End Get
        End Property

        ''' <summary>
        ''' A missing record or context makes this a no-op rather than an error, so nothing is
        ''' stripped in that case.
        ''' </summary>
        Public Shared Sub Apply(ByVal surface As APIFieldSecuritySurface, ByVal entity As String, ByVal record As ASObject, ByVal context As IAPIFieldSecurityContext)
            If record Is Nothing OrElse context Is Nothing Then
                Return
            End If

            Dim matchingRules As New List(Of APIFieldSecurityRule)()
            For Each rule As APIFieldSecurityRule In APIFieldSecurityCatalog.Rules
                If rule.Surface <> surface Then
                    Continue For
                End If
                ' A rule whose Entity is Nothing applies to every entity on its surface; named
                ' entities compare case-insensitively.
                If rule.Entity IsNot Nothing AndAlso Not String.Equals(rule.Entity, entity, StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If
                matchingRules.Add(rule)
            Next

            ApplyRules(record, matchingRules, context)
        End Sub

        ''' <summary>
        ''' Works on the record in place; callers keep using the same ASObject afterwards.
        ''' </summary>
        Public Shared Sub ApplyRules(ByVal record As ASObject, ByVal rules As IEnumerable(Of APIFieldSecurityRule), ByVal context As IAPIFieldSecurityContext)
            If record Is Nothing OrElse rules Is Nothing OrElse context Is Nothing Then
                Return
            End If

            ' Paths group case-insensitively, so rules for "User.Email" and "user.email" form one
            ' group and all of them must pass for the field to stay.
            Dim grouped As New Dictionary(Of String, List(Of APIFieldSecurityRule))(StringComparer.OrdinalIgnoreCase)
            Dim rule As APIFieldSecurityRule
            For Each rule In rules
                ' Rules with no path have nothing to remove and are ignored rather than treated as
                ' failures.
                If rule Is Nothing OrElse String.IsNullOrWhiteSpace(rule.JsonPath) Then
                    Continue For
                End If
                Dim pathRules As List(Of APIFieldSecurityRule) = Nothing
                If Not grouped.TryGetValue(rule.JsonPath, pathRules) Then
                    pathRules = New List(Of APIFieldSecurityRule)()
                    grouped(rule.JsonPath) = pathRules
                End If
                pathRules.Add(rule)
            Next

            Dim conditionRule As APIFieldSecurityRule
            For Each entry As KeyValuePair(Of String, List(Of APIFieldSecurityRule)) In grouped
                Dim allowed As Boolean = True
                For Each conditionRule In entry.Value
                    ' The first failing rule settles the group; later rules for the same path are
                    ' not evaluated.
                    If Not rulePasses(conditionRule, context) Then
                        allowed = False
                        Exit For
                    End If
                Next
                If Not allowed Then
                    removePath(record, entry.Key.Split("."c), 0)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fails closed: no conditions, an unknown condition kind or any exception from evaluation
        ''' all count as a failed rule.
        ''' </summary>
        Private Shared Function rulePasses(ByVal rule As APIFieldSecurityRule, ByVal context As IAPIFieldSecurityContext) As Boolean
            If rule.Conditions.Count = 0 Then
                Return False
            End If

            For Each condition As APIFieldSecurityCondition In rule.Conditions
                Try
                    If Not [Enum].IsDefined(GetType(APIFieldSecurityConditionKind), condition.Kind) Then
                        Throw New InvalidOperationException("Unknown condition kind " & CInt(condition.Kind).ToString())
                    End If
                    ' Conditions are alternatives: the first one whose result equals Expected
                    ' passes the whole rule.
                    If context.Evaluate(condition) = condition.Expected Then
                        Return True
                    End If
                Catch ex As Exception
                    ' The nested Try keeps a failing logger from replacing the closed-fail result
                    ' with an exception.
                    Try
                        context.LogFailure("API field-security evaluation failed closed for " & rule.Surface.ToString() & "/" & (If(rule.Entity, "*")) & "/" & rule.JsonPath & ".", ex)
                    Catch
                    End Try
                    Return False
                End Try
            Next

            Return False
        End Function

        ''' <summary>
        ''' Walks the record one path segment at a time; index is the segment being matched at
        ''' current.
        ''' </summary>
        Private Shared Sub removePath(ByVal current As Object, ByVal segments() As String, ByVal index As Integer)
            If current Is Nothing OrElse index >= segments.Length Then
                Return
            End If

            Dim list As IEnumerable = TryCast(current, IEnumerable)
            ' Strings and dictionaries are also enumerable, so they are excluded here; only real
            ' lists fan out, and each item is matched against the same segment.
            If list IsNot Nothing AndAlso Not TypeOf current Is String AndAlso Not TypeOf current Is IDictionary Then
                For Each item As Object In list
                    removePath(item, segments, index)
                Next
                Return
            End If

            Dim dictionary As IDictionary = TryCast(current, IDictionary)
            If dictionary Is Nothing Then
                Return
            End If

            Dim segment As String = segments(index)
            ' "**" first tries the rest of the path at this level, then descends into every value
            ' with "**" still pending, so "**.ssn" removes ssn at any depth.
            If segment = "**" Then
                removePath(current, segments, index + 1)
                ' The values are copied first, so the loop does not enumerate the live collection
                ' while nested removals run.
                Dim values As New ArrayList()
                For Each value As Object In dictionary.Values
                    values.Add(value)
                Next
                For Each value As Object In values
                    removePath(value, segments, index)
                Next
                Return
            End If

            ' "items[]" names the key "items" and requires its value to be a list whose elements
            ' receive the next segment.
            Dim arrayStep As Boolean = segment.EndsWith("[]", StringComparison.Ordinal)
            If arrayStep Then
                segment = segment.Substring(0, segment.Length - 2)
            End If

            ' Matching keys are collected before any Remove, since removing during enumeration of
            ' Keys would invalidate the enumerator.
            Dim matches As New ArrayList()
            For Each key As Object In dictionary.Keys
                If keyMatches(Convert.ToString(key), segment, index = segments.Length - 1) Then
                    matches.Add(key)
                End If
            Next

            For Each key As Object In matches
                ' On the last segment the whole key goes, whatever its value holds.
                If index = segments.Length - 1 Then
                    dictionary.Remove(key)
                ElseIf arrayStep Then
                    Dim value As IEnumerable = TryCast(dictionary(key), IEnumerable)
                    If value IsNot Nothing AndAlso Not TypeOf dictionary(key) Is String Then
                        For Each item As Object In value
                            removePath(item, segments, index + 1)
                        Next
                    End If
                Else
                    removePath(dictionary(key), segments, index + 1)
                End If
            Next
        End Sub

        ''' <summary>
        ''' A trailing "*" is a prefix wildcard only on the last segment, e.g. "pass*" removes
        ''' "password" and "PassHint"; elsewhere the pattern must equal the key, ignoring case.
        ''' </summary>
        Private Shared Function keyMatches(ByVal key As String, ByVal pattern As String, ByVal terminal As Boolean) As Boolean
            If terminal AndAlso pattern.EndsWith("*", StringComparison.Ordinal) Then
                Return key.StartsWith(pattern.Substring(0, pattern.Length - 1), StringComparison.OrdinalIgnoreCase)
            End If
            Return String.Equals(key, pattern, StringComparison.OrdinalIgnoreCase)
        End Function

    End Class

End Namespace
