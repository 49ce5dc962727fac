' Builds one merged billing worksheet document from a comma-separated list of billing keys. run
' validates the keys and reads the display options, then records the chosen options as user-facing
' conditions. It loads every selected worksheet row with a single SQL query. For each returned row
' it renders a separate rptBillingWorksheets report over the same DataView, narrowed to that
' worksheet, and appends its pages to the empty SectionReport held in rpt. The merged document is
' exported only when no error was recorded, and the response is returned on every path.
Namespace Reports.StandardReports

  Public Class BillingWorksheets
    Inherits GALTEVIO.Reports.Framework.StandardReportBase

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

      ' Registers translated labels for the condition strings built below; each "|key|text|"
      ' string passed to addCondition uses one of these string keys, 35025 through 35038.
      LoadLanguage("{'S_35028':{'text':'Show Details (','DE':'Details anzeigen (','stringKey':35028,'ES':'Mostrar detalles (','FR':'Afficher les détails ('},'S_35029':{'text':'bill','DE':'Rechnung','stringKey':35029,'ES':'factura','FR':'facture'},'S_35026':{'text':'By Service','DE':'Nach Service','stringKey':35026,'ES':'Por servicio','FR':'Par service'},'S_35027':{'text':'By Title','DE':'Nach Titel','stringKey':35027,'ES':'Por Título','FR':'Par titre'},'S_35025':{'text':'By Task','DE':'Nach Aufgabe','stringKey':35025,'ES':'Por tarea','FR':'Par tâche'},'S_35038':{'text':'Changes Only','DE':'Nur Änderungen','stringKey':35038,'ES':'Sólo cambios','FR':'Changements seulement'},'S_35032':{'text':'write off','DE':'abschreiben','stringKey':35032,'ES':'cancelar','FR':'radier'},'S_35033':{'text':'transfers','DE':'Transfers','stringKey':35033,'ES':'Transferencias','FR':'Transferts'},'S_35030':{'text':', ','DE':', ','stringKey':35030,'ES':', ','FR':', '},'S_35031':{'text':'mark as billed','DE':'Marke als abgerechnet','stringKey':35031,'ES':'marca como se factura','FR':'marque telle que facturée'},'S_35036':{'text':'do not bill','DE':'nicht in Rechnung stellen','stringKey':35036,'ES':'no facturar','FR':'ne pas facturer'},'S_35037':{'text':')','DE':')','stringKey':35037,'ES':')','FR':')'},'S_35034':{'text':'mark on hold','DE':'Markierung in der Warteschleife','stringKey':35034,'ES':'marca en espera','FR':'marque en attente'},'S_35035':{'text':'mark as billable','DE':'als rechnungsfähig markieren','stringKey':35035,'ES':'marca como facturable','FR':'marque comme facturable'}}")

      Dim blnSaveAndExport As Boolean = u.OverrideBlank(request("aspxCaller"), False, "")
      '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      'LOAD THE COMMON REPORT DEFINITION REQUIREMENTS
      ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      If Not initReport(request, blnSaveAndExport, False) Then
        Return response
      End If

      reportName = "BillingWorksheets"
      ' rpt starts empty and acts only as the container into which each worksheet's rendered pages
      ' are appended in the loop below.
      rpt = New GrapeCity.ActiveReports.SectionReport()

      ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      ' Local vars used in the report
      ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      Dim bShowDetail As Boolean = False
      Dim iBill As Integer = 0
      Dim iMarkAsBilled As Integer = 0
      Dim iWriteOff As Integer = 0
      Dim iMarkOnHold As Integer = 0
      Dim iMarkAsBillable As Integer = 0
      Dim iTransfers As Integer = 0
      Dim iDoNotBill As Integer = 0
      Dim iChangesOnly As Integer = 0

      ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      'User friendly conditions to show on the report
      ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      Dim sBillingKeys As String = u.OverrideBlank(parms("BillingKeys"), "")
      ' An empty selection stops the run with an error before any query is built.
      If sBillingKeys.Length = 0 Then
        u.ErrorAdd("No Worksheets Selected")
        Return response
      End If

      'Only numeric keys may go into the query
      Dim sKeyParts As String() = sBillingKeys.Split(","c)
      ' Each part must parse as a Long and is rewritten in invariant form, so the list spliced
      ' into the IN clause holds only digits, signs and commas. For example, " 12, 7" becomes
      ' "12,7", while "12,,7" or "12,a" fails on one part and ends the run with the same error as
      ' an empty selection.
      For k As Integer = 0 To sKeyParts.Length - 1
        Dim lngKey As Long
        If Not Long.TryParse(sKeyParts(k).Trim(), lngKey) Then
          u.ErrorAdd("No Worksheets Selected")
          Return response
        End If
        sKeyParts(k) = lngKey.ToString(Globalization.CultureInfo.InvariantCulture)
      Next
      sBillingKeys = String.Join(",", sKeyParts)

      ' DisplayOrder 1 sorts by b.DisplayOrder; any other value sorts by BillingID.
      Dim iDisplayOrder As Integer = u.OverrideBlank(parms("DisplayOrder"), 1, "")
      Dim iDisplayMode As Integer = u.OverrideBlank(parms("DisplayMode"), 1, "")

      ' DisplayMode is also passed to every worksheet report, but only 1, 2 and 3 add a condition
      ' label; other values add none.
      Select Case iDisplayMode
        Case 1
          addCondition("|35025|By Task|", 100)
        Case 2
          addCondition("|35026|By Service|", 100)
        Case 3
          addCondition("|35027|By Title|", 100)
      End Select

      ' Each flag defaults to 0 when blank. Below, only a value of exactly 1 lists an option,
      ' while ChangesOnly is tested separately for any non-zero value.
      iBill = u.OverrideBlank(parms("Bill"), 0, "")
      iMarkAsBilled = u.OverrideBlank(parms("MarkAsBilled"), 0, "")
      iWriteOff = u.OverrideBlank(parms("WriteOff"), 0, "")
      iTransfers = u.OverrideBlank(parms("Transfers"), 0, "")
      iMarkOnHold = u.OverrideBlank(parms("MarkOnHold"), 0, "")
      iMarkAsBillable = u.OverrideBlank(parms("MarkAsBillable"), 0, "")
      iDoNotBill = u.OverrideBlank(parms("DoNotBill"), 0, "")
      iChangesOnly = u.OverrideBlank(parms("ChangesOnly"), 0, "")

      ' The parenthesised list opens when any flag other than ChangesOnly is set. bShowDetail
      ' records whether an item was already written, so ", " goes only between items. For Bill=1
      ' and WriteOff=1 the conditions added are "Show Details (", "bill", ", ", "write off", ")".
      If (iBill + iMarkAsBilled + iWriteOff + iTransfers + iMarkOnHold + iMarkAsBillable + iDoNotBill) > 0 Then

        addCondition("|35028|Show Details (|", 100)

        If iBill = 1 Then
          addCondition("|35029|bill|", 100)
          bShowDetail = True
        End If
        If iMarkAsBilled = 1 Then
          If bShowDetail Then
            addCondition("|35030|, |", 100)
          End If
          addCondition("|35031|mark as billed|", 100)
          bShowDetail = True
        End If
        If iWriteOff = 1 Then
          If bShowDetail Then
            addCondition("|35030|, |", 100)
          End If
          addCondition("|35032|write off|", 100)
          bShowDetail = True
        End If
        If iTransfers = 1 Then
          If bShowDetail Then
            addCondition("|35030|, |", 100)
          End If
          addCondition("|35033|transfers|", 100)
          bShowDetail = True
        End If
        If iMarkOnHold = 1 Then
          If bShowDetail Then
            addCondition("|35030|, |", 100)
          End If
          addCondition("|35034|mark on hold|", 100)
          bShowDetail = True
        End If
        If iMarkAsBillable = 1 Then
          If bShowDetail Then
            addCondition("|35030|, |", 100)
          End If
          addCondition("|35035|mark as billable|", 100)
          bShowDetail = True
        End If
        If iDoNotBill = 1 Then
          If bShowDetail Then
            addCondition("|35030|, |", 100)
          End If
          addCondition("|35036|do not bill|", 100)
          bShowDetail = True
        End If
        addCondition("|35037|)|", 100)
      End If

      If iChangesOnly <> 0 Then
        addCondition("|35038|Changes Only|", 100)
      End If

      ' Returns every billing column plus three display names. The client name always yields text
      ' because each part is null-checked separately, e.g. "C01 - " when CompanyName is null. The
      ' project and approver names are null-checked as a whole, so under SQL Server's default null
      ' concatenation a missing part leaves the whole name empty.
      Dim sSQL As String
      sSQL = "Select b.* "
      sSQL &= " ,isnull(c.CustomerID, '') + ' - ' + isnull(c.CompanyName, '') as ClientFullName "
      sSQL &= " ,isnull(p.ProjectNumber + ' - ' + p.ProjectName, '') as ProjectFullName "
      sSQL &= " ,isnull(u.FirstName + ' ' + u.LastName, '') as ApproverFullName "
      sSQL &= " from tBilling b (nolock) "
      sSQL &= " inner join tCompany c (nolock) on b.ClientKey = c.CompanyKey "
      sSQL &= " left join tProject p (nolock) on b.ProjectKey = p.ProjectKey "
      sSQL &= " left join tUser u (nolock) on b.Approver = u.UserKey "
      sSQL &= " WHERE b.BillingKey IN (" & sBillingKeys & ") "
      ' The inner join drops worksheets whose client has no tCompany row, and this filter drops
      ' worksheets without a positive project key, so a selection made only of such worksheets
      ' ends in the no-data error below.
      sSQL &= " AND ISNULL(b.ProjectKey, 0) > 0"

      If iDisplayOrder = 1 Then     'By task number
        sSQL &= " Order By b.DisplayOrder "
      Else 'By invoice number
        sSQL &= " Order By b.BillingID "
      End If

      d.RemoveParameters(False)

      dv = d.ExecuteDataView(CommandType.Text, sSQL)
      ' When nothing is populated, no worksheet is rendered and the error below is recorded
      ' instead, which also keeps the export from running.
      If d.Populated Then

        For Each drv As DataRowView In dv

          Dim lngBillingKey As Long = u.OverrideNull(drv("BillingKey"), 0)
          ' A new report instance is created for each worksheet. It is held as Object, so the
          ' property assignments below are late bound and resolved at run time.
          Dim oReport As Object = New rptBillingWorksheets()

          'Use the DataView RowFilter to set the report to filter the datasource for just data to just this worksheet
          dv.RowFilter = "BillingKey = " & lngBillingKey

          ' Every worksheet report receives the same options and the same conditions text, so each
          ' header describes the whole selection rather than its own worksheet.
          oReport.iDisplayMode = iDisplayMode
          oReport.iBill = iBill
          oReport.iMarkAsBilled = iMarkAsBilled
          oReport.iWriteOff = iWriteOff
          oReport.iMarkOnHold = iMarkOnHold
          oReport.iMarkAsBillable = iMarkAsBillable
          oReport.iTransfers = iTransfers
          oReport.iChangesOnly = iChangesOnly
          oReport.conditions = conditions
          oReport.culture = culture
          oReport.DataSource = dv

          ' Rendering happens while the filter still names this worksheet's key. The pages are
          ' then copied into rpt in loop order, so the merged output follows the ORDER BY chosen
          ' above.
          runOnly(oReport)

          If oReport IsNot Nothing Then

            rpt.Document.Pages.AddRange(oReport.Document.Pages)

          End If

        Next

      Else
        ' This single error covers both an empty result and a selection whose rows were all
        ' removed by the project filter.
        appendError("No Data Found Or Just A Master WorkSheet Was Selected", "row", "", "")  'otherwise generate error
      End If

      ' Export runs only without recorded errors, while setEndTime and the return run either way.
      If Not errorsExist Then
        exportOnly()

      End If

      setEndTime()
      Return response

    End Function

  End Class

End Namespace
