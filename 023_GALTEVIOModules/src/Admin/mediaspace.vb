' Maps media print spaces onto stored procedures for a GridEntryBase grid. The constructor sets
' the table, primary key, ID and display field names the base class works with. The overrides call
' sptMediaSpaceDelete, sptMediaSpaceGet and sptMediaSpaceUpdate, and each reads the procedure's
' return value to tell success from failure. Each method calls RemoveParameters before adding its
' own parameters, so values left from an earlier call are not sent again.
Option Explicit On
Option Strict On

Imports GALTEVIO.Framework
Imports System.Data
Imports System.Data.SqlDbtype
Imports System.Web
Imports com.TheSilentGroup

Namespace Admin
Public Class MediaSpace
    Inherits GridEntryBase

    Public Sub New()
        MyBase.New()
        tableName = "tMediaSpace"
        primaryKeyField = "MediaSpaceKey"
        idField = "SpaceID"
        dataItemParm = "SpaceName"
    End Sub

#Region "Data Entry"
    ''' <summary>
    ''' Any negative return value counts as a failed delete, and zero or positive counts as success.
    ''' The key goes with the error so the failing row can be identified.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@MediaSpaceKey", key)

        d.ExecNonQuery("sptMediaSpaceDelete")

        If d.ReturnValue < 0 Then
            appendError("This Media Print Space could not be deleted.", "delete", CStr(key))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only the key reaches sptMediaSpaceGet, and the id argument is not used. With the default of
    ''' 0, the key is passed through unchanged.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As System.Data.DataTable
        d.RemoveParameters()

        d.AddParameter("@MediaSpaceKey", key)

        Return d.ExecuteDataTable("sptMediaSpaceGet")
    End Function

    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet

    End Function

    ''' <summary>
    ''' Returns the key from sptMediaSpaceUpdate, or a negative code. Any exception is reported as a
    ''' row error and gives -1, the same number the procedure uses for a duplicate.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As Fluorine.ASObject) As Long
        Try
            d.RemoveParameters()
            d.AddParameter("@MediaSpaceKey", u.OverrideBlank(dataItem.Item("MediaSpaceKey"), 0L))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@SpaceID", u.DBValue(dataItem.Item("SpaceID")))
            d.AddParameter("@SpaceName", u.DBValue(dataItem.Item("SpaceName")))
            d.AddParameter("@SpaceShortName", u.DBValue(dataItem.Item("SpaceShortName")))
            d.AddParameter("@Description", u.DBValue(dataItem.Item("Description")))
            d.AddParameter("@MediaUnitTypeKey", u.DBValue(dataItem.Item("MediaUnitTypeKey")))
            d.AddParameter("@Qty1", u.OverrideBlank(dataItem.Item("Qty1"), 0.0R, "", 2))
            d.AddParameter("@Qty2", u.OverrideBlank(dataItem.Item("Qty2"), 0.0R, "", 2))
            d.AddParameter("@Active", u.DBValue(dataItem.Item("Active")))
            d.AddParameter("@ItemKey", u.DBValue(dataItem.Item("ItemKey")))
            d.AddParameter("@POKind", u.DBValue(dataItem.Item("POKind")))

            d.ExecNonQuery("sptMediaSpaceUpdate")

            Dim retVal As Long
            retVal = d.ReturnValue

            If retVal < 0 Then
                ' Only -1 gets a message. Other negative codes add no error and still go on to the
                ' assignment and the return below.
                Select Case retVal
                    Case -1
                        appendError("A duplicate Media Print Space is preventing this record from being saved.", "row")
                End Select
            End If

            ' The return value is stored in data under the MediaSpaceKey name, so a newly inserted
            ' row's key is available to callers after the save.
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
