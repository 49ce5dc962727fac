' Serves the media market setup screen through remote calls: one call returns a single market for
' a form, one returns the company's market list, and one saves a batch of added, edited and
' deleted rows. Every public call runs initRequest first, then an access or right check on
' "adminsetup_media", and only after both passes does it touch db. db's parameter set is shared
' across calls, so it is cleared before each stored procedure. Row saves and deletes are handed to
' updateDM as callbacks, and prepImport and validateData supply per-field rules through
' IValidation.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager
Imports GALTEVIO.Framework.Validation
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Public Class MediaMarketX
    Inherits RemoteObjectHandler
    Implements IValidation

    ''' <summary>
    ''' returns Media detail information for form fill
    ''' </summary>
    Public Function getData(ByVal request As ASObject) As ASObject

        ' check session data first
        If Not MyBase.initRequest(request, True, False) Then

            ' check security setting ( use a blank dealKey and it will use the default right set for this packageID )
        ElseIf Not MyBase.checkAccess("", 0, "adminsetup_media", True) Then
            Return MyBase.setResponseAccessDenied()

        Else

            ' Parameters left over from an earlier call on the shared db would otherwise be sent
            ' along to this procedure.
            db.RemoveParameters()
            ' The key is read from parms under the lower-camel name "mediaMarketKey", with 0
            ' handed to OverrideBlank as the fallback.
            db.AddParameter("@MediaMarketKey", OverrideBlank(parms("mediaMarketKey"), 0))

            Dim pTable As DataTable = db.ExecuteDataTable("sptMediaMarketGet")
            ' Added without a table name, unlike the list calls, which name theirs "list".
            MyBase.addTable(pTable)

            Return MyBase.setResponse()
        End If

        ' Reached only when initRequest fails, because every other branch returns; the client gets
        ' whatever initRequest left in response.
        Return response

    End Function

    ''' <summary>
    ''' Returns Market Data
    ''' </summary>
    Public Function loadMediaMarkets(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
        ElseIf Not checkAccess("", 0, "adminsetup_media", True) Then
            Return setResponseAccessDenied()
        Else
            ' Prepares the "mediaMarkets" screen of the package before the list is loaded; the
            ' omitted arguments take their defaults.
            packageSetup(data, , "adminsetup_media", , "mediaMarkets")
            db.RemoveParameters()
            ' Only the current company's markets are listed, because companyKey comes from the
            ' base class rather than from the request parms.
            db.AddParameter("@CompanyKey", companyKey)
            Dim list As DataTable = db.ExecuteDataTable("sptMediaMarketGetList")
            addTable(list, "list")
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Saves a batch of grid rows; unlike the read calls, it checks hasRight directly and never
    ''' calls checkAccess.
    ''' </summary>
    Public Function updateMediaMarkets(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
        ElseIf Not hasRight("adminsetup_media", True) Then
            Return setResponseAccessDenied()
        Else
            ' updateDM walks parms("lines") keyed on MediaMarketKey and calls
            ' updateMediaMarketLine for both new and changed rows and deleteMediaMarketLine for
            ' removed rows; whatever it returns goes back to the client as "keyMap".
            response("keyMap") = updateDM(parms("lines"), "lines", "MediaMarketKey", New UpdateMethodCall(AddressOf updateMediaMarketLine), New UpdateMethodCall(AddressOf updateMediaMarketLine), New DeleteMethodCall(Function(a) deleteMediaMarketLine(a)))
            Return setResponse()
        End If
        Return response
    End Function
    ''' <summary>
    ''' Saves one row and returns the key from the procedure's return value, or -1 when an exception
    ''' is caught; failures are recorded against the row with appendError so that the other rows in
    ''' the batch still run.
    ''' </summary>
    Private Function updateMediaMarketLine(ByVal dataItem As ASObject) As Long
        Try
            db.RemoveParameters()

            db.AddParameter("@MediaMarketKey", OverrideBlank(dataItem("MediaMarketKey"), 0))
            ' The company comes from the base class, not from the row, so a row is always saved
            ' under the caller's company.
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@POKind", OverrideBlank(dataItem("POKind"), 0))
            db.AddParameter("@MarketID", DBValue(dataItem("MarketID")))
            db.AddParameter("@MarketName", DBValue(dataItem("MarketName")))
            db.AddParameter("@Active", OverrideBlank(dataItem("Active"), 0))
            db.AddParameter("@Rank", DBValue(dataItem("Rank")))
            db.ExecNonQuery("sptMediaMarketUpdate")

            ' Example: if the procedure returns -1, key is -1, the duplicate error is appended,
            ' and -1 is still stored and returned below.
            Dim key As Long = db.ReturnValue

            Select Case db.ReturnValue
                Case -1
                    appendError("A duplicate Media Market is preventing this record from being saved.", "row")
                Case Else
            End Select

            ' Each row overwrites both values, so after a batch only the last saved row's key
            ' remains in data and response.
            MyBase.data("MediaMarketKey") = key
            response("MediaMarketKey") = key
            Return key
        Catch ex As Exception
            ' The exception text becomes a row error instead of aborting the batch.
            appendError(ex.Message, "row")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Deletes a market only after finding its key in the current company's list, so a key sent for
    ''' another company's market is reported as not found.
    ''' </summary>
    Private Function deleteMediaMarketLine(ByVal dataItem As ASObject) As Long
        ' Here OverrideBlank is called without a fallback argument.
        Dim mediaMarketKey As Long = OverrideBlank(dataItem("MediaMarketKey"))
        ' Only markets listed for the current company may be deleted.
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        Dim ownedMarkets As DataTable = db.ExecuteDataTable("sptMediaMarketGetList")
        ' Example: a key of 42 gives the filter "MediaMarketKey = 42"; because the key is a Long,
        ' the expression is always numeric.
        If ownedMarkets.Select("MediaMarketKey = " & mediaMarketKey.ToString()).Length = 0 Then
            appendError("The Media Market was not found.", "row", mediaMarketKey)
            Return False
        End If
        db.RemoveParameters()
        db.AddParameter("@MediaMarketKey", mediaMarketKey)
        db.ExecNonQuery("sptMediaMarketDelete")
        ' A negative return value from the delete procedure counts as a failure and is reported
        ' against this key.
        If db.ReturnValue < 0 Then
            appendError((db.ReturnValue - 1).ToString, "row", mediaMarketKey)
            Return False
        End If
        Return True
    End Function

#Region " Interface Properties & Methods "
    ''' <summary>
    ''' Runs while import rows are prepared: it checks that Active is boolean and caps MarketName at
    ''' 200 characters and MarketID at 50, and it fails if the row has any errors so far.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        With validation
            .validBoolean("Active", True)
            .validLength("MarketName", 200)
            .validLength("MarketID", 50)

            Return Not .rowErrorsExist
        End With
    End Function
    ''' <summary>
    ''' Both MarketName and MarketID must be present; the result reflects every error on the row,
    ''' including those from prepImport.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            .required("MarketName")
            .required("MarketID")

            Return Not .rowErrorsExist
        End With
    End Function
#End Region

End Class
End Namespace
