' Serves remote requests for job titles: it looks one up, loads the company's titles with a setup
' package, saves batches of title lines with their linked services, and validates imported rows.
' Handlers call initRequest first and return the response as it stands on failure. The load and
' save handlers then check the adminsetup_globaloptionslists right. Saving passes client lines to
' updateDM, which calls updateTitleLine for new and existing lines and deleteTitleLine for removed
' ones. On import, prepImport turns a semicolon-separated ServiceKey field into a services array
' of key objects.
Imports com
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager

Namespace WJAPP.Modules.Admin
Public Class TitleX
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

	Public Function getData(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If
		Me.d.RemoveParameters(False)
		' TitleKey and TitleID are both passed along with the company key. TitleID goes through
		' OverrideBlank without the 0 and empty-string arguments used for the key.
		Me.d.AddParameter("@TitleKey", Me.u.OverrideBlank(Me.parms("TitleKey"), 0, ""))
		Me.d.AddParameter("@TitleID", Me.u.OverrideBlank(Me.parms("TitleID")))
		Me.d.AddParameter("@CompanyKey", Me.companyKey)
		Dim table As DataTable = Me.d.ExecuteDataTable("sptTitleGet")
		Me.addTable(table, "table")
		Return Me.setResponse()
	End Function

	Public Function loadTitles(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If

		If Not Me.checkAccess(,,"adminsetup_globaloptionslists") Then
			Return Me.setResponseAccessDenied()
		End If

		' The setup package also carries the UseDepartment, RequireDepartment and AvalaraEnabled
		' settings. Only the first table of the returned dataset is sent, as list.
		Me.packageSetup(Me.data,,"adminUserSettings","UseDepartment,RequireDepartment,AvalaraEnabled","titlesSetup")

		Me.d.RemoveParameters(False)
		Me.d.AddParameter("@CompanyKey", Me.companyKey)
		Dim ds As DataSet = Me.d.ExecuteDataset("sptTitleGetAllDetails")
		Me.addTable(ds.Tables(0),"list")

		Return Me.response
	End Function


	Public Function updateTitle(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If

		If Not Me.hasRight("adminsetup_globaloptionslists") Then
			Return Me.setResponseAccessDenied()
		End If

		Me.response("keyMap") = Me.updateDM(Me.parms("lines"),"lines","TitleKey",
		New UpdateMethodCall(AddressOf Me.updateTitleLine),
		New UpdateMethodCall(AddressOf Me.updateTitleLine),
		New DeleteMethodCall(AddressOf Me.deleteTitleLine))

		Return Me.setResponse()
	End Function


	Private Function updateTitleLine(dataItem As TheSilentGroup.Fluorine.ASObject) As Long

		Try
			'' Update header
			Me.d.RemoveParameters(False)
			Me.d.AddParameter("@TitleKey", Me.u.OverrideBlank(dataItem("TitleKey"), 0, ""))
			Me.d.AddParameter("@CompanyKey", Me.companyKey)
			Me.d.AddParameter("@TitleID", Me.u.DBValue(dataItem("TitleID")))
			Me.d.AddParameter("@TitleName", Me.u.DBValue(dataItem("TitleName")))
			Me.d.AddParameter("@HourlyRate", Me.u.OverrideBlank(dataItem("HourlyRate"), 0.0,"",2))
			Me.d.AddParameter("@HourlyCost", Me.u.OverrideBlank(dataItem("HourlyCost"), 0.0,"",2))
			Me.d.AddParameter("@Active", Me.u.OverrideBlank(dataItem("Active"), 0, ""))
			Me.d.AddParameter("@DepartmentKey", Me.u.OverrideBlank(dataItem("DepartmentKey"), 0, ""))
			Me.d.AddParameter("@WorkTypeKey", Me.u.OverrideBlank(dataItem("WorkTypeKey"), 0, ""))
			Me.d.AddParameter("@GLAccountKey", Me.u.OverrideBlank(dataItem("GLAccountKey"), 0, ""))
			Me.d.AddParameter("@Taxable", Me.u.OverrideBlank(dataItem("Taxable"), 0, ""))
			Me.d.AddParameter("@Taxable2", Me.u.OverrideBlank(dataItem("Taxable2"), 0, ""))
			Me.d.AddParameter("@AvalaraTaxCodeKey", Me.u.DBValue(dataItem("AvalaraTaxCodeKey")))
			Me.d.ExecNonQuery("sptTitleUpdate")

			' Only a return of exactly -1 is reported, under adminTitleUpdate, and stops the save.
			' Any other value, e.g. 57, goes on as the title key.
			Select Case Me.d.ReturnValue
				Case -1
					Me.appendError(Me.d.ReturnValue.ToString,"row",dataItem("ItemKey"),"adminTitleUpdate")
					Return -1
			End Select

			Dim titleKey As Long = Me.d.ReturnValue

			' Service links are written only after the key is known, because a new title gets its
			' key from ReturnValue after sptTitleUpdate. When TitleServiceKeys is absent, this
			' method makes no tTitleService call.
			If dataItem("TitleServiceKeys") IsNot Nothing Then
				Me.updateChildTable("tTitleService","TitleKey",titleKey,"ServiceKey",dataItem("TitleServiceKeys"))
			End If

			Me.response("TitleKey") = titleKey
			Return titleKey
		Catch ex As Exception
			Me.appendError(ex.Message,"row")
			Return -1
		End Try
	End Function

	''' <summary>
	''' Deletes by TitleKey and company. A negative ReturnValue is appended as a row error under
	''' adminTitleDelete, and nothing is returned to the caller.
	''' </summary>
	Private Sub deleteTitleLine(dataItem As TheSilentGroup.Fluorine.ASObject)

		Dim titleKey As Long = dataItem("TitleKey")

		Me.d.RemoveParameters(False)
		Me.d.AddParameter("@TitleKey",titleKey)
		Me.d.AddParameter("@CompanyKey", Me.companyKey)
		Me.d.ExecNonQuery("sptTitleDelete")
		If Me.d.ReturnValue < 0 Then 
			Me.appendError(Me.d.ReturnValue.ToString,"row",titleKey,"adminTitleDelete")
		End If


	End Sub

	Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport

		Dim f = New GALTEVIO.Framework.Functions
		With validation
			.validLength("TitleID", 50)
			.validLength("TitleName", 500)
			.validNumber("HourlyRate", maxSize:=Nothing, isInteger:=False)
			.validNumber("HourlyCost", maxSize:=Nothing, isInteger:=False)
			' Department and work type are resolved to entity keys only when the import has those
			' columns. Each is looked up through Functions with the row's company.
			If .columnExists("DepartmentKey") Then
				.setEntityKey("DepartmentKey", f.ValidDepartment(.s.CompanyKey, .getFieldValue("DepartmentKey")))
			End If
			If .columnExists("WorkTypeKey") Then
				.setEntityKey("WorkTypeKey", f.ValidBillingItem(.getFieldValue("WorkTypeKey"), .s.CompanyKey))
			End If
			.validBoolean("Active", 1)
			.validBoolean("Taxable", False)
			.validBoolean("Taxable2", False)

			Dim services As New ArrayList
			' Need to turn the ; deliminated string into a ArrayList of ASObjects
			If .columnExists("ServiceKey") Then
				' Each ;-separated value becomes an object with TitleKey 0 and a validated
				' ServiceKey, so "3;7" yields two objects. An empty field still splits into one
				' empty string and yields one object.
				Dim keys As String() = .getFieldValue("ServiceKey").Split(";"c)
				For Each key As String In keys
					Dim item As New TheSilentGroup.Fluorine.ASObject
					item.Add("TitleKey",0)
					item.add("ServiceKey",f.validService(.companyKey,key))
					services.Add(item)
				Next
			End If
			' services is set on every row, as an empty array when there is no ServiceKey column.
			.setFieldValue("services",services.ToArray)


		End With
		Return Not validation.rowErrorsExist
	End Function
	Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
		With validation
			.required("TitleID")
			.required("TitleName")
			' DepartmentKey is required only when the RequireDepartments flag is on, while TitleID
			' and TitleName are required on every row.
			If .s.RequireDepartments Then
				.required("DepartmentKey")
			End If
		End With
		Return Not validation.rowErrorsExist
	End Function


End Class

End Namespace
