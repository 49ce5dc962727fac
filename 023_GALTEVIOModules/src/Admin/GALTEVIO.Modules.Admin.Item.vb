' Item lets an admin grid read, save and delete rows of the tItem table through stored procedures,
' and manage which GL companies may use items. Each procedure call clears the parameter list, adds
' parameters, runs the procedure and reads its return value, so calls never share parameters. The
' two request handlers must pass initRequest before they touch parms, data or the transaction. The
' import path calls prepImport to check formats and turn lookup text into keys, and validateData
' to stamp the item type and enforce required fields. _PurchaseItemType, set by the constructor,
' drives both of those steps.
Option Explicit On

Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class Item
	Inherits GridEntryBase
	Implements GALTEVIO.Framework.IValidation

	''' <summary>
	''' The members have the implicit values PurchaseItem 0, PrintItem 1, BroadcastItem 2 and
	''' ExpenseItem 3, and validateData writes them as numbers, so reordering the members changes
	''' the stored ItemType values.
	''' </summary>
	Enum ItemType
		PurchaseItem
		PrintItem
		BroadcastItem
		ExpenseItem
	End Enum


	Public Function hi() As String
		Return ("What up")
	End Function

	''' <summary>
	''' Defaults to PurchaseItem when the parameterless constructor is used; validateData and the
	''' UseUnitRate check in prepImport both read it.
	''' </summary>
	Private _PurchaseItemType As ItemType = ItemType.PurchaseItem
	' determines if the Item should be used for Print Purchases
	Public Property PurchaseItemType() As ItemType
		Get
			Return _PurchaseItemType
		End Get
		Set(value As ItemType)
			_PurchaseItemType = value
		End Set
	End Property

	Public Sub New()
		MyBase.New()
		tableName = "tItem"
		primaryKeyField = "ItemKey"
		idField = "ItemID"
		dataItemParm = "Item"
	End Sub

	''' <summary>
	''' Me.New runs first so the table, key and parameter names are set before the item type is
	''' overridden.
	''' </summary>
	Public Sub New(PurchaseItemType As ItemType)
		Me.New()
		_PurchaseItemType = PurchaseItemType
	End Sub

	''' <summary>
	''' Key and ID are both sent even at their defaults, along with the company key, so sptItemGet
	''' gets all three parameters on every call.
	''' </summary>
	Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
		d.RemoveParameters(False)
		d.AddParameter("@ItemKey", key)
		d.AddParameter("@ItemID", id)


		d.AddParameter("@CompanyKey", companyKey)
		Return d.ExecuteDataTable("sptItemGet")

	End Function

	Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet

	End Function
	''' <summary>
	''' If initRequest fails, response goes back unchanged; otherwise the GL company access list for
	''' entity tItem is stored in data("glCompanies"), and any exception becomes an error in the
	''' response that setResponse builds.
	''' </summary>
	Function getGLRestictList(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Try
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Entity1", "tItem")
			data.Add("glCompanies", d.ExecuteDataTable(CommandType.StoredProcedure, "sptGLCompanyAccessGetList"))

		Catch ex As Exception
			appendError(ex.Message)
		End Try
		Return setResponse()

	End Function


	''' <summary>
	''' The procedure's return value is the result: a negative value means failure, and only -1
	''' (duplicate Item ID) adds a message. The value, negative or not, is stored in data under the
	''' primary key field and returned, so callers must check its sign. An exception also returns -1
	''' but leaves data untouched.
	''' </summary>
	Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
		Try
			d.RemoveParameters(False)
			d.AddParameter("@ItemKey", SqlDbType.Int, OverrideBlank(dataItem("ItemKey"), 0))
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@ItemType", SqlDbType.Int, 16, DBValue(dataItem("ItemType")))
			d.AddParameter("@ItemID", DBValue(dataItem("ItemID")))
			d.AddParameter("@ItemName", DBValue(dataItem("ItemName")))
			d.AddParameter("@UnitCost", SqlDbType.Money, DBValue(dataItem("UnitCost")))
			d.AddParameter("@UnitRate", SqlDbType.Money, DBValue(dataItem("UnitRate")))
			d.AddParameter("@Markup", SqlDbType.Decimal, 16, DBValue(dataItem("Markup")), 24, 4)
			d.AddParameter("@UnitDescription", DBValue(dataItem("UnitDescription")))
			d.AddParameter("@StandardDescription", DBValue(dataItem("StandardDescription")))
			d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, DBValue(dataItem("WorkTypeKey")))
			d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(dataItem("DepartmentKey")))
			d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, DBValue(dataItem("ExpenseAccountKey")))
			d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, DBValue(dataItem("SalesAccountKey")))
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(dataItem("ClassKey")))
			d.AddParameter("@QuantityOnHand", SqlDbType.Decimal, 16, DBValue(dataItem("QuantityOnHand")), 24, 4)
			d.AddParameter("@Active", SqlDbType.SmallInt, DBValue(dataItem("Active")))
			d.AddParameter("@Taxable", SqlDbType.SmallInt, DBValue(dataItem("Taxable")))
			d.AddParameter("@Taxable2", SqlDbType.SmallInt, DBValue(dataItem("Taxable2")))
			d.AddParameter("@UseUnitRate", SqlDbType.SmallInt, DBValue(dataItem("UseUnitRate")))
			d.AddParameter("@CalcAsArea", SqlDbType.SmallInt, DBValue(dataItem("CalcAsArea")))
			d.AddParameter("@ConversionMultiplier", SqlDbType.Decimal, 16, DBValue(dataItem("ConversionMultiplier")), 24, 4)
			d.AddParameter("@MinAmount", SqlDbType.Money, DBValue(dataItem("MinAmount")))
			d.AddParameter("@UseDescription", SqlDbType.SmallInt, DBValue(dataItem("UseDescription")))

			d.ExecNonQuery("sptItemUpdate")
			Dim keyNew As Long = d.ReturnValue
			If keyNew < 0 Then
				If keyNew = -1 Then
					appendError("A duplicate Item ID is preventing this record from being saved.")
				Else

				End If
			End If

			data(primaryKeyField) = keyNew
			Return keyNew

		Catch ex As Exception
			appendError(ex.Message)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Replaces the company's whole item GL access list in one transaction. First every tItem row
	''' for the company is deleted, then each entry of parms("glCompanies") is inserted, so three
	''' entries mean one delete and three inserts committed together. Any failure rolls everything
	''' back and keeps the old rows. An empty array clears all restrictions.
	''' </summary>
	Function updateItemGLRestictions(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If
		Dim glAry As Array = parms("glCompanies")
		Dim cmd As String = ""
		d.BeginTransaction()
		Try
			'delete all rows for this Entity and company.
			cmd = "DELETE tGLCompanyAccess where Entity = 'tItem' and CompanyKey = " & companyKey.ToString()
			d.ExecNonQuery(CommandType.Text, cmd, True)
			For Each Item As Object In glAry

				d.RemoveParameters(False)
				' Entity comes from each entry, not from a fixed value, and the next call's delete
				' removes only rows whose Entity is tItem, so entries must carry that value to be
				' replaced later.
				d.AddParameter("@Entity", DBValue(Item("Entity")))
				d.AddParameter("@EntityKey", SqlDbType.Int, 16, Item("EntityKey"))
				d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, Item("GLCompanyKey"))
				d.ExecNonQuery("sptGLCompanyAccessInsert")
			Next
		Catch ex As Exception
			appendError(ex.Message)
			d.RollbackTransaction()
			Return response
		End Try
		d.CommitTransaction()

		Return response
	End Function


	''' <summary>
	''' Negative return codes name the records that block the delete. For example, -3 gives the
	''' purchase orders message and returns False. Any other negative value gives the generic
	''' message, and zero or above returns True.
	''' </summary>
	Public Overrides Function deleteData(ByVal key As Long) As Boolean
		d.RemoveParameters(False)
		d.AddParameter("@ItemKey", key)
		d.ExecNonQuery("sptItemDelete")
		If d.ReturnValue < 0 Then

			Select Case UCase(d.ReturnValue)
				Case -1
					appendError("This item could not be deleted because there are estimate task expenses associated with it.", "delete", key)
				Case -2
					appendError("This item could not be deleted because there are miscellaneous costs associated with it.", "delete", key)
				Case -3
					appendError("This item could not be deleted because there are purchase orders associated with it.", "delete", key)
				Case -4
					appendError("This item could not be deleted because there are vouchers associated with it.", "delete", key)
				Case -5
					appendError("This item could not be deleted because there are quotes associated with it.", "delete", key)
				Case -6
					appendError("This item could not be deleted because there are expenses associated with it.", "delete", key)
				Case Else
					appendError("This Item could not be deleted.", "delete", key)
			End Select

			Return False
		Else
			Return True
		End If
	End Function


	''' <summary>
	''' UseUnitRate gets True as its second argument only for PrintItem instances, and
	''' UseDescription and Active get 1. Each lookup column found in the row has its text replaced
	''' by the key its Functions lookup returns for the company. ValidBillingItem takes the value
	''' first, while the other lookups take the company first. The result is True only when no row
	''' errors were recorded.
	''' </summary>
	Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
		Dim f As New GALTEVIO.Framework.Functions
		With validation
			.validLength("ItemID", 50)
			.validLength("ItemName", 200)
			.validNumber("UnitCost")
			.validNumber("Markup")
			.validNumber("UnitRate")
			.validBoolean("UseUnitRate", IIf(_PurchaseItemType = ItemType.PrintItem, True, False))
			.validLength("UnitDescription", 30)
			.validLength("StandardDescription", 1000)
			.validBoolean("UseDescription", 1)

			.validLength("WorkTypeKey", 100)
			If .columnExists("WorkTypeKey") Then
				.setEntityKey("WorkTypeKey", f.ValidBillingItem(.getFieldValue("WorkTypeKey"), .s.CompanyKey))
			End If
			If .columnExists("DepartmentKey") Then
				.setEntityKey("DepartmentKey", f.ValidDepartment(.s.CompanyKey, .getFieldValue("DepartmentKey")))
			End If
			If .columnExists("ExpenseAccountKey") Then
				.setEntityKey("ExpenseAccountKey", f.ValidGLAccount(.s.CompanyKey, .getFieldValue("ExpenseAccountKey")))
			End If
			If .columnExists("SalesAccountKey") Then
				.setEntityKey("SalesAccountKey", f.ValidGLAccount(.s.CompanyKey, .getFieldValue("SalesAccountKey")))
			End If
			If .columnExists("ClassKey") Then
				.setEntityKey("ClassKey", f.ValidClassID(.s.CompanyKey, .getFieldValue("ClassKey")))
			End If
			.validNumber("QuantityOnHand")
			.validBoolean("Taxable")
			.validBoolean("Taxable2")
			.validBoolean("Active", 1)

			Return Not .rowErrorsExist
		End With
	End Function

	''' <summary>
	''' ItemType is overwritten with the instance's type, so imported rows take the constructor's
	''' type whatever the file holds. Department and class become required only when the matching
	''' settings are on.
	''' </summary>
	Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
		With validation
			.setFieldValue("ItemType", _PurchaseItemType)
			.required("ItemID")
			.required("ItemName")
			If .s.RequireDepartments Then .required("DepartmentKey")
			If .s.RequireClasses Then .required("ClassKey")
			Return Not .rowErrorsExist
		End With
	End Function
End Class
End Namespace
