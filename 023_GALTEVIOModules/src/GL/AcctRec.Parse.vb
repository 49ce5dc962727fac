Namespace GL
  Partial Public Class AcctRec

    ''' <summary>
    ''' Reads a bank statement file that is not OFX (uploadOptions FilePath, FileFormat "CSV" or "FW"), one
    ''' transaction per non-blank line, with the same fields the OFX reader gives (FITID, DatePosted,
    ''' TypeDescription, CheckNumber, Amount, PayeeName, Memo). The options give each field's 1-based column
    ''' (CSV) or start and length (FW, ...Col/...Len); a field with no column stays blank. Amounts written
    ''' without a decimal point (AmountHasDecimal false) carry two implied decimals; a blank transaction id
    ''' becomes the line number. Header and trailer lines are returned too: the caller skips them.
    ''' </summary>
    Private Function parseFile(ByVal uploadOptions As ASObject) As ArrayList
      Dim lines As New ArrayList
      Dim fields As New Dictionary(Of String, String) From {{"FITID", "TransactionID"}, {"DatePosted", "DatePosted"},
        {"CheckNumber", "CheckNumber"}, {"Amount", "Amount"}, {"PayeeName", "PayeeInfo"}, {"Memo", "Memo"}}
      Dim fixedWidth As Boolean = u.OverrideBlank(uploadOptions("FileFormat")) = "FW"
      Dim lineNumber As Integer = 0

      Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(CStr(uploadOptions("FilePath")))
        parser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
        parser.SetDelimiters(",")
        parser.HasFieldsEnclosedInQuotes = True
        While Not parser.EndOfData
          Dim values() As String = Nothing
          Dim text As String
          If fixedWidth Then
            text = parser.ReadLine()
          Else
            values = parser.ReadFields()
            text = String.Join("", values)
          End If
          If u.OverrideBlank(text).Trim.Length = 0 Then Continue While
          lineNumber += 1

          Dim transaction As New Hashtable
          transaction("TypeDescription") = ""
          For Each field As KeyValuePair(Of String, String) In fields
            Dim col As Integer = u.OverrideBlank(uploadOptions(field.Value & "Col"), 0, "")
            Dim value As String = ""
            If col > 0 Then
              If fixedWidth Then
                Dim len As Integer = u.OverrideBlank(uploadOptions(field.Value & "Len"), 0, "")
                If col - 1 < text.Length Then value = text.Substring(col - 1, Math.Min(len, text.Length - col + 1))
              ElseIf col <= values.Length Then
                value = values(col - 1)
              End If
            End If
            transaction(field.Key) = value.Trim
          Next

          Dim amount As String = transaction("Amount")
          If Not u.OverrideBlank(uploadOptions("AmountHasDecimal"), True) AndAlso Not amount.Contains(".") AndAlso amount.Length > 0 Then
            amount = amount.PadLeft(3, "0"c)
            amount = amount.Insert(amount.Length - 2, ".")
          End If
          transaction("Amount") = If(IsNumeric(amount), CDbl(amount), 0.0)
          transaction("DatePosted") = If(IsDate(transaction("DatePosted")), CDate(transaction("DatePosted")), #1/1/1900#)
          If transaction("FITID") = "" Then transaction("FITID") = lineNumber.ToString
          lines.Add(transaction)
        End While
      End Using

      Return lines
    End Function

  End Class
End Namespace
