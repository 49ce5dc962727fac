' Maintains the company's service records in tService (keyed by ServiceKey, with ServiceCode as
' the readable id) for a grid editor, plus the GL companies each service is restricted to.
' getDataTable reads one service or the whole list, updateData saves one row and puts the saved
' key into data, and deleteData removes one by key. getGLRestictList and
' updateServiceGLRestictions read and replace the GL company access rows for the tService entity.
' prepImport and validateData check imported rows before they reach updateData.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Admin
Public Class Services
  Inherits GridEntryBase
  Implements IValidation

  ''' <summary>
  ''' These values name the table, key field, id field and request parameter for GridEntryBase.
  ''' updateData reuses primaryKeyField when it writes the saved key into data.
  ''' </summary>
  Public Sub New()
    tableName = "tService"
    primaryKeyField = "ServiceKey"
    idField = "ServiceCode"
    dataItemParm = "services"
  End Sub

  Public Overrides Function getDataTable(Optional ByVal key As Int64 = 0, Optional ByVal id As String = "") As DataTable
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    ' A positive key or a non-empty id selects a single service, and both values go to
    ' sptServiceGet. Otherwise the company's list is returned. For example, key 0 with id "" gives
    ' the list, while key 0 with id "A1" gives a single lookup.
    If key > 0 Or id.Length > 0 Then
      d.AddParameter("@ServiceKey", key, 0, 0)
      d.AddParameter("@ServiceCode", id, 0, 0)
      Return d.ExecuteDataTable("sptServiceGet")
    Else
      Return d.ExecuteDataTable("sptServiceGetList")
    End If
  End Function

  Public Overrides Function getDataSet(ByVal key As Int64, ByRef tables As Array) As DataSet
  End Function


  Public Function getGLRestictList(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then
      Return response
    End If

    Try
      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", companyKey, 0, 0)
      ' Entity1 limits the lookup to tService rows. The table is added to data under
      ' "glCompanies", the same name updateServiceGLRestictions reads from parms.
      d.AddParameter("@Entity1", "tService", 0, 0)
      data.Add("glCompanies", d.ExecuteDataTable(CommandType.StoredProcedure, "sptGLCompanyAccessGetList"))


    Catch ex As Exception
      appendError(ex.Message, "row", "", "")
    End Try

    Return setResponse()
  End Function

  Public Overrides Function updateData(ByVal dataItem As ASObject) As Int64
    Dim key As Int64

    Try
      d.RemoveParameters(False)
      d.AddParameter("@ServiceKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem("ServiceKey"), 0, ""), 0, 0)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
      d.AddParameter("@ServiceCode", SqlDbType.VarChar, 50, dataItem("ServiceCode"), 0, 0)
      d.AddParameter("@Description", SqlDbType.VarChar, 100, dataItem("Description"), 0, 0)
      ' The five hourly rates pass a trailing 5 to OverrideBlank, while HourlyCost below passes 2;
      ' each rate pairs with the Description1 to Description5 parameter of the same number.
      d.AddParameter("@HourlyRate1", SqlDbType.Money, 16, u.OverrideBlank(dataItem("HourlyRate1"), 0.0, "", 5), 0, 0)
      d.AddParameter("@HourlyRate2", SqlDbType.Money, 16, u.OverrideBlank(dataItem("HourlyRate2"), 0.0, "", 5), 0, 0)
      d.AddParameter("@HourlyRate3", SqlDbType.Money, 16, u.OverrideBlank(dataItem("HourlyRate3"), 0.0, "", 5), 0, 0)
      d.AddParameter("@HourlyRate4", SqlDbType.Money, 16, u.OverrideBlank(dataItem("HourlyRate4"), 0.0, "", 5), 0, 0)
      d.AddParameter("@HourlyRate5", SqlDbType.Money, 16, u.OverrideBlank(dataItem("HourlyRate5"), 0.0, "", 5), 0, 0)
      d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem("Active")), 0, 0)
      d.AddParameter("@Description1", SqlDbType.VarChar, 100, u.DBValue(dataItem("Description1")), 0, 0)
      d.AddParameter("@Description2", SqlDbType.VarChar, 100, u.DBValue(dataItem("Description2")), 0, 0)
      d.AddParameter("@Description3", SqlDbType.VarChar, 100, u.DBValue(dataItem("Description3")), 0, 0)
      d.AddParameter("@Description4", SqlDbType.VarChar, 100, u.DBValue(dataItem("Description4")), 0, 0)
      d.AddParameter("@Description5", SqlDbType.VarChar, 100, u.DBValue(dataItem("Description5")), 0, 0)
      d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, u.DBValue(dataItem("WorkTypeKey"), 0), 0, 0)
      d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(dataItem("DepartmentKey"), 0), 0, 0)
      d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem("GLAccountKey"), 0), 0, 0)
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(dataItem("ClassKey"), 0), 0, 0)
      d.AddParameter("@HourlyCost", SqlDbType.Money, 16, u.OverrideBlank(dataItem("HourlyCost"), 0.0, "", 2), 0, 0)
      d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.OverrideBlank(dataItem("Taxable"), 0, ""), 0, 0)
      d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.OverrideBlank(dataItem("Taxable2"), 0, ""), 0, 0)
      d.ExecNonQuery("sptServiceUpdate")
      key = d.ReturnValue
      ' A ReturnValue of -1 is reported as a duplicate ServiceCode. The key, even -1, is still
      ' written to data under primaryKeyField and returned.
      Select Case key
        Case -1
          appendError("A duplicate Service Code is preventing this record from being saved.", "row", "", "")
      End Select

      data(primaryKeyField) = key

    Catch ex As Exception
      appendError(ex.Message, "row", "", "")
      ' On an exception the caller receives -1, the same value the duplicate case returns.
      key = -1
    End Try

    Return key
  End Function
  Public Function updateServiceGLRestictions(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then
      Return response
    End If

    ' This local data array hides the class's data member for the rest of the method.
    Dim data As Array = parms("glCompanies")
    Dim query As String = ""
    ' The delete and all inserts share one transaction, so a failing insert also rolls back the
    ' delete, and the previous access rows remain.
    d.BeginTransaction()

    Try
      ' Every existing tService access row for the company is removed first, so the submitted
      ' glCompanies array becomes the complete new list; an empty array leaves no rows.
      query = "DELETE tGLCompanyAccess where Entity = 'tService' and CompanyKey = " + companyKey.ToString
      d.ExecNonQuery(CommandType.Text, query, True)

      For Each dr As Object In data
        d.RemoveParameters(False)
        d.AddParameter("@Entity", u.DBValue(dr("Entity")), 0, 0)
        d.AddParameter("@EntityKey", SqlDbType.Int, 16, dr("EntityKey"), 0, 0)
        d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, dr("GLCompanyKey"), 0, 0)
        d.ExecNonQuery("sptGLCompanyAccessInsert")
      Next
    Catch ex As Exception
      appendError(ex.Message, "row", "", "")
      d.RollbackTransaction()
      Return response
    End Try

    d.CommitTransaction()
    Return response
  End Function

  Public Overrides Function deleteData(ByVal key As Long) As Boolean

    d.RemoveParameters(False)
    d.AddParameter("@ServiceKey", key, 0, 0)
    d.ExecNonQuery("sptServiceDelete")
    ' Any negative ReturnValue counts as failure, and the error is tagged "delete" with the key as
    ' text.
    If d.ReturnValue < 0 Then
      appendError("This Service could not be deleted.", "delete", CStr(key), "")
      Return False
    Else
      Return True
    End If

  End Function

