' Lets a user approve or reject one change order that is waiting for approval, then emails the
' result to the address stored on the order. On the first request, Page_Load reads the key from
' the query string and loads the order header through GetData. On a postback it reads the approval
' comments, runs Approve or Reject, and queues a script that closes the window. Approve and Reject
' each send the email through SendChangeOrder before they write the new status. Every request then
' rebuilds the buttons, tabs and detail grid. GetData returns the user to the listing page
' whenever the order is missing or its status is not 2.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports System.Web.UI.WebControls

Namespace Approval
Public Class approve_changeorders
    Inherits GALTEVIO.Framework.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Comes from the ChangeOrderKey query string value, and zero means no key was supplied.
    ''' </summary>
    Protected mlChangeOrderKey As Long
    Protected miMode As Short
    Protected msSourceName As String
    Protected msApprovalComments As String
    Protected msProjectName As String
    Protected msChangeOrderNumber As String
    ''' <summary>
    ''' Holds the order date as text, whatever null-replacement call returns, not as a Date.
    ''' </summary>
    Protected mdteChangeOrderDate As String
    Protected msSubject As String
    Protected msDescription As String
    Protected PageList As GALTEVIO.Framework.Controls.DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ClientVendorAllowed = True
        InitPage("", "")
        msListingPage = "approval_list.aspx"
        msSourceName = "Approvals"
        ' A blank or absent query string value becomes 0, which sends a first request back to the
        ' listing page.
        mlChangeOrderKey = u.OverrideBlank(QS("ChangeOrderKey", False), 0, "")
        If Not IsPostBack Then
            If mlChangeOrderKey = 0 Then
                Response.Redirect(msListingPage)
            Else
                GetData()
                mbAddMode = False
            End If
        Else
            ' The comments are read first so that Approve or Reject can pass them to the status
            ' update.
            ReadForm()
            Select Case msCommandButton
                Case "Approve"
                    Approve()
                    ' This only registers the closing script, so the request keeps running through
                    ' the rest of Page_Load.
                    CloseForm()
                Case "Reject"
                    Reject()
                    CloseForm()
            End Select
            ' Refills the display fields on every postback, including one with no recognised
            ' command.
            GetData()
        End If
        With ctlFormButtons
            .AddButton("  Approve  ")
            .AddButton("  Reject  ")
            .StatusMsg = msStatus
        End With
        With ctlFormTabs
            .Theme = mlTheme
            ' A client or vendor login gets the client section of the tabs, and every other login
            ' gets the staff section.
            If s.ClientVendorLogin Then
                .CCSection = GALTEVIO.Framework.Controls.CCSection.Client
            Else
                .CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
            End If
            .AddCrumb("Change Order", "")
        End With
        AddSecondButton()
        GetList()
        AddField("ChangeOrderKey", mlChangeOrderKey)
    End Sub

    ''' <summary>
    ''' Registers client script that closes the browser window once the page is rendered, and does
    ''' not end the request.
    ''' </summary>
    Private Sub CloseForm()
        AddScript("WindowClose", "window.close();")
    End Sub

    Private Sub ClearForm()
    End Sub

    Private Sub ReadForm()
        GetButton("Save", "CommandButton")
        '***** Read Form *********
        msApprovalComments = u.OverrideBlank(Request.Form("ApprovalComments"), "")
    End Sub

    Private Function ValidateForm() As Boolean
        If u.ErrorCount > 0 Then Return False
        Return True
    End Function

    Private Sub Cancel()
        CloseForm()
    End Sub

    ''' <summary>
    ''' Loads the header for mlChangeOrderKey into row and the display fields, turning null columns
    ''' into empty strings and trimming the description.
    ''' </summary>
    Private Sub GetData()
        d.RemoveParameters(False)
        d.AddParameter("@ChangeOrderKey", mlChangeOrderKey, 0, 0)
        row = d.ExecuteDataRow("sptChangeOrderGet")
        If d.Populated Then
            ' Only an order with status 2 may be acted on here, because Approve moves it to 4 and
            ' Reject moves it to 3.
            If row("Status") <> 2 Then
                Response.Redirect(msListingPage)
            End If
            msProjectName = u.OverrideNull(row("ProjectName"), "")
            msChangeOrderNumber = u.OverrideNull(row("ChangeOrderNumber"), "")
            mdteChangeOrderDate = u.OverrideNull(row("ChangeOrderDate"), "")
            msSubject = u.OverrideNull(row("Subject"), "")
            msDescription = u.OverrideNull(row("Description"), "").Trim()
        Else
            ' Without a matching row there is nothing to show, so the user goes back to the
            ' listing page.
            Response.Redirect(msListingPage)
        End If
    End Sub

    Private Sub GetList()
        ' Parameters from earlier calls in this request are cleared so that only the key is sent
        ' to the detail query.
        d.RemoveParameters(False)
        d.AddParameter("@ChangeOrderKey", mlChangeOrderKey, 0, 0)
        PageList.s = s
        PageList.Theme = mlTheme
        PageList.DataSource = d.ExecuteDataView("sptChangeOrderDetailGetViewList")
        PageList.DataBind()
    End Sub

    ''' <summary>
    ''' The email goes out before the status changes because SendChangeOrder calls GetData, which
    ''' redirects unless the status is still 2.
    ''' </summary>
    Private Sub Approve()
        SendChangeOrder(4)
        d.RemoveParameters(False)
        d.AddParameter("@ChangeOrderKey", mlChangeOrderKey, 0, 0)
        d.AddParameter("@Status", 4, 0, 0)
        d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
        d.ExecNonQuery("sptChangeOrderChangeStatus")
        ' Shown in the button bar as the status message when the page renders.
        msStatus = "(Approved)"
    End Sub

    Private Sub Reject()
        ' The same send-then-update order as Approve is needed, with status 3 marking a rejection.
        SendChangeOrder(3)
        d.RemoveParameters(False)
        d.AddParameter("@ChangeOrderKey", mlChangeOrderKey, 0, 0)
        d.AddParameter("@Status", 3, 0, 0)
        d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
        d.ExecNonQuery("sptChangeOrderChangeStatus")
        msStatus = "(Rejected)"
    End Sub

    ''' <summary>
    ''' Builds an HTML summary of the order with its detail lines and totals, and mails it when the
    ''' order row carries an email address, with lStatus 4 meaning approved and any other value
    ''' meaning rejected.
    ''' </summary>
    Private Sub SendChangeOrder(ByVal lStatus As Short)
        Dim ds As Data.DataView
        Dim m As DataRowView
        Dim o As New SMTP(s, Nothing)
        Dim lTotalHours As Double
        Dim dTotalCTC As Double
        Dim sMessage As String

        ' Fills row first so that its ChangeOrderKey can be passed to the detail list query.
        GetData()
        d.RemoveParameters(False)
        d.AddParameter("@ChangeOrderKey", row("ChangeOrderKey"), 0, 0)
        ds = d.ExecuteDataView("sptChangeOrderDetailGetList")
        GetData()

        sMessage = "<html><head><STYLE>"
        sMessage = sMessage & ".formbody { BACKGROUND: #3366cc; FONT: 10px Verdana, Geneva, Arial, Helvetica, sans-serif }"
        sMessage = sMessage & ".formedit { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
        sMessage = sMessage & ".formlabel { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; PADDING-LEFT: 5px }"
        sMessage = sMessage & ".listtopborder { BACKGROUND: #3366cc; COLOR: #ffffff; FONT: bold 11px Geneva, Arial, Helvetica, sans-serif; MARGIN: 0px; PADDING-LEFT: 5px }"
        sMessage = sMessage & ".listheader { COLOR: #ff9933; FONT: bold 12px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
        sMessage = sMessage & "</STYLE></head><body>"
        sMessage = sMessage & "<table width='610' border='0' cellspacing='0' cellpadding='1'><tr><td width='10'>&nbsp;</td><td width='600' class='formbody'>"
        sMessage = sMessage & "<table width='600' border='0' cellspacing='0' cellpadding='0'><tr>"
        sMessage = sMessage & "<td colspan='2' class='listtopborder' height='20' align='center'><b>This Change Order was "
        If lStatus = 4 Then
            ' The timestamp uses the order's TimeZoneIndex, or the SystemTimeZoneIndex app setting
            ' when that column is null.
            sMessage = sMessage & "APPROVED on " & ToLocalTime(Now.ToUniversalTime(), u.OverrideNull(row("TimeZoneIndex"), u.GetAppSetting("SystemTimeZoneIndex")), -1, #1/1/1900#) & " by " & s.UserName
        Else
            sMessage = sMessage & "REJECTED on " & ToLocalTime(Now.ToUniversalTime(), u.OverrideNull(row("TimeZoneIndex"), u.GetAppSetting("SystemTimeZoneIndex")), -1, #1/1/1900#) & " by " & s.UserName
        End If
        sMessage = sMessage & "</b></td></tr><tr>"
        sMessage = sMessage & "<td width='140' class='formlabel' height='20'><b>Date</b></td>"
        sMessage = sMessage & "<td width='460' class='formlabel'><b>" & row("ChangeOrderDate") & "</b></td>"
        sMessage = sMessage & "</tr><tr>"
        sMessage = sMessage & "<td width='140' class='formlabel' height='20'><b>Project Number</b></td>"
        sMessage = sMessage & "<td width='460' class='formlabel' height='20'><b>" & row("ProjectName") & "</b></td></tr><tr>"
        sMessage = sMessage & "<td width='140' class='formlabel' height='20'><b>CO Number</b></td>"
        sMessage = sMessage & "<td width='460' class='formlabel' height='20'><b>" & row("ChangeOrderNumber") & "</b></td></tr><tr>"
        sMessage = sMessage & "<td colspan='2' class='formedit' height='20'><table width='600' border='0' cellspacing='1' cellpadding='0'><tr>"
        sMessage = sMessage & "<td colspan='4' class='formlabel' height='20'><b>" & row("Subject") & "</b></td></tr><tr>"
        ' Windows line breaks in the description become <br> tags so the paragraphs survive in the
        ' HTML mail.
        sMessage = sMessage & "<td colspan='4' class='formlabel' height='20'>" & Replace(u.OverrideNull(row("Description"), ""), vbCrLf, "<br>") & "</td></tr>"
        sMessage = sMessage & "<tr><td width='398' class='listtopborder'>Description</td>"
        sMessage = sMessage & "<td width='95' class='listtopborder'align='center'>Hours</td>"
        sMessage = sMessage & "<td width='99' class='listtopborder' align='center'>Estimate</td></tr>"

        For Each m In ds
            sMessage = sMessage & "<tr><td width='398' class='formlabel' height='20'>" & m("Subject") & "</td>"
            sMessage = sMessage & "<td width='95' class='formlabel' align='right'>" & u.OverrideNull(m("Hours")) & "</td>"
            ' The estimate is expenses plus labor, with null values counted as 0. For example,
            ' expenses of 150.5 and labor of 300 give 450.5, formatted in the user's culture with
            ' 2 decimals.
            sMessage = sMessage & "<td width='99' class='formlabel' align='right'>" & u.FormatCurrency(u.OverrideNull(m("EstExpenses"), 0, 2) + u.OverrideNull(m("EstLabor"), 0, 2), s.Culture, 2) & "</td></tr><tr>"
            ' The extra row for a line's description is added only when that description is not
            ' empty.
            If Len(u.OverrideNull(m("Description"))) > 0 Then
                sMessage = sMessage & "<td colspan='4' class='formlabel'>" & Replace(m("Description"), vbCrLf, "<br>") & "</td></tr>"
            End If
            ' These totals add up the same values shown on each line. For example, lines of 2.5
            ' and 4 hours give 6.5.
            lTotalHours = lTotalHours + u.OverrideNull(m("Hours"), 0, 2)
            dTotalCTC = dTotalCTC + u.OverrideNull(m("EstExpenses"), 0, 2) + u.OverrideNull(m("EstLabor"), 0, 2)
        Next
        sMessage = sMessage & "<tr><td colspan=4 class='formlabel'><hr></td></tr>"
        sMessage = sMessage & "<tr><td width='398' class='formlabel' height='20' align=right><b>Total:</b></td>"
        sMessage = sMessage & "<td width='95' class='formlabel' align='right'>" & lTotalHours & "</td>"
        sMessage = sMessage & "<td width='99' class='formlabel' align='right'>" & u.FormatCurrency(dTotalCTC, s.Culture, 2) & "</td></tr><tr>"
        sMessage = sMessage & "</table></td></tr></table></td></tr></table></body></html>"

        ' With no email address on the order the message is built but not sent, and the status
        ' update still runs in the caller.
        If u.OverrideNull(row("Email")).Length > 0 Then
            With o
                If lStatus = 4 Then
                    .Subject = "Your change order has been approved"
                Else
                    .Subject = "Your change order has been rejected"
                End If
                .AddTo(u.OverrideNull(row("Email")), "")
                ' The mail is sent from the acting user's own address, to the single address taken
                ' from the order.
                .From = s.UserEmail
                .SetHTMLBody(sMessage)
                .SendIndividual = True
                .SendMail("", "", 0)
            End With
        End If
    End Sub
End Class
End Namespace
