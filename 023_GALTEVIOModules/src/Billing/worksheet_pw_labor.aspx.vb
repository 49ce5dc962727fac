' Writes off part of the hours on one time entry within a billing. The first request loads the
' entry's original actual hours with spBillingEditTimeGet and sets the hours to write off to 0.
' The time key, original hours and billing key are passed to the form with AddField, and ReadForm
' reads them back. On postback, UpdateTime validates the input, calls spBillingTimeWriteOff, and
' turns negative return codes into error messages. The closing script is registered only when no
' errors have been recorded. A second tab links back to the edit page for the same entry.
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework
Imports u = GALTEVIO.Framework.Utilities

Namespace Billing

  Partial Public Class worksheet_pw_labor
    Inherits Page

    Protected msTimeKey As String
    Protected mdHours As Double
    Protected mdOrigHours As Double
    Protected mlWriteOffReasonKey As Long
    Protected msEditComments As String
    Protected mlBillingKey As Long
    Protected mdtePostingDate As String = Now.ToShortDateString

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

      DualModeQS = True

      UsingCalendar = True
      InitPage("billingedittran")

      If IsPostBack Then
        ReadForm()
        ' Errors from reading the form, such as non-numeric hours or a bad date, stop the update.
        ' Errors added by UpdateTime are checked again below, so the popup stays open to show
        ' them.
        If u.ErrorCount = 0 Then
          UpdateTime()
          If u.ErrorCount = 0 Then
            RegisterClientScriptBlock("close", f.CloseScript("Form1"))
          End If
        End If
      Else
        msTimeKey = u.OverrideBlank(QS("Key", False))
        mlBillingKey = u.OverrideBlank(QS("BillingKey", False), 0, "")
        GetData()
      End If
      ctlFormButtons.AddButton("  Save  ")
      With ctlFormTabs
        .Theme = mlTheme
        .CCSection = Framework.Controls.CCSection.Billing

        ' Passes both the time key and the billing key, so the edit page opens on the same entry.
        .AddTab("Edit Labor Entry", u.BuildLink("worksheet_editlabor.aspx", "Key=" & msTimeKey & "&BillingKey=" & mlBillingKey, False), 80, False)
        .AddSelectedTab("Partial Write Off", 80)
      End With
      SetFocus("Hours")

      AddField("TimeKey", msTimeKey)
      ' Posted back so that ValidateForm can compare against the original hours without querying
      ' them again.
      AddField("OrigHours", mdOrigHours)
      AddField("BillingKey", mlBillingKey)
    End Sub

    Private Sub GetData()
      d.RemoveParameters(False)
      d.AddParameter("@TimeKey", msTimeKey, 0, 0)
      d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
      Dim dr As DataRow = d.ExecuteDataRow("spBillingEditTimeGet")
      If d.Populated Then
        mdOrigHours = u.OverrideNull(dr("ActualHours"), 0, 3)
        ' The hours to write off start at 0, not at the original hours.
        mdHours = 0
      End If

    End Sub

    Private Sub ReadForm()

      msTimeKey = u.OverrideBlank(Request.Form("TimeKey"))
      mlBillingKey = u.OverrideBlank(Request.Form("BillingKey"), 0, "")
      ' Hours are assigned only when the value is numeric. Otherwise mdHours keeps its 0 default
      ' and the validation message has already been recorded.
      If u.ValidateNumber(Request.Form("Hours"), "The hours entered are not numeric") Then
        mdHours = u.OverrideBlank(Request.Form("Hours"), 0, "", 3)
      End If
      mdOrigHours = u.OverrideBlank(Request.Form("OrigHours"), 0, "", 3)
      mlWriteOffReasonKey = u.OverrideBlank(Request.Form("WriteOffReasonKey"), 0, "")
      msEditComments = u.OverrideBlank(Request.Form("EditComments"))

      ' Unlike the mass change page, this date gets an error message, and there is no fallback to
      ' today.
      mdtePostingDate = u.ToSystemDate(Request.Form("WOPostingDate"), "The posting date is not a valid date", -1)

    End Sub

    Private Function ValidateForm() As Boolean
      ' The value must be at least 0 and strictly below the original hours. With 8 original hours,
      ' 7.5 passes, while 8 or -1 is rejected.
      If mdHours < 0 Then
        u.ErrorAdd("The hours must be non negative")
      ElseIf mdHours >= mdOrigHours Then
        u.ErrorAdd("The hours to write off must be less than the original hours")
      End If
      u.Required(mdtePostingDate, "A Posting Date is required")
      If u.ErrorCount = 0 Then
        Return True
      Else
        Return False
      End If
    End Function

    Private Sub UpdateTime()

      If ValidateForm() Then
        d.RemoveParameters(False)
        d.AddParameter("@TimeKey", msTimeKey, 0, 0)
        d.AddParameter("@WriteOffHours", SqlDbType.Decimal, 16, u.DBValue(mdHours), 0, 0)
        d.AddParameter("@WriteOffReasonKey", u.DBValue(mlWriteOffReasonKey, 0), 0, 0)
        d.AddParameter("@UserKey", s.UserKey, 0, 0)
        d.AddParameter("@EditComments", Left(msEditComments, 2000), 0, 0)
        d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdtePostingDate), 0, 0)
        d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
        d.ExecNonQuery("spBillingTimeWriteOff")
        ' Only negative return codes are errors. -2 means the entry was already transferred or
        ' adjusted, -3 means it could not be adjusted, and -1 or any other negative value gives
        ' the generic retry message.
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -1
              u.ErrorAdd("An unexpected error occurred, try again")
            Case -2
              u.ErrorAdd("The time entry is already transfered or adjusted")
            Case -3
              u.ErrorAdd("The time entry could not be adjusted")
            Case Else
              u.ErrorAdd("An unexpected error occurred, try again")
          End Select
        End If
      End If

    End Sub

    Protected Function WriteOffReasonDD() As String

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
      d.AddParameter("@WriteOffReasonKey", mlWriteOffReasonKey, 0, 0)
      ' Lists the active write-off reasons with the currently chosen key selected, the same way
      ' the mass change popup does.
      Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptWriteOffReasonGetActiveList"), "ReasonName", "WriteOffReasonKey", "", ""), mlWriteOffReasonKey)

    End Function

  End Class

End Namespace
