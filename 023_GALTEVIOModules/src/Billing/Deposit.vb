' Returns a deposit's header and its selected lines, both keyed by DepositKey, as the "header" and
' "lines" tables of one response. getData runs two stored procedures in turn through the shared d
' and dt fields, clearing parameters before each call. updateData and deleteData only initialize
' the request and return the response.
Option Strict On
Option Explicit On

Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace Billing
Public Class Deposit
    Inherits TransactionEntryBase

    Public Overrides Function getData(ByVal request As ASObject) As ASObject

        ' If initialization fails, the response initRequest prepared is returned and no procedure
        ' runs.
        If Not initRequest(request, True) Then
            Return response
        End If

        Dim depositKey As Long = CLng(OverrideBlank(parms("DepositKey")))

        d.RemoveParameters(False)
        d.AddParameter("@DepositKey", SqlDbType.Int, 16, depositKey)

        ' The header must be added before getSelectedList, because that call reassigns the shared
        ' dt field.
        dt = d.ExecuteDataTable("sptDepositGet")
        addTable(dt, "header")

        addTable(getSelectedList(depositKey), "lines")

        Return setResponse()

    End Function

    Private Function getSelectedList(ByVal depositKey As Long) As DataTable

        ' Cleared first so @DepositKey from getData is not sent twice.
        d.RemoveParameters(False)
        d.AddParameter("@DepositKey", depositKey)
        dt = d.ExecuteDataTable("sptDepositGetSelectedList")

        Return dt

    End Function


    Public Overrides Function updateData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then
            Return response
        End If

        ' No database work happens here.
        Return setResponse()

    End Function


    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then
            Return response
        End If

        ' Like updateData, nothing is deleted.
        Return setResponse()

    End Function

End Class
End Namespace
