' Maps standard media comments onto the sptMediaStdComment delete, get and update procedures for a
' GridEntryBase grid. The constructor names the table and the key, ID and display fields. Each
' method sets its parameters and then judges the outcome by the procedure's return value, where a
' negative number means failure.
Option Explicit On
Option Strict On

Imports GALTEVIO.Framework
Imports System.Data
Imports System.Data.SqlDbtype
Imports System.Web
Imports com.TheSilentGroup

Namespace Admin
Public Class MediaStdComment
    Inherits GridEntryBase

    Public Sub New()
        MyBase.New()
        tableName = "tMediaStdComment"
        primaryKeyField = "MediaStdCommentKey"
        idField = "CommentID"
        dataItemParm = "Comment"
    End Sub

#Region "Data Entry"
    ''' <summary>
    ''' Returns False and records an error tied to the key whenever the return value is below zero.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@MediaStdCommentKey", key)

        d.ExecNonQuery("sptMediaStdCommentDelete")

        If d.ReturnValue < 0 Then
            appendError("This Media Std Comment could not be deleted.", "delete", CStr(key))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The id argument is ignored, so rows are selected by key alone.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As System.Data.DataTable
        d.RemoveParameters()

        d.AddParameter("@MediaStdCommentKey", key)

        Return d.ExecuteDataTable("sptMediaStdCommentGet")
    End Function

    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet

    End Function

    ''' <summary>
    ''' Returns the saved row's key, or a negative code. An exception is reported as a row error and
    ''' returns -1.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As Fluorine.ASObject) As Long
        Try
            d.RemoveParameters()
            d.AddParameter("@MediaStdCommentKey", u.OverrideBlank(dataItem.Item("MediaStdCommentKey"), 0L))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@POKind", u.OverrideBlank(dataItem.Item("POKind"), 0L))
            d.AddParameter("@CommentID", u.DBValue(dataItem.Item("CommentID")))
            d.AddParameter("@Comment", u.DBValue(dataItem.Item("Comment")))
            ' Active falls back to 1L here, while the key and POKind fall back to 0L.
            d.AddParameter("@Active", u.OverrideBlank(dataItem.Item("Active"), 1L))

            d.ExecNonQuery("sptMediaStdCommentUpdate")

            Dim retVal As Long
            retVal = d.ReturnValue

            If retVal < 0 Then
                ' Only the duplicate code -1 has a message. Any other negative value still reaches
                ' the assignment and is returned.
                Select Case retVal
                    Case -1
                        appendError("A duplicate Media Std Comment is preventing this record from being saved.", "row")
                End Select
            End If

            ' The returned key is copied into data under MediaStdCommentKey for callers that read
            ' it after the save.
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
