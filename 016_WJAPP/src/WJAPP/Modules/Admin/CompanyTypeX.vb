' Serves the company type admin screen: it fetches one type, loads the company's list with its
' setup package, and saves a batch of line changes through updateDM. Each public call runs
' initRequest and an access check first, and every stored procedure call clears the shared db
' parameters before adding its own. Inserts and updates share one routine and deletes use another,
' while prepImport and validateData give the IValidation row checks.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.ASX
Imports GALTEVIO.Framework.Tools
Imports GALTEVIO.Framework.DB
Imports GALTEVIO.Framework.DataManager
Imports GALTEVIO.Framework.Document
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Admin
    ''' <summary>
    ''' Handler for Company Type data
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CompanyTypeX
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' Retrieve data for a Company Type
        ''' </summary>
        ''' <param name="request">            
        ''' companyTypeKey
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", , "adminsetup_CM") Then Return setResponseAccessDenied()
            db.RemoveParameters()
            ' Only the type key is sent here, with 0 as its OverrideBlank fallback; unlike the
            ' list call, no company key is passed.
            db.AddParameter("@CompanyTypeKey", OverrideBlank(parms("companyTypeKey"), 0L, ""))
            Dim dt As DataTable = db.ExecuteDataTable("sptCompanyTypeGet")
            addTable(dt)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Retrieve data for initial load
        ''' </summary>
        ''' <param name="request">
        ''' none
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadCompanyTypes(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", , "adminsetup_CM") Then Return setResponseAccessDenied()
            ' The setup name companyTypeSetup is handed to packageSetup along with data before the
            ' list query.
            packageSetup(data, "", "adminsetup_CM", , "companyTypeSetup")
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            Dim dt As DataTable = db.ExecuteDataTable("sptCompanyTypeGetList")
            addTable(dt, "list")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Update Company Types
        ''' </summary>
        ''' <param name="request">
        ''' Standard request containing the list of Company Types to be updated
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function updateCompanyTypes(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("adminsetup_CM") Then Return setResponseAccessDenied()
            ' Both the insert and update slots point at updateCompanyTypeLine, so new and existing
            ' lines reach sptCompanyTypeUpdate; deletes go to deleteCompanyTypeLine.
            response("keyMap") = updateDM(parms("lines"), "lines", "CompanyTypeKey", AddressOf updateCompanyTypeLine, AddressOf updateCompanyTypeLine,
                                        AddressOf deleteCompanyTypeLine)
            Return setResponse()
        End Function
        Private Function updateCompanyTypeLine(ByVal item As ASObject) As Long
            Try
                db.RemoveParameters()
                db.AddParameter("@CompanyTypeKey", OverrideBlank(item("CompanyTypeKey"), 0L, ""))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@CompanyTypeName", DBValue(item("CompanyTypeName")))
                ' Active uses 1 as its OverrideBlank fallback, while the key uses 0.
                db.AddParameter("@Active", OverrideBlank(item("Active"), 1L, ""))
                db.ExecNonQuery("sptCompanyTypeUpdate")
                ' The return value of sptCompanyTypeUpdate is the key handed to updateDM and
                ' written to response; after a batch, response holds only the last line's key.
                Dim key As Long = db.ReturnValue
                response("CompanyTypeKey") = key
                Return key
            Catch ex As Exception
                ' An exception is recorded as a message error, and -1 is returned to updateDM in
                ' place of a key.
                appendError(ex.Message, , , )
                Return -1
            End Try
        End Function

        Private Function deleteCompanyTypeLine(ByVal item As ASObject)


            db.RemoveParameters()
            db.AddParameter("@CompanyTypeKey", item("CompanyTypeKey"))

            db.ExecNonQuery("sptCompanyTypeDelete")

            ' Only a return of -1 is reported, as error -2 (the return value minus one) with the
            ' key and the adminCompanyType context; any other negative value adds no error.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError(db.ReturnValue - 1, , item("CompanyTypeKey"), "adminCompanyType")
                End Select
            End If

            Return True
        End Function

        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            With validation
                ' CompanyTypeName is capped at 50 characters, and the result is True only when no
                ' row errors were recorded.
                .validLength("CompanyTypeName", 50)
                'Returns false if validation errors exist
                Return Not .rowErrorsExist
            End With
        End Function

        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                ' A row passes only if CompanyTypeName is present.
                .required("CompanyTypeName")
                Return Not .rowErrorsExist
            End With
        End Function

    End Class
End Namespace
