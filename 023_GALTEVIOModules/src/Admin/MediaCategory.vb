' Loads, saves and deletes media category rows through stored procedures, and checks rows during
' import and editing. The constructor sets the table, key and ID field names. updateData writes
' the returned key back into data under primaryKeyField. prepImport applies format and length
' checks, validateData applies required-field checks, and each returns True only when no row
' errors have been recorded.
Imports Microsoft.VisualBasic
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class MediaCategory
    Inherits GridEntryBase
    Implements GALTEVIO.Framework.IValidation


    Public Sub New()
        tableName = "tMediaCategory"
        primaryKeyField = "MediaCategoryKey"
        idField = "CategoryID"
        dataItemParm = "MediaCategory"
    End Sub

    ''' <summary>
    ''' A negative return from the delete procedure records the message with the action and key, and
    ''' returns False.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@MediaCategoryKey", key)

        d.ExecNonQuery("sptMediaCategoryDelete")
        If d.ReturnValue < 0 Then
            appendError("This Media Category could not be deleted.", "delete", key)
            Return False
        End If
        Return True
    End Function

	Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
		d.RemoveParameters()
		d.AddParameter("@MediaCategoryKey", key)
		Return d.ExecuteDataTable("sptMediaCategoryGet")

	End Function

	Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet

	End Function

	''' <summary>
	''' A blank MediaCategoryKey or POKind is sent as 0. A return of zero or more is the saved key,
	''' and -1 means a duplicate; an exception records its message and returns -1.
	''' </summary>
	Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
		Try
			d.RemoveParameters()
			d.AddParameter("@MediaCategoryKey", u.OverrideBlank(dataItem.Item("MediaCategoryKey"), 0))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@ItemKey", u.DBValue(dataItem.Item("ItemKey")))
			d.AddParameter("@POKind", u.OverrideBlank(dataItem.Item("POKind"), 0))
			d.AddParameter("@CategoryID", u.DBValue(dataItem.Item("CategoryID")))
			d.AddParameter("@CategoryName", u.DBValue(dataItem.Item("CategoryName")))
			d.AddParameter("@CategoryShortName", u.DBValue(dataItem.Item("CategoryShortName")))
			d.AddParameter("@Description", u.DBValue(dataItem.Item("Description")))
			d.AddParameter("@Active", u.DBValue(dataItem.Item("Active")))

			d.ExecNonQuery("sptMediaCategoryUpdate")
			Select Case d.ReturnValue
				Case Is >= 0
				Case -1
					appendError("A duplicate Media Category is preventing this record from being saved.")
			End Select
			' The key is written back even when negative, so a duplicate leaves -1 in data.
			data.Item(primaryKeyField) = d.ReturnValue
			Return d.ReturnValue
		Catch ex As Exception
			appendError(ex.Message())
			Return -1
		End Try
	End Function

    ''' <summary>
    ''' Active must read as a boolean, and CategoryName, CategoryID and CategoryShortName must fit
    ''' in 1000, 50 and 100 characters. The result depends only on the row errors held by the
    ''' validation object.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        With validation
            .validBoolean("Active", True)
            .validLength("CategoryName", 1000)
            .validLength("CategoryID", 50)
            .validLength("CategoryShortName", 100)
            f.ValidItemID(.companyKey, .getFieldValue("ItemKey"), GALTEVIO.Framework.ItemType.All, -1)

            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' CategoryName and CategoryID must both be present; CategoryShortName and Description are
    ''' optional.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            .required("CategoryName")
            .required("CategoryID")
            Return Not .rowErrorsExist
        End With
    End Function
End Class
End Namespace
