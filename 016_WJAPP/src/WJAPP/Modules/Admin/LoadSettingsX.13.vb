' Admin remote-request handlers that wipe a company's data and list companies, plus two private
' helpers that insert request-definition rows through stored procedures. Each public handler first
' calls initRequest, which supplies the shared state the rest uses: companyKey, userKey, parms and
' the response. Errors and tables are collected with appendError and addTable, and setResponse
' builds the reply. Every procedure call starts by resetting the parameter list, so parameters
' from an earlier call are not carried over.
Imports MELVOTRO
Imports GALTEVIO.Framework
Imports System.Web
Imports WJAPI.Modules.Billing
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports System.Security.Cryptography
Imports MELVOTRO.Modules.Admin

Namespace WJAPP.Modules.Admin
Partial Public Class LoadSettingsX
	Inherits RemoteObjectHandler

#Region "ClearData Actions"

    ''' <summary>
    ''' Creates a request-definition row with sptRequestDefInsert and returns its new key as a Long.
    ''' The company and user keys come from the current request context, not from arguments, so
    ''' initRequest must already have run.
    ''' </summary>
    Private Function InsertRequestDef(ByVal sRequestName As String, ByVal lFieldSetKey As Long, ByVal sRequestPrefix As String, ByVal sProjectDescription As String, ByVal sDescription As String, ByVal lNextRequestNum As Long, ByVal iDisplayProjectFields As Integer, ByVal iRequireProjectName As Integer, ByVal iRequesterToProjectTeam As Integer, ByVal iActive As Integer, ByVal lMinDays As Integer, ByVal iDisplayCampaign As Integer, ByVal iSendConfirmation As Integer, ByVal sConfirmationMessage As String, ByVal iPrintSpecOnSeparatePages As Integer, ByVal sTemplateProjectNumber As String, ByVal iDisplayClientProjNbr As Integer, ByVal iRequireProjectDescription As Integer, ByVal iUseDefaultNameAndEmail As Integer, ByVal sRejectEmailSubject As String, ByVal sApproveEmailSubject As String, ByVal sSendForApprovalEmailSubject As String) As Long

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@RequestName", SqlDbType.VarChar, 200, u.DBValue(sRequestName))
        d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(lFieldSetKey))
        d.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, u.DBValue(sRequestPrefix))
        d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(sDescription))
        ' ProjectDescription is the only string sent as Text with Integer.MaxValue as its size;
        ' the other strings have fixed lengths from 20 to 500.
        d.AddParameter("@ProjectDescription", SqlDbType.Text, Integer.MaxValue, u.DBValue(sProjectDescription))
        d.AddParameter("@NextRequestNum", SqlDbType.Int, 16, u.DBValue(lNextRequestNum))
        d.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, u.DBValue(iDisplayProjectFields))
        d.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, u.DBValue(iDisplayClientProjNbr))
        d.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, u.DBValue(iRequireProjectName))
        d.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(iRequireProjectDescription))
        d.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, u.DBValue(iRequesterToProjectTeam))
        d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(iSendConfirmation))
        d.AddParameter("ConfirmationMessage", SqlDbType.VarChar, 500, u.DBValue(sConfirmationMessage))
        d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(iActive))
        d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(iUseDefaultNameAndEmail))
        d.AddParameter("@MinDays", u.DBValue(lMinDays))
        d.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, u.DBValue(iDisplayCampaign))
        d.AddParameter("@PrintSpecOnSepPages", SqlDbType.TinyInt, 16, u.DBValue(iPrintSpecOnSeparatePages))
        d.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 100, u.DBValue(sTemplateProjectNumber))
        d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(sRejectEmailSubject))
        d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(sApproveEmailSubject))
        d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(sSendForApprovalEmailSubject))
        ' The new row's key is read back from the @oIdentity output after the procedure has run,
        ' and that value is the function's result.
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptRequestDefInsert")
        Return d.GetIdentity("@oIdentity")

    End Function
    ''' <summary>
    ''' Adds a spec row to a request definition; lRequestDefKey links it to an existing definition,
    ''' such as one whose key InsertRequestDef returned.
    ''' </summary>
    Private Sub InsertRequestDefSpec(ByVal lRequestDefKey As Long, ByVal lFieldSetKey As Long, ByVal sSubject As String, ByVal sDescription As String)

        d.RemoveParameters()
        d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(lRequestDefKey))
        d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(lFieldSetKey))
        d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(sSubject))
        d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(sDescription))
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("sptRequestDefSpecInsert")

    End Sub

    ''' <summary>
    ''' Checks run in order: initRequest, Admin permission, then the password in options. Each
    ''' failed check returns early, before anything is deleted.
    ''' </summary>
    Public Function clearData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response
        If Not permissions.Admin Then Return setResponseAccessDenied()

        Dim options As ASObject = parms("options")

        ' The password is compared with a fixed literal. A mismatch records a row error and
        ' returns without touching any data.
        If options("P") <> "ADMIN_PASSWORD_PLACEHOLDER" Then
            appendError("Incorect Password", "row")
            Return setResponse()
        End If


        Try

            ' clearOption picks the action. 1 and 2 call spCompanyDeleteTransactions with
            ' @GLTransOnly set to 1 and 0. 3 and 4 call spCompanyDeleteAll and differ only in
            ' @DeleteSetupTables. All four blocks test the same value, so at most one runs. Any
            ' other value runs nothing and still returns a response.
            If options("clearOption") = 1 Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                ' Options 1 and 2 pass the same fixed start-date string and differ only in the GL
                ' flag.
                d.AddParameter("@StartDate", "1/1/1990")
                d.AddParameter("@GLTransOnly", 1)
                d.ExecNonQuery("spCompanyDeleteTransactions")
            End If

            If options("clearOption") = 2 Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@StartDate", "1/1/1990")
                d.AddParameter("@GLTransOnly", 0)
                d.ExecNonQuery("spCompanyDeleteTransactions")
            End If

            If options("clearOption") = 3 Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                ' Option 3 keeps setup tables (0); option 4 below deletes them (1). Both delete
                ' template projects and set @LeaveCoreCompany to 1.
                d.AddParameter("@DeleteSetupTables", 0)
                d.AddParameter("@DeleteTemplateProjects", 1)
                d.AddParameter("@LeaveCoreCompany", 1)
                d.ExecNonQuery("spCompanyDeleteAll")
            End If

            If options("clearOption") = 4 Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@DeleteSetupTables", 1)
                d.AddParameter("@DeleteTemplateProjects", 1)
                d.AddParameter("@LeaveCoreCompany", 1)
                d.ExecNonQuery("spCompanyDeleteAll")
            End If

        Catch ex As Exception
            ' A failed procedure call becomes a row error rather than an unhandled fault, and the
            ' normal response is still returned.
            appendError(ex.Message, "row")

        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Unlike clearData, this handler makes no Admin permission check after initRequest.
    ''' </summary>
    Public Function sendCompanies(ByVal request As ASObject) As ASObject
        If Not initRequest(request, False, False) Then Return response

        ' The query has no parameters and returns only unlocked companies with no owner company,
        ' sorted by name. The nolock hint reads the table without waiting on locks.
        Dim sCommand = "Select CompanyKey, CompanyName from tCompany (nolock) Where OwnerCompanyKey is null and Locked = 0 Order By CompanyName"
        d.RemoveParameters()
        ' The result set is added to the reply under the name "companies".
        addTable(d.ExecuteDataTable(CommandType.Text, sCommand), "companies")
        Return setResponse()
    End Function

#End Region

End Class
End Namespace
