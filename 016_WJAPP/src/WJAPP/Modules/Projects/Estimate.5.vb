' Saves one expense line of an estimate task by copying the fields of an ASObject received through
' Fluorine remoting into named parameters and running the stored procedure
' sptEstimateTaskExpenseUpdate. The estimate is identified by this instance's estimateKey, while
' every other value, including the expense line's own key, comes from the item. Cost data goes out
' as six parallel sets of quantity, unit cost, unit description, total cost, unit rate, markup,
' billable cost, height, width and conversion multiplier. The first set has no suffix and the
' others are suffixed 2 to 6. The method returns the expense key it read from the item.
Imports System.Math

Imports GALTEVIO.Framework
Imports WJAPI
Imports com.TheSilentGroup.Fluorine

Imports WJ = WJAPI.Utilities   'Localizing WJ to Utilities namespace
Imports wc = MELVOTRO.clsWJAPIEntryComponents 'So I can use auto-completion and applicable methods for internal constants.

Imports WJAPP.Modules.Projects

Namespace WJAPP.Modules.Projects
Partial Public Class Estimate
    Inherits TransactionEntryBase
    Implements IValidation

#Region "Initialization"


#End Region

#Region "Functions"

    ''' <summary>
    ''' Takes the item as sent from the client and returns the EstimateTaskExpenseKey that the item
    ''' carried. Nothing is read back from the stored procedure, so a caller that needs a key
    ''' produced by the procedure cannot get it from this result.
    ''' </summary>
    Private Function updateExpenseLine(ByVal item As ASObject) As Long
        Dim lExpenseKey As Long
        ' Reads the key with the same call and default of 0 that builds the
        ' @EstimateTaskExpenseKey parameter below, so the value returned and the value sent always
        ' agree.
        lExpenseKey = u.OverrideBlank(item("EstimateTaskExpenseKey"), 0, "")
        ' Comes before every AddParameter call below. The parameter names added afterward have to
        ' match those that sptEstimateTaskExpenseUpdate declares.
        d.RemoveParameters(False)
        ' The estimate key is the only value not taken from the item. It comes from this Estimate
        ' instance, so estimateKey must already be set before any line is saved.
        d.AddParameter("@EstimateKey", SqlDbType.Int, 16, Me.estimateKey, 0, 0)
        ' This key is not wrapped in DBValue, unlike TaskKey, ItemKey, VendorKey, ClassKey and
        ' CampaignSegmentKey, so it skips the extra conversion those keys get.
        d.AddParameter("@EstimateTaskExpenseKey", SqlDbType.Int, 16, u.OverrideBlank(item("EstimateTaskExpenseKey"), 0, ""), 0, 0)
        ' Each foreign key goes through OverrideBlank with a default of 0 and then through DBValue
        ' with 0 as its second argument. Task, item, vendor, class and campaign segment all follow
        ' this pattern.
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("TaskKey"), 0, ""), 0), 0, 0)
        d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ItemKey"), 0, ""), 0), 0, 0)
        d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("VendorKey"), 0, ""), 0), 0, 0)
        d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClassKey"), 0, ""), 0), 0, 0)
        ' ShortDescription is declared VarChar with a size of 200. Each of the six unit
        ' descriptions below is declared VarChar with a size of 30.
        d.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, u.DBValue(u.OverrideBlank(item("ShortDescription"))), 0, 0)
        ' LongDescription and Comments use the shorter overload that passes no SqlDbType or size.
        d.AddParameter("@LongDescription", u.DBValue(u.OverrideBlank(item("LongDescription"))), 0, 0)
        ' Taxable, Taxable2 and Billable are sent as TinyInt flags with a default of 0 and are not
        ' wrapped in DBValue.
        d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.OverrideBlank(item("Taxable"), 0, ""), 0, 0)
        d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.OverrideBlank(item("Taxable2"), 0, ""), 0, 0)
        d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("CampaignSegmentKey"), 0, ""), 0), 0, 0)
        d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.OverrideBlank(item("DisplayOrder"), 0, ""), 0, 0)
        ' AddParameterDec carries quantities, markups, heights, widths and conversion multipliers.
        ' The last OverrideBlank argument is 5 for quantities and markups and 2 for height, width
        ' and conversion multiplier, in all six sets.
        d.AddParameterDec("@Quantity", u.OverrideBlank(item("Quantity"), 0.0, "", 5))
        ' Money parameters follow a fixed pattern: unit cost and unit rate pass 5 as the last
        ' OverrideBlank argument, while total cost and billable cost pass 2.
        d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.OverrideBlank(item("UnitCost"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription"))), 0, 0)
        d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.OverrideBlank(item("TotalCost"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.OverrideBlank(item("UnitRate"), 0.0, "", 5), 0, 0)
        d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.OverrideBlank(item("Billable"), 0, ""), 0, 0)
        d.AddParameterDec("@Markup", u.OverrideBlank(item("Markup"), 0.0, "", 5))
        d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.OverrideBlank(item("BillableCost"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height", u.OverrideBlank(item("Height"), 0.0, "", 2))
        d.AddParameterDec("@Width", u.OverrideBlank(item("Width"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier", u.OverrideBlank(item("ConversionMultiplier"), 0.0, "", 2))
        ' The second set has the same types, defaults and last arguments as the first, with every
        ' name suffixed 2. It has no Billable flag of its own.
        d.AddParameterDec("@Quantity2", u.OverrideBlank(item("Quantity2"), 0.0, "", 5))
        d.AddParameter("@UnitCost2", SqlDbType.Money, 16, u.OverrideBlank(item("UnitCost2"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription2", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription2"))), 0, 0)
        d.AddParameter("@TotalCost2", SqlDbType.Money, 16, u.OverrideBlank(item("TotalCost2"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate2", SqlDbType.Money, 16, u.OverrideBlank(item("UnitRate2"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup2", u.OverrideBlank(item("Markup2"), 0.0, "", 5))
        d.AddParameter("@BillableCost2", SqlDbType.Money, 16, u.OverrideBlank(item("BillableCost2"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height2", u.OverrideBlank(item("Height2"), 0.0, "", 2))
        d.AddParameterDec("@Width2", u.OverrideBlank(item("Width2"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier2", u.OverrideBlank(item("ConversionMultiplier2"), 0.0, "", 2))

        ' The third set, suffixed 3, matches the second field for field.
        d.AddParameterDec("@Quantity3", u.OverrideBlank(item("Quantity3"), 0.0, "", 5))
        d.AddParameter("@UnitCost3", SqlDbType.Money, 16, u.OverrideBlank(item("UnitCost3"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription3", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription3"))), 0, 0)
        d.AddParameter("@TotalCost3", SqlDbType.Money, 16, u.OverrideBlank(item("TotalCost3"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate3", SqlDbType.Money, 16, u.OverrideBlank(item("UnitRate3"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup3", u.OverrideBlank(item("Markup3"), 0.0, "", 5))
        d.AddParameter("@BillableCost3", SqlDbType.Money, 16, u.OverrideBlank(item("BillableCost3"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height3", u.OverrideBlank(item("Height3"), 0.0, "", 2))
        d.AddParameterDec("@Width3", u.OverrideBlank(item("Width3"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier3", u.OverrideBlank(item("ConversionMultiplier3"), 0.0, "", 2))

        ' The fourth set, suffixed 4, matches the second field for field.
        d.AddParameterDec("@Quantity4", u.OverrideBlank(item("Quantity4"), 0.0, "", 5))
        d.AddParameter("@UnitCost4", SqlDbType.Money, 16, u.OverrideBlank(item("UnitCost4"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription4", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription4"))), 0, 0)
        d.AddParameter("@TotalCost4", SqlDbType.Money, 16, u.OverrideBlank(item("TotalCost4"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate4", SqlDbType.Money, 16, u.OverrideBlank(item("UnitRate4"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup4", u.OverrideBlank(item("Markup4"), 0.0, "", 5))
        d.AddParameter("@BillableCost4", SqlDbType.Money, 16, u.OverrideBlank(item("BillableCost4"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height4", u.OverrideBlank(item("Height4"), 0.0, "", 2))
        d.AddParameterDec("@Width4", u.OverrideBlank(item("Width4"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier4", u.OverrideBlank(item("ConversionMultiplier4"), 0.0, "", 2))

        ' The fifth set, suffixed 5, matches the second field for field.
        d.AddParameterDec("@Quantity5", u.OverrideBlank(item("Quantity5"), 0.0, "", 5))
        d.AddParameter("@UnitCost5", SqlDbType.Money, 16, u.OverrideBlank(item("UnitCost5"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription5", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription5"))), 0, 0)
        d.AddParameter("@TotalCost5", SqlDbType.Money, 16, u.OverrideBlank(item("TotalCost5"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate5", SqlDbType.Money, 16, u.OverrideBlank(item("UnitRate5"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup5", u.OverrideBlank(item("Markup5"), 0.0, "", 5))
        d.AddParameter("@BillableCost5", SqlDbType.Money, 16, u.OverrideBlank(item("BillableCost5"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height5", u.OverrideBlank(item("Height5"), 0.0, "", 2))
        d.AddParameterDec("@Width5", u.OverrideBlank(item("Width5"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier5", u.OverrideBlank(item("ConversionMultiplier5"), 0.0, "", 2))

        ' The sixth and last set, suffixed 6, matches the second field for field.
        d.AddParameterDec("@Quantity6", u.OverrideBlank(item("Quantity6"), 0.0, "", 5))
        d.AddParameter("@UnitCost6", SqlDbType.Money, 16, u.OverrideBlank(item("UnitCost6"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription6", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription6"))), 0, 0)
        d.AddParameter("@TotalCost6", SqlDbType.Money, 16, u.OverrideBlank(item("TotalCost6"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate6", SqlDbType.Money, 16, u.OverrideBlank(item("UnitRate6"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup6", u.OverrideBlank(item("Markup6"), 0.0, "", 5))
        d.AddParameter("@BillableCost6", SqlDbType.Money, 16, u.OverrideBlank(item("BillableCost6"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height6", u.OverrideBlank(item("Height6"), 0.0, "", 2))
        d.AddParameterDec("@Width6", u.OverrideBlank(item("Width6"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier6", u.OverrideBlank(item("ConversionMultiplier6"), 0.0, "", 2))

        ' Comments defaults to an empty string rather than 0 and passes through DBValue like the
        ' other text fields.
        d.AddParameter("@Comments", u.DBValue(u.OverrideBlank(item("Comments"), "")), 0, 0)
        ' Runs only after the full parameter list is built. Adding a field means adding its
        ' parameter above this call, under a name the procedure accepts.
        d.ExecNonQuery("sptEstimateTaskExpenseUpdate")
        ' Returns the value computed at the start from the item's EstimateTaskExpenseKey and its
        ' default of 0.
        Return lExpenseKey
    End Function

#End Region

End Class
End Namespace
