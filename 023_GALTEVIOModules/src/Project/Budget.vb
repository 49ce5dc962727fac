' Gathers the cost and billing records tied to one project for a report and returns them as named
' tables. getDetails runs seven stored procedures in a row through the shared data object d, all
' with the same @ProjectKey. Each result becomes a response table only when it has rows.
Imports Microsoft.VisualBasic
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Project
Public Class Budget
    Inherits RemoteObjectHandler

    Public Sub New()
        MyBase.New()
    End Sub

#Region "get"
    ''' <summary>
    ''' initRequest must succeed before parms and d are used; if it fails, the response it built is
    ''' returned unchanged.
    ''' </summary>
    Function getDetails(ByVal request As ASObject) As ASObject

        ' Build a list of labor records used
        Dim lProjectKey As Long

        ' initialize the class adding userKey and companyKey from the request
        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' The 0L argument is the fallback used when projectKey is blank, so a missing key still
        ' runs every query with 0.
        lProjectKey = OverrideBlank(parms("projectKey"), 0L, "")

        ' d is reused for every query, so parameters are cleared each time; otherwise @ProjectKey
        ' would be added again on top of the previous call's copy.
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        dt = d.ExecuteDataTable("spRptDDLabor")
        ' Empty results are skipped, so the client may receive only some of the seven table names.
        If d.Populated Then
            addTable(dt, "labor", "")
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        dt = d.ExecuteDataTable("spRptDDExpReports")
        If d.Populated Then
            addTable(dt, "expenseReport", "")
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        dt = d.ExecuteDataTable("spRptDDMiscExp")
        If d.Populated Then
            addTable(dt, "miscCost", "")
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        dt = d.ExecuteDataTable("spRptDDPO")
        If d.Populated Then
            addTable(dt, "po", "")
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        dt = d.ExecuteDataTable("spRptDDVoucher")
        If d.Populated Then
            addTable(dt, "vendorInvoice", "")
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        dt = d.ExecuteDataTable("spRptDDClientInvoice")
        If d.Populated Then
            addTable(dt, "clientInvoice", "")
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        dt = d.ExecuteDataTable("spRptDDJournalEntry")
        If d.Populated Then
            addTable(dt, "journalEntry", "")
        End If


        ' setEndTime is called just before the response is returned.
        setEndTime()

        Return response
    End Function
#End Region


End Class
End Namespace
