' Reads and saves fiscal calendar rows, each mapping a company's CalendarID and CalendarDate to a
' fiscal year, quarter, month, week and week-in-month. getData passes optional filters to
' sptCalendar454GetList and returns the rows as "table". updateData takes a batch of deleted,
' updated and inserted items and sends each one to deleteDate or updateDate. Those methods share
' the same d parameter list, so each call clears it first. newKeys collects the keys the database
' assigns to rows the client sent with negative keys, and updateData returns that mapping as
' "keyMap". prepImport and validateData supply the import checks.
Imports System.Globalization
Imports com.TheSilentGroup
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Admin
Imports System.Web.UI

Namespace Admin

    Public Class Calendar454
        Inherits TransactionEntryBase
        Implements IValidation

        ''' <summary>
        ''' Records, for the tCalendar454 table, the pairing of each negative client key with the
        ''' key returned for it during one updateData call.
        ''' </summary>
        Private newKeys As New KeyMap
        Dim f As New Framework.Functions


		''' <summary>
		''' Format checks for an import row: CalendarDate must be a date and the five fiscal fields
		''' must be numbers. CalendarID is not format-checked here.
		''' </summary>
		Public Function prepImport(ByRef validation As Framework.Validation) As Boolean Implements Framework.IValidation.prepImport
			Dim f As New Framework.Functions
			With validation


                .validDate("CalendarDate")
                .validNumber("FiscalYear", 0, False)
                .validNumber("FiscalQuarter", 0, False)
                .validNumber("FiscalMonth", 0, False)
                .validNumber("FiscalWeek", 0, False)
                .validNumber("FiscalWeekInMonth", 0, False)

			End With


			' The row passes only when the validation object holds no row errors after these
			' checks.
			Return Not validation.rowErrorsExist

		End Function

		''' <summary>
		''' Presence checks for every key and fiscal field. Unlike prepImport, this also requires
		''' CalendarID.
		''' </summary>
		Public Function validateData(ByRef validation As Framework.Validation) As Boolean Implements Framework.IValidation.validateData
			With validation
				.required("CalendarID")
				.required("CalendarDate")
                .required("FiscalYear")
                .required("FiscalQuarter")
                .required("FiscalMonth")
                .required("FiscalWeek")
                .required("FiscalWeekInMonth")

			End With
			Return Not validation.rowErrorsExist
		End Function


		''' <summary>
		''' Every filter is optional. Blank text filters become empty strings and blank fiscal
		''' filters become 0, and each then goes through u.DBValue before reaching
		''' sptCalendar454GetList.
		''' </summary>
		Public Overrides Function getData(request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			Dim calendarId As String = u.OverrideBlank(parms("CalendarID"), "")
			' Trimming lets an ID typed with spaces still match stored IDs.
			calendarId = Trim(calendarId)

			' Clears parameters left on d by an earlier call, since the other methods of this
			' class fill the same list.
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@CalendarID", u.DBValue(calendarId))
			d.AddParameter("@CalendarStartDate", u.DBValue(u.OverrideBlank(parms("StartDate"), "")))
			d.AddParameter("@CalendarEndDate", u.DBValue(u.OverrideBlank(parms("EndDate"), "")))
			d.AddParameter("@FiscalYear", u.DBValue(u.OverrideBlank(parms("FiscalYear"), 0L, ""), 0L))
			d.AddParameter("@FiscalQuarter", u.DBValue(u.OverrideBlank(parms("FiscalQuarter"), 0L, ""), 0L))
			d.AddParameter("@FiscalMonth", u.DBValue(u.OverrideBlank(parms("FiscalMonth"), 0L, ""), 0L))
			d.AddParameter("@FiscalWeek", u.DBValue(u.OverrideBlank(parms("FiscalWeek"), 0L, ""), 0L))

			Dim dv As DataView = d.ExecuteDataView("sptCalendar454GetList")
            addTable(dv.ToTable, "table", "")
            Return setResponse()
        End Function


        ''' <summary>
        ''' Deletions run before updates and inserts. A row removed and re-added with the same
        ''' CalendarID and date in one batch is therefore gone before the insert, so it does not
        ''' trip the duplicate check.
        ''' </summary>
        Public Overrides Function updateData(request As ASObject) As ASObject
            If initRequest(request) = False Then Return response
            Dim order As Fluorine.ASObject = request("parameters")("data")

            If Not order Is Nothing Then
                If Not order("deletedItems") Is Nothing Then
                    Dim items As Array = order("deletedItems")
                    For i As Long = 0 To items.Length - 1
                        Dim item As Fluorine.ASObject = items(i)
                        deleteDate(item)
                    Next
                End If
                If Not order("updatedItems") Is Nothing Then
                    Dim items As Array = order("updatedItems")
                    For i As Long = 0 To items.Length - 1
                        Dim item As Fluorine.ASObject = items(i)
                        updateDate(item)
                    Next
                End If

                If Not order("insertedItems") Is Nothing Then
                    Dim items As Array = order("insertedItems")
                    For i As Long = 0 To items.Length - 1
                        Dim item As Fluorine.ASObject = items(i)
                        updateDate(item)
                    Next
                End If
            Else
                ' When no "data" batch is sent, a single record under the empty parameter name is
                ' saved instead.
                Dim item As Fluorine.ASObject = request("parameters")("")
                If Not item Is Nothing Then
                    updateDate(item)
                End If
            End If
            ' The key map is returned even when it is empty, for example when every item had a
            ' positive key.
            response("keyMap") = newKeys.getList
            Return setResponse()

        End Function


        ''' <summary>
        ''' A key of 0 or less is treated as an insert, and action is used only in error text.
        ''' Example: key -3 is an insert; if the procedure returns 57, newKeys maps "-3" to 57. A
        ''' key of 0 is also inserted but never mapped, because the mapping needs a key below zero.
        ''' </summary>
        Private Sub updateDate(ByVal date454 As Fluorine.ASObject)
            Dim date454Key As Long = u.OverrideBlank(date454("Calendar454Key"), 0&, "")
            Dim action As String = "update"
            If date454Key <= 0 Then action = "insert"
            Try
                d.RemoveParameters(False)
                d.AddParameter("@Calendar454Key", SqlDbType.Int, 16, date454Key)
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                d.AddParameter("@CalendarID", SqlDbType.VarChar, 10, u.OverrideBlank(date454("CalendarID"), ""))
                d.AddParameter("@CalendarDate", SqlDbType.SmallDateTime, 16, date454("CalendarDate"))
                d.AddParameter("@FiscalYear", SqlDbType.Int, 16, u.OverrideBlank(date454("FiscalYear"), 0&, ""))
                d.AddParameter("@FiscalQuarter", SqlDbType.Int, 16, u.OverrideBlank(date454("FiscalQuarter"), 0&, ""))
                d.AddParameter("@FiscalMonth", SqlDbType.Int, 16, u.OverrideBlank(date454("FiscalMonth"), 0&, ""))
                d.AddParameter("@FiscalWeek", SqlDbType.Int, 16, u.OverrideBlank(date454("FiscalWeek"), 0&, ""))
                d.AddParameter("@FiscalMonthDescription", SqlDbType.VarChar, 50, u.OverrideBlank(date454("FiscalMonthDescription"), ""))
                d.AddParameter("@FiscalWeekInMonth", SqlDbType.Int, 16, u.OverrideBlank(date454("FiscalWeekInMonth"), 0&, ""))

                d.ExecNonQuery("sptCalendar454Update")
                ' A positive return value means success and carries the row's key. Zero or a
                ' negative value is an error code handled below.
                If d.ReturnValue > 0 Then
                    If u.OverrideBlank(date454("Calendar454Key"), 0&, "") < 0 Then
                        newKeys.addKey("tCalendar454", u.OverrideBlank(date454("Calendar454Key"), 0&, "").ToString, d.ReturnValue)
                    End If
                Else
                    ' Each known negative code becomes a field-specific message. Any other code is
                    ' reported with its number.
                    Select Case d.ReturnValue
                        Case -1
                            appendError("Invalid Calendar ID", action, date454Key)
                        Case -2
                            appendError("Invalid Calendar date", action, date454Key)
                        Case -3
                            appendError("Invalid Fiscal Year", action, date454Key)
                        Case -4
                            appendError("Invalid Fiscal Quarter", action, date454Key)
                        Case -5
                            appendError("Invalid Fiscal Month", action, date454Key)
                        Case -6
                            appendError("Invalid Fiscal Week", action, date454Key)
                        Case -8
                            appendError("Invalid Fiscal Week In Month", action, date454Key)
                        Case -7
                            appendError("Duplicate Calendar ID and Date", action, date454Key)
                        Case Else
                            appendError("An error " & d.ReturnValue & " occurred", action, date454Key)
                    End Select
                End If

            Catch ex As Exception
                ' Exceptions are recorded with an empty action, unlike the coded errors above.
                appendError(ex.Message, "", date454Key)
            End Try
        End Sub
        ''' <summary>
        ''' A row is identified for deletion by company, CalendarID and CalendarDate, not by
        ''' Calendar454Key.
        ''' </summary>
        Private Sub deleteDate(ByVal date454 As Fluorine.ASObject)

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            d.AddParameter("@CalendarID", SqlDbType.VarChar, 10, date454("CalendarID"))
            d.AddParameter("@CalendarDate", SqlDbType.SmallDateTime, 16, date454("CalendarDate"))
            d.ExecNonQuery("sptCalendar454Delete")

        End Sub
        ''' <summary>
        ''' Batch deletions come through updateData's deletedItems. This method only runs
        ''' initRequest and returns the response.
        ''' </summary>
        Public Overrides Function deleteData(request As ASObject) As ASObject
            If initRequest(request) = False Then Return response

            Return setResponse()

        End Function


    End Class


End Namespace
