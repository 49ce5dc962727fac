' Lets a user apply one mass change to a single billing worksheet. The first request takes the
' billing key from the query string, and GetData fills in the new total and posting date. On
' postback, ReadForm reads the posted values, and the posting date comes from the field that
' matches the chosen option. If no errors have been recorded, sptBillingMassChange runs and the
' client-side ReturnToDetail script is emitted. The billing key is passed to the form with
' AddField on every request, so the postback can read it back from Request.Form.
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework
Imports u = GALTEVIO.Framework.Utilities

Namespace Billing

  Partial Public Class worksheet_masschange_popup
    Inherits Page

    Protected mlBillingKey As Long
    Protected mdNewTotal As Double
    Protected miMassChangeOption As Integer = 0
    Protected msEditComments As String
    ''' <summary>
    ''' Starts as today's short date string. It changes only when GetData reads a default date or
    ''' when option 1 or 2 reads a posted date.
    ''' </summary>
    Protected mdtePostingDate As String = Now.ToShortDateString
    Protected mlWriteOffReasonKey As Long
    Protected miAdjustToBillLaborOnly As Integer = 0

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

      UsingCalendar = True
      InitPage()
      DualModeQS = True


      ' Only the postback path writes anything. The first request just loads values to fill in the
      ' form.
      If IsPostBack Then
        ReadForm()
        If ValidateForm() Then
          MassChange()
          AddScript("ReturnToDetail", "ReturnToDetail();")
        End If
      Else
        mlBillingKey = u.OverrideBlank(QS("BillingKey", False), "")
        GetData()
      End If

      AddSecondButton()
      With ctlFormButtons
        .AddButton("Perform Mass Change")
      End With

      AddField("BillingKey", mlBillingKey)

    End Sub

    Private Sub GetData()
      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey, 0, 0)
      row = d.ExecuteDataRow("sptBillingGet")
      If d.Populated Then
        ' The suggested total is the labor total plus the expense total, with null read as 0. For
        ' example, a null labor total and an expense total of 40 give 40.
        mdNewTotal = u.OverrideNull(row("LaborTotal"), 0, 2) + u.OverrideNull(row("ExpenseTotal"), 0, 2)
        mdtePostingDate = u.OverrideNull(row("DefaultAsOfDate"), Now.ToShortDateString)
      Else
        ' With no billing row, the form opens with a total of 0 and keeps today's posting date.
        mdNewTotal = 0
      End If

    End Sub

    Private Sub ReadForm()

      GetButton("Save", "CommandButton")

      mlBillingKey = u.OverrideBlank(Request.Form("BillingKey"), 0, "")
      mdNewTotal = u.OverrideBlank(Request.Form("NewTotal"), 0, "", 2)
      miMassChangeOption = u.OverrideBlank(Request.Form("MassChangeOption"), 0, "")
      msEditComments = u.OverrideBlank(Request.Form("EditComments"), "")
      mlWriteOffReasonKey = u.OverrideBlank(Request.Form("WriteOffReasonKey"), 0, "")
      miAdjustToBillLaborOnly = u.OverrideBlank(Request.Form("AdjustToBillLaborOnly"), 0, "")

      ' Only options 1 and 2 read a posted date, and each reads its own form field. Options 0 and
      ' 3, and any other value, keep the default date.
      Select Case miMassChangeOption
        Case 0

        Case 1
          'Get the WO Posting Date
          mdtePostingDate = u.ToSystemDate(Request.Form("WOPostingDate"), "", -1)

        Case 2
          'Get the MB Posting Date
          mdtePostingDate = u.ToSystemDate(Request.Form("MBPostingDate"), "", -1)

        Case 3

      End Select
      ' A date field that is blank or cannot be parsed falls back to today, so @PostingDate always
      ' gets a value that IsDate accepts.
      If Not IsDate(mdtePostingDate) Then
        mdtePostingDate = Now.ToShortDateString
      End If

    End Sub

    Public Function ValidateForm() As Boolean
      ' No checks are added here, so only errors already recorded by the utilities while reading
      ' the form can block the change.
      If u.ErrorCount = 0 Then
        Return True
      Else
        Return False
      End If
    End Function

    Public Sub MassChange()

      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey, 0, 0)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@MassChangeOption", SqlDbType.Int, 16, miMassChangeOption, 0, 0)
      d.AddParameter("@NewTotal", SqlDbType.Money, 16, mdNewTotal, 0, 0)
      d.AddParameter("@WriteOffReasonKey", u.DBValue(mlWriteOffReasonKey), 0, 0)
      d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdtePostingDate), 0, 0)
      ' Comments are cut to their first 2000 characters before they are sent.
      d.AddParameter("@EditComments", Left(msEditComments, 2000), 0, 0)
      d.AddParameter("@AdjustToBillLaborOnly", SqlDbType.Int, 16, miAdjustToBillLaborOnly, 0, 0)
      d.ExecNonQuery("sptBillingMassChange")

    End Sub

    Protected Function WriteOffReasonDD() As String

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
      d.AddParameter("@WriteOffReasonKey", mlWriteOffReasonKey, 0, 0)
      ' Builds option tags from the active write-off reasons, using ReasonName as the text and
      ' WriteOffReasonKey as the value, then marks the current key as selected.
      Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptWriteOffReasonGetActiveList"), "ReasonName", "WriteOffReasonKey", "", ""), mlWriteOffReasonKey)

    End Function

  End Class

End Namespace
