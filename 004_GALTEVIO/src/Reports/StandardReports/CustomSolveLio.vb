' Runs spRptCustomSolveLioReport for the company key and an as-of date, and exports the result as
' a flat column list. A fifteen-entry array maps each display heading to a field name in the
' returned view. That array is handed to an otherwise empty SectionReport through UserData, so
' these column objects are what describe the output. Every column is declared as a string with an
' empty format string. exportOnly runs only when rows came back and no error was appended.
Imports com.TheSilentGroup

Namespace Reports.StandardReports
    Public Class CustomSolveLio
        Inherits GALTEVIO.Reports.Framework.StandardReportBase

        Public Overrides Function run(request As Fluorine.ASObject) As Fluorine.ASObject
            If initReport(request) Then
                reportName = "CustomSolveLio"
                rpt = New Global.GrapeCity.ActiveReports.SectionReport
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                ' The AsOfDate request value goes through DBDateValue with False before it is sent
                ' as a DateTime parameter.
                d.AddParameter("@AsOfDate", SqlDbType.DateTime, u.DBDateValue(parms("AsOfDate"), False))
                dv = d.ExecuteDataView("spRptCustomSolveLioReport")


                ' VB array bounds are upper indexes, so mods has two slots (0 and 1) and col has
                ' fifteen (0 to 14). Each col entry is an ASObject with name, dataField, dataType
                ' and formatString keys, and its index fixes the column's position.
                Dim mods(1) As Object, col(14) As Object
                Dim qtyGARVOTOR As New Fluorine.ASObject
                qtyGARVOTOR("name") = "Company Code"
                qtyGARVOTOR("dataField") = "CompanyCode"
                qtyGARVOTOR("dataType") = "string"
                qtyGARVOTOR("formatString") = ""
                ' The local variable names do not describe these columns. Only the values stored
                ' in each object reach col.
                col(0) = qtyGARVOTOR

                Dim totalCurCostGARVOTOR As New Fluorine.ASObject
                totalCurCostGARVOTOR("name") = "Local Account Code"
                totalCurCostGARVOTOR("dataField") = "LocalGLAccountCode"
                totalCurCostGARVOTOR("dataType") = "string"
                totalCurCostGARVOTOR("formatString") = ""
                col(1) = totalCurCostGARVOTOR

                Dim totalCurPriceGARVOTOR As New Fluorine.ASObject
                totalCurPriceGARVOTOR("name") = "Selronor Account Code"
                totalCurPriceGARVOTOR("dataField") = "SelronorGLAccountCode"
                totalCurPriceGARVOTOR("dataType") = "string"
                totalCurPriceGARVOTOR("formatString") = ""
                col(2) = totalCurPriceGARVOTOR


                Dim totalCurActGARVOTOR As New Fluorine.ASObject
                totalCurActGARVOTOR("name") = "Holdiing Currency"
                totalCurActGARVOTOR("dataField") = "HoldingCompanyCurr"
                totalCurActGARVOTOR("dataType") = "string"
                totalCurActGARVOTOR("formatString") = ""
                col(3) = totalCurActGARVOTOR

                Dim balanceFwdGARVOTOR As New Fluorine.ASObject
                ' Each dataField names a column expected in dv. If the procedure's output column
                ' names change, these strings must change with them.
                balanceFwdGARVOTOR("name") = "Balance Carryforward"
                balanceFwdGARVOTOR("dataField") = "BalanceCarryForward"
                balanceFwdGARVOTOR("dataType") = "string"
                balanceFwdGARVOTOR("formatString") = ""
                col(4) = balanceFwdGARVOTOR

                ' Columns 5 to 8 hold current-month and accumulated debit and credit, after the
                ' balance carryforward in column 4.
                Dim currentDebitGARVOTOR As New Fluorine.ASObject
                currentDebitGARVOTOR("name") = "Debit Current Month"
                currentDebitGARVOTOR("dataField") = "DebitCM"
                currentDebitGARVOTOR("dataType") = "string"
                currentDebitGARVOTOR("formatString") = ""
                col(5) = currentDebitGARVOTOR

                Dim currentCreditGARVOTOR As New Fluorine.ASObject
                currentCreditGARVOTOR("name") = "Credit Current Month"
                currentCreditGARVOTOR("dataField") = "CreditCM"
                currentCreditGARVOTOR("dataType") = "string"
                currentCreditGARVOTOR("formatString") = ""
                col(6) = currentCreditGARVOTOR

                Dim accDebitGARVOTOR As New Fluorine.ASObject
                accDebitGARVOTOR("name") = "Accumulated Debit"
                accDebitGARVOTOR("dataField") = "DebitYTD"
                accDebitGARVOTOR("dataType") = "string"
                accDebitGARVOTOR("formatString") = ""
                col(7) = accDebitGARVOTOR

                Dim accCreditGARVOTOR As New Fluorine.ASObject
                accCreditGARVOTOR("name") = "Accumulated Credit"
                accCreditGARVOTOR("dataField") = "CreditYRD"
                accCreditGARVOTOR("dataType") = "string"
                accCreditGARVOTOR("formatString") = ""
                col(8) = accCreditGARVOTOR


                ' Column 9 holds the local currency code, which heads the local-currency block
                ' that follows.
                Dim exchangeRateGARVOTOR As New Fluorine.ASObject
                exchangeRateGARVOTOR("name") = "Local Currency"
                exchangeRateGARVOTOR("dataField") = "LocalCompanyCurr"
                exchangeRateGARVOTOR("dataType") = "string"
                exchangeRateGARVOTOR("formatString") = ""
                col(9) = exchangeRateGARVOTOR

                ' Columns 10 to 14 repeat the balance, debit and credit columns 4 to 8, with LC
                ' added to both the heading and the field.
                Dim balanceFwdLocalCurrGARVOTOR As New Fluorine.ASObject
                balanceFwdLocalCurrGARVOTOR("name") = "Balance Carryforward LC"
                balanceFwdLocalCurrGARVOTOR("dataField") = "BalanceCarryForwardLC"
                balanceFwdLocalCurrGARVOTOR("dataType") = "string"
                balanceFwdLocalCurrGARVOTOR("formatString") = ""
                col(10) = balanceFwdLocalCurrGARVOTOR

                Dim currentDebitLocalCurrGARVOTOR As New Fluorine.ASObject
                currentDebitLocalCurrGARVOTOR("name") = "Debit Current Month LC"
                currentDebitLocalCurrGARVOTOR("dataField") = "DebitCMLC"
                currentDebitLocalCurrGARVOTOR("dataType") = "string"
                currentDebitLocalCurrGARVOTOR("formatString") = ""
                col(11) = currentDebitLocalCurrGARVOTOR

                Dim currentCreditLocalCurrGARVOTOR As New Fluorine.ASObject
                currentCreditLocalCurrGARVOTOR("name") = "Credit Current Month LC"
                currentCreditLocalCurrGARVOTOR("dataField") = "CreditCMLC"
                currentCreditLocalCurrGARVOTOR("dataType") = "string"
                currentCreditLocalCurrGARVOTOR("formatString") = ""
                col(12) = currentCreditLocalCurrGARVOTOR

                Dim accDebitLocalCurrGARVOTOR As New Fluorine.ASObject
                accDebitLocalCurrGARVOTOR("name") = "Accumulated Debit LC"
                accDebitLocalCurrGARVOTOR("dataField") = "DebitYTDLC"
                accDebitLocalCurrGARVOTOR("dataType") = "string"
                accDebitLocalCurrGARVOTOR("formatString") = ""
                col(13) = accDebitLocalCurrGARVOTOR

                Dim accCreditLocalCurrGARVOTOR As New Fluorine.ASObject
                accCreditLocalCurrGARVOTOR("name") = "Accumulated Credit LC"
                accCreditLocalCurrGARVOTOR("dataField") = "CreditYRDLC"
                accCreditLocalCurrGARVOTOR("dataType") = "string"
                accCreditLocalCurrGARVOTOR("formatString") = ""
                col(14) = accCreditLocalCurrGARVOTOR

                ' mods(0) carries the column list and mods(1) is left Nothing. The report receives
                ' this two-slot array as its UserData.
                mods(0) = col
                mods(1) = Nothing

                ' When the view is empty, neither UserData nor DataSource is assigned. The
                ' appended error then stops exportOnly, so the response carries the error.
                If d.Populated Then
                    rpt.UserData = mods
                    rpt.DataSource = dv
                Else
                    appendError("No Data Found", "row")

                End If

                ' This method calls exportOnly directly rather than runReport, unlike
                ' ContactSnapshot's run.
                If Not errorsExist Then exportOnly()

                setEndTime()
            End If

            Return response
        End Function


    End Class


End Namespace
