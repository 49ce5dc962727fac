' Builds a printed job jacket for one project: a header with client, company and key-people
' details, plus optional subreports for custom fields, schedule tasks and spec sheets. At report
' start the record's fields fill the header. The shared data object then runs the custom field,
' task and spec sheet queries, and each result goes to its own subreport along with the caller's
' show options. Before each detail print, PositionFields restacks the text boxes one under another
' so grown content does not overlap. The caller must assign the session and the public options
' before the report runs, because report start reads them.
Namespace Reports.StandardReports
Public Class rptJobJacket
    ''' <summary>
    ''' Single data access object shared by GetCF and report start; each query clears its parameters
    ''' first so one query's parameters do not carry into the next.
    ''' </summary>
    Dim d As New GALTEVIO.Framework.DAL()
    ''' <summary>
    ''' Session that supplies customizations, rights and language strings; report start reads it and
    ''' hands it to the task subreport, so it has to be assigned before the report runs.
    ''' </summary>
    Public s As GALTEVIO.Framework.DBSession 'database open
    Public miShowSummaryTasksOnly As Integer = 1 'integer (not a boolean due to the fact that it passes as string)
    ''' <summary>
    ''' The show flags use 1 to show and 0 to hide; they are assigned straight to Visible, where any
    ''' nonzero value counts as True.
    ''' </summary>
    Public miShowCF As Integer = 1
    Public miShowDescription As Integer = 1
    Public miShowSchedule As Integer = 1
    Public miShowSpecSheet As Integer = 1
    ''' <summary>
    ''' Comma-separated spec sheet keys; entries that don't parse as Long are dropped before the
    ''' query is built.
    ''' </summary>
    Public msSpecSheetKeys As String = ""
    ''' <summary>
    ''' Both of these values are copied onto the spec sheet subreport at report start.
    ''' </summary>
    Public printFormat As Boolean = True
    Public specPageBreak As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' Hands the translation table to loadLanguage after InitializeComponent, so the controls
        ' named in the table already exist when it is applied.
        loadLanguage("{'Field52':{},'txtClient':{},'txtComment6':{},'txtComment7':{},'txtComment4':{},'txtComment5':{},'txtComment9':{},'txtComment3':{},'txtAddress':{},'txtComment1':{},'txtSubject7':{},'txtSubject4':{},'txtSubject5':{},'txtSubject2':{},'txtSubject3':{},'TextBox1':{'FR':'Cellule','stringKey':34256,'text':'Cell','ES':'celda','DE':'Zelle'},'txtSubject1':{},'TextBox2':{},'TextBox3':{'FR':'Nom de la campagne','stringKey':34257,'text':'Campaign Name','ES':'Nombre de la campaña','DE':'Kampagnenname'},'TextBox34':{'FR':'Téléphone','stringKey':34258,'text':'Phone','ES':'Teléfono','DE':'Telefon'},'txtSubject8':{},'lblProject':{'FR':'Configuration du projet','stringKey':34259,'text':'Project Setup','ES':'Configuración del proyecto','DE':'Projekt-Setup'},'txtStatusNotes':{},'txtDatePrinted':{},'txtComment2':{},'TextBox33':{'FR':'Contact','stringKey':34271,'text':'Contact','ES':'Contacto','DE':'Kontakt'},'txtCreativeBrief':{'FR':'Mémoire créative','stringKey':34261,'text':'Creative Brief','ES':'Resumen creativo','DE':'Creative Brief'},'txtCompanyName':{},'TextBox28':{'FR':'Date d’échéance','stringKey':34262,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'TextBox29':{'FR':'Adresse','stringKey':34263,'text':'Address','ES':'Dirección','DE':'Adresse'},'txtSubject11':{},'txtPageNumber':{'FR':'#','stringKey':34264,'text':'#','ES':'#','DE':'#'},'Q35':{},'Q34':{},'TextBox35':{'FR':'Fax','stringKey':34260,'text':'Fax','ES':'Fax','DE':'Fax'},'TextBox36':{'FR':'email','stringKey':34267,'text':'Email','ES':'Correo electrónico','DE':'E-Mail'},'TextBox30':{'FR':'Bureau','stringKey':34268,'text':'Office','ES':'Oficina','DE':'Büro'},'TextBox31':{'FR':'Gestionnaire de compte','stringKey':34269,'text':'Account Manager','ES':'Gerente de cuenta','DE':'Account Manager'},'TextBox26':{'FR':'Numéro de projet du client','stringKey':34265,'text':'Client\'s Project Number','ES':'Número de proyecto del cliente','DE':'Projektnummer des Kunden'},'txtPageCount':{'FR':'M','stringKey':34254,'text':'m','ES':'M','DE':'M'},'TextBox4':{},'Q11':{},'Total':{},'txtComment11':{},'txtComment10':{},'txtSubject9':{},'Percentage':{},'TextBox27':{'FR':'Date de début','stringKey':34266,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'txtSubject10':{},'txtSubject6':{},'txtSubject12':{},'txtDescription':{},'Field19':{},'txtStatus':{},'TextBox44':{'FR':'Statut','stringKey':34272,'text':'Status','ES':'Estado','DE':'Status'},'TextBox45':{'FR':'Description du projet','stringKey':34255,'text':'Project Description','ES':'Descripción del proyecto','DE':'Projektbeschreibung'},'TextBox46':{},'TextBox47':{'FR':'Type de projet','stringKey':34273,'text':'Project Type','ES':'Tipo de proyecto','DE':'Projekttyp'},'TextBox40':{},'TextBox32':{'FR':'Client','stringKey':34270,'text':'Client','ES':'Cliente','DE':'Kunde'},'txtComment12':{},'Q33':{},'txtComment8':{}}")
    End Sub


    'Best practice is to add any "show" options here and handle the visibility logic in the PositionFields sub
    Private Sub Detail_Before_Print(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.BeforePrint
        ' Layout is redone on every detail print rather than once, so positions follow the heights
        ' the fields have at that moment.
        PositionFields()
    End Sub

    ''' <summary>
    ''' Shows custom field data in CFSubReport for a field set key; a key of 0 or below, or an empty
    ''' result, hides the subreport. Example: a null CustomFieldKey becomes 0 in report start and
    ''' lands in the final Else.
    ''' </summary>
    Private Sub GetCF(ByVal lCustomFieldKey As Long)
        Dim CFdv As DataView

        If lCustomFieldKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@ObjectFieldSetKey", lCustomFieldKey)
            d.AddParameter("@PrintMode", 1)
            CFdv = d.ExecuteDataView("spCF_GetFieldData")
            If d.Populated Then

                Dim rptCF As New rptJobJacketCF
                rptCF.DataSource = CFdv
                Me.CFSubReport.Report = rptCF
                ' Even when data is present, the subreport stays hidden if miShowCF is 0.
                CFSubReport.Visible = miShowCF
            Else
                Me.CFSubReport.Visible = False
            End If
        Else
            Me.CFSubReport.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Stacks each control directly under the one above it, so the order of the assignments
    ''' matters: every line reads a Top that was set a line earlier. Example: if TextBox44 starts at
    ''' 1.0 with height 0.2 and txtStatus is 0.3 tall, txtStatus goes to 1.2 and txtStatusNotes to
    ''' 1.5.
    ''' </summary>
    Private Sub PositionFields()
        txtStatus.Top = TextBox44.Top + TextBox44.Height
        txtStatusNotes.Top = txtStatus.Top + txtStatus.Height

        ' TextBox5 heads the key people block, which follows the status notes rather than the
        ' creative brief chain.
        TextBox5.Top = txtStatusNotes.Top + txtStatusNotes.Height

        ' The description starts at the same height as the status, forming a second column; the
        ' creative brief and the subject/comment pairs continue below it.
        txtDescription.Top = txtStatus.Top

        txtCreativeBrief.Top = txtDescription.Top + txtDescription.Height

        txtSubject1.Top = txtCreativeBrief.Top + txtCreativeBrief.Height
        txtComment1.Top = txtSubject1.Top + txtSubject1.Height
        txtSubject2.Top = txtComment1.Top + txtComment1.Height
        txtComment2.Top = txtSubject2.Top + txtSubject2.Height
        txtSubject3.Top = txtComment2.Top + txtComment2.Height
        txtComment3.Top = txtSubject3.Top + txtSubject3.Height
        txtSubject4.Top = txtComment3.Top + txtComment3.Height
        txtComment4.Top = txtSubject4.Top + txtSubject4.Height
        txtSubject5.Top = txtComment4.Top + txtComment4.Height
        txtComment5.Top = txtSubject5.Top + txtSubject5.Height
        txtSubject6.Top = txtComment5.Top + txtComment5.Height
        txtComment6.Top = txtSubject6.Top + txtSubject6.Height
        txtSubject7.Top = txtComment6.Top + txtComment6.Height
        txtComment7.Top = txtSubject7.Top + txtSubject7.Height
        txtSubject8.Top = txtComment7.Top + txtComment7.Height
        txtComment8.Top = txtSubject8.Top + txtSubject8.Height

        txtSubject9.Top = txtComment8.Top + txtComment8.Height
        txtComment9.Top = txtSubject9.Top + txtSubject9.Height
        txtSubject10.Top = txtComment9.Top + txtComment9.Height

        txtComment10.Top = txtSubject10.Top + txtSubject10.Height
        txtSubject11.Top = txtComment10.Top + txtComment10.Height
        txtComment11.Top = txtSubject11.Top + txtSubject11.Height
        txtSubject12.Top = txtComment11.Top + txtComment11.Height
        txtComment12.Top = txtSubject12.Top + txtSubject12.Height

        ' Each key person name shares its label's Top so the two sit on one row; the rows stack by
        ' label height only.
        KeyPeopleLabel1.Top = TextBox5.Top + TextBox5.Height
        KeyPeople1Name.Top = KeyPeopleLabel1.Top
        KeyPeopleLabel2.Top = KeyPeopleLabel1.Top + KeyPeopleLabel1.Height
        KeyPeople2Name.Top = KeyPeopleLabel2.Top
        KeyPeopleLabel3.Top = KeyPeopleLabel2.Top + KeyPeopleLabel2.Height
        KeyPeople3Name.Top = KeyPeopleLabel3.Top
        KeyPeopleLabel4.Top = KeyPeopleLabel3.Top + KeyPeopleLabel3.Height
        KeyPeople4Name.Top = KeyPeopleLabel4.Top
        KeyPeopleLabel5.Top = KeyPeopleLabel4.Top + KeyPeopleLabel4.Height
        KeyPeople5Name.Top = KeyPeopleLabel5.Top
        KeyPeopleLabel6.Top = KeyPeopleLabel5.Top + KeyPeopleLabel5.Height
        KeyPeople6Name.Top = KeyPeopleLabel6.Top

    End Sub


    Private Sub rptJobJacket_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        Dim dv As DataView
        Dim rpt As rptJobJacketTasks
        Dim SpecSheetSubRpt As rptSpecSheetSub

        ' Without the legacycreativebrief customization, the creative brief and all twelve
        ' subject/comment pairs are hidden; PositionFields still positions them.
        Dim spHasCreativeBrief As String = "legacycreativebrief"
        If Not s.HasCustomization(spHasCreativeBrief) Then
            txtCreativeBrief.Visible = False
            txtSubject1.Visible = False
            txtComment1.Visible = False
            txtSubject2.Visible = False
            txtComment2.Visible = False
            txtSubject3.Visible = False
            txtComment3.Visible = False
            txtSubject4.Visible = False
            txtComment4.Visible = False
            txtSubject5.Visible = False
            txtComment5.Visible = False
            txtSubject6.Visible = False
            txtComment6.Visible = False
            txtSubject7.Visible = False
            txtComment7.Visible = False
            txtSubject8.Visible = False
            txtComment8.Visible = False
            txtSubject9.Visible = False
            txtComment9.Visible = False
            txtSubject10.Visible = False
            txtComment10.Visible = False
            txtSubject11.Visible = False
            txtComment11.Visible = False
            txtSubject12.Visible = False
            txtComment12.Visible = False
        End If

        txtDatePrinted.Text = datePrinted
        ' Example: project number 1001 with the name Launch shows as "1001 - Launch".
        lblProject.Text = Fields.Item("ProjectNumber").Value & " - " & Fields.Item("ProjectName").Value
        'Client Header
        txtAddress.Text = GALTEVIO.Reports.Framework.Common.FormatAddress(Fields.Item("Address1").Value, Fields.Item("Address2").Value, Fields.Item("Address3").Value, Fields.Item("City").Value, Fields.Item("State").Value, Fields.Item("PostalCode").Value, Fields.Item("Country").Value)

        If Helper.OverrideBlank(Fields.Item("LoggedCompanyName").Value, "").Length > 0 Then
            txtCompanyName.Text = Fields.Item("LoggedCompanyName").Value
        End If

        ' Checked after the logged company name, so when both are non-blank the GL company name is
        ' the one shown.
        If Helper.OverrideBlank(Fields.Item("GLCompanyName").Value, "").Length > 0 Then
            txtCompanyName.Text = Fields.Item("GLCompanyName").Value
        End If

        ' Set when any of the six key people has a non-blank name, which then shows the TextBox5
        ' heading. These blocks only turn controls on, so anything not switched on keeps its
        ' designed visibility.
        Dim bHasKeyPeople As Boolean = False
        If Helper.OverrideBlank(Fields.Item("KeyPeople1Name").Value, "").Length > 0 Then
            If Not (bHasKeyPeople) Then
                bHasKeyPeople = True
            End If
            KeyPeopleLabel1.Text = s.LangS("KeyUser1")
            KeyPeopleLabel1.Visible = True
            KeyPeople1Name.Visible = True
        End If
        If Helper.OverrideBlank(Fields.Item("KeyPeople2Name").Value, "").Length > 0 Then
            If Not (bHasKeyPeople) Then
                bHasKeyPeople = True
            End If
            KeyPeopleLabel2.Text = s.LangS("KeyUser2")
            KeyPeopleLabel2.Visible = True
            KeyPeople2Name.Visible = True
        End If

        If Helper.OverrideBlank(Fields.Item("KeyPeople3Name").Value, "").Length > 0 Then
            If Not (bHasKeyPeople) Then
                bHasKeyPeople = True
            End If
            KeyPeopleLabel3.Text = s.LangS("KeyUser3")
            KeyPeopleLabel3.Visible = True
            KeyPeople3Name.Visible = True
        End If
        If Helper.OverrideBlank(Fields.Item("KeyPeople4Name").Value, "").Length > 0 Then
            If Not (bHasKeyPeople) Then
                bHasKeyPeople = True
            End If
            KeyPeopleLabel4.Text = s.LangS("KeyUser4")
            KeyPeopleLabel4.Visible = True
            KeyPeople4Name.Visible = True
        End If
        If Helper.OverrideBlank(Fields.Item("KeyPeople5Name").Value, "").Length > 0 Then
            If Not (bHasKeyPeople) Then
                bHasKeyPeople = True
            End If
            KeyPeopleLabel5.Text = s.LangS("KeyUser5")
            KeyPeopleLabel5.Visible = True
            KeyPeople5Name.Visible = True
        End If
        If Helper.OverrideBlank(Fields.Item("KeyPeople6Name").Value, "").Length > 0 Then
            If Not (bHasKeyPeople) Then
                bHasKeyPeople = True
            End If
            KeyPeopleLabel6.Text = s.LangS("KeyUser6")
            KeyPeopleLabel6.Visible = True
            KeyPeople6Name.Visible = True
        End If

        If bHasKeyPeople = True Then
            TextBox5.Visible = True
        End If

        'Get Custom Fields
        GetCF(Helper.OverrideNull(Fields.Item("CustomFieldKey").Value, 0L))

        'Tasks
        Dim strSQL As String

        ' Clears the parameters GetCF added before the plain text task query runs on the same
        ' object.
        d.RemoveParameters()

        ' ProjectKey passes through OverrideNull as a Long, so a null key becomes 0 in the query
        ' text; only rows with ScheduleTask = 1 are read, in ProjectOrder.
        strSQL = "Select * from vTaskSummary (nolock) Where ScheduleTask = 1 and ProjectKey = " & Helper.OverrideNull(Fields.Item("ProjectKey").Value, 0L) & " order by ProjectOrder"
        dv = d.ExecuteDataView(CommandType.Text, strSQL)


        Dim rollupfilter As String = "MoneyTask = 1"
        ' Runs before the RowFilter below: a DataView filter hides rows from the view, so a rollup
        ' done afterwards would not see the child tasks the filter removes.
        Helper.RollupValues(dv, "TaskKey", "SummaryTaskKey", "EstHours", "EstHours", rollupfilter)


        If Me.miShowSummaryTasksOnly = 1 Then
            ' Keeps tasks with TaskType 1 plus top-level tasks (SummaryTaskKey 0); the task
            ' subreport is also given the same flag.
            dv.RowFilter = "TaskType = 1 Or SummaryTaskKey = 0 "
        End If

        'Hide Tasks
        srTasks.Visible = False
        ' Tasks need the prjviewtasks right, or a client/vendor login that also holds
        ' client_schedule; VB's Or and And evaluate both sides.
        If s.Right("prjviewtasks") Or (s.ClientVendorLogin And s.Right("client_schedule")) Then
            ' Here d.Populated reflects the task query, the last call made on d; an empty view
            ' also keeps srTasks hidden.
            If d.Populated Then
                If dv.Count > 0 Then
                    ' Once the rights and the rows are present, only the schedule option decides
                    ' visibility.
                    srTasks.Visible = Me.miShowSchedule
                    rpt = New rptJobJacketTasks
                    rpt.miShowSummaryTasksOnly = Me.miShowSummaryTasksOnly
                    rpt.s = s
                    rpt.mlProjectKey = Fields.Item("ProjectKey").Value
                    rpt.DataSource = dv
                    srTasks.Report = rpt
                End If
            End If
        End If



        SpecSheetSubRpt = New rptSpecSheetSub

        Try
            'Only numeric keys are passed on to the query
            Dim safeSpecSheetKeys As String = ""
            ' Example: "12, x,7" yields ",12,7" and the query becomes "in (0,12,7)", while an
            ' empty key string yields "in (0)". The leading 0 keeps the IN list well-formed when
            ' no key parses.
            For Each sKey As String In Split(msSpecSheetKeys, ",")
                Dim lKey As Long
                If Long.TryParse(Trim(sKey), lKey) Then
                    safeSpecSheetKeys &= "," & lKey
                End If
            Next
            Dim specSheetSQL As String = String.Concat("Select ss.* From tSpecSheet ss (nolock) where SpecSheetKey  in (0", safeSpecSheetKeys, ") Order by DisplayOrder")
            Dim specSheetdv As DataView = d.ExecuteDataView(CommandType.Text, specSheetSQL)

            ' If the spec sheet query returns nothing, srSpec is hidden whatever miShowSpecSheet
            ' says.
            If d.Populated Then
                srSpec.Report = Nothing
                SpecSheetSubRpt.DataSource = specSheetdv
                SpecSheetSubRpt.printFormat = Me.printFormat
                SpecSheetSubRpt.specPageBreak = Me.specPageBreak
                srSpec.Report = SpecSheetSubRpt
                srSpec.Visible = miShowSpecSheet
            Else
                srSpec.Visible = False
            End If
        Catch ex As Exception

        End Try
        ' Set outside the Try, so the description visibility applies even if the spec sheet query
        ' throws.
        TextBox45.Visible = miShowDescription
        txtDescription.Visible = miShowDescription

    End Sub

    ''' <summary>
    ''' Runs each time the report footer formats, keeping srImages hidden whatever its design-time
    ''' setting.
    ''' </summary>
    Private Sub ReportFooter1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportFooter1.Format
        'Hide Images Subreport
        srImages.Visible = False
    End Sub

    Private Sub ReportHeader1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportHeader1.Format


    End Sub


End Class
End Namespace
