' Loads a company's standard settings into the database, one stored procedure call per record,
' through the shared oDB helper. The Load routines walk an array of ASObject records taken from
' tables by name and turn null fields into defaults with OverrideNull. They add a success or error
' line to msbStatus for the loop. Each Insert helper calls oDB.RemoveParameters, adds its own
' parameters and executes, so helper calls must run one at a time on oDB. Helpers that return a
' key read it from the @oIdentity output after executing. companyKey, and userKey in
' InsertFieldSet, tie each row to the current company or user.
Imports System.Collections
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Text
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Partial Public Class LoadSettingsX
	Inherits GALTEVIO.Framework.RemoteObjectHandler

	'Hashtable Collections to Tables
 	''' <summary>
 	''' Each PO type's header and detail field set keys from the loaded data are looked up in
 	''' mhFieldSets, so field sets must be loaded before PO types. A key of 0 or a missing key means
 	''' no field set and is sent as 0.
 	''' </summary>
 	Protected Sub LoadPOTypes()
		Dim item As ASObject
		' Each element is cast to ASObject by the For Each, so an element of any other type throws
		' inside the Try and is reported like any other error.
		Dim POTypes As [Array] = tables("POTypes")
		Dim lHeaderFieldSet As Long
		Dim lDetailFieldSet As Long
		Dim lHeaderFieldSetKey As Long
		Dim lDetailFieldSetKey As Long
		Dim sName As String
		Dim sDescription As String
		Try
			For Each item In POTypes
				' OverrideNull turns a null header key into 0, and only a positive key is looked
				' up. Example: HeaderFieldSetKey 12 with mhFieldSets(12) = 305 sends 305, while a
				' null key sends 0.
				lHeaderFieldSet = OverrideNull(item("HeaderFieldSetKey"), 0)
				If lHeaderFieldSet > 0 Then
					lHeaderFieldSetKey = mhFieldSets(lHeaderFieldSet)
				Else
					lHeaderFieldSetKey = 0
				End If
				' Same mapping as the header key, applied to the detail field set key.
				lDetailFieldSet = OverrideNull(item("DetailFieldSetKey"), 0)
				If lDetailFieldSet > 0 Then
					lDetailFieldSetKey = mhFieldSets(lDetailFieldSet)
				Else
					lDetailFieldSetKey = 0
				End If
				' Null names and descriptions become empty strings here; InsertPOType then passes
				' them through DBValue.
				sName = OverrideNull(item("PurchaseOrderTypeName"), "")
				sDescription = OverrideNull(item("Description"), "")
				' One insert per record, in array order. An exception on any record ends the loop,
				' and the records already inserted stay in the database; only the exception
				' message reaches msbStatus.
				InsertPOType(companyKey, sName, sDescription, lHeaderFieldSetKey, lDetailFieldSetKey)
			Next
			' Appended only when every record was inserted without an exception.
			msbStatus.Append("<br>Loaded PO Types ")
		Catch ex As Exception
			msbStatus.Append("<br>PO Types Error: ")
			msbStatus.Append(ex.Message)
		End Try
	End Sub
	Protected Sub LoadStringCompany()
		Dim item As ASObject
		Dim StringCompany As [Array] = tables("StringCompany")
		Dim sStringID, sStringSingular, sStringPlural, sStringDropDown As String
		' Removes all existing custom terms for the company before inserting, so the load replaces
		' the company's terms rather than merging with them. This call is outside the Try, so if
		' it fails, the exception goes to the caller and no status line is written.
		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", companyKey)
		oDB.ExecNonQuery("sptStringCompanyDeleteAll")

		Try
			For Each item In StringCompany
				' All four term strings default to an empty string when the record holds null.
				sStringID = OverrideNull(item.Item("StringID"), "")
				sStringSingular = OverrideNull(item.Item("StringSingular"), "")
				sStringPlural = OverrideNull(item.Item("StringPlural"), "")
				sStringDropDown = OverrideNull(item.Item("StringDropDown"), "")

				' One insert per record. As in LoadPOTypes, the first failure stops the loop after
				' the delete has already run and earlier rows are saved.
				InsertStringCompany(companyKey, sStringID, sStringSingular, sStringPlural, sStringDropDown)

			Next
			msbStatus.Append("<br>Loaded Customized Terms")
		Catch ex As Exception
			msbStatus.Append("<br> Customized Terms Error: ")
			msbStatus.Append(ex.Message)

		End Try

	End Sub
	Private Function InsertSecurityGroup(ByVal sGroupName As String, ByVal sStandardDesktop As String, ByVal iChangeLayout As Int32, ByVal iChangeDesktop As Int32, ByVal iChangeWindow As Int32) As Long

		'Run the procedure

		oDB.RemoveParameters()
		oDB.AddParameter("@GroupName", SqlDbType.VarChar, 100, sGroupName)
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		' The declared size is the desktop string's own length, taken from Len, which gives 0 for
		' Nothing.
		oDB.AddParameter("@StandardDesktop", SqlDbType.Text, Len(sStandardDesktop), sStandardDesktop)
		oDB.AddParameter("@ChangeLayout", SqlDbType.Int, 16, iChangeLayout)
		oDB.AddParameter("@ChangeDesktop", SqlDbType.Int, 16, iChangeDesktop)
		oDB.AddParameter("@ChangeWindow", SqlDbType.Int, 16, iChangeWindow)
		' The identity output has to be registered before ExecNonQuery, or GetIdentity would have
		' nothing to read afterwards.
		oDB.AddIdentity("@oIdentity")
        oDB.ExecNonQuery("spLoadStandardSecurityGroup")

        Return oDB.GetIdentity("@oIdentity")

	End Function
	''' <summary>
	''' Assigns one right to a security group; the entity type is always the literal "Security
	''' Group", and the group key is used as the entity key.
	''' </summary>
	Protected Sub InsertRights(mlSecurityGroupKey As Long, mlRightKey As Long)

        oDB.RemoveParameters()
        oDB.AddParameter("@EntityType", SqlDbType.VarChar, 100, "Security Group")
        oDB.AddParameter("@EntityKey", SqlDbType.Int, 16, mlSecurityGroupKey)
        ' The right key is a Long but is declared as a VarChar parameter of size 100.
        oDB.AddParameter("@RightKey", SqlDbType.VarChar, 100, mlRightKey)
        ' An identity output is registered here but never read, and the Sub returns nothing.
        oDB.AddIdentity("@oIdentity")
        oDB.ExecNonQuery("sptRightAssignedInsert")

    End Sub
	''' <summary>
	''' Inserts one custom field definition for companyKey and returns its new key, which
	''' InsertFieldSetField accepts as lFieldDefKey. Description, Hint, MapTo and the three
	''' DisplayWhen values are always null, Active is always 1 and DisplayViewMode always 1; the
	''' other values come from the arguments.
	''' </summary>
	Protected Function InsertFormField(
		ByVal sEntity As String,
		ByVal sFieldName As String,
		ByVal lType As Int32,
		ByVal sCaption As String,
		ByVal lSize As Int32,
		ByVal lMinSize As Long,
		ByVal lMaxSize As Long,
		ByVal lTextRows As Long,
		ByVal sValues As String,
		ByVal lRequired As Long,
		ByVal lOnlyAuthorEdit As Long) As Long

		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		oDB.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sEntity)
		oDB.AddParameter("@FieldName", SqlDbType.VarChar, 75, sFieldName)
		oDB.AddParameter("@Description", SqlDbType.VarChar, 300, System.DBNull.Value)
		oDB.AddParameter("@DisplayType", SqlDbType.Int, 16, lType)
		oDB.AddParameter("@Caption", SqlDbType.VarChar, 75, sCaption)
		oDB.AddParameter("@Hint", SqlDbType.VarChar, 300, System.DBNull.Value)
		oDB.AddParameter("@Size", SqlDbType.Int, 16, lSize)
		oDB.AddParameter("@MinSize", SqlDbType.Int, 16, lMinSize)
		oDB.AddParameter("@MaxSize", SqlDbType.Int, 16, lMaxSize)
		oDB.AddParameter("@TextRows", SqlDbType.Int, 16, lTextRows)
		oDB.AddParameter("@ValueList", SqlDbType.VarChar, 3000, sValues)
		oDB.AddParameter("@Required", SqlDbType.Int, 16, lRequired)
		oDB.AddParameter("@Active", SqlDbType.Int, 16, 1)
		oDB.AddParameter("@OnlyAuthorEdit", SqlDbType.Int, 16, lOnlyAuthorEdit)
		oDB.AddParameter("@MapTo", SqlDbType.Int, 16, DBNull.Value)
		oDB.AddParameter("@DisplayViewMode", SqlDbType.TinyInt, 16, 1)
		oDB.AddParameter("@DisplayWhen", SqlDbType.TinyInt, 16, DBNull.Value)
		oDB.AddParameter("@DisplayWhenFieldDefKey", SqlDbType.TinyInt, 16, DBNull.Value)
		' The only parameter here added through the two-argument overload, with no SQL type or
		' size, unlike its neighbours.
		oDB.AddParameter("@DisplayWhenValue", DBNull.Value)
		oDB.AddIdentity("@oIdentity")
		oDB.ExecNonQuery("spCF_tFieldDefInsert")
		Return oDB.GetIdentity("@oIdentity")

	End Function
	''' <summary>
	''' Adds one field to an existing form layout. The field is named by sFieldName rather than by a
	''' key, and lDisplayOrder sets its position.
	''' </summary>
	Protected Sub InsertFormLayoutDetail(
	   ByVal lFormLayoutKey As Long,
	   ByVal sFieldName As String,
	   ByVal lDisplayOrder As Long)

		oDB.RemoveParameters()
		oDB.AddParameter("@FormLayoutKey", SqlDbType.Int, 16, lFormLayoutKey)
		oDB.AddParameter("@FieldName", SqlDbType.VarChar, 75, sFieldName)
		oDB.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder)
		oDB.AddIdentity("@oIdentity")
		oDB.ExecNonQuery("sptFormLayoutDetailInsert")
	End Sub
	''' <summary>
	''' Creates a named form layout for companyKey. The identity output is registered but not
	''' returned, so the caller does not get the new layout key from this Sub.
	''' </summary>
	Protected Sub InsertFormLayout(ByVal sLayoutName As String)

		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		oDB.AddParameter("@LayoutName", SqlDbType.VarChar, 100, sLayoutName)
		oDB.AddIdentity("@oIdentity")
		oDB.ExecNonQuery("sptFormLayoutInsert")

	End Sub
	''' <summary>
	''' Inserts a form definition for companyKey with Active always 1. The Int32 arguments are
	''' passed straight through as flags and levels, and mlDefaultFormLayoutKey links the form to an
	''' existing layout.
	''' </summary>
	Protected Sub InsertForm(
	 ByVal msFormName As String,
	 ByVal msFormPrefix As String,
	 ByVal msDescription As String,
	 ByVal miWorkingLevel As Int32,
	 ByVal miformType As Int32,
	 ByVal miOnlyAuthorCanClose As Int32,
	 ByVal miOnlyAuthorEditDate As Int32,
	 ByVal miOnlyAuthOrAssignCanEdit As Int32,
	 ByVal miNotifyAssignee As Int32,
	 ByVal miNotifyAuthorOnClose As Int32,
	 ByVal miNotifyAuthorOnUpdate As Int32,
	 ByVal miOnlyAuthorEdit As Int32,
	 ByVal mlDefaultFormLayoutKey As Long,
	 ByVal msDisplayColor As String)

		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		oDB.AddParameter("@FormName", SqlDbType.VarChar, 100, msFormName)
		oDB.AddParameter("@FormPrefix", SqlDbType.VarChar, 10, msFormPrefix)
		oDB.AddParameter("@Description", SqlDbType.VarChar, 500, msDescription)
		oDB.AddParameter("@WorkingLevel", SqlDbType.Int, 16, miWorkingLevel)
		oDB.AddParameter("@Active", SqlDbType.Int, 16, 1)
		oDB.AddParameter("@FormType", SqlDbType.Int, 16, miformType)
		oDB.AddParameter("@OnlyAuthorCanClose", SqlDbType.Int, 16, miOnlyAuthorCanClose)
		oDB.AddParameter("@OnlyAuthorEditDate", SqlDbType.Int, 16, miOnlyAuthorEditDate)
		oDB.AddParameter("@OnlyAuthOrAssignCanEdit", SqlDbType.Int, 16, miOnlyAuthOrAssignCanEdit)
		oDB.AddParameter("@NotifyAssignee", SqlDbType.Int, 16, miNotifyAssignee)
		oDB.AddParameter("@NotifyAuthorOnClose", SqlDbType.TinyInt, 16, miNotifyAuthorOnClose)
		oDB.AddParameter("@NotifyAuthorOnUpdate", SqlDbType.TinyInt, 1, miNotifyAuthorOnUpdate)
		oDB.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 1, miOnlyAuthorEdit)
		oDB.AddParameter("@DefaultFormLayoutKey", SqlDbType.Int, 16, mlDefaultFormLayoutKey)
		oDB.AddParameter("@DisplayColor", SqlDbType.VarChar, 20, msDisplayColor)
		oDB.AddIdentity("@oIdentity")
		oDB.ExecNonQuery("sptFormDefInsert")
	End Sub
	''' <summary>
	''' Creates a field set owned by lEntityKey for the given entity name and records userKey as the
	''' creator. Returns the new set's key, which InsertFieldSetField accepts as lFieldSetKey.
	''' </summary>
	Protected Function InsertFieldSet(
		ByVal lEntityKey As Long,
		ByVal sEntity As String,
		ByVal sName As String) As Long

		oDB.RemoveParameters()
		oDB.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, lEntityKey)
		oDB.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sEntity)
		oDB.AddParameter("@FieldSetName", SqlDbType.VarChar, 75, sName)
		oDB.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
		oDB.AddIdentity("@oIdentity")
		oDB.ExecNonQuery("spCF_tFieldSetInsert")
		Return oDB.GetIdentity("@oIdentity")

	End Function
	Protected Sub InsertFieldSetField(
		ByVal lFieldSetKey As Long,
		ByVal lFieldDefKey As Long,
		ByVal lDisplayOrder As Long)

		oDB.RemoveParameters()
		oDB.AddParameter("@FieldSetKey", SqlDbType.Int, 16, lFieldSetKey)
		oDB.AddParameter("@FieldDefKey", SqlDbType.Int, 16, lFieldDefKey)
		' DisplayOrder is declared TinyInt, whose SQL Server range is 0 to 255, so a larger order
		' value fails at the database.
		oDB.AddParameter("@DisplayOrder", SqlDbType.TinyInt, 16, lDisplayOrder)
		' No identity output is registered, so nothing is returned for the link row.
		oDB.ExecNonQuery("spCF_tFieldSetFieldInsert")

	End Sub
	''' <summary>
	''' Inserts an expense type for companyKey. An empty work type ID is sent as a null
	''' BillingItemID, and the sales account and class go through DBValue. sWorkTypeID must not be
	''' Nothing, because .Length is read on it.
	''' </summary>
	Protected Sub InsertExpenseType(ByVal sExpenseID As String, _
							   ByVal sDescription As String, _
							   ByVal sExpenseAccountNumber As String, _
							   ByVal sWorkTypeID As String, _
							   ByVal sSalesAccountNumber As String, _
							   ByVal sClassID As String)

		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		oDB.AddParameter("@Description", SqlDbType.VarChar, 100, sDescription)
		oDB.AddParameter("@ExpenseID", SqlDbType.VarChar, 50, sExpenseID)
		oDB.AddParameter("@ExpenseGLAccount", SqlDbType.VarChar, 100, sExpenseAccountNumber)
		oDB.AddParameter("@SalesGLAccount", SqlDbType.VarChar, 100, DBValue(sSalesAccountNumber))
		oDB.AddParameter("@ClassID", SqlDbType.VarChar, 100, DBValue(sClassID))
		If sWorkTypeID.Length = 0 Then
			oDB.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, DBNull.Value)
		Else
			oDB.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, sWorkTypeID)
		End If
		oDB.ExecNonQuery("spLoadStandardExpenseType")

	End Sub
	''' <summary>
	''' Inserts a work type with a standard price of 0 and a null description and class, so only the
	''' ID, name and GL account come from the caller.
	''' </summary>
	Protected Sub InsertWorkType(ByVal sWorktypeID As String, _
								 ByVal sWorkTypeName As String, _
								 ByVal sAccountNumber As String)

		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		oDB.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, sWorktypeID)
		oDB.AddParameter("@WorkTypeName", SqlDbType.VarChar, 200, sWorkTypeName)
		oDB.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value)
		oDB.AddParameter("@StandardPrice", SqlDbType.Money, 16, 0)
		oDB.AddParameter("@GLAccount", SqlDbType.VarChar, 100, sAccountNumber)
		oDB.AddParameter("@ClassID", SqlDbType.VarChar, 100, DBNull.Value)
		oDB.ExecNonQuery("spLoadStandardWorkType")

    End Sub
	''' <summary>
	''' Inserts a purchase order type with the given header and detail field set keys. Both keys go
	''' through DBValue, as LoadPOTypes passes 0 when there is no set. All column labels are empty
	''' strings, MarkupType is 0, Active is 1, and the standard header and footer texts are null.
	''' </summary>
	Protected Sub InsertPOType(lCompanyKey As Long, _
								sPurchaseOrderTypeName As String, _
								sDescription As String, _
								lHeaderFieldSetKey As Long, _
								lDetailFieldSetKey As Long)

		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(lCompanyKey))
		oDB.AddParameter("@PurchaseOrderTypeName", SqlDbType.VarChar, 200, DBValue(sPurchaseOrderTypeName))
		oDB.AddParameter("@Description", SqlDbType.VarChar, 1000, DBValue(sDescription))
		oDB.AddParameter("@HeaderFieldSetKey", SqlDbType.Int, 16, DBValue(lHeaderFieldSetKey))
		oDB.AddParameter("@DetailFieldSetKey", SqlDbType.Int, 16, DBValue(lDetailFieldSetKey))
		oDB.AddParameter("@StandardHeaderTextKey", SqlDbType.Int, 16, DBNull.Value)
		oDB.AddParameter("@StandardFooterTextKey", SqlDbType.Int, 16, DBNull.Value)
		oDB.AddParameter("@MarkupType", SqlDbType.SmallInt, 16, 0)
		oDB.AddParameter("@SubjectLabel", SqlDbType.VarChar, 50, "")
		oDB.AddParameter("@QtyLabel", SqlDbType.VarChar, 50, "")
		oDB.AddParameter("@UnitCostLabel", SqlDbType.VarChar, 50, "")
		oDB.AddParameter("@UserDate1Label", SqlDbType.VarChar, 50, "")
		oDB.AddParameter("@UserDate2Label", SqlDbType.VarChar, 50, "")
		oDB.AddParameter("@UserDate3Label", SqlDbType.VarChar, 50, "")
		oDB.AddParameter("@UserDate4Label", SqlDbType.VarChar, 50, "")
		oDB.AddParameter("@UserDate5Label", SqlDbType.VarChar, 50, "")
		oDB.AddParameter("@UserDate6Label", SqlDbType.VarChar, 50, "")
		oDB.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)
		oDB.AddIdentity("@oIdentity")
		oDB.ExecNonQuery("sptPurchaseOrderTypeInsert")
	End Sub
	''' <summary>
	''' Inserts a service with five hourly rates and an hourly cost for companyKey. The five rate
	''' descriptions are always null and Active is 1. GL account and class go through DBValue, while
	''' the work type ID is sent as given.
	''' </summary>
	Protected Sub InsertService(ByVal sServiceCode As String, _
								ByVal sDescription As String, _
								ByVal cHourlyCost As Decimal, _
								ByVal cHourlyRate1 As Decimal, _
								ByVal cHourlyRate2 As Decimal, _
								ByVal cHourlyRate3 As Decimal, _
								ByVal cHourlyRate4 As Decimal, _
								ByVal cHourlyRate5 As Decimal, _
								ByVal sWorkTypeID As String, _
								ByVal sGLAccountNumber As String,
								ByVal sClassID As String)


		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		oDB.AddParameter("@ServiceCode", SqlDbType.VarChar, 50, sServiceCode)
		oDB.AddParameter("@Description", SqlDbType.VarChar, 100, sDescription)
		oDB.AddParameter("@HourlyRate1", SqlDbType.Money, 16, cHourlyRate1)
		oDB.AddParameter("@HourlyRate2", SqlDbType.Money, 16, cHourlyRate2)
		oDB.AddParameter("@HourlyRate3", SqlDbType.Money, 16, cHourlyRate3)
		oDB.AddParameter("@HourlyRate4", SqlDbType.Money, 16, cHourlyRate4)
		oDB.AddParameter("@HourlyRate5", SqlDbType.Money, 16, cHourlyRate5)
		oDB.AddParameter("@Active", SqlDbType.TinyInt, 1, 1)
		oDB.AddParameter("@Description1", SqlDbType.VarChar, 100, System.DBNull.Value)
		oDB.AddParameter("@Description2", SqlDbType.VarChar, 100, System.DBNull.Value)
		oDB.AddParameter("@Description3", SqlDbType.VarChar, 100, System.DBNull.Value)
		oDB.AddParameter("@Description4", SqlDbType.VarChar, 100, System.DBNull.Value)
		oDB.AddParameter("@Description5", SqlDbType.VarChar, 100, System.DBNull.Value)
		oDB.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, sWorkTypeID)
		oDB.AddParameter("@GLAccountNumber", SqlDbType.VarChar, 100, DBValue(sGLAccountNumber))
		oDB.AddParameter("@ClassID", SqlDbType.VarChar, 50, DBValue(sClassID))
		' Parameters are matched by name, so it does not matter that the hourly cost is added last
		' although it is the third argument.
		oDB.AddParameter("@HourlyCost", SqlDbType.Money, 16, cHourlyCost)
		oDB.ExecNonQuery("spLoadStandardService")

	End Sub
	''' <summary>
	''' Inserts an inventory item for companyKey. sUnitDescription and sWorkTypeID must not be
	''' Nothing, since .Length is read on both. An empty value for either is stored as null, and the
	''' standard description is always null.
	''' </summary>
	Protected Sub InsertItem(ByVal sItemID As String, _
							  ByVal sItemType As String, _
							  ByVal sItemName As String, _
							  ByVal cUnitCost As Decimal, _
							  ByVal cUnitRate As Decimal, _
							  ByVal sUnitDescription As String, _
							  ByVal sWorkTypeID As String, _
							  ByVal sExpenseAccountNumber As String, _
							  ByVal dQuantityOnHand As Decimal, _
							  ByVal sSalesAccountNumber As String, _
							  ByVal sClassID As String)


		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		oDB.AddParameter("@ItemID", SqlDbType.VarChar, 50, sItemID)
		oDB.AddParameter("@ItemName", SqlDbType.VarChar, 100, sItemName)
		oDB.AddParameter("@UnitCost", SqlDbType.Money, 16, cUnitCost)
		oDB.AddParameter("@UnitRate", SqlDbType.Money, 16, cUnitRate)
		If sUnitDescription.Length = 0 Then
			oDB.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, DBNull.Value)
		Else
			oDB.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, sUnitDescription)
		End If

		oDB.AddParameter("@StandardDescription", SqlDbType.VarChar, 1000, DBNull.Value)
		If sWorkTypeID.Length = 0 Then
			oDB.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, DBNull.Value)
		Else
			oDB.AddParameter("@BillingItemID", SqlDbType.VarChar, 100, sWorkTypeID)
		End If

		oDB.AddParameter("@ExpenseAccountNumber", SqlDbType.VarChar, 100, sExpenseAccountNumber)
		oDB.AddParameter("@SalesAccountNumber", SqlDbType.VarChar, 100, DBValue(sSalesAccountNumber))
		oDB.AddParameter("@ClassID", SqlDbType.VarChar, 50, DBValue(sClassID))
		' Precision 9 and scale 3 allow six integer digits and three decimals, so the largest
		' quantity that fits is 999999.999.
		oDB.AddParameter("@QuantityOnHand", SqlDbType.Decimal, 16, dQuantityOnHand, 9, 3)
		' The item type arrives as a string but is declared Int, so it must hold numeric text such
		' as "2".
		oDB.AddParameter("@ItemType", SqlDbType.Int, 16, sItemType)
		oDB.ExecNonQuery("spLoadStandardItem")

	End Sub
	''' <summary>
	''' Inserts an active media market for companyKey with its rank and PO kind. The rank goes
	''' through DBValue with 0 as the second argument, and the identity output is registered but not
	''' returned.
	''' </summary>
	Protected Sub InsertMediaMarket(ByVal sMarketID As String, _
								 ByVal sMarketName As String, _
								 ByVal iRank As Int32, _
								 ByVal POKind As Int32)

        oDB.RemoveParameters()
        oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        oDB.AddParameter("@MarketID", SqlDbType.VarChar, 50, sMarketID)
        oDB.AddParameter("@MarketName", SqlDbType.VarChar, 200, sMarketName)
        oDB.AddParameter("@POKind", SqlDbType.Int, 16, POKind)
        oDB.AddParameter("@Active", SqlDbType.Int, 16, 1)
        oDB.AddParameter("@Rank", SqlDbType.Int, 16, DBValue(iRank, 0))
        oDB.AddIdentity("@oIdentity")
        oDB.ExecNonQuery("sptMediaMarketInsert")

	End Sub

	''' <summary>
	''' Inserts a project type for companyKey. Any subject left out is sent as an empty string
	''' rather than null, the number prefix and description are null, and NextProjectNum starts at
	''' 0.
	''' </summary>
	Protected Sub InsertProjectType(ByVal msProjectTypeName As String, _
									Optional ByVal msSubject1 As String = "", _
									Optional ByVal msSubject2 As String = "", _
									Optional ByVal msSubject3 As String = "", _
									Optional ByVal msSubject4 As String = "", _
									Optional ByVal msSubject5 As String = "", _
									Optional ByVal msSubject6 As String = "", _
									Optional ByVal msSubject7 As String = "", _
									Optional ByVal msSubject8 As String = "")

		oDB.RemoveParameters()
		oDB.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		oDB.AddParameter("@ProjectTypeName", SqlDbType.VarChar, 100, msProjectTypeName)
		oDB.AddParameter("@Description", SqlDbType.VarChar, 500, System.DBNull.Value)
		oDB.AddParameter("@Subject1", SqlDbType.VarChar, 200, msSubject1)
		oDB.AddParameter("@Subject2", SqlDbType.VarChar, 200, msSubject2)
		oDB.AddParameter("@Subject3", SqlDbType.VarChar, 200, msSubject3)
		oDB.AddParameter("@Subject4", SqlDbType.VarChar, 200, msSubject4)
		oDB.AddParameter("@Subject5", SqlDbType.VarChar, 200, msSubject5)
		oDB.AddParameter("@Subject6", SqlDbType.VarChar, 200, msSubject6)
		oDB.AddParameter("@Subject7", SqlDbType.VarChar, 200, msSubject7)
		oDB.AddParameter("@Subject8", SqlDbType.VarChar, 200, msSubject8)
		oDB.AddParameter("@ProjectNumPrefix", SqlDbType.VarChar, 20, System.DBNull.Value)
		oDB.AddParameter("@NextProjectNum", SqlDbType.Int, 16, 0)
		oDB.ExecNonQuery("spLoadStandardProjectType")

    End Sub
	''' <summary>
	''' Writes one task priority straight from a loaded record through the update procedure. Passing
	''' key 0 asks it to create a row rather than match an existing one.
	''' </summary>
	Protected Sub InsertTaskPriority(item As ASObject)
		oDB.RemoveParameters()
		' CLng makes the key a Long, matching the type of the other key values passed to oDB.
		oDB.AddParameter("@TaskPriorityKey", CLng(0))
		oDB.AddParameter("@CompanyKey", companyKey)
		' The priority name goes through DBValue, while the three numeric fields fall back to 0
		' through OverrideBlank.
		oDB.AddParameter("@PriorityName", DBValue(item("PriorityName")))
		oDB.AddParameter("@Active", OverrideBlank(item("Active"), 0))
		oDB.AddParameter("@DisplayOrder", OverrideBlank(item("DisplayOrder"), 0))
		oDB.AddParameter("@IsDefault", OverrideBlank(item("IsDefault"), 0))
		oDB.ExecNonQuery("sptTaskPriorityUpdate")
	End Sub

End Class
End Namespace
