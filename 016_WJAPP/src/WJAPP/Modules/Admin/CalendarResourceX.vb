' Serves the calendar resource admin screen to a remote client: one call fetches a single
' resource, one loads the company's list with its setup package, and one saves a batch of added,
' changed and deleted lines. Each public call runs initRequest and then an access check before it
' uses the shared db object. The db parameters are cleared before every stored procedure call, so
' values from an earlier call cannot carry over. Saving hands the lines to updateDM, with one
' routine for inserts and updates and another for deletes, while prepImport and validateData give
' the IValidation row checks.
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Tools
Imports GALTEVIO.Framework.DB
Imports GALTEVIO.Framework.DataManager
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports WJAPI.Doc
Imports System.Data
Namespace WJAPP.Modules.Admin
    Public Class CalendarResourceX
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' Retrieve data for a Calendar Resource
        ''' </summary>
        ''' <param name="request">            
        ''' calendarResourceKey
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", , "adminsetup_CM") Then Return setResponseAccessDenied()
            db.RemoveParameters()
            ' The key uses 0 as its OverrideBlank fallback, and the caller's company key is passed
            ' alongside it.
            db.AddParameter("@CalendarResourceKey", OverrideBlank(parms("calendarResourceKey"), 0L, ""))
            db.AddParameter("@CompanyKey", companyKey)
            Dim dt As DataTable = db.ExecuteDataTable("sptCalendarResourceGet")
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
        Public Function loadCalendarResources(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", , "adminsetup_CM") Then Return setResponseAccessDenied()
            ' packageSetup is given the shared data object and the setup name calResourceSetup
            ' before the list query runs.
            packageSetup(data, "", "adminsetup_CM", , "calResourceSetup")
            db.RemoveParameters()
            ' spInitLoad is a general list loader: @List names the table to load, and @CheckTime
            ' is sent as DBNull rather than a time.
            db.AddParameter("@List", "tCalendarResource")
            db.AddParameter("@CheckTime", DBNull.Value)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            Dim dt As DataTable = db.ExecuteDataTable("spInitLoad")
            addTable(dt, "list")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Update Calendar Resources
        ''' </summary>
        ''' <param name="request">
        ''' Standard request containing the list of Calendar Resources to be updated
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function updateCalendarResources(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("adminsetup_CM") Then Return setResponseAccessDenied()
            ' Both the insert and update slots point at updateCalendarResourceLine, so new and
            ' existing lines reach the same procedure, and deletes go to
            ' deleteCalendarResourceLine; the map updateDM returns is placed in the response under
            ' keyMap.
            response("keyMap") = updateDM(parms("lines"), "lines", "CalendarResourceKey", AddressOf updateCalendarResourceLine, AddressOf updateCalendarResourceLine,
                                        AddressOf deleteCalendarResourceLine)
            Return setResponse()
        End Function
        Private Function updateCalendarResourceLine(ByVal item As ASObject) As Long
            Try
                db.RemoveParameters()
                ' The key uses 0 as its OverrideBlank fallback, the same fallback getData uses.
                db.AddParameter("@CalendarResourceKey", OverrideBlank(item("CalendarResourceKey"), 0L, ""))
                db.AddParameter("@ResourceName", DBValue(item("ResourceName")))
                db.AddParameter("@CompanyKey", companyKey)
                db.ExecNonQuery("sptCalendarResourceUpdate")
                ' The procedure's return value is taken as the saved key; data and response are
                ' overwritten for each line, so after a batch they hold only the last line's key.
                Dim key As Long = db.ReturnValue
                data("CalendarResourceKey") = key
                response("CalendarResourceKey") = key
                Return key
            Catch ex As Exception
                ' Any exception is recorded as a message error and -1 is handed to updateDM in
                ' place of a key, so the exception does not propagate out of this routine.
                appendError(ex.Message, , , )
                Return -1
            End Try
        End Function


        Private Function deleteCalendarResourceLine(ByVal item As ASObject)
            db.RemoveParameters()
            db.AddParameter("@CalendarResourceKey", item("CalendarResourceKey"))

            db.ExecNonQuery("sptCalendarResourceDelete")

            ' A negative return value marks a failed delete; the code passed on is the return
            ' value minus one, so -1 becomes -2, together with the key and the
            ' adminCalendarResource context.
            If db.ReturnValue < 0 Then
                appendError(db.ReturnValue - 1, , item("CalendarResourceKey"), "adminCalendarResource")

                Return False
            End If

            Return True
        End Function

        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            With validation
                ' ResourceName may be at most 200 characters; the result is True only when no row
                ' errors were recorded.
                .validLength("ResourceName", 200)
                'Returns false if validation errors exist
                Return Not .rowErrorsExist
            End With
        End Function

        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                ' A row passes only if ResourceName is present.
                .required("ResourceName")
                Return Not .rowErrorsExist
            End With
        End Function

    End Class
End Namespace
