' Server handlers for billing items (work types): they load setup data, fetch one item, save or
' delete a batch of lines, reorder items and save a single EDI row, and they also supply import
' validation. Each public handler first calls initRequest and returns the prepared response if
' that fails. The shared data object d is cleared and refilled with parameters before every stored
' procedure call. updateBillingItems passes the lines to updateDM, using updateWorkTypeLine for
' both added and changed lines and deleteWorkTypeLine for removed ones. updateEDI wraps one row in
' a new request and reuses updateBillingItems.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Admin
Public Class BillingX
    Inherits RemoteObjectHandler
    Implements IValidation

    Public Function loadBillingItems(request As ASObject) As ASObject
        If Not Me.initRequest(request) Then
            Return Me.response
        Else
            If Not checkAccess("", 0, "adminsetup_billing") Then
                Return setResponseAccessDenied()
            Else
                ' Adds the setup package for the billing right before the list table is appended,
                ' so the response carries both.
                packageSetup(data, "", "adminsetup_billing", "AvalaraEnabled", "billingItemSetup", "")

                ' d is shared by every call in the class, so parameters left from an earlier
                ' procedure would otherwise be sent along with these.
                d.RemoveParameters()
                d.AddParameter("@List", "tWorkType")
                d.AddParameter("@CheckTime", DBNull.Value)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)
                addTable(d.ExecuteDataTable("spInitLoad"))

                Return Me.setResponse()
            End If
        End If

    End Function

    Public Function getData(request As ASObject) As ASObject

        If Not Me.initRequest(request) Then
            Return Me.response
        Else
            d.RemoveParameters()
            ' A blank key becomes 0 and a blank ID becomes an empty string, so the lookup can be
            ' driven by either value.
            d.AddParameter("@WorkTypeKey", u.OverrideBlank(Me.parms("workTypeKey"), 0))
            d.AddParameter("@WorkTypeID", u.OverrideBlank(Me.parms("workTypeID"), String.Empty))
            d.AddParameter("@CompanyKey", companyKey)

            dt = d.ExecuteDataTable("sptWorkTypeGet")

            Dim data As New ASObject
            ' Only exactly one matching row fills the item; zero or several rows leave an empty
            ' ASObject, so the client always gets a billingItem entry.
            If dt.Rows.Count = 1 Then
                data = u.getASObjectFromDataRow(dt.Rows(0))
            End If

            Me.data.Add("billingItem", data)

            Return Me.response
        End If

    End Function

    Public Function updateBillingItems(request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        Else
            If Not hasRight("adminsetup_billing") Then
                Return setResponseAccessDenied()
            Else
                ' The same routine handles both inserts and updates; the key map that updateDM
                ' builds goes back to the client under keyMap.
                Me.response("keyMap") = updateDM(Me.parms("lines"), "lines", "WorkTypeKey", AddressOf Me.updateWorkTypeLine, AddressOf Me.updateWorkTypeLine, AddressOf Me.deleteWorkTypeLine)
                Return setResponse()
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the key reported by sptWorkTypeUpdate, or -1 after recording the exception message.
    ''' </summary>
    Private Function updateWorkTypeLine(item As ASObject) As Long

        Try

            ' A blank key becomes 0 and is passed through to the update procedure unchanged.
            Dim workTypeKey As Long = u.OverrideBlank(item("WorkTypeKey"), 0)


            d.RemoveParameters()
            d.AddParameter("@WorkTypeKey", workTypeKey)
            d.AddParameter("@CompanyKey", companyKey)
            ' The current row is read before the update so the old tax code can be compared
            ' afterwards; it is Nothing when no row matches, and then nothing is logged.
            Dim items As DataRow = d.ExecuteDataRow("sptWorkTypeGet")


            Dim logComment As String = ""

            d.RemoveParameters()
            d.AddParameter("@WorkTypeKey", workTypeKey)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@WorkTypeID", u.DBValue(item("WorkTypeID")))
            d.AddParameter("@WorkTypeName", u.DBValue(item("WorkTypeName")))
            d.AddParameter("@Description", u.DBValue(item("Description")))
            ' Blank numeric fields are sent as 0 or 0.0 rather than null.
            d.AddParameter("@StandardPrice", u.OverrideBlank(item("StandardPrice"), 0.0))
            d.AddParameter("@GLAccountKey", u.OverrideBlank(item("GLAccountKey"), 0))
            d.AddParameter("@ClassKey", u.OverrideBlank(item("ClassKey"), 0))
            d.AddParameter("@Active", u.OverrideBlank(item("Active"), 0))
            d.AddParameter("@Taxable", u.OverrideBlank(item("Taxable"), 0.0))
            d.AddParameter("@Taxable2", u.OverrideBlank(item("Taxable2"), 0.0))
            d.AddParameter("@DepartmentKey", u.OverrideBlank(item("DepartmentKey"), 0))
            d.AddParameter("@DisplayOrder", u.OverrideBlank(item("DisplayOrder"), 0))
            d.AddParameter("@AvalaraTaxCodeKey", u.OverrideBlank(item("AvalaraTaxCodeKey"), 0))


            d.ExecNonQuery("sptWorkTypeUpdate")

            ' The procedure's return value is taken as the item key and is also exposed in the
            ' response data.
            Dim referralKey As Long = d.ReturnValue
            Me.data("ActivityTypeKey") = referralKey

            If Not items Is Nothing Then

                ' Old and new tax code keys are compared with blanks counted as 0, so blank to
                ' blank logs nothing.
                If u.OverrideBlank(items("AvalaraTaxCodeKey"), 0) <> u.OverrideBlank(item("AvalaraTaxCodeKey"), 0) Then

                    'Create log comments accordingly
                    If u.OverrideNull(item("AvalaraTaxCodeKey"), 0) <> u.OverrideNull(items("AvalaraTaxCodeKey"), 0) And u.OverrideBlank(items("AvalaraTaxCodeKey"), 0) > 0 Then
                        ' When the old code was set, a new key above 0 logs a change, and a new
                        ' key of 0 logs a removal; for example, 5 to 7 logs a change, while 5 to 0
                        ' logs a removal.
                        If u.OverrideBlank(item("AvalaraTaxCodeKey"), 0) > 0 Then
                            logComment = "Avalara Tax Code was changed from '" + f.GetAvalaraTaxCode(u.OverrideBlank(items("AvalaraTaxCodeKey"), 0)) + "' to '" + f.GetAvalaraTaxCode(u.OverrideBlank(item("AvalaraTaxCodeKey"), 0)) + "'"
                        Else
                            logComment = "Avalara Tax Code '" + f.GetAvalaraTaxCode(u.OverrideBlank(items("AvalaraTaxCodeKey"), 0)) + "' was removed"
                        End If
                        f.LogEvent(companyKey, userKey, "Billing Item", u.OverrideBlank(item("WorkTypeKey"), 0), "Avalara Tax Code Changed", 0, logComment, u.DBValue(item("WorkTypeName")))
                    End If
                    ' Covers an item that had no tax code; for example, old 0 and new 7 logs
                    ' "updated to" the code for key 7.
                    If u.OverrideNull(item("AvalaraTaxCodeKey"), 0) <> u.OverrideNull(items("AvalaraTaxCodeKey"), 0) And u.OverrideBlank(items("AvalaraTaxCodeKey"), 0) = 0 Then
                        logComment = "Avalara Tax Code was updated to '" + f.GetAvalaraTaxCode(u.OverrideBlank(item("AvalaraTaxCodeKey"), 0)) + "'"
                        f.LogEvent(companyKey, userKey, "Billing Item", u.OverrideBlank(item("WorkTypeKey"), 0), "Avalara Tax Code Changed", 0, logComment, u.DBValue(item("WorkTypeName")))
                    End If
                End If
            End If

            Return referralKey
        Catch ex As Exception
            appendError(ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Always returns True, so updateDM's handling goes on even when the procedure reports an
    ''' error; errors are only recorded through appendError.
    ''' </summary>
    Private Function deleteWorkTypeLine(item As ASObject)

        d.RemoveParameters()
        d.AddParameter("@WorkTypeKey", item("WorkTypeKey"))
        d.AddParameter("@CompanyKey", companyKey)
        Dim existing As DataRow = d.ExecuteDataRow("sptWorkTypeGet")
        ' A key with no existing row counts as already deleted.
        If existing Is Nothing Then Return True

        d.RemoveParameters()
        d.AddParameter("@WorkTypeKey", item("WorkTypeKey"))

        d.ExecNonQuery("sptWorkTypeDelete")
        ' A negative return is reported as ReturnValue minus 1, so -2 becomes "-3", tied to the
        ' row key and "adminBillingItem".
        If d.ReturnValue < 0 Then appendError((d.ReturnValue - 1).ToString, "row", item("WorkTypeKey"), "adminBillingItem")

        Return True

    End Function

    Public Function updateWorkTypeDisplayOrder(request As ASObject) As ASObject
        If Not Me.initRequest(request) Then
            Return Me.response
        Else
            If Not hasRight("adminsetup_billing") Then
                Return setResponseAccessDenied()
            Else
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                ' The dragged key and its target order go to the procedure as received, and its
                ' result table is returned to the client.
                d.AddParameter("@InsertedWorkTypeKey", Me.parms("dragKey"))
                d.AddParameter("@InsertedDisplayOrder", Me.parms("displayOrder"))
                d.AddParameter("@UserKey", userKey)
                addTable(d.ExecuteDataTable("sptWorkTypeDisplayOrderUpdate"))
                Return Me.setResponse()
            End If
        End If
    End Function
    Public Function updateEDI(request As ASObject) As ASObject
        If Not Me.initRequest(request) Then
            Return Me.response
        Else
            ' The single "table" object is wrapped as a DataManager keyed on WorkTypeKey, giving
            ' updateBillingItems the lines format that updateDM reads.
            Dim dm As New DataManager
            Dim list As New List(Of ASObject)
            list.Add(Me.parms("table"))
            dm.loadFromListOfObject(list, "WorkTypeKey")

            ' A fresh request with the same company and user, so updateBillingItems runs its own
            ' initRequest and rights check.
            Dim req As New RemoteObjectRequest(Me.companyKey, Me.userKey)
            req.clearParams()
            req("parameters")("lines") = dm.toASObject
            Me.response = updateBillingItems(req)

            ' keyMap is absent when updateBillingItems returned before setting it, and that
            ' response is passed back as is.
            If Me.response("keyMap") Is Nothing Then Return Me.response
            If Me.response("keyMap").Length > 0 Then
                ' Uses the new key from the first key map entry; otherwise it falls back to the
                ' row's own WorkTypeKey.
                Me.response.Add("workTypeKey", Me.response("keyMap")("0").NewKey)
            Else
                If list.Count > 0 Then
                    Me.response.Add("workTypeKey", list(0).Item("WorkTypeKey"))
                End If
            End If

            Return Me.response
        End If
    End Function

    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        ' This local Functions instance is used for the GL account, class and department lookups
        ' below.
        Dim f As New Functions

        With validation
            .validLength("WorkTypeID", 100)
            .validLength("WorkTypeName", 200)

            .validNumber("StandardPrice")
            ' Each lookup resolves the imported value within the company, and its result is stored
            ' as the entity key.
            .setEntityKey("GLAccountKey", f.ValidGLAccount(.s.CompanyKey, .getFieldValue("GLAccountKey"), GLAccountType.All))
            .setEntityKey("ClassKey", f.ValidClassID(.s.CompanyKey, .getFieldValue("ClassKey")))
            .setEntityKey("DepartmentKey", f.ValidDepartment(.s.CompanyKey, .getFieldValue("DepartmentKey")))
            .validNumber("DisplayOrder")

            ' The Taxable flags are given 0 as the second argument and Active is given 1.
            .validBoolean("Taxable", 0)
            .validBoolean("Taxable2", 0)
            .validBoolean("Active", 1)
        End With

        ' Preparation succeeds only if no row errors were recorded by the checks above.
        Return Not validation.rowErrorsExist
    End Function

    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            ' Only the ID and name are required here; the length, number and lookup checks happen
            ' in prepImport.
            .required("WorkTypeID")
            .required("WorkTypeName")
        End With

        Return Not validation.rowErrorsExist
    End Function
End Class
End Namespace
