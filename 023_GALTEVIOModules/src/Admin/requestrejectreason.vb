' Maps request reject reasons onto stored procedures for a GridEntryBase grid. The constructor
' uses ReasonName as both the ID field and the display field. Deleting and saving go through
' sptRequestRejectReasonDelete and sptRequestRejectReasonUpdate, and each judges the result by the
' procedure's return value.
Option Explicit On
Option Strict On

Imports GALTEVIO.Framework
Imports System.Data
Imports System.Data.SqlDbtype
Imports System.Web
Imports com.TheSilentGroup

Namespace Admin
Public Class RequestRejectReason
    Inherits GridEntryBase

    Public Sub New()
        MyBase.New()
        tableName = "tRequestRejectReason"
        primaryKeyField = "RequestRejectReasonKey"
        idField = "ReasonName"
        dataItemParm = "ReasonName"
    End Sub

#Region "Data Entry"
    ''' <summary>
    ''' A negative return value means the reason was not deleted. The error carries the key, and the
    ''' method returns False.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@RequestRejectReasonKey", key)

        d.ExecNonQuery("sptRequestRejectReasonDelete")

        If d.ReturnValue < 0 Then
            appendError("This reason could not be deleted.", "delete", CStr(key))
            Return False
        End If

        Return True
    End Function

    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As System.Data.DataTable

    End Function

    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet

    End Function

    ''' <summary>
    ''' Returns the saved key, or a negative code. Exceptions become a row error and return -1.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As Fluorine.ASObject) As Long
        Try
            d.RemoveParameters()
            d.AddParameter("@RequestRejectReasonKey", u.OverrideBlank(dataItem.Item("RequestRejectReasonKey"), 0L))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ReasonName", u.DBValue(dataItem.Item("ReasonName")))
            d.AddParameter("@Description", u.DBValue(dataItem.Item("Description")))
            ' Active falls back to 0L here, so a blank value is saved as inactive.
            d.AddParameter("@Active", u.OverrideBlank(dataItem.Item("Active"), 0L))

            d.ExecNonQuery("sptRequestRejectReasonUpdate")

            Dim retVal As Long
            retVal = d.ReturnValue

            ' A negative return code means the save failed; it is reported and not stored as the key.
            If retVal < 0 Then
                ' Every negative code gets the same generic message and goes straight back to the
                ' caller. Unlike the other grids here, data is left untouched on failure.
                appendError("This reason could not be saved.", "row")
                Return retVal
            End If

            ' This is reached only for a zero or positive return, and that value is stored as the
            ' row's key.
            data(primaryKeyField) = retVal

            Return retVal

        Catch ex As Exception
            appendError(ex.Message, "row")
            Return -1
        End Try
    End Function

#End Region
End Class
End Namespace