#Region "Import"

  Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
    Dim f As New Functions
    With validation
      ' The length limits match the VarChar sizes of @ServiceCode (50) and @Description (100) in
      ' updateData.
      .validLength("ServiceCode", 50)
      .validLength("Description", 100)
      .validBoolean("Active", True)

      ' Each lookup field is resolved to a key through a Functions validator. ValidBillingItem
      ' takes the field value before the company key, while the other validators take the company
      ' key first.
      .setEntityKey("WorkTypeKey", f.ValidBillingItem(.getFieldValue("WorkTypeKey"), .s.CompanyKey, -1), False, "")
      .setEntityKey("DepartmentKey", f.ValidDepartment(.s.CompanyKey, .getFieldValue("DepartmentKey"), -1), False, "")
      .setEntityKey("GLAccountKey", f.ValidGLAccount(.s.CompanyKey, .getFieldValue("GLAccountKey"), GLAccountType.All, False, -1, 0, 0), False, "")
      .setEntityKey("ClassKey", f.ValidClassID(.s.CompanyKey, .getFieldValue("ClassKey"), -1), False, "")
      .validNumber("HourlyCost", 0.0, False)
      .validBoolean("Taxable", False)
      .validBoolean("Taxable2", False)
      .validNumber("HourlyRate1", 0.0, False)
      .validLength("Description1", 100)
      .validNumber("HourlyRate2", 0.0, False)
      .validLength("Description2", 100)
      .validNumber("HourlyRate3", 0.0, False)
      .validLength("Description3", 100)
      .validNumber("HourlyRate4", 0.0, False)
      .validLength("Description4", 100)
      .validNumber("HourlyRate5", 0.0, False)
      .validLength("Description5", 100)

      Return Not .rowErrorsExist
    End With

  End Function

  Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

    With validation
      .required("ServiceCode")
      .required("Description")

      ' Department and class become mandatory only when RequireDepartments or RequireClasses is
      ' set on .s.
      If .s.RequireDepartments Then
        .required("DepartmentKey")
      End If

      If .s.RequireClasses Then
        .required("ClassKey")
      End If

      Return Not .rowErrorsExist
    End With

  End Function

#End Region

End Class
End Namespace
