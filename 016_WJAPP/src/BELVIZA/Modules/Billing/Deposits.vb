' Loads, lists and updates a deposit record for remote clients. Each public method checks access
' to "tDeposit" for the requested DepositKey before reading or writing anything. loadModule and
' the public getCheckList both fill the "checks" table and its "totalReceipts" sum through the
' private getCheckList overload.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
    Public Class Deposits
        Inherits RemoteObjectHandler

        Public Function loadModule(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            ' A missing key becomes 0 before the access check.
            Dim DepositKey As Long = OverrideBlank(Me.parms("depositKey"), 0, "")
            If Not Me.checkAccess("tDeposit", DepositKey) Then Return Me.setResponseAccessDenied()

            If Not loaded Then
                packageSetup(data, , "gl_accountrecs", , "depositEdit")
            End If

            'Get Deposit
            d.RemoveParameters(False)
            d.AddParameter("@DepositKey", DepositKey)
            Dim dr As DataRow = d.ExecuteDataRow("sptDepositGet")
            data.Add("deposit", u.getASObjectFromDataRow(dr))

            ' totalReceipts comes from DataTable.Compute over CheckAmount; with no check rows,
            ' Compute returns DBNull rather than 0.
            dt = Me.getCheckList(DepositKey)
            addTable(dt, "checks")
            data.Add("totalReceipts", dt.Compute("Sum(CheckAmount)", ""))

            'Reconciliation Date
            Dim reconDate As Date?
            Dim bCleared As Boolean
            ' No parameters are reset before this call, so it runs with the @DepositKey that
            ' getCheckList just set on d.
            Dim dr2 As DataRow = d.ExecuteDataRow("sptDepositGetReconDate")
            ' reconDate stays Nothing when no row comes back or ReconDate is blank.
            If dr2 IsNot Nothing AndAlso OverrideBlank(dr2("ReconDate")).Length > 0 Then
                reconDate = dr2("ReconDate")
                bCleared = dr2("Cleared")
            End If
            data.Add("reconDate", reconDate)

            Return Me.setResponse()

        End Function

        Public Function getCheckList(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            Dim DepositKey As Long = OverrideBlank(Me.parms("DepositKey"), 0, "")
            If Not Me.checkAccess("tDeposit", DepositKey) Then Return Me.setResponseAccessDenied()

            dt = Me.getCheckList(DepositKey)
            addTable(dt, "checks")
            data.Add("totalReceipts", dt.Compute("Sum(CheckAmount)", ""))

            Return Me.setResponse()

        End Function

        ''' <summary>
        ''' Clears d's parameters and runs the selected-list query for the given key; the callers
        ''' perform the access check first.
        ''' </summary>
        Private Function getCheckList(ByVal DepositKey As Long) As DataTable

            d.RemoveParameters(False)
            d.AddParameter("@DepositKey", DepositKey)
            Return d.ExecuteDataTable("sptDepositGetSelectedList")


        End Function

        Public Function updateData(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            Dim DepositKey As Long = OverrideBlank(Me.parms("DepositKey"), 0, "")
            If Not Me.checkAccess("tDeposit", DepositKey) Then Return Me.setResponseAccessDenied()

            d.AddParameter("@DepositKey", DepositKey)
            d.AddParameter("@DepositID", Me.parms("DepositID"))
            d.AddParameter("@DepositDate", Me.parms("DepositDate"))
            d.ExecNonQuery("sptDepositUpdate")
            ' A negative procedure return value is reported through appendError with its number as
            ' text and the tag "row".
            If d.ReturnValue < 0 Then Me.appendError(d.ReturnValue.ToString, "row")

            Return Me.setResponse()

        End Function

    End Class
End Namespace
