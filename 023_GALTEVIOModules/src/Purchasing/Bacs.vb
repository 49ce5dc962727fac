' Produces a BACS payment text file from selected payments and then records that the file was
' produced. createFile gets temporary BACS numbers for the selected payments and reads the payment
' count, total and rows. It writes a header block and one block per payment to a timestamped file
' under a report_files folder. It returns the folder, the file name and an encrypted query string.
' confirmPrinting runs the same numbering step with the temporary flag cleared, then logs a "Bacs
' Payment" event for each selected payment.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Text


Namespace Purchasing
	Public Class Bacs
        Inherits RemoteObjectHandler


		''' <summary>
		''' Set by getFileName; createFile replaces it with the encrypted query-string value once
		''' the plain name has gone into the response.
		''' </summary>
		Private msFileName As String
		''' <summary>
		''' Set by getFolderPath and always ends in "report_files\", so createFile can append the
		''' file name directly.
		''' </summary>
		Private msFolderPath As String
		''' <summary>
		''' Holds the whole file text, which is written to disk in one call at the end of
		''' createFile.
		''' </summary>
		Private sb As StringBuilder
		Public Sub New()

			MyBase.New()
			sb = New StringBuilder()

		End Sub

        Public Function createFile(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then
                Return response
            End If

            Dim CashAccountKey As Int64
            Dim CurrencyID As String = ""
            Dim ValueDate As Date
            Dim SelectedKeys As String = ""
            Dim ReferenceForYourAccount As String = ""
            Dim BankAccountNumber As String = ""
            Dim Sql As String = ""
            Dim InClause As String = ""
            Dim DataView As DataView
            Dim DataRow As DataRow
            Dim TotalAmount As Double = 0
            Dim PaymentCount As Int64
            Dim PaymentAmount As Double = 0
            Dim BankAccountName As String
            Dim BankRoutingNumber As String
            Dim BacsNumber As String
            Dim PaymentDate As String
            Dim FromAccount As String = ""

            Dim writer As IO.StreamWriter

            Try

                ' SelectedKeys is a comma-separated list of payment keys; every later query cleans
                ' it through getKeyList.
                CashAccountKey = OverrideBlank(parms("GLAccountKey"), 0L, "")
                CurrencyID = OverrideBlank(parms("CurrencyID"), "")
                ValueDate = CDate(OverrideBlank(parms("ValueDate")))
                SelectedKeys = OverrideBlank(parms("SelectedKeys"), "")
                ReferenceForYourAccount = OverrideBlank(parms("ReferenceForYourAccount"), "")

                ' Runs before the payment rows are read, with the temporary flag set to 1, so the
                ' CheckNumberTemp column selected below reflects this numbering.
                setBacsNumbers(CashAccountKey, SelectedKeys, 1, 0)

                PaymentDate = Format(ValueDate, "ddMMyy")

                ' F01 of the header is the paying cash account's stored bank account number, or an
                ' empty string if none is stored.
                Sql = "select isnull(BankAccountNumber, '') as BankAccountNumber from tGLAccount (nolock) where GLAccountKey = " & CashAccountKey
                FromAccount = CStr(d.ExecScalar(CommandType.Text, Sql))

                getFolderPath()
                getFileName()

                'filter
                InClause = InClause & " where PaymentKey in (" & getKeyList(SelectedKeys) & ")"

                d.RemoveParameters(False)
                Sql = "select count(*) as PaymentCount, Sum(PaymentAmount) as TotalAmount  from vPayment "
                Sql &= InClause

                DataRow = d.ExecuteDataRow(CommandType.Text, Sql)
                ' An empty selection, or one matching no vPayment rows, returns an error before
                ' any file is created.
                If d.Populated AndAlso OverrideNull(DataRow("PaymentCount"), 0L) > 0 Then
                    TotalAmount = OverrideNull(DataRow("TotalAmount"), 0.0, 2)
                    PaymentCount = OverrideNull(DataRow("PaymentCount"), 0L)
                Else
                    appendError("No payments have been selected", "row", "", "")
                    Return setResponse()
                End If

                Sql = "select BankAccountNumber, BankRoutingNumber, BankAccountName, PaymentAmount, CheckNumberTemp as BacsNumber  "
                Sql &= " , VendorID, PaymentDate, PaymentKey "
                Sql &= " from vPayment " & InClause
                ' The sort order fixes the order of the payment blocks in the file: by payment
                ' date, then vendor, then payment key.
                Sql &= " ORDER BY PaymentDate, VendorID, PaymentKey "

                DataView = d.ExecuteDataView(CommandType.Text, Sql)

                ' Header layout: $FT and F05 both carry the same total, F04 the row count, and F02
                ' the value date as ddMMyy. Amounts are concatenated from Double, so 1250.5
                ' appears as "1250.5" rather than padded to two decimals.
                sb.Append("$FN:1" & vbCrLf)
                sb.Append("$FT:" & TotalAmount & vbCrLf)
                sb.Append("$FC:" & CurrencyID & vbCrLf)
                sb.Append("$DS" & vbCrLf)
                sb.Append("F01:" & FromAccount & vbCrLf)
                sb.Append("F02:" & PaymentDate & vbCrLf)
                sb.Append("F03:" & ReferenceForYourAccount & vbCrLf)
                sb.Append("F04:" & PaymentCount & vbCrLf)
                sb.Append("F05:" & TotalAmount & vbCrLf)
                For Each PaymentRow In DataView

                    ' Each payment sits between $LS and $LE. S01 to S05 hold account number,
                    ' routing number, account name, amount and reference.
                    sb.Append("$LS" & vbCrLf)

                    BankAccountNumber = OverrideNull(PaymentRow("BankAccountNumber"), "")
                    BankRoutingNumber = OverrideNull(PaymentRow("BankRoutingNumber"), "")
                    BankAccountName = OverrideNull(PaymentRow("BankAccountName"), "")
                    ' Bank details are decrypted only when present, so an empty stored value stays
                    ' empty in the file.
                    If BankAccountNumber.Length > 0 Then
                        BankAccountNumber = Decrypt(BankAccountNumber, True, False)
                    End If

                    If BankRoutingNumber.Length > 0 Then
                        BankRoutingNumber = Decrypt(BankRoutingNumber, True, False)
                    End If

                    PaymentAmount = OverrideNull(PaymentRow("PaymentAmount"), 0.0, 2)
                    ' The reference is always prefixed, so a BacsNumber of 42 becomes "Bacs-42",
                    ' and a null becomes just "Bacs-".
                    BacsNumber = "Bacs-" & OverrideNull(PaymentRow("BacsNumber"), "")

                    sb.Append("S01:" & BankAccountNumber & vbCrLf)
                    sb.Append("S02:" & BankRoutingNumber & vbCrLf)
                    sb.Append("S03:" & BankAccountName & vbCrLf)
                    sb.Append("S04:" & PaymentAmount & vbCrLf)
                    sb.Append("S05:" & BacsNumber & vbCrLf)

                    sb.Append("$LE" & vbCrLf)

                Next

                sb.Append("$DE" & vbCrLf)

                ' The file goes to the folder and name computed earlier, and any existing file at
                ' that path is overwritten.
                writer = New IO.StreamWriter(msFolderPath & msFileName)
                writer.WriteLine(sb.ToString())
                writer.Close()
                writer = Nothing

            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            ' These response values are set even when the Try block caught an error, so the caller
            ' also gets them on failure.
            response("FolderPath") = msFolderPath
            response("FileName") = msFileName
            ' The plain name must go into the response before this line replaces the field.
            msFileName = Encrypt("ReportFileName=" & msFileName, True, False, False)
            response("QS") = msFileName
            Return setResponse()

        End Function

		Private Sub getFolderPath()
			Dim context As HttpContext = HttpContext.Current
			Dim path As String
			 
			' Maps this source file's name to a physical path, and then removes the 7 characters
			' of "Bacs.vb". For example, "C:\site\Purchasing\Bacs.vb" becomes
			' "C:\site\Purchasing\".
			path = context.Server.MapPath("Bacs.vb")
			path = path.Substring(0, Len(path) - 7)

			If Len(GetAppSetting("CommonFilePath")) > 0 Then
				' A shared CommonFilePath is used only when it is set and SaveReportsLocal is
				' blank or 0. Otherwise the local folder beside this file is used.
				If OverrideBlank(GetAppSetting("SaveReportsLocal"), 0L, "") = 0 Then 'read from shared drive
                    msFolderPath = EndsWith(GetAppSetting("CommonFilePath"), "\") & "report_files\"
				Else
					msFolderPath = path & "report_files\"
				End If
			Else
				msFolderPath = path & "report_files\"
			End If
		End Sub

		Private Sub getFileName()
			' Parts are not zero-padded, so hour 9, minute 5, second 3 end the name with
			' "-9-5-3.txt".
			msFileName = "BACS_" & Today.Month & "-" & Today.Day & "-" & Today.Year & "-" & Now.Hour & "-" & Now.Minute & "-" & Now.Second & ".txt"
		End Sub

        ''' <summary>
        ''' Keeps only the entries that parse as Long, so " 12, abc,7" gives "12,7". An empty string
        ''' or Nothing gives "".
        ''' </summary>
        Private Function getKeyList(ByVal keys As String) As String
            If keys Is Nothing Then Return ""
            Dim KeyList As New List(Of String)
            Dim Key As Long
            For Each KeyPart As String In keys.Split(","c)
                If Long.TryParse(KeyPart.Trim(), Key) Then KeyList.Add(Key.ToString())
            Next
            Return String.Join(",", KeyList)
        End Function

        Private Sub setBacsNumbers(ByVal cashAccountKey As Int64, ByVal paymentKeys As String, ByVal temporary As Integer, Optional ByVal postPayment As Integer = 0)

	        ' #bacs is a session-scoped temporary table. Keeping the connection open lets the
	        ' create, the insert and the stored procedure share it, and the setting is restored
	        ' afterwards.
	        d.AutoCloseConnection = False
	        Dim Sql As String

	        d.RemoveParameters(False)

	        ' Fills the temporary table with the selected payment keys that exist in tPayment. The
	        ' numbering procedure below takes no key list, only these parameters.
	        Sql = "create table #bacs (PaymentKey int null) "
            d.ExecNonQuery(CommandType.Text, Sql, True)

	        Sql = "insert #bacs (PaymentKey) select PaymentKey from tPayment (nolock) where PaymentKey in (" & getKeyList(paymentKeys) & ")"
            d.ExecNonQuery(CommandType.Text, Sql, True)

	        d.AddParameter("@CompanyKey", companyKey, 0, 0)
	        d.AddParameter("@CashAccountKey", cashAccountKey, 0, 0)
            d.AddParameter("@Temporary", temporary, 0, 0)
	        d.AddParameter("@PostPayment", postPayment, 0, 0)
            d.ExecNonQuery("sptPaymentTempAssignNextBacsNumber")

	        d.AutoCloseConnection = True

        End Sub


        ''' <summary>
        ''' Called after createFile for the same selection, to make the numbering permanent and
        ''' optionally post the payments.
        ''' </summary>
        Public Function confirmPrinting(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then
                Return response
            End If

            Dim CashAccountKey As Int64
            Dim SelectedKeys As String = ""
            Dim PaymentKeys() As String
            Dim PaymentKey As String
            Dim PostPayment As Int64 = 0
            Dim Comment As String
            Dim PaymentDataRow As DataRow
            Dim VendorID As String
            Dim CheckNumber As String

            CashAccountKey = OverrideBlank(parms("GLAccountKey"), 0L, "")
            SelectedKeys = OverrideBlank(parms("SelectedKeys"), "")
            PostPayment = OverrideBlank(parms("PostPayment"), 0L, "")

            ' Temporary is 0 here, unlike createFile's 1. PostPayment is passed on so the
            ' procedure can also post.
            setBacsNumbers(CashAccountKey, SelectedKeys, 0, CInt(PostPayment))

	        ' Splits the raw key list without getKeyList's filtering, and each entry is converted
	        ' again with CLng when the event is logged.
	        PaymentKeys = SelectedKeys.Split(","c)

	        ' The user's session is loaded once and shared by every LogEvent call in the loop.
	        Dim appSession As New DBSession()
	        appSession.Load("user", userKey, False)

            For Each PaymentKey In PaymentKeys
                d.RemoveParameters(False)
                d.AddParameter("@PaymentKey", PaymentKey, 0, 0)
                PaymentDataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptPaymentGet")
                ' A key with no payment row still gets an event, with an empty vendor and check
                ' number.
                If d.Populated Then
                    VendorID = OverrideNull(PaymentDataRow("VendorID"), "")
                    CheckNumber = OverrideNull(PaymentDataRow("CheckNumber"), "")
                Else
                    VendorID = ""
                    CheckNumber = ""
                End If
                Comment = "Bacs file created for Payment " & CheckNumber
                ' For check number 123 with PostPayment 1, the comment reads "Bacs file created
                ' for Payment 123 and payment posted".
                If PostPayment > 0 Then
                    Comment &= " and payment posted"
                End If
                f.LogEvent(appSession, "Payment", CLng(PaymentKey), "Bacs Payment", 0L, Comment, CheckNumber, VendorID, 0L)
            Next

            Return setResponse()

        End Function

    End Class
End Namespace
