' Three server-side handlers keep the billing lookup lists for write-off reasons, payment terms
' and payment methods; payment methods are stored through the CheckMethod procedures and columns.
' Each handler offers the same request methods: one record by key, a setup package plus the full
' list, and a batch save. Every request method first calls initRequest and returns the bare
' response if that fails. Each stored-procedure call on d clears its parameters before adding its
' own, and results reach the client through addTable and setResponse. The IValidation methods
' check imported rows, using the same column names and size limits that the save methods send.
Imports GALTEVIO.Framework
Imports GALTEVIO.API
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports MELVOTRO
Namespace WJAPP.Modules.Admin

    ''' <summary>
    ''' Handler for write-off reasons; every request method is gated on the "adminsetup_billing"
    ''' right.
    ''' </summary>
    Public Class WriteOffReasonsX
        Inherits RemoteObjectHandler
        Implements IValidation
#Region "Write Off Reason"
        ''' <summary>
        ''' Returns the rows that sptWriteOffReasonGet yields for one key; when the request has no
        ''' key, u.OverrideBlank is given 0L instead.
        ''' </summary>
        Public Function getData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0L, "adminsetup_billing", True, False, False, "") Then Return setResponseAccessDenied()
            With d
                .RemoveParameters()
                ' The request parameter is read as lower-case "writeOffReasonKey", so the client
                ' must send exactly that name.
                .AddParameter("@WriteOffReasonKey", u.OverrideBlank(parms("writeOffReasonKey"), 0L))
                Dim dt As DataTable = .ExecuteDataTable("sptWriteOffReasonGet")
                addTable(dt)
            End With
            Return setResponse()
        End Function
        Public Function loadWriteOffReasons(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0L, "adminsetup_billing", True, False, False, "") Then Return setResponseAccessDenied()
            Dim setupList As String = "writeOffReasonSetup"
            ' When loaded() is False, the setup package "writeOffReasonSetup" is added to data
            ' before the list is fetched; otherwise only the list is returned.
            If Not loaded() Then packageSetup(data, "", "", "", setupList)
            With d
                .RemoveParameters()
                .AddParameter("@List", "tWriteOffReason")
                .AddParameter("@CheckTime", DBNull.Value)
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@UserKey", userKey)
                ' spInitLoad is generic and picks its table from @List, here "tWriteOffReason";
                ' the result goes out under the name "list", not as the default table.
                Dim dt As DataTable = .ExecuteDataTable("spInitLoad")
                addTable(dt, "list")
            End With
            Return setResponse()
        End Function
        ''' <summary>
        ''' Saves a batch: updateDM walks parms("lines"), using "WriteOffReasonKey" to tell rows
        ''' apart, and its result is returned to the client as "keyMap".
        ''' </summary>
        Public Function updateData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("adminsetup_billing") Then Return setResponseAccessDenied()
            ' The same routine is given for both the insert and the update slot, since one stored
            ' procedure handles both cases by key.
            response("keyMap") = updateDM(parms("lines"), "lines", "WriteOffReasonKey",
                                          AddressOf updateWriteOffReason, AddressOf updateWriteOffReason,
                                          AddressOf deleteWriteOffReason)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Saves one line and returns the key that sptWriteOffReasonUpdate returns; a negative key,
        ''' or -1 from the catch block, marks failure.
        ''' </summary>
        Private Function updateWriteOffReason(dataItem As ASObject) As Long
            Dim key As Long
            Try
                With d
                    .RemoveParameters()
                    ' The text sizes here (200 and 4000) are the same limits that prepImport
                    ' enforces on imported rows.
                    .AddParameter("@WriteOffReasonKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem("WriteOffReasonKey"), 0L))
                    .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                    .AddParameter("@ReasonName", SqlDbType.VarChar, 200, dataItem("ReasonName"))
                    .AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(dataItem("Description")))
                    .AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem("Active")))
                    .ExecNonQuery("sptWriteOffReasonUpdate")
                    ' Example: a new line sent without a key goes in with 0L; if the procedure
                    ' returns -1, the error is logged against row 0, and -1 is still stored in
                    ' data and response and returned.
                    key = .ReturnValue
                    If key < 0 Then appendError("Error saving this record.", "row", u.OverrideBlank(dataItem("WriteOffReasonKey"), 0L), "adminWriteOffReasons")
                    data("WriteOffReasonKey") = key
                    response("WriteOffReasonKey") = key
                    Return key
                End With
            Catch ex As Exception
                appendError(ex.Message)
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Deletes one line; returns True when sptWriteOffReasonDelete returns zero or more,
        ''' otherwise logs an error for the row and returns False.
        ''' </summary>
        Private Function deleteWriteOffReason(dataItem As ASObject) As Boolean
            Dim key As Long = u.OverrideBlank(dataItem("WriteOffReasonKey"))
            With d
                .RemoveParameters()
                .AddParameter("@WriteOffReasonKey", key)
                .ExecNonQuery("sptWriteOffReasonDelete")
                If .ReturnValue < 0 Then
                    ' For codes -4 through -1 the numeric code itself is passed to appendError
                    ' instead of text. Example: -3 gives appendError(-3, "row", key,
                    ' "adminWriteOffReasonsDelete"). Any other negative code gets the generic
                    ' message.
                    Select Case .ReturnValue
                        Case -4
                            appendError(.ReturnValue, "row", key, "adminWriteOffReasonsDelete")
                        Case -3
                            appendError(.ReturnValue, "row", key, "adminWriteOffReasonsDelete")
                        Case -2
                            appendError(.ReturnValue, "row", key, "adminWriteOffReasonDelete")
                        Case -1
                            appendError(.ReturnValue, "row", key, "adminWriteOffReasonDelete")
                        Case Else
                            appendError("Error deleting this record.", "row", key, "adminBillingGroupDelete")
                    End Select
                    Return False
                End If
                Return True
            End With
        End Function
