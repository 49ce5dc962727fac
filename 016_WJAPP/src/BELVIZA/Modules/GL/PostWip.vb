' Serves a remote client's WIP posting screen: listing WIP posting batches for a GL company,
' drilling into a batch's transactions and a transaction's detail rows, and posting or unposting
' WIP through stored procedures. Each public method first calls initRequest and returns the
' existing response if that fails; loadModule, postWIP and unpostWIP also require the gl_postwip
' right. Every method clears the DB parameters before adding its own, runs one procedure, and
' places result tables or values into data before returning setResponse. Negative return codes
' from the posting procedures are passed to the client as code strings through appendError.
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Shared
Imports MELVOTRO.TR.Shared
Imports u = GALTEVIO.Framework.Utilities
Imports f = MELVOTRO.SharedFunc
Namespace WJAPP.Modules.GL
Public Class PostWip
Inherits RemoteObjectHandler
    ''' <summary>
    ''' Builds the initial screen. Package setup runs only when loaded("loaded") is false. The GL
    ''' company comes from the search values unless InitGLCompany is 1, in which case the first
    ''' company from sptGLCompanyGetList replaces them. The batch list is then loaded for that
    ''' company, and its fields are echoed back.
    ''' </summary>
    Public Overloads Function loadModule(request As ASObject) As ASObject
        If Not MyBase.initRequest(request, True, False) Then Return response
        If Not hasRight("gl_postwip", True) Then Return MyBase.setResponseAccessDenied()
        Dim search As ASObject = parms("search")
        Dim initGLCompany As String = u.OverrideBlank(parms("InitGLCompany"))
        ' A blank key becomes 0, and that 0 is still sent as @GLCompanyKey to the batch list
        ' procedure.
        Dim GLCompanyKey As Long = u.OverrideBlank(search("GLCompanyKey"), 0, "")
        Dim GLCompanyName As String = u.OverrideBlank(search("GLCompanyName"), "Is Blank")
        Dim GLCompanyID As String = u.OverrideBlank(search("GLCompanyID"), "")
        Dim CurrencyID As String = u.OverrideBlank(search("GLCCurrencyID"), "")

        Dim security As String = ""
        Dim sessionVars As String = "adminUserSettings,prjMiscExpense,billinguseexpenses,billingusetimesheet,purch_editvoucher"
        Dim preferenceColumns As String = "UseGLCompany,RequireGLCompany,CompanyKey,MultiCurrency,CurrencyID"
        If Not loaded("loaded") Then
            MyBase.packageSetup(data, security, sessionVars, preferenceColumns, "postWIP", "")
        End If
        ' initGLCompany is a String compared to the number 1, so VB converts it before comparing.
        ' The search values are kept if DB.Populated is false.
        If initGLCompany = 1 Then
            DB.RemoveParameters(False)
            DB.AddParameter("@CompanyKey", companyKey, 0, 0)
            DB.AddParameter("@UserKey", userKey, 0, 0)
            Dim myDT As DataTable = DB.ExecuteDataTable(CommandType.StoredProcedure, "sptGLCompanyGetList")
            If DB.Populated Then
                ' Only the first row of the user's company list is used. Its null columns fall
                ' back to the same defaults as blank search fields.
                Dim myDR As DataRow = myDT.Rows(0)
                If myDR IsNot Nothing Then
                    GLCompanyKey = u.OverrideNull(myDR("GLCompanyKey"), 0)
                    GLCompanyName = u.OverrideNull(myDR("GLCompanyName"), "Is Blank")
                    GLCompanyID = u.OverrideNull(myDR("GLCompanyID"), "")
                    CurrencyID = u.OverrideNull(myDR("CurrencyID"), "")
                End If
            End If
        End If

        ' Clearing here keeps the parameters of the company list call from carrying over into
        ' sptWIPPostingGetList.
        DB.RemoveParameters(False)
        DB.AddParameter("@CompanyKey", companyKey, 0, 0)
        DB.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
        DB.AddParameter("@UserKey", userKey, 0, 0)
        MyBase.addTable(DB.ExecuteDataTable("sptWIPPostingGetList"), "wipbatches", "")

        ' Sending these back tells the client which company the wipbatches table belongs to,
        ' including a defaulted or replaced company.
        data("GLCompanyKey") = GLCompanyKey
        data("GLCompanyID") = GLCompanyID
        data("GLCompanyName") = GLCompanyName
        data("GLCCurrencyID") = CurrencyID

        Return setResponse()
    End Function
    ''' <summary>
    ''' Reruns the same batch query as loadModule for the search's GL company, with no package setup
    ''' and no company defaulting.
    ''' </summary>
    Public Overloads Function loadWIPBatches(request As ASObject) As ASObject
        If Not MyBase.initRequest(request, True, False) Then Return response
        Dim search As ASObject = parms("search")
        Dim GLCompanyKey As Long = u.OverrideBlank(search("GLCompanyKey"), 0, "")

        DB.RemoveParameters(False)
        DB.AddParameter("@CompanyKey", companyKey, 0, 0)
        DB.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
        DB.AddParameter("@UserKey", userKey, 0, 0)
        MyBase.addTable(DB.ExecuteDataTable("sptWIPPostingGetList"), "wipbatches", "")

        Return setResponse()
    End Function
    Public Overloads Function loadWIPDetails(request As ASObject) As ASObject
        If Not MyBase.initRequest(request, True, False) Then Return response

        ' A missing key becomes 0.
        Dim WIPPostingKey As Long = u.OverrideBlank(parms("WIPPostingKey"), 0, "")
        DB.RemoveParameters(False)
        ' Entity "WIP" with the posting key and the ACCRUAL basis selects the transactions
        ' recorded against that posting batch.
        DB.AddParameter("@Entity", "WIP", 0, 0)
        DB.AddParameter("@EntityKey", WIPPostingKey, 0, 0)
        DB.AddParameter("@Basis", "ACCRUAL", 0, 0)
        MyBase.addTable(DB.ExecuteDataTable("sptTransactionGetPUList"), "wipdetails", "")

        Return setResponse()
    End Function
    Public Function loadWIPTranDetails(request As ASObject) As ASObject
        If Not MyBase.initRequest(request, True, False) Then Return response

        ' Returns the detail rows of one transaction, with Entity fixed to "ALL".
        Dim TransactionKey As Long = u.OverrideBlank(parms("TransactionKey"), 0, "")
        DB.RemoveParameters(False)
        DB.AddParameter("@TransactionKey", TransactionKey, 0, 0)
        DB.AddParameter("@Entity", "ALL", 0, 0)
        MyBase.addTable(DB.ExecuteDataTable("sptWIPPostingDetailGetTransactionList"), "wiptrandetails", "")

        Return setResponse()
    End Function
    ''' <summary>
    ''' Runs spGLPostWIP and reads its return value. A positive value is the new posting key, and it
    ''' is logged and returned. A negative value becomes an error code. Zero does neither.
    ''' </summary>
    Public Overloads Function postWIP(request As ASObject) As ASObject
        If Not MyBase.initRequest(request, True, False) Then Return response

        If Not hasRight("gl_postwip", True) Then Return MyBase.setResponseAccessDenied()
        Dim GLCompanyKey As Long
        Dim GLCompanyID As String

        Dim options = parms("options")
        ' These formatted dates are used only in the log text. The procedure receives the raw
        ' option values.
        Dim PostingDate As String = u.FormatDate(options("PostingDate"), -1, 0)
        Dim ThroughDate As String = u.FormatDate(options("ThroughDate"), -1, 0)
        Dim Comment As String = u.OverrideBlank(options("Comment"), "")
        Dim HeaderGLCompanyKey As Long = u.OverrideBlank(options("GLCompanyKey"), 0, "")
        Dim OpeningTransaction As Long = u.OverrideBlank(options("OpeningTransaction"), 0, "")
        ' A blank exchange rate defaults to 1.
        Dim GLCExchangeRate As Double = u.OverrideBlank(options("GLCExchangeRate"), 1, "", 6)

        ' The timeout is set before the call so that it applies to spGLPostWIP.
        DB.CommandTimeOut = 2400
        DB.RemoveParameters(False)
        DB.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        DB.AddParameter("@PostingDate", SqlDbType.DateTime, options("PostingDate"))
        DB.AddParameter("@ThroughDate", SqlDbType.DateTime, options("ThroughDate"))
        DB.AddParameter("@Comment", SqlDbType.VarChar, 300, Comment, 0, 0)
        DB.AddParameter("@HeaderGLCompanyKey", SqlDbType.Int, HeaderGLCompanyKey)
        DB.AddParameter("@UserKey", userKey, 0, 0)
        DB.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, OpeningTransaction, 0, 0)
        DB.AddParameter("@GLCExchangeRate", GLCExchangeRate, 0, 0)
        DB.AddParameter("@PrePost", SqlDbType.Int, 0)
        ' This output parameter is read back only when the return code is -6.
        DB.AddParameter("@oErrICTGLCompanyKey", SqlDbType.Int, ParameterDirection.Output)
        DB.ExecNonQuery("spGLPostWIP")

        ' The client receives the bare code string (for example "-4") and turns it into its own
        ' message. A negative value outside the listed cases adds no error.
        If (DB.ReturnValue < 0) Then
            Select Case DB.ReturnValue
                Case -99
                    appendError("-99", "row", "", "")
                Case -7
                    appendError("-7", "row", "", "")
                Case -6
                    ' For -6, a company key above 0 reported through @oErrICTGLCompanyKey is
                    ' looked up by name.
                    GLCompanyKey = u.OverrideNull(DB.GetParameterValue("@oErrICTGLCompanyKey"), 0)
                    If GLCompanyKey > 0 Then
                        GLCompanyID = f.GetGLCompanyName(GLCompanyKey)
                    End If

                    appendError("-6", "row", "", "")
                Case -5
                    appendError("-5", "row", "", "")
                Case -4
                    appendError("-4", "row", "", "")
                Case -3
                    appendError("-3", "row", "", "")
                Case -2
                    appendError("-2", "row", "", "")
                Case -1
                    appendError("-1", "row", "", "")
            End Select
        End If

        ' For example, a return of 42 logs event key 42 with the text "WIP Posting: <date> -
        ' <comment> was posted" and sets data("WIPPostingKey") to 42.
        If (DB.ReturnValue > 0) Then
            f.LogEvent(userKey, "WIP Posting", DB.ReturnValue, "Posted", 0, "WIP Posting: " & PostingDate & " - " & Comment & " was posted", PostingDate, "", 0)
            data("WIPPostingKey") = DB.ReturnValue
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Only the posting key and the user go to spGLUnPostWIP. The dates and comment from the wip
    ''' record serve only for the log entry.
    ''' </summary>
    Public Overloads Function unpostWIP(request As ASObject) As ASObject
        If Not MyBase.initRequest(request, True, False) Then Return response

        If Not hasRight("gl_postwip", True) Then Return MyBase.setResponseAccessDenied()
        DB.CommandTimeOut = 2400
        Dim wip = parms("wip")
        Dim WIPPostingKey As Long = u.OverrideBlank(wip("WIPPostingKey"), 0, "")
        Dim PostingDate As String = u.FormatDate(wip("PostingDate"), -1, 0)
        Dim ThroughDate As String = u.FormatDate(wip("ThroughDate"), -1, 0)
        Dim Comment As String = u.OverrideBlank(wip("Comment"), "")

        DB.RemoveParameters(False)
        DB.AddParameter("@WIPPostingKey", SqlDbType.Int, WIPPostingKey)
        DB.AddParameter("@UserKey", SqlDbType.Int, userKey)
        DB.ExecNonQuery("spGLUnPostWIP")

        If (DB.ReturnValue < 0) Then
            Select Case DB.ReturnValue
                Case -99
                    appendError("-99", "row", "", "")
                Case -3
                    appendError("-3", "row", "", "")
                Case -2
                    appendError("-2", "row", "", "")
                Case -1
                    appendError("-1", "row", "", "")
                ' Any other negative code gets a generic message instead of a code string.
                Case Else
                    appendError("There was a problem removing the posted transactions", "row", "", "")
            End Select
        End If

        ' Unlike postWIP, a return of 0 also counts as success here. The event is logged under the
        ' requested WIPPostingKey, not under the return value.
        If (DB.ReturnValue >= 0) Then
            f.LogEvent(userKey, "WIP Unposting", WIPPostingKey, "Unposted", 0, "WIP Posting: " & PostingDate & " - " & Comment & " was unposted", PostingDate, "", 0)
        End If

        Return setResponse()
    End Function
End Class
End Namespace
