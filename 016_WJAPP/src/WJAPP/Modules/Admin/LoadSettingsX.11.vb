' Copies preference settings received from a Flash remoting client into the tPreference row of the
' current company. Each record in the "Preferences" table is written with three UPDATE statements
' built as text and run through d.ExecNonQuery. The methods share the tables, companyKey, u, d and
' msbStatus members, and the outcome is reported only through msbStatus.
Imports System.Text
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Admin
Partial Public Class LoadSettingsX
    Inherits RemoteObjectHandler

#Region "Preferences"

    ''' <summary>
    ''' Runs one pass over the Preferences records. Every statement filters on companyKey, so
    ''' several records all rewrite the same company row and the last record's values win.
    ''' </summary>
    Protected Sub InsertPreferencesOld()

        Dim ht As ASObject
        ' The cast assumes the entry holds an array of ASObject records; a missing or differently
        ' typed entry raises an exception that the Catch below reports.
        Dim setup As Array = CType(tables.Item("Preferences"), Array)
        Try
            For Each ht In setup
                Dim sql As String
                sql = "Update tPreference "
                ' Each field goes through u.OverrideNull with a fallback argument. Text values
                ' have single quotes doubled, so a prefix such as O'Neil becomes O''Neil and the
                ' quoted literal stays valid.
                sql &= " set ProjectNumStyle = " & u.OverrideNull(ht("ProjectNumStyle"), 4)
                sql &= " ,ProjectNumPrefix = '" & (u.OverrideNull(ht("ProjectNumPrefix"), "04")).Replace("'", "''") & "' "
                sql &= " ,NextProjectNum = " & u.OverrideNull(ht("NextProjectNum"), 1000) & " "
                sql &= " ,ProjectNumPlaces = " & u.OverrideNull(ht("ProjectNumPlaces"), 4) & " "
                sql &= " ,ProjectNumSep = '" & (u.OverrideNull(ht("ProjectNumSep"), "-")).Replace("'", "''") & "' "
                sql &= " ,ProjectNumPrefixUseYear = " & u.OverrideNull(ht("ProjectNumPrefixUseYear"), 1) & " "

                sql &= " ,PONumPrefix = '" & (u.OverrideNull(ht("PONumPrefix"), "PO")).Replace("'", "''") & "' "
                sql &= " ,NextPONum = " & u.OverrideNull(ht("NextPONum"), 1000) & " "
                sql &= " ,PONumPlaces = " & u.OverrideNull(ht("PONumPlaces"), 4) & " "

                sql &= " ,IONumPrefix = '" & (u.OverrideNull(ht("IONumPrefix"), "IO")).Replace("'", "''") & "' "
                sql &= " ,NextIONum = " & u.OverrideNull(ht("NextIONum"), 1000) & " "
                sql &= " ,IONumPlaces = " & u.OverrideNull(ht("IONumPlaces"), 4) & " "

                sql &= " ,BCNumPrefix = '" & (u.OverrideNull(ht("BCNumPrefix"), "BO")).Replace("'", "''") & "' "
                sql &= " ,NextBCNum = " & u.OverrideNull(ht("NextBCNum"), 1000) & " "
                sql &= " ,BCNumPlaces = " & u.OverrideNull(ht("BCNumPlaces"), 4) & " "

                sql &= " ,ARNumPrefix = '" & (u.OverrideNull(ht("ARNumPrefix"), "AR")).Replace("'", "''") & "' "
                sql &= " ,NextARNum = " & u.OverrideNull(ht("NextARNum"), 1000) & " "
                sql &= " ,ARNumPlaces = " & u.OverrideNull(ht("ARNumPlaces"), 4) & " "
                sql &= " ,DefaultARApprover = " & u.OverrideNull(ht("DefaultARApprover"), 1) & " "

                sql &= " ,ExpenseNumPrefix = '" & (u.OverrideNull(ht("ExpenseNumPrefix"), "EXP")).Replace("'", "''") & "' "
                sql &= " ,NextExpenseNum = " & u.OverrideNull(ht("NextExpenseNum"), 1000) & " "
                sql &= " ,ExpenseNumPlaces = " & u.OverrideNull(ht("ExpenseNumPlaces"), 4) & " "

                ' The first statement covers the numbering settings for projects, POs, IOs, BCs,
                ' ARs and expenses; the second covers rate, markup, commission and display
                ' settings.
                sql &= " where CompanyKey = " & companyKey
                d.ExecNonQuery(CommandType.Text, sql, True)

                sql = "Update tPreference "
                sql &= " set RequireRequest = " & u.OverrideNull(ht("RequireRequest"), 0) & " "
                sql &= " ,NotifyExpenseReport = " & u.OverrideNull(ht("NotifyExpenseReport"), 0) & " "
                sql &= " ,GetRateFrom = " & u.OverrideNull(ht("GetRateFrom"), 4) & " "
                sql &= " ,GetMarkupFrom = " & u.OverrideNull(ht("GetMarkupFrom"), 3) & " "
                sql &= " ,ItemMarkup = " & u.OverrideNull(ht("ItemMarkup"), 0.0, 2) & " "
                sql &= " ,IOCommission = " & u.OverrideNull(ht("IOCommission"), 0.0, 2) & " "
                sql &= " ,BCCommission = " & u.OverrideNull(ht("BCCommission"), 0.0, 2) & " "
                sql &= " ,GetItemRate = " & u.OverrideNull(ht("GetItemRate"), 1) & " "
                sql &= " ,DefaultPrintPOType = " & u.OverrideNull(ht("DefaultPrintPOType"), 0) & " "
                sql &= " ,DefaultBCPOType = " & u.OverrideNull(ht("DefaultBCPOType"), 0) & " "
                sql &= " ,IOOrderDisplayMode = " & u.OverrideNull(ht("IOOrderDisplayMode"), 1) & " "
                sql &= " ,BCOrderDisplayMode = " & u.OverrideNull(ht("BCOrderDisplayMode"), 1) & " "

                ' These item, task and logging flags are fixed at 1 whatever the record contains.
                sql &= " ,UseItems = 1, RequireItems = 1, DefaultExpenseAccountFromItem = 1, EnableLogging = 1"
                sql &= " ,UseTasks = 1 "
                sql &= " ,RequireTasks = 1 "
                sql &= " where CompanyKey = " & companyKey
                d.ExecNonQuery(CommandType.Text, sql, True)

                ' PaymentTermsKey
                sql = "Update tPreference "
                ' The terms key is found by matching the description, defaulting to "Net 30",
                ' against this company's tPaymentTerms rows; when no row matches, the join is
                ' empty and PaymentTermsKey keeps its old value.
                sql &= " set    PaymentTermsKey = b.PaymentTermsKey "
                sql &= " from   tPaymentTerms b (nolock) "
                sql &= " where tPreference.CompanyKey = " & companyKey
                sql &= " and    b.CompanyKey = " & companyKey
                sql &= " and    b.TermsDescription = '" & (u.OverrideNull(ht("TermsDescription"), "Net 30")).Replace("'", "''") & "' "
                d.ExecNonQuery(CommandType.Text, sql, True)

            Next
            ' Written once after the loop, so an empty array still reports success.
            msbStatus.Append("<br>Loaded Preferences")
        Catch ex As Exception
            ' An exception ends the loop at the failing statement, so later records are skipped,
            ' and the message goes to the status text instead of being rethrown.
            msbStatus.Append("<br>Preferences Error: " & ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
