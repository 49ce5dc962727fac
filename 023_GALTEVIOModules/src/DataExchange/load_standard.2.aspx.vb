' Copies check print layouts from the CheckFormat table of the page's gDS DataSet into the
' database, one stored procedure call per row. LoadCheckFormats walks the rows and passes every
' column to InsertCheckFormat, which rebuilds the parameter list on the page's d object and runs
' sptCheckFormatInsert. Both methods share page state: gDS must already hold the table,
' mlCompanyKey must be set before the loop starts, and results are reported by appending HTML
' fragments to msbStatus instead of by return values or thrown exceptions.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Text
Imports GALTEVIO.Modules.DataExchange

Namespace DataExchange
Partial Public Class load_standard
	Inherits GALTEVIO.Framework.Page

  '	- - - - - datamembers

  '	- - - - - - - - - - - - - - - - - - - - - -  	- - - - - function loads CheckFormat() 
  '	created:  	9/29/2004     9:38:44 AM
  Protected Sub LoadCheckFormats()

    ' Holds the CheckFormat table taken from gDS. If gDS has no table by that name, the lookup
    ' yields Nothing, and reading its Rows throws inside the Try, so the only result is an error
    ' line in msbStatus.
    Dim oDT As DataTable
    ' Reused as the loop variable, so after the loop it still points at the last row processed.
    Dim oDR As DataRow
    Try
      '	CheckFormat
      oDT = gDS.Tables("CheckFormat")
      ' An empty table makes no database calls, yet the success line below is still appended, so
      ' "Loaded Check Formats" does not mean any row was inserted.
      For Each oDR In oDT.Rows
        ' Arguments are positional and must keep the exact order of InsertCheckFormat's
        ' parameters; for example, Stub1Y and Stub2Y sit between Detail1Y and ShowDetail2. Each
        ' column arrives as Object and is converted implicitly to the parameter's Integer, Double
        ' or String type. A DBNull, a missing column name or a non-numeric value therefore throws
        ' here, before any insert for that row. For example, a PaymentDateX of 6.5 arrives as the
        ' Double 6.5 and is sent as @PaymentDateX.
        InsertCheckFormat(oDR("FormatName"), _
            oDR("PaymentDateShow"), _
            oDR("PaymentDateX"), _
            oDR("PaymentDateY"), _
            oDR("PayToNameX"), _
            oDR("PayToNameY"), _
            oDR("PayToNameWidth"), _
            oDR("AmountX"), _
            oDR("AmountY"), _
            oDR("AmountWidth"), _
            oDR("AmountWordsX"), _
            oDR("AmountWordsY"), _
            oDR("AmountWordsWidth"), _
            oDR("AddressShow"), _
            oDR("AddressX"), _
            oDR("AddressY"), _
            oDR("AddressWidth"), _
            oDR("MemoShow"), _
            oDR("MemoX"), _
            oDR("MemoY"), _
            oDR("MemoWidth"), _
            oDR("ShowDetail1"), _
            oDR("Detail1X"), _
            oDR("Detail1Y"), _
            oDR("Stub1Y"), _
            oDR("Stub2Y"), _
            oDR("ShowDetail2"), _
            oDR("Detail2X"), _
            oDR("Detail2Y"), _
            oDR("GridHeight"), _
            oDR("ShowHeader"), _
            oDR("ColName1"), _
            oDR("ColWidth1"), _
            oDR("ColName2"), _
            oDR("ColWidth2"), _
            oDR("ColName3"), _
            oDR("ColWidth3"), _
            oDR("ColName4"), _
            oDR("ColWidth4"), _
            oDR("ColName5"), _
            oDR("ColWidth5"), _
            oDR("ColName6"), _
            oDR("ColWidth6"), _
            oDR("ColName7"), _
            oDR("ColWidth7"), _
            oDR("ColName8"), _
            oDR("ColWidth8"), _
            oDR("DetPayToShow"), _
            oDR("DetPayToX"), _
            oDR("DetPayToY"), _
            oDR("DetPayToWidth"), _
            oDR("DetPaymentDateShow"), _
            oDR("DetPaymentDateX"), _
            oDR("DetPaymentDateY"), _
            oDR("DetPaymentWidth"), _
            oDR("DetCheckNumShow"), _
            oDR("DetCheckNumX"), _
            oDR("DetCheckNumY"), _
            oDR("DetCheckNumWidth"), _
            oDR("DetMemoShow"), _
            oDR("DetMemoX"), _
            oDR("DetMemoY"), _
            oDR("DetMemoWidth"), _
            oDR("DetCheckAmtShow"), _
            oDR("DetCheckAmtX"), _
            oDR("DetCheckAmtY"), _
            oDR("DetCheckAmtWidth"), _
            oDR("FontName"), _
            oDR("FontSize"), _
            oDR("ShowCurrencySymbol"), _
            oDR("PaymentDateFormat"), _
            oDR("ShowDateFormat"))

      Next
      '	output
      msbStatus.Append("<br>Loaded Check Formats")

    Catch ex As Exception
      ' Any failure ends the whole loop: rows inserted before the failing one stay in the
      ' database, the remaining rows are skipped, and only the exception message is reported.
      msbStatus.Append("<br>Check Formats Error: " & ex.Message)
    End Try

  End Sub
  '	- - - - - - - - - - - - - - - - - - - - - -  	- - - - - function InsertCheckFormat() 
  '	purpose:  	insert check format
  '	created:  	10/1/2004     3:30:38 PM
  Protected Sub InsertCheckFormat(ByVal msFormatName As String, _
          ByVal miPaymentDateShow As Integer, _
          ByVal mdPaymentDateX As Double, _
          ByVal mdPaymentDateY As Double, _
          ByVal mdPayToNameX As Double, _
          ByVal mdPayToNameY As Double, _
          ByVal mdPayToNameWidth As Double, _
          ByVal mdAmountX As Double, _
          ByVal mdAmountY As Double, _
          ByVal mdAmountWidth As Double, _
          ByVal mdAmountWordsX As Double, _
          ByVal mdAmountWordsY As Double, _
          ByVal mdAmountWordsWidth As Double, _
          ByVal miAddressShow As Integer, _
          ByVal mdAddressX As Double, _
          ByVal mdAddressY As Double, _
          ByVal mdAddressWidth As Double, _
          ByVal miMemoShow As Integer, _
          ByVal mdMemoX As Double, _
          ByVal mdMemoY As Double, _
          ByVal mdMemoWidth As Double, _
          ByVal miShowDetail1 As Integer, _
          ByVal mdDetail1X As Double, _
          ByVal mdDetail1Y As Double, _
          ByVal mdStub1Y As Double, _
          ByVal mdStub2Y As Double, _
          ByVal miShowDetail2 As Integer, _
          ByVal mdDetail2X As Double, _
          ByVal mdDetail2Y As Double, _
          ByVal mdGridHeight As Double, _
          ByVal miShowHeader As Integer, _
          ByVal msColName1 As String, _
          ByVal mdColWidth1 As Double, _
          ByVal msColName2 As String, _
          ByVal mdColWidth2 As Double, _
          ByVal msColName3 As String, _
          ByVal mdColWidth3 As Double, _
          ByVal msColName4 As String, _
          ByVal mdColWidth4 As Double, _
          ByVal msColName5 As String, _
          ByVal mdColWidth5 As Double, _
          ByVal msColName6 As String, _
          ByVal mdColWidth6 As Double, _
          ByVal msColName7 As String, _
          ByVal mdColWidth7 As Double, _
          ByVal msColName8 As String, _
          ByVal mdColWidth8 As Double, _
          ByVal miDetPayToShow As Integer, _
          ByVal mdDetPayToX As Double, _
          ByVal mdDetPayToY As Double, _
          ByVal mdDetPayToWidth As Double, _
          ByVal miDetPaymentDateShow As Integer, _
          ByVal mdDetPaymentDateX As Double, _
          ByVal mdDetPaymentDateY As Double, _
          ByVal mdDetPaymentWidth As Double, _
          ByVal miDetCheckNumShow As Integer, _
          ByVal mdDetCheckNumX As Double, _
          ByVal mdDetCheckNumY As Double, _
          ByVal mdDetCheckNumWidth As Double, _
          ByVal miDetMemoShow As Integer, _
          ByVal mdDetMemoX As Double, _
          ByVal mdDetMemoY As Double, _
          ByVal mdDetMemoWidth As Double, _
          ByVal miDetCheckAmtShow As Integer, _
          ByVal mdDetCheckAmtX As Double, _
          ByVal mdDetCheckAmtY As Double, _
          ByVal mdDetCheckAmtWidth As Double, _
          ByVal msFontName As String, _
          ByVal mlFontSize As Integer, _
          ByVal miShowCurrencySymbol As Integer, _
          ByVal msPaymentDateFormat As String, _
          ByVal miShowDateFormat As Integer)

    ' The same d object is reused for every row of the loop, so its parameter list is reset before
    ' this row's values are added.
    d.RemoveParameters(False)
    ' The company key comes from the page member mlCompanyKey, not from the imported row, so every
    ' format loaded in this pass is stored under the current company whatever company it was
    ' exported from.
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
    ' Text values are declared as VarChar with lengths 100 for the format name, font name and date
    ' format, and 60 for each grid column name.
    d.AddParameter("@FormatName", SqlDbType.VarChar, 100, u.DBValue(msFormatName), 0, 0)
    ' The Show flags travel as Integer in VB but are declared TinyInt here, so the database
    ' accepts only 0 through 255 for them.
    d.AddParameter("@PaymentDateShow", SqlDbType.TinyInt, 16, u.DBValue(miPaymentDateShow), 0, 0)
    ' Every position and width is declared Decimal with the trailing 9 and 3, while integer and
    ' text parameters pass 0 and 0 there.
    d.AddParameter("@PaymentDateX", SqlDbType.Decimal, 16, u.DBValue(mdPaymentDateX), 9, 3)
    d.AddParameter("@PaymentDateY", SqlDbType.Decimal, 16, u.DBValue(mdPaymentDateY), 9, 3)
    d.AddParameter("@PayToNameX", SqlDbType.Decimal, 16, u.DBValue(mdPayToNameX), 9, 3)
    d.AddParameter("@PayToNameY", SqlDbType.Decimal, 16, u.DBValue(mdPayToNameY), 9, 3)
    d.AddParameter("@PayToNameWidth", SqlDbType.Decimal, 16, u.DBValue(mdPayToNameWidth), 9, 3)
    d.AddParameter("@AmountX", SqlDbType.Decimal, 16, u.DBValue(mdAmountX), 9, 3)
    d.AddParameter("@AmountY", SqlDbType.Decimal, 16, u.DBValue(mdAmountY), 9, 3)
    d.AddParameter("@AmountWidth", SqlDbType.Decimal, 16, u.DBValue(mdAmountWidth), 9, 3)
    d.AddParameter("@AmountWordsX", SqlDbType.Decimal, 16, u.DBValue(mdAmountWordsX), 9, 3)
    d.AddParameter("@AmountWordsY", SqlDbType.Decimal, 16, u.DBValue(mdAmountWordsY), 9, 3)
    d.AddParameter("@AmountWordsWidth", SqlDbType.Decimal, 16, u.DBValue(mdAmountWordsWidth), 9, 3)
    d.AddParameter("@AddressShow", SqlDbType.TinyInt, 16, u.DBValue(miAddressShow), 0, 0)
    d.AddParameter("@AddressX", SqlDbType.Decimal, 16, u.DBValue(mdAddressX), 9, 3)
    d.AddParameter("@AddressY", SqlDbType.Decimal, 16, u.DBValue(mdAddressY), 9, 3)
    d.AddParameter("@AddressWidth", SqlDbType.Decimal, 16, u.DBValue(mdAddressWidth), 9, 3)
    d.AddParameter("@MemoShow", SqlDbType.TinyInt, 16, u.DBValue(miMemoShow), 0, 0)
    d.AddParameter("@MemoX", SqlDbType.Decimal, 16, u.DBValue(mdMemoX), 9, 3)
    d.AddParameter("@MemoY", SqlDbType.Decimal, 16, u.DBValue(mdMemoY), 9, 3)
    d.AddParameter("@MemoWidth", SqlDbType.Decimal, 16, u.DBValue(mdMemoWidth), 9, 3)
    d.AddParameter("@ShowDetail1", SqlDbType.TinyInt, 16, u.DBValue(miShowDetail1), 0, 0)
    d.AddParameter("@Detail1X", SqlDbType.Decimal, 16, u.DBValue(mdDetail1X), 9, 3)
    d.AddParameter("@Detail1Y", SqlDbType.Decimal, 16, u.DBValue(mdDetail1Y), 9, 3)
    d.AddParameter("@Stub1Y", SqlDbType.Decimal, 16, u.DBValue(mdStub1Y), 9, 3)
    d.AddParameter("@Stub2Y", SqlDbType.Decimal, 16, u.DBValue(mdStub2Y), 9, 3)
    d.AddParameter("@ShowDetail2", SqlDbType.TinyInt, 16, u.DBValue(miShowDetail2), 0, 0)
    d.AddParameter("@Detail2X", SqlDbType.Decimal, 16, u.DBValue(mdDetail2X), 9, 3)
    d.AddParameter("@Detail2Y", SqlDbType.Decimal, 16, u.DBValue(mdDetail2Y), 9, 3)
    d.AddParameter("@GridHeight", SqlDbType.Decimal, 16, u.DBValue(mdGridHeight), 9, 3)
    d.AddParameter("@ShowHeader", SqlDbType.TinyInt, 16, u.DBValue(miShowHeader), 9, 3)
    ' The detail grid has a fixed eight name and width pairs; a layout with fewer columns still
    ' passes all eight slots, with whatever the row holds for the unused ones.
    d.AddParameter("@ColName1", SqlDbType.VarChar, 60, u.DBValue(msColName1), 0, 0)
    d.AddParameter("@ColWidth1", SqlDbType.Decimal, 16, u.DBValue(mdColWidth1), 9, 3)
    d.AddParameter("@ColName2", SqlDbType.VarChar, 60, u.DBValue(msColName2), 0, 0)
    d.AddParameter("@ColWidth2", SqlDbType.Decimal, 16, u.DBValue(mdColWidth2), 9, 3)
    d.AddParameter("@ColName3", SqlDbType.VarChar, 60, u.DBValue(msColName3), 0, 0)
    d.AddParameter("@ColWidth3", SqlDbType.Decimal, 16, u.DBValue(mdColWidth3), 9, 3)
    d.AddParameter("@ColName4", SqlDbType.VarChar, 60, u.DBValue(msColName4), 0, 0)
    d.AddParameter("@ColWidth4", SqlDbType.Decimal, 16, u.DBValue(mdColWidth4), 9, 3)
    d.AddParameter("@ColName5", SqlDbType.VarChar, 60, u.DBValue(msColName5), 0, 0)
    d.AddParameter("@ColWidth5", SqlDbType.Decimal, 16, u.DBValue(mdColWidth5), 9, 3)
    d.AddParameter("@ColName6", SqlDbType.VarChar, 60, u.DBValue(msColName6), 0, 0)
    d.AddParameter("@ColWidth6", SqlDbType.Decimal, 16, u.DBValue(mdColWidth6), 9, 3)
    d.AddParameter("@ColName7", SqlDbType.VarChar, 60, u.DBValue(msColName7), 0, 0)
    d.AddParameter("@ColWidth7", SqlDbType.Decimal, 16, u.DBValue(mdColWidth7), 9, 3)
    d.AddParameter("@ColName8", SqlDbType.VarChar, 60, u.DBValue(msColName8), 0, 0)
    d.AddParameter("@ColWidth8", SqlDbType.Decimal, 16, u.DBValue(mdColWidth8), 9, 3)
    ' The Det parameters place the pay-to name, payment date, check number, memo and check amount
    ' on the detail area, each with a show flag followed by X, Y and width.
    d.AddParameter("@DetPayToShow", SqlDbType.TinyInt, 16, u.DBValue(miDetPayToShow), 0, 0)
    d.AddParameter("@DetPayToX", SqlDbType.Decimal, 16, u.DBValue(mdDetPayToX), 9, 3)
    d.AddParameter("@DetPayToY", SqlDbType.Decimal, 16, u.DBValue(mdDetPayToY), 9, 3)
    d.AddParameter("@DetPayToWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetPayToWidth), 9, 3)
    d.AddParameter("@DetPaymentDateShow", SqlDbType.TinyInt, 16, u.DBValue(miDetPaymentDateShow), 0, 0)
    d.AddParameter("@DetPaymentDateX", SqlDbType.Decimal, 16, u.DBValue(mdDetPaymentDateX), 9, 3)
    d.AddParameter("@DetPaymentDateY", SqlDbType.Decimal, 16, u.DBValue(mdDetPaymentDateY), 9, 3)
    d.AddParameter("@DetPaymentWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetPaymentWidth), 9, 3)
    d.AddParameter("@DetCheckNumShow", SqlDbType.TinyInt, 16, u.DBValue(miDetCheckNumShow), 0, 0)
    d.AddParameter("@DetCheckNumX", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckNumX), 9, 3)
    d.AddParameter("@DetCheckNumY", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckNumY), 9, 3)
    d.AddParameter("@DetCheckNumWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckNumWidth), 9, 3)
    d.AddParameter("@DetMemoShow", SqlDbType.TinyInt, 16, u.DBValue(miDetMemoShow), 0, 0)
    d.AddParameter("@DetMemoX", SqlDbType.Decimal, 16, u.DBValue(mdDetMemoX), 9, 3)
    d.AddParameter("@DetMemoY", SqlDbType.Decimal, 16, u.DBValue(mdDetMemoY), 9, 3)
    d.AddParameter("@DetMemoWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetMemoWidth), 9, 3)
    d.AddParameter("@DetCheckAmtShow", SqlDbType.TinyInt, 16, u.DBValue(miDetCheckAmtShow), 0, 0)
    d.AddParameter("@DetCheckAmtX", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckAmtX), 9, 3)
    d.AddParameter("@DetCheckAmtY", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckAmtY), 9, 3)
    d.AddParameter("@DetCheckAmtWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckAmtWidth), 9, 3)
    d.AddParameter("@FontName", SqlDbType.VarChar, 100, u.DBValue(msFontName), 0, 0)
    ' Font size is sent as Int, unlike the Decimal coordinates, so a fractional size in the source
    ' row is rounded by the implicit conversion to Integer in the call above.
    d.AddParameter("@FontSize", SqlDbType.Int, 16, u.DBValue(mlFontSize), 0, 0)
    d.AddParameter("@ShowCurrencySymbol", SqlDbType.TinyInt, 16, miShowCurrencySymbol, 0, 0)
    d.AddParameter("@PaymentDateFormat", SqlDbType.VarChar, 100, u.DBValue(msPaymentDateFormat), 0, 0)
    ' The only parameter declared with an output direction, using the shorter overload that takes
    ' no size or value, so the procedure can hand a value back through it.
    d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
    d.AddParameter("@ShowDateFormat", SqlDbType.TinyInt, 16, miShowDateFormat, 0, 0)

    ' Runs once per row; a table of N rows makes N separate calls, each with its own freshly built
    ' parameter list.
    d.ExecNonQuery("sptCheckFormatInsert")


  End Sub

End Class
End Namespace
