' Builds the AP purchase journal. spRptAPPurchJournal is called with the company, date range, GL
' company and user, and the returned view is optionally narrowed to one vendor, sorted, and bound
' to rptAPPurchJournal with conditions describing the selection. After binding, a second Populated
' check applies the 5000-row limit for scheduled runs and otherwise binds the same view and
' conditions again.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.StandardReports
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
''' <summary> 
''' Input parms<br/>
'''   StartDate<br/> 
'''   EndDate<br/>
'''   GLCompanyKey<br/> 
'''   VendorKey<br/>
'''   ClassKey<br/>
'''   GLAccountKey<br/> 
'''   CompanyKey<br/>
''' </summary>
Public Class APPurchaseJournal
    Inherits StandardReportBase
    ''' <summary>
    ''' Parameters are added in run before ExecuteDataView, and Populated is read twice afterwards.
    ''' </summary>
    Private spParams As GALTEVIO.Framework.DAL = d

    Public Overrides Function run(request As ASObject) As ASObject

loadLanguage("{'S_34930':{'text':'No Company Specified','DE':'Kein Unternehmen angegeben','stringKey':34930,'ES':'Ninguna empresa especificada','FR':'Aucune société spécifiée'},'S_34928':{'text':'Vendor: ','DE':'Anbieter: ','stringKey':34928,'ES':'Proveedor: ','FR':'Fournisseur: '},'S_34931':{'text':'Company: ','DE':'Unternehmen: ','stringKey':34931,'ES':'Empresa: ','FR':'Société: '},'S_34929':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':34929,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_34927':{'text':'From ','DE':'Von ','stringKey':34927,'ES':'De ','FR':'De '}}")

        'parms:
        '  CompanyKey - Sometimes called Division
        '  StartDate - Eff date
        '  EndDate - 
        '  GLCompanyKey - 
        '  VendorKey 
        '  ClassKey 
        '  GLAccountKey
        '
        If Not initReport(request) Then Return response

        reportName = "APPurchaseJournal"
        rpt = New rptAPPurchJournal

        Dim mySession As New DBSession
        mySession.Load("user", userKey, False)

        ' A blank GLCompanyKey becomes -1 and is labelled All Companies below. A value of 0 is
        ' labelled No Company Specified, and other values are looked up by name.
        Dim m_GLCompany As Long = OverrideBlank(parms("GLCompanyKey"), -1, "")

        spParams.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        spParams.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
        spParams.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
        spParams.AddParameter("@GLCompanyKey", SqlDbType.Int, m_GLCompany)
        spParams.AddParameter("@UserKey", SqlDbType.Int, userKey)

        dv = spParams.ExecuteDataView("spRptAPPurchJournal")

        If spParams.Populated Then
            AddCondition("|34927|From |" & FormatDate(parms("StartDate"), Me.culture, 0) & " to " & FormatDate(parms("EndDate"), Me.culture, 0), 100)

            If OverrideBlank(parms("VendorKey"), 0, "") > 0 Then
                AddCondition("|34928|Vendor: |" & GetCompanyName(parms("VendorKey")), 100)
                ' Vendor matching uses VendorKey alone; for example, 42 gives VendorKey = 42.
                dv.RowFilter = "VendorKey = " & parms("VendorKey")
            End If

            ' The GL company label appears only for sessions using GL companies; the parameter is
            ' sent regardless.
            If mySession.UseGLCompanies Then
                Select Case m_GLCompany
                    Case -1
                        AddCondition("|34929|All Companies|", 100)
                    Case 0
                        AddCondition("|34930|No Company Specified|", 100)
                    Case Else
                        AddCondition("|34931|Company: |" & GetGLCompanyName(m_GLCompany), 100)
                End Select
            End If

            ' Orders rows by transaction date, then Type and TypeKey, so entries on the same date
            ' are grouped by type.
            dv.Sort = "TranDate, Type, TypeKey"
            rpt.conditions = conditions
            rpt.DataSource = dv
        Else
            appendError("No Data Found", "row", "", "")
        End If

        ' The 5000-row limit for scheduled runs counts rows after the vendor filter. The resulting
        ' error stops runReport below.
        If spParams.Populated Then
            If OverrideNull(Me.calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                Me.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
            Else
                rpt.conditions = conditions
                rpt.DataSource = dv
            End If
        End If

        ' Runs only when neither No Data Found nor the row-limit error was appended.
        If Not errorsExist Then
            runReport()
        End If

        setEndTime()
        Return response

    End Function

End Class
End Namespace
