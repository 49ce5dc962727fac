' Loads the custom fields for one record into a DataView, fills their values from posted form
' fields, and writes changed values back through stored procedures. A caller first sets Session
' and either GetFieldSetKey or ObjectFieldSetKey, then calls GetData. ReadFromForm or UpdateField
' then change the values, and UpdateDatabase writes them. mdvFields, mbIsPopulated and mbValidated
' are shared by all of these steps. Option Strict Off lets the untyped DataRow values be compared
' with Integer constants and assigned to Long without casts.
Option Strict Off

Namespace WJAPP.Services
	Friend Class WebToLeadCustomFields
		' This class provides web form services for custom fields.
		' It adds the ability to move custom field data to the database.
		Private d As New GALTEVIO.Framework.DAL
		Private s As GALTEVIO.Framework.DBSession
		Private u As New GALTEVIO.Framework.Utilities
		''' <summary>
		''' Zero means no key. mlFieldSetKey selects the field definitions, and mlObjectFieldSetKey
		''' selects the record's stored set of values.
		''' </summary>
		Private mlFieldSetKey As Long = 0
		Private mlObjectFieldSetKey As Long = 0
		Private msPrefix As String = "CF_"        ' How the fields will be named in the HTML
		Private Const DISPLAY_TYPE_DATE As Integer = 3
		Private Const DISPLAY_TYPE_SEPARATOR As Integer = 8
		Private Const DISPLAY_TYPE_SINGLE_CHECKBOX As Integer = 9
		Private mbIsPopulated As Boolean = False
		Private mdvFields As DataView
		''' <summary>
		''' UpdateField clears this flag, and UpdateDatabase writes only while it is True. After
		''' reading the form, the caller must set Validated back to True before any write can
		''' happen.
		''' </summary>
		Private mbValidated As Boolean = True
		
		' The database session object
		Public Property Session() As GALTEVIO.Framework.DBSession
			Get
				Session = s
			End Get
			Set(ByVal Value As GALTEVIO.Framework.DBSession)
				s = Value
				' The utilities object gets the same session, so its date conversion can use the
				' session culture.
				u.s = s
			End Set
		End Property
		
		Public Property ObjectFieldSetKey() As Long
			Get
				ObjectFieldSetKey = mlObjectFieldSetKey
			End Get
			Set(ByVal Value As Long)
				' Setting zero drops the loaded fields so GetData reloads from the definitions. A
				' nonzero key does not reload anything until GetData is called.
				If Value = 0 Then
					mbValidated = True
					mbIsPopulated = False
					mdvFields = Nothing
				End If
				mlObjectFieldSetKey = Value
			End Set
		End Property
		
		Public Property Prefix() As String
			Get
				Prefix = msPrefix
			End Get
			Set(ByVal Value As String)
				msPrefix = Value
			End Set
		End Property
		
		Public Property Validated() As Boolean
			Get
				Validated = mbValidated
			End Get
			Set(ByVal Value As Boolean)
				mbValidated = Value
			End Set
		End Property
		
		Public ReadOnly Property ErrorCount() As Long
			Get
				ErrorCount = u.ErrorCount
			End Get
		End Property
		
		Public Function CreateNew() As Long
			With d
				.RemoveParameters()
				.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey))
				.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
				.ExecNonQuery("spCF_tObjectFieldSetInsert")
				' A null identity becomes -1, which is recorded as a missing field set.
				CreateNew = u.OverrideNull(.GetParameterValue("@oIdentity"), -1)
				If CreateNew = -1 Then
					u.ErrorAdd("The field set did not exist")
				Else
					mlObjectFieldSetKey = CreateNew
				End If
			End With
		End Function
		
		Public Function GetFieldSetKey(ByVal sAssociatedEntity As String, ByVal lOwnerEntityKey As Long) As Long
			d.RemoveParameters()
			d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sAssociatedEntity)
			d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, lOwnerEntityKey)
			d.ExecNonQuery("spCF_GetAEFieldSet")
			' The key arrives as the procedure's return value, not as a result row.
			mlFieldSetKey = d.ReturnValue
			GetFieldSetKey = mlFieldSetKey
		End Function
		
		Public Sub GetData()
			mbValidated = True
			' The branch depends on the keys. With neither key there are no fields. With only a
			' field set key, blank definitions are loaded. With an object set key, stored values
			' are loaded.
			If mlFieldSetKey = 0 And mlObjectFieldSetKey = 0 Then
				' this is a leaf entity with no associate fieldset, so disable the custom field set
				' but keep the class instantiated so that the web form can return.
				mdvFields = Nothing
				mbIsPopulated = False
			ElseIf mlObjectFieldSetKey = 0 Then
				' Existing record without object'd data, go get the field definitions
				With d
					.RemoveParameters()
					.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey))
					mdvFields = d.ExecuteDataView("spCF_GetFieldSetFields")
					If mdvFields Is Nothing Then
						u.ErrorAdd("The data requested cannot be found")
					Else
						' Definitions have no value column, so one is added with null values.
						' Because the row's original value is null, UpdateDatabase treats a later
						' blank value as unchanged.
						mdvFields.Table.Columns.Add("FieldValue", System.Type.GetType("System.String"))
						mbIsPopulated = True
					End If
				End With
			Else
				With d
					.RemoveParameters()
					.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, u.DBValue(mlObjectFieldSetKey))
					mdvFields = d.ExecuteDataView("spCF_GetFieldData")
					If mdvFields Is Nothing Then
						u.ErrorAdd("The data requested cannot be found")
					Else
						' Only a non-empty result counts as loaded. The field set key is then
						' taken from the first row.
						If mdvFields.Count > 0 Then
							mlFieldSetKey = mdvFields(0)("FieldSetKey")
							mbIsPopulated = True
						End If
					End If
				End With
			End If
		End Sub
		
		Public Sub UpdateField(ByVal sFieldName As String, ByVal sNewValue As String)
			Dim dt As DataTable
			Dim ardr() As DataRow
			Dim dr As DataRow
			
			' The flag is cleared even when nothing is loaded or the field is not found.
			mbValidated = False
			If mbIsPopulated Then
				dt = mdvFields.Table
				' The first row whose FieldName matches exactly is the one updated.
				ardr = dt.Select("FieldName = '" & sFieldName & "'")
				If ardr.Length > 0 Then
					dr = ardr(0)
					' ok, we have this record
					If dr("DisplayType") <> DISPLAY_TYPE_SEPARATOR Then
						If dr("DisplayType") = DISPLAY_TYPE_DATE Then   ' Date convert back to mdy if possible
							If sNewValue.Length > 0 Then
								If u.ToSystemDate(sNewValue, "", s.Culture).Length > 0 Then
									dr.Item("FieldValue") = u.ToSystemDate(sNewValue, "", s.Culture)
								Else
									dr.Item("FieldValue") = sNewValue ' Let it catch the error
								End If
							Else
								dr.Item("FieldValue") = sNewValue
							End If
						ElseIf dr("DisplayType") = DISPLAY_TYPE_SINGLE_CHECKBOX Then
							' A blank checkbox value becomes "NO", because browsers do not post
							' unchecked boxes.
							dr.Item("FieldValue") = u.OverrideBlank(sNewValue, "NO")
						Else
							dr.Item("FieldValue") = sNewValue
						End If
					End If
				Else
					u.ErrorAdd("Field '" & sFieldName & "' was not found")
				End If
			End If
		End Sub
		
		Public Function ReadFromForm() As Boolean
			' returns true if no validation errors
			Dim dr As DataRow
			Dim lLoop As Long
			Dim oRequest As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
			
			If mbIsPopulated Then
				' Earlier errors are cleared so the result reflects only this read. An exception
				' stops the loop at the failing row and becomes one error.
				u.ErrorClearAll()
				Try
					While lLoop < mdvFields.Table.Rows.Count
						dr = mdvFields.Table.Rows(lLoop)
						' The posted field name is the prefix plus FieldName; with the default
						' prefix, field Color is read from CF_Color.
						Me.UpdateField(dr("FieldName"), u.OverrideBlank(oRequest.Form(msPrefix & dr("FieldName"))))
						lLoop = lLoop + 1
					End While
				Catch ex As Exception
					u.ErrorAdd(ex.Message)
				End Try
				ReadFromForm = (Me.ErrorCount = 0)
			Else
				ReadFromForm = True
			End If
		End Function
		
		Public Function formHasValues() As Boolean
			' returns true if any custom field on the form has a value
			Dim dr As DataRow
			Dim lLoop As Long
			Dim oRequest As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
			
			If mbIsPopulated Then
				Try
					While lLoop < mdvFields.Table.Rows.Count
						dr = mdvFields.Table.Rows(lLoop)
						' The first non-blank posted field returns True. An exception is recorded
						' and the result is False.
						If u.OverrideBlank(oRequest.Form(msPrefix & dr("FieldName"))).Length > 0 Then
							Return True
						End If
						lLoop = lLoop + 1
					End While
				Catch ex As Exception
					u.ErrorAdd(ex.Message)
				End Try
			End If
			Return False
		End Function
		
		
		Public Sub UpdateDatabase()
			' Compares the current value of the recordset with the original one.
			' Adds new records as necessary.
			Dim dr As DataRow
			Dim sValue As String
			Dim sOriginal As String
			Dim dv As DataView
			
			If mbIsPopulated Then
				dv = mdvFields
				dv.RowFilter = ""
				If mbValidated Then
					' The loop walks the table rows directly, so no row filter limits which rows
					' are written.
					For Each dr In dv.Table.Rows
						If dr("DisplayType") <> DISPLAY_TYPE_SEPARATOR Then
							sValue = u.OverrideNull(dr("FieldValue", DataRowVersion.Current), "")
							sOriginal = u.OverrideNull(dr("FieldValue", DataRowVersion.Original), "")
							' Only changed values are written. For example, an original null and a
							' new "" are both "", so nothing is sent. A new value of "Red" is
							' sent.
							If sValue <> sOriginal Then
								' The value set is created only when the first changed value is
								' found. After that the key is nonzero, so it is not created
								' again.
								If mlObjectFieldSetKey = 0 Then
									' we have a empty field set, get a key for it
									Me.CreateNew()
								End If
								' Any recorded error stops the remaining writes, not only one from
								' CreateNew. Values already written stay in the database.
								If Me.ErrorCount > 0 Then Exit Sub
								UpdateDatabaseField(dr("FieldDefKey"), mlObjectFieldSetKey, dr("FieldValue"))
							End If
						End If
					Next dr
				End If
			End If
		End Sub
		
		''' <summary>
		''' Each changed value is written by its own procedure call, keyed by its field definition
		''' and its value set.
		''' </summary>
		Private Sub UpdateDatabaseField(ByVal lFieldDefKey As Long, ByVal lObjectFieldSetKey As Long, ByVal sFieldValue As String)
			With d
				.RemoveParameters()
				.AddParameter("@FieldDefKey", SqlDbType.Int, 16, u.DBValue(lFieldDefKey))
				.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, u.DBValue(lObjectFieldSetKey))
				.AddParameter("@FieldValue", u.DBValue(sFieldValue))
				.ExecNonQuery("spCF_tFieldValueUpdate")
			End With
		End Sub
	End Class
End Namespace
