' Seeds a company's standard setup records through stored procedures: form layouts and form
' definitions, field sets and their fields, expense and work types, purchase order types,
' services, items, media markets, project types, write-off reasons, billing and project status
' codes, time options and sales tax rates. Every method calls the shared object d in the same
' order: first d.RemoveParameters, then d.AddParameter calls typed with System.Data.SqlDbType,
' sometimes d.AddIdentity, and finally d.ExecNonQuery with a procedure name. Because every method
' rebuilds its whole parameter list on the same d before executing, the calls are meant to run one
' after another, never interleaved. Most methods scope the record to the field mlCompanyKey, while
' InsertPOType takes the company as an argument and the two field set methods use no company at
' all. Any GL account argument is sent as DBNull when it is blank or when the field miNoGLAccount
' is 1.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Security
Imports GALTEVIO.Framework.DAO


Namespace DataExchange
Partial Public Class load_standard
  Inherits GALTEVIO.Framework.Page

  ''' <summary>
  ''' Adds a named layout for the current company; d.AddIdentity is called before execution, but the
  ''' method returns nothing, unlike InsertFieldSet.
  ''' </summary>
  Protected Sub InsertFormLayout(ByVal sLayoutName As String)
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@LayoutName", SqlDbType.VarChar, 100, sLayoutName)
    d.AddIdentity()
    d.ExecNonQuery("sptFormLayoutInsert")
  End Sub
  Protected Sub InsertForm(ByVal msFormName As String, ByVal msFormPrefix As String, ByVal msDescription As String, _
  ByVal miWorkingLevel As Integer, ByVal miformType As Integer, ByVal miOnlyAuthorCanClose As Integer, _
  ByVal miOnlyAuthorEditDate As Integer, ByVal miOnlyAuthOrAssignCanEdit As Integer, ByVal miNotifyAssignee As Integer, _
    ByVal miNotifyAuthorOnClose As Integer, ByVal miNotifyAuthorOnUpdate As Integer, ByVal miOnlyAuthorEdit As Integer, _
    ByVal mlDefaultFormLayoutKey As Long, ByVal msDisplayColor As String)
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@FormName", SqlDbType.VarChar, 100, msFormName)
    d.AddParameter("@FormPrefix", SqlDbType.VarChar, 10, msFormPrefix)
    d.AddParameter("@Description", SqlDbType.VarChar, 500, msDescription)
    d.AddParameter("@WorkingLevel", SqlDbType.Int, 0, miWorkingLevel)
    d.AddParameter("@Active", SqlDbType.Int, 0, 1)
    d.AddParameter("@FormType", SqlDbType.Int, 0, miformType)
    ' The flag arguments are Integers but several go out as TinyInt, so those values must fit SQL
    ' Server's 0–255 tinyint range.
    d.AddParameter("@OnlyAuthorCanClose", SqlDbType.Int, 0, miOnlyAuthorCanClose)
    d.AddParameter("@OnlyAuthorEditDate", SqlDbType.Int, 0, miOnlyAuthorEditDate)
    d.AddParameter("@OnlyAuthOrAssignCanEdit", SqlDbType.Int, 0, miOnlyAuthOrAssignCanEdit)
    d.AddParameter("@NotifyAssignee", SqlDbType.Int, 0, miNotifyAssignee)

    'these will be obsoleted
    d.AddParameter("@NotifyAuthorOnClose", SqlDbType.TinyInt, 0, miNotifyAuthorOnClose)
    d.AddParameter("@NotifyAuthorOnUpdate", SqlDbType.TinyInt, 1, miNotifyAuthorOnUpdate)
    d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 1, miOnlyAuthorEdit)
    ' mlDefaultFormLayoutKey is a Long but is sent as Int, so it must stay within the 32-bit SQL
    ' int range.
    d.AddParameter("@DefaultFormLayoutKey", SqlDbType.Int, 0, mlDefaultFormLayoutKey)
    d.AddParameter("@DisplayColor", SqlDbType.VarChar, 20, msDisplayColor)
    d.AddIdentity()
    d.ExecNonQuery("sptFormDefInsert")
  End Sub
  ''' <summary>
  ''' The only method here that returns a value: the call order AddIdentity, ExecNonQuery,
  ''' GetIdentity gives the caller a Long key tied to this insert.
  ''' </summary>
  Protected Function InsertFieldSet(ByVal lEntityKey As Long, ByVal sEntity As String, ByVal sName As String) As Long
    d.RemoveParameters()
    d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 0, lEntityKey)
    d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sEntity)
    d.AddParameter("@FieldSetName", SqlDbType.VarChar, 75, sName)
    ' A field set is tied to an owner entity key, an entity name and the user from s.UserKey, not
    ' to mlCompanyKey.
    d.AddParameter("@UserKey", SqlDbType.Int, 0, s.UserKey)
    d.AddIdentity()
    d.ExecNonQuery("spCF_tFieldSetInsert")
    InsertFieldSet = d.GetIdentity()
  End Function
  ''' <summary>
  ''' No identity is requested here; the link row is identified by the field set key and field
  ''' definition key that the caller passes.
  ''' </summary>
  Protected Sub InsertFieldSetField(ByVal lFieldSetKey As Long, ByVal lFieldDefKey As Long, ByVal lDisplayOrder As Long)
    d.RemoveParameters()
    d.AddParameter("@FieldSetKey", SqlDbType.Int, 0, lFieldSetKey)
    d.AddParameter("@FieldDefKey", SqlDbType.Int, 0, lFieldDefKey)
    ' lDisplayOrder is a Long but is sent as TinyInt, so orders above 255 or below 0 do not fit
    ' the parameter type.
    d.AddParameter("@DisplayOrder", SqlDbType.TinyInt, 0, lDisplayOrder)
    d.ExecNonQuery("spCF_tFieldSetFieldInsert")
  End Sub
  ''' <summary>
  ''' Every string argument must be non-Nothing, because its Length is read directly. VB's Or also
  ''' evaluates both sides, so a Nothing account number fails even when miNoGLAccount is 1.
  ''' </summary>
  Protected Sub InsertExpenseType(ByVal sExpenseID As String, ByVal sDescription As String, ByVal sExpenseAccountNumber As String, _
    ByVal sWorkTypeID As String, ByVal sSalesAccountNumber As String, ByVal sClassID As String)
    'Optional values that are blank are passed as null.

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@Description", SqlDbType.VarChar, 100, sDescription)
    d.AddParameter("@ExpenseID", SqlDbType.VarChar, 50, sExpenseID)
    ' Example: sExpenseAccountNumber "6100" with miNoGLAccount 0 is sent as "6100"; with
    ' miNoGLAccount 1 it becomes DBNull even though text was given.
    If sExpenseAccountNumber.Length = 0 Or miNoGLAccount = 1 Then
      d.AddParameter("@ExpenseGLAccount", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@ExpenseGLAccount", SqlDbType.VarChar, 100, sExpenseAccountNumber)
    End If

    If sSalesAccountNumber.Length = 0 Or miNoGLAccount = 1 Then
      d.AddParameter("@SalesGLAccount", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      ' The sales account goes through u.DBValue, while the expense account in the branch above is
      ' passed as the raw string.
      d.AddParameter("@SalesGLAccount", SqlDbType.VarChar, 100, u.DBValue(sSalesAccountNumber))
    End If
    d.AddParameter("@ClassID", SqlDbType.VarChar, 100, u.DBValue((sClassID)))

    ' The work type ID is sent under the procedure's @BillingItemID name, and an empty ID becomes
    ' DBNull.
    If sWorkTypeID.Length = 0 Then
      d.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, sWorkTypeID)
    End If


    d.ExecNonQuery("spLoadStandardExpenseType")
  End Sub
  Protected Sub InsertWorkType(ByVal sWorktypeID As String, ByVal sWorkTypeName As String, ByVal sAccountNumber As String)
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, sWorktypeID)
    d.AddParameter("@WorkTypeName", SqlDbType.VarChar, 200, sWorkTypeName)
    d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value)
    d.AddParameter("@StandardPrice", SqlDbType.Money, 0, 0)

    If sAccountNumber.Length = 0 Or miNoGLAccount = 1 Then
      d.AddParameter("@GLAccount", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@GLAccount", SqlDbType.VarChar, 100, sAccountNumber)
    End If
    d.AddParameter("@ClassID", SqlDbType.VarChar, 100, DBNull.Value)

    d.ExecNonQuery("spLoadStandardWorkType")
  End Sub
  ''' <summary>
  ''' Takes the company from lCompanyKey rather than mlCompanyKey, so the caller decides which
  ''' company the purchase order type belongs to.
  ''' </summary>
  Protected Sub InsertPOType(ByVal lCompanyKey As Long, ByVal sPurchaseOrderTypeName As String, ByVal sDescription As String, ByVal lHeaderFieldSetKey As Long, ByVal lDetailFieldSetKey As Long)

    d.RemoveParameters()
    ' Each caller-supplied value goes through u.DBValue, while the remaining settings are fixed
    ' constants.
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, u.DBValue(lCompanyKey))
    d.AddParameter("@PurchaseOrderTypeName", SqlDbType.VarChar, 200, u.DBValue(sPurchaseOrderTypeName))
    d.AddParameter("@Description", SqlDbType.VarChar, 1000, u.DBValue(sDescription))
    d.AddParameter("@HeaderFieldSetKey", SqlDbType.Int, 0, u.DBValue(lHeaderFieldSetKey))
    d.AddParameter("@DetailFieldSetKey", SqlDbType.Int, 0, u.DBValue(lDetailFieldSetKey))
    ' Header and footer text keys start as DBNull, and markup type starts as 0.
    d.AddParameter("@StandardHeaderTextKey", SqlDbType.Int, 0, DBNull.Value)
    d.AddParameter("@StandardFooterTextKey", SqlDbType.Int, 0, DBNull.Value)
    d.AddParameter("@MarkupType", SqlDbType.SmallInt, 0, 0)
    ' The label parameters are sent as empty strings, not DBNull, so the procedure receives "" for
    ' each of them.
    d.AddParameter("@SubjectLabel", SqlDbType.VarChar, 50, "")
    d.AddParameter("@QtyLabel", SqlDbType.VarChar, 50, "")
    d.AddParameter("@UnitCostLabel", SqlDbType.VarChar, 50, "")
    d.AddParameter("@UserDate1Label", SqlDbType.VarChar, 50, "")
    d.AddParameter("@UserDate2Label", SqlDbType.VarChar, 50, "")
    d.AddParameter("@UserDate3Label", SqlDbType.VarChar, 50, "")
    d.AddParameter("@UserDate4Label", SqlDbType.VarChar, 50, "")
    d.AddParameter("@UserDate5Label", SqlDbType.VarChar, 50, "")
    d.AddParameter("@UserDate6Label", SqlDbType.VarChar, 50, "")
    ' @Active is fixed at 1, so each new type starts active.
    d.AddParameter("@Active", SqlDbType.TinyInt, 0, 1)
    d.AddIdentity()



    d.ExecNonQuery("sptPurchaseOrderTypeInsert")
  End Sub
  Protected Sub InsertService(ByVal sServiceCode As String, ByVal sDescription As String, ByVal cHourlyCost As Decimal, _
  ByVal cHourlyRate1 As Decimal, ByVal cHourlyRate2 As Decimal, ByVal cHourlyRate3 As Decimal, _
  ByVal cHourlyRate4 As Decimal, ByVal cHourlyRate5 As Decimal, ByVal sWorkTypeID As String, ByVal sGLAccountNumber As String, ByVal sClassID As String)

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@ServiceCode", SqlDbType.VarChar, 50, sServiceCode)
    d.AddParameter("@Description", SqlDbType.VarChar, 100, sDescription)
    d.AddParameter("@HourlyRate1", SqlDbType.Money, 0, cHourlyRate1)
    d.AddParameter("@HourlyRate2", SqlDbType.Money, 0, cHourlyRate2)
    d.AddParameter("@HourlyRate3", SqlDbType.Money, 0, cHourlyRate3)
    d.AddParameter("@HourlyRate4", SqlDbType.Money, 0, cHourlyRate4)
    d.AddParameter("@HourlyRate5", SqlDbType.Money, 0, cHourlyRate5)
    d.AddParameter("@Active", SqlDbType.TinyInt, 1, 1)
    ' The per-rate descriptions @Description1 to @Description5 are always sent as DBNull.
    d.AddParameter("@Description1", SqlDbType.VarChar, 100, DBNull.Value)
    d.AddParameter("@Description2", SqlDbType.VarChar, 100, DBNull.Value)
    d.AddParameter("@Description3", SqlDbType.VarChar, 100, DBNull.Value)
    d.AddParameter("@Description4", SqlDbType.VarChar, 100, DBNull.Value)
    d.AddParameter("@Description5", SqlDbType.VarChar, 100, DBNull.Value)
    ' An empty work type ID becomes DBNull; the GL account below is also nulled when miNoGLAccount
    ' is 1.
    If sWorkTypeID.Length = 0 Then
      d.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, sWorkTypeID)
    End If
    If sGLAccountNumber.Length = 0 Or miNoGLAccount = 1 Then
      d.AddParameter("@GLAccountNumber", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@GLAccountNumber", SqlDbType.VarChar, 100, u.DBValue(sGLAccountNumber))
    End If
    d.AddParameter("@ClassID", SqlDbType.VarChar, 50, u.DBValue((sClassID)))
    d.AddParameter("@HourlyCost", SqlDbType.Money, 0, cHourlyCost)
    d.ExecNonQuery("spLoadStandardService")
  End Sub

  ''' <summary>
  ''' Unit description, work type and both account numbers become DBNull when empty, and the account
  ''' numbers also become DBNull when miNoGLAccount is 1. All of these strings must be non-Nothing,
  ''' because Length is read on each one.
  ''' </summary>
  Protected Sub InsertItem(ByVal sItemID As String, ByVal sItemType As String, ByVal sItemName As String, _
    ByVal cUnitCost As Decimal, ByVal cUnitRate As Decimal, ByVal sUnitDescription As String, _
    ByVal sWorkTypeID As String, ByVal sExpenseAccountNumber As String, ByVal dQuantityOnHand As Decimal, _
    ByVal sSalesAccountNumber As String, ByVal sClassID As String)

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@ItemID", SqlDbType.VarChar, 50, sItemID)
    d.AddParameter("@ItemName", SqlDbType.VarChar, 100, sItemName)
    d.AddParameter("@UnitCost", SqlDbType.Money, 0, cUnitCost)
    d.AddParameter("@UnitRate", SqlDbType.Money, 0, cUnitRate)
    ' The unit description is typed VarChar with size 30.
    If sUnitDescription.Length = 0 Then
      d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, DBNull.Value)
    Else
      d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, sUnitDescription)
    End If

    ' @StandardDescription is always DBNull; the caller has no argument for it.
    d.AddParameter("@StandardDescription", SqlDbType.VarChar, 1000, DBNull.Value)
    If sWorkTypeID.Length = 0 Then
      d.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, sWorkTypeID)
    End If


    If sExpenseAccountNumber.Length = 0 Or miNoGLAccount = 1 Then
      d.AddParameter("@ExpenseAccountNumber", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@ExpenseAccountNumber", SqlDbType.VarChar, 100, sExpenseAccountNumber)
    End If

    ' As in InsertExpenseType, only the sales account is wrapped in u.DBValue.
    If sSalesAccountNumber.Length = 0 Or miNoGLAccount = 1 Then
      d.AddParameter("@SalesAccountNumber", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@SalesAccountNumber", SqlDbType.VarChar, 100, u.DBValue(sSalesAccountNumber))
    End If

    d.AddParameter("@ClassID", SqlDbType.VarChar, 50, u.DBValue((sClassID)))
    d.AddParameter("@QuantityOnHand", SqlDbType.Decimal, 16, dQuantityOnHand, 9, 3)
    d.AddParameter("@ItemType", SqlDbType.Int, 0, sItemType)
    d.ExecNonQuery("spLoadStandardItem")
  End Sub
  Protected Sub InsertMediaMarket(ByVal sMarketID As String, ByVal sMarketName As String, _
    ByVal iRank As Integer, ByVal POKind As Integer)
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@MarketID", SqlDbType.VarChar, 50, sMarketID)
    d.AddParameter("@MarketName", SqlDbType.VarChar, 200, sMarketName)
    d.AddParameter("@POKind", SqlDbType.Int, 0, 1)
    d.AddParameter("@Active", SqlDbType.Int, 0, 1)
    ' The rank is passed to u.DBValue together with the extra argument 0.
    d.AddParameter("@Rank", SqlDbType.Int, 0, u.DBValue(iRank, 0))
    d.AddIdentity()
    d.ExecNonQuery("sptMediaMarketInsert")
  End Sub
  ''' <summary>
  ''' Optional subjects default to "" and are passed through as empty strings, not DBNull. Example:
  ''' ("Retainer", "Client") sends Subject1 "Client" and Subject2 to Subject8 as "".
  ''' </summary>
  Protected Sub InsertProjectType(ByVal msProjectTypeName As String, Optional ByVal msSubject1 As String = "", _
  Optional ByVal msSubject2 As String = "", Optional ByVal msSubject3 As String = "", _
  Optional ByVal msSubject4 As String = "", Optional ByVal msSubject5 As String = "", _
  Optional ByVal msSubject6 As String = "", Optional ByVal msSubject7 As String = "", _
  Optional ByVal msSubject8 As String = "")
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@ProjectTypeName", SqlDbType.VarChar, 100, msProjectTypeName)
    ' The description is always DBNull; only the name and subjects come from the caller.
    d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value)
    d.AddParameter("@Subject1", SqlDbType.VarChar, 200, msSubject1)

    d.AddParameter("@Subject2", SqlDbType.VarChar, 200, msSubject2)
    d.AddParameter("@Subject3", SqlDbType.VarChar, 200, msSubject3)
    d.AddParameter("@Subject4", SqlDbType.VarChar, 200, msSubject4)
    d.AddParameter("@Subject5", SqlDbType.VarChar, 200, msSubject5)
    d.AddParameter("@Subject6", SqlDbType.VarChar, 200, msSubject6)
    d.AddParameter("@Subject7", SqlDbType.VarChar, 200, msSubject7)
    d.AddParameter("@Subject8", SqlDbType.VarChar, 200, msSubject8)

    ' Project numbering starts with no prefix (DBNull) and @NextProjectNum set to 0.
    d.AddParameter("@ProjectNumPrefix", SqlDbType.VarChar, 20, DBNull.Value)
    d.AddParameter("@NextProjectNum", SqlDbType.Int, 0, 0)
    d.ExecNonQuery("spLoadStandardProjectType")
  End Sub
  Protected Sub InsertWriteOffReason(ByVal msReasonName As String, ByVal msDescription As String)
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@ReasonName", SqlDbType.VarChar, 100, msReasonName)
    d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(msDescription))
    d.AddParameter("@Active", SqlDbType.Int, 0, 1)
    d.AddIdentity()
    d.ExecNonQuery("sptWriteOffReasonInsert")
  End Sub
  ''' <summary>
  ''' Creates an active billing status for the current company; the display order arrives as a
  ''' String and is added to an Int parameter.
  ''' </summary>
  Protected Sub InsertBillingStatusCode(ByVal msProjectBillingStatusID As String, _
    ByVal msProjectBillingStatus As String, ByVal mlDisplayOrder As String)
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@ProjectBillingStatusID", SqlDbType.VarChar, 30, msProjectBillingStatusID)
    d.AddParameter("@ProjectBillingStatus", SqlDbType.VarChar, 200, msProjectBillingStatus)
    d.AddParameter("@DisplayOrder", SqlDbType.Int, 0, mlDisplayOrder)
    d.AddParameter("@Active", SqlDbType.Int, 0, 1)
    d.AddIdentity()
    d.ExecNonQuery("sptProjectBillingStatusInsert")
  End Sub
  Protected Sub InsertProjectStatusCode(ByVal msProjectStatusID As String, _
    ByVal msProjectStatus As String, ByVal mlDisplayOrder As Long, _
    ByVal miStatusCategory As Integer, ByVal miIsActive As Integer, ByVal iTimeActive As Integer, ByVal iExpenseActive As Integer, _
    ByVal iIncludeInForecast As Integer, ByVal iLocked As Integer, ByVal iOnHold As Integer)

    d.RemoveParameters()
    d.AddParameter("@ProjectStatusKey", SqlDbType.Int, 0, 0)
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@ProjectStatusID", SqlDbType.VarChar, 30, msProjectStatusID)
    d.AddParameter("@ProjectStatus", SqlDbType.VarChar, 200, msProjectStatus)
    d.AddParameter("@DisplayOrder", SqlDbType.Int, 0, mlDisplayOrder)
    d.AddParameter("@StatusCategory", SqlDbType.Int, 0, miStatusCategory)
    ' The caller's miIsActive goes to @IsActive, while the separate @Active is always 1.
    d.AddParameter("@IsActive", SqlDbType.TinyInt, 0, miIsActive)
    d.AddParameter("@Active", SqlDbType.TinyInt, 0, 1)
    ' The flag arguments are sent as TinyInt, so each must lie within 0–255.
    d.AddParameter("@TimeActive", SqlDbType.TinyInt, 0, iTimeActive)
    d.AddParameter("@ExpenseActive", SqlDbType.TinyInt, 0, iExpenseActive)
    d.AddParameter("@Locked", SqlDbType.TinyInt, 0, iLocked)
    d.AddParameter("@OnHold", SqlDbType.TinyInt, 0, iOnHold)
    d.AddParameter("@IncludeInForecast", SqlDbType.TinyInt, 0, iIncludeInForecast)
    d.ExecNonQuery("sptProjectStatusUpdate")
  End Sub
  ''' <summary>
  ''' Writes the company's time settings through sptTimeOptionUpdate, using the caller's grid,
  ''' requirement, period, start and overlap values.
  ''' </summary>
  Protected Sub InsertTimeOptions(ByVal iShowServicesOnGrid As Integer, _
    ByVal iReqProjectOnTime As Integer, ByVal iReqServiceOnTime As Integer, _
    ByVal iTimeSheetPeriod As Integer, ByVal iStartTimeOn As Integer, ByVal iAllowOverlap As Integer)

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@ShowServicesOnGrid", SqlDbType.TinyInt, 0, iShowServicesOnGrid)
    d.AddParameter("@ReqProjectOnTime", SqlDbType.TinyInt, 0, iReqProjectOnTime)
    d.AddParameter("@ReqServiceOnTime", SqlDbType.TinyInt, 0, iReqServiceOnTime)
    d.AddParameter("@TimeSheetPeriod", SqlDbType.Int, 0, iTimeSheetPeriod)
    d.AddParameter("@StartTimeOn", SqlDbType.Int, 0, iStartTimeOn)
    d.AddParameter("@AllowOverlap", SqlDbType.TinyInt, 0, iAllowOverlap)
    ' @PrintAsGrid and @AllowCustomDates are not arguments and are always sent as 0.
    d.AddParameter("@PrintAsGrid", SqlDbType.TinyInt, 0, 0)
    d.AddParameter("@AllowCustomDates", SqlDbType.TinyInt, 0, 0)

    d.ExecNonQuery("sptTimeOptionUpdate")
  End Sub
  Protected Sub InsertSalesTaxRate(ByVal sSalesTaxID As String, ByVal sSalesTaxName As String, _
    ByVal sDescription As String, ByVal sPayTo As String, ByVal sPayableGLAccount As String, _
    ByVal dTaxRate As Decimal)
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 0, mlCompanyKey)
    d.AddParameter("@SalesTaxID", SqlDbType.VarChar, 100, u.DBValue(sSalesTaxID))
    d.AddParameter("@SalesTaxName", SqlDbType.VarChar, 100, u.DBValue(sSalesTaxName))
    d.AddParameter("@Description", SqlDbType.VarChar, 300, u.DBValue(sDescription))
    d.AddParameter("@PayTo", SqlDbType.VarChar, 50, u.DBValue(sPayTo))
    ' Example: "2200" with miNoGLAccount 0 sets both parameters to "2200"; an empty string or
    ' miNoGLAccount 1 nulls both.
    If sPayableGLAccount.Length = 0 Or miNoGLAccount = 1 Then
      d.AddParameter("@PayableGLAccount", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@PayableGLAccount", SqlDbType.VarChar, 100, u.DBValue(sPayableGLAccount))
    End If
    If sPayableGLAccount.Length = 0 Or miNoGLAccount = 1 Then
      d.AddParameter("@APPayableGLAccount", SqlDbType.VarChar, 100, DBNull.Value)
    Else
      d.AddParameter("@APPayableGLAccount", SqlDbType.VarChar, 100, u.DBValue(sPayableGLAccount))
    End If
    ' The tax rate is the only value in this file added through d.AddParameterDec rather than
    ' d.AddParameter.
    d.AddParameterDec("@TaxRate", dTaxRate)
    d.AddParameter("@Active", SqlDbType.Int, 0, 1)
    d.ExecNonQuery("spLoadStandardSalesTax")
  End Sub

End Class
End Namespace
