' Maintains title rate sheets: a named, active-flagged header plus an hourly rate for each title.
' getData returns the header and the company's per-title rates for one sheet. updateData saves the
' header, then inserts each supplied rate line under the key the header save returned. deleteData
' removes a sheet. prepImport and validateData implement IValidation and branch on whether the row
' being checked is a header or a line.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Modules.Admin

Namespace Admin
Public Class TitleRateSheet
    Inherits TransactionEntryBase
    Implements IValidation


    Public Overrides Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Me.initRequest(request, True, False) = False Then
            Return response
        End If
        ' A blank key is replaced with 0; the same value is passed to both queries.
        Dim titleRateSheetKey As Long = u.OverrideBlank(parms("TitleRateSheetKey"), 0, "")
        d.RemoveParameters(False)
        d.AddParameter("@TitleRateSheetKey", titleRateSheetKey)
        Me.addTable(d.ExecuteDataTable("sptTitleRateSheetGet"), "header")
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@TitleRateSheetKey", titleRateSheetKey)
        ' The rates query also takes CompanyKey, unlike the header query.
        Me.addTable(d.ExecuteDataTable("sptTitleRateSheetDetailGetRates"), "lines")
        Return Me.setResponse()
    End Function


    Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Me.initRequest(request, True, False) = False Then
            Return response
        End If

        Try

            Dim headerData As com.TheSilentGroup.Fluorine.ASObject = parms("header")

            d.RemoveParameters(False)
            ' A blank sheet key is replaced with 0.
            d.AddParameter("@TitleRateSheetKey", SqlDbType.Int, 16, u.OverrideBlank(headerData("TitleRateSheetKey"), 0, ""))
            d.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, u.DBValue(headerData("RateSheetName")))
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(headerData("Active")))
            d.ExecNonQuery("sptTitleRateSheetUpdate")
            ' A negative code adds an error tagged "row" and leaves response("key") unset, which
            ' then skips the line loop.
            If d.ReturnValue < 0 Then
                Me.appendError("This Rate Sheet could not be updated", "row")
            Else
                ' This key is used as the parent key for every rate line inserted below.
                response("key") = d.ReturnValue
            End If

            If errorsExist = False Then

                'Get the list of the items that were inserted.
                Dim aOI As Array = New Object() {}
                ' lines may arrive as a plain array or as an object. In the object form, only its
                ' insertedItems array is read.
                If TypeOf parms("lines") Is Array Then
                    aOI = DirectCast(parms("lines"), Array)
                Else
                    aOI = DirectCast(parms("lines")("insertedItems"), Array)
                End If

                'Loop through and save each rate.
                For i As Integer = 0 To aOI.Length - 1
                    d.RemoveParameters(False)
                    d.AddParameter("@TitleRateSheetKey", SqlDbType.Int, response("key"))
                    d.AddParameter("@TitleKey", SqlDbType.Int, aOI.GetValue(i)("TitleKey"))
                    ' A blank hourly rate is sent as 0.
                    d.AddParameter("@HourlyRate", SqlDbType.Money, u.OverrideBlank(aOI.GetValue(i)("HourlyRate"), 0D, "", 2))
                    ' The insert's return value is not checked; only an exception stops the loop,
                    ' through the outer Catch.
                    d.ExecNonQuery("sptTitleRateSheetDetailInsert")

                Next
            End If

        Catch ex As Exception
            Me.appendError(ex.Message, "row")
        End Try


        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' There is no Try here, and only a -1 return gives a message; other negative codes return
    ''' without an error.
    ''' </summary>
    Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Me.initRequest(request, True, False) = False Then
            Return response
        End If
        d.RemoveParameters(False)
        d.AddParameter("@TitleRateSheetKey", u.OverrideBlank(parms("TitleRateSheetKey"), 0, ""))
        d.ExecNonQuery("sptTitleRateSheetDelete")
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    Me.appendError("This value can not be deleted")
            End Select
        End If
        Return Me.setResponse()
    End Function

    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport
        Dim v As Validation = validation
        ' fieldScope chooses which fields apply: header rows check the sheet name and flag, other
        ' rows check title and rate.
        If v.fieldScope = Validation.ValidationFieldScope.header Then
            v.validLength("RateSheetName", 100)
            v.validBoolean("Active", True)
        Else
            Dim f As New Functions
            ' The imported title value is replaced by the key that validTitle resolves for this
            ' company.
            v.setEntityKey("TitleKey", f.validTitle(v.companyKey, v.getFieldValue("TitleKey")))
            v.validNumber("HourlyRate", 0)
        End If
        Return Not v.rowErrorsExist
    End Function

    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData
        Dim v As Validation = validation
        ' Required fields follow the same header/line split as prepImport.
        If v.fieldScope = validation.ValidationFieldScope.header Then
            v.required("RateSheetName")
        Else
            v.required("TitleKey")
            v.required("HourlyRate")
        End If
        Return Not v.rowErrorsExist
    End Function

End Class


End Namespace
