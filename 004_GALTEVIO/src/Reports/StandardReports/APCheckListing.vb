' Lists AP checks. Conditions for the date range, an optional vendor and the currency are recorded
' first. spRptCheckListing is then called with the company, vendor, dates, user and currency, and
' the returned view is bound to rptCheckListing without further filtering in memory. Scheduled
' runs over 5000 rows produce an error instead of output.
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.StandardReports
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine
Namespace Reports.StandardReports
Public Class APCheckListing
    Inherits StandardReportBase
    Private spParams As GALTEVIO.Framework.DAL = d

    Public Overrides Function run(request As ASObject) As ASObject

loadLanguage("{'S_34919':{'text':'Home Currency','DE':'Home Währung','stringKey':34919,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_34917':{'text':'Vendor: ','DE':'Anbieter: ','stringKey':34917,'ES':'Proveedor: ','FR':'Fournisseur: '},'S_34916':{'text':'End Date: ','DE':'Enddatum: ','stringKey':34916,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_34915':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':34915,'ES':'Fecha de inicio: ','FR':'Date de début: '},'S_34918':{'text':'Currency = ','DE':'Währung = ','stringKey':34918,'ES':'Moneda ? ','FR':'Monnaie '}}")

        'parms:
        '  CompanyKey - Sometimes called Division
        '  VendorKey - 
        '  StartDate - Eff date
        '  EndDate - 
        '
        If Not initReport(request) Then Return response

        reportName = "APCheckListing"
        rpt = New rptCheckListing
        Dim MultiCurrency As Boolean = False
        ' Only a MultiCurrency value of 1 turns on the currency condition; a blank value counts as
        ' 0.
        If OverrideBlank(parms("MultiCurrency"), 0, "") = 1 Then MultiCurrency = True
        ' A blank CurrencyID becomes an empty string, which the currency condition labels as Home
        ' Currency.
        Dim CurrencyID As String = OverrideBlank(parms("CurrencyID"), "")
        ' Conditions are added before the query here, so they are recorded whether or not rows
        ' come back.
        AddCondition("|34915|Start Date: |" & FormatDate(parms("StartDate"), Me.culture, 0), 100)
        AddCondition("|34916|End Date: |" & FormatDate(parms("EndDate"), Me.culture, 0), 100)

        If OverrideBlank(parms("VendorKey"), 0, "") > 0 Then
            AddCondition("|34917|Vendor: |" & GetCompanyName(parms("VendorKey")), 100)
        End If

        If MultiCurrency Then
            If CurrencyID.Length > 0 Then
                AddCondition("|34918|Currency = |" & CurrencyID, 100)
            Else
                AddCondition("|34919|Home Currency|", 100)
            End If
        End If

        spParams.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        ' VendorKey is passed as received, without the blank-to-zero conversion used for the
        ' vendor condition above.
        spParams.AddParameter("@VendorKey", SqlDbType.Int, parms("VendorKey"))
        spParams.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
        spParams.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
        spParams.AddParameter("@UserKey", SqlDbType.Int, userKey)
        ' Sent as VarChar with a size of 10, so the currency selection is applied by the procedure
        ' rather than by a row filter.
        spParams.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(parms("CurrencyID")), 0, 0)

        dv = spParams.ExecuteDataView("spRptCheckListing")
        If spParams.Populated Then
            ' A positive calendarReportKey marks a scheduled run, and only such runs are stopped
            ' at more than 5000 rows.
            If OverrideNull(Me.calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                Me.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
            Else
                rpt.conditions = conditions
                rpt.DataSource = dv
            End If
        Else
            appendError("No Data Found", "row", "", "")
        End If

        If Not errorsExist Then
            runReport()
        End If

        setEndTime()
        Return response

    End Function

End Class
End Namespace
