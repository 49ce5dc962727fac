' Prints checks for the selected payments. run keeps one connection open so that a session temp
' table #tRptCheck can be created and filled from vPayment for the current company and chosen
' keys. spRptCheck then processes the table with the chosen check format, and the rows are read
' back in numeric check number order as the report's data source. A return value of -1 from the
' procedure records a duplicate check number error and skips the report. Each payment's key and
' check number also go back to the caller under "KeyMap".
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup

Namespace Reports.StandardReports
	
	Public Class PurchasingPrintChecks
		Inherits GALTEVIO.Reports.Framework.StandardReportBase
		Private cdo As GALTEVIO.Framework.DAL = d
	
		Public Overrides Function run(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

			Dim bCalledFromASPX As Boolean = OverrideBlank(request("aspxCaller"), False, "")
				
			If Not initReport(request, bCalledFromASPX, False) Then Return response
				 
				Me.reportName = "PurchasingPrintChecks"
				Me.rpt = New rptCheck
				Dim poDBSession As New DBSession
				Dim psSQL, refinedList As String
				Dim detailRow As DataRowView
				Dim lastPaymentNbr As Integer
				Dim detailObj As Fluorine.ASObject
				Dim arr As ArrayList
				poDBSession.Load("user", userKey, False)
				' An empty PaymentKeys value ends the run before any SQL is issued, and no KeyMap
				' is added.
				If Len(parms("PaymentKeys")) = 0 Then
						ErrorAdd("No data to report")
						Return response
				End If
				refinedList = parms("PaymentKeys")
				' Drops one trailing comma, so "5,6," becomes "5,6" before the list is sanitized.
				If Right(refinedList, 1) = "," Then
						refinedList = Left(refinedList, Len(refinedList) - 1)
				End If
				refinedList = SanitizeKeyList(refinedList)
				' A local # temp table lives only as long as its connection, so the connection
				' must stay open across the CREATE, INSERT, procedure call and SELECT; both
				' branches below set AutoCloseConnection back to True.
				Me.cdo.AutoCloseConnection = False
				cdo.RemoveParameters(False)
				psSQL = "CREATE TABLE [#tRptCheck] ("
				psSQL = psSQL + " [PaymentKey] [int] NOT NULL ,"
				psSQL = psSQL + " [OldCheckNumberTemp] varchar(50) NULL,"
				psSQL = psSQL + " [CompanyKey] [int] NULL ,"
				psSQL = psSQL + " [CashAccountKey] [int] NULL ,"
				psSQL = psSQL + " [ClassKey] [int] NULL ,"
				psSQL = psSQL + " [PaymentDate] [smalldatetime] NULL ,"
				psSQL = psSQL + " [PostingDate] [smalldatetime] NULL ,"
				psSQL = psSQL + " [CheckNumber] [varchar] (50) NULL ,"
				psSQL = psSQL + " [CheckNumberTemp] [varchar] (50) NULL ,"
				psSQL = psSQL + " [VendorKey] [int] NULL ,"
				psSQL = psSQL + " [PayToName] [varchar] (300) NULL ,"
				psSQL = psSQL + " [PayToAddress1] [varchar] (300) NULL ,"
				psSQL = psSQL + " [PayToAddress2] [varchar] (300) NULL ,"
				psSQL = psSQL + " [PayToAddress3] [varchar] (300) NULL ,"
				psSQL = psSQL + " [PayToAddress4] [varchar] (300) NULL ,"
				psSQL = psSQL + " [PayToAddress5] [varchar] (300) NULL ,"
				psSQL = psSQL + " [Memo] [varchar] (500) NULL ,"
				psSQL = psSQL + " [PaymentAmount] [money] NULL,"
				psSQL = psSQL + " [Posted] [tinyint] NULL,"
				psSQL = psSQL + " [VoidPaymentKey] [int]  NULL,"
				psSQL = psSQL + " [UnappliedPaymentAccountKey] [int] NULL ,"
				psSQL = psSQL + " [AccountNumber] varchar(100) NULL,"
				psSQL = psSQL + " [VendorID] varchar(50) NULL,"
				psSQL = psSQL + " [VendorName] varchar(200) NULL,"
				psSQL = psSQL + " [ClassID] varchar(50) NULL,"
				psSQL = psSQL + " [Processed] tinyint NULL,"
				psSQL = psSQL + " [DetailPage] int NULL,"
				psSQL = psSQL + " [DetailCount] int NULL,"
				psSQL = psSQL + " [DetailStart] int NULL,"
				psSQL = psSQL + " [DetailEnd] int NULL)"
				Me.cdo.ExecNonQuery(CommandType.Text, psSQL, True)
		
				' CheckNumberTemp is copied into both OldCheckNumberTemp and CheckNumberTemp;
				' columns left out of the insert list, such as Processed and the Detail columns,
				' start as NULL.
				psSQL = "INSERT #tRptCheck (PaymentKey, OldCheckNumberTemp, CompanyKey, CashAccountKey, ClassKey, PaymentDate, PostingDate, CheckNumber, "
				psSQL = psSQL + " CheckNumberTemp, VendorKey, PayToName, PayToAddress1, PayToAddress2, PayToAddress3, PayToAddress4, PayToAddress5, "
				psSQL = psSQL + " Memo, PaymentAmount, Posted, VoidPaymentKey, UnappliedPaymentAccountKey, AccountNumber, VendorID, VendorName, ClassID)"
				psSQL = psSQL + " SELECT PaymentKey, CheckNumberTemp, CompanyKey, CashAccountKey, ClassKey, PaymentDate, PostingDate, CheckNumber, "
				psSQL = psSQL + " CheckNumberTemp, VendorKey, PayToName, PayToAddress1, PayToAddress2, PayToAddress3, PayToAddress4, PayToAddress5, "
				psSQL = psSQL + " Memo, PaymentAmount, Posted, VoidPaymentKey, UnappliedPaymentAccountKey, AccountNumber, VendorID, VendorName, ClassID"
				psSQL = psSQL + " FROM vPayment"
				psSQL = psSQL + " WHERE CompanyKey = " & Me.companyKey
				psSQL = psSQL + " AND PaymentKey in (" & refinedList & ")"
				Me.cdo.ExecNonQuery(CommandType.Text, psSQL, True)
				Me.cdo.AddParameter("@CheckFormatKey", OverrideBlank(parms("CheckStyle"), 0, ""), 0, 0)
				cdo.ExecNonQuery("spRptCheck")
				If cdo.ReturnValue = -1 Then
						appendError("One of the check numbers has already been used for this account.", "row", "", "")
				End If
				arr = New ArrayList
				If Not errorsExist Then
						' Casting to BigInt orders check numbers by value, so "998" comes before
						' "1001", which text order would reverse.
						psSQL = "SELECT * FROM #tRptCheck ORDER BY (cast (CheckNumberTemp as BigInt))"
						rpt.CheckStyle = OverrideBlank(parms("CheckStyle"), 0, "")
						rpt.culture = Me.culture
						cdo.RemoveParameters(False)
						dv = cdo.ExecuteDataView(CommandType.Text, psSQL)
						lastPaymentNbr = 0
						For Each detailRow In dv
								detailObj = New Fluorine.ASObject
								detailObj("PaymentKey") = detailRow("PaymentKey")
								detailObj("CheckNumber") = detailRow("CheckNumberTemp")
								' An entry is added only when PaymentKey differs from the previous
								' row's, so consecutive rows of one payment give a single KeyMap
								' item; lastPaymentNbr starts at 0, so the first row is added
								' unless its key is 0.
								If detailObj("PaymentKey") <> lastPaymentNbr Then
										arr.Add(detailObj)
								End If
								lastPaymentNbr = detailObj("PaymentKey")
						Next

						If cdo.Populated Then
								rpt.DataSource = dv
						Else
								appendError("No Data Found", "row", "", "")
						End If
						Me.cdo.AutoCloseConnection = True
						Me.runReport()
				Else
						Me.cdo.AutoCloseConnection = True
				End If
			' KeyMap is added whether or not errors exist; after an error arr is still empty.
			data.Add("KeyMap", arr.ToArray())
				Me.setEndTime()
				Return response
		
		End Function

		''' <summary>
		''' Returns the trimmed items that parse as Long, joined by commas in invariant culture;
		''' "3,,abc, 4" gives "3,4".
		''' </summary>
		Private Shared Function SanitizeKeyList(ByVal keys As String) As String
			If keys Is Nothing Then Return ""
			Dim keyList As New List(Of String)
			Dim key As Long
			For Each item As String In keys.Split(","c)
				If Long.TryParse(item.Trim(), key) Then
					keyList.Add(key.ToString(Globalization.CultureInfo.InvariantCulture))
				End If
			Next
			Return String.Join(",", keyList)
		End Function
		
	End Class
End Namespace
