' Handles admin GL requests: it loads GL accounts along with the currency lookup and account-user
' assignments, saves one or several GL accounts, and saves or deletes company mapping lines.
' Public entry points first call initRequest, then checkAccess, then fill data and finish with
' setResponse. updateGLAccounts sends a non-empty updatedGLAccounts array to
' updateMultipleGLAccounts and otherwise saves the single glaccount object. Every query first
' clears the shared parameter list with RemoveParameters. Results are passed back through the
' shared data and response objects.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Namespace WJAPP.Modules.Admin
Partial Public Class GL

    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Saves one company mapping row through sptGLCompanyMapUpdate and returns its key. A blank key
    ''' is sent as 0, and a positive return value replaces it: key 0 with a return of 57 yields 57,
    ''' while a non-positive return leaves the passed key unchanged.
    ''' </summary>
    Private Function updateGLCompanyMappingLine(ByVal item As ASObject) As Long

        Dim key As Long = u.OverrideBlank(item.Item("GLCompanyMapKey"), 0, "")

        ' Clears parameters left over from the previous call on the shared object so they are not
        ' sent to this procedure.
        Me.d.RemoveParameters(False)
        Me.d.AddParameter("@GLCompanyMapKey", key)
        Me.d.AddParameter("@SourceGLCompanyKey", item.Item("SourceGLCompanyKey"))
        Me.d.AddParameter("@TargetGLCompanyKey", item.Item("TargetGLCompanyKey"))
        Me.d.AddParameter("@APDueToAccountKey", item.Item("APDueToAccountKey"))
        Me.d.AddParameter("@APDueFromAccountKey", item.Item("APDueFromAccountKey"))
        Me.d.AddParameter("@ARDueToAccountKey", item.Item("ARDueToAccountKey"))
        Me.d.AddParameter("@ARDueFromAccountKey", item.Item("ARDueFromAccountKey"))
        Me.d.AddParameter("@JEDueToAccountKey", item.Item("JEDueToAccountKey"))
        Me.d.AddParameter("@JEDueFromAccountKey", item.Item("JEDueFromAccountKey"))
        ' Always passes 1, so every save from here asks the procedure to skip its duplicate check.
        Me.d.AddParameter("@OverrideDuplicateCheck", 1)
        Me.d.ExecNonQuery("sptGLCompanyMapUpdate")

        If Me.d.ReturnValue > 0 Then

            key = Me.d.ReturnValue

        End If

        Return key

    End Function

    ''' <summary>
    ''' Deletes a mapping row by key; a blank GLCompanyMapKey is sent as 0.
    ''' </summary>
    Private Sub deleteGLCompanyMappingLine(ByVal item As ASObject)

        Dim key As Long = u.OverrideBlank(item.Item("GLCompanyMapKey"), 0, "")

        Me.d.RemoveParameters(False)
        Me.d.AddParameter("@GLCompanyMapKey", key)
        Me.d.ExecNonQuery("sptGLCompanyMapDelete")

    End Sub

    ''' <summary>
    ''' Returns a suffix describing the change, with blanks treated as 0. Only an old value greater
    ''' than the new one gives " was UnChecked", so equal values such as 1 and 1 also give " was
    ''' Checked".
    ''' </summary>
    Private Function formatCheckBoxMessage(ByRef oldVal As Integer, ByRef newVal As Integer) As String
        If u.OverrideBlank(oldVal, 0, "") > u.OverrideBlank(newVal, 0, "") Then
            Return " was UnChecked"
        Else
            Return " was Checked"
        End If
    End Function


    Public Function loadGLAccounts(ByVal request As ASObject) As ASObject

        ' When initRequest fails, the response is returned as it stands and nothing is loaded.
        If Not initRequest(request) Then Return Me.response

        If Not checkAccess("", 0, "adminsetup_GLSettings") Then Return setResponseAccessDenied()
        packageSetup(data, "", "adminUserSettings", "RestrictToGLCompany,UseGLCompany,ShowInactiveInCriteria,MultiCurrency,ShowICTSetup,Customizations", "glaccountSetup")

        'tGLAccount
        Try

            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@CompanyKey", Me.companyKey)
            ' ActiveOnly 0 makes the list include inactive accounts as well.
            Me.d.AddParameter("@ActiveOnly", 0)
            Me.dt = Me.d.ExecuteDataTable("sptGLAccountGetListTX")
            ' glAccounts is added only when the list came back populated; otherwise the key is
            ' absent from data.
            If Me.d.Populated Then

                ' Each non-empty card field is decrypted. Card numbers go through maskCCData with
                ' 4 and ManualCCV, CardPoolID and SenderID with 0, while CreditCardLogin,
                ' CreditCardPassword and VCardUserID are stored back decrypted without masking.
                For Each row As Object In Me.dt.Rows
                    If u.OverrideNull(row("CreditCardNumber")).Length > 0 Then
                        row("CreditCardNumber") = u.maskCCData(u.Decrypt(u.OverrideNull(row("CreditCardNumber")), True), 4)
                    End If
                    If u.OverrideNull(row("CreditCardLogin")).Length > 0 Then
                        row("CreditCardLogin") = u.Decrypt(u.OverrideNull(row("CreditCardLogin")), True)
                    End If
                    If u.OverrideNull(row("CreditCardPassword")).Length > 0 Then
                        row("CreditCardPassword") = u.Decrypt(u.OverrideNull(row("CreditCardPassword")), True)
                    End If
                    If u.OverrideNull(row("ManualCCNumber")).Length > 0 Then
                        row("ManualCCNumber") = u.maskCCData(u.Decrypt(u.OverrideNull(row("ManualCCNumber")), True), 4)
                    End If
                    If u.OverrideNull(row("ManualCCV")).Length > 0 Then
                        row("ManualCCV") = u.maskCCData(u.Decrypt(u.OverrideNull(row("ManualCCV")), True), 0)
                    End If
                    If u.OverrideNull(row("CardPoolID")).Length > 0 Then
                        row("CardPoolID") = u.maskCCData(u.Decrypt(u.OverrideNull(row("CardPoolID")), True), 0)
                    End If
                    If u.OverrideNull(row("SenderID")).Length > 0 Then
                        row("SenderID") = u.maskCCData(u.Decrypt(u.OverrideNull(row("SenderID")), True), 0)
                    End If
                    If u.OverrideNull(row("VCardUserID")).Length > 0 Then
                        row("VCardUserID") = u.Decrypt(u.OverrideNull(row("VCardUserID")), True)
                    End If
                Next

                data.Add("glAccounts", Me.dt)

            End If

        Catch ex As Exception

            ' A failure while loading or decrypting is recorded with appendError and the method
            ' goes on, so the response can hold the currency and user lists without glAccounts.
            appendError(ex.Message, "row", "", "")

        End Try

        'Get the tCurrency Load list
        Me.d.RemoveParameters(False)
        ' Requests the tCurrency list from spInitLoad, with a null CheckTime, for the current
        ' company and user.
        Me.d.AddParameter("@List", "tCurrency")
        Me.d.AddParameter("@CheckTime", DBNull.Value)
        Me.d.AddParameter("@CompanyKey", Me.companyKey)
        Me.d.AddParameter("@UserKey", Me.userKey)
        Me.dt = Me.d.ExecuteDataTable("spInitLoad")
        data("tCurrency") = WJAPP.Framework.LookupUtils.packageLookupList(Me.dt, "Description", "CurrencyID", "CurrencyID", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank")

        'GLAccountUser
        Dim strCmd As String
        ' Lists account-user assignments for accounts of the current company. UserName joins first
        ' name, a space and last name, with a missing part becoming empty, so a null LastName
        ' leaves the first name followed by a space.
        strCmd = "select glau.* " &
                " ,isnull(u.FirstName + ' ', '') + isnull(u.LastName, '') as UserName" &
                 " from   tGLAccountUser glau (nolock)" &
                 " inner  join tUser u (nolock) on glau.UserKey = u.UserKey" &
                 " inner  join tGLAccount gla (nolock) on glau.GLAccountKey = gla.GLAccountKey" &
                 " where  gla.CompanyKey = " & Me.companyKey
        ' Clears parameters first, because this text command takes none.
        d.RemoveParameters(False)
        Dim accountUsers As DataTable = d.ExecuteDataTable(CommandType.Text, strCmd)
        data.Add("accountUsers", accountUsers)

        Return Me.setResponse()

    End Function 'loadGLAccounts

    Public Function updateGLAccounts(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response
        Dim updatedGLAccounts As System.Array = parms("updatedGLAccounts")
        Dim FrameWorkFunctions As New GALTEVIO.Framework.Functions
        Dim ObjSess As New GALTEVIO.Framework.DBSession
        Dim GLAccount As ASObject
        Dim oldGLAccountKey As Long
        Dim isNewAccount As Boolean
        Dim lineKey As Long
        Dim oldAccountRow As DataRow
        Dim GLAccounts As ArrayList
        Dim updatedAccount As ASObject
        Dim UpdateDisplayOrder As Integer

        If updatedGLAccounts.Length > 0 Then
            ' The first element's key drives the first access check and is returned as
            ' GLAccountKey. The loop then checks each positive key and skips keys of 0 or less.
            Dim GLAccountKey As Long = u.OverrideBlank(updatedGLAccounts(0)("GLAccountKey"), 0, "")
            If Not Me.checkAccess("tGLAccount", GLAccountKey, "adminsetup_GLSettings") Then Return setResponseAccessDenied()
            For Each account As Object In updatedGLAccounts
                Dim accountKey As Long = u.OverrideBlank(account("GLAccountKey"), 0, "")
                If accountKey > 0 AndAlso Not Me.checkAccess("tGLAccount", accountKey, "adminsetup_GLSettings") Then Return setResponseAccessDenied()
            Next

            ' The Boolean result is ignored, and the saved accounts reach the client through data.
            updateMultipleGLAccounts(updatedGLAccounts)
            data.Add("GLAccountKey", GLAccountKey)

            Return setResponse()
        Else
            GLAccount = parms("glaccount")
            ' A negative key marks a new account, which needs only general setup access instead of
            ' access to a specific account.
            oldGLAccountKey = CLng(GLAccount("GLAccountKey"))
            isNewAccount = False
            lineKey = 0
            oldAccountRow = Nothing
            UpdateDisplayOrder = 0

            ' Only a flag value of exactly 1 turns on UpdateDisplayOrder; any other or blank value
            ' leaves it at 0.
            If u.OverrideBlank(GLAccount("UpdateDisplayOrder"), 0, "") = 1 Then UpdateDisplayOrder = 1
            data.Add("UpdateDisplayOrder", UpdateDisplayOrder)
            ' Echoes the incoming key so the client can match the reply to the account it sent.
            response("oldGLAccountKey") = oldGLAccountKey

            If oldGLAccountKey < 0 Then
                isNewAccount = True
                If Not Me.checkAccess("", 0, "adminsetup_GLSettings") Then Return setResponseAccessDenied()
            Else
                If Not Me.checkAccess("tGLAccount", oldGLAccountKey, "adminsetup_GLSettings") Then Return setResponseAccessDenied()
            End If

            If Not isNewAccount Then oldAccountRow = FrameWorkFunctions.GetAccountRow(oldGLAccountKey)

            GLAccounts = New ArrayList
            lineKey = updateGLAccountLine(GLAccount, False)

            ' Only an existing account saved without a display-order update is re-read by its old
            ' key and returned as a one-element glAccounts. New accounts and display-order saves
            ' return no glAccounts.
            If Not isNewAccount And UpdateDisplayOrder = 0 Then
                updatedAccount = New ASObject
                updatedAccount = Me.getASObjectFromDataRow(FrameWorkFunctions.GetAccountRow(oldGLAccountKey))
                GLAccounts.Add(updatedAccount)
                data("glAccounts") = GLAccounts.ToArray()
            End If

            Return setResponse()
        End If

    End Function

    ''' <summary>
    ''' UpdateMultiple will loop thru the array passed and call one line at a time
    ''' </summary>
    Private Function updateMultipleGLAccounts(ByVal accounts As System.Array) As Boolean
        ' An empty array returns True without loading the session or changing data.
        If accounts.Length = 0 Then Return True
        Dim lastLineKey As Long
        Dim lastLineFlag As Boolean = False
        Dim FrameWorkFunctions As New GALTEVIO.Framework.Functions
        Dim GLAccount As ASObject
        Dim UpdateDisplayOrder As Integer = 0
        Dim completeListFlag As Boolean = False
        Dim listLength As Long = 35 'fixed page length, didn't put in the database
        Dim ObjSess As New GALTEVIO.Framework.DBSession

        ObjSess.Load("user", userKey)

        Dim GLAccounts As New ArrayList

        ' If any account carries UpdateDisplayOrder 1, the whole batch is flagged;
        ' completeListFlag makes the flag get set only once.
        For Each account As Object In accounts
            If Me.u.OverrideBlank(account("UpdateDisplayOrder"), 0, "") = 1 Then
                If Not completeListFlag Then
                    'this is the first pass, return the entire list
                    completeListFlag = True
                    UpdateDisplayOrder = 1
                End If
            End If
            ' Accounts are saved in array order. Each positive returned key is re-read and
            ' collected, while a result of 0 or less adds nothing.
            lastLineKey = updateGLAccountLine(account, True)
            If lastLineKey > 0 Then
                GLAccount = New ASObject
                GLAccount = Me.getASObjectFromDataRow(FrameWorkFunctions.GetAccountRow(lastLineKey))
                GLAccounts.Add(GLAccount)
            End If
        Next

        data.Add("UpdateDisplayOrder", UpdateDisplayOrder)

        ' The collected accounts are sent back only when no account in the batch asked for a
        ' display-order update.
        If UpdateDisplayOrder = 0 Then
            'add only returns one item, only return array if updateDisplayOrder[0]
            data("glAccounts") = GLAccounts.ToArray()
        End If

        ' Always returns True once the loop finishes.
        Return True

    End Function

End Class
End Namespace
