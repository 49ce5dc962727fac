' Checks report access and validates report definitions and condition values before they reach
' SQL. The condition helpers decide how many values a condition type takes, screen calculated
' values with ReportFormulaError and convert numbers with SQLNumber, throwing an exception on bad
' input. reportDefinitionError walks three definition sets through definitionItems and
' isCalculatedItem and returns the first problem as a message.
Option Strict Off
Option Explicit On
Imports System.Text.RegularExpressions
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Linq.Enumerable

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
   Inherits GALTEVIO.Framework.RemoteObjectHandler

   '---------------------------------------------------------
   Private Function canRunReport(ByVal reportKey As Long, Optional ByVal view As ASObject = Nothing) As Boolean
      ' With Option Strict Off, AndAlso coerces the overridden ClientLogin value to Boolean, and a
      ' missing view gives False.
      Dim clientLogin = view IsNot Nothing AndAlso OverrideBlank(CType(view, Hashtable)("ClientLogin"), False, "")
      Return checkAccess("tReport", reportKey, "", True, False, clientLogin, "")
   End Function

   '---------------------------------------------------------
   Private Function reportSQL(ByVal value As String) As String
      ' The # to ' replacement runs after DBSafe, so DBSafe never sees the quotes it produces.
      Return DBSafe(value).Replace("#", "'")
   End Function

   '---------------------------------------------------------
   Private Shared Function conditionTakesValue(ByVal condType As Integer) As Boolean
      ' Types 1 to 8 and 15 to 18 take a value, and every other type, such as 9 or 14, takes none.
      Return condType >= 1 AndAlso condType <= 8 OrElse
             condType >= 15 AndAlso condType <= 18
   End Function

   Private Shared Function conditionTakesSecondValue(ByVal condType As Integer) As Boolean
      Return condType = 3 OrElse condType = 4
   End Function

   Private Function calculatedConditionValue(ByVal value As String, ByVal dataType As String) As String
      If value.Length = 0 Then
         Return value
      End If
      If (dataType = "date" OrElse dataType = "datetime") AndAlso IsDate(value) Then
         Return value
      Else
         ' The getdate() substitution is used only for the formula check, so the returned value
         ' still holds the token, with # turned into '.
         Dim valueCalc As String = Regex.Replace(value, "@@@GETDATE@@@", "getdate()", RegexOptions.IgnoreCase)
         If ReportFormulaError(valueCalc).Length > 0 Then
            Throw New Exception("A calculated condition value is not allowed.")
         End If
         Return value.Replace("#", "'")
      End If
   End Function

   Private Function numericConditionValue(ByVal value As String) As String
      If value.Length = 0 Then
         Return value
      Else
         ' Any failure from SQLNumber, for example on "abc", becomes one generic message.
         Try
            Return SQLNumber(value)
         Catch
            Throw New Exception("A condition value is not a number.")
         End Try
      End If
   End Function

   '--------------------------------------------------------------
   ' Validate fields, groups, and conditions.
   Private Function reportDefinitionError(ByVal fields As Object, ByVal groups As Object, ByVal conditions As Object) As String
      Dim defSets = {fields, groups, conditions}
      For f As Integer = 0 To defSets.Length - 1
         ' True only for the third set, the conditions; that set reads its formula from the name
         ' and may skip the bracket check.
         Dim isFieldSet = f = 2
         For Each item As ASObject In definitionItems(defSets(f))
            Dim itemName = OverrideBlank(item("name"))
            Dim itemHeading = OverrideBlank(item("displayHeading"), OverrideBlank(item("columnHeading"), itemName))
            Dim isFuncOrExpression = isFieldSet AndAlso Not itemName.Contains("[")
            ' In the third set, a calculated item whose name has no [ skips the formula check and
            ' gets only the bracket check, while one whose name has [ and a valid formula skips
            ' the bracket check through Continue For.
            If isCalculatedItem(item) AndAlso Not isFuncOrExpression Then
               Dim FormulaError = ReportFormulaError(If(isFieldSet, itemName, OverrideBlank(item("innerText"))))
               If FormulaError.Length > 0 Then
                  Return "The calculated field """ & itemHeading & """ uses """ & FormulaError & """, which a report formula cannot use. Change the formula and try again."
               ElseIf isFieldSet Then
                  Continue For
               End If
            End If
            If itemName.Contains("[") OrElse itemName.Contains("]") Then
               Return "The field name """ & itemName & """ cannot contain [ or ]."
            End If
         Next
      Next
      ' Empty means every item in all three sets passed.
      Return ""
   End Function

   '--------------------------------------------------------------------
   Private Function definitionItems(ByVal list As Object) As IEnumerable
      ' A set that is not an ASObject, or has no enumerable children entry, yields an empty array
      ' and so is skipped.
      Return If(TypeOf list Is ASObject AndAlso TypeOf list("children") Is IEnumerable, list("children"), {})
   End Function

   '--------------------------------------------------------------------
   Private Function isCalculatedItem(ByVal item As ASObject) As Boolean
      Dim calculated = OverrideBlank(item("calculated")).Trim
      ' Blank or "0" means not calculated, and any other text, such as "1" or "true", counts as
      ' calculated.
      Return calculated.Length > 0 AndAlso calculated <> "0"
   End Function

End Class
End Namespace
