' Creates nine SQL Server local temporary tables (their names start with #) that stage an
' estimate's entities, tasks, labor by service, user, rate level and title, task expenses, task
' names, linked projects, and a key map. Each table is built by its own CREATE TABLE statement,
' assembled in one string and run in turn. The first statement that throws records a message
' through appendError and makes the function return False, leaving any tables already created in
' place. Local temp tables live for the database session, so anything that fills or reads them
' must run on that same session afterwards.
#Region "Imports"

Imports GALTEVIO.Framework
Imports System.Web
Imports System.Web.UI.WebControls
Imports GALTEVIO
Imports GALTEVIO.Framework.Data
Imports System.Xml.XPath
Imports System.Web.Mail
Imports WJAPP.Modules
Imports System.Linq

#End Region

Namespace WJAPP.Modules.Projects

  Public Partial Class Estimate
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

#Region "Methods"

#Region "Updates"


    ''' <summary>
    ''' Returns False at the first failed CREATE and True once every table exists. A second call in
    ''' the same session fails at the first table, because SQL Server rejects creating a local temp
    ''' table whose name is already in use there.
    ''' </summary>
    Private Function updateDataCreateTables() As Boolean


      d.RemoveParameters(False)

      ' sSQL is reset with "=" at the start of each block rather than appended to, so each
      ' execution carries only one CREATE TABLE statement.
      Dim sSQL As String

      'tEstimateEntity
      sSQL = "create table #tEstimateEntity ( "
      ' Every column in all nine tables is declared null, so a later insert may leave any of them
      ' out.
      sSQL += " Entity nvarchar(50) null "
      sSQL += ",EntityKey int null "
      sSQL += ",Rate money null"
      sSQL += ",Cost money null"
      ' UpdateFlag appears in eight of the nine tables, all except #KeyMap.
      sSQL += ",UpdateFlag int null"
      sSQL += ")"
      Try
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      Catch ex As Exception
        ' The exception object is dropped and only this message reaches appendError; returning
        ' here means no later table is attempted.
        Me.appendError("The estimate could Not be updated, #tEstimateEntity creation failed", "row", "", "")
        Return False
      End Try

      'tEstimateTask
      sSQL = "create table #tEstimateTask ( "
      sSQL += " TaskKey int null "
      ' Decimal(24,4) keeps up to 20 digits before the point and 4 after, so an hours value of 7.5
      ' is stored as 7.5000 and a fifth decimal place is rounded off.
      sSQL += ",Hours Decimal(24,4) null"
      sSQL += ",Rate money null"
      sSQL += ",EstLabor money null"
      sSQL += ",BudgetExpenses money null"
      sSQL += ",Markup Decimal(24,4) null"
      sSQL += ",EstExpenses money null"
      sSQL += ",Cost money null"
      sSQL += ",UpdateFlag int null"
      sSQL += ",Comments text null "
      sSQL += ")"
      Try
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      Catch ex As Exception
        Me.appendError("The estimate could Not be updated, #tEstimateTask creation failed", "row", "", "")
        Return False
      End Try

      'tEstimateTaskLabor
      sSQL = "create table #tEstimateTaskLabor ( "
      sSQL += " TaskKey int null "
      sSQL += ",ServiceKey int null "
      sSQL += ",UserKey int null "
      sSQL += ",Hours Decimal(24,4) null"
      ' Rate here is Decimal(24,10) rather than money as in the other tables; money keeps 4
      ' decimal places, so a rate of 12.3456789 is kept whole in this column but would become
      ' 12.3457 in a money column.
      sSQL += ",Rate Decimal(24,10) null"
      sSQL += ",Cost money null"
      sSQL += ",CampaignSegmentKey int null "
      sSQL += ",UpdateFlag int null "
      sSQL += ",Comments text null "
      sSQL += ",TitleKey int null "
      sSQL += ")"
      Try
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      Catch ex As Exception
        Me.appendError("The estimate could Not be updated, #tEstimateTaskLabor creation failed", "row", "", "")
        Return False
      End Try

      'tEstimateTaskLaborLevel
      sSQL = "create table #tEstimateTaskLaborLevel ( "
      sSQL += " TaskKey int null "
      sSQL += ",ServiceKey int null "
      ' RateLevel is a smallint, so it holds whole values from -32768 to 32767.
      sSQL += ",RateLevel smallint null "
      sSQL += ",Hours Decimal(24,4) null "
      sSQL += ",Rate money null "
      sSQL += ",UpdateFlag int null "
      sSQL += ")"
      Try
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      Catch ex As Exception
        Me.appendError("The estimate could Not be updated, #tEstimateTaskLaborLevel creation failed", "row", "", "")
        Return False
      End Try

      'tEstimateTaskLaborTitle
      sSQL = "create table #tEstimateTaskLaborTitle ( "
      sSQL += " TaskKey int null "
      sSQL += ",ServiceKey int null "
      sSQL += ",CampaignSegmentKey int null "
      sSQL += ",TitleKey int null "
      sSQL += ",Hours Decimal(24,4) null "
      sSQL += ",Rate money null "
      sSQL += ",Gross money null "
      sSQL += ",Cost money null"
      sSQL += ",UpdateFlag int null "
      sSQL += ")"
      Try
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      Catch ex As Exception
        Me.appendError("The estimate could Not be updated, #tEstimateTaskLaborTitle creation failed", "row", "", "")
        Return False
      End Try

      'tEstimateTaskExpense
      sSQL = "create table #tEstimateTaskExpense ( "
      sSQL += "EstimateTaskExpenseKey int NULL "
      sSQL += ",TaskKey int NULL "
      sSQL += ",ItemKey int NULL "
      sSQL += ",VendorKey int NULL "
      sSQL += ",ClassKey int NULL "
      ' ShortDescription holds at most 200 non-Unicode characters, while LongDescription is
      ' unbounded varchar(max); under SQL Server's default ANSI_WARNINGS setting a longer short
      ' description makes the insert fail.
      sSQL += ",ShortDescription varchar(200) NULL "
      sSQL += ",LongDescription varchar(max) NULL "
      sSQL += ",Quantity Decimal(24, 4) NULL "
      sSQL += ",UnitCost money NULL "
      sSQL += ",UnitDescription varchar(30) NULL "
      sSQL += ",TotalCost money NULL "
      ' Billable, Taxable and Taxable2 are tinyint columns, holding whole values from 0 to 255.
      sSQL += ",Billable tinyint NULL "
      sSQL += ",Markup Decimal(24, 4) NULL "
      sSQL += ",BillableCost money NULL "
      sSQL += ",Taxable tinyint NULL "
      sSQL += ",Taxable2 tinyint NULL "
      ' From here the first group (Quantity, UnitCost, UnitDescription, TotalCost, Markup,
      ' BillableCost) repeats with suffixes 2 through 6, giving six parallel sets of expense
      ' figures on each row.
      sSQL += ",Quantity2 Decimal(24, 4) NULL "
      sSQL += ",UnitCost2 money NULL "
      sSQL += ",UnitDescription2 varchar(30) NULL "
      sSQL += ",TotalCost2 money NULL "
      sSQL += ",Markup2 Decimal(24, 4) NULL "
      sSQL += ",BillableCost2 money NULL "
      sSQL += ",Quantity3 Decimal(24, 4) NULL "
      sSQL += ",UnitCost3 money NULL "
      sSQL += ",UnitDescription3 varchar(30) NULL "
      sSQL += ",TotalCost3 money NULL "
      sSQL += ",Markup3 Decimal(24, 4) NULL "
      sSQL += ",BillableCost3 money NULL "
      sSQL += ",Quantity4 Decimal(24, 4) NULL "
      sSQL += ",UnitCost4 money NULL "
      sSQL += ",UnitDescription4 varchar(30) NULL "
      sSQL += ",TotalCost4 money NULL "
      sSQL += ",Markup4 Decimal(24, 4) NULL "
      sSQL += ",BillableCost4 money NULL "
      sSQL += ",Quantity5 Decimal(24, 4) NULL "
      sSQL += ",UnitCost5 money NULL "
      sSQL += ",UnitDescription5 varchar(30) NULL "
      sSQL += ",TotalCost5 money NULL "
      sSQL += ",Markup5 Decimal(24, 4) NULL "
      sSQL += ",BillableCost5 money NULL "
      sSQL += ",Quantity6 Decimal(24, 4) NULL "
      sSQL += ",UnitCost6 money NULL "
      sSQL += ",UnitDescription6 varchar(30) NULL "
      sSQL += ",TotalCost6 money NULL "
      sSQL += ",Markup6 Decimal(24, 4) NULL "
      sSQL += ",BillableCost6 money NULL "
      sSQL += ",PurchaseOrderDetailKey int NULL " 'Used to persist which expense was created from this detail
      sSQL += ",QuoteDetailKey int NULL " 'Used to persist which product/service quote detail came from.
      sSQL += ",UnitRate money NULL " 'Used to save the unit rate when billing measured service quote.
      'MeasuredProduct
      sSQL += ",UnitRate2 money NULL "
      sSQL += ",UnitRate3 money NULL "
      sSQL += ",UnitRate4 money NULL "
      sSQL += ",UnitRate5 money NULL "
      sSQL += ",UnitRate6 money NULL "
      sSQL += ",Height Decimal(24, 4) NULL "
      sSQL += ",Height2 Decimal(24, 4) NULL "
      sSQL += ",Height3 Decimal(24, 4) NULL "
      sSQL += ",Height4 Decimal(24, 4) NULL "
      sSQL += ",Height5 Decimal(24, 4) NULL "
      sSQL += ",Height6 Decimal(24, 4) NULL "
      sSQL += ",Width Decimal(24, 4) NULL "
      sSQL += ",Width2 Decimal(24, 4) NULL "
      sSQL += ",Width3 Decimal(24, 4) NULL "
      sSQL += ",Width4 Decimal(24, 4) NULL "
      sSQL += ",Width5 Decimal(24, 4) NULL "
      sSQL += ",Width6 Decimal(24, 4) NULL "
      sSQL += ",ConversionMultiplier Decimal(24, 4) NULL "
      sSQL += ",ConversionMultiplier2 Decimal(24, 4) NULL "
      sSQL += ",ConversionMultiplier3 Decimal(24, 4) NULL "
      sSQL += ",ConversionMultiplier4 Decimal(24, 4) NULL "
      sSQL += ",ConversionMultiplier5 Decimal(24, 4) NULL "
      sSQL += ",ConversionMultiplier6 Decimal(24, 4) NULL "
      sSQL += ",CampaignSegmentKey int NULL "
      sSQL += ",DisplayOrder int NULL "
      sSQL += ",UpdateFlag int null"
      sSQL += ")"
      Try
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      Catch ex As Exception
        Me.appendError("The estimate could Not be updated, #tEstimateTaskExpense creation failed", "row", "", "")
        Return False
      End Try

      'tTask
      sSQL = "create table #tTask ( "
      sSQL += " TaskKey int null "
      ' TaskName holds up to 500 Unicode characters, and Description is unbounded nvarchar(MAX).
      sSQL += ",TaskName nvarchar(500) null"
      sSQL += ",Description nvarchar(MAX) null"
      sSQL += ",UpdateFlag int null"
      sSQL += ")"
      Try
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      Catch ex As Exception
        Me.appendError("The estimate could Not be updated, #tTask creation failed", "row", "", "")
        Return False
      End Try

      'tEstimateProject
      sSQL = "create table #tEstimateProject ( "
      sSQL += "ProjectKey int null "
      sSQL += ",ProjectEstimateKey int null "
      sSQL += ",UpdateFlag int null"
      sSQL += ")"
      Try
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      Catch ex As Exception
        Me.appendError("The estimate could Not be updated, #tEstimateProject creation failed", "row", "", "")
        Return False
      End Try

      ' #KeyMap has no UpdateFlag; each row pairs an Entity name of up to 50 non-Unicode
      ' characters with an OldKey and a NewKey.
      sSQL = "create table #KeyMap ( "
      sSQL += "Entity VARCHAR(50) null"
      sSQL += ", OldKey int null"
      sSQL += ", NewKey int null)"
      Try
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      Catch ex As Exception
        Me.appendError("The schedule could Not be updated, a table creation failed", "row", "", "")
        Return False
      End Try

      ' Reached only when all nine CREATE statements ran without an exception.
      Return True

    End Function


#End Region

#End Region

  End Class

End Namespace
