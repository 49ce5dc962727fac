' Creates request definitions and their spec rows through stored procedures, and reads DataRow
' columns with a fallback value when the read fails. Both insert methods work inside a With block
' on the same object, calling RemoveParameters before adding their own parameters and then running
' the procedure. InsertRequestDef returns the identity read back after its insert, and
' InsertRequestDefSpec takes a request definition key as its first argument. GetField lets row
' reads degrade to an empty string or a Long zero.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Web.UI
Imports System.Web
Imports GALTEVIO
Imports System.Web.UI.WebControls

Namespace DataExchange

    Partial Class load_standard
        Inherits GALTEVIO.Framework.Page

        Private Function InsertRequestDef(
            ByVal sRequestName As String,
            ByVal lFieldSetKey As Long,
            ByVal sRequestPrefix As String,
            ByVal sProjectDescription As String,
            ByVal sDescription As String,
            ByVal lNextRequestNum As Long,
            ByVal iDisplayProjectFields As Integer,
            ByVal iRequireProjectName As Integer,
            ByVal iRequesterToProjectTeam As Integer,
            ByVal iActive As Integer,
            ByVal lMinDays As Integer,
            ByVal iDisplayCampaign As Integer,
            ByVal iSendConfirmation As Integer,
            ByVal sConfirmationMessage As String,
            ByVal iPrintSpecOnSeparatePages As Integer,
            ByVal sTemplateProjectNumber As String,
            ByVal iDisplayClientProjNbr As Integer,
            ByVal iRequireProjectDescription As Integer,
            ByVal iUseDefaultNameAndEmail As Integer,
            ByVal sRejectEmailSubject As String,
            ByVal sApproveEmailSubject As String,
            ByVal sSendForApprovalEmailSubject As String
        ) As Long

            With d

                ' The same With target is used by both insert methods, so the parameter list is
                ' reset here before this call adds its own parameters.
                .RemoveParameters(False)
                ' Every request definition is stamped with the page's company key and the current
                ' user's key, so a caller cannot insert one under another company or user.
                .AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
                .AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(s.UserKey), 0, 0)
                .AddParameter("@RequestName", SqlDbType.VarChar, 200, u.DBValue(sRequestName), 0, 0)
                .AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(lFieldSetKey), 0, 0)
                .AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, u.DBValue(sRequestPrefix), 0, 0)
                .AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(sDescription), 0, 0)
                ' The project description is sent as Text with Integer.MaxValue as its size, so
                ' unlike the VarChar fields it has no fixed length cap here.
                .AddParameter("@ProjectDescription", SqlDbType.Text, Integer.MaxValue, u.DBValue(sProjectDescription), 0, 0)
                .AddParameter("@NextRequestNum", SqlDbType.Int, 16, u.DBValue(lNextRequestNum), 0, 0)
                .AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, u.DBValue(iDisplayProjectFields), 0, 0)
                .AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, u.DBValue(iDisplayClientProjNbr), 0, 0)
                .AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, u.DBValue(iRequireProjectName), 0, 0)
                .AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(iRequireProjectDescription), 0, 0)
                .AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, u.DBValue(iRequesterToProjectTeam), 0, 0)
                .AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(iSendConfirmation), 0, 0)
                .AddParameter("ConfirmationMessage", SqlDbType.VarChar, 500, u.DBValue(sConfirmationMessage), 0, 0)
                .AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(iActive), 0, 0)
                .AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(iUseDefaultNameAndEmail), 0, 0)
                ' This overload receives only a name and value, with no explicit SqlDbType or
                ' size, unlike the parameters around it.
                .AddParameter("@MinDays", u.DBValue(lMinDays), 0, 0)
                .AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, u.DBValue(iDisplayCampaign), 0, 0)
                .AddParameter("@PrintSpecOnSepPages", SqlDbType.TinyInt, 16, u.DBValue(iPrintSpecOnSeparatePages), 0, 0)
                .AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 50, u.DBValue(sTemplateProjectNumber), 0, 0)

                .AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(sRejectEmailSubject), 0, 0)
                .AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(sApproveEmailSubject), 0, 0)
                .AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(sSendForApprovalEmailSubject), 0, 0)

                ' The identity parameter has to be registered before ExecNonQuery runs so that the
                ' procedure can fill it, and GetIdentity can read it back afterwards.
                .AddIdentity("@oIdentity")
                .ExecNonQuery("sptRequestDefInsert")
                Return .GetIdentity("@oIdentity")

            End With

        End Function

        ''' <summary>
        ''' Adds one spec row under an existing request definition key, with its own field set,
        ''' subject and description, and returns nothing to the caller.
        ''' </summary>
        Private Sub InsertRequestDefSpec(
            ByVal lRequestDefKey As Long,
            ByVal lFieldSetKey As Long,
            ByVal sSubject As String,
            ByVal sDescription As String
        )

            With d

                .RemoveParameters(False)
                .AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(lRequestDefKey), 0, 0)
                .AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(lFieldSetKey), 0, 0)
                .AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(sSubject), 0, 0)
                .AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(sDescription), 0, 0)
                .AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                .ExecNonQuery("sptRequestDefSpecInsert")

            End With

        End Sub
        ' --------------------------------------------------------------
        '   Safe way to retrieve a field. If error occurs, bIsString
        '   determines what type of variable is returned.
        ' --------------------------------------------------------------
        Function GetField(ByVal row As DataRow, ByVal Field As String, ByVal bIsString As Boolean) As Object

            Try
                ' The column name is upper-cased before the lookup, so a call with "requestName"
                ' reads the column "REQUESTNAME". A column that exists but holds DBNull raises no
                ' exception, so it comes back as DBNull.Value rather than as the fallback.
                GetField = row.Item(Field.ToUpper)
            Catch e As Exception

                ' Any exception lands here, including a missing column or a Nothing row. String
                ' callers get "" and all other callers get 0L, so the result can be converted to
                ' the caller's expected type without a null check.
                If bIsString = True Then
                    GetField = ""
                Else
                    GetField = 0L
                End If

            End Try

        End Function


    End Class

End Namespace
