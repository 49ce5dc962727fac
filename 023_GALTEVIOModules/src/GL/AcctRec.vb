' Serves account reconciliation requests: it reads a reconciliation and its increase and decrease
' lists, loads bank transactions from OFX, CSV or fixed-width uploads into increase and decrease
' tables, saves a reconciliation with its cleared detail, and deletes, finalizes or reopens one.
' Every public entry point starts with initRequest, returns early with response when that fails,
' and ends with setResponse. Each stored-procedure call begins with RemoveParameters before its
' own AddParameter calls, so parameters from an earlier call in the same request are never carried
' over. For uploads, each parsed line becomes a Hashtable with the same seven keys the OFX branch
' produces, so one loop can sort both into increases and decreases.
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.InEBank

Namespace GL
  Partial Public Class AcctRec
    Inherits TransactionEntryBase

#Region "Read"

    ''' <summary>
    ''' Loads a saved reconciliation by GLAccountRecKey, with 0 given as the fallback for a blank
    ''' key, and returns its header row plus its increase and decrease lists.
    ''' </summary>
    Public Overrides Function getData(ByVal request As ASObject) As ASObject
      'Create empty RecordSet and write to User

      If initRequest(request, True, False) = False Then Return response

      Dim intGlAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")

      d.RemoveParameters(False)

      d.AddParameter("@GLAccountRecKey", intGlAccountRecKey, 0, 0)

      Dim ds As DataSet = d.ExecuteDataset("sptGLAccountRecGet")

      addTable(ds.Tables(0), "header", "")

      ' Only the reconciliation key is passed here, so GlAccountKey takes its default of 0 in both
      ' list calls.
      addTable(getIncreases(intGlAccountRecKey), "increases", "")
      addTable(getDecreases(intGlAccountRecKey), "decreases", "")

      Return setResponse()

    End Function

    ''' <summary>
    ''' Builds the lists for a reconciliation that may not be saved yet, reading its fields from the
    ''' nested GLAccountRec object. Blank fields fall back to key 0, account 0, start date 1 Jan
    ''' 1900 and company -1.
    ''' </summary>
    Public Function getTransactions(ByVal request As ASObject) As ASObject
      Dim GLAccountRec As ASObject
      Dim glAccountRecKey As Long
      Dim glAccountKey As Long
      Dim startDate As Date
      Dim glCompanyKey As Long

      If initRequest(request, True, False) = False Then Return response

      GLAccountRec = parms("GLAccountRec")
      glAccountRecKey = u.OverrideBlank(GLAccountRec("GLAccountRecKey"), 0, "")
      glAccountKey = u.OverrideBlank(GLAccountRec("GLAccountKey"), 0, "")
      startDate = u.OverrideBlank(GLAccountRec("StartDate"), DateSerial(1900, 1, 1), "")
      glCompanyKey = u.OverrideBlank(GLAccountRec("GLCompanyKey"), -1, "")

      addTable(getIncreases(glAccountRecKey, glAccountKey), "increases", "")
      addTable(getDecreases(glAccountRecKey, glAccountKey), "decreases", "")
      ' An unsaved reconciliation has key 0 here, which sends getAcctInfo down its account-based
      ' branch.
      addTable(getAcctInfo(glAccountRecKey, glAccountKey, startDate, glCompanyKey), "acctInfo", "")

      Return setResponse()

    End Function

    Private Function getIncreases(ByVal GlAccountRecKey As Long, Optional ByVal GlAccountKey As Long = 0) As DataTable
      d.RemoveParameters(False)
      d.AddParameter("@GLAccountRecKey", GlAccountRecKey, 0, 0)
      d.AddParameter("@GLAccountKey", GlAccountKey, 0, 0)
      Return d.ExecuteDataTable("sptGLAccountRecIncreaseList")
    End Function

    ''' <summary>
    ''' Drops zero-amount rows. ToTable copies only the rows the filter leaves visible, so a result
    ''' of amounts 50, 0 and -12 comes back with two rows.
    ''' </summary>
    Private Function getDecreases(ByVal GlAccountRecKey As Long, Optional ByVal GlAccountKey As Long = 0) As DataTable
      Dim table As DataTable
      d.RemoveParameters(False)
      d.AddParameter("@GLAccountRecKey", GlAccountRecKey, 0, 0)
      d.AddParameter("@GLAccountKey", GlAccountKey, 0, 0)

      table = d.ExecuteDataTable("sptGLAccountRecDecreaseList")
      Dim dv As DataView = table.DefaultView
      dv.RowFilter = "Amount <> 0"
      table = dv.ToTable

      Return table
    End Function

    ''' <summary>
    ''' A saved reconciliation (key above 0) is read from sptGLAccountRecGet. Otherwise
    ''' sptGLAccountGetRecInfo is called with the company, account, start date and GL company. Only
    ''' the first result table is returned.
    ''' </summary>
    Public Function getAcctInfo(ByVal GlAccountRecKey As Long, ByVal GLAccountKey As Long, ByVal StartDate As Date, ByVal GLCompanyKey As Long) As DataTable


      d.RemoveParameters(False)
      Dim ds As DataSet

      'Add params based on if this is an open or closed rec
      Dim proc As String
      If GlAccountRecKey > 0 Then
        d.AddParameter("@GLAccountRecKey", GlAccountRecKey, 0, 0)
        proc = "sptGLAccountRecGet"
      Else
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@GLAccountKey", GLAccountKey, 0, 0)
        d.AddParameter("@StartDate", StartDate, 0, 0)
        d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)

        proc = "sptGLAccountGetRecInfo"

      End If

      ds = d.ExecuteDataset(proc)
      dt = ds.Tables(0)

      Return dt

    End Function

    ''' <summary>
    ''' Parses an uploaded statement and splits its transactions into increase and decrease tables.
    ''' Any exception becomes a single row error, and the response is still returned.
    ''' </summary>
    Public Function getBankTransactions(ByVal request As ASObject) As ASObject

      If initRequest(request, True, False) = False Then Return response
      Try
        Dim acctRec As ASObject = parms("GLAccountRec")

        Dim uploadOptions As ASObject = parms("UploadOptions")

        Dim incTable As DataTable = createTransactionTable()
        Dim decTable As DataTable = createTransactionTable()

        Dim parsedList As New ArrayList

        ' Any FileFormat other than OFX, CSV or FW leaves parsedList empty, so both tables come
        ' back with no rows.
        Select Case uploadOptions("FileFormat")
          Case "OFX"
            Dim bs As New Bankstatement
            bs.RuntimeLicense = "YOUR_INEBANK_RUNTIME_LICENSE"
            bs.ReadOFXDataFile(uploadOptions("FilePath"))
            ' The OFX ledger and available balances and their dates go into the response data next
            ' to the transactions.
            data("LedgerBalance") = bs.LedgerBalance
            data("LedgerBalanceDate") = bs.LedgerBalanceDate
            data("AvailableBalance") = bs.AvailableBalance
            data("AvailableBalanceDate") = bs.AvailableBalanceDate

            For Each trans As TransactionDetail In bs.Transactions

              Dim o As New Hashtable
              o.Add("FITID", trans.FITID)
              o.Add("DatePosted", trans.DatePosted)
              o.Add("TypeDescription", trans.TypeDescription)
              o.Add("CheckNumber", trans.CheckNumber)
              o.Add("Amount", trans.Amount)
              o.Add("PayeeName", trans.PayeeName)
              o.Add("Memo", trans.Memo)

              parsedList.Add(o)

            Next

          Case "CSV", "FW"
            parsedList = parseFile(uploadOptions)
            ' Only CSV and fixed-width uploads save their layout settings to the account, and only
            ' after the file has been parsed.
            updateUploadOptions(uploadOptions, acctRec("GLAccountKey"))
        End Select
        'Check the count & trailer count from uploadoptions
        'Remove uploadOptions("HeaderCount") lines from the top and 
        'uploadoptions("TrailerCount") lines from the bottom of the array before processing

        For x = 0 To parsedList.Count - 1

          ' Header rows are skipped by index, and this applies to OFX lists too. With HeaderCount
          ' 2, entries 0 and 1 are skipped.
          If x < u.OverrideBlank(uploadOptions("HeaderCount"), 0, "") Then Continue For
          If u.OverrideBlank(uploadOptions("TrailerCount"), 0, "") > 0 Then
            ' With 10 parsed entries and TrailerCount 1, the loop stops at index 9, so the last
            ' entry is never processed.
            If x >= u.OverrideBlank(parsedList.Count - uploadOptions("TrailerCount")) Then Exit For
          End If

          Dim transaction As Hashtable = parsedList(x)
          Dim incDec As String
          ' A positive amount is an Increase unless the file lists withdrawals as positive, in
          ' which case it becomes a negative Decrease. In that mode a negative amount is flipped
          ' into a positive Increase. Every other case, including zero, is a Decrease.
          If u.OverrideBlank(transaction("Amount"), 0, "") > 0 Then
            If uploadOptions("FileContents") = "withdrawls_positive" Then
              'Imported file contains Debits as positive numbers and Credits as negatives. 
              'This flips the +/- to be compatible with the transaction load logic.
              incDec = "Decrease"
              transaction("Amount") *= -1
            Else
              incDec = "Increase"
            End If
          ElseIf uploadOptions("FileContents") = "withdrawls_positive" AndAlso u.OverrideBlank(transaction("Amount"), 0, "") < 0 Then
            'Imported file contains Credits as negatives; flip them to positive Increases.
            incDec = "Increase"
            transaction("Amount") *= -1
          Else
            'In QB, imports go directly to Accounts, and so have no +/- 
            'assigned to them. If there are not +/- numbers, then Increases are automatically set to Positive,
            'so we should assume that anything not Positive should be a Negative. The QB export spec doc
            'we got from a client also made this assumption. 
            'See build task: b30041 for additional details
            incDec = "Decrease"
          End If

          ' NewRow only creates a row with the chosen table's schema; the row is added to that
          ' table further down.
          Dim row As DataRow
          If incDec = "Increase" Then
            row = incTable.NewRow
          Else
            row = decTable.NewRow
          End If

          row("FITID") = transaction("FITID")
          row("DatePosted") = transaction("DatePosted")
          row("TypeDescription") = transaction("TypeDescription")
          row("CheckNumber") = transaction("CheckNumber")
          row("Amount") = transaction("Amount")
          row("PayeeName") = transaction("PayeeName")
          row("Memo") = transaction("Memo")
          ' UnmatchedType keeps the classification, so each row carries whether it came out as an
          ' Increase or a Decrease.
          row("UnmatchedType") = incDec

          If incDec = "Decrease" Then
            ' Decreases are stored as positive amounts. A file amount of -40 becomes 40 in the
            ' decrease table, and in withdrawals-positive mode 25 becomes -25 above and then 25
            ' here.
            row("Amount") *= -1
            decTable.Rows.Add(row)
          Else
            incTable.Rows.Add(row)
          End If

        Next

        addTable(incTable, "increases", "")
        addTable(decTable, "decreases", "")
      Catch ex As Exception
        appendError(ex.Message, "row", "", "")
      End Try
      Return setResponse()
    End Function

    ''' <summary>
    ''' Turns one uploaded line into the seven transaction fields. TransactionCount is Static, so it
    ''' keeps growing across calls rather than restarting for each file, and that running count is
    ''' the fallback FITID when a line has no transaction ID.
    ''' </summary>
    Private Function parseLine(ByVal BankData As ASObject, ByVal Line As String) As Hashtable
      Dim t As New Hashtable

      Static TransactionCount As Long = 0
      TransactionCount += 1
      Select Case BankData("FileFormat")
        Case "FW"
          t.Add("FITID", getFWLineData(BankData, Line, "FITID", TransactionCount))
          t.Add("DatePosted", getFWLineData(BankData, Line, "DatePosted", DateSerial(1900, 1, 1)))
          t.Add("TypeDescription", getFWLineData(BankData, Line, "TypeDescription", ""))
          t.Add("CheckNumber", getFWLineData(BankData, Line, "CheckNumber", ""))
          t.Add("Amount", getFWLineData(BankData, Line, "Amount", 0.0))
          t.Add("PayeeName", getFWLineData(BankData, Line, "PayeeName", ""))
          t.Add("Memo", getFWLineData(BankData, Line, "Memo", ""))
        Case "CSV"
          'remove commas surrounded by double quotes
          cleanCSVLine(Line)

          t.Add("FITID", getCSVLineData(BankData, Line, "FITID", TransactionCount))
          t.Add("DatePosted", getCSVLineData(BankData, Line, "DatePosted"))
          t.Add("TypeDescription", getCSVLineData(BankData, Line, "TypeDescription"))
          t.Add("CheckNumber", getCSVLineData(BankData, Line, "CheckNumber"))
          t.Add("Amount", getCSVLineData(BankData, Line, "Amount"))
          t.Add("PayeeName", getCSVLineData(BankData, Line, "PayeeName"))
          t.Add("Memo", getCSVLineData(BankData, Line, "Memo"))
      End Select
      Return t
    End Function

    ''' <summary>
    ''' Reads a field at a fixed position. The configured column is 1-based and gets a configured
    ''' length, so AmountCol 10 with AmountLen 8 reads Substring(9, 8). The value is trimmed, then
    ''' converted to a number or date where the field calls for it.
    ''' </summary>
    Private Function getFWLineData(ByVal BankData As ASObject, ByVal Line As String, ByVal Field As String, Optional ByVal OverrideData As Object = Nothing) As Object
      Dim result As Object = ""
      Dim column As Integer
      Dim length As Integer
      Dim isDate As Boolean = False
      Dim isNumber As Boolean = False
      Dim containsDecimal As Boolean = False

      Select Case Field
        Case "Amount"
          column = BankData("AmountCol")
          length = BankData("AmountLen")
          isNumber = True
          ' A decimal point gets inserted only when the settings say the amount has no decimal.
          containsDecimal = Not BankData("AmountHasDecimal")
        Case "DatePosted"
          column = BankData("DatePostedCol")
          length = BankData("DatePostedLen")
          isDate = True
        Case "CheckNumber"
          column = BankData("CheckNumberCol")
          length = BankData("CheckNumberLen")
        Case "FITID"
          column = BankData("TransactionIDCol")
          length = BankData("TransactionIDLen")
        Case "PayeeName"
          column = BankData("PayeeInfoCol")
          length = BankData("PayeeInfoLen")
        Case "Memo"
          column = BankData("MemoCol")
          length = BankData("MemoLen")
        ' An unrecognised field reads a zero-length substring, so it always yields an empty value
        ' before the fallback.
        Case Else
          'Number column in file starts at 1, strings start at 0
          column = 1
          length = 0
      End Select

      ' A column of 0 or below is treated as column 1.
      If column < 1 Then column = 1
      column -= 1

      ' A field that runs past the end of the line is read as empty. On a 30-character line,
      ' column 25 with length 10 needs 34 characters, so nothing is read.
      If column + length > Line.Length Then
        column = 0
        length = 0
      End If

      result = u.OverrideBlank(Line.Substring(column, length).Trim, OverrideData)

      ' Implied cents: "12345" becomes "123.45", and "7" is padded to "07" and becomes ".07".
      If containsDecimal = True And Not result.ToString.Contains(".") Then
        'If there's no decimal, insert one two spots from the end
        While result.ToString.Length < 2
          result = "0" & result
        End While
        result = result.ToString.Insert(result.ToString.Length - 2, ".")
      End If

      If isNumber = True Then
        ' A non-numeric amount becomes 0 instead of raising an error.
        If IsNumeric(result) Then
          result = CDbl(result)
        Else
          result = CDbl(0)
        End If
      End If

      ' Text that is not already a date is reduced to its digits and read as MMDDYY. "020324"
      ' becomes 3 Feb 2024, and "023024" is clamped to 29 Feb 2024. A month such as 13 makes
      ' DaysInMonth throw, which falls back to 1 Jan 1900.
      If isDate = True Then
        If Microsoft.VisualBasic.Information.IsDate(result) Then
          result = CDate(result)
        Else
          'Try to parse date text into a Date Object
          Dim cleanDate As String = ""
          For Each c As Char In result.ToString.ToCharArray
            If IsNumeric(c) Then cleanDate &= c
          Next

          result = cleanDate
          Dim dtMonth As Object = result.ToString.Substring(0, 2)
          Dim dtDay As Object = result.ToString.Substring(2, 2)
          Dim dtYear As Object = result.ToString.Substring(4, 2)

          If Not IsNumeric(dtMonth) Then dtMonth = 1
          If Not IsNumeric(dtDay) Then dtDay = 1
          If Not IsNumeric(dtYear) Then dtYear = 1900
          ' Two-digit years always land in 2000–2099, so 99 becomes 2099.
          If CInt(dtYear) < 100 Then dtYear = CInt(dtYear) + 2000

          Try
            If DateTime.DaysInMonth(dtYear, dtMonth) < dtDay Then
              dtDay = DateTime.DaysInMonth(dtYear, dtMonth)
            End If
            result = New Date(dtYear, dtMonth, dtDay)
          Catch ex As Exception
            result = New Date(1900, 1, 1)
          End Try
        End If
      End If

      Return result

    End Function

    ''' <summary>
    ''' Reads a CSV field by its 1-based column after splitting on commas. A column of 0, or one
    ''' beyond the line's cells, gives an empty value. When no fallback is given, the cell itself
    ''' serves as the fallback.
    ''' </summary>
    Private Function getCSVLineData(ByVal BankData As ASObject, ByVal Line As String, ByVal Field As String, Optional ByVal OverrideData As Object = Nothing) As Object

      Dim br As Object
      'Split will put data from comma delimited strings into an array

      Dim LineArray() As String = Line.Split({","c})

      Dim column As Integer

      Dim isDate As Boolean = False
      Dim isNumber As Boolean = False
      Dim containsDecimal As Boolean = False
      Dim isTransactionID As Boolean = False

      Select Case Field
        Case "Amount"
          column = BankData("AmountCol")
          isNumber = True
          containsDecimal = Not BankData("AmountHasDecimal")
        Case "DatePosted"
          column = BankData("DatePostedCol")
          isDate = True
        Case "CheckNumber"
          column = BankData("CheckNumberCol")
        Case "FITID"
          column = BankData("TransactionIDCol")
          isTransactionID = True
        Case "PayeeName"
          column = BankData("PayeeInfoCol")
        Case "Memo"
          column = BankData("MemoCol")

        Case Else
          column = 0

      End Select

      'Number column in file starts at 1, arrays start at 0
      If column > 0 Then
        ' On a line with 3 cells, column 3 reads the last cell and column 4 reads nothing.
        If Not LineArray.Length < column Then
          br = LineArray(column - 1)
        End If
      End If

      'Use the Overrideblank logic to return the OverrideData if the resulting cell is empty
      If br Is Nothing Then br = ""
      ' Implied cents apply only to non-empty cells, so "1999" becomes "19.99" and an empty cell
      ' stays empty.
      If containsDecimal = True AndAlso br.ToString.Length > 0 AndAlso Not br.ToString.Contains(".") Then
        'If there's no decimal, insert one two spots from the end
        While br.ToString.Length < 2
          br = "0" & br
        End While
        br = br.ToString.Insert(br.ToString.Length - 2, ".")
      End If
      If OverrideData Is Nothing Then OverrideData = br

      ' Turns the marker that cleanCSVLine put in place of quoted commas back into real commas.
      Return u.OverrideBlank(br.Replace("\*\", ","), OverrideData)

    End Function

    ''' <summary>
    ''' Works in two passes. The first toggles a quote state at each double quote and writes quoted
    ''' commas as the \*\ marker. The second strips quotes that wrap a whole cell, so "Smith,
    ''' J",10.00 becomes Smith\*\ J,10.00.
    ''' </summary>
    Private Sub cleanCSVLine(ByRef Line As String)
      'remove any commas surrounded by double quotes
      'then replace any other double quotes
      Dim chars() As Char = Line.ToCharArray
      Dim str As String = ""
      Dim inquote As Boolean
      For Each c In chars
        If c = """" Then inquote = Not inquote
        If inquote = True And c = "," Then
          str &= "\*\" ' i.e. this is not a delimiter
        Else
          str &= c
        End If
      Next

      ' An odd number of quotes leaves the quote state open at the end of the line, which is what
      ' a quoted field broken across lines looks like.
      If inquote = True Then Throw New Exception("This file contains line breaks within data fields. This is not supported. Please edit the file and try again.")

      Line = str

      'Now remove any other beginning/trailing double quotes
      str = ""
      ' Commas left at this point are real delimiters only, because quoted ones were already
      ' encoded.
      Dim lsplit As String() = Line.Split(",")

      For Each s As String In lsplit
        If s.Length > 0 Then
          If s.Substring(0, 1) = """" And s.Substring(s.Length - 1) = """" Then
            s = s.Substring(1, s.Length - 2)
          End If
        End If

        If str.Length > 0 Then str &= ","
        str &= s

      Next

      Line = str

    End Sub

    ''' <summary>
    ''' Both upload tables share this schema. Entity and EntityKey are created but never filled in
    ''' this code.
    ''' </summary>
    Private Function createTransactionTable() As DataTable
      Dim table As New DataTable

      table.Columns.Add("Entity", System.Type.GetType("System.String"))
      table.Columns.Add("EntityKey", System.Type.GetType("System.Int32"))
      table.Columns.Add("FITID", System.Type.GetType("System.String"))
      table.Columns.Add("DatePosted", System.Type.GetType("System.DateTime"))
      table.Columns.Add("TypeDescription", System.Type.GetType("System.String"))
      table.Columns.Add("CheckNumber", System.Type.GetType("System.String"))
      table.Columns.Add("Amount", System.Type.GetType("System.Double"))
      table.Columns.Add("PayeeName", System.Type.GetType("System.String"))
      table.Columns.Add("Memo", System.Type.GetType("System.String"))
      table.Columns.Add("UnmatchedType", System.Type.GetType("System.String"))

      Return table

    End Function

#End Region

#Region "Update and Delete"

    ''' <summary>
    ''' Saves the header, deletes the existing detail and inserts the submitted increases and then
    ''' the decreases, all inside one transaction. Any error rolls the whole save back, while
    ''' warnings alone still commit and set ReloadData.
    ''' </summary>
    Public Overrides Function updateData(ByVal request As ASObject) As ASObject

      If initRequest(request, True, False) = False Then Return response

      Dim key As Long = -1

      Dim GLAccountRec As ASObject = parms("glaccountrec")
      Dim increases As Array = parms("increases")
      Dim decreases As Array = parms("decreases")

      ' AutoCloseConnection is turned off before BeginTransaction so every step below runs in the
      ' same transaction. CloseConnection at the end of the method closes the connection.
      d.AutoCloseConnection = False
      d.BeginTransaction()

      key = updateAcctRec(GLAccountRec)

      ' updateAcctRec returns -9999 after an exception and a negative value on procedure failure,
      ' so only a positive key goes on to the detail steps.
      If key > 0 Then

        Try
          d.RemoveParameters(False)
          d.AddParameter("@GLAccountRecKey", key, 0, 0)
          ' Old detail is cleared first, so the saved detail ends up holding only the rows
          ' submitted in this request.
          d.ExecNonQuery("sptGLAccountRecDeleteDetail")
        Catch ex As Exception
          appendError(ex.Message, "row", "", "")
        End Try

        If response.ContainsKey("errors") = False Then insertAcctRecDetail(increases, key)
        ' Decreases are inserted only when nothing before them, increases included, has recorded
        ' an error.
        If response.ContainsKey("errors") = False Then insertAcctRecDetail(decreases, key)

      End If

      If response.ContainsKey("errors") = True Then
        d.RollbackTransaction()
      Else

        response("key") = key

        If response.ContainsKey("warnings") = True Then response("ReloadData") = True
        d.CommitTransaction()
      End If
      d.CloseConnection()

      Return setResponse()

    End Function


    ''' <summary>
    ''' Sends every reconciliation field to sptGLAccountRecUpdate and takes its return value as the
    ''' key. The starting value of -9999 is what comes back when an exception happens before that
    ''' value is read.
    ''' </summary>
    Private Function updateAcctRec(ByVal val As ASObject) As Long

      Dim key As Long = -9999

      Try
        d.RemoveParameters(False)

        d.AddParameter("@GLAccountRecKey", SqlDbType.Int, 16, u.OverrideBlank(val("GLAccountRecKey")), 0, 0)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
        d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.DBValue(val("GLAccountKey")), 0, 0)
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, u.DBValue(val("StartDate")), 0, 0)
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, u.DBValue(val("EndDate")), 0, 0)
        d.AddParameter("@StartBalance", SqlDbType.Money, 16, u.DBValue(val("StartBalance")), 0, 0)
        d.AddParameter("@EndBalance", SqlDbType.Money, 16, u.DBValue(val("EndBalance")), 0, 0)
        d.AddParameter("@OtherIncrease", SqlDbType.Money, 16, u.DBValue(val("OtherIncrease")), 0, 0)
        d.AddParameter("@OtherDecrease", SqlDbType.Money, 16, u.DBValue(val("OtherDecrease")), 0, 0)
        d.AddParameter("@Comments", SqlDbType.Text, Integer.MaxValue, u.DBValue(val("Comments")), 0, 0)
        d.AddParameter("@FilterStart", SqlDbType.SmallDateTime, 16, u.DBValue(val("FilterStart")), 0, 0)
        d.AddParameter("@FilterEnd", SqlDbType.SmallDateTime, 16, u.DBValue(val("FilterEnd")), 0, 0)
        d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(val("GLCompanyKey")), 0, 0)
        d.AddParameter("@OpeningRec", SqlDbType.TinyInt, 1, u.DBValue(val("OpeningRec")), 0, 0)
        d.AddParameter("@OpeningUncleared", SqlDbType.Money, 16, u.DBValue(val("OpeningUncleared")), 0, 0)
        d.AddParameter("@OpeningCleared", SqlDbType.Money, 16, u.DBValue(val("OpeningCleared")), 0, 0)

        d.ExecNonQuery("sptGLAccountRecUpdate")

        key = d.ReturnValue

        If key < 0 Then appendError("There was an error updating this Account Reconciliation", "row", "", "")

      Catch ex As Exception
        appendError(ex.Message, "row", "", "")
      End Try

      Return key

    End Function

    ''' <summary>
    ''' Saves only rows whose SaveCleared is 1. A return of -1 is recorded as a warning, so
    ''' updateData still commits. An exception stops the remaining rows and records an error, which
    ''' causes the rollback.
    ''' </summary>
    Private Sub insertAcctRecDetail(ByVal val As Array, AcctRecKey As Long)
      Try
        For Each o As ASObject In val
          If o("SaveCleared") = 1 Then
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountRecKey", AcctRecKey, 0, 0)
            d.AddParameter("@Type", o("Type"), 0, 0)
            d.AddParameter("@Key", o("TransactionKey"), 0, 0)
            d.ExecNonQuery("sptGLAccountRecAddDetail")
            If d.ReturnValue < 0 Then
              Select Case d.ReturnValue

                Case -1
                  appendWarning("At least one transaction could not be saved because it was cleared in another reconciliation", "", 0, "")

              End Select

            End If
          End If
        Next
      Catch ex As Exception
        appendError(ex.Message, "row", "", "")
      End Try
    End Sub

    ''' <summary>
    ''' Stores the upload layout on the account as one pipe-separated string of 17 settings. Their
    ''' order defines the stored format, so reordering them changes the saved value.
    ''' </summary>
    Private Sub updateUploadOptions(ByVal BankData As ASObject, ByVal GLAccountKey As Long)
      Dim data As String = ""

      data = "" _
        & BankData("FileFormat") & "|" _
        & BankData("AmountCol") & "|" _
        & BankData("AmountLen") & "|" _
        & BankData("AmountHasDecimal") & "|" _
        & BankData("DatePostedCol") & "|" _
        & BankData("DatePostedLen") & "|" _
        & BankData("TransactionIDCol") & "|" _
        & BankData("TransactionIDLen") & "|" _
        & BankData("CheckNumberCol") & "|" _
        & BankData("CheckNumberLen") & "|" _
        & BankData("PayeeInfoCol") & "|" _
        & BankData("PayeeInfoLen") & "|" _
        & BankData("MemoCol") & "|" _
        & BankData("MemoLen") & "|" _
        & BankData("HeaderCount") & "|" _
        & BankData("TrailerCount") & "|" _
        & BankData("FileContents")

      d.RemoveParameters(False)
      d.AddParameter("@FIData", data, 0, 0)
      d.AddParameter("@GLAccountKey", GLAccountKey, 0, 0)
      ' This is an inline parameterized UPDATE rather than a stored procedure, and it writes only
      ' the FIData column of the one account.
      d.ExecNonQuery(CommandType.Text, "UPDATE tGLAccount SET FIData = @FIData WHERE GLAccountKey = @GLAccountKey", True)

    End Sub

    ''' <summary>
    ''' Deletes a reconciliation and turns the procedure's negative return codes into user messages.
    ''' -101 and -102 mean the linked journal entry is posted or reversed, -2 means the
    ''' reconciliation is finalized, and -1 means its transactions are still cleared.
    ''' </summary>
    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject

      If initRequest(request, True, False) = False Then Return response

      Try
        d.RemoveParameters(False)

        d.AddParameter("@GLAccountRecKey", u.OverrideBlank(parms("GLAccountRecKey"), 0, ""), 0, 0)

        d.ExecNonQuery("sptGLAccountRecDelete")

        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -101

              appendError("This Account Reconciliation can not be deleted because it is associated with a Journal Entry that has been posted", "row", "", "")

            Case -102

              appendError("This Account Reconciliation can not be deleted because it is associated with a Journal Entry that has been reversed", "row", "", "")

            Case -2

              appendError("You may not delete a finalized Account Reconciliation", "row", "", "")

            Case -1

              appendError("You must unclear the transactions before deleting the Account Reconciliation", "row", "", "")

            Case Else

              appendError("An unknown error occurred when attempting to delete this Account Reconciliation", "row", "", "")

          End Select
        End If

      Catch ex As Exception
        appendError(ex.Message, "row", "", "")
      End Try

      Return setResponse()

    End Function

    ''' <summary>
    ''' Only exceptions are reported here, because the procedure's return value is not checked.
    ''' </summary>
    Public Function finalize(ByVal request As ASObject) As ASObject

      If initRequest(request, True, False) = False Then Return response

      Dim key As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")

      Try
        d.RemoveParameters(False)

        d.AddParameter("@GLAccountRecKey", key, 0, 0)

        d.ExecNonQuery("sptGLAccountRecFinalize")

      Catch ex As Exception
        appendError(ex.Message, "row", "", "")
      End Try

      Return setResponse()

    End Function

    Public Function reopen(ByVal request As ASObject) As ASObject

      If initRequest(request, True, False) = False Then Return response

      Dim key As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")

      Try
        d.RemoveParameters(False)
        d.AddParameter("@GLAccountRecKey", key, 0, 0)
        ' @GLClosedDate is an output parameter, so the blocking close date can be shown in the
        ' error message.
        d.AddParameter("@GLClosedDate", SqlDbType.Date, ParameterDirection.Output)

        d.ExecNonQuery("sptGLAccountRecReOpen")

        ' Today is given as the fallback when the procedure returns no close date.
        Dim closedDate As Date = u.OverrideBlank(d.GetParameterValue("@GLClosedDate"), Today, "")

        If d.ReturnValue < 0 Then appendError("You can not reopen a reconciliation prior to the GL Close Date " & u.ToLocalDate(closedDate, -1), "row", "", "")
      Catch ex As Exception
        appendError(ex.Message, "row", "", "")
      End Try

      Return setResponse()

    End Function

#End Region

  End Class
End Namespace
