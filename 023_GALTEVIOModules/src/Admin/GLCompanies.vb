' Keeps GL company records for a grid editor. The constructor names the table and key fields the
' base class works from; getDataTable and getDataSet read companies, updateData saves one row and
' deleteData removes one. updateAll follows the base save by rebuilding each company's access list
' from the glcompanyaccess changes. Stored procedure return values carry outcomes, and negative
' values become user-facing error messages. saveLogos and deleteLogo set or clear one company's
' report logo within the caller's company, and the Validation region checks imported rows field by
' field.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Security

Namespace Admin
	
	
	Public Class GLCompanies
		Inherits GridEntryBase
    Implements GALTEVIO.Framework.IValidation

		''' <summary>
		''' Sets the table, primary key, ID and display field names used by GridEntryBase;
		''' updateData writes the saved key back under primaryKeyField, so that field must stay
		''' GLCompanyKey.
		''' </summary>
		Sub New()
			tableName = "tGLCompany"
			primaryKeyField = "GLCompanyKey"
			idField = "GLCompanyID"
			dataItemParm = "GLCompanyName"
		End Sub

        ''' <summary>
        ''' Both arguments are optional, but only key is passed to sptGLCompanyGet, so id has no
        ''' effect here and the default key of 0 is sent as is.
        ''' </summary>
        Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As System.Data.DataTable
            d.RemoveParameters()
            d.AddParameter("@GLCompanyKey", key)
            Return d.ExecuteDataTable("sptGLCompanyGet")
        End Function

      Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet
			Dim dset As New System.Data.DataSet
			Dim table As New ArrayList
			Try

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                dset = d.ExecuteDataset("sptGLCompanyGetAllDetails")
                ' These names label the result tables in order (glcompanies, addresses,
                ' glcompanyaccess), and tables is ByRef so the caller receives them alongside the
                ' DataSet.
                table.Add("glcompanies")
                table.Add("addresses")
                table.Add("glcompanyaccess")
                tables = table.ToArray

			Catch ex As Exception
				' On failure the error is recorded at row level, and the empty DataSet created
				' above is returned with tables left as passed in.
				appendError(ex.Message, "row")
			End Try

			Return dset
		End Function

         Public Overrides Function updateAll(ByVal request As ASObject) As ASObject
            ' Each element is one access row carrying GLCompanyKey, Entity and EntityKey; the
            ' array is taken from the request before the base save runs.
            Dim changedEntityValues As Array = request("parameters")("glcompanyaccess")

            Dim companies As New System.Collections.Hashtable
            Dim companyEntities As Hashtable
            Dim entitiesKeys As ArrayList
            Dim companyKey As Integer
            ' The base save runs first so that a newly inserted company's key is available in
            ' newResponse data; if it reported errors, no access rows are touched.
            Dim newResponse As ASObject = MyBase.updateAll(request)
            If newResponse.ContainsKey("errors") Then Return newResponse

            Try
                For Each changedEntityValue As ASObject In changedEntityValues
                    companyKey = 0
                    ' Rows for an existing company carry its key, and rows with 0 or less belong
                    ' to the company just inserted. Example: one row with GLCompanyKey 7 and one
                    ' with 0, after an insert that returned 12, are grouped under 7 and 12.
                    If changedEntityValue("GLCompanyKey") > 0 Then
                        companyKey = changedEntityValue("GLCompanyKey")
                    Else
                        companyKey = newResponse("data")("GLCompanyKey")
                    End If
                    ' companies maps a company key to a Hashtable of entity name to an ArrayList
                    ' of entity keys, so rows for the same company and entity collect into one
                    ' list.
                    If Not companies.ContainsKey(companyKey) Then companies.Add(companyKey, New Hashtable)
                    companyEntities = companies(companyKey)

                    If Not companyEntities.ContainsKey(changedEntityValue("Entity")) Then
                        changedEntityValue("GLCompanyKey") = companyKey
                        companyEntities.Add(changedEntityValue("Entity"), New ArrayList)
                    End If
                    entitiesKeys = companyEntities(changedEntityValue("Entity"))
                    entitiesKeys.Add(changedEntityValue("EntityKey"))
                Next

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", Me.companyKey)
                d.AddParameter("@UserKey", Me.userKey)
                ' Every listed company for this company and user also gets an entry, even with no
                ' changed rows. An empty Hashtable means its existing access is deleted and
                ' nothing is inserted back.
                dt = d.ExecuteDataTable("sptGLCompanyGetList")

                For Each dr As System.Data.DataRow In dt.Rows
                    If Not companies.ContainsKey(dr("GLCompanyKey")) Then
                        companies.Add(dr("GLCompanyKey"), New Hashtable)
                    End If
                Next

                ' Each company is handled by its own updateCompanyAccess call, which records its
                ' own failure, so the loop goes on to the next company.
                For Each keyvalue As DictionaryEntry In companies
                    Me.updateCompanyAccess(keyvalue.Key, keyvalue.Value)
                Next
            Catch ex As Exception
                ' Errors from grouping or listing are appended, but newResponse is still returned
                ' as the base save built it.
                appendError(ex.Message)
            End Try

            Return newResponse
        End Function

        ''' <summary>
        ''' Saves one company row through sptGLCompanyUpdate and returns its key, or a negative
        ''' value when the row is refused or an exception occurs.
        ''' </summary>
        Public Overrides Function updateData(ByVal dataItem As ASObject) As Long

            Try
                d.RemoveParameters()

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem("GLCompanyKey"), 0))
                d.AddParameter("@GLCompanyID", SqlDbType.VarChar, 50, u.DBValue(dataItem("GLCompanyID")))
                d.AddParameter("@GLCompanyName", SqlDbType.VarChar, 500, u.DBValue(dataItem("GLCompanyName")))
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(dataItem("Active"), 0))
                d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(dataItem("AddressKey"), 0))
                d.AddParameter("@PrintedName", SqlDbType.VarChar, 500, u.DBValue(dataItem("PrintedName")))
                d.AddParameter("@WebSite", SqlDbType.VarChar, 100, u.DBValue(dataItem("WebSite")))
                d.AddParameter("@Phone", SqlDbType.VarChar, 50, u.DBValue(dataItem("Phone")))
                d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(dataItem("Fax")))
                d.AddParameter("@EINNumber", SqlDbType.VarChar, 30, u.DBValue(dataItem("EINNumber")))
                d.AddParameter("@StateEINNumber", SqlDbType.VarChar, 30, u.DBValue(dataItem("StateEINNumber")))
                d.AddParameter("@BankAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem("BankAccountKey"), 0))
                d.AddParameter("@LayoutKey", SqlDbType.Int, 16, u.DBValue(dataItem("LayoutKey"), 0))
                d.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(dataItem("InvoiceTemplateKey"), 0))
                d.AddParameter("@EstimateTemplateKey", SqlDbType.Int, 16, u.DBValue(dataItem("EstimateTemplateKey"), 0))
                d.ExecNonQuery("sptGLCompanyUpdate")

                ' The return value is the saved company's key, or -1 when the Company ID is
                ' already in use. Other negative values get no message and are stored and returned
                ' like a key.
                Dim key As Long = d.ReturnValue

                If key < 0 Then
                    Select Case key
                        Case -1
                            appendError("This Company ID already exists.")
                            Return key

                    End Select
                End If
                ' Writes the key into the current data row under GLCompanyKey, so a newly inserted
                ' company's key travels with the row data.
                data(Me.primaryKeyField) = key
                Return key

            Catch ex As Exception
                ' Any exception is recorded against the row and reported as -1, the same value
                ' used for a duplicate ID.
                appendError(ex.Message, "row")
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Replaces one company's access list: existing rows are deleted, then one row is inserted
        ''' per entity key, all on one connection that is committed at the end or rolled back on
        ''' failure.
        ''' </summary>
        Private Sub updateCompanyAccess(ByVal GLCompanyKey As Long, ByVal EntityKeys As Hashtable)
            Dim entity As String
            Dim entityKeyList As ArrayList
            Dim e As DictionaryEntry
            Try
                ' Auto-close is turned off so the delete and the inserts share one open
                ' connection; both exit paths set it back to True.
                d.AutoCloseConnection = False
                d.RemoveParameters()
                d.AddParameter("@GLCompanyKey", GLCompanyKey)
                d.ExecNonQuery("sptGLCompanyAccessDelete")

                For Each e In EntityKeys
                    entity = e.Key
                    entityKeyList = e.Value
                    ' Example: {Users: [3, 5]} inserts two rows, Entity Users with EntityKey 3 and
                    ' 5, each tagged with this GL company and the caller's companyKey.
                    For Each entityKey As Long In entityKeyList
                        d.RemoveParameters()
                        d.AddParameter("@Entity", entity)
                        d.AddParameter("@EntityKey", entityKey)
                        d.AddParameter("@GLCompanyKey", GLCompanyKey)
                        d.AddParameter("@CompanyKey", companyKey)
                        d.ExecNonQuery("sptGLCompanyAccessInsert")
                    Next
                Next
                d.CommitTransaction()
                d.CloseConnection()
                d.AutoCloseConnection = True

            Catch ex As Exception
                ' On failure the delete and inserts are rolled back and the message is recorded
                ' without rethrowing.
                d.RollbackTransaction()
                d.CloseConnection()
                d.AutoCloseConnection = True
                appendError(ex.Message)
            End Try
        End Sub

        Public Overrides Function deleteData(ByVal key As Long) As Boolean
            d.RemoveParameters()
            d.AddParameter("@GLCompanyKey", key)
            d.ExecNonQuery("sptGLCompanyDelete")
            ' Return values -1 to -8 each name the kind of record still tied to the company. Any
            ' other negative value returns False with no message, and zero or more returns True.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("The company could not be deleted because there are GL Transactions posted to this company.")
                    Case -2
                        appendError("The company could not be deleted because there are Vendor Invoices entered to this company.")
                    Case -3
                        appendError("The company could not be deleted because there are Client Invoices entered to this company.")
                    Case -4
                        appendError("The company could not be deleted because there are Payments entered to this company.")
                    Case -5
                        appendError("The company could not be deleted because there are Receipts entered to this company.")
                    Case -6
                        appendError("The company could not be deleted because there are Journal Entries entered to this company.")
                    Case -7
                        appendError("The company could not be deleted because there are Projects entered to this company.")
                    Case -8
                        appendError("The company could not be deleted because there are Media Estimates entered to this company.")
                End Select

                Return False
            End If

            Return True
        End Function
        'TFS 31565
        'Let us have a company table based window to allow reports features to let the user upload a report logo
        Public Function saveLogos(ByVal request As ASObject) As ASObject
            ' When initRequest returns False, its response is returned at once and nothing is
            ' written.
            If Not initRequest(request) Then Return response
            Dim sql As String = "Update tGLCompany Set ReportLogo = @ReportLogo "
            ' The update matches only rows in the caller's companyKey as well as the requested
            ' GLCompanyKey, so a key from another company updates no row.
            sql &= "Where CompanyKey = @CompanyKey"
            sql &= " and GLCompanyKey = @GLCompanyKey"
            d.RemoveParameters()
            ' A missing LogoSave is stored as an empty string, unlike the null that deleteLogo
            ' writes.
            d.AddParameter("@ReportLogo", If(CStr(parms("LogoSave")), ""))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@GLCompanyKey", parms("GLCompanyKey"))
            d.ExecNonQuery(CommandType.Text, sql, True)
            Return setResponse()

        End Function
        Public Function deleteLogo(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            ' Clears the logo by writing null, using the same company and GL company filter as
            ' saveLogos.
            Dim sql As String = "Update tGLCompany Set ReportLogo = null "
            sql &= "Where CompanyKey = @CompanyKey"
            sql &= " and GLCompanyKey = @GLCompanyKey"
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@GLCompanyKey", parms("GLCompanyKey"))
            d.ExecNonQuery(CommandType.Text, sql, True)
            Return setResponse()


        End Function
#Region "Validation and Import"
            ''' <summary>
            ''' The length limits match the VarChar sizes that updateData gives sptGLCompanyUpdate.
            ''' AddressKey and BankAccountKey are looked up within the row's company, and the result
            ''' is False if any check added a row error.
            ''' </summary>
            Public Overloads Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
                Dim f As New GALTEVIO.Framework.Functions
                With validation
                    .validLength("GLCompanyName", 500)
                    .validLength("GLCompanyID", 50)
                    .validBoolean("Active", True)
                    .setEntityKey("AddressKey", f.ValidAddressName(.companyKey, .getFieldValue("AddressKey")))
                    .validLength("PrintedName", 500)
                    .validLength("Phone", 50)
                    .validLength("Fax", 50)
                    .validLength("EINNumber", 30)
                    .validLength("StateEINNumber", 30)
                    .validLength("WebSite", 100)
                    ' The bank account must resolve to a GL account of the Bank type.
                    .setEntityKey("BankAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("BankAccountKey"), GALTEVIO.Framework.GLAccountType.Bank))
                    Return Not .rowErrorsExist
                End With
            End Function

            Public Overloads Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
                With validation
                    ' Only GLCompanyName is required, so a row without GLCompanyID still passes
                    ' this check.
                    .required("GLCompanyName")
                    Return Not .rowErrorsExist
                End With
            End Function
#End Region

    End Class


End Namespace
