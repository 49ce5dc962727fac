' Maintains invoice issue records and is limited to the sys_admin right. loadInvoices returns
' setup plus the full list. updateData sends one record to sptInvoiceIssuesUpdate. deleteData
' removes one record by key. A negative procedure return value is reported through appendError,
' and the response is still returned.
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO
Imports System.Collections.Generic

Namespace WJAPP.Modules.JaldeLio
    Public Class InvoiceIssuesX
        Inherits TransactionEntryBase

        Function loadInvoices(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If hasRight("sys_admin") = False Then Return setResponseAccessDenied()
            packageSetup(data, , "sys_admin")
            d.RemoveParameters()
            ' Passing 1 for @GetInactive includes inactive issues in the list, which is returned
            ' under "list".
            d.AddParameter("@GetInactive", 1)
            addTable(d.ExecuteDataTable("sptInvoiceIssuesGetList"), "list")

            Return setResponse()
        End Function

        Overrides Function updateData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If hasRight("sys_admin") = False Then Return setResponseAccessDenied()

            ' A blank key becomes 0, and the same default is bound as @InvoiceIssuesKey below.
            Dim tmpKey As Int64 = OverrideBlank(parms("InvoiceIssuesKey"), 0)
            Try
                d.RemoveParameters()
                ' The types and sizes are explicit: Description up to 100 characters, Instructions
                ' up to 4000. Active defaults to 0 when blank.
                d.AddParameter("@InvoiceIssuesKey", SqlDbType.Int, 16, OverrideBlank(parms("InvoiceIssuesKey"), 0))
                d.AddParameter("@Description", SqlDbType.VarChar, 100, DBValue(parms("Description")))
                d.AddParameter("@AssignedUser", SqlDbType.Int, 16, DBValue(parms("AssignedUser")))
                d.AddParameter("@Instructions", SqlDbType.VarChar, 4000, DBValue(parms("Instructions")))
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, OverrideBlank(parms("Active"), 0))
                d.ExecNonQuery("sptInvoiceIssuesUpdate")

                ' A negative return is reported as -600 together with the key, or 0 if the key was
                ' blank. Otherwise the return value is copied into tmpKey.
                If d.ReturnValue < 0 Then
                    appendError("-600", "row", OverrideBlank(parms("InvoiceIssuesKey"), 0), "NJAdmin")
                Else
                    tmpKey = d.ReturnValue
                End If
            Catch ex As Exception
                ' Here the exception message itself is passed to appendError, unlike the fixed
                ' codes used in ContactX.
                appendError(ex.Message, "row")
            End Try

            Return setResponse()
        End Function
        Overrides Function deleteData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If hasRight("sys_admin") = False Then Return setResponseAccessDenied()

            d.RemoveParameters()
            ' There is no Try in this method, so an exception from the procedure propagates to the
            ' caller.
            d.AddParameter("@InvoiceIssuesKey", parms("InvoiceIssuesKey"))
            d.ExecNonQuery("sptInvoiceIssuesDelete")
            If d.ReturnValue < 0 Then
                ' The error code is the return value minus one. For example, a return of -1 is
                ' reported as -2 and -3 as -4.
                appendError(d.ReturnValue - 1, "row", parms("InvoiceIssuesKey"), "NJAdmin")
            End If
            Return setResponse()
        End Function


    End Class
End Namespace
