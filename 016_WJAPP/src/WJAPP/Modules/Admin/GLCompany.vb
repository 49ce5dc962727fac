' Serves the admin screens that maintain GL companies: it loads them as lists and as single
' records, saves and deletes them, manages which entities may use each GL company, stores or
' clears report logos, and validates imported rows. Each request handler first calls initRequest
' and then usually checkAccess, and returns early on failure. It then fills parameters on the
' shared data object d and runs a stored procedure or SQL text. Results go into data, and
' setResponse returns them. Because d's parameter list is shared, every query first calls
' RemoveParameters, and isOwnGLCompany resets it too, so it must run before a caller adds its own
' parameters.
Imports com.TheSilentGroup

Namespace WJAPP.Modules.Admin

  Public Class GLCompany

    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Returns three tables from one stored procedure call, plus invoice and estimate template
    ''' lookup lists, all scoped to the current companyKey.
    ''' </summary>
    Public Function loadGLCompanies(ByVal request As fluorine.ASObject) As fluorine.ASObject 'Data.DataSet

      If Not initRequest(request) Then Return response
      If Not checkAccess(, , "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

      ' The ShowInactiveInCriteria preference requested here is read back below from
      ' data!init!prefs to choose the lookup filter.
      packageSetup(data, , , "UseBillingTitles,ShowICTSetup,ShowInactiveInCriteria,LayoutFromGLCompany,EnableInvoiceEstimateLayouts")
      With d
        .RemoveParameters()
        .AddParameter("@CompanyKey", companyKey)
        ' The tables are mapped by position, so the procedure's result order decides which table
        ' becomes glcompanies, addresses and glcompanyaccess.
        Dim ds = .ExecuteDataset("sptGLCompanyGetAllDetails")
        addTable(ds.Tables(0), "glcompanies")
        addTable(ds.Tables(1), "addresses")
        addTable(ds.Tables(2), "glcompanyaccess")

        ' If the preference is true, the filter is empty and inactive templates stay in the lists.
        ' If it is false or blank, the filter is "Active".
        Dim activeFilterList As String = IIf(u.OverrideBlank(data!init!prefs!ShowInactiveInCriteria, False, ""), "", "Active")

		' The lists container must exist before the two data!lists.Add calls below.
		data.Add("lists", New fluorine.ASObject())

        '/* active template list */
			.RemoveParameters()
			.AddParameter("@List", "tInvoiceTemplate")
			.AddParameter("@CheckTime", DBNull.Value)
			.AddParameter("@CompanyKey", companyKey)
			.AddParameter("@UserKey", userKey)
			' TemplateName becomes the label and InvoiceTemplateKey the value of each lookup
			' entry.
			dt = .ExecuteDataTable("spInitLoad")
			data!lists.Add("tInvoiceTemplate", WJAPP.Framework.LookupUtils.packageLookupList(dt, "TemplateName", "InvoiceTemplateKey", , , activeFilterList, , , , "All"))

				 '/* active template list */
			 .RemoveParameters()
			 .AddParameter("@List", "tEstimateTemplate")
			 .AddParameter("@CheckTime", DBNull.Value)
			 .AddParameter("@CompanyKey", companyKey)
			 .AddParameter("@UserKey", userKey)
			 ' Same pattern as the invoice templates, keyed by EstimateTemplateKey.
			 dt = .ExecuteDataTable("spInitLoad")
			 data!lists.Add("tEstimateTemplate", WJAPP.Framework.LookupUtils.packageLookupList(dt, "TemplateName", "EstimateTemplateKey", , , activeFilterList, , , , "All"))
      End With

      data("companyKey") = companyKey

      Return setResponse()

    End Function

    ''' <summary>
    ''' Returns one GL company as a single object. A blank key becomes 0, which skips the ownership
    ''' check and is passed to sptGLCompanyGet unchanged.
    ''' </summary>
    Public Function loadGLCompany(ByVal request As fluorine.ASObject) As fluorine.ASObject

      If Not initRequest(request) Then Return response

      Dim glCompanyKey As Int64 = u.OverrideBlank(parms!GLCompanyKey, 0)
      ' A nonzero key is rejected unless a tGLCompany row links it to the caller's companyKey.
      If glCompanyKey <> 0 AndAlso Not isOwnGLCompany(glCompanyKey) Then Return setResponseAccessDenied()
      With d
        .RemoveParameters()
        .AddParameter("@GLCompanyKey", glCompanyKey)
        Dim o As fluorine.ASObject = .ExecuteASObject(CommandType.StoredProcedure, "sptGLCompanyGet")
        data("GLCompany") = o
      End With

      Return setResponse()

    End Function


    ''' <summary>
    ''' Lists GL companies relative to one entity, given by its type name and key. A blank EntityKey
    ''' becomes 0.
    ''' </summary>
    Public Function loadGLCompanyAccess(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

      If Not initRequest(request) Then Return response
      If Not checkAccess(, , "adminsetup_glcompanyaccess") Then Return setResponseAccessDenied()

      Dim entity As String = u.OverrideBlank(parms!Entity)
      Dim entityKey As Int64 = u.OverrideBlank(parms!EntityKey, 0)

      packageSetup(data)

      With d
        .RemoveParameters()
        .AddParameter("@CompanyKey", companyKey)
        .AddParameter("@Entity", entity)
        .AddParameter("@EntityKey", entityKey)
        dt = .ExecuteDataTable("sptGLCompanyAccessGetListForEntity")
        addTable(dt, "GLCompanyList")
      End With

      Return setResponse()

    End Function

    ''' <summary>
    ''' The reverse of loadGLCompanyAccess: lists entities for one GL company. The key is passed
    ''' through raw, without a blank default.
    ''' </summary>
    Public Function loadLists(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

      If Not initRequest(request) Then Return response
      If Not checkAccess(, , "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

      Dim glCompanyKey As Object = parms!glCompanyKey


      With d
        .RemoveParameters()
        .AddParameter("@CompanyKey", companyKey)
        .AddParameter("@GLCompanyKey", glCompanyKey)
        dt = .ExecuteDataTable("sptGLCompanyAccessGetListForGLCompany")
        addTable(dt, "entityList")
      End With

      Return setResponse()

    End Function

    ''' <summary>
    ''' Saves one GL company through sptGLCompanyUpdate. The procedure's return value becomes the
    ''' saved key, and any exception is turned into a row error rather than thrown.
    ''' </summary>
    Public Function updateGLCompany(ByVal request As fluorine.ASObject) As fluorine.ASObject

      If Not initRequest(request) Then Return response
      If Not checkAccess(, , "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

      Dim GLCompany As fluorine.ASObject = parms!glCompany

      Try
        With d
          .RemoveParameters()
          .AddParameter("@CompanyKey", companyKey)
          ' A blank or missing key is sent as 0.
          .AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.OverrideBlank(GLCompany!GLCompanyKey, 0))
          .AddParameter("@GLCompanyID", SqlDbType.VarChar, 50, u.DBValue(GLCompany!GLCompanyID))
          .AddParameter("@GLCompanyName", u.DBValue(GLCompany!GLCompanyName))
          ' Active defaults to 0 when blank.
          .AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(GLCompany!Active, 0))
          .AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(GLCompany!AddressKey, 0))
          .AddParameter("@PrintedName", u.DBValue(GLCompany!PrintedName))
          .AddParameter("@WebSite", SqlDbType.VarChar, 100, u.DBValue(GLCompany!WebSite))
          .AddParameter("@Phone", SqlDbType.VarChar, 50, u.DBValue(GLCompany!Phone))
          .AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(GLCompany!Fax))
          .AddParameter("@Email", SqlDbType.VarChar, 100, u.DBValue(GLCompany!Email))
          .AddParameter("@EINNumber", SqlDbType.VarChar, 30, u.DBValue(GLCompany!EINNumber))
          .AddParameter("@StateEINNumber", SqlDbType.VarChar, 30, u.DBValue(GLCompany!StateEINNumber))
          .AddParameter("@BankAccountKey", SqlDbType.Int, 16, u.DBValue(GLCompany!BankAccountKey, 0))
          .AddParameter("@LayoutKey", SqlDbType.Int, 16, u.DBValue(GLCompany!LayoutKey, 0))
          .AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(GLCompany!InvoiceTemplateKey, 0))
          .AddParameter("@EstimateTemplateKey", SqlDbType.Int, 16, u.DBValue(GLCompany!EstimateTemplateKey, 0))
          .AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(GLCompany!CurrencyID))
          .AddParameter("@DefaultEmailInvoiceMessage", u.OverrideBlank(GLCompany!DefaultEmailInvoiceMessage))
          .AddParameter("@GLCoDefaultCCReceiptMessage", u.OverrideBlank(GLCompany!GLCoDefaultCCReceiptMessage))
          .ExecNonQuery("sptGLCompanyUpdate")
          ' The return value doubles as a status. -1 means the GL Company ID is a duplicate, and
          ' -1 is still written to data and response alongside the error. Any other value is
          ' treated as the saved key.
          Dim SavedGLCompanyKey As Int64 = .ReturnValue
          Select Case SavedGLCompanyKey
            Case -1
              appendError("This Company ID already exists.", "row")
          End Select
          data("GLCompanyKey") = SavedGLCompanyKey
          ' Writing the key into response as well as data lets updateEDI read it after calling
          ' this method.
          response("GLCompanyKey") = SavedGLCompanyKey
        End With
      Catch ex As Exception
        appendError(ex.Message, "row")
      End Try

      Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes a GL company only if it belongs to the caller's company. sptGLCompanyDelete reports
    ''' blocking dependent records through negative return codes.
    ''' </summary>
    Public Function deleteGLCompany(ByVal request As fluorine.ASObject) As fluorine.ASObject

      If Not initRequest(request) Then Return response
      If Not checkAccess(, , "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

      Dim glCompany As fluorine.ASObject = parms!glCompany
      Dim glCompanyKey As Object = parms!glCompanyKey
      If Not isOwnGLCompany(glCompanyKey) Then Return setResponseAccessDenied()

      With d
        .RemoveParameters()
        .AddParameter("@GLCompanyKey", glCompanyKey)
        .ExecNonQuery("sptGLCompanyDelete")
        ' Example: a return of -3 adds the client-invoice message and sets results to False. A
        ' negative code not listed, such as -9, still gives False but adds no message.
        If .ReturnValue < 0 Then
          Select Case .ReturnValue
            Case -8  : appendError("The company could not be deleted because there are Media Estimates entered to this company.", "row")
            Case -7  : appendError("The company could not be deleted because there are Projects entered to this company.", "row")
            Case -6  : appendError("The company could not be deleted because there are Journal Entries entered to this company.", "row")
            Case -5  : appendError("The company could not be deleted because there are Receipts entered to this company.", "row")
            Case -4  : appendError("The company could not be deleted because there are Payments entered to this company.", "row")
            Case -3  : appendError("The company could not be deleted because there are Client Invoices entered to this company.", "row")
            Case -2  : appendError("The company could not be deleted because there are Vendor Invoices entered to this company.", "row")
            Case -1  : appendError("The company could not be deleted because there are GL Transactions posted to this company.", "row")
          End Select
          data("results") = False
        Else
          data("results") = True
        End If
      End With

      Return setResponse()

    End Function

    ''' <summary>
    ''' Wraps the submitted entity list in a DataManager and hands it to updateDM with the
    ''' tGLCompanyAccess table, the EntityKey field and updateGLCompanyAccess as the per-item
    ''' callback.
    ''' </summary>
    Public Function updateEntityList(ByVal request As fluorine.ASObject) As fluorine.ASObject

      If Not initRequest(request) Then Return response
      If Not checkAccess(, , "adminsetup_glcompanyaccess") Then Return setResponseAccessDenied()

      Dim dm As New GALTEVIO.Framework.DataManager(parms!entityList)

		updateDM(dm, "tGLCompanyAccess", "EntityKey", , AddressOf updateGLCompanyAccess)

		Return setResponse()

    End Function

    ''' <summary>
    ''' Per-item callback for updateDM. A selected item inserts an access row and returns its entity
    ''' key, and an unselected item deletes the row and returns 0.
    ''' </summary>
    Private Function updateGLCompanyAccess(ByVal item As fluorine.ASObject) As Int64

      Dim selected As Boolean = item!Selected
      Dim entityKey As Int64 = 0

      If selected Then
        entityKey = insertGLCompanyAccess(item)
      Else
        deleteGLCompanyAccess(item)
      End If

      Return entityKey

    End Function

    ''' <summary>
    ''' Removes one access row matching entity type, entity key and GL company, limited to the
    ''' current companyKey.
    ''' </summary>
    Private Sub deleteGLCompanyAccess(ByVal item As fluorine.ASObject)
      Dim entity As String = item!Entity
      Dim entityKey As Integer = item!EntityKey
      Dim glCompanyKey As Integer = item!GLCompanyKey

      With d
        .RemoveParameters()
        .AddParameter("@Entity", entity)
        .AddParameter("@EntityKey", entityKey)
        .AddParameter("GLCompanyKey", glCompanyKey)
        .AddParameter("@CompanyKey", companyKey)
        .ExecNonQuery("sptGLCompanyAccessDeleteOne")
      End With
    End Sub

    ''' <summary>
    ''' Adds one access row and returns the entity key read from the item, not a value produced by
    ''' the database.
    ''' </summary>
    Private Function insertGLCompanyAccess(ByVal item As fluorine.ASObject) As Int64
      Dim entity As String = item!Entity
      Dim entityKey As Integer = item!EntityKey
      Dim glCompanyKey As Integer = item!GLCompanyKey

      With d
        .RemoveParameters()
        .AddParameter("@Entity", entity)
        .AddParameter("@EntityKey", entityKey)
        .AddParameter("@GLCompanyKey", glCompanyKey)
        .AddParameter("@CompanyKey", companyKey)
        .ExecNonQuery("sptGLCompanyAccessInsert")

      End With
      Return entityKey
    End Function

    ''' <summary>
    ''' Stores the report logo value on one GL company using parameterized SQL. Both keys appear in
    ''' the WHERE clause, so rows of other companies cannot be touched.
    ''' </summary>
    Public Function saveLogos(ByVal request As fluorine.ASObject) As fluorine.ASObject

      If Not initRequest(request) Then Return response
      If Not checkAccess(, , "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()


      With d
        .RemoveParameters()
        .AddParameter("@companyKey", companyKey)
        .AddParameter("@glCompanyKey", parms!glCompanyKey)
        ' Appending "" turns a missing logo value into an empty string.
        .AddParameter("@reportLogo", parms!reportLogo & "")
        Dim sSQL As String = "Update tGLCompany Set ReportLogo = @reportLogo "
        sSQL &= "Where CompanyKey = @companyKey"
        sSQL &= " and GLCompanyKey =@glCompanyKey "

        .ExecNonQuery(CommandType.Text, sSQL, True)
      End With

      Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes the logo files and then clears the ReportLogo column. If either step throws, only a
    ''' "-5" row error is returned.
    ''' </summary>
    Public Function removeLogo(ByVal request As fluorine.ASObject) As fluorine.ASObject

      If Not initRequest(request) Then Return response
      If Not checkAccess(, , "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

      Dim glCompanyKey As Int64 = u.OverrideBlank(parms!glCompanyKey, 0)

      Try
        ' The file name is built from both keys. Example: companyKey 12 and glCompanyKey 3 give
        ' "ReportLogo12-3". File deletion runs first, so if it throws, the column keeps its value.
        u.DeleteLogoFiles("ReportLogo" & companyKey & "-" & glCompanyKey)
        With d
          .RemoveParameters()
          .AddParameter("@companyKey", companyKey)
          .AddParameter("@glCompanyKey", glCompanyKey)
          Dim sSQL As String = "Update tGLCompany Set ReportLogo = null"
          sSQL &= " Where CompanyKey = @companyKey"
          sSQL &= " and GLCompanyKey = @glCompanyKey"

          .ExecNonQuery(CommandType.Text, sSQL, True)
        End With
      Catch ex As Exception : appendError("-5", "row") : End Try

      Return setResponse()
    End Function


    ''' <summary>
    ''' Returns true only when a tGLCompany row matches both the current companyKey and the given
    ''' key. A missing row or a missing GLCompanyKey value yields false.
    ''' </summary>
    Private Function isOwnGLCompany(ByVal glCompanyKey As Object) As Boolean
      d.RemoveParameters()
      d.AddParameter("@companyKey", companyKey)
      d.AddParameter("@glCompanyKey", glCompanyKey)
      Dim o As fluorine.ASObject = d.ExecuteASObject(CommandType.Text, "select GLCompanyKey from tGLCompany where CompanyKey = @companyKey and GLCompanyKey = @glCompanyKey")
      Return o IsNot Nothing AndAlso o("GLCompanyKey") IsNot Nothing
    End Function

    ''' <summary>
    ''' Inserts one access row per entity key while holding the connection open, then commits. On
    ''' any failure it rolls back, records the error, and in both paths restores
    ''' AutoCloseConnection. An empty list simply commits.
    ''' </summary>
    Private Sub updateCompanyAccess(ByVal GLCompanyKey As Int64, ByVal entity As String, ByVal entityKeys As List(Of Int32))

      Try
        ' With auto-close off, each ExecNonQuery reuses one connection, so all inserts share the
        ' commit or rollback below.
        d.AutoCloseConnection = False
        For Each entityKey As Int32 In entityKeys
          With d
            .RemoveParameters()
            .AddParameter("@Entity", entity)
            .AddParameter("@EntityKey", entityKey)
            .AddParameter("@GLCompanyKey", GLCompanyKey)
            .AddParameter("@CompanyKey", companyKey)
            .ExecNonQuery("sptGLCompanyAccessInsert")
          End With
        Next

        d.CommitTransaction()
        d.CloseConnection()
        ' Restored so later calls on d close their connection again.
        d.AutoCloseConnection = True

      Catch ex As Exception
        d.RollbackTransaction()
        d.CloseConnection()
        d.AutoCloseConnection = True
        appendError(ex.Message, "row")
      End Try
    End Sub

    ''' <summary>
    ''' Saves the GL company by delegating to updateGLCompany with the same request, which runs
    ''' initRequest a second time.
    ''' </summary>
    Public Function updateEDI(ByVal request As fluorine.ASObject) As fluorine.ASObject
      If Not initRequest(request) Then Return response

      Dim companyResponse As fluorine.ASObject = updateGLCompany(request)
      ' The saved key, or -1 on a duplicate ID, is read from response, where updateGLCompany
      ' stored it.
      Dim entityKey As Object = response!GLCompanyKey

      Return setResponse()

    End Function

    ''' <summary>
    ''' Prepares an imported row. It checks text lengths and replaces the AddressKey and
    ''' BankAccountKey field values with the results of f's ValidAddressName and ValidGLAccount. The
    ''' latter is called with the bank-account account type. It returns true when the row has no
    ''' errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport

      Dim func As New GALTEVIO.Framework.Functions

      With validation

        ' The limits for the ID, phone, fax, EIN and website fields match the parameter sizes used
        ' in updateGLCompany. Name and printed name get 500 and are sent there without a size.
        .validLength("GLCompanyName", 500)
        .validLength("GLCompanyID", 50)
        .validLength("PrintedName", 500)
        .validLength("Phone", 50)
        .validLength("Fax", 50)
        .validLength("EINNumber", 30)
        .validLength("StateEINNumber", 30)
        .validLength("WebSite", 100)

        .setEntityKey("AddressKey", f.ValidAddressName(.companyKey, .getFieldValue("AddressKey")))
        .setEntityKey("BankAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("BankAccountKey"), GALTEVIO.Framework.GLAccountType.BankAccount))
				.validBoolean("Active", True)

				Return Not .rowErrorsExist

      End With

    End Function

    ''' <summary>
    ''' An imported row is valid only if it has both a GL company name and an ID. The method returns
    ''' true when no row errors exist.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

      With validation
        .required("GLCompanyName")
        .required("GLCompanyID")

        Return Not .rowErrorsExist
      End With

    End Function

  End Class

End Namespace
