' Shapes quote-reply database rows and field-definition payloads into ArrayLists of ASObject
' dictionaries for the client. Quantity options and totals walk six numbered column sets: the
' first uses unsuffixed columns, and the rest use suffixes 2 through 6. The first set is always
' kept, and later ones only when the header's multipleQuantity flag is set and the set holds data.
' Custom fields are filtered by active state, associated entity and display conditions from an
' optional hierarchy list, then sorted by DisplayOrder. Their values are read under "f" plus the
' definition key, and private helpers turn missing, Nothing and DBNull values into 0, empty text,
' False or Nothing.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
''' <summary>
''' Holds only shared members; the private constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class QuoteReplyProjection
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Tags each ASObject entry in place and skips other entries, then returns the same list
    ''' object, so the caller's list is changed. A Nothing input gives a new empty list rather than
    ''' Nothing.
    ''' </summary>
    Public Shared Function NormalizeAttachments(attachments As ArrayList) As ArrayList
        If attachments Is Nothing Then Return New ArrayList()

        For Each attachment As Object In attachments
            Dim asAttachment As ASObject = TryCast(attachment, ASObject)
            If asAttachment Is Nothing Then Continue For
            asAttachment("scope") = "QuoteReply"
            asAttachment("ownerEntity") = "QuoteReply"
        Next
        Return attachments
    End Function

    Public Shared Function BuildQuantityOptions(ByVal header As DataRow, ByVal line As DataRow) As ArrayList
        Dim options As New ArrayList()
        ' A DBNull or Nothing flag counts as False, which drops options 2 to 6 entirely.
        Dim multipleQuantity As Boolean = booleanValue(header("multipleQuantity"))

        For optionNumber As Integer = 1 To 6
            ' Option 1 reads columns such as quantity, and option 3 reads quantity3, unitCost3 and
            ' so on.
            Dim suffix As String = If(optionNumber = 1, String.Empty, optionNumber.ToString())
            Dim label As Object = header("optionLabel" & suffix)
            Dim quantity As Object = line("quantity" & suffix)
            Dim unitDescription As Object = line("unitDescription" & suffix)
            Dim unitCost As Object = line("unitCost" & suffix)
            Dim total As Object = line("total" & suffix)

            ' Example: with multipleQuantity True, option 4 is skipped when its label, quantity,
            ' unitCost and total are all Nothing, DBNull or blank. unitDescription is not checked,
            ' so a description alone does not keep an option.
            If optionNumber > 1 AndAlso
               (Not multipleQuantity OrElse
                (isEmpty(label) AndAlso isEmpty(quantity) AndAlso isEmpty(unitCost) AndAlso isEmpty(total))) Then
                Continue For
            End If

            Dim item As New ASObject()
            item("optionNumber") = optionNumber
            item("label") = dbValue(label)
            item("quantity") = dbValue(quantity)
            item("unitDescription") = dbValue(unitDescription)
            item("unitCost") = dbValue(unitCost)
            item("total") = dbValue(total)
            options.Add(item)
        Next

        Return options
    End Function

    Public Shared Function BuildQuantityTotals(ByVal header As DataRow, ByVal lines As DataTable) As ArrayList
        Dim totals As New ArrayList()
        Dim multipleQuantity As Boolean = booleanValue(header("multipleQuantity"))

        For optionNumber As Integer = 1 To 6
            Dim suffix As String = If(optionNumber = 1, String.Empty, optionNumber.ToString())
            Dim label As Object = header("optionLabel" & suffix)
            Dim optionTotal As Decimal = 0
            ' hasTotal tells a real sum of zero from no values at all. If the lines' totals are 10
            ' and DBNull, the result is 10, but if all are DBNull the total is Nothing rather than
            ' 0.
            Dim hasTotal As Boolean = False

            For Each line As DataRow In lines.Rows
                Dim value As Object = line("total" & suffix)
                If value Is Nothing OrElse Convert.IsDBNull(value) Then Continue For
                optionTotal += Convert.ToDecimal(value)
                hasTotal = True
            Next

            ' Unlike the per-line options, a later option is kept when it has a label or any line
            ' has a total.
            If optionNumber > 1 AndAlso
               (Not multipleQuantity OrElse
                (isEmpty(label) AndAlso Not hasTotal)) Then
                Continue For
            End If

            Dim item As New ASObject()
            item("optionNumber") = optionNumber
            item("label") = dbValue(label)
            item("total") = If(hasTotal, CObj(optionTotal), Nothing)
            totals.Add(item)
        Next

        Return totals
    End Function

    Public Shared Function BuildCustomFields(ByVal source As ASObject, ParamArray expectedEntities As String()) As ArrayList
        Dim fields As New ArrayList()
        ' The fields and values keys are required and hier is optional; without hier, every
        ' conditional field is hidden by fieldVisible.
        If source Is Nothing OrElse Not source.ContainsKey("fields") OrElse Not source.ContainsKey("values") Then Return fields

        Dim definitions As IEnumerable = TryCast(source("fields"), IEnumerable)
        Dim values As ASObject = TryCast(source("values"), ASObject)
        Dim hierarchy As IEnumerable = If(source.ContainsKey("hier"), TryCast(source("hier"), IEnumerable), Nothing)
        If definitions Is Nothing OrElse values Is Nothing Then Return fields

        ' Entries that are not ASObject sort last with Integer.MaxValue and are skipped below.
        ' OrderBy is stable, so equal DisplayOrder values keep their source order.
        For Each definitionObject As Object In definitions.Cast(Of Object)().OrderBy(Function(entry)
                                                                                        Dim entryDefinition As ASObject = TryCast(entry, ASObject)
                                                                                        Return If(entryDefinition IsNot Nothing, intValue(entryDefinition, "DisplayOrder"), Integer.MaxValue)
                                                                                    End Function)
            Dim definition As ASObject = TryCast(definitionObject, ASObject)
            If definition Is Nothing OrElse Not definitionAllowed(definition, expectedEntities) OrElse Not fieldVisible(definition, values, hierarchy) Then Continue For

            Dim displayType As Integer = intValue(definition, "DisplayType")
            Dim caption As String = textValue(definition, "Caption")
            Dim item As New ASObject()
            ' Display types 8 and 11 carry the caption as a heading with no caption; every other
            ' type is the reverse.
            item("caption") = If(displayType = 8 OrElse displayType = 11, Nothing, caption)
            item("heading") = If(displayType = 8 OrElse displayType = 11, caption, Nothing)
            item("displayOrder") = intValue(definition, "DisplayOrder")
            item("displayType") = displayType

            ' For example, FieldDefKey 42 reads values("f42"), and a missing key gives Nothing.
            Dim key As String = "f" & intValue(definition, "FieldDefKey").ToString()
            item("value") = If(values.ContainsKey(key), dbValue(values(key)), Nothing)
            fields.Add(item)
        Next

        Return fields
    End Function

    ''' <summary>
    ''' A field passes only with Active exactly 1, a positive key and an AssociatedEntity equal,
    ''' ignoring case, to one expected name, so an empty name list rejects everything.
    ''' </summary>
    Private Shared Function definitionAllowed(ByVal field As ASObject, ByVal expectedEntities As String()) As Boolean
        If intValue(field, "Active") <> 1 Then Return False
        If intValue(field, "FieldDefKey") <= 0 Then Return False
        If expectedEntities Is Nothing OrElse expectedEntities.Length = 0 Then Return False

        Dim entity As String = textValue(field, "AssociatedEntity")
        Return expectedEntities.Any(Function(expectedEntity) String.Equals(entity, expectedEntity, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Function fieldVisible(ByVal field As ASObject, ByVal values As ASObject, ByVal hierarchy As IEnumerable) As Boolean
        ' DisplayWhen other than 1 means unconditional. Otherwise every hierarchy entry for this
        ' key with DisplayWhen 1 must match, and the field stays hidden if no such entry exists or
        ' a controlling value is absent.
        If intValue(field, "DisplayWhen") <> 1 Then Return True
        If hierarchy Is Nothing Then Return False

        Dim fieldDefinitionKey As Integer = intValue(field, "FieldDefKey")
        Dim hasCondition As Boolean = False
        For Each entry As Object In hierarchy
            Dim entryField As ASObject = TryCast(entry, ASObject)
            If entryField Is Nothing OrElse intValue(entryField, "FieldDefKey") <> fieldDefinitionKey OrElse intValue(entryField, "DisplayWhen") <> 1 Then Continue For
            hasCondition = True
            Dim valueKey As String = "f" & intValue(entryField, "DisplayWhenFieldDefKey").ToString()
            If Not values.ContainsKey(valueKey) Then Return False
            If Not conditionMatches(Convert.ToString(dbValue(values(valueKey))), textValue(entryField, "DisplayWhenValue"), intValue(entryField, "DisplayWhenMatchType"), intValue(entryField, "DisplayWhenFieldDefType")) Then
                Return False
            End If
        Next
        Return hasCondition
    End Function

    Private Shared Function conditionMatches(ByVal actual As String, ByVal expected As String, ByVal matchType As Integer, ByVal fieldType As Integer) As Boolean
        ' Match type 2 succeeds only when the controlling value is blank, whatever the expected
        ' text.
        If matchType = 2 Then Return String.IsNullOrWhiteSpace(actual)

        ' Every comma-separated expected choice must match. Example: with actual "Red|Blue",
        ' expected "blue, red", type 13 and match type 1, both choices are found and the result is
        ' True.
        For Each rawChoice As String In expected.Split(","c)
            Dim expectedText As String = rawChoice.Trim()
            If matchType = 0 Then
                ' Match type 0 is a case-insensitive substring test against the whole actual text.
                If actual.IndexOf(expectedText, StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            Else
                ' Field type 13 stores multiple choices separated by "|"; other types are split on
                ' commas.
                Dim separator As Char = If(fieldType = 13, "|"c, ","c)
                Dim actualValues As String() = actual.Split(separator)
                If Not actualValues.Any(Function(choice) String.Equals(choice.Trim(), expectedText, StringComparison.OrdinalIgnoreCase)) Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Parsing through text accepts both 7 and "7", while text such as "7.5" or "abc" gives 0, as a
    ''' missing key does.
    ''' </summary>
    Private Shared Function intValue(ByVal source As ASObject, ByVal name As String) As Integer
        If Not source.ContainsKey(name) OrElse source(name) Is Nothing OrElse Convert.IsDBNull(source(name)) Then Return 0
        Dim value As Integer
        If Integer.TryParse(Convert.ToString(source(name)), value) Then Return value
        Return 0
    End Function

    Private Shared Function textValue(ByVal source As ASObject, ByVal name As String) As String
        If Not source.ContainsKey(name) OrElse source(name) Is Nothing OrElse Convert.IsDBNull(source(name)) Then Return String.Empty
        Return Convert.ToString(source(name))
    End Function

    ''' <summary>
    ''' Any other value goes through Convert.ToBoolean, so True, "True" and nonzero numbers give
    ''' True.
    ''' </summary>
    Private Shared Function booleanValue(ByVal value As Object) As Boolean
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return False
        Return Convert.ToBoolean(value)
    End Function

    ''' <summary>
    ''' Whitespace-only text counts as empty, so a label of spaces does not keep an option.
    ''' </summary>
    Private Shared Function isEmpty(ByVal value As Object) As Boolean
        Return value Is Nothing OrElse Convert.IsDBNull(value) OrElse String.IsNullOrWhiteSpace(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Maps DBNull to Nothing so the outgoing objects carry a null rather than a DBNull value.
    ''' </summary>
    Private Shared Function dbValue(ByVal value As Object) As Object
        Return If(value Is Nothing OrElse Convert.IsDBNull(value), Nothing, value)
    End Function
End Class
End Namespace
