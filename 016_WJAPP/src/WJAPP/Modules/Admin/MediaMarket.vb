' Serves remote requests that read, list, save and delete media market records for the current
' company, and sets the import validation rules for them. Each public request method calls
' initRequest and then an access check before it touches the shared data object d, and returns
' early with the response if either fails. Saving hands the posted lines to updateDM, which calls
' back into the private line methods below. Every stored-procedure call clears d's parameters
' first because d is reused.
Imports GALTEVIO.Framework

Imports MELVOTRO.Utils
Imports MELVOTRO.Validations
Imports MELVOTRO.DataUpdates

Imports GALTEVIO.Framework.Utils
Imports GALTEVIO.Framework.Validations

Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin

Public Class MediaMarket
	Inherits RemoteObjectHandler
	Implements IValidation

#Region "Media Market Data Retrieval And Updates"

	Public Overloads Function getData(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		' getData and loadMediaMarkets check access with checkAccess, while updateMediaMarkets
		' uses hasRight.
		If Not checkAccess("", 0, "adminsetup_media") Then Return setResponseAccessDenied()

		d.RemoveParameters()
		d.AddParameter("@MediaMarketKey", u.OverrideBlank(parms("mediaMarketKey")))
		Dim md As DataTable = d.ExecuteDataTable("sptMediaMarketGet")

		addTable(md, "table")
		Return setResponse()
	End Function

	Public Function loadMediaMarkets(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		If Not checkAccess("", 0, "adminsetup_media") Then Return setResponseAccessDenied()

		packageSetup(data, "", "adminsetup_media", "", "mediaMarkets")

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		addTable(d.ExecuteDataTable("sptMediaMarketGetList"), "list")

		Return setResponse()
	End Function

	Public Function updateMediaMarkets(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		If Not hasRight("adminsetup_media") Then Return setResponseAccessDenied()

		' The same callback fills both the insert and update slots, so new and existing lines both
		' go through sptMediaMarketUpdate; whatever updateDM returns is sent back under keyMap.
		response("keyMap") = updateDM(parms("lines"), "lines", "MediaMarketKey",
			New DataManager.UpdateMethodCall(AddressOf updateMediaMarketLine),
			New DataManager.UpdateMethodCall(AddressOf updateMediaMarketLine),
			New DataManager.DeleteMethodCall(AddressOf deleteMediaMarketLine)
		)
		Return setResponse()
	End Function

	Private Function updateMediaMarketLine(ByVal dataItem As ASObject) As Long
		Try
			d.RemoveParameters()
			d.AddParameter("@MediaMarketKey", u.OverrideBlank(dataItem("MediaMarketKey")))
			d.AddParameter("@CompanyKey", companyKey)

			d.AddParameter("@POKind", u.OverrideBlank(dataItem("POKind")))
			d.AddParameter("@MarketID", u.DBValue(dataItem("MarketID")))
			d.AddParameter("@MarketName", u.DBValue(dataItem("MarketName")))
			d.AddParameter("@Active", u.OverrideBlank(dataItem("Active")))
			d.AddParameter("@Rank", u.DBValue(dataItem("Rank")))

			d.ExecNonQuery("sptMediaMarketUpdate")

			Dim rv As Long = d.ReturnValue

			' Only -1 gets a message here; other negative values add no error but are still stored
			' and returned as the key.
			If rv < 0 Then
				If rv = -1 Then
					appendError("A duplicate Media Market is preventing this record from being saved.", "row")
				End If
			End If

			' Each saved line overwrites these values, so after a batch they hold only the last
			' line's result.
			data("MediaMarketKey") = rv
			response("MediaMarketKey") = rv

			Return rv

		Catch ex As Exception
			appendError(ex.Message, "row")
			' On an exception this returns -1, the same value a duplicate returns.
			Return -1
		End Try
	End Function

	Private Function deleteMediaMarketLine(ByVal dataItem As ASObject) As Long
		' CLng throws on a non-numeric key, and nothing here catches it.
		Dim key As Long = CLng(u.OverrideBlank(dataItem("MediaMarketKey")))

		' Only markets listed for the current company may be deleted.
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		' The filter is built from a Long, so key 42 gives "MediaMarketKey = 42"; no match appends
		' an error and returns 0.
		If d.ExecuteDataTable("sptMediaMarketGetList").Select("MediaMarketKey = " & key.ToString).Length = 0 Then
			appendError("The Media Market was not found.", "row", CStr(key))
			Return 0
		End If

		d.RemoveParameters()
		d.AddParameter("@MediaMarketKey", key)
		d.ExecNonQuery("sptMediaMarketDelete")

		If d.ReturnValue < 0 Then
			appendError((d.ReturnValue - 1).ToString, "row", CStr(key))
			Return 0
		End If

		' Here -1 means success and 0 means failure, which is the reverse of how
		' updateMediaMarketLine uses -1.
		Return -1
	End Function
#End Region

#Region "Import/Export"

	Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
		With validation
			.validBoolean("Active", True)
			.validLength("MarketName", 200)
			.validLength("MarketID", 50)

			' Returns True only when no row errors exist after the Active, MarketName (200) and
			' MarketID (50) checks.
			Return Not .rowErrorsExist
		End With
	End Function

	Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
		With validation
			.required("MarketName")
			.required("MarketID")

			' MarketName and MarketID must both be present for a row to pass.
			Return Not .rowErrorsExist
		End With
	End Function
#End Region

End Class
End Namespace
