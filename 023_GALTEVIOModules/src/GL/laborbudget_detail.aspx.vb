' Edits one labor budget header (name, active flag, company) and shows its person rows below it,
' filtered by the user's office and department rights. On first load, the budget key from the
' query string decides between an empty form in add mode and a record loaded by GetData. On
' postback, ReadForm captures the posted values and the posted command picks the save, new,
' generate, add-person, cancel or delete path. Insert and Update validate first; on success they
' reload the record through GetData and ask the listing to refresh. Every request ends by
' rebuilding the buttons, tabs and person list, and by writing the key and add mode as hidden
' fields that the next postback reads.
Imports GALTEVIO.Framework.Controls

Namespace GL
Partial Class laborbudget_detail
  Inherits Framework.Page

  Protected mlLaborBudgetKey As Long
  Protected mlCompanyKey As Long
  Protected msBudgetName As String
  Protected miActive As Integer

  ''' <summary>
  ''' Set from d.Populated in GetList, so it is true only when the detail query returned rows.
  ''' </summary>
  Protected mbShowList As Boolean

  ''' <summary>
  ''' Filled only by GenerateBudget from the posted form, as a percentage in the range above 0 up to
  ''' 100.
  ''' </summary>
  Protected mdTarget As Double
  Protected mlAvailable As Long

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

#End Region

#Region "Page"
  Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    '
    ' CODEGEN: This method call is required by the Web Form Designer
    ' Do not modify it using the code editor.
    '
    InitializeComponent()
  End Sub

  Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Put user code to initialize the page here
    Call InitPage("laborbud_edit")
    msListingPage = "laborbudget.aspx"
    ' A missing or blank query-string key becomes 0, which the first-load branch treats as a
    ' request to add a new budget.
    mlLaborBudgetKey = u.OverrideBlank(QS("LaborBudgetKey", False), 0L, "")

    If Not IsPostBack Then

      ' Put user code to initialize the page here
      If mlLaborBudgetKey = 0 Then
        ClearForm()
        mbAddMode = True
      Else
        GetData()
        mbAddMode = False
      End If

    Else

      ' Reads the posted values before the command switch, so Save, Insert and Update work with
      ' what the user just submitted.
      ReadForm()

      Select Case msCommandButton
        Case "Save"
          If mbAddMode Then
            Insert()
          Else
            Update()
          End If
        Case "New"
          ClearForm()
          mbAddMode = True
        Case "Generate Budget"
          GenerateBudget()
        Case "AddPerson"
          Response.Redirect(u.BuildLink("laborbudget_detailedit.aspx", "LaborBudgetKey=" & mlLaborBudgetKey, False))
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
        ' Any unrecognised or empty command falls through to Update, so it runs validation and
        ' saves the current form values.
        Case Else
          'Record was probably just sorted 
          Call Update()
      End Select

    End If

    With ctlFormButtons
      ' Runs after the command switch, so the buttons reflect the add mode that Insert, Update or
      ' New may just have changed.
      .AddStandardButtons(mbAddMode, False)
    End With
    Call AddSecondButton()

    With ctlFormTabs
      .CCSection = Framework.Controls.CCSection.Accounting
      .AddCrumb("Budgets", "laborbudget.aspx")
      .AddCrumb("Edit Budget", "")

      .AddAction("Add a Person", "Submit('AddPerson');", "#")

    End With

    ' The list is rebuilt on every request, after any generate or save, so it shows the rows as
    ' they are after that command.
    Call GetList()
    Call AddField("LaborBudgetKey", mlLaborBudgetKey)
    ' Written back as a hidden field; ReadForm reads it on the next postback so that Save chooses
    ' Insert or Update correctly.
    Call AddField("AddMode", mbAddMode)

  End Sub
#End Region

#Region "Listing"

  Private Sub GetList()

    Dim drUser As DataRow
    Dim dvPerson As DataView

    d.RemoveParameters(False)
    d.AddParameter("@UserKey", s.UserKey, 0, 0)
    drUser = d.ExecuteDataRow("sptUserGetBasicInfo")

    d.RemoveParameters(False)
    d.AddParameter("@LaborBudgetKey", mlLaborBudgetKey, 0, 0)
    dvPerson = d.ExecuteDataView("sptLaborBudgetDetailGetList")
    mbShowList = d.Populated

    'OFFICE filter 
    dvPerson.Sort = "OfficeName, DepartmentName"
    ' The two rights give four cases. For example, with neither right and a user in office 3,
    ' department 7, the filter is "OfficeKey = 3 and DepartmentKey = 7". With both rights no
    ' filter is set and every row shows. A null office or department on the user becomes 0.
    If s.Right("laborbud_viewanyoffice") = False Then
      If s.Right("laborbud_viewanydept") = False Then
        dvPerson.RowFilter = "OfficeKey = " & u.OverrideNull(drUser("OfficeKey"), 0L) & _
                    " and DepartmentKey = " & u.OverrideNull(drUser("DepartmentKey"), 0L)
      Else
        dvPerson.RowFilter = "OfficeKey = " & u.OverrideNull(drUser("OfficeKey"), 0L)
      End If
    Else
      If s.Right("laborbud_viewanydept") = False Then
        dvPerson.RowFilter = "DepartmentKey = " & u.OverrideNull(drUser("DepartmentKey"), 0L)
      End If
    End If

    PageList.DataSource = dvPerson
    PageList.s = s
    PageList.Theme = mlTheme
    Call PageList.DataBind()
  End Sub

#End Region

#Region "Form"

  Private Sub ClearForm()
    ' Assigning Nothing to a Long sets it to 0, the same key value Page_Load uses for add mode.
    mlLaborBudgetKey = Nothing
    mlCompanyKey = s.CompanyKey
    msBudgetName = Nothing
    miActive = 1
  End Sub

  Private Sub ReadForm()
    Call GetButton("Save", "CommandButton")

    ' Restores add mode from the hidden field that Page_Load wrote on the previous request; a
    ' blank value means edit mode.
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
    mlCompanyKey = s.CompanyKey
    msBudgetName = u.OverrideBlank(Request("BudgetName"), "")
    ' A checkbox that was not ticked is not posted, so a blank value becomes 0 (inactive).
    miActive = CInt(u.OverrideBlank(Request.Form("Active"), 0L, ""))

  End Sub

  Private Function ValidateForm() As Boolean
    Call u.Required(msBudgetName, "A Budget Name is required")

    ' Checks the shared error count, so errors added earlier in the same request also fail
    ' validation.
    If u.ErrorCount > 0 Then Return False

    Return True
  End Function
#End Region

#Region "Database"

  Private Sub Cancel()
    Response.Redirect(msListingPage)
  End Sub

  Private Sub GetData()
    Call d.RemoveParameters(False)
    Call d.AddParameter("@LaborBudgetKey", SqlDbType.Int, 16, mlLaborBudgetKey, 0, 0)
    row = d.ExecuteDataRow("sptLaborBudgetGet")

    If d.Populated = True Then
      ' Read Values
      mlLaborBudgetKey = u.OverrideNull(row("LaborBudgetKey"), 0L)
      mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0L)
      msBudgetName = u.OverrideNull(row("BudgetName"), "")
      miActive = CInt(u.OverrideNull(row("Active"), 0L))
    Else
      ' When no row comes back, the form is reset and the data layer's errors are shown instead.
      Call ClearForm()
      msErrors = d.ErrorsHTML()
    End If
  End Sub

  Private Sub Update()
    If ValidateForm() Then
      Call d.RemoveParameters(False)
      Call d.AddParameter("@LaborBudgetKey", SqlDbType.Int, 16, u.DBValue(mlLaborBudgetKey), 0, 0)
      Call d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
      Call d.AddParameter("@BudgetName", SqlDbType.VarChar, 200, u.DBValue(msBudgetName), 0, 0)
      Call d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)

      Call d.ExecNonQuery("sptLaborBudgetUpdate")

      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          Call u.ErrorAdd("This value could not be updated")
        End If
      Else
        ' Clearing add mode and reloading through GetData makes the form show the stored values
        ' after the save.
        mbAddMode = False ' Do this so we can call this routine more than once
        msStatus = "(Updated)"
        Call GetData()
        Call AddRefreshListScript(LIST_tLaborBudget)
      End If

    End If
  End Sub


  Private Sub Insert()
    If ValidateForm() Then
      Call d.RemoveParameters(False)
      Call d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
      Call d.AddParameter("@BudgetName", SqlDbType.VarChar, 200, u.DBValue(msBudgetName), 0, 0)
      Call d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)

      Call d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

      Call d.ExecNonQuery("sptLaborBudgetInsert")

      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then
            Call u.ErrorAdd("This value could not be added")
          End If
          mbAddMode = True
        Else
          ' Here we can get back the new identity and load the record for editing
          mlLaborBudgetKey = Me.d.GetParameterValue("@oIdentity")
          ViewState("LaborBudgetKey") = mlLaborBudgetKey

          mbAddMode = False ' Do this so we can call this routine more than once
          msStatus = "(Added)"
          Call GetData()
          Call AddRefreshListScript(LIST_tLaborBudget)
        End If
      End If
    End If
  End Sub

  Private Sub Delete()
    Call d.RemoveParameters(False)
    Call d.AddParameter("@LaborBudgetKey", SqlDbType.Int, 16, mlLaborBudgetKey, 0, 0)
    Call d.ExecNonQuery("sptLaborBudgetDelete")
    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          Call u.ErrorAdd("This value could not be deleted")
        End If
        ' On a failed delete the page stays in edit mode on the same record.
        mbAddMode = False
      Else
        ' Return back to the listing page

        AddRefreshListScript(LIST_tLaborBudget)
        Response.Redirect(msListingPage)
      End If
    End If
  End Sub

  Private Sub GenerateBudget()
    ' The trailing 2 is passed through to OverrideBlank alongside the conversion-error message;
    ' invalid text adds that message and yields 0, which the checks below then reject.
    mdTarget = u.OverrideBlank(Request.Form("TargetPerc"), 0.0, "The target billable percentage is not a numeric value", 2)
    mlAvailable = u.OverrideBlank(Request.Form("AvailableHours"), 0L, "The available hours is not a numeric value")

    ' All three checks run before the error test, so every problem with the inputs is reported
    ' together.
    If mdTarget <= 0 Then u.ErrorAdd("The target percentage must be greater than 0")
    If mlAvailable <= 0 Then u.ErrorAdd("The available hours must be greater than 0")

    If mdTarget > 100 Then u.ErrorAdd("The target percentage must be less than or equal to 100")

    If u.ErrorCount = 0 Then
      d.RemoveParameters(False)
      d.AddParameter("@LaborBudgetKey", mlLaborBudgetKey, 0, 0)
      d.AddParameter("@AvailableHours", mlAvailable / 12, 0, 0)
      ' For example, 2000 available hours at a 75 percent target sends 2000 / 12 ≈ 166.67 as
      ' AvailableHours and 2000 × 0.75 / 12 = 125 as TargetHours. In VB the "/" operator yields a
      ' Double, so the fractions are kept.
      d.AddParameter("@TargetHours", (mlAvailable * (mdTarget / 100)) / 12, 0, 0)
      d.ExecNonQuery("sptLaborBudgetGenerate")
    End If
  End Sub

#End Region

End Class
End Namespace
