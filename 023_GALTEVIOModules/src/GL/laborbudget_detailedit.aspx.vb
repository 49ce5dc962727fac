' Edits one staff person's row in a labor budget: twelve monthly slots of available hours, target
' billable hours and target billable dollars, plus lock, review and comment values. Page_Load
' first loads the budget name and the company's FirstMonth preference. On the first request it
' then fills the page from the database or clears it; on a postback it reads the posted form into
' the protected fields and dispatches on the pressed command. Insert and Update validate those
' fields, call the stored procedures and reload the row through GetData. The protected fields are
' the state shared between these steps and the page markup, and GetMonth maps a slot number to the
' month name shown for it.
Namespace GL
Partial Class laborbudget_detailedit
  Inherits Framework.Page

	Protected mlLaborBudgetDetailKey As Long
	Protected mlLaborBudgetKey As Long
  ''' <summary>
  ''' The staff person the row belongs to. GetData looks the row up by this key together with
  ''' mlLaborBudgetKey, not by the detail key, so an edit link must carry a UserKey in the query
  ''' string.
  ''' </summary>
  Protected mlUserKey As Long
  Protected miLocked As Integer
  Protected miUserReviewed As Integer
  Protected miActiveStaff As Integer
	''' <summary>
	''' Read-only display text. GetData turns its line breaks into &lt;br&gt;, ReadForm never reads
	''' it back, and Insert and Update never send it.
	''' </summary>
	Protected msUserComments As String
	Protected msEditComments As String
	''' <summary>
	''' Slot numbers 1 to 12 count from the company's first month, not from January. For example,
	''' with FirstMonth 10, slot 1 is October and slot 4 is January; GetMonth does that mapping for
	''' labels and messages.
	''' </summary>
	Protected mlAvailableHours1 As Long
	Protected mlTargetHours1 As Long
	''' <summary>
	''' The dollar slots are Double, while the hours slots are Long. They are read with an extra
	''' trailing argument of 2 and sent to the procedures as SqlDbType.Money.
	''' </summary>
	Protected mcTargetDollars1 As Double
  Protected mlAvailableHours2 As Long
  Protected mlTargetHours2 As Long
  Protected mcTargetDollars2 As Double
  Protected mlAvailableHours3 As Long
  Protected mlTargetHours3 As Long
  Protected mcTargetDollars3 As Double
  Protected mlAvailableHours4 As Long
  Protected mlTargetHours4 As Long
  Protected mcTargetDollars4 As Double
  Protected mlAvailableHours5 As Long
  Protected mlTargetHours5 As Long
  Protected mcTargetDollars5 As Double
  Protected mlAvailableHours6 As Long
  Protected mlTargetHours6 As Long
  Protected mcTargetDollars6 As Double
  Protected mlAvailableHours7 As Long
  Protected mlTargetHours7 As Long
  Protected mcTargetDollars7 As Double
  Protected mlAvailableHours8 As Long
  Protected mlTargetHours8 As Long
  Protected mcTargetDollars8 As Double
  Protected mlAvailableHours9 As Long
  Protected mlTargetHours9 As Long
  Protected mcTargetDollars9 As Double
  Protected mlAvailableHours10 As Long
  Protected mlTargetHours10 As Long
  Protected mcTargetDollars10 As Double
  Protected mlAvailableHours11 As Long
  Protected mlTargetHours11 As Long
  Protected mcTargetDollars11 As Double
  Protected mlAvailableHours12 As Long
  Protected mlTargetHours12 As Long
  Protected mcTargetDollars12 As Double
  Protected msUserName As String
  Protected msBudgetName As String
  ''' <summary>
  ''' Loaded in Page_Load from the selected user's row after the command has run. It stays 0 when no
  ''' user is selected, for example after the UserDD command resets mlUserKey.
  ''' </summary>
  Protected mdHourlyRate As Double
  ''' <summary>
  ''' Defaults to 1 so that GetMonth(n) gives the nth calendar month when no preference row exists.
  ''' </summary>
  Protected miFirstMonth As Long = 1

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  ''' <summary>
  ''' InitializeComponent is empty, so this handler does nothing else at Init.
  ''' </summary>
  Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' The order of steps matters. Keys come from the query string, GetBudgetData and GetFirstMonth
  ''' run before ReadForm because ReadForm's error texts call GetMonth, and the hourly-rate lookup,
  ''' buttons and hidden fields come last so they reflect whatever the command left in the fields.
  ''' </summary>
  Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    'Put user code to initialize the page here

    '-------------------------------------------------------------------------------
    '   Revisions:
    '       30 may 06   new page
    '-------------------------------------------------------------------------------
    InitPage("laborbud_edit")

    ' The three keys are taken from the query string on every request, postbacks included.
    ' ReadForm does not read LaborBudgetDetailKey or LaborBudgetKey from the form.
    mlLaborBudgetKey = u.OverrideBlank(QS("LaborBudgetKey"), 0)
    mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
    mlLaborBudgetDetailKey = u.OverrideBlank(QS("LaborBudgetDetailKey"), 0)

    ' Built before the command dispatch because Cancel and a successful Delete redirect here, and
    ' the second breadcrumb links to it.
    msListingPage = u.BuildLink("laborbudget_detail.aspx", "LaborBudgetKey=" & mlLaborBudgetKey)

    GetBudgetData()
    GetFirstMonth()

    If Not IsPostBack Then
      ' A detail key of 0 opens the page in add mode with all slots zeroed. Any other key loads
      ' the row for this budget and person.
      If mlLaborBudgetDetailKey = 0 Then
        ClearForm()
        mbAddMode = True
      Else
        GetData()
        mbAddMode = False
      End If
    Else
      ' ReadForm restores mbAddMode from the posted AddMode value, so a Save that follows a New or
      ' an add-mode first load goes to Insert rather than Update.
      ReadForm()

      Select Case msCommandButton
        Case "Save"
          ' Insert and Update both skip the database when ValidateForm fails, leaving the posted
          ' values in the fields for redisplay.
          If mbAddMode = True Then
            Insert()
          Else
            Update()
          End If
        Case "New"
          ' Resets every field, including the detail and user keys, so the next Save inserts a new
          ' row.
          ClearForm()
          mbAddMode = True
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
        ' ChangePerson has no statements, so the page only redisplays the values ReadForm just
        ' read.
        Case "ChangePerson"
        Case "UserDD"
          ' Takes the active-staff filter from the posted ActiveStaff field, which differs from
          ' the StaffActive hidden field that ReadForm reads. Clearing mlUserKey leaves nothing
          ' preselected in the rebuilt list and skips the hourly-rate lookup below.
          miActiveStaff = u.OverrideBlank(Request.Form("ActiveStaff"), 0)
          mlUserKey = 0
          UserDD()
      End Select
    End If

    ' Runs after the command so the rate matches the person now in mlUserKey, whether that person
    ' came from GetData, the post, or Insert and Update reloading the row.
    If mlUserKey > 0 Then
      'get the person row
      row = f.GetUserRow(mlUserKey)
      If Not IsNothing(row) Then
        mdHourlyRate = u.OverrideNull(row("HourlyRate"), 0, 2)
      End If
    End If

    ' Placed after the dispatch so the buttons match the add or edit mode the command left behind,
    ' for example edit mode after a successful Insert.
    ctlFormButtons.AddStandardButtons(mbAddMode)
    AddSecondButton()


    With ctlFormTabs
      .CCSection = Framework.Controls.CCSection.Accounting
      .AddCrumb("Budgets", "laborbudget.aspx")
      .AddCrumb("Budget (" & msBudgetName & ")", msListingPage)
      .AddCrumb("Staff Person", "")
    End With


    ' These hidden fields carry state across postbacks. StaffActive is read back by ReadForm as
    ' miActiveStaff.
    AddField("LaborBudgetKey", mlLaborBudgetKey)
    AddField("LaborBudgetDetailKey", mlLaborBudgetDetailKey)
    AddField("StaffActive", miActiveStaff)

    ' In edit mode the person is posted back as a hidden UserKey. In add mode no hidden UserKey
    ' field is written here.
    If mbAddMode = False Then AddField("UserKey", mlUserKey)

  End Sub

  ''' <summary>
  ''' Zeroes every slot and flag and blanks both comment strings, including the detail and user
  ''' keys. This makes the page an add form. GetData also uses it to wipe partial values when no row
  ''' is found.
  ''' </summary>
  Private Sub ClearForm()

    mlLaborBudgetDetailKey = 0
    mlUserKey = 0
    miLocked = 0
    miUserReviewed = 0
    miActiveStaff = 0
    msUserComments = ""
    msEditComments = ""
    mlAvailableHours1 = 0
    mlTargetHours1 = 0
    mcTargetDollars1 = 0
    mlAvailableHours2 = 0
    mlTargetHours2 = 0
    mcTargetDollars2 = 0
    mlAvailableHours3 = 0
    mlTargetHours3 = 0
    mcTargetDollars3 = 0
    mlAvailableHours4 = 0
    mlTargetHours4 = 0
    mcTargetDollars4 = 0
    mlAvailableHours5 = 0
    mlTargetHours5 = 0
    mcTargetDollars5 = 0
    mlAvailableHours6 = 0
    mlTargetHours6 = 0
    mcTargetDollars6 = 0
    mlAvailableHours7 = 0
    mlTargetHours7 = 0
    mcTargetDollars7 = 0
    mlAvailableHours8 = 0
    mlTargetHours8 = 0
    mcTargetDollars8 = 0
    mlAvailableHours9 = 0
    mlTargetHours9 = 0
    mcTargetDollars9 = 0
    mlAvailableHours10 = 0
    mlTargetHours10 = 0
    mcTargetDollars10 = 0
    mlAvailableHours11 = 0
    mlTargetHours11 = 0
    mcTargetDollars11 = 0
    mlAvailableHours12 = 0
    mlTargetHours12 = 0
    mcTargetDollars12 = 0

  End Sub

  ''' <summary>
  ''' Copies every posted input into the fields. Non-numeric or blank hours and dollars are passed
  ''' through u.OverrideBlank with a default of 0, and the message names the month through GetMonth,
  ''' so miFirstMonth must already be loaded.
  ''' </summary>
  Private Sub ReadForm()

    ' Runs at the start of ReadForm, before Page_Load's Select Case reads msCommandButton. Save is
    ' passed as the first argument.
    GetButton("Save", "CommandButton")

    ' Restores the add or edit mode that the previous render posted, defaulting to edit (False)
    ' when the value is missing.
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
    mlUserKey = u.OverrideBlank(Request.Form("UserKey"), 0)
    miLocked = u.OverrideBlank(Request.Form("Locked"), 0)
    miUserReviewed = u.OverrideBlank(Request.Form("UserReviewed"), 0)
    miActiveStaff = u.OverrideBlank(Request.Form("StaffActive"), 0)
    ' Only EditComments is read from the form. UserComments is not an input on this page.
    msEditComments = u.OverrideBlank(Request.Form("EditComments"))
    mlAvailableHours1 = u.OverrideBlank(Request.Form("AvailableHours1"), 0, "The Available Hours for " & GetMonth(1) & " is not numeric")
    mlTargetHours1 = u.OverrideBlank(Request.Form("TargetHours1"), 0, "The Target Billable Hours for " & GetMonth(1) & " is not numeric")
    mcTargetDollars1 = u.OverrideBlank(Request.Form("TargetDollars1"), 0, "The Target Billable Dollars for " & GetMonth(1) & " is not numeric", 2)
    mlAvailableHours2 = u.OverrideBlank(Request.Form("AvailableHours2"), 0, "The Available Hours for " & GetMonth(2) & " is not numeric")
    mlTargetHours2 = u.OverrideBlank(Request.Form("TargetHours2"), 0, "The Target Billable Hours for " & GetMonth(2) & " is not numeric")
    mcTargetDollars2 = u.OverrideBlank(Request.Form("TargetDollars2"), 0, "The Target Billable Dollars for " & GetMonth(2) & " is not numeric", 2)
    mlAvailableHours3 = u.OverrideBlank(Request.Form("AvailableHours3"), 0, "The Available Hours for " & GetMonth(3) & " is not numeric")
    mlTargetHours3 = u.OverrideBlank(Request.Form("TargetHours3"), 0, "The Target Billable Hours for " & GetMonth(3) & " is not numeric")
    mcTargetDollars3 = u.OverrideBlank(Request.Form("TargetDollars3"), 0, "The Target Billable Dollars for " & GetMonth(3) & " is not numeric", 2)
    mlAvailableHours4 = u.OverrideBlank(Request.Form("AvailableHours4"), 0, "The Available Hours for " & GetMonth(4) & " is not numeric")
    mlTargetHours4 = u.OverrideBlank(Request.Form("TargetHours4"), 0, "The Target Billable Hours for " & GetMonth(4) & " is not numeric")
    mcTargetDollars4 = u.OverrideBlank(Request.Form("TargetDollars4"), 0, "The Target Billable Dollars for " & GetMonth(4) & " is not numeric", 2)
    mlAvailableHours5 = u.OverrideBlank(Request.Form("AvailableHours5"), 0, "The Available Hours for " & GetMonth(5) & " is not numeric")
    mlTargetHours5 = u.OverrideBlank(Request.Form("TargetHours5"), 0, "The Target Billable Hours for " & GetMonth(5) & " is not numeric")
    mcTargetDollars5 = u.OverrideBlank(Request.Form("TargetDollars5"), 0, "The Target Billable Dollars for " & GetMonth(5) & " is not numeric", 2)
    mlAvailableHours6 = u.OverrideBlank(Request.Form("AvailableHours6"), 0, "The Available Hours for " & GetMonth(6) & " is not numeric")
    mlTargetHours6 = u.OverrideBlank(Request.Form("TargetHours6"), 0, "The Target Billable Hours for " & GetMonth(6) & " is not numeric")
    mcTargetDollars6 = u.OverrideBlank(Request.Form("TargetDollars6"), 0, "The Target Billable Dollars for " & GetMonth(6) & " is not numeric", 2)
    mlAvailableHours7 = u.OverrideBlank(Request.Form("AvailableHours7"), 0, "The Available Hours for " & GetMonth(7) & " is not numeric")
    mlTargetHours7 = u.OverrideBlank(Request.Form("TargetHours7"), 0, "The Target Billable Hours for " & GetMonth(7) & " is not numeric")
    mcTargetDollars7 = u.OverrideBlank(Request.Form("TargetDollars7"), 0, "The Target Billable Dollars for " & GetMonth(7) & " is not numeric", 2)
    mlAvailableHours8 = u.OverrideBlank(Request.Form("AvailableHours8"), 0, "The Available Hours for " & GetMonth(8) & " is not numeric")
    mlTargetHours8 = u.OverrideBlank(Request.Form("TargetHours8"), 0, "The Target Billable Hours for " & GetMonth(8) & " is not numeric")
    mcTargetDollars8 = u.OverrideBlank(Request.Form("TargetDollars8"), 0, "The Target Billable Dollars for " & GetMonth(8) & " is not numeric", 2)
    mlAvailableHours9 = u.OverrideBlank(Request.Form("AvailableHours9"), 0, "The Available Hours for " & GetMonth(9) & " is not numeric")
    mlTargetHours9 = u.OverrideBlank(Request.Form("TargetHours9"), 0, "The Target Billable Hours for " & GetMonth(9) & " is not numeric")
    mcTargetDollars9 = u.OverrideBlank(Request.Form("TargetDollars9"), 0, "The Target Billable Dollars for " & GetMonth(9) & " is not numeric", 2)
    mlAvailableHours10 = u.OverrideBlank(Request.Form("AvailableHours10"), 0, "The Available Hours for " & GetMonth(10) & " is not numeric")
    mlTargetHours10 = u.OverrideBlank(Request.Form("TargetHours10"), 0, "The Target Billable Hours for " & GetMonth(10) & " is not numeric")
    mcTargetDollars10 = u.OverrideBlank(Request.Form("TargetDollars10"), 0, "The Target Billable Dollars for " & GetMonth(10) & " is not numeric", 2)
    mlAvailableHours11 = u.OverrideBlank(Request.Form("AvailableHours11"), 0, "The Available Hours for " & GetMonth(11) & " is not numeric")
    mlTargetHours11 = u.OverrideBlank(Request.Form("TargetHours11"), 0, "The Target Billable Hours for " & GetMonth(11) & " is not numeric")
    mcTargetDollars11 = u.OverrideBlank(Request.Form("TargetDollars11"), 0, "The Target Billable Dollars for " & GetMonth(11) & " is not numeric", 2)
    mlAvailableHours12 = u.OverrideBlank(Request.Form("AvailableHours12"), 0, "The Available Hours for " & GetMonth(12) & " is not numeric")
    mlTargetHours12 = u.OverrideBlank(Request.Form("TargetHours12"), 0, "The Target Billable Hours for " & GetMonth(12) & " is not numeric")
    mcTargetDollars12 = u.OverrideBlank(Request.Form("TargetDollars12"), 0, "The Target Billable Dollars for " & GetMonth(12) & " is not numeric", 2)

  End Sub

  ''' <summary>
  ''' Checks that each of the 36 monthly values is zero or more. It does not stop at the first
  ''' failure, so a post with negative hours in three months adds three messages. Nothing else is
  ''' checked, for example target hours above available hours.
  ''' </summary>
  Private Function ValidateForm() As Boolean

    If mlAvailableHours1 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(1) & " must be greater than or equal to 0")
    End If
    If mlTargetHours1 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(1) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars1 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(1) & " must be greater than or equal to 0")
    End If
    If mlAvailableHours2 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(2) & " must be greater than or equal to 0")
    End If
    If mlTargetHours2 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(2) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars2 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(2) & " must be greater than or equal to 0")
    End If
    If mlAvailableHours3 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(3) & " must be greater than or equal to 0")
    End If
    If mlTargetHours3 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(3) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars3 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(3) & " must be greater than or equal to 0")
    End If

    If mlAvailableHours4 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(4) & " must be greater than or equal to 0")
    End If
    If mlTargetHours4 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(4) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars4 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(4) & " must be greater than or equal to 0")
    End If
    If mlAvailableHours5 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(5) & " must be greater than or equal to 0")
    End If
    If mlTargetHours5 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(5) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars5 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(5) & " must be greater than or equal to 0")
    End If
    If mlAvailableHours6 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(6) & " must be greater than or equal to 0")
    End If
    If mlTargetHours6 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(6) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars6 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(6) & " must be greater than or equal to 0")
    End If
    If mlAvailableHours7 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(7) & " must be greater than or equal to 0")
    End If
    If mlTargetHours7 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(7) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars7 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(7) & " must be greater than or equal to 0")
    End If

    If mlAvailableHours8 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(8) & " must be greater than or equal to 0")
    End If
    If mlTargetHours8 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(8) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars8 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(8) & " must be greater than or equal to 0")
    End If
    If mlAvailableHours9 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(9) & " must be greater than or equal to 0")
    End If
    If mlTargetHours9 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(9) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars9 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(9) & " must be greater than or equal to 0")
    End If

    If mlAvailableHours10 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(10) & " must be greater than or equal to 0")
    End If
    If mlTargetHours10 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(10) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars10 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(10) & " must be greater than or equal to 0")
    End If
    If mlAvailableHours11 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(11) & " must be greater than or equal to 0")
    End If
    If mlTargetHours11 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(11) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars11 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(11) & " must be greater than or equal to 0")
    End If
    If mlAvailableHours12 < 0 Then
      u.ErrorAdd("The Available Hours for " & GetMonth(12) & " must be greater than or equal to 0")
    End If
    If mlTargetHours12 < 0 Then
      u.ErrorAdd("The Target Billable Hours for " & GetMonth(12) & " must be greater than or equal to 0")
    End If
    If mcTargetDollars12 < 0 Then
      u.ErrorAdd("The Target Billable Dollars for " & GetMonth(12) & " must be greater than or equal to 0")
    End If


    ' The result depends on u.ErrorCount rather than a local flag. Any error already recorded in u
    ' earlier in the request also blocks the save.
    If u.ErrorCount > 0 Then
      Return False
    Else
      Return True
    End If

  End Function

  ''' <summary>
  ''' Leaves without saving. The listing page is the same budget's detail list built in Page_Load.
  ''' </summary>
  Private Sub Cancel()
    Response.Redirect(msListingPage)
  End Sub

  ''' <summary>
  ''' Fetches the single detail row for the current budget and person through
  ''' sptLaborBudgetDetailGet. Insert and Update also call it after a successful save to refresh
  ''' every field, the detail key and the user name from the database.
  ''' </summary>
  Private Sub GetData()

    d.RemoveParameters()
    ' The lookup key is budget plus user. mlLaborBudgetDetailKey is not passed; GetData overwrites
    ' it from the returned row.
    d.AddParameter("@LaborBudgetKey", SqlDbType.Int, 16, mlLaborBudgetKey)
    d.AddParameter("@UserKey", mlUserKey)

    row = d.ExecuteDataRow("sptLaborBudgetDetailGet")

    If d.Populated Then

      ' Null columns fall back to 0 or blank through u.OverrideNull. A row with empty month
      ' columns therefore shows zeros rather than failing.
      mlLaborBudgetDetailKey = u.OverrideNull(row("LaborBudgetDetailKey"), 0)
      mlLaborBudgetKey = u.OverrideNull(row("LaborBudgetKey"), 0)
      mlUserKey = u.OverrideNull(row("UserKey"), 0)
      miLocked = u.OverrideNull(row("Locked"), 0)
      miUserReviewed = u.OverrideNull(row("UserReviewed"), 0)
      ' Line breaks become <br> because this text is only displayed as HTML. EditComments keeps
      ' its raw line breaks since it is posted back and saved.
      msUserComments = Replace(u.OverrideNull(row("UserComments")), vbCrLf, "<br>")
      msEditComments = u.OverrideNull(row("EditComments"))
      mlAvailableHours1 = u.OverrideNull(row("AvailableHours1"), 0)
      mlTargetHours1 = u.OverrideNull(row("TargetHours1"), 0)
      mcTargetDollars1 = u.OverrideNull(row("TargetDollars1"), 0, 2)
      mlAvailableHours2 = u.OverrideNull(row("AvailableHours2"), 0)
      mlTargetHours2 = u.OverrideNull(row("TargetHours2"), 0)
      mcTargetDollars2 = u.OverrideNull(row("TargetDollars2"), 0, 2)
      mlAvailableHours3 = u.OverrideNull(row("AvailableHours3"), 0)
      mlTargetHours3 = u.OverrideNull(row("TargetHours3"), 0)
      mcTargetDollars3 = u.OverrideNull(row("TargetDollars3"), 0, 2)
      mlAvailableHours4 = u.OverrideNull(row("AvailableHours4"), 0)
      mlTargetHours4 = u.OverrideNull(row("TargetHours4"), 0)
      mcTargetDollars4 = u.OverrideNull(row("TargetDollars4"), 0, 2)
      mlAvailableHours5 = u.OverrideNull(row("AvailableHours5"), 0)
      mlTargetHours5 = u.OverrideNull(row("TargetHours5"), 0)
      mcTargetDollars5 = u.OverrideNull(row("TargetDollars5"), 0, 2)
      mlAvailableHours6 = u.OverrideNull(row("AvailableHours6"), 0)
      mlTargetHours6 = u.OverrideNull(row("TargetHours6"), 0)
      mcTargetDollars6 = u.OverrideNull(row("TargetDollars6"), 0, 2)
      mlAvailableHours7 = u.OverrideNull(row("AvailableHours7"), 0)
      mlTargetHours7 = u.OverrideNull(row("TargetHours7"), 0)
      mcTargetDollars7 = u.OverrideNull(row("TargetDollars7"), 0, 2)
      mlAvailableHours8 = u.OverrideNull(row("AvailableHours8"), 0)
      mlTargetHours8 = u.OverrideNull(row("TargetHours8"), 0)
      mcTargetDollars8 = u.OverrideNull(row("TargetDollars8"), 0, 2)
      mlAvailableHours9 = u.OverrideNull(row("AvailableHours9"), 0)
      mlTargetHours9 = u.OverrideNull(row("TargetHours9"), 0)
      mcTargetDollars9 = u.OverrideNull(row("TargetDollars9"), 0, 2)
      mlAvailableHours10 = u.OverrideNull(row("AvailableHours10"), 0)
      mlTargetHours10 = u.OverrideNull(row("TargetHours10"), 0)
      mcTargetDollars10 = u.OverrideNull(row("TargetDollars10"), 0, 2)
      mlAvailableHours11 = u.OverrideNull(row("AvailableHours11"), 0)
      mlTargetHours11 = u.OverrideNull(row("TargetHours11"), 0)
      mcTargetDollars11 = u.OverrideNull(row("TargetDollars11"), 0, 2)
      mlAvailableHours12 = u.OverrideNull(row("AvailableHours12"), 0)
      mlTargetHours12 = u.OverrideNull(row("TargetHours12"), 0)
      mcTargetDollars12 = u.OverrideNull(row("TargetDollars12"), 0, 2)

      msUserName = u.OverrideNull(row("UserName"))

    Else

      ' When no row comes back, the fields are cleared and the data layer's errors are shown. The
      ' page then looks like an empty add form, although mbAddMode is still set by the caller.
      ClearForm()
      msErrors = d.ErrorsHTML()

    End If

  End Sub

  ''' <summary>
  ''' Saves the posted values over an existing detail row. It runs only when ValidateForm passes.
  ''' Every field goes through u.DBValue before being bound, in the same order as the fields were
  ''' read.
  ''' </summary>
  Private Sub Update()

    If ValidateForm() Then

      d.RemoveParameters()
      ' The detail key identifies the row to update. The budget and user keys are sent as well, so
      ' the procedure receives the full current state.
      d.AddParameter("@LaborBudgetDetailKey", SqlDbType.Int, 16, u.DBValue(mlLaborBudgetDetailKey))
      d.AddParameter("@LaborBudgetKey", SqlDbType.Int, 16, u.DBValue(mlLaborBudgetKey))
      d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(mlUserKey))
      d.AddParameter("@Locked", SqlDbType.TinyInt, 16, u.DBValue(miLocked))
      d.AddParameter("@UserReviewed", SqlDbType.TinyInt, 16, u.DBValue(miUserReviewed))
      ' EditComments is bound as VarChar with size 4000.
      d.AddParameter("@EditComments", SqlDbType.VarChar, 4000, u.DBValue(msEditComments))
      d.AddParameter("@AvailableHours1", SqlDbType.Int, 16, u.DBValue(mlAvailableHours1))
      d.AddParameter("@TargetHours1", SqlDbType.Int, 16, u.DBValue(mlTargetHours1))
      d.AddParameter("@TargetDollars1", SqlDbType.Money, 16, u.DBValue(mcTargetDollars1))
      d.AddParameter("@AvailableHours2", SqlDbType.Int, 16, u.DBValue(mlAvailableHours2))
      d.AddParameter("@TargetHours2", SqlDbType.Int, 16, u.DBValue(mlTargetHours2))
      d.AddParameter("@TargetDollars2", SqlDbType.Money, 16, u.DBValue(mcTargetDollars2))
      d.AddParameter("@AvailableHours3", SqlDbType.Int, 16, u.DBValue(mlAvailableHours3))
      d.AddParameter("@TargetHours3", SqlDbType.Int, 16, u.DBValue(mlTargetHours3))
      d.AddParameter("@TargetDollars3", SqlDbType.Money, 16, u.DBValue(mcTargetDollars3))
      d.AddParameter("@AvailableHours4", SqlDbType.Int, 16, u.DBValue(mlAvailableHours4))
      d.AddParameter("@TargetHours4", SqlDbType.Int, 16, u.DBValue(mlTargetHours4))
      d.AddParameter("@TargetDollars4", SqlDbType.Money, 16, u.DBValue(mcTargetDollars4))
      d.AddParameter("@AvailableHours5", SqlDbType.Int, 16, u.DBValue(mlAvailableHours5))
      d.AddParameter("@TargetHours5", SqlDbType.Int, 16, u.DBValue(mlTargetHours5))
      d.AddParameter("@TargetDollars5", SqlDbType.Money, 16, u.DBValue(mcTargetDollars5))
      d.AddParameter("@AvailableHours6", SqlDbType.Int, 16, u.DBValue(mlAvailableHours6))
      d.AddParameter("@TargetHours6", SqlDbType.Int, 16, u.DBValue(mlTargetHours6))
      d.AddParameter("@TargetDollars6", SqlDbType.Money, 16, u.DBValue(mcTargetDollars6))
      d.AddParameter("@AvailableHours7", SqlDbType.Int, 16, u.DBValue(mlAvailableHours7))
      d.AddParameter("@TargetHours7", SqlDbType.Int, 16, u.DBValue(mlTargetHours7))
      d.AddParameter("@TargetDollars7", SqlDbType.Money, 16, u.DBValue(mcTargetDollars7))
      d.AddParameter("@AvailableHours8", SqlDbType.Int, 16, u.DBValue(mlAvailableHours8))
      d.AddParameter("@TargetHours8", SqlDbType.Int, 16, u.DBValue(mlTargetHours8))
      d.AddParameter("@TargetDollars8", SqlDbType.Money, 16, u.DBValue(mcTargetDollars8))
      d.AddParameter("@AvailableHours9", SqlDbType.Int, 16, u.DBValue(mlAvailableHours9))
      d.AddParameter("@TargetHours9", SqlDbType.Int, 16, u.DBValue(mlTargetHours9))
      d.AddParameter("@TargetDollars9", SqlDbType.Money, 16, u.DBValue(mcTargetDollars9))
      d.AddParameter("@AvailableHours10", SqlDbType.Int, 16, u.DBValue(mlAvailableHours10))
      d.AddParameter("@TargetHours10", SqlDbType.Int, 16, u.DBValue(mlTargetHours10))
      d.AddParameter("@TargetDollars10", SqlDbType.Money, 16, u.DBValue(mcTargetDollars10))
      d.AddParameter("@AvailableHours11", SqlDbType.Int, 16, u.DBValue(mlAvailableHours11))
      d.AddParameter("@TargetHours11", SqlDbType.Int, 16, u.DBValue(mlTargetHours11))
      d.AddParameter("@TargetDollars11", SqlDbType.Money, 16, u.DBValue(mcTargetDollars11))
      d.AddParameter("@AvailableHours12", SqlDbType.Int, 16, u.DBValue(mlAvailableHours12))
      d.AddParameter("@TargetHours12", SqlDbType.Int, 16, u.DBValue(mlTargetHours12))
      d.AddParameter("@TargetDollars12", SqlDbType.Money, 16, u.DBValue(mcTargetDollars12))

      d.ExecNonQuery("sptLaborBudgetDetailUpdate")

      ' A negative return value means failure. Only -1 gets a message, and other negative codes
      ' leave the posted form showing without a message. Success stays in edit mode and reloads
      ' the saved row.
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          u.ErrorAdd("This value could not be updated")
        End If
      Else
        mbAddMode = False
        msStatus = "(Updated)"
        GetData()
      End If

    End If

  End Sub

  ''' <summary>
  ''' Creates a new detail row for the selected person. It sends the same values as Update, minus
  ''' the detail key, and receives the new key through an output parameter.
  ''' </summary>
  Private Sub Insert()

    If ValidateForm() Then

      d.RemoveParameters()
      d.AddParameter("@LaborBudgetKey", SqlDbType.Int, 16, u.DBValue(mlLaborBudgetKey))
      d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(mlUserKey))
      d.AddParameter("@Locked", SqlDbType.TinyInt, 16, u.DBValue(miLocked))
      d.AddParameter("@UserReviewed", SqlDbType.TinyInt, 16, u.DBValue(miUserReviewed))
      d.AddParameter("@EditComments", SqlDbType.VarChar, 4000, u.DBValue(msEditComments))
      d.AddParameter("@AvailableHours1", SqlDbType.Int, 16, u.DBValue(mlAvailableHours1))
      d.AddParameter("@TargetHours1", SqlDbType.Int, 16, u.DBValue(mlTargetHours1))
      d.AddParameter("@TargetDollars1", SqlDbType.Money, 16, u.DBValue(mcTargetDollars1))
      d.AddParameter("@AvailableHours2", SqlDbType.Int, 16, u.DBValue(mlAvailableHours2))
      d.AddParameter("@TargetHours2", SqlDbType.Int, 16, u.DBValue(mlTargetHours2))
      d.AddParameter("@TargetDollars2", SqlDbType.Money, 16, u.DBValue(mcTargetDollars2))
      d.AddParameter("@AvailableHours3", SqlDbType.Int, 16, u.DBValue(mlAvailableHours3))
      d.AddParameter("@TargetHours3", SqlDbType.Int, 16, u.DBValue(mlTargetHours3))
      d.AddParameter("@TargetDollars3", SqlDbType.Money, 16, u.DBValue(mcTargetDollars3))
      d.AddParameter("@AvailableHours4", SqlDbType.Int, 16, u.DBValue(mlAvailableHours4))
      d.AddParameter("@TargetHours4", SqlDbType.Int, 16, u.DBValue(mlTargetHours4))
      d.AddParameter("@TargetDollars4", SqlDbType.Money, 16, u.DBValue(mcTargetDollars4))
      d.AddParameter("@AvailableHours5", SqlDbType.Int, 16, u.DBValue(mlAvailableHours5))
      d.AddParameter("@TargetHours5", SqlDbType.Int, 16, u.DBValue(mlTargetHours5))
      d.AddParameter("@TargetDollars5", SqlDbType.Money, 16, u.DBValue(mcTargetDollars5))
      d.AddParameter("@AvailableHours6", SqlDbType.Int, 16, u.DBValue(mlAvailableHours6))
      d.AddParameter("@TargetHours6", SqlDbType.Int, 16, u.DBValue(mlTargetHours6))
      d.AddParameter("@TargetDollars6", SqlDbType.Money, 16, u.DBValue(mcTargetDollars6))
      d.AddParameter("@AvailableHours7", SqlDbType.Int, 16, u.DBValue(mlAvailableHours7))
      d.AddParameter("@TargetHours7", SqlDbType.Int, 16, u.DBValue(mlTargetHours7))
      d.AddParameter("@TargetDollars7", SqlDbType.Money, 16, u.DBValue(mcTargetDollars7))
      d.AddParameter("@AvailableHours8", SqlDbType.Int, 16, u.DBValue(mlAvailableHours8))
      d.AddParameter("@TargetHours8", SqlDbType.Int, 16, u.DBValue(mlTargetHours8))
      d.AddParameter("@TargetDollars8", SqlDbType.Money, 16, u.DBValue(mcTargetDollars8))
      d.AddParameter("@AvailableHours9", SqlDbType.Int, 16, u.DBValue(mlAvailableHours9))
      d.AddParameter("@TargetHours9", SqlDbType.Int, 16, u.DBValue(mlTargetHours9))
      d.AddParameter("@TargetDollars9", SqlDbType.Money, 16, u.DBValue(mcTargetDollars9))
      d.AddParameter("@AvailableHours10", SqlDbType.Int, 16, u.DBValue(mlAvailableHours10))
      d.AddParameter("@TargetHours10", SqlDbType.Int, 16, u.DBValue(mlTargetHours10))
      d.AddParameter("@TargetDollars10", SqlDbType.Money, 16, u.DBValue(mcTargetDollars10))
      d.AddParameter("@AvailableHours11", SqlDbType.Int, 16, u.DBValue(mlAvailableHours11))
      d.AddParameter("@TargetHours11", SqlDbType.Int, 16, u.DBValue(mlTargetHours11))
      d.AddParameter("@TargetDollars11", SqlDbType.Money, 16, u.DBValue(mcTargetDollars11))
      d.AddParameter("@AvailableHours12", SqlDbType.Int, 16, u.DBValue(mlAvailableHours12))
      d.AddParameter("@TargetHours12", SqlDbType.Int, 16, u.DBValue(mlTargetHours12))
      d.AddParameter("@TargetDollars12", SqlDbType.Money, 16, u.DBValue(mcTargetDollars12))

      ' Output parameter the procedure fills with the new row's key. It is read only when the call
      ' reports no errors and a non-negative return value.
      d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

      d.ExecNonQuery("sptLaborBudgetDetailInsert")

      ' The return value is examined only when the data layer recorded no errors. When errors
      ' occurred, the fields and mode stay as posted.
      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then
            u.ErrorAdd("This value could not be added")
          End If
          ' Stays in add mode after a failed insert, so the next Save tries Insert again instead
          ' of updating a row that does not exist.
          mbAddMode = True
        Else
          ' Storing the new key and switching to edit mode makes Page_Load render edit buttons and
          ' the hidden UserKey field. GetData then reloads the inserted row by budget and user.
          mlLaborBudgetDetailKey = d.GetParameterValue("@oIdentity")
          ViewState("LaborBudgetDetailKey") = mlLaborBudgetDetailKey
          mbAddMode = False
          msStatus = "(Added)"
          GetData()
        End If
      End If

    End If

  End Sub

  ''' <summary>
  ''' Deletes the row named by mlLaborBudgetDetailKey without running ValidateForm. On success it
  ''' goes back to the listing page.
  ''' </summary>
  Private Sub Delete()

    d.RemoveParameters()
    d.AddParameter("@LaborBudgetDetailKey", SqlDbType.Int, 16, mlLaborBudgetDetailKey)
    d.ExecNonQuery("sptLaborBudgetDetailDelete")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          u.ErrorAdd("This value could not be deleted")
        End If
        ' A failed delete leaves the page in edit mode on the same row.
        mbAddMode = False
      Else
        Response.Redirect(msListingPage)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Loads only the budget name used in the breadcrumb. If the budget is not found, msBudgetName
  ''' stays Nothing and the crumb shows "Budget ()".
  ''' </summary>
  Private Sub GetBudgetData()

    d.RemoveParameters()
    d.AddParameter("@LaborBudgetKey", SqlDbType.Int, 16, mlLaborBudgetKey)

    row = d.ExecuteDataRow("sptLaborBudgetGet")

    If d.Populated Then
      msBudgetName = u.OverrideNull(row("BudgetName"), "")
    End If

  End Sub

  ''' <summary>
  ''' Reads the company's FirstMonth preference with an inline query keyed on s.CompanyKey. A
  ''' missing row keeps the field default of 1, and a null column also gives 1.
  ''' </summary>
  Private Sub GetFirstMonth()

    Dim sSQL As String

    sSQL = "select FirstMonth from tPreference (nolock) where CompanyKey = @CompanyKey"

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)

    row = d.ExecuteDataRow(CommandType.Text, sSQL)

    If d.Populated Then
      miFirstMonth = u.OverrideNull(row("FirstMonth"), 1)
    End If


  End Sub

  ''' <summary>
  ''' Turns a slot number of 1 to 12 into a month name. For example, with miFirstMonth = 10, Index 3
  ''' gives 10 + 3 - 1 = 12 (December), and Index 4 gives 13, which IncMonth wraps to 1 (January).
  ''' </summary>
  Protected Function GetMonth(ByVal Index As Int16) As String

    ' MonthName accepts only 1 to 12. This expression stays in that range when both miFirstMonth
    ' and Index are between 1 and 12.
    Return MonthName(IncMonth(miFirstMonth + Index - 1), False)

  End Function

  ''' <summary>
  ''' Wraps a month number past December by subtracting 12 once. Inputs from 13 to 23 map to 1 to
  ''' 11, so this covers every sum GetMonth can produce from valid values. The untyped parameter and
  ''' Object return make the comparison late-bound.
  ''' </summary>
  Private Function IncMonth(ByVal lMonth) As Object
    If lMonth > 12 Then
      Return lMonth - 12
    Else
      Return lMonth
    End If
  End Function


  ''' <summary>
  ''' Builds the drop-down of people that can be chosen for this budget through
  ''' sptLaborBudgetGetNewUserList, filtered by company, budget and the active-staff flag. mlUserKey
  ''' is marked as selected, so a key of 0 leaves no person preselected.
  ''' </summary>
  Protected Function UserDD() As String

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)
    d.AddParameter("@LaborBudgetKey", mlLaborBudgetKey)
    d.AddParameter("@Active", miActiveStaff)

    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptLaborBudgetGetNewUserList"), "UserName", "UserKey", True), mlUserKey)


  End Function

End Class
End Namespace
