' Builds a request for the custom sales journal report. The first visit proposes a range from the
' start of the current month to today. A postback reads the form in InputValid, checks the client
' and both dates, and on success sends the values to rptPNSalesJournal. The group-by, export-type
' and class lists are built from the same fields that InputValid fills.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports System.Web.UI.HtmlControls
Imports WJ.Classes
Imports GALTEVIO.Reports

Namespace Reports
Public Class PN_SalesJournal
    Inherits GALTEVIO.Framework.ReportPage

    ''' <summary>
    ''' A new page object is built for each request, so these fields start from their initial values
    ''' every time, and on a postback only InputValid sets them.
    ''' </summary>
    Protected miGroupBy As Short
    Protected msClientID As String
    Protected mlClientKey As Long
    Protected mdteStartDate As String
    Protected mdteEndDate As String
    Protected mlClassKey As Long = 0
    Protected miExportType As Short = 2

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UsingCalendar = True

        InitPage("partnersnapierSalesJournal", "")

        If IsPostBack Then
            If InputValid() Then
                AddParam("ExportType", miExportType)
                AddParam("GroupBy", miGroupBy)
                AddParam("ClientKey", mlClientKey)
                AddParam("ClientID", msClientID)
                AddParam("ClassKey", mlClassKey)
                AddParam("StartDate", mdteStartDate)
                AddParam("EndDate", mdteEndDate)


                RunReport("rptPNSalesJournal")
            End If 'Input Valid
        Else

            ' The default range runs from the first of the current month through today. The start
            ' string is always in month/day/year order whatever the culture; in March, for
            ' example, it reads 3/1 followed by the year.
            mdteEndDate = Now.ToShortDateString
            mdteStartDate = Month(Now) & "/1/" & Year(Now)

        End If

        With ctlFormTabs
            .AddCrumb("Custom Sales Journal", "")
            .CCSection = CCSection.Staff
            .Theme = mlTheme
        End With

        AddSecondButton()
        With ctlFormButtons
            .AddButton("Run Report")
        End With

    End Sub

    Function InputValid() As Boolean
        ' The No Grouping option posts an empty value, and 0 is the default passed to
        ' OverrideBlank, while choosing Client gives 201.
        miGroupBy = u.OverrideBlank(Request.Form("GroupBy"), 0, "")
        miExportType = u.OverrideBlank(Request.Form("ExportType"), 2, "")

        msClientID = u.OverrideBlank(Request.Form("ClientID"))
        ' Both dates are converted with the session culture before they are checked, and an empty
        ' result is treated below as a missing date.
        mdteStartDate = u.ToSystemDate(Request.Form("StartDate"), "", s.Culture)
        mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "", s.Culture)
        mlClassKey = u.OverrideBlank(Request.Form("ClassKey"), 0, "")

        ' An entered client ID must resolve to a nonzero key. When no ID is entered, the key is
        ' set to 0 explicitly.
        If msClientID.Length > 0 Then
            mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
            If mlClientKey = 0 Then
                u.ErrorAdd("The " & s.LangS("Client") & " ID entered is not valid")
            End If
        Else
            mlClientKey = 0
        End If

        'Start date first
        If Len(mdteStartDate) > 0 Then
            ' ValidateDate is called only for a non-empty date. An empty date is reported as
            ' required instead.
            u.ValidateDate(mdteStartDate, "The start date is not a valid date")
        Else
            AppendError("A starting date is required")
        End If


        'End Date Check
        If Len(mdteEndDate) > 0 Then
            u.ValidateDate(mdteEndDate, "The end date is not a valid date")
        Else
            AppendError("A end date is required")
        End If

        ' Any error from the client check or the date checks stops the report from running.
        If u.ErrorCount = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Function ExportTypeDD() As String
        Return u.DDSetSelected("<option value='2'>PDF</option>" & _
                                "<option value='4'>Excel</option>", miExportType)
    End Function

    ''' <summary>
    ''' The option values are the codes sent as GroupBy, and the Client label is looked up through
    ''' LangS.
    ''' </summary>
    Function GroupByDD() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" & _
                           "<option value='201'>" & s.LangS("Client") & "</option>" & _
                           "", miGroupBy)
    End Function

    ''' <summary>
    ''' The class list comes fully built from GetClassDD, and mlClassKey is not passed to it.
    ''' </summary>
    Protected Function ClassDD() As String
        Return f.GetClassDD(s.CompanyKey, "", 0)
    End Function

End Class

End Namespace
