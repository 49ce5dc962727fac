' Evaluates field-security conditions for one company and user, caching each result by condition
' kind and name for as long as the instance lives. Right and customization checks go to a rights
' object built for the user and company, while preference checks read the company's preference and
' read it as a boolean. Allows wraps Evaluate, compares the result with the expected outcome, and
' turns any exception into a logged false. LogFailure is shared by both paths for reporting.
Imports System
Imports System.Collections.Generic

Namespace WJAPP.API
    ''' <summary>
    ''' Evaluates API field-security conditions using the application's rights and
    ''' preference services.
    ''' </summary>
    Public NotInheritable Class APIFieldSecurityContext
        Implements IAPIFieldSecurityContext

        Private ReadOnly companyKey As Long
        Private ReadOnly rights As GALTEVIO.Framework.Rights
        Private ReadOnly functions As New GALTEVIO.Framework.Functions
        Private ReadOnly utilities As New GALTEVIO.Framework.Utilities
        ''' <summary>
        ''' Keys ignore case, so condition names that differ only in letter case share one cached
        ''' result.
        ''' </summary>
        Private ReadOnly cache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(companyKey As Long, userKey As Long)
            Me.companyKey = companyKey
            rights = New GALTEVIO.Framework.Rights(userKey, companyKey, True)
        End Sub

        Public Function Evaluate(condition As APIFieldSecurityCondition) As Boolean Implements IAPIFieldSecurityContext.Evaluate
            If condition Is Nothing Then
                Throw New ArgumentNullException(NameOf(condition))
            End If

            ' The kind's numeric value and the name form the key, so kind 1 with name "X" gives
            ' "1:X". Expected is left out because Evaluate returns the raw condition value.
            Dim cacheKey = Convert.ToInt32(condition.Kind).ToString & ":" & condition.Name
            Dim value As Boolean
            If cache.TryGetValue(cacheKey, value) Then
                Return value
            End If

            Select Case condition.Kind
                Case APIFieldSecurityConditionKind.Right
                    value = rights.hasRight(condition.Name, True)
                Case APIFieldSecurityConditionKind.BooleanPreference
                    Dim preferenceValue = Convert.ToString(functions.GetPreference(companyKey, condition.Name)).Trim()
                    ' After trimming, only "1" or "true" in any case counts as set, so "yes" or
                    ' "2" evaluates to false.
                    value = preferenceValue = "1" OrElse preferenceValue.Equals("true", StringComparison.OrdinalIgnoreCase)
                Case APIFieldSecurityConditionKind.NonBlankPreference
                    Dim preferenceValue = Convert.ToString(functions.GetPreference(companyKey, condition.Name)).Trim()
                    ' Any non-empty value other than "0" or "false" counts, so "abc" gives true
                    ' and " 0 " gives false after trimming.
                    value = preferenceValue.Length > 0 AndAlso preferenceValue <> "0" AndAlso Not preferenceValue.Equals("false", StringComparison.OrdinalIgnoreCase)
                Case APIFieldSecurityConditionKind.Customization
                    value = rights.hasCustomization(condition.Name)
                Case Else
                    Throw New InvalidOperationException("Unknown API field-security condition kind: " & condition.Kind.ToString())
            End Select

            ' An unknown kind or a failing lookup throws before this line, so only successful
            ' evaluations are cached.
            cache(cacheKey) = value
            Return value
        End Function

        Public Function Allows(kind As APIFieldSecurityConditionKind, name As String, Optional expected As Boolean = True) As Boolean
            Dim condition As New APIFieldSecurityCondition(kind, name, expected)
            Try
                ' With expected set to False, this returns True exactly when the condition
                ' evaluates to false.
                Return Evaluate(condition) = expected
            Catch ex As Exception
                ' Any failure is logged and treated as a denial instead of being passed to the
                ' caller.
                LogFailure("API field-security context evaluation failed for " & name & ".", ex)
                Return False
            End Try
        End Function

        Public Sub LogFailure(message As String, exception As Exception) Implements IAPIFieldSecurityContext.LogFailure
            ' When exception is Nothing, only the message is logged.
            utilities.logError(message & If(exception Is Nothing, String.Empty, " " & exception.ToString()))
        End Sub
    End Class
End Namespace
