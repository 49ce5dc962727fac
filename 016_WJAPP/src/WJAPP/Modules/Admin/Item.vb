' Serves the admin screens and the import framework for items of four kinds (purchase, print,
' broadcast, expense) through stored procedures. loadItems packages the settings for one item type
' and returns the list for the current company, while getData returns one item by key or ID.
' updateItem hands the posted "lines" to the framework's updateDM, which calls updateItemLine for
' inserts and updates and deleteItemLine for deletes, all sharing the inherited command object d.
' prepImport and validateData implement IValidation for imported rows, and validateData stamps
' each row with the item type chosen at construction.
Imports GALTEVIO
Imports com.TheSilentGroup

Namespace WJAPP.Modules.Admin

Public Class Item
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

#Region "Enums"
	Public Enum ItemType As Integer
		PurchaseItem = 0
		PrintItem = 1
		BroadcastItem = 2
		ExpenseItem = 3
	End Enum
#End Region


	''' <summary>
	''' Item type applied to imported rows in validateData; the parameterless constructor leaves it
	''' at PurchaseItem.
	''' </summary>
	Private _PurchaseItemType As ItemType = Item.ItemType.PurchaseItem

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal purchaseItemType As Item.ItemType)
		_PurchaseItemType = purchaseItemType
	End Sub

	Public Function loadItems(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		If Not initRequest(request) Then
			Return response
		ElseIf Not checkAccess("", 0, "adminsetup_purchasing,adminsetup_media") Then
			Return setResponseAccessDenied()
		Else

			' A blank or missing ItemType becomes -1, which no case matches, so the request is
			' answered as access denied.
			Dim itemTypeValue As Long = u.OverrideBlank(parms("ItemType"), -1)
			Dim userSettingsSection As String = "adminUserSettings"
			Dim userSettingsKeyList As String = "RestrictToGLCompany,UseDepartment,UseClass,AvalaraEnabled"

			' Each known type selects its own settings package, e.g. ItemType 1 packages
			' "printItemsSetup"; the same user-settings keys are sent for every type.
			Select Case itemTypeValue
				Case Item.ItemType.PurchaseItem
					packageSetup(data, "", userSettingsSection, userSettingsKeyList, "purchaseItemsSetup")
				Case Item.ItemType.PrintItem
					packageSetup(data, "", userSettingsSection, userSettingsKeyList, "printItemsSetup")
				Case Item.ItemType.BroadcastItem
					packageSetup(data, "", userSettingsSection, userSettingsKeyList, "broadcastItemsSetup")
				Case Item.ItemType.ExpenseItem
					packageSetup(data, "", userSettingsSection, userSettingsKeyList, "expenseItemsSetup")
				Case Else
					Return setResponseAccessDenied()
			End Select

			' Parameters are cleared before the list query is built.
			d.RemoveParameters()

			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@ItemType", itemTypeValue)
			addTable(d.ExecuteDataTable("sptItemGetList"), "list")

			Return response
		End If
	End Function

	Public Function updateItem(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		If Not initRequest(request) Then
			Return response
		ElseIf Not hasRight("adminsetup_purchasing,adminsetup_media") Then
			Return setResponseAccessDenied()
		Else
			' The same method handles both inserts and updates, with ItemKey as the key field, and
			' the key map from updateDM goes back to the client under "keyMap".
			response("keyMap") = updateDM(parms("lines"), "lines", "ItemKey", New GALTEVIO.Framework.DataManager.UpdateMethodCall(AddressOf Me.updateItemLine), New GALTEVIO.Framework.DataManager.UpdateMethodCall(AddressOf Me.updateItemLine), New GALTEVIO.Framework.DataManager.DeleteMethodCall(AddressOf Me.deleteItemLine))
			Return setResponse()
		End If
	End Function

	Private Function updateItemLine(ByVal dataItem As Fluorine.ASObject) As Long
		Dim itemKey As Long

		Try
			d.RemoveParameters()

			' A blank ItemKey is sent as 0.
			d.AddParameter("@ItemKey", SqlDbType.Int, u.OverrideBlank(dataItem("ItemKey"), CObj(0)))
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@ItemType", SqlDbType.Int, 16, u.DBValue(dataItem("ItemType")))
			d.AddParameter("@ItemID", u.DBValue(dataItem("ItemID")))
			d.AddParameter("@ItemName", u.DBValue(dataItem("ItemName")))
			d.AddParameter("@UnitCost", SqlDbType.Money, u.DBValue(dataItem("UnitCost")))
			d.AddParameter("@UnitRate", SqlDbType.Money, u.DBValue(dataItem("UnitRate")))
			d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(dataItem("Markup")), 24, 4)
			d.AddParameter("@UnitDescription", u.DBValue(dataItem("UnitDescription")))
			d.AddParameter("@StandardDescription", u.DBValue(dataItem("StandardDescription")))
			d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, u.DBValue(dataItem("WorkTypeKey")))
			d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(dataItem("DepartmentKey")))
			d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem("ExpenseAccountKey")))
			d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem("SalesAccountKey")))
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(dataItem("ClassKey")))
			d.AddParameter("@QuantityOnHand", SqlDbType.Decimal, 16, u.DBValue(dataItem("QuantityOnHand")), 24, 4)
			d.AddParameter("@Active", SqlDbType.SmallInt, u.DBValue(dataItem("Active")))
			d.AddParameter("@Taxable", SqlDbType.SmallInt, u.DBValue(dataItem("Taxable")))
			d.AddParameter("@Taxable2", SqlDbType.SmallInt, u.DBValue(dataItem("Taxable2")))
			d.AddParameter("@UseUnitRate", SqlDbType.SmallInt, u.DBValue(dataItem("UseUnitRate")))
			d.AddParameter("@CalcAsArea", SqlDbType.SmallInt, u.DBValue(dataItem("CalcAsArea")))
			d.AddParameter("@ConversionMultiplier", SqlDbType.Decimal, 16, u.DBValue(dataItem("ConversionMultiplier")), 24, 4)
			d.AddParameter("@MinAmount", SqlDbType.Money, u.DBValue(dataItem("MinAmount")))
			d.AddParameter("@UseDescription", SqlDbType.SmallInt, u.DBValue(dataItem("UseDescription")))
			d.AddParameter("@AvalaraTaxCodeKey", u.DBValue(dataItem("AvalaraTaxCodeKey")))

			' UseMarkup is passed to the procedure only when the client sent that field; otherwise
			' the call has no such parameter.
			If dataItem.Contains("UseMarkup") Then
				d.AddParameter("@UseMarkup", u.DBValue(dataItem("UseMarkup")))
			End If

			d.ExecNonQuery("sptItemUpdate")
			' The procedure's return value is the item's key, or -1 on failure.
			itemKey = d.ReturnValue

			' Only -1 is reported as a row error here, and the line stops before the company
			' access rows are touched.
			Select Case itemKey
				Case -1
					appendError(d.ReturnValue.ToString, "row", dataItem("ItemKey"), "adminItemUpdate")
					Return itemKey
			End Select

			'MP2-387 Added in company access rights for a purchase item

			If dataItem.Contains("GLCompanyKeys") And Not dataItem("GLCompanyKeys") Is Nothing Then
				' The GL company access rows for this item are written from the GLCompanyKeys
				' string, using the key just returned, so a new item gets them too.
				updateChildEntityTable("tGLCompanyAccess", "tItem", itemKey, "GLCompanyKey", CStr(dataItem("GLCompanyKeys")))
			End If

			' Each processed line overwrites this value, so with several lines the response
			' carries the key of the last one that got this far.
			response("ItemKey") = itemKey

			Return itemKey

		Catch ex As Exception
			' Any exception becomes an error message and a -1 result for this line rather than
			' aborting the whole update.
			appendError(ex.Message)
			Return -1
		End Try
	End Function

	Private Sub deleteItemLine(ByVal dataItem As Fluorine.ASObject)
		Dim itemKey As Long = dataItem("ItemKey")

		d.RemoveParameters()

		d.AddParameter("@ItemKey", itemKey)

		d.ExecNonQuery("sptItemDelete")

		' Any negative return from the delete procedure is reported as a row error against this
		' ItemKey.
		If d.ReturnValue < 0 Then
			appendError(d.ReturnValue.ToString, "row", itemKey, "adminItemDelete")
		End If
	End Sub

	Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
		Dim f As New GALTEVIO.Framework.Functions
		' This local d is the validation object and hides the class's command object of the same
		' name inside this method.
		Dim d As GALTEVIO.Framework.Validation = validation

		d.validLength("ItemID", 50)
		d.validLength("ItemName", 200)
		d.validNumber("UnitCost")
		d.validNumber("Markup")
		d.validNumber("UnitRate")
		' Missing flags fall back to these defaults: UseUnitRate False, UseDescription 1, Taxable
		' and Taxable2 0, Active 1.
		d.validBoolean("UseUnitRate", False)
		d.validLength("UnitDescription", 30)
		d.validLength("StandardDescription", 1000)
		d.validBoolean("UseDescription", CObj(1))
		' WorkTypeKey arrives as text, is length-checked, then is replaced by the key found
		' through the company's billing items.
		d.validLength("WorkTypeKey", 100)
		d.setEntityKey("WorkTypeKey", f.ValidBillingItem(d.getFieldValue("WorkTypeKey"), d.s.CompanyKey))
		d.setEntityKey("DepartmentKey", f.ValidDepartment(d.s.CompanyKey, d.getFieldValue("DepartmentKey")))
		d.setEntityKey("ExpenseAccountKey", f.ValidGLAccount(d.s.CompanyKey, d.getFieldValue("ExpenseAccountKey"), Nothing))
		d.setEntityKey("SalesAccountKey", f.ValidGLAccount(d.s.CompanyKey, d.getFieldValue("SalesAccountKey"), Nothing))
		d.setEntityKey("ClassKey", f.ValidClassID(d.s.CompanyKey, d.getFieldValue("ClassKey")))
		d.setEntityKey("AvalaraTaxCodeKey", f.ValidAvalaraTaxCode(d.companyKey, d.getFieldValue("AvalaraTaxCodeKey")))
		d.validNumber("QuantityOnHand")
		d.validBoolean("Taxable", CObj(0))
		d.validBoolean("Taxable2", CObj(0))
		d.validBoolean("Active", CObj(1))

		' The row passes only when none of the checks above recorded an error.
		Return Not d.rowErrorsExist
	End Function

	Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
		Dim d As GALTEVIO.Framework.Validation = validation

		' Every validated row gets the constructor's item type, whatever the import file held.
		d.setFieldValue("ItemType", _PurchaseItemType)
		d.required("ItemID")
		d.required("ItemName")

		' Department and class become required only when the matching preference is set; a null
		' preference counts as False.
		If u.OverrideNull(d.rights.Pref("RequireDepartment"), False) Then
			d.required("DepartmentKey")
		End If

		If u.OverrideNull(d.rights.Pref("RequireClasses"), False) Then
			d.required("ClassKey")
		End If

		Return Not d.rowErrorsExist
	End Function

	Public Function getData(request As Fluorine.ASObject) As Fluorine.ASObject
		If Not initRequest(request) Then
			Return response
		End If

		Dim table As DataTable

		d.RemoveParameters()

		' The item is looked up by key, defaulting to 0, or by ItemID, within the current company;
		' the result is returned as "table".
		d.AddParameter("@ItemKey", u.OverrideBlank(parms("ItemKey"), 0))
		d.AddParameter("@ItemID", u.OverrideBlank(parms("ItemID")))
		d.AddParameter("@CompanyKey", companyKey)

		table = d.ExecuteDataTable("sptItemGet")

		addTable(table, "table")

		Return setResponse()
	End Function

End Class

End Namespace