#End Region

        ''' <summary>
        ''' Import checks: Active must pass validBoolean, and Description and ReasonName must fit
        ''' 4000 and 200 characters, the sizes of the matching save parameters. The row passes only
        ''' if no row errors exist afterwards.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            With validation
                .validBoolean("Active", True)
                .validLength("Description", 4000)
                .validLength("ReasonName", 200)
                Return Not .rowErrorsExist
            End With
        End Function
        ''' <summary>
        ''' ReasonName is the only field that must be present; the result is again "no row errors
        ''' exist".
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                .required("ReasonName")
                Return Not .rowErrorsExist
            End With
        End Function
    End Class


    ''' <summary>
    ''' Handler for payment terms. Unlike the other two handlers, its records are looked up by
    ''' description and company as well as by key.
    ''' </summary>
    Public Class PaymentTermsX
        Inherits RemoteObjectHandler
        Implements IValidation
#Region "DO NOT PUT ANYTHING ABOVE HERE"
        ''' <summary>
        ''' Sends the key, the description and companyKey to sptPaymentTermsGet. The request
        ''' parameter names here are capitalised ("PaymentTermsKey", "TermsDescription").
        ''' </summary>
        Public Function getData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            With d
                .RemoveParameters()
                .AddParameter("@PaymentTermsKey", u.OverrideBlank(parms("PaymentTermsKey"), 0L))
                .AddParameter("@TermsDescription", u.OverrideBlank(parms("TermsDescription")))
                .AddParameter("@CompanyKey", companyKey)
                Dim dt As DataTable = .ExecuteDataTable("sptPaymentTermsGet")
                addTable(dt)
            End With
            Return setResponse()
        End Function

        Public Function loadPaymentTerms(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0L, "adminsetup_billing", True, False, False, "") Then Return setResponseAccessDenied()
            Dim setupList As String = "paymentTermsSetup"
            ' The setup package is "paymentTermsSetup", and the list comes from "tPaymentTerms".
            If Not loaded() Then packageSetup(data, "", "", "", setupList)
            With d
                .RemoveParameters()
                .AddParameter("@List", "tPaymentTerms")
                .AddParameter("@CheckTime", DBNull.Value)
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@UserKey", userKey)
                Dim dt As DataTable = .ExecuteDataTable("spInitLoad")
                addTable(dt, "list")
            End With
            Return setResponse()
        End Function
        Public Function updateData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("adminsetup_billing") Then Return setResponseAccessDenied()
            ' Same batch pattern as write-off reasons, with "PaymentTermsKey" identifying the
            ' rows.
            response("keyMap") = updateDM(parms("lines"), "lines", "PaymentTermsKey",
                                          AddressOf updatePaymentTerm, AddressOf updatePaymentTerm,
                                          AddressOf deletePaymentTerm)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves one payment term and returns the procedure's key, or -1 on an exception. Unlike
        ''' the other save routines, the new key is written only to data and not to response.
        ''' </summary>
        Private Function updatePaymentTerm(dataItem As ASObject) As Long
            Dim key As Long
            Try
                With d
                    .RemoveParameters()
                    .AddParameter("@PaymentTermsKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem("PaymentTermsKey"), 0L))
                    .AddParameter("@TermsDescription", SqlDbType.VarChar, 300, u.DBValue(dataItem("TermsDescription")))
                    .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                    ' DueDays is sent as an Int; prepImport checks it with validNumber before
                    ' import.
                    .AddParameter("@DueDays", SqlDbType.Int, 16, u.DBValue(dataItem("DueDays")))
                    .ExecNonQuery("sptPaymentTermsUpdate")
                    key = .ReturnValue
                    If key < 0 Then appendError("Error saving this record.", "row", u.OverrideBlank(dataItem("PaymentTermsKey"), 0L), "adminPaymentTerms")
                    data("PaymentTermsKey") = key
                    Return key
                End With
            Catch ex As Exception
                appendError(ex.Message)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Returns False and logs one generic message for any negative return from
        ''' sptPaymentTermsDelete; zero or more counts as success.
        ''' </summary>
        Private Function deletePaymentTerm(dataItem As ASObject) As Boolean
            Dim key As Long = u.OverrideBlank(dataItem("PaymentTermsKey"))
            With d
                .RemoveParameters()
                .AddParameter("@PaymentTermsKey", key)
                .ExecNonQuery("sptPaymentTermsDelete")
                If .ReturnValue < 0 Then
                    appendError("Error deleting this record.", "row", key, "adminPaymentTermsDelete")
                    Return False
                End If
                Return True
            End With
        End Function
#End Region
        ''' <summary>
        ''' If a check throws, the message is recorded twice, once on the handler with a "Validate
        ''' Payment Terms" prefix and once as a row error, and the row fails.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            Dim fx As New Functions
            Try
                With validation
                    .validLength("TermsDescription", 100)
                    .validNumber("DueDays", 0)
                    Return Not .rowErrorsExist
                End With
            Catch ex As Exception
                Me.appendError("Validate Payment Terms " & ex.Message)
                validation.addRowError(ex.Message)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' TermsDescription is required; exceptions are handled the same way as in prepImport.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            Dim fx As New Functions
            Try
                With validation
                    Dim s As DBSession = .s
                    .required("TermsDescription")

                    Return Not .rowErrorsExist
                End With
            Catch ex As Exception
                Me.appendError("Validate Payment Terms " & ex.Message)
                validation.addRowError(ex.Message)
                Return False
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Handler for payment methods; the client calls them payment methods, while the database
    ''' parameters, procedures and list use CheckMethod.
    ''' </summary>
    Public Class PaymentMethodsX
        Inherits RemoteObjectHandler
        Implements IValidation
        Public Function getData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0L, "adminsetup_billing", True, False, False, "") Then Return setResponseAccessDenied()
            With d
                .RemoveParameters()

                ' The client sends "paymentMethodKey", which is passed on as @CheckMethodKey.
                .AddParameter("@CheckMethodKey", u.OverrideBlank(parms("paymentMethodKey"), 0L))
                Dim dt As DataTable = .ExecuteDataTable("sptCheckMethodGet")
                addTable(dt)
            End With
            Return setResponse()
        End Function

        Public Function loadPaymentMethods(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0L, "adminsetup_billing", True, False, False, "") Then Return setResponseAccessDenied()
            Dim setupList As String = "paymentMethodSetup"
            If Not loaded() Then packageSetup(data, "", "", "", setupList)
            With d
                .RemoveParameters()
                .AddParameter("@List", "tCheckMethod")
                .AddParameter("@CheckTime", DBNull.Value)
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@UserKey", userKey)
                Dim dt As DataTable = .ExecuteDataTable("spInitLoad")
                addTable(dt, "list")
            End With
            Return setResponse()
        End Function
        Public Function updateData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("adminsetup_billing") Then Return setResponseAccessDenied()
            ' Lines are keyed by "CheckMethodKey", so the keyMap uses the database column name.
            response("keyMap") = updateDM(parms("lines"), "lines", "CheckMethodKey",
                                          AddressOf updatePaymentMethod, AddressOf updatePaymentMethod,
                                          AddressOf deletePaymentMethod)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Saves one method and returns the procedure's key, or -1 after an exception.
        ''' </summary>
        Private Function updatePaymentMethod(dataItem As ASObject) As Long
            Dim key As Long
            Try
                With d
                    .RemoveParameters()
                    .AddParameter("@CheckMethodKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem("CheckMethodKey"), 0L))
                    .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                    .AddParameter("@CheckMethod", SqlDbType.VarChar, 100, dataItem("CheckMethod"))
                    .AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem("Active")))
                    .ExecNonQuery("sptCheckMethodUpdate")
                    key = .ReturnValue
                    If key < 0 Then appendError("Error saving this record.", "row", u.OverrideBlank(dataItem("CheckMethodKey"), 0L), "adminPaymentMethods")
                    data("CheckMethodKey") = key
                    ' The key is put in data under "CheckMethodKey" but in response under
                    ' "PaymentMethodKey"; clients must read the latter name.
                    response("PaymentMethodKey") = key
                    Return key
                End With
            Catch ex As Exception
                appendError(ex.Message)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Any negative return from sptCheckMethodDelete becomes one generic row error and a False
        ''' result.
        ''' </summary>
        Private Function deletePaymentMethod(dataItem As ASObject) As Boolean
            Dim key As Long = u.OverrideBlank(dataItem("CheckMethodKey"))
            With d
                .RemoveParameters()
                .AddParameter("@CheckMethodKey", key)
                .ExecNonQuery("sptCheckMethodDelete")
                If .ReturnValue < 0 Then
                    appendError("Error deleting this record.", "row", key, "adminPaymentMethodsDelete")
                    Return False
                End If
                Return True
            End With
        End Function
        ''' <summary>
        ''' CheckMethod is limited to 100 characters, matching its VarChar(100) save parameter;
        ''' Active is checked with validBoolean given False.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            With validation
                .validLength("CheckMethod", 100)
                .validBoolean("Active", False)
                Return Not .rowErrorsExist
            End With
        End Function

        ''' <summary>
        ''' Only CheckMethod is required for an imported row to pass.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                .required("CheckMethod")
                Return Not .rowErrorsExist
            End With
        End Function
    End Class

End Namespace
