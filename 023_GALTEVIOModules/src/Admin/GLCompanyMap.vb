' Maintains mappings from a source GL company to a target GL company. Each mapping carries due-to
' and due-from account keys for AP, AR and journal entries. getList first checks the request
' through initRequest and then returns all of the company's mappings under the name "table".
' updateData and deleteData save or remove one mapping through stored procedures and report
' problems through appendError.
Imports System.Data.SqlClient

Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Modules.Admin

Namespace Admin
Public Class GLCompanyMap
    Inherits GridEntryBase


    Sub New()
        tableName = "tGLCompanyMap"
        primaryKeyField = "GLCompanyMapKey"
    End Sub


    Public Function getList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As ASObject
        'Verify we have the information we need
        If initRequest(request, True, False) = False Then
            Return response
        End If

        Try

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            dt = d.ExecuteDataTable("sptGLCompanyMapGetList")
            ' A table is added only when the query populated one, so an empty result leaves
            ' "table" out of the response.
            If d.Populated = True Then
                addTable(dt, "table")
            End If

        Catch ex As Exception
            Me.appendError(ex.Message)
        End Try

        Return Me.setResponse()

    End Function

    Public Overrides Function updateData(ByVal dataItem As com.TheSilentGroup.Fluorine.ASObject) As Long

        ' key starts at 0, so an exception before ReturnValue is read makes the method return 0.
        Dim key As Long = 0
        Try
            d.RemoveParameters(False)
            ' A blank mapping key is replaced with 0.
            d.AddParameter("@GLCompanyMapKey", u.OverrideBlank(dataItem("GLCompanyMapKey"), 0, ""))
            d.AddParameter("@SourceGLCompanyKey", dataItem("SourceGLCompanyKey"))
            d.AddParameter("@TargetGLCompanyKey", dataItem("TargetGLCompanyKey"))
            d.AddParameter("@APDueToAccountKey", dataItem("APDueToAccountKey"))
            d.AddParameter("@APDueFromAccountKey", dataItem("APDueFromAccountKey"))
            d.AddParameter("@ARDueToAccountKey", dataItem("ARDueToAccountKey"))
            d.AddParameter("@ARDueFromAccountKey", dataItem("ARDueFromAccountKey"))
            d.AddParameter("@JEDueToAccountKey", dataItem("JEDueToAccountKey"))
            d.AddParameter("@JEDueFromAccountKey", dataItem("JEDueFromAccountKey"))
            d.AddParameter("@OverrideDuplicateCheck", 1)
            d.ExecNonQuery("sptGLCompanyMapUpdate")

            key = d.ReturnValue

            ' Positive values are successes with no message. Only -1 and -2 add errors; any other
            ' value, such as 0 or -3, is returned without a message.
            Select Case key
                Case Is > 0
                Case -2
                    Me.appendError("The Source and Target Compaines may not be the same")
                Case -1
                    Me.appendError("This Source/Target mapping already exists")
            End Select

            ' The key is stored back even when it is an error code.
            data(primaryKeyField) = key
        Catch ex As Exception
            appendError(ex.Message)
        End Try

        Return key

    End Function


    ''' <summary>
    ''' Exceptions are caught here and turned into an error plus False. The error is tagged with
    ''' "delete" and the key.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        Try
            d.RemoveParameters(False)
            d.AddParameter("@GLCompanyMapKey", key)
            d.ExecNonQuery("sptGLCompanyMapDelete")
            If d.ReturnValue < 0 Then
                Me.appendError("This GL Company Mapping could not be deleted.", "delete", key)
                Return False
            End If
        Catch ex As Exception
            Me.appendError(ex.Message)
            Return False
        End Try

        Return True
    End Function

End Class

End Namespace
