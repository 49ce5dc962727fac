' Stores new invoice and estimate print templates by filling named parameters and running one
' insert stored procedure for each. Both methods work on the same object d inside a With block:
' they call RemoveParameters, add one parameter per template setting, register an @oIdentity
' return value and then call ExecNonQuery. Settings from the caller are sent alongside fixed
' values for options the caller cannot choose. The company comes from the page member mlCompanyKey
' rather than from an argument. Neither method reads back or returns the new row's identity.
Imports GALTEVIO.Framework

Namespace DataExchange
Partial Class load_standard
  Inherits GALTEVIO.Framework.Page

#Region "Internal Functions"

  ''' <summary>
  ''' Inserts one invoice template through sptInvoiceTemplateInsert. Most Integer flags map to
  ''' TinyInt parameters, which hold 0 to 255. TimeSummaryLevel, GroupLaborDetailBy and SortExpBy
  ''' map to SmallInt, which holds -32768 to 32767. An argument outside its SQL type's range is not
  ''' checked here.
  ''' </summary>
  Protected Sub InsertInvoiceTemplate(ByVal msTemplateName As String, ByVal miShowAmountsAtSummary As Integer, ByVal miShowDetailLines As Integer,
      ByVal miShowTime As Integer, ByVal miTimeSummaryLevel As Integer, ByVal miShowComments As Integer, ByVal miShowExpenses As Integer, ByVal miShowProjectCustFields As Integer,
      ByVal miShowProjectNumber As Integer, ByVal miShowClientProjectNumber As Integer, ByVal miShowProjectDescription As Integer, ByVal miQtyDescription As Integer, ByVal msClientProjectNumberLabel As String,
      ByVal msLabelUserDefined1 As String, ByVal msLabelUserDefined2 As String, ByVal msLabelUserDefined3 As String, ByVal msLabelUserDefined4 As String, ByVal msLabelUserDefined5 As String,
      ByVal msLabelUserDefined6 As String, ByVal msLabelUserDefined7 As String, ByVal msLabelUserDefined8 As String, ByVal msLabelUserDefined9 As String, ByVal msLabelUserDefined10 As String,
      ByVal msFooterMessage As String, ByVal miShowAE As Integer, ByVal miShowClientUserDefined As Integer, ByVal miRepeatHeader As Integer, ByVal miHidePageNumbers As Integer,
      ByVal miHideZeroReceipts As Integer, ByVal miShowLaborHrs As Integer, ByVal miShowLaborRate As Integer, ByVal miShowTitle As Integer, ByVal miGroupLaborDetailBy As Integer,
      ByVal miShowExpDate As Integer, ByVal miShowExpDescription As Integer, ByVal miShowExpItemDesc As Integer, ByVal miShowExpQty As Integer, ByVal miShowExpRate As Integer,
      ByVal miShowExpNet As Integer, ByVal miShowExpMarkup As Integer, ByVal miShowExpGross As Integer, ByVal miSortExpBy As Integer, ByVal miGroupExpByItem As Integer)

    ' The first parameter, @CompanyKey, takes mlCompanyKey, which is read from the page and not
    ' passed in. That member must already hold the target company when either method is called.
    With d
      ' In both methods this comes before any AddParameter call, because the same d serves each
      ' insert.
      .RemoveParameters(False)

      'Add required parameter values
      .AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(mlCompanyKey), 0, 0)
      ' The size arguments set the VarChar limits: 200 for the template name, 100 for the client
      ' project number label and each of the ten labels, and 2000 for the footer message.
      .AddParameter("@TemplateName", SqlDbType.VarChar, 200, DBValue(msTemplateName), 0, 0)
      ' The values up to @FooterMessage are wrapped in DBValue before they are added.
      .AddParameter("@ShowAmountsAtSummary", SqlDbType.TinyInt, 16, DBValue(miShowAmountsAtSummary), 0, 0)
      .AddParameter("@ShowDetailLines", SqlDbType.TinyInt, 16, DBValue(miShowDetailLines), 0, 0)
      .AddParameter("@ShowTime", SqlDbType.TinyInt, 16, DBValue(miShowTime), 0, 0)
      .AddParameter("@TimeSummaryLevel", SqlDbType.SmallInt, 16, DBValue(miTimeSummaryLevel), 0, 0)
      .AddParameter("@ShowComments", SqlDbType.TinyInt, 16, DBValue(miShowComments), 0, 0)
      .AddParameter("@ShowExpenses", SqlDbType.TinyInt, 16, DBValue(miShowExpenses), 0, 0)
      .AddParameter("@ShowProjectCustFields", SqlDbType.TinyInt, 16, DBValue(miShowProjectCustFields), 0, 0)
      .AddParameter("@ShowProjectNumber", SqlDbType.TinyInt, 16, DBValue(miShowProjectNumber), 0, 0)
      .AddParameter("@ShowClientProjectNumber", SqlDbType.TinyInt, 16, DBValue(miShowClientProjectNumber), 0, 0)
      .AddParameter("@ShowProjectDescription", SqlDbType.TinyInt, 16, DBValue(miShowProjectDescription), 0, 0)
      .AddParameter("@QtyDescription", SqlDbType.TinyInt, 16, DBValue(miQtyDescription), 0, 0)
      .AddParameter("@ClientProjectNumberLabel", SqlDbType.VarChar, 100, DBValue(msClientProjectNumberLabel), 0, 0)
      .AddParameter("@LabelUserDefined1", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined1), 0, 0)
      .AddParameter("@LabelUserDefined2", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined2), 0, 0)
      .AddParameter("@LabelUserDefined3", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined3), 0, 0)
      .AddParameter("@LabelUserDefined4", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined4), 0, 0)
      .AddParameter("@LabelUserDefined5", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined5), 0, 0)
      .AddParameter("@LabelUserDefined6", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined6), 0, 0)
      .AddParameter("@LabelUserDefined7", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined7), 0, 0)
      .AddParameter("@LabelUserDefined8", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined8), 0, 0)
      .AddParameter("@LabelUserDefined9", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined9), 0, 0)
      .AddParameter("@LabelUserDefined10", SqlDbType.VarChar, 100, DBValue(msLabelUserDefined10), 0, 0)
      .AddParameter("@FooterMessage", SqlDbType.VarChar, 2000, DBValue(msFooterMessage), 0, 0)
      ' From @ShowAE onward, the Integer arguments are passed as they are, not through DBValue as
      ' the parameters above are.
      .AddParameter("@ShowAE", SqlDbType.TinyInt, 16, miShowAE, 0, 0)
      .AddParameter("@ShowClientUserDefined", SqlDbType.TinyInt, 16, miShowClientUserDefined, 0, 0)
      .AddParameter("@RepeatHeader", SqlDbType.TinyInt, 16, miRepeatHeader, 0, 0)
      .AddParameter("@HidePageNumbers", SqlDbType.TinyInt, 16, miHidePageNumbers, 0, 0)
      .AddParameter("@HideZeroReceipts", SqlDbType.TinyInt, 16, miHideZeroReceipts, 0, 0)
      .AddParameter("@ShowLaborHrs", SqlDbType.TinyInt, 16, miShowLaborHrs, 0, 0)
      .AddParameter("@ShowLaborRate", SqlDbType.TinyInt, 16, miShowLaborRate, 0, 0)
      .AddParameter("@ShowTitle", SqlDbType.TinyInt, 16, miShowTitle, 0, 0)
      ' This is a SmallInt grouping code and not a 0/1 flag, so the range is wider than for the
      ' TinyInt flags around it.
      .AddParameter("@GroupLaborDetailBy", SqlDbType.SmallInt, 16, miGroupLaborDetailBy, 0, 0)
      .AddParameter("@ShowExpDate", SqlDbType.TinyInt, 16, miShowExpDate, 0, 0)
      .AddParameter("@ShowExpDescription", SqlDbType.TinyInt, 16, miShowExpDescription, 0, 0)
      .AddParameter("@ShowExpItemDesc", SqlDbType.TinyInt, 16, miShowExpItemDesc, 0, 0)
      .AddParameter("@ShowExpQty", SqlDbType.TinyInt, 16, miShowExpQty, 0, 0)
      .AddParameter("@ShowExpRate", SqlDbType.TinyInt, 16, miShowExpRate, 0, 0)
      .AddParameter("@ShowExpNet", SqlDbType.TinyInt, 16, miShowExpNet, 0, 0)
      .AddParameter("@ShowExpMarkup", SqlDbType.TinyInt, 16, miShowExpMarkup, 0, 0)
      .AddParameter("@ShowExpGross", SqlDbType.TinyInt, 16, miShowExpGross, 0, 0)
      ' The sort choice is a SmallInt code, like @GroupLaborDetailBy.
      .AddParameter("@SortExpBy", SqlDbType.SmallInt, 16, miSortExpBy, 0, 0)
      .AddParameter("@GroupExpByItem", SqlDbType.TinyInt, 16, miGroupExpByItem, 0, 0)
      ' From here to @Active, the values are constants rather than arguments. ShowZeroTaxes and
      ' Active are always 1, and the eight options in between are always 0. To let callers choose
      ' any of them, a new argument would have to be added.
      .AddParameter("@ShowZeroTaxes", SqlDbType.TinyInt, 16, 1, 0, 0)
      .AddParameter("@ShowLineQuantityRate", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@HideCompanyName", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@HideClientName", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@ShowProduct", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@ShowDivision", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@ShowBillingSummary", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@ShowExpComments", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@ShowCampaign", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@Active", SqlDbType.TinyInt, 16, 1, 0, 0)

      'Add return identity value...
      .AddIdentity("@oIdentity")

      'execute insert
      Call .ExecNonQuery("sptInvoiceTemplateInsert")

    End With

  End Sub

  Protected Sub InsertEstimateTemplate(ByVal msTemplateName As String, ByVal miEstDisplayMode As Integer, ByVal miEstShowQuantity As Integer,
      ByVal miEstShowSubTasks As Integer, ByVal miEstShowZeroAmounts As Integer, ByVal miEstShowDetail As Integer, ByVal miEstShowQuantityText As Integer,
      ByVal miEstBreakoutExpenses As Integer, ByVal miEstShowRate As Integer, ByVal miEstShowExpRate As Integer, ByVal miEstShowExpQuantity As Integer,
      ByVal miShowProjectDescription As Integer, ByVal miGroupByBillingItem As Integer, ByVal miShowAmountOnSummary As Integer,
      ByVal msFooterText As String, ByVal msContingencyText As String)

    With d
      ' As in the invoice insert, this runs before any parameter is added to the shared d.
      .RemoveParameters(False)

      'Add required parameter values 
      .AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(mlCompanyKey), 0, 0)
      .AddParameter("@TemplateName", SqlDbType.VarChar, 200, DBValue(msTemplateName), 0, 0)
      ' The display mode is a SmallInt code, while the other Est flags are TinyInt.
      .AddParameter("@EstDisplayMode", SqlDbType.SmallInt, 16, DBValue(miEstDisplayMode), 0, 0)
      .AddParameter("@EstShowQuantity", SqlDbType.TinyInt, 16, DBValue(miEstShowQuantity), 0, 0)
      .AddParameter("@EstShowRate", SqlDbType.TinyInt, 16, DBValue(miEstShowRate), 0, 0)
      ' The expense quantity and rate are added before the expense rate's signature position would
      ' suggest; the parameter names, not the order, pair them with the procedure.
      .AddParameter("@EstShowExpQuantity", SqlDbType.TinyInt, 16, DBValue(miEstShowExpQuantity), 0, 0)
      .AddParameter("@EstShowExpRate", SqlDbType.TinyInt, 16, DBValue(miEstShowExpRate), 0, 0)
      .AddParameter("@EstShowSubTasks", SqlDbType.TinyInt, 16, DBValue(miEstShowSubTasks), 0, 0)
      .AddParameter("@EstShowZeroAmounts", SqlDbType.TinyInt, 16, DBValue(miEstShowZeroAmounts), 0, 0)
      ' This flag is fixed at 1 even though it sits among the caller's values, just as
      ' @ShowZeroTaxes is in the invoice insert.
      .AddParameter("@EstShowZeroTaxes", SqlDbType.TinyInt, 16, 1, 0, 0)
      .AddParameter("@EstShowDetail", SqlDbType.TinyInt, 16, DBValue(miEstShowDetail), 0, 0)
      .AddParameter("@EstShowQuantityText", SqlDbType.TinyInt, 16, DBValue(miEstShowQuantityText), 0, 0)
      .AddParameter("@EstBreakoutExpenses", SqlDbType.TinyInt, 16, DBValue(miEstBreakoutExpenses), 0, 0)
      ' SqlDbType.Text with size 2147483647, which is Int32.MaxValue, gives the footer no
      ' practical length cap. The contingency text below is limited to 1000 characters.
      .AddParameter("@FooterText", SqlDbType.Text, 2147483647, DBValue(msFooterText), 0, 0)
      .AddParameter("@ShowProjectDescription", SqlDbType.TinyInt, 16, DBValue(miShowProjectDescription), 0, 0)
      .AddParameter("@GroupByBillingItem", SqlDbType.TinyInt, 16, DBValue(miGroupByBillingItem), 0, 0)
      .AddParameter("@ShowAmountOnSummary", SqlDbType.TinyInt, 16, DBValue(miShowAmountOnSummary), 0, 0)
      ' The contingency text is the last value taken from the caller. Every parameter after it is
      ' fixed.
      .AddParameter("@ContingencyText", SqlDbType.VarChar, 1000, DBValue(msContingencyText), 0, 0)
      ' RepeatHeader is always 0 and ShowApproverName is always 1 for templates inserted here.
      .AddParameter("@RepeatHeader", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@ShowApproverName", SqlDbType.TinyInt, 16, 1, 0, 0)
      ' All ten user-defined labels are sent as DBNull. So, unlike an invoice template, an
      ' estimate template inserted here gets no label text.
      .AddParameter("@LabelUserDefined1", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      .AddParameter("@LabelUserDefined2", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      .AddParameter("@LabelUserDefined3", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      .AddParameter("@LabelUserDefined4", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      .AddParameter("@LabelUserDefined5", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      .AddParameter("@LabelUserDefined6", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      .AddParameter("@LabelUserDefined7", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      .AddParameter("@LabelUserDefined8", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      .AddParameter("@LabelUserDefined9", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      .AddParameter("@LabelUserDefined10", SqlDbType.VarChar, 100, System.DBNull.Value, 0, 0)
      ' From here up to @Active, each hide, show and compare option is fixed at 0.
      .AddParameter("@HideCompanyName", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@HideClientName", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@ShowEstimateNumber", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@EstShowProduct", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@EstShowDivision", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@KeepFooterTogether", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@ShowLaborExpenseSubtotals", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@HidePageNumbers", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@CompareToOriginal", SqlDbType.TinyInt, 16, 0, 0, 0)
      .AddParameter("@HideEstimateApprovalLine", SqlDbType.TinyInt, 16, 0, 0, 0)
      ' Active is fixed at 1, as in the invoice insert.
      .AddParameter("@Active", SqlDbType.TinyInt, 16, 1, 0, 0)

      'Add return identity value...
      .AddIdentity("@oIdentity")

      'execute insert
      Call .ExecNonQuery("sptEstimateTemplateInsert")

    End With

  End Sub

#End Region

End Class
End Namespace
