' Loads, saves and deletes media affiliate rows through stored procedures, and checks rows during
' import and editing. The constructor sets the table, key and ID field names, and updateData
' writes each saved key back into data under primaryKeyField. prepImport and validateData each
' return True only when the validation object holds no row errors once their checks have run.
Imports Microsoft.VisualBasic
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class MediaAffiliate
    Inherits GridEntryBase
    Implements GALTEVIO.Framework.IValidation

    Public Sub New()
        tableName = "tMediaAffiliate"
        primaryKeyField = "MediaAffiliateKey"
        idField = "AffiliateID"
        dataItemParm = "MediaAffiliate"

    End Sub
    ''' <summary>
    ''' Any negative return from the delete procedure counts as failure, so the message is recorded
    ''' with the action name and key, and False is returned.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@MediaAffiliateKey", key)
        d.ExecNonQuery("sptMediaAffiliateDelete")
        If d.ReturnValue < 0 Then
            appendError("This Media Affiliate could not be deleted.", "delete", key)
            Return False
        End If
        Return True
    End Function

	Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
		d.RemoveParameters()
		d.AddParameter("@MediaAffiliateKey", key)
		Return d.ExecuteDataTable("sptMediaAffiliateGet")

	End Function

    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet

    End Function

	''' <summary>
	''' The procedure's return value is the result: zero or more is taken as the saved key, and -1
	''' means a duplicate; an exception records its message and returns -1 without writing to data.
	''' </summary>
	Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
		Try
			d.RemoveParameters()
			d.AddParameter("@MediaAffiliateKey", u.DBValue(dataItem.Item("MediaAffiliateKey"), 0))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@AffiliateID", u.DBValue(dataItem.Item("AffiliateID")))
            d.AddParameter("@AffiliateName", u.DBValue(dataItem.Item("AffiliateName")))
            d.AddParameter("@Active", u.OverrideBlank(dataItem.Item("Active"), 0))

            d.ExecNonQuery("sptMediaAffiliateUpdate")
			Select Case d.ReturnValue
				Case Is >= 0
				Case -1
					appendError("A duplicate Media Affiliate is preventing this record from being saved.")
			End Select
			' The return is stored even when negative, so after a duplicate the key field in data
			' holds -1.
			data.Item(primaryKeyField) = d.ReturnValue
			Return d.ReturnValue
		Catch ex As Exception
			appendError(ex.Message)
			Return -1
		End Try
	End Function

    ''' <summary>
    ''' Import format checks: Active must read as a boolean, AffiliateName must fit in 200
    ''' characters and AffiliateID in 50.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        With validation
            .validBoolean("Active", True)
            .validLength("AffiliateName", 200)
            .validLength("AffiliateID", 50)
            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' Both names are required, on top of the length limits that prepImport sets.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            .required("AffiliateName")
            .required("AffiliateID")
            Return Not .rowErrorsExist
        End With
    End Function
End Class
End Namespace
