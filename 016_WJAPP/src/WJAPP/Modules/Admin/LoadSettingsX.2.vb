' Copies check-format rows from the received "CheckFormat" table into storage by calling
' InsertCheckFormat once per row, then records the outcome in the shared msbStatus builder. Each
' row is an ASObject read by column name, and each column value passes through u.OverrideNull
' before being handed on by position. An exception during the loop ends it and is reported in
' msbStatus rather than raised to the caller.
Imports wjCommon
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Namespace WJAPP.Modules.Admin
  Partial Public Class LoadSettingsX
    Inherits RemoteObjectHandler

#Region "Members"

#End Region

#Region "Methods"

#Region "Payee Data"

    ' CheckFormats --------------------------------------------------------------------
    Protected Sub LoadCheckFormats()
      ' The cast is outside the Try, so a non-array value raises InvalidCastException to the
      ' caller. A Nothing entry casts to Nothing and instead fails at the For Each, where the
      ' Catch reports it.
      Dim aryCheckFormat As Array = CType(tables("CheckFormat"), Array)
      ' One Try wraps the whole loop, so the first failing row stops processing and later rows are
      ' not attempted.
      Try
        ' Each element must be an ASObject; any other element type throws inside the Try and is
        ' reported as an error.
        For Each oCheckFormat As ASObject In aryCheckFormat
          ' Arguments are positional and must stay in InsertCheckFormat's parameter order: the
          ' name, then position and width values for each check element with its Show flag where
          ' present, then column names and widths 1 to 8, detail fields, and font and date
          ' settings. Flags and FontSize go through CInt, which rounds halves to even, so 2.5
          ' becomes 2 and 3.5 becomes 4.
          InsertCheckFormat(u.OverrideNull(oCheckFormat("FormatName"), ""), CInt(u.OverrideNull(oCheckFormat("PaymentDateShow"), 0)), u.OverrideNull(oCheckFormat("PaymentDateX"), 0.0, 4), u.OverrideNull(oCheckFormat("PaymentDateY"), 0.0, 4), u.OverrideNull(oCheckFormat("PayToNameX"), 0.0, 4), u.OverrideNull(oCheckFormat("PayToNameY"), 0.0, 4), u.OverrideNull(oCheckFormat("PayToNameWidth"), 0.0, 4), u.OverrideNull(oCheckFormat("AmountX"), 0.0, 4), u.OverrideNull(oCheckFormat("AmountY"), 0.0, 4), u.OverrideNull(oCheckFormat("AmountWidth"), 0.0, 4), u.OverrideNull(oCheckFormat("AmountWordsX"), 0.0, 4), u.OverrideNull(oCheckFormat("AmountWordsY"), 0.0, 4), u.OverrideNull(oCheckFormat("AmountWordsWidth"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("AddressShow"), 0)), u.OverrideNull(oCheckFormat("AddressX"), 0.0, 4), u.OverrideNull(oCheckFormat("AddressY"), 0.0, 4), u.OverrideNull(oCheckFormat("AddressWidth"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("MemoShow"), 0)), u.OverrideNull(oCheckFormat("MemoX"), 0.0, 4), u.OverrideNull(oCheckFormat("MemoY"), 0.0, 4), u.OverrideNull(oCheckFormat("MemoWidth"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("ShowDetail1"), 0)), u.OverrideNull(oCheckFormat("Detail1X"), 0.0, 4), u.OverrideNull(oCheckFormat("Detail1Y"), 0.0, 4), u.OverrideNull(oCheckFormat("Stub1Y"), 0.0, 4), u.OverrideNull(oCheckFormat("Stub2Y"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("ShowDetail2"), 0)), u.OverrideNull(oCheckFormat("Detail2X"), 0.0, 4), u.OverrideNull(oCheckFormat("Detail2Y"), 0.0, 4), u.OverrideNull(oCheckFormat("GridHeight"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("ShowHeader"), 0)), u.OverrideNull(oCheckFormat("ColName1"), ""), u.OverrideNull(oCheckFormat("ColWidth1"), 0.0, 4), u.OverrideNull(oCheckFormat("ColName2"), ""), u.OverrideNull(oCheckFormat("ColWidth2"), 0.0, 4), u.OverrideNull(oCheckFormat("ColName3"), ""), u.OverrideNull(oCheckFormat("ColWidth3"), 0.0, 4), u.OverrideNull(oCheckFormat("ColName4"), ""), u.OverrideNull(oCheckFormat("ColWidth4"), 0.0, 4), u.OverrideNull(oCheckFormat("ColName5"), ""), u.OverrideNull(oCheckFormat("ColWidth5"), 0.0, 4), u.OverrideNull(oCheckFormat("ColName6"), ""), u.OverrideNull(oCheckFormat("ColWidth6"), 0.0, 4), u.OverrideNull(oCheckFormat("ColName7"), ""), u.OverrideNull(oCheckFormat("ColWidth7"), 0.0, 4), u.OverrideNull(oCheckFormat("ColName8"), ""), u.OverrideNull(oCheckFormat("ColWidth8"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("DetPayToShow"), 0)), u.OverrideNull(oCheckFormat("DetPayToX"), 0.0, 4), u.OverrideNull(oCheckFormat("DetPayToY"), 0.0, 4), u.OverrideNull(oCheckFormat("DetPayToWidth"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("DetPaymentDateShow"), 0)), u.OverrideNull(oCheckFormat("DetPaymentDateX"), 0.0, 4), u.OverrideNull(oCheckFormat("DetPaymentDateY"), 0.0, 4), u.OverrideNull(oCheckFormat("DetPaymentWidth"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("DetCheckNumShow"), 0)), u.OverrideNull(oCheckFormat("DetCheckNumX"), 0.0, 4), u.OverrideNull(oCheckFormat("DetCheckNumY"), 0.0, 4), u.OverrideNull(oCheckFormat("DetCheckNumWidth"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("DetMemoShow"), 0)), u.OverrideNull(oCheckFormat("DetMemoX"), 0.0, 4), u.OverrideNull(oCheckFormat("DetMemoY"), 0.0, 4), u.OverrideNull(oCheckFormat("DetMemoWidth"), 0.0, 4), CInt(u.OverrideNull(oCheckFormat("DetCheckAmtShow"), 0)), u.OverrideNull(oCheckFormat("DetCheckAmtX"), 0.0, 4), u.OverrideNull(oCheckFormat("DetCheckAmtY"), 0.0, 4), u.OverrideNull(oCheckFormat("DetCheckAmtWidth"), 0.0, 4), u.OverrideNull(oCheckFormat("FontName"), ""), CInt(u.OverrideNull(oCheckFormat("FontSize"), 0)), CInt(u.OverrideNull(oCheckFormat("ShowCurrencySymbol"), 0)), u.OverrideNull(oCheckFormat("PaymentDateFormat"), ""), CInt(u.OverrideNull(oCheckFormat("ShowDateFormat"), 0)))
        Next
        ' Reached only when every row was inserted without an exception; the "<br>" prefix acts as
        ' an HTML line break between status entries.
        msbStatus.Append("<br>Loaded Check Formats")
      Catch ex As Exception
        With msbStatus
          ' Only the exception message follows this label, with no row identifier, so the entry
          ' does not say which check format failed.
          .Append("<br>Check Formats Error: ")
          .Append(ex.Message)
        End With
      End Try
    End Sub

#End Region

#End Region

  End Class
End Namespace
